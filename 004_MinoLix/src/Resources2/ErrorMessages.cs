/*
 * Looks up localized error texts by fixed resource names through one lazily created
 * ResourceManager, in the culture set on Culture.
 */
namespace Resources2
{
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// Error texts of the component, read from the ErrorMessages resources in the UI culture.
    /// </summary>
    internal static class ErrorMessages
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                // Created on the first lookup and shared by all properties.
                if (resourceMan == null)
                    resourceMan = new ResourceManager("Resources2.ErrorMessages", typeof(ErrorMessages).Assembly);
                return resourceMan;
            }
        }

        /// <summary>
        /// When left null, GetString falls back to the current thread's UI culture; setting it
        /// forces one culture for every text below.
        /// </summary>
        internal static CultureInfo Culture { get; set; }

        /// <summary>
        /// Each read does a fresh lookup, so a change to Culture takes effect on the next read; a
        /// name missing from the resources yields null.
        /// </summary>
        internal static string Exception_Hash { get { return ResourceManager.GetString("Exception_Hash", Culture); } }
        internal static string Exception_PasswordLength { get { return ResourceManager.GetString("Exception_PasswordLength", Culture); } }
        internal static string Exception_InitVectorLength { get { return ResourceManager.GetString("Exception_InitVectorLength", Culture); } }
        internal static string Exception_Cryptography { get { return ResourceManager.GetString("Exception_Cryptography", Culture); } }
        internal static string Exception_IdNotFoundLimitUsers { get { return ResourceManager.GetString("Exception_IdNotFoundLimitUsers", Culture); } }
        internal static string Exception_SecureMeLimit { get { return ResourceManager.GetString("Exception_SecureMeLimit", Culture); } }
    }
}
