using System;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data;
using Utilities;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Represents the [dbo].[usp_InsertSecurityUserRole] stored procedure
	/// </summary>
	
	public  class usp_InsertSecurityUserRole
	{
	
	#region Private Fields
	
		/// <summary>
		/// Stays 0 until a run yields a non-null return code, and keeps the previous run's code if
		/// a later run yields none.
		/// </summary>
		protected int _returnValue;
		
		// Indicates whether the SecurityUserRoles_UserID property has been set
		protected bool _securityUserRoles_UserIDSet;
		// Indicates whether the SecurityUserRoles_RoleID property has been set
		protected bool _securityUserRoles_RoleIDSet;
		// Indicates whether the SecurityUserRoles_ID property has been set
		protected bool _securityUserRoles_IDSet;
	
		protected string _connectionString = string.Empty;
		/// <summary>
		/// Stays -1 until Execute runs. ExecuteNonQuery also returns -1 when the procedure
		/// suppresses row counts, so -1 does not prove the command never ran.
		/// </summary>
		protected int _recordsAffected = -1;
		
		/// <summary>
		/// These start as SQL NULL, not 0. The matching *Set flag tells an explicitly assigned NULL
		/// apart from a value nobody touched.
		/// </summary>
		protected SqlInt32 _securityUserRoles_UserID = SqlInt32.Null;
		protected SqlInt32 _securityUserRoles_RoleID = SqlInt32.Null;
		protected SqlInt32 _securityUserRoles_ID = SqlInt32.Null;
	#endregion
	
	#region Constructors
	
		public usp_InsertSecurityUserRole()
		{
		}
		
		/// <summary>
		/// An empty connection string is only caught when Execute opens the connection, not here.
		/// </summary>
		public usp_InsertSecurityUserRole(string connectionString)
		{
			ConnectionString = connectionString;
		}
		
	#endregion
	
	#region Static Constructor
		static usp_InsertSecurityUserRole()
		{
		}
	#endregion

	#region Public Properties

		/// <summary>
		/// Gets or sets the ConnectionString property
		///  for the stored procedure. If the value of the 
		/// connectionString parameter has not been passed,
		/// this property will be used to connect to the database.
		/// </summary>
		/// <remarks>
		/// This allows for setting the connection string once
		/// and executing the stored procedure many times without
		/// passing the connectionString parameter.
		/// </remarks>
		public string ConnectionString
		{
			get{ return _connectionString; }
			set{ _connectionString = value; }
		}

		/// <summary>
		/// Gets the return value for the stored procedure.
		/// </summary>
		public int ReturnValue
		{
			get{ return _returnValue; }
		}

		/// <summary>
		/// Gets the number of rows affected by the stored procedure.
		/// </summary>
		public int RecordsAffected
		{
			get{ return _recordsAffected; }
		}

		/// <summary>
		/// Gets or sets the SecurityUserRoles_UserID stored procedure parameter.
		/// </summary>
		public SqlInt32 SecurityUserRoles_UserID
		{
			get{ return _securityUserRoles_UserID; }
			// Any assignment, even SqlInt32.Null, marks the parameter as set so Execute sends it
			// as an explicit NULL.
			set
			{ 
				_securityUserRoles_UserID = value;
				_securityUserRoles_UserIDSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUserRoles_RoleID stored procedure parameter.
		/// </summary>
		public SqlInt32 SecurityUserRoles_RoleID
		{
			get{ return _securityUserRoles_RoleID; }
			set
			{ 
				_securityUserRoles_RoleID = value;
				_securityUserRoles_RoleIDSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUserRoles_ID stored procedure parameter.
		/// </summary>
		public SqlInt32 SecurityUserRoles_ID
		{
			get{ return _securityUserRoles_ID; }
			set
			{ 
				_securityUserRoles_ID = value;
				_securityUserRoles_IDSet = true;
			}
		}

	#endregion


	#region Public Methods
		
		/// <summary>
		/// Opens a new connection for each call and always closes and disposes it, even when the
		/// command throws. No transaction is used, so each call commits on its own.
		/// </summary>
		public virtual void Execute()
		{
			SqlCommand cmd = new SqlCommand();
			SqlConnection cn = new SqlConnection(ConnectionString);
		
			try
			{
				cmd.Connection = cn;
				cmd.CommandText = TextHelpers.DecodeBase64Unicode("WwBkAGIAbwBdAC4AWwB1AHMAcABfAEkAbgBzAGUAcgB0AFMAZQBjAHUAcgBpAHQAeQBVAHMAZQByAFIAbwBsAGUAXQA=");
				cmd.CommandType = CommandType.StoredProcedure;
                
				 // SqlParameter for return value
				SqlParameter returnValueParam = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABSAEUAVABVAFIATgBfAFYAQQBMAFUARQA="), SqlDbType.Int); 
				returnValueParam.Direction = ParameterDirection.ReturnValue;
                
				// SqlParameter for @SecurityUserRoles_UserID
				SqlParameter prm_SecurityUserRoles_UserID = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBSAG8AbABlAHMAXwBVAHMAZQByAEkARAA="), SqlDbType.Int);
				prm_SecurityUserRoles_UserID.Direction = ParameterDirection.Input;
				// A parameter that was never set and is still NULL gets no Value. SqlClient then
				// sends it as DEFAULT, so the procedure's own default applies instead of NULL.
				if (_securityUserRoles_UserIDSet || !SecurityUserRoles_UserID.IsNull)
				{
					prm_SecurityUserRoles_UserID.Value = SecurityUserRoles_UserID;
				}

				// SqlParameter for @SecurityUserRoles_RoleID
				SqlParameter prm_SecurityUserRoles_RoleID = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBSAG8AbABlAHMAXwBSAG8AbABlAEkARAA="), SqlDbType.Int);
				prm_SecurityUserRoles_RoleID.Direction = ParameterDirection.Input;
				if (_securityUserRoles_RoleIDSet || !SecurityUserRoles_RoleID.IsNull)
				{
					prm_SecurityUserRoles_RoleID.Value = SecurityUserRoles_RoleID;
				}

				// SqlParameter for @SecurityUserRoles_ID
				SqlParameter prm_SecurityUserRoles_ID = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBSAG8AbABlAHMAXwBJAEQA"), SqlDbType.Int);
				// An ID the caller assigned is sent in as well as read back. Otherwise the
				// parameter is output-only, so the procedure alone supplies the new link's id.
				if (_securityUserRoles_IDSet)
				{
					prm_SecurityUserRoles_ID.Direction = ParameterDirection.InputOutput;
				}
				else
				{
					prm_SecurityUserRoles_ID.Direction = ParameterDirection.Output;
				}
				if (_securityUserRoles_IDSet || !SecurityUserRoles_ID.IsNull)
				{
					prm_SecurityUserRoles_ID.Value = SecurityUserRoles_ID;
				}

				// Execute the command
				cn.Open();

				_recordsAffected = cmd.ExecuteNonQuery();

				// The cast assumes an int return code. A null or DBNull return leaves _returnValue
				// unchanged.
				if (returnValueParam.Value != null && returnValueParam.Value != DBNull.Value)
					_returnValue = (int)returnValueParam.Value;

				// The output value may come back as SqlInt32, a boxed int or DBNull, so each form
				// is mapped onto SecurityUserRoles_ID. DBNull becomes SqlInt32.Null.
				if (prm_SecurityUserRoles_ID != null && prm_SecurityUserRoles_ID.Value != null)
				{
					if (prm_SecurityUserRoles_ID.Value is SqlInt32)
						SecurityUserRoles_ID = (SqlInt32)prm_SecurityUserRoles_ID.Value;
					else if (prm_SecurityUserRoles_ID.Value != DBNull.Value)
						SecurityUserRoles_ID = new SqlInt32((int)prm_SecurityUserRoles_ID.Value);
					else
						SecurityUserRoles_ID = SqlInt32.Null;
				}
				else
				{
					SecurityUserRoles_ID = SqlInt32.Null;
				}
			}
			finally
			{
				// Close only when Open succeeded; Dispose runs either way. If Open or the command
				// throws, the exception still propagates after cleanup.
				if (cn.State == ConnectionState.Open)
				{
					cn.Close();
				}
				cn.Dispose();
				cmd.Dispose();
			}
		}


		/// <summary>
		/// Executes the stored procedure against the database using the current property values.
		/// SecurityUserRoles_ID parameter is passed by reference
		/// </summary>
		/// <param name="connectionString">Sql connection string. Will be used to connect to the database. 
		/// Overrides the current ConnectionString property.</param>
		/// <param name="securityUserRoles_UserID">Pass-through parameter for @SecurityUserRoles_UserID stored procedure parameter.</param>
		/// <param name="securityUserRoles_RoleID">Pass-through parameter for @SecurityUserRoles_RoleID stored procedure parameter.</param>
		/// <param name="securityUserRoles_ID">Parameter will be passed by reference. 
		/// Pass-through parameter for @SecurityUserRoles_ID stored procedure parameter.</param>
		public static void Execute(string connectionString, SqlInt32 securityUserRoles_UserID, SqlInt32 securityUserRoles_RoleID, ref SqlInt32 securityUserRoles_ID)
		{
			// A fresh instance per call, so no flags or results carry over between static calls.
			usp_InsertSecurityUserRole procedure = new usp_InsertSecurityUserRole();
			procedure.ConnectionString = connectionString;
			procedure.SecurityUserRoles_UserID = securityUserRoles_UserID;
			procedure.SecurityUserRoles_RoleID = securityUserRoles_RoleID;
			// Assigning the ref value marks the ID as set, which always makes the parameter
			// InputOutput here, even when the value is NULL.
			procedure.SecurityUserRoles_ID = securityUserRoles_ID;
			procedure.Execute();
			// Copies the id produced by the procedure back to the caller. If Execute throws, the
			// caller's variable is left unchanged.
			securityUserRoles_ID = procedure.SecurityUserRoles_ID;
		}

	#endregion

	}
}
