/*
 * Wraps the user-related stored procedures on top of SqlProcedure.Run, which opens a connection
 * per call, adds the return-value parameter, then adds the parameters listed by AddParameters.
 * Reader wrappers build fresh row collections from each result row; the others run as non-queries.
 * In this file, only _SecurityUsers_GetUserID has an output parameter: Run calls ReadOutputs after
 * execution, and ReadOutputs copies that parameter into UserID. SecurityUsersIsPasswordUnique
 * reports its answer through ReturnValue.
 */
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Represents the [dbo].[usp_DeleteSecurityUserByName] stored procedure: deletes a user of [dbo].[SecurityUsers] and the user's role links.
	/// </summary>
	public class usp_DeleteSecurityUserByName : SqlProcedure
	{
		public usp_DeleteSecurityUserByName(string connectionString) : base(connectionString) { }

		public SqlString SecurityUsers_UserName { get; set; }

		protected override string ProcedureName { get { return "[dbo].[usp_DeleteSecurityUserByName]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			Input(p, "@SecurityUsers_UserName", SqlDbType.VarChar, 50, SecurityUsers_UserName);
		}

		/// <summary>
		/// Runs as a non-query; a SQL error raised by the procedure surfaces as a SqlException from
		/// Run.
		/// </summary>
		public void Execute() { Run(null); }
	}

	/// <summary>
	/// Represents the [dbo].[_SecurityUsers_GetUserID] stored procedure: returns the ID of a user name in the [UserID] output parameter.
	/// </summary>
	public class _SecurityUsers_GetUserID : SqlProcedure
	{
		public _SecurityUsers_GetUserID(string connectionString) : base(connectionString) { }

		public SqlString UserName { get; set; }
		public SqlInt32 UserID { get; set; }

		protected override string ProcedureName { get { return "[dbo].[_SecurityUsers_GetUserID]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			Input(p, "@UserName", SqlDbType.VarChar, 50, UserName);
			// Output adds no value and no size; an Int parameter needs neither.
			Output(p, "@UserID", SqlDbType.Int);
		}

		protected override void ReadOutputs(SqlParameterCollection p)
		{
			// ReadOutputs runs inside Run after ExecuteNonQuery has finished, so the output
			// parameter has been filled by the time it is read here.
			object value = p["@UserID"].Value;
			// If the procedure leaves @UserID unset, it comes back as DBNull, fails the int test
			// and becomes SqlInt32.Null; a returned 42 becomes SqlInt32 42.
			UserID = value is int ? new SqlInt32((int)value) : SqlInt32.Null;
		}

		public void Execute() { Run(null); }
	}

	/// <summary>
	/// Represents the [dbo].[_SecurityUsers_GetUserList] stored procedure: the user names of [dbo].[SecurityUsers].
	/// </summary>
	public class _SecurityUsers_GetUserList : SqlProcedure
	{
		public _SecurityUsers_GetUserList(string connectionString) : base(connectionString) { }

		protected override string ProcedureName { get { return "[dbo].[_SecurityUsers_GetUserList]"; } }

		protected override void AddParameters(SqlParameterCollection p) { }

		public _SecurityUsers_GetUserListRowCollection Execute()
		{
			_SecurityUsers_GetUserListRowCollection rows = new _SecurityUsers_GetUserListRowCollection();
			// Each reader row becomes one _SecurityUsers_GetUserListRow; a result with no rows
			// gives an empty collection.
			Run(delegate(SqlDataReader reader) { rows.Add(new _SecurityUsers_GetUserListRow(reader)); });
			return rows;
		}
	}

	/// <summary>
	/// Represents the [dbo].[_SecurityUsers_GetUserListItems] stored procedure: ID, names and notes of every user.
	/// </summary>
	public class _SecurityUsers_GetUserListItems : SqlProcedure
	{
		public _SecurityUsers_GetUserListItems(string connectionString) : base(connectionString) { }

		protected override string ProcedureName { get { return "[dbo].[_SecurityUsers_GetUserListItems]"; } }

		protected override void AddParameters(SqlParameterCollection p) { }

		public _SecurityUsers_GetUserListItemsRowCollection Execute()
		{
			_SecurityUsers_GetUserListItemsRowCollection rows = new _SecurityUsers_GetUserListItemsRowCollection();
			// Rows read columns 0 to 4 by position (ID, first name, last name, user name, notes),
			// so the procedure's select list must keep that order; NULL columns stay Null.
			Run(delegate(SqlDataReader reader) { rows.Add(new _SecurityUsers_GetUserListItemsRow(reader)); });
			return rows;
		}
	}

	/// <summary>
	/// Represents the [dbo].[usp_UpdateSecurityUser] stored procedure: updates the [dbo].[SecurityUsers] record with the given [SecurityUsers_ID].
	/// </summary>
	public class usp_UpdateSecurityUser : SqlProcedure
	{
		public usp_UpdateSecurityUser(string connectionString) : base(connectionString) { }

		/// <summary>
		/// All fourteen properties are sent on each call; one left unset keeps its SqlTypes
		/// default, which is Null, and reaches the procedure as NULL.
		/// </summary>
		public SqlInt32 SecurityUsers_ID { get; set; }
		public SqlString SecurityUsers_FirstName { get; set; }
		public SqlString SecurityUsers_LastName { get; set; }
		public SqlString SecurityUsers_Initial { get; set; }
		public SqlString SecurityUsers_UserName { get; set; }
		public SqlString SecurityUsers_Password { get; set; }
		public SqlBoolean SecurityUsers_ResetPwd { get; set; }
		public SqlString SecurityUsers_Notes { get; set; }
		public SqlString SecurityUsers_ExtendedProp { get; set; }
		public SqlDateTime SecurityUsers_PasswordDate { get; set; }
		public SqlBoolean SecurityUsers_Disabled { get; set; }
		public SqlBoolean SecurityUsers_NoPwdExpiration { get; set; }
		public SqlDateTime SecurityUsers_LockoutStart { get; set; }
		public SqlString SecurityUsers_PwdHx { get; set; }

		protected override string ProcedureName { get { return "[dbo].[usp_UpdateSecurityUser]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			Input(p, "@SecurityUsers_ID", SqlDbType.Int, 0, SecurityUsers_ID);
			Input(p, "@SecurityUsers_FirstName", SqlDbType.VarChar, 50, SecurityUsers_FirstName);
			Input(p, "@SecurityUsers_LastName", SqlDbType.VarChar, 50, SecurityUsers_LastName);
			Input(p, "@SecurityUsers_Initial", SqlDbType.VarChar, 50, SecurityUsers_Initial);
			Input(p, "@SecurityUsers_UserName", SqlDbType.VarChar, 50, SecurityUsers_UserName);
			// Password and PwdHx are declared VarChar(350); a longer string is cut to 350
			// characters when sent.
			Input(p, "@SecurityUsers_Password", SqlDbType.VarChar, 350, SecurityUsers_Password);
			// SqlBoolean maps to Bit, and a Null value goes as NULL rather than as false.
			Input(p, "@SecurityUsers_ResetPwd", SqlDbType.Bit, 0, SecurityUsers_ResetPwd);
			// Text parameters pass size 0, so Input leaves Size unset and SqlClient takes the size
			// from the value itself.
			Input(p, "@SecurityUsers_Notes", SqlDbType.Text, 0, SecurityUsers_Notes);
			Input(p, "@SecurityUsers_ExtendedProp", SqlDbType.Text, 0, SecurityUsers_ExtendedProp);
			Input(p, "@SecurityUsers_PasswordDate", SqlDbType.DateTime, 0, SecurityUsers_PasswordDate);
			Input(p, "@SecurityUsers_Disabled", SqlDbType.Bit, 0, SecurityUsers_Disabled);
			Input(p, "@SecurityUsers_NoPwdExpiration", SqlDbType.Bit, 0, SecurityUsers_NoPwdExpiration);
			Input(p, "@SecurityUsers_LockoutStart", SqlDbType.DateTime, 0, SecurityUsers_LockoutStart);
			Input(p, "@SecurityUsers_PwdHx", SqlDbType.VarChar, 350, SecurityUsers_PwdHx);
		}

		public void Execute() { Run(null); }
	}

	/// <summary>
	/// Represents the [dbo].[_SecurityUsers_LockOut] stored procedure: stores Date as the user's [SecurityUsers_LockoutStart].
	/// </summary>
	public class _SecurityUsers_LockOut : SqlProcedure
	{
		public _SecurityUsers_LockOut(string connectionString) : base(connectionString) { }

		/// <summary>
		/// SqlDateTime only holds SQL Server's datetime range, so converting an out-of-range
		/// DateTime throws before any call is made.
		/// </summary>
		public SqlDateTime Date { get; set; }
		public SqlString UserName { get; set; }

		protected override string ProcedureName { get { return "[dbo].[_SecurityUsers_LockOut]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			Input(p, "@Date", SqlDbType.DateTime, 0, Date);
			Input(p, "@UserName", SqlDbType.VarChar, 50, UserName);
		}

		public void Execute() { Run(null); }
	}

	/// <summary>
	/// Represents the [dbo].[SecurityUsersIsPasswordUnique] stored procedure: returns 1 when no more than one user has this stored password.
	/// </summary>
	public class SecurityUsersIsPasswordUnique : SqlProcedure
	{
		public SecurityUsersIsPasswordUnique(string connectionString) : base(connectionString) { }

		public SqlString EncryptedPassword { get; set; }

		protected override string ProcedureName { get { return "[dbo].[SecurityUsersIsPasswordUnique]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			Input(p, "@EncryptedPassword", SqlDbType.VarChar, 350, EncryptedPassword);
		}

		/// <summary>
		/// Execute returns nothing; read the answer from ReturnValue afterwards, which Run fills
		/// from the procedure's return code.
		/// </summary>
		public void Execute() { Run(null); }
	}
}
