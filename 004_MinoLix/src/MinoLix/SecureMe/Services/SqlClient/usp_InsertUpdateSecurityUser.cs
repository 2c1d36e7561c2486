using System;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data;
using Utilities;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Represents the [dbo].[usp_InsertUpdateSecurityUser] stored procedure
	/// </summary>
	
	public  class usp_InsertUpdateSecurityUser
	{
	
	#region Private Fields
	
		/// <summary>
		/// Stays 0 until a run yields a non-null return code, and is not reset between runs on the
		/// same instance.
		/// </summary>
		protected int _returnValue;
		
		// Indicates whether the SecurityUsers_ID property has been set
		protected bool _securityUsers_IDSet;
		// Indicates whether the SecurityUsers_FirstName property has been set
		protected bool _securityUsers_FirstNameSet;
		// Indicates whether the SecurityUsers_LastName property has been set
		protected bool _securityUsers_LastNameSet;
		// Indicates whether the SecurityUsers_Initial property has been set
		protected bool _securityUsers_InitialSet;
		// Indicates whether the SecurityUsers_UserName property has been set
		protected bool _securityUsers_UserNameSet;
		// Indicates whether the SecurityUsers_Password property has been set
		protected bool _securityUsers_PasswordSet;
		// Indicates whether the SecurityUsers_ResetPwd property has been set
		protected bool _securityUsers_ResetPwdSet;
		// Indicates whether the SecurityUsers_Notes property has been set
		protected bool _securityUsers_NotesSet;
		// Indicates whether the SecurityUsers_ExtendedProp property has been set
		protected bool _securityUsers_ExtendedPropSet;
		// Indicates whether the SecurityUsers_PasswordDate property has been set
		protected bool _securityUsers_PasswordDateSet;
		// Indicates whether the SecurityUsers_Disabled property has been set
		protected bool _securityUsers_DisabledSet;
		// Indicates whether the SecurityUsers_NoPwdExpiration property has been set
		protected bool _securityUsers_NoPwdExpirationSet;
		// Indicates whether the SecurityUsers_LockoutStart property has been set
		protected bool _securityUsers_LockoutStartSet;
		// Indicates whether the SecurityUsers_PwdHx property has been set
		protected bool _securityUsers_PwdHxSet;
	
		protected string _connectionString = string.Empty;
		/// <summary>
		/// Stays -1 until Execute runs. ExecuteNonQuery also returns -1 when the procedure
		/// suppresses row counts.
		/// </summary>
		protected int _recordsAffected = -1;
		
		/// <summary>
		/// Every field starts as SQL NULL. The *Set flags above separate an explicit NULL from an
		/// untouched parameter, which matters because untouched parameters are sent as DEFAULT.
		/// </summary>
		protected SqlInt32 _securityUsers_ID = SqlInt32.Null;
		protected SqlString _securityUsers_FirstName = SqlString.Null;
		protected SqlString _securityUsers_LastName = SqlString.Null;
		protected SqlString _securityUsers_Initial = SqlString.Null;
		protected SqlString _securityUsers_UserName = SqlString.Null;
		protected SqlString _securityUsers_Password = SqlString.Null;
		protected SqlBoolean _securityUsers_ResetPwd = SqlBoolean.Null;
		protected SqlString _securityUsers_Notes = SqlString.Null;
		protected SqlString _securityUsers_ExtendedProp = SqlString.Null;
		protected SqlDateTime _securityUsers_PasswordDate = SqlDateTime.Null;
		protected SqlBoolean _securityUsers_Disabled = SqlBoolean.Null;
		protected SqlBoolean _securityUsers_NoPwdExpiration = SqlBoolean.Null;
		protected SqlDateTime _securityUsers_LockoutStart = SqlDateTime.Null;
		protected SqlString _securityUsers_PwdHx = SqlString.Null;
	#endregion
	
	#region Constructors
	
		public usp_InsertUpdateSecurityUser()
		{
		}
		
		/// <summary>
		/// The connection string is not validated here. An empty or bad value fails only when
		/// Execute opens the connection.
		/// </summary>
		public usp_InsertUpdateSecurityUser(string connectionString)
		{
			ConnectionString = connectionString;
		}
		
	#endregion
	
	#region Static Constructor
		static usp_InsertUpdateSecurityUser()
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
		/// Gets or sets the SecurityUsers_ID stored procedure parameter.
		/// </summary>
		public SqlInt32 SecurityUsers_ID
		{
			get{ return _securityUsers_ID; }
			set
			{ 
				// Assigning any value, including a Null, marks the parameter as set, so Execute
				// sends it instead of leaving it to the procedure default. The same rule holds for
				// every setter below.
				_securityUsers_ID = value;
				_securityUsers_IDSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_FirstName stored procedure parameter.
		/// </summary>
		public SqlString SecurityUsers_FirstName
		{
			get{ return _securityUsers_FirstName; }
			set
			{ 
				_securityUsers_FirstName = value;
				_securityUsers_FirstNameSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_LastName stored procedure parameter.
		/// </summary>
		public SqlString SecurityUsers_LastName
		{
			get{ return _securityUsers_LastName; }
			set
			{ 
				_securityUsers_LastName = value;
				_securityUsers_LastNameSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_Initial stored procedure parameter.
		/// </summary>
		public SqlString SecurityUsers_Initial
		{
			get{ return _securityUsers_Initial; }
			set
			{ 
				_securityUsers_Initial = value;
				_securityUsers_InitialSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_UserName stored procedure parameter.
		/// </summary>
		public SqlString SecurityUsers_UserName
		{
			get{ return _securityUsers_UserName; }
			set
			{ 
				_securityUsers_UserName = value;
				_securityUsers_UserNameSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_Password stored procedure parameter.
		/// </summary>
		public SqlString SecurityUsers_Password
		{
			get{ return _securityUsers_Password; }
			set
			{ 
				_securityUsers_Password = value;
				_securityUsers_PasswordSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_ResetPwd stored procedure parameter.
		/// </summary>
		public SqlBoolean SecurityUsers_ResetPwd
		{
			get{ return _securityUsers_ResetPwd; }
			set
			{ 
				_securityUsers_ResetPwd = value;
				_securityUsers_ResetPwdSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_Notes stored procedure parameter.
		/// </summary>
		public SqlString SecurityUsers_Notes
		{
			get{ return _securityUsers_Notes; }
			set
			{ 
				_securityUsers_Notes = value;
				_securityUsers_NotesSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_ExtendedProp stored procedure parameter.
		/// </summary>
		public SqlString SecurityUsers_ExtendedProp
		{
			get{ return _securityUsers_ExtendedProp; }
			set
			{ 
				_securityUsers_ExtendedProp = value;
				_securityUsers_ExtendedPropSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_PasswordDate stored procedure parameter.
		/// </summary>
		public SqlDateTime SecurityUsers_PasswordDate
		{
			get{ return _securityUsers_PasswordDate; }
			set
			{ 
				_securityUsers_PasswordDate = value;
				_securityUsers_PasswordDateSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_Disabled stored procedure parameter.
		/// </summary>
		public SqlBoolean SecurityUsers_Disabled
		{
			get{ return _securityUsers_Disabled; }
			set
			{ 
				_securityUsers_Disabled = value;
				_securityUsers_DisabledSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_NoPwdExpiration stored procedure parameter.
		/// </summary>
		public SqlBoolean SecurityUsers_NoPwdExpiration
		{
			get{ return _securityUsers_NoPwdExpiration; }
			set
			{ 
				_securityUsers_NoPwdExpiration = value;
				_securityUsers_NoPwdExpirationSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_LockoutStart stored procedure parameter.
		/// </summary>
		public SqlDateTime SecurityUsers_LockoutStart
		{
			get{ return _securityUsers_LockoutStart; }
			set
			{ 
				_securityUsers_LockoutStart = value;
				_securityUsers_LockoutStartSet = true;
			}
		}

		/// <summary>
		/// Gets or sets the SecurityUsers_PwdHx stored procedure parameter.
		/// </summary>
		public SqlString SecurityUsers_PwdHx
		{
			get{ return _securityUsers_PwdHx; }
			set
			{ 
				_securityUsers_PwdHx = value;
				_securityUsers_PwdHxSet = true;
			}
		}

	#endregion


	#region Public Methods
		
		/// <summary>
		/// Opens a dedicated connection for this single call and always releases it. There is no
		/// transaction, and no value is read back apart from the return code and the row count.
		/// </summary>
		public virtual void Execute()
		{
			SqlCommand cmd = new SqlCommand();
			SqlConnection cn = new SqlConnection(ConnectionString);
		
			try
			{
				cmd.Connection = cn;
				cmd.CommandText = TextHelpers.DecodeBase64Unicode("WwBkAGIAbwBdAC4AWwB1AHMAcABfAEkAbgBzAGUAcgB0AFUAcABkAGEAdABlAFMAZQBjAHUAcgBpAHQAeQBVAHMAZQByAF0A");
				cmd.CommandType = CommandType.StoredProcedure;
                
				 // SqlParameter for return value
				SqlParameter returnValueParam = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABSAEUAVABVAFIATgBfAFYAQQBMAFUARQA="), SqlDbType.Int); 
				returnValueParam.Direction = ParameterDirection.ReturnValue;
                
				// SqlParameter for @SecurityUsers_ID
				SqlParameter prm_SecurityUsers_ID = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ASQBEAA=="), SqlDbType.Int);
				// The ID is input only here. Unlike the role insert, no generated key is read
				// back, so callers that need the new user's id must obtain it elsewhere.
				prm_SecurityUsers_ID.Direction = ParameterDirection.Input;
				// A parameter that was never set and is still NULL gets no Value, so SqlClient
				// sends DEFAULT and the procedure's own default is used.
				if (_securityUsers_IDSet || !SecurityUsers_ID.IsNull)
				{
					prm_SecurityUsers_ID.Value = SecurityUsers_ID;
				}

				// SqlParameter for @SecurityUsers_FirstName
				SqlParameter prm_SecurityUsers_FirstName = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ARgBpAHIAcwB0AE4AYQBtAGUA"), SqlDbType.VarChar);
				prm_SecurityUsers_FirstName.Direction = ParameterDirection.Input;
				// With Size fixed at 50, SqlClient sends at most 50 characters, so longer names
				// are cut off without an error. The same applies to the other 50-character
				// parameters below.
				prm_SecurityUsers_FirstName.Size = 50;
                
				if (_securityUsers_FirstNameSet || !SecurityUsers_FirstName.IsNull)
				{
					prm_SecurityUsers_FirstName.Value = SecurityUsers_FirstName;
				}
                
				// SqlParameter for @SecurityUsers_LastName
				SqlParameter prm_SecurityUsers_LastName = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ATABhAHMAdABOAGEAbQBlAA=="), SqlDbType.VarChar);
				prm_SecurityUsers_LastName.Direction = ParameterDirection.Input;
				prm_SecurityUsers_LastName.Size = 50;
                
				if (_securityUsers_LastNameSet || !SecurityUsers_LastName.IsNull)
				{
					prm_SecurityUsers_LastName.Value = SecurityUsers_LastName;
				}
                
				// SqlParameter for @SecurityUsers_Initial
				SqlParameter prm_SecurityUsers_Initial = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ASQBuAGkAdABpAGEAbAA="), SqlDbType.VarChar);
				prm_SecurityUsers_Initial.Direction = ParameterDirection.Input;
				prm_SecurityUsers_Initial.Size = 50;
                
				if (_securityUsers_InitialSet || !SecurityUsers_Initial.IsNull)
				{
					prm_SecurityUsers_Initial.Value = SecurityUsers_Initial;
				}
                
				// SqlParameter for @SecurityUsers_UserName
				SqlParameter prm_SecurityUsers_UserName = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8AVQBzAGUAcgBOAGEAbQBlAA=="), SqlDbType.VarChar);
				prm_SecurityUsers_UserName.Direction = ParameterDirection.Input;
				prm_SecurityUsers_UserName.Size = 50;
                
				if (_securityUsers_UserNameSet || !SecurityUsers_UserName.IsNull)
				{
					prm_SecurityUsers_UserName.Value = SecurityUsers_UserName;
				}
                
				// SqlParameter for @SecurityUsers_Password
				SqlParameter prm_SecurityUsers_Password = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABIKAUQIuO9AAGUeSW7WXpLLQZlAMDDcrQiSL7KTAZeTSZTqyH3XS1PeuVbLY=="), SqlDbType.VarChar);
				prm_SecurityUsers_Password.Direction = ParameterDirection.Input;
				// Sized to 350 characters. Longer input is truncated before it is sent rather than
				// rejected.
				prm_SecurityUsers_Password.Size = 350;
                
				if (_securityUsers_PasswordSet || !SecurityUsers_Password.IsNull)
				{
					prm_SecurityUsers_Password.Value = SecurityUsers_Password;
				}
                
				// SqlParameter for @SecurityUsers_ResetPwd
				SqlParameter prm_SecurityUsers_ResetPwd = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8AUgBlAHMAZQB0AFAAdwBkAA=="), SqlDbType.Bit);
				prm_SecurityUsers_ResetPwd.Direction = ParameterDirection.Input;
				if (_securityUsers_ResetPwdSet || !SecurityUsers_ResetPwd.IsNull)
				{
					prm_SecurityUsers_ResetPwd.Value = SecurityUsers_ResetPwd;
				}

				// SqlParameter for @SecurityUsers_Notes
				SqlParameter prm_SecurityUsers_Notes = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ATgBvAHQAZQBzAA=="), SqlDbType.Text);
				prm_SecurityUsers_Notes.Direction = ParameterDirection.Input;
				// Text with Size int.MaxValue lets notes of any length through without client-side
				// truncation.
				prm_SecurityUsers_Notes.Size = int.MaxValue;
                
				if (_securityUsers_NotesSet || !SecurityUsers_Notes.IsNull)
				{
					prm_SecurityUsers_Notes.Value = SecurityUsers_Notes;
				}
                
				// SqlParameter for @SecurityUsers_ExtendedProp
				SqlParameter prm_SecurityUsers_ExtendedProp = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ARQB4AHQAZQBuAGQAZQBkAFAAcgBvAHAA"), SqlDbType.Text);
				prm_SecurityUsers_ExtendedProp.Direction = ParameterDirection.Input;
				prm_SecurityUsers_ExtendedProp.Size = int.MaxValue;
                
				if (_securityUsers_ExtendedPropSet || !SecurityUsers_ExtendedProp.IsNull)
				{
					prm_SecurityUsers_ExtendedProp.Value = SecurityUsers_ExtendedProp;
				}
                
				// SqlParameter for @SecurityUsers_PasswordDate
				SqlParameter prm_SecurityUsers_PasswordDate = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABVDQRZHcH5PLFVeTH2QHkQFSNiKNHEsvKjMQ0HIENiWPIPkfE5IS7FnkAgHYLEOWF8LCQL"), SqlDbType.DateTime);
				prm_SecurityUsers_PasswordDate.Direction = ParameterDirection.Input;
				// SqlDateTime only holds the SQL Server datetime range, so out-of-range .NET dates
				// fail when the property value is built, before this call.
				if (_securityUsers_PasswordDateSet || !SecurityUsers_PasswordDate.IsNull)
				{
					prm_SecurityUsers_PasswordDate.Value = SecurityUsers_PasswordDate;
				}

				// SqlParameter for @SecurityUsers_Disabled
				SqlParameter prm_SecurityUsers_Disabled = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ARABpAHMAYQBiAGwAZQBkAA=="), SqlDbType.Bit);
				prm_SecurityUsers_Disabled.Direction = ParameterDirection.Input;
				if (_securityUsers_DisabledSet || !SecurityUsers_Disabled.IsNull)
				{
					prm_SecurityUsers_Disabled.Value = SecurityUsers_Disabled;
				}

				// SqlParameter for @SecurityUsers_NoPwdExpiration
				SqlParameter prm_SecurityUsers_NoPwdExpiration = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ATgBvAFAAdwBkAEUAeABwAGkAcgBhAHQAaQBvAG4A"), SqlDbType.Bit);
				prm_SecurityUsers_NoPwdExpiration.Direction = ParameterDirection.Input;
				if (_securityUsers_NoPwdExpirationSet || !SecurityUsers_NoPwdExpiration.IsNull)
				{
					prm_SecurityUsers_NoPwdExpiration.Value = SecurityUsers_NoPwdExpiration;
				}

				// SqlParameter for @SecurityUsers_LockoutStart
				SqlParameter prm_SecurityUsers_LockoutStart = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ATABvAGMAawBvAHUAdABTAHQAYQByAHQA"), SqlDbType.DateTime);
				prm_SecurityUsers_LockoutStart.Direction = ParameterDirection.Input;
				if (_securityUsers_LockoutStartSet || !SecurityUsers_LockoutStart.IsNull)
				{
					prm_SecurityUsers_LockoutStart.Value = SecurityUsers_LockoutStart;
				}

				// SqlParameter for @SecurityUsers_PwdHx
				SqlParameter prm_SecurityUsers_PwdHx = cmd.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8AUAB3AGQASAB4AA=="), SqlDbType.VarChar);
				prm_SecurityUsers_PwdHx.Direction = ParameterDirection.Input;
				// Sized like the password parameter, at 350 characters, and truncated the same way
				// when longer.
				prm_SecurityUsers_PwdHx.Size = 350;
                
				if (_securityUsers_PwdHxSet || !SecurityUsers_PwdHx.IsNull)
				{
					prm_SecurityUsers_PwdHx.Value = SecurityUsers_PwdHx;
				}

				// Execute the command
				cn.Open();

				_recordsAffected = cmd.ExecuteNonQuery();

				// A null or DBNull return code leaves _returnValue as it was. The cast assumes an
				// int return.
				if (returnValueParam.Value != null && returnValueParam.Value != DBNull.Value)
					_returnValue = (int)returnValueParam.Value;

			}
			finally
			{
				// Close only when Open succeeded; Dispose runs on every path. Exceptions from Open
				// or the command still reach the caller.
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
		/// </summary>
		/// <param name="connectionString">Sql connection string. Will be used to connect to the database. 
		/// Overrides the current ConnectionString property.</param>
		/// <param name="securityUsers_ID">Pass-through parameter for @SecurityUsers_ID stored procedure parameter.</param>
		/// <param name="securityUsers_FirstName">Pass-through parameter for @SecurityUsers_FirstName stored procedure parameter.</param>
		/// <param name="securityUsers_LastName">Pass-through parameter for @SecurityUsers_LastName stored procedure parameter.</param>
		/// <param name="securityUsers_Initial">Pass-through parameter for @SecurityUsers_Initial stored procedure parameter.</param>
		/// <param name="securityUsers_UserName">Pass-through parameter for @SecurityUsers_UserName stored procedure parameter.</param>
		/// <param name="securityUsers_Password">Pass-through parameter for @SecurityUsers_Password stored procedure parameter.</param>
		/// <param name="securityUsers_ResetPwd">Pass-through parameter for @SecurityUsers_ResetPwd stored procedure parameter.</param>
		/// <param name="securityUsers_Notes">Pass-through parameter for @SecurityUsers_Notes stored procedure parameter.</param>
		/// <param name="securityUsers_ExtendedProp">Pass-through parameter for @SecurityUsers_ExtendedProp stored procedure parameter.</param>
		/// <param name="securityUsers_PasswordDate">Pass-through parameter for @SecurityUsers_PasswordDate stored procedure parameter.</param>
		/// <param name="securityUsers_Disabled">Pass-through parameter for @SecurityUsers_Disabled stored procedure parameter.</param>
		/// <param name="securityUsers_NoPwdExpiration">Pass-through parameter for @SecurityUsers_NoPwdExpiration stored procedure parameter.</param>
		/// <param name="securityUsers_LockoutStart">Pass-through parameter for @SecurityUsers_LockoutStart stored procedure parameter.</param>
		/// <param name="securityUsers_PwdHx">Pass-through parameter for @SecurityUsers_PwdHx stored procedure parameter.</param>
		public static void Execute(string connectionString, SqlInt32 securityUsers_ID, SqlString securityUsers_FirstName, SqlString securityUsers_LastName, SqlString securityUsers_Initial, SqlString securityUsers_UserName, SqlString securityUsers_Password, SqlBoolean securityUsers_ResetPwd, SqlString securityUsers_Notes, SqlString securityUsers_ExtendedProp, SqlDateTime securityUsers_PasswordDate, SqlBoolean securityUsers_Disabled, SqlBoolean securityUsers_NoPwdExpiration, SqlDateTime securityUsers_LockoutStart, SqlString securityUsers_PwdHx)
		{
			// Every property is assigned below, so every flag is set. A NULL argument is therefore
			// sent as an explicit NULL and never falls back to the procedure's default value. Use
			// an instance and set only the wanted properties to keep the defaults.
			usp_InsertUpdateSecurityUser procedure = new usp_InsertUpdateSecurityUser();
			procedure.ConnectionString = connectionString;
			procedure.SecurityUsers_ID = securityUsers_ID;
			procedure.SecurityUsers_FirstName = securityUsers_FirstName;
			procedure.SecurityUsers_LastName = securityUsers_LastName;
			procedure.SecurityUsers_Initial = securityUsers_Initial;
			procedure.SecurityUsers_UserName = securityUsers_UserName;
			procedure.SecurityUsers_Password = securityUsers_Password;
			procedure.SecurityUsers_ResetPwd = securityUsers_ResetPwd;
			procedure.SecurityUsers_Notes = securityUsers_Notes;
			procedure.SecurityUsers_ExtendedProp = securityUsers_ExtendedProp;
			procedure.SecurityUsers_PasswordDate = securityUsers_PasswordDate;
			procedure.SecurityUsers_Disabled = securityUsers_Disabled;
			procedure.SecurityUsers_NoPwdExpiration = securityUsers_NoPwdExpiration;
			procedure.SecurityUsers_LockoutStart = securityUsers_LockoutStart;
			procedure.SecurityUsers_PwdHx = securityUsers_PwdHx;
			procedure.Execute();
		}

	#endregion

	}
}
