/*
 * One data record: all its field values as a collection, plus an indexer that reads or writes one
 * value by field name.
 */
namespace MinoLix.Controls.FlexForm.Data.Storage {
    using MinoLix.Controls.FlexForm.Data.Definition;
    
    
    public interface IRecord {
        
        IFieldValueCollection Values {
            get;
        }
        
        object this[string fieldName] {
            get;
            set;
        }
    }
}
