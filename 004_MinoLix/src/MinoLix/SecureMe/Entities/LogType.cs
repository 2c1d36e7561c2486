/*
 * COM-visible severity of a log entry: Information, Warning or Error.
 */
namespace MinoLix.SecureMe.Entities {
    using System.Runtime.InteropServices;
    using System.Security.Permissions;
    
    
    [ComVisible(true)]
    public enum LogType {
        
        Information,
        
        Warning,
        
        Error,
    }
}
