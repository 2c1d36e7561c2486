/*
 * Reads and writes policy values through stored procedures, using the base class's Name property
 * to hold the connection string for each command. SqlExceptions are rethrown as the component's
 * own exceptions: QueryExecutionException when saving, DataConnectionException when reading.
 */
using System.Collections.ObjectModel;
using System.Data.SqlClient;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Exceptions;
using MinoLix.SecureMe.Services;
using MinoLix.SecureMe.Services.SqlClient;
using PolicyEntities;

namespace PolicyStore
{
	/// <summary>
	/// Stored policy values, by key, in SQL Server. Values are kept as text.
	/// </summary>
	internal class SqlPolicyService : EntityModels.EntityBase, IPolicyService
	{
		public SqlPolicyService(string connectionString)
		{
			Name = connectionString;
		}

		public void SavePolicy(int key, string value)
		{
			try
			{
				// A new command is built per call, and the key and text are sent as given, so any
				// conversion to text happens in the caller.
				usp_SaveSecurityPolicy command = new usp_SaveSecurityPolicy(Name);
				command.SecurityPolicies_Key = key;
				command.SecurityPolicies_Value = value;
				command.Execute();
			}
			catch (SqlException ex)
			{
				throw new QueryExecutionException(ex);
			}
		}

		public Collection<IPolicy> GetPolicies()
		{
			try
			{
				Collection<IPolicy> policies = new Collection<IPolicy>();
				foreach (usp_SelectSecurityPoliciesAllRow row in new usp_SelectSecurityPoliciesAll(Name).Execute())
				{
					PolicyItem policy = new PolicyItem();
					policy.Key = (int)row.SecurityPolicies_Key;
					// A NULL stored value becomes an empty string, so readers always get text.
					policy.Value = row.SecurityPolicies_Value.IsNull ? string.Empty : (string)row.SecurityPolicies_Value;
					policies.Add(policy);
				}
				return policies;
			}
			catch (SqlException ex)
			{
				throw new DataConnectionException(ex);
			}
		}
	}
}
