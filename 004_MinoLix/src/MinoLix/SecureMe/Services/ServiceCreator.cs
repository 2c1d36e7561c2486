namespace MinoLix.SecureMe.Services
{
    /// <summary>
    /// Hands out the data services for the component's connection string and application key.
    /// DBClientType.OleDB has no data code and Mono has no OleDb, so both kinds get the SqlClient
    /// services.
    /// </summary>
    internal static class ServiceCreator
    {
        private static string ConnectionString
        {
            get { return ComponentCreator.Client.ConnectionString; }
        }

        public static IUserService GetUserService()
        {
            return new UserStore.SqlUserService(ConnectionString);
        }

        public static IRoleService GetRoleService()
        {
            return new RoleStore.SqlRoleService(ConnectionString, ComponentCreator.Client.ApplicationKey);
        }

        public static ILogService GetLogService()
        {
            return new global::SecureMe.SqlLogging.SqlLogService(ConnectionString);
        }

        public static IPolicyService GetPolicyService()
        {
            return new PolicyStore.SqlPolicyService(ConnectionString);
        }

        public static Gateways.IUserGateway GetUserGateway()
        {
            return new Gateways.SqlUserGateway(ConnectionString);
        }
    }
}
