/*
 * Lists the five kinds of value a FlexForm field can hold.
 */
namespace MinoLix.Controls.FlexForm.Data.Definition {
    public enum FieldDataType {
        
        Text,
        
        Date,
        
        Number,
        
        Money,
        
        Bool,
    }
}
