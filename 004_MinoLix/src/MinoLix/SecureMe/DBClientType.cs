/*
 * COM-visible choice between the OleDB and SqlClient data providers for database access.
 */
namespace MinoLix.SecureMe {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComVisible(true)]
    public enum DBClientType {
        
        OleDB,
        
        SqlClient,
    }
}
