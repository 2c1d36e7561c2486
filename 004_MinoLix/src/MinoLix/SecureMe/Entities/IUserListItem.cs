/*
 * Lightweight user summary for lists: id, user name, full name and description, with
 * GetStringForListView giving one list-view row as strings.
 */
namespace MinoLix.SecureMe.Entities {
    public interface IUserListItem {
        
        string Description {
            get;
            set;
        }
        
        /// <summary>
        /// Settable here, whereas IUser exposes FullName read-only.
        /// </summary>
        string FullName {
            get;
            set;
        }
        
        string[] GetStringForListView();
        
        int UserId {
            get;
            set;
        }
        
        string UserName {
            get;
            set;
        }
    }
}
