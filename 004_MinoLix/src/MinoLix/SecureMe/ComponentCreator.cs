namespace MinoLix.SecureMe
{
    /// <summary>
    /// Creates the component and keeps it as the one instance the rest of the assembly reaches.
    /// Client, Component and dl are three names for that same object.
    /// </summary>
    public static class ComponentCreator
    {
        internal static Engine.SecureMeClient Client { get; private set; }

        internal static Engine.SecureMeClient Component
        {
            get { return Client; }
        }

        internal static Engine.SecureMeClient dl
        {
            get { return Client; }
        }

        /// <summary>
        /// Creates a new component; it replaces the previous one as the instance used inside.
        /// </summary>
        public static ISecureMe NewComponent()
        {
            Client = new Engine.SecureMeClient();
            return Client;
        }
    }
}
