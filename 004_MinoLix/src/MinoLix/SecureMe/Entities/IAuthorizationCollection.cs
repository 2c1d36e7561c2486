/*
 * Enumerable set of authorizations that are added by name and id and removed by id. Membership can
 * be tested by name or by id, in plain and Gui variants, and the whole set can be rendered as
 * plain text or as encrypted text.
 */
namespace MinoLix.SecureMe.Entities {
    using System.Collections.Generic;
    
    
    public interface IAuthorizationCollection : IEnumerable<IAuthorization> {
        
        void AddAuthorization(string name, int id);
        
        void RemoveAuthorization(int id);
        
        string FindName(int id);
        
        bool IsAuthorized(string authorization);
        
        bool IsAuthorized(int authorizationId);
        
        bool IsAuthorizedGui(string authorization);
        
        bool IsAuthorizedGui(int authorizationId);
        
        string ToString();
        
        string ToEncryptedString();
    }
}
