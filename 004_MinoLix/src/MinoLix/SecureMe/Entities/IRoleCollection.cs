/*
 * Editable list of roles that can also return a single IAuthorizationCollection through
 * AllAuthorizations.
 */
namespace MinoLix.SecureMe.Entities {
    using System.Collections.Generic;
    
    
    public interface IRoleCollection : IList<IRole> {
        
        IAuthorizationCollection AllAuthorizations();
    }
}
