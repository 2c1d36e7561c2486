/*
 * Named role with an integer Id, a description and its own authorization collection;
 * GetStringForListView returns its data as a string array, one entry per list-view column.
 */
namespace MinoLix.SecureMe.Entities {
    public interface IRole {
        
        IAuthorizationCollection Authorizations {
            get;
        }
        
        int Id {
            get;
            set;
        }
        
        string Name {
            get;
            set;
        }
        
        string Description {
            get;
            set;
        }
        
        string[] GetStringForListView();
    }
}
