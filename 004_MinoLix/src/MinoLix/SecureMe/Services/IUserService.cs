/*
 * User persistence keyed by user name: an existence check, an id lookup, fetching, inserting
 * (which returns a bool), updating and deleting a user, locking a user out for a number of
 * minutes, and listing names or list items. IsPasswordUnique expects a password that is already
 * encrypted, so callers must encrypt it first.
 */
namespace MinoLix.SecureMe.Services {
    using MinoLix.SecureMe.Entities;
    using System.Collections.ObjectModel;
    
    
    public interface IUserService {
        
        bool IsPasswordUnique(string encryptedPassword);
        
        bool UserExists(string userName);
        
        void DeleteUser(string userName);
        
        IUser GetUser(string userName);
        
        int GetUserId(string userName);
        
        Collection<string> GetUserList();
        
        Collection<IUserListItem> GetUserListItems();
        
        bool InsertUser(IUser user);
        
        void UpdateUser(IUser user);
        
        void LockoutUser(string userName, int durationMinutes);
    }
}
