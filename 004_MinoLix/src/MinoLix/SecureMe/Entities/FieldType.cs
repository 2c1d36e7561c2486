/*
 * COM-visible kinds of custom user field: Text, Date, Number, Money and Bool. This is the type
 * passed to ISecureMe.AddUserCustomField.
 */
namespace MinoLix.SecureMe.Entities {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComVisible(true)]
    public enum FieldType {
        
        Text,
        
        Date,
        
        Number,
        
        Money,
        
        Bool,
    }
}
