/*
 * Wraps two stored procedures over the security policy table on top of SqlProcedure.Run. One reads
 * every stored key/value pair into a fresh row collection. The other sends one pair to be saved.
 * Each call opens and closes its own connection, so an instance holds no connection between calls.
 */
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Represents the [dbo].[usp_SelectSecurityPoliciesAll] stored procedure: every row of [dbo].[SecurityPolicies].
	/// </summary>
	public class usp_SelectSecurityPoliciesAll : SqlProcedure
	{
		public usp_SelectSecurityPoliciesAll(string connectionString) : base(connectionString) { }

		protected override string ProcedureName { get { return "[dbo].[usp_SelectSecurityPoliciesAll]"; } }

		protected override void AddParameters(SqlParameterCollection p) { }

		public usp_SelectSecurityPoliciesAllRowCollection Execute()
		{
			usp_SelectSecurityPoliciesAllRowCollection rows = new usp_SelectSecurityPoliciesAllRowCollection();
			// Run calls this delegate once per reader row, so a result with no rows gives an empty
			// collection; if the call throws, the exception propagates and no collection is
			// returned.
			Run(delegate(SqlDataReader reader) { rows.Add(new usp_SelectSecurityPoliciesAllRow(reader)); });
			return rows;
		}
	}

	/// <summary>
	/// Represents the [dbo].[usp_SaveSecurityPolicy] stored procedure: updates the [dbo].[SecurityPolicies] row with the key, or inserts it.
	/// </summary>
	public class usp_SaveSecurityPolicy : SqlProcedure
	{
		public usp_SaveSecurityPolicy(string connectionString) : base(connectionString) { }

		public SqlInt32 SecurityPolicies_Key { get; set; }
		public SqlString SecurityPolicies_Value { get; set; }

		protected override string ProcedureName { get { return "[dbo].[usp_SaveSecurityPolicy]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			Input(p, "@SecurityPolicies_Key", SqlDbType.Int, 0, SecurityPolicies_Key);
			// A null SecurityPolicies_Value is sent as NULL by Input rather than being left out.
			Input(p, "@SecurityPolicies_Value", SqlDbType.VarChar, 255, SecurityPolicies_Value);
		}

		public void Execute() { Run(null); }
	}
}
