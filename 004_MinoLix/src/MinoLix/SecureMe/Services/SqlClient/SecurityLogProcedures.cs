/*
 * Wraps one security-log stored procedure per class. Each class names its procedure in
 * ProcedureName and maps its properties to input parameters in AddParameters through Input, with a
 * type and size per parameter. Execute passes Run either null, for the insert and the purge, or a
 * callback that builds a row from the reader and adds it to a typed collection that Execute
 * returns. AddParameters reads the properties, so set them before calling Execute.
 */
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Represents the [dbo].[usp_InsertSecurityLog] stored procedure: inserts one row into [dbo].[SecurityLog].
	/// </summary>
	public class usp_InsertSecurityLog : SqlProcedure
	{
		public usp_InsertSecurityLog(string connectionString) : base(connectionString) { }

		/// <summary>
		/// SqlByte matches the TinyInt parameter, so the type ranges from 0 to 255. Any SqlTypes
		/// property left unset holds its type's Null value.
		/// </summary>
		public SqlByte SecurityLog_Type { get; set; }
		public SqlDateTime SecurityLog_Date { get; set; }
		public SqlDateTime SecurityLog_Time { get; set; }
		public SqlString SecurityLog_Source { get; set; }
		public SqlString SecurityLog_Category { get; set; }
		public SqlString SecurityLog_User { get; set; }
		public SqlString SecurityLog_Computer { get; set; }
		public SqlString SecurityLog_Description { get; set; }
		public SqlString SecurityLog_Data { get; set; }
		public SqlString SecurityLog_Application { get; set; }

		protected override string ProcedureName { get { return "[dbo].[usp_InsertSecurityLog]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			// The fixed-size types TinyInt and DateTime pass 0 as their size. The VarChar sizes
			// (100, 50, 500, 20) give each text column its width; 20 for the application matches
			// AppCode in the query procedures below.
			Input(p, "@SecurityLog_Type", SqlDbType.TinyInt, 0, SecurityLog_Type);
			Input(p, "@SecurityLog_Date", SqlDbType.DateTime, 0, SecurityLog_Date);
			Input(p, "@SecurityLog_Time", SqlDbType.DateTime, 0, SecurityLog_Time);
			Input(p, "@SecurityLog_Source", SqlDbType.VarChar, 100, SecurityLog_Source);
			Input(p, "@SecurityLog_Category", SqlDbType.VarChar, 100, SecurityLog_Category);
			Input(p, "@SecurityLog_User", SqlDbType.VarChar, 50, SecurityLog_User);
			Input(p, "@SecurityLog_Computer", SqlDbType.VarChar, 50, SecurityLog_Computer);
			Input(p, "@SecurityLog_Description", SqlDbType.VarChar, 500, SecurityLog_Description);
			Input(p, "@SecurityLog_Data", SqlDbType.VarChar, 500, SecurityLog_Data);
			Input(p, "@SecurityLog_Application", SqlDbType.VarChar, 20, SecurityLog_Application);
		}

		/// <summary>
		/// No row callback is passed, because the insert reads no rows back.
		/// </summary>
		public void Execute() { Run(null); }
	}

	/// <summary>
	/// Represents the [dbo].[_SecurityLog_Purge] stored procedure: deletes every row of [dbo].[SecurityLog].
	/// </summary>
	public class _SecurityLog_Purge : SqlProcedure
	{
		public _SecurityLog_Purge(string connectionString) : base(connectionString) { }

		protected override string ProcedureName { get { return "[dbo].[_SecurityLog_Purge]"; } }

		/// <summary>
		/// The purge takes no parameters, so nothing is added.
		/// </summary>
		protected override void AddParameters(SqlParameterCollection p) { }

		public void Execute() { Run(null); }
	}

	/// <summary>
	/// Represents the [dbo].[_SecurityLog_ByUser] stored procedure: the log rows of one user and application.
	/// </summary>
	public class _SecurityLog_ByUser : SqlProcedure
	{
		public _SecurityLog_ByUser(string connectionString) : base(connectionString) { }

		public SqlString AppCode { get; set; }
		public SqlString UserName { get; set; }

		protected override string ProcedureName { get { return "[dbo].[_SecurityLog_ByUser]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			// The widths match the log columns: 20 like SecurityLog_Application and 50 like
			// SecurityLog_User.
			Input(p, "@AppCode", SqlDbType.VarChar, 20, AppCode);
			Input(p, "@UserName", SqlDbType.VarChar, 50, UserName);
		}

		public _SecurityLog_ByUserRowCollection Execute()
		{
			_SecurityLog_ByUserRowCollection rows = new _SecurityLog_ByUserRowCollection();
			// The anonymous method captures rows, so each record it is handed becomes one
			// _SecurityLog_ByUserRow in the returned list; with no records the collection comes
			// back empty.
			Run(delegate(SqlDataReader reader) { rows.Add(new _SecurityLog_ByUserRow(reader)); });
			return rows;
		}
	}

	/// <summary>
	/// Represents the [dbo].[_SecurityLog_ByDate] stored procedure: the log rows of one application from StartDate to EndDate.
	/// </summary>
	public class _SecurityLog_ByDate : SqlProcedure
	{
		public _SecurityLog_ByDate(string connectionString) : base(connectionString) { }

		public SqlDateTime StartDate { get; set; }
		public SqlDateTime EndDate { get; set; }
		public SqlString AppCode { get; set; }

		protected override string ProcedureName { get { return "[dbo].[_SecurityLog_ByDate]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			// If StartDate or EndDate is left unset, it goes to Input as SqlDateTime.Null.
			Input(p, "@StartDate", SqlDbType.DateTime, 0, StartDate);
			Input(p, "@EndDate", SqlDbType.DateTime, 0, EndDate);
			Input(p, "@AppCode", SqlDbType.VarChar, 20, AppCode);
		}

		public _SecurityLog_ByDateRowCollection Execute()
		{
			_SecurityLog_ByDateRowCollection rows = new _SecurityLog_ByDateRowCollection();
			// This uses the same collecting pattern, building one _SecurityLog_ByDateRow per
			// record.
			Run(delegate(SqlDataReader reader) { rows.Add(new _SecurityLog_ByDateRow(reader)); });
			return rows;
		}
	}

	/// <summary>
	/// Represents the [dbo].[_SecurityLog_ByDescription] stored procedure: the log rows of one application whose description contains the text.
	/// </summary>
	public class _SecurityLog_ByDescription : SqlProcedure
	{
		public _SecurityLog_ByDescription(string connectionString) : base(connectionString) { }

		public SqlString Description { get; set; }
		public SqlString AppCode { get; set; }

		protected override string ProcedureName { get { return "[dbo].[_SecurityLog_ByDescription]"; } }

		protected override void AddParameters(SqlParameterCollection p)
		{
			// The search text has the same 500 width as SecurityLog_Description, so any text that
			// fits a description fits this filter.
			Input(p, "@Description", SqlDbType.VarChar, 500, Description);
			Input(p, "@AppCode", SqlDbType.VarChar, 20, AppCode);
		}

		public _SecurityLog_ByDescriptionRowCollection Execute()
		{
			_SecurityLog_ByDescriptionRowCollection rows = new _SecurityLog_ByDescriptionRowCollection();
			// This uses the same collecting pattern, building one _SecurityLog_ByDescriptionRow
			// per record; no match gives an empty collection.
			Run(delegate(SqlDataReader reader) { rows.Add(new _SecurityLog_ByDescriptionRow(reader)); });
			return rows;
		}
	}
}
