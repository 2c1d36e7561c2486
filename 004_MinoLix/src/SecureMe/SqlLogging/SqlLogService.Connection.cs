namespace SecureMe.SqlLogging
{
    internal partial class SqlLogService
    {
        /// <summary>
        /// The connection string the log commands run on.
        /// </summary>
        private readonly string connectionString;
    }
}
