/*
 * Pairs a read-only field name with a settable, untyped value.
 */
namespace MinoLix.Controls.FlexForm.Data.Storage {
    public interface IFieldValue {
        
        string FieldName {
            get;
        }
        
        object Value {
            get;
            set;
        }
    }
}
