/*
 * Names the kind of value an IPolicy holds: Number, Boolean or Text.
 */
namespace MinoLix.SecureMe.Entities {
    using System;
    using System.Data.OleDb;
    
    
    public enum PolicyDataType {
        
        Number,
        
        Boolean,
        
        Text,
    }
}
