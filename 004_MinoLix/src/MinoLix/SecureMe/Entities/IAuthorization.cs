/*
 * One authorization entry, identified by an integer Id and a Name, with free-text Description and
 * Category strings.
 */
namespace MinoLix.SecureMe.Entities {
    public interface IAuthorization {
        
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
        
        string Category {
            get;
            set;
        }
    }
}
