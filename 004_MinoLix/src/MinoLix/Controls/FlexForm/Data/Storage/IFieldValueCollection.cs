/*
 * Enumerable field values, added by name and read back through a string indexer; ContainsField
 * lets callers check a name before indexing.
 */
namespace MinoLix.Controls.FlexForm.Data.Storage {
    using System.Collections.Generic;
    
    
    public interface IFieldValueCollection : IEnumerable<IFieldValue> {
        
        void Add(string field, object value);
        
        IFieldValue this[string fieldName] {
            get;
        }
        
        bool ContainsField(string fieldName);
    }
}
