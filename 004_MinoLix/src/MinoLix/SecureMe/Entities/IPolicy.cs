/*
 * One configurable policy, identified by an integer Key, with an untyped Value whose kind is named
 * by DataType. It also carries display texts: a description, a long description, a trailing text,
 * and separate status texts for the enabled and disabled states.
 */
namespace MinoLix.SecureMe.Entities {
    using System.Data.OleDb;
    
    
    public interface IPolicy {
        
        string ToString();
        
        string LongDescription {
            get;
            set;
        }
        
        string TrailingText {
            get;
            set;
        }
        
        string Description {
            get;
            set;
        }
        
        string DisabledStatusText {
            get;
            set;
        }
        
        PolicyDataType DataType {
            get;
            set;
        }
        
        int Key {
            get;
            set;
        }
        
        /// <summary>
        /// Typed as object so one interface can serve Number, Boolean and Text policies; readers
        /// must cast according to DataType.
        /// </summary>
        object Value {
            get;
            set;
        }
        
        string EnabledStatusText {
            get;
            set;
        }
    }
}
