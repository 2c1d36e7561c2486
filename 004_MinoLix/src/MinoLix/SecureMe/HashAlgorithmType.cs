/*
 * COM-visible choice of MD5 or SHA1, selected through ISecureMe.HashAlgorithm.
 */
namespace MinoLix.SecureMe {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComVisible(true)]
    public enum HashAlgorithmType {
        
        MD5,
        
        SHA1,
    }
}
