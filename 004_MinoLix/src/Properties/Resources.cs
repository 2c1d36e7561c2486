/*
 * Gives typed access to bitmaps in the assembly's embedded resources through one lazily created
 * ResourceManager.
 */
namespace MinoLix.SecureMe.Properties
{
    using System.Drawing;
    using System.Resources;

    /// <summary>
    /// Images of the dialogs. The resources hold blank placeholders.
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                // Created on first use, then reused by every property below.
                if (resourceMan == null)
                    resourceMan = new ResourceManager("MinoLix.SecureMe.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        /// <summary>
        /// GetObject returns null for a missing name, giving a null Bitmap; an object of another
        /// type would throw InvalidCastException.
        /// </summary>
        internal static Bitmap JFPazM8fc1 { get { return (Bitmap)ResourceManager.GetObject("JFPazM8fc1"); } }
        internal static Bitmap hy { get { return (Bitmap)ResourceManager.GetObject("hy"); } }
        internal static Bitmap lKSaKeadTn { get { return (Bitmap)ResourceManager.GetObject("lKSaKeadTn"); } }
        internal static Bitmap Login { get { return (Bitmap)ResourceManager.GetObject("Login"); } }
        internal static Bitmap hx { get { return (Bitmap)ResourceManager.GetObject("hx"); } }
    }
}
