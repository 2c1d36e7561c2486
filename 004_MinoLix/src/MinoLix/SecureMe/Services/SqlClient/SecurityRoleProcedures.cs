/*
 * Wraps the role-related stored procedures: callers set the SqlTypes properties, then call
 * Execute, which hands AddParameters and the procedure name to SqlProcedure.Run. Select wrappers
 * build a new row collection on each call from the reader rows. Update and delete wrappers run as
 * non-queries and report only through ReturnValue. Properties left unset keep their SqlTypes
 * default, which is Null, and Input sends them as NULL rather than skipping them.
 */
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Represents the [dbo].[usp_SelectSecurityRolesAll] stored procedure: the roles of one application.
	/// </summary>
	public class usp_SelectSecurityRolesAll : SqlProcedure
	{
		public usp_SelectSecurityRolesAll(string connectionString) : base(connectionString) { }

		public SqlString SecurityRoles_Application { get; set; }

		protected override string ProcedureName { get { return "[dbo].[usp_SelectSecurityRolesAll]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			// Application travels as VarChar(20) in each wrapper of this file that takes it;
			// SqlClient cuts a longer input string to the declared size when sending instead of
			// failing.
			Input(p, "@SecurityRoles_Application", SqlDbType.VarChar, 20, SecurityRoles_Application);
		}

		public usp_SelectSecurityRolesAllRowCollection Execute()
		{
			usp_SelectSecurityRolesAllRowCollection rows = new usp_SelectSecurityRolesAllRowCollection();
			// Each Execute starts from a new collection, so calling it twice on one instance gives
			// two independent results rather than appending to the first.
			Run(delegate(SqlDataReader reader) { rows.Add(new usp_SelectSecurityRolesAllRow(reader)); });
			return rows;
		}
	}

	/// <summary>
	/// Represents the [dbo].[usp_SelectSecurityRolesBySecurityRoles_Name] stored procedure: the role of one application with the given name.
	/// </summary>
	public class usp_SelectSecurityRolesBySecurityRoles_Name : SqlProcedure
	{
		public usp_SelectSecurityRolesBySecurityRoles_Name(string connectionString) : base(connectionString) { }

		public SqlString SecurityRoles_Name { get; set; }
		public SqlString SecurityRoles_Application { get; set; }

		protected override string ProcedureName { get { return "[dbo].[usp_SelectSecurityRolesBySecurityRoles_Name]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			// With CommandType.StoredProcedure, SqlClient binds these parameters by name, so each
			// name must match the procedure's declaration exactly; the order of adding does not
			// select the slot.
			Input(p, "@SecurityRoles_Name", SqlDbType.VarChar, 50, SecurityRoles_Name);
			Input(p, "@SecurityRoles_Application", SqlDbType.VarChar, 20, SecurityRoles_Application);
		}

		public usp_SelectSecurityRolesBySecurityRoles_NameRowCollection Execute()
		{
			usp_SelectSecurityRolesBySecurityRoles_NameRowCollection rows = new usp_SelectSecurityRolesBySecurityRoles_NameRowCollection();
			// Each reader row becomes one row object whose constructor reads columns by position
			// and leaves any NULL column at its Null default.
			Run(delegate(SqlDataReader reader) { rows.Add(new usp_SelectSecurityRolesBySecurityRoles_NameRow(reader)); });
			return rows;
		}
	}

	/// <summary>
	/// Represents the [dbo].[usp_UpdateSecurityRole] stored procedure: updates the [dbo].[SecurityRoles] record with the given [SecurityRoles_ID].
	/// </summary>
	public class usp_UpdateSecurityRole : SqlProcedure
	{
		public usp_UpdateSecurityRole(string connectionString) : base(connectionString) { }

		/// <summary>
		/// All five properties are sent on every call; one left unset goes to the procedure as
		/// NULL.
		/// </summary>
		public SqlInt32 SecurityRoles_ID { get; set; }
		public SqlString SecurityRoles_Name { get; set; }
		public SqlString SecurityRoles_Authorization { get; set; }
		public SqlString SecurityRoles_Application { get; set; }
		public SqlString SecurityRoles_Description { get; set; }

		protected override string ProcedureName { get { return "[dbo].[usp_UpdateSecurityRole]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			// Size 0 makes Input leave Size unset, which suits a fixed-size type such as Int.
			Input(p, "@SecurityRoles_ID", SqlDbType.Int, 0, SecurityRoles_ID);
			Input(p, "@SecurityRoles_Name", SqlDbType.VarChar, 50, SecurityRoles_Name);
			Input(p, "@SecurityRoles_Authorization", SqlDbType.VarChar, 800, SecurityRoles_Authorization);
			Input(p, "@SecurityRoles_Application", SqlDbType.VarChar, 20, SecurityRoles_Application);
			Input(p, "@SecurityRoles_Description", SqlDbType.VarChar, 500, SecurityRoles_Description);
		}

		/// <summary>
		/// Passing null makes Run use ExecuteNonQuery; the procedure's return code is then read
		/// from ReturnValue.
		/// </summary>
		public void Execute() { Run(null); }
	}

	/// <summary>
	/// Represents the [dbo].[usp_DeleteSecurityRoleByName] stored procedure: deletes a role of one application and its user links.
	/// </summary>
	public class usp_DeleteSecurityRoleByName : SqlProcedure
	{
		public usp_DeleteSecurityRoleByName(string connectionString) : base(connectionString) { }

		public SqlString SecurityRoles_Name { get; set; }
		public SqlString SecurityRoles_Application { get; set; }

		protected override string ProcedureName { get { return "[dbo].[usp_DeleteSecurityRoleByName]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			Input(p, "@SecurityRoles_Name", SqlDbType.VarChar, 50, SecurityRoles_Name);
			Input(p, "@SecurityRoles_Application", SqlDbType.VarChar, 20, SecurityRoles_Application);
		}

		public void Execute() { Run(null); }
	}

	/// <summary>
	/// Represents the [dbo].[_SecurityUserRoles_GetUserRoles] stored procedure: the roles linked to a user in [dbo].[SecurityUserRoles].
	/// </summary>
	public class _SecurityUserRoles_GetUserRoles : SqlProcedure
	{
		public _SecurityUserRoles_GetUserRoles(string connectionString) : base(connectionString) { }

		public SqlInt32 UserID { get; set; }

		protected override string ProcedureName { get { return "[dbo].[_SecurityUserRoles_GetUserRoles]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			// UserID is the only input; a Null UserID is sent as NULL.
			Input(p, "@UserID", SqlDbType.Int, 0, UserID);
		}

		public _SecurityUserRoles_GetUserRolesRowCollection Execute()
		{
			_SecurityUserRoles_GetUserRolesRowCollection rows = new _SecurityUserRoles_GetUserRolesRowCollection();
			// Rows are built with _SecurityUserRoles_GetUserRolesRow, which reads the same
			// positions as the role rows: ID, Name, Authorization and Description, skipping
			// position 3.
			Run(delegate(SqlDataReader reader) { rows.Add(new _SecurityUserRoles_GetUserRolesRow(reader)); });
			return rows;
		}
	}

	/// <summary>
	/// Represents the [dbo].[usp_DeleteSecurityUserRolesByUser] stored procedure: deletes the role links of a user in [dbo].[SecurityUserRoles].
	/// </summary>
	public class usp_DeleteSecurityUserRolesByUser : SqlProcedure
	{
		public usp_DeleteSecurityUserRolesByUser(string connectionString) : base(connectionString) { }

		public SqlInt32 SecurityUserRoles_UserID { get; set; }

		protected override string ProcedureName { get { return "[dbo].[usp_DeleteSecurityUserRolesByUser]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			Input(p, "@SecurityUserRoles_UserID", SqlDbType.Int, 0, SecurityUserRoles_UserID);
		}

		/// <summary>
		/// Runs as a non-query; the outcome of the delete is visible here only through ReturnValue,
		/// and a SQL error surfaces as a SqlException from Run.
		/// </summary>
		public void Execute() { Run(null); }
	}
}
