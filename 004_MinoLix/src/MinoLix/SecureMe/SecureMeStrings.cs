namespace MinoLix.SecureMe
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The interface strings object handed to COM clients through ISecureMe.Strings.
    /// </summary>
    [ComVisible(true)]
    public class SecureMeStrings
    {
    }
}
