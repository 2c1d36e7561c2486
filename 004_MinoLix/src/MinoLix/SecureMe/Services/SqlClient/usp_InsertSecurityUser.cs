/*
 * Runs one call of a stored procedure that takes thirteen user inputs of varchar, text, bit and
 * datetime types plus an integer ID that is returned as an output. Callers fill the properties,
 * call Execute, and read back SecurityUsers_ID, ReturnValue and RecordsAffected. Every property
 * setter marks a paired flag; Execute reads the flags to decide which parameters get a value and
 * whether the ID goes in as well as out. The connection lives only for the duration of Execute,
 * and the static overload does the whole sequence on a throwaway instance.
 */
using System;
using System.Data;
using System.Data.SqlTypes;
using System.Data.SqlClient;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// <para>This sproc will insert a new record into the [dbo].[SecurityUsers] table using the supplied parameter values and return the new ID of the created record in the [SecurityUsers_ID] output parameter.</para>
	/// </summary>
	public class usp_InsertSecurityUser
	{
		public usp_InsertSecurityUser()
		{
		}

		/// <summary>
		/// Stores the connection string through the property; no connection is opened until
		/// Execute.
		/// </summary>
		public usp_InsertSecurityUser(string connectionString)
		{
			ConnectionString = connectionString;
		}

		protected string _connectionString = string.Empty;
		/// <summary>
		/// Remains -1 until an Execute completes; after that it holds whatever count
		/// ExecuteNonQuery reported for the procedure.
		/// </summary>
		protected int _recordsAffected = -1;
		/// <summary>
		/// Only overwritten when the procedure's return value is non-null and not DBNull, so a
		/// later call with no return value keeps the earlier number, and a new instance reads 0.
		/// </summary>
		protected int _returnValue;
		protected SqlString _securityUsers_FirstName = SqlString.Null;
		/// <summary>
		/// Each ...Set flag starts false and is turned on only by its property setter; nothing in
		/// this class turns one back off, so a value once assigned, even SqlString.Null, is sent on
		/// every later Execute.
		/// </summary>
		protected bool _securityUsers_FirstNameSet;
		protected SqlString _securityUsers_LastName = SqlString.Null;
		protected bool _securityUsers_LastNameSet;
		protected SqlString _securityUsers_Initial = SqlString.Null;
		protected bool _securityUsers_InitialSet;
		protected SqlString _securityUsers_UserName = SqlString.Null;
		protected bool _securityUsers_UserNameSet;
		protected SqlString _securityUsers_Password = SqlString.Null;
		protected bool _securityUsers_PasswordSet;
		/// <summary>
		/// Bit inputs use SqlBoolean so an unset value differs from false: SqlBoolean.Null with its
		/// flag off leaves the parameter unsent, whereas assigning SqlBoolean.False sends 0.
		/// </summary>
		protected SqlBoolean _securityUsers_ResetPwd = SqlBoolean.Null;
		protected bool _securityUsers_ResetPwdSet;
		protected SqlString _securityUsers_Notes = SqlString.Null;
		protected bool _securityUsers_NotesSet;
		protected SqlString _securityUsers_ExtendedProp = SqlString.Null;
		protected bool _securityUsers_ExtendedPropSet;
		/// <summary>
		/// SqlDateTime only covers the SQL Server datetime range, so a System.DateTime outside it
		/// fails when the caller converts it into this type rather than at the server.
		/// </summary>
		protected SqlDateTime _securityUsers_PasswordDate = SqlDateTime.Null;
		protected bool _securityUsers_PasswordDateSet;
		protected SqlBoolean _securityUsers_Disabled = SqlBoolean.Null;
		protected bool _securityUsers_DisabledSet;
		protected SqlBoolean _securityUsers_NoPwdExpiration = SqlBoolean.Null;
		protected bool _securityUsers_NoPwdExpirationSet;
		protected SqlDateTime _securityUsers_LockoutStart = SqlDateTime.Null;
		protected bool _securityUsers_LockoutStartSet;
		protected SqlString _securityUsers_PwdHx = SqlString.Null;
		protected bool _securityUsers_PwdHxSet;
		protected SqlInt32 _securityUsers_ID = SqlInt32.Null;
		/// <summary>
		/// Its flag decides the direction of the ID parameter in Execute: off means Output, on
		/// means InputOutput.
		/// </summary>
		protected bool _securityUsers_IDSet;

		public string ConnectionString
		{
			get
			{
				return _connectionString;
			}
			set
			{
				_connectionString = value;
			}
		}

		public int ReturnValue
		{
			get
			{
				return _returnValue;
			}
		}

		public int RecordsAffected
		{
			get
			{
				return _recordsAffected;
			}
		}

		public SqlString SecurityUsers_FirstName
		{
			get
			{
				return _securityUsers_FirstName;
			}
			set
			{
				_securityUsers_FirstName = value;
				_securityUsers_FirstNameSet = true;
			}
		}

		public SqlString SecurityUsers_LastName
		{
			get
			{
				return _securityUsers_LastName;
			}
			set
			{
				_securityUsers_LastName = value;
				_securityUsers_LastNameSet = true;
			}
		}

		public SqlString SecurityUsers_Initial
		{
			get
			{
				return _securityUsers_Initial;
			}
			set
			{
				_securityUsers_Initial = value;
				_securityUsers_InitialSet = true;
			}
		}

		public SqlString SecurityUsers_UserName
		{
			get
			{
				return _securityUsers_UserName;
			}
			set
			{
				_securityUsers_UserName = value;
				_securityUsers_UserNameSet = true;
			}
		}

		public SqlString SecurityUsers_Password
		{
			get
			{
				return _securityUsers_Password;
			}
			set
			{
				_securityUsers_Password = value;
				_securityUsers_PasswordSet = true;
			}
		}

		public SqlBoolean SecurityUsers_ResetPwd
		{
			get
			{
				return _securityUsers_ResetPwd;
			}
			set
			{
				_securityUsers_ResetPwd = value;
				_securityUsers_ResetPwdSet = true;
			}
		}

		public SqlString SecurityUsers_Notes
		{
			get
			{
				return _securityUsers_Notes;
			}
			set
			{
				_securityUsers_Notes = value;
				_securityUsers_NotesSet = true;
			}
		}

		public SqlString SecurityUsers_ExtendedProp
		{
			get
			{
				return _securityUsers_ExtendedProp;
			}
			set
			{
				_securityUsers_ExtendedProp = value;
				_securityUsers_ExtendedPropSet = true;
			}
		}

		public SqlDateTime SecurityUsers_PasswordDate
		{
			get
			{
				return _securityUsers_PasswordDate;
			}
			set
			{
				_securityUsers_PasswordDate = value;
				_securityUsers_PasswordDateSet = true;
			}
		}

		public SqlBoolean SecurityUsers_Disabled
		{
			get
			{
				return _securityUsers_Disabled;
			}
			set
			{
				_securityUsers_Disabled = value;
				_securityUsers_DisabledSet = true;
			}
		}

		public SqlBoolean SecurityUsers_NoPwdExpiration
		{
			get
			{
				return _securityUsers_NoPwdExpiration;
			}
			set
			{
				_securityUsers_NoPwdExpiration = value;
				_securityUsers_NoPwdExpirationSet = true;
			}
		}

		public SqlDateTime SecurityUsers_LockoutStart
		{
			get
			{
				return _securityUsers_LockoutStart;
			}
			set
			{
				_securityUsers_LockoutStart = value;
				_securityUsers_LockoutStartSet = true;
			}
		}

		public SqlString SecurityUsers_PwdHx
		{
			get
			{
				return _securityUsers_PwdHx;
			}
			set
			{
				_securityUsers_PwdHx = value;
				_securityUsers_PwdHxSet = true;
			}
		}

		public SqlInt32 SecurityUsers_ID
		{
			get
			{
				return _securityUsers_ID;
			}
			set
			{
				_securityUsers_ID = value;
				// Also used by Execute to store the returned ID, which switches the flag on as a
				// side effect.
				_securityUsers_IDSet = true;
			}
		}

		//Executes a non-query stored procedure
		public virtual void Execute()
		{
			// Adds the return value, the thirteen inputs, then the ID; SqlClient binds
			// stored-procedure parameters by name, so this order only aids reading. Any exception
			// from Open or ExecuteNonQuery escapes after the finally block, leaving the ID, return
			// value and record count as they were.
			SqlCommand cmd = new SqlCommand();
			SqlConnection conn = new SqlConnection(ConnectionString);
			try
			{
				cmd.Connection = conn;
				// The decoded text becomes the procedure name, since CommandType below is
				// StoredProcedure.
				cmd.CommandText = Utilities.TextHelpers.DecodeBase64Unicode("WwBkAGIAbwBdAC4AWwB1AHMAcABfAEkAbgBzAGUAcgB0AFMAZQBjAHUAcgBpAHQAeQBVAHMAZQByAF0A");
				cmd.CommandType = CommandType.StoredProcedure;
				// A ReturnValue-direction parameter captures the integer from the procedure's
				// RETURN statement, read after ExecuteNonQuery.
				SqlParameter retval = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABSAEUAVABVAFIATgBfAFYAQQBMAFUARQA="), SqlDbType.Int);
				retval.Direction = ParameterDirection.ReturnValue;
				SqlParameter prm_securityUsers_FirstName = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ARgBpAHIAcwB0AE4AYQBtAGUA"), SqlDbType.VarChar);
				prm_securityUsers_FirstName.Direction = ParameterDirection.Input;
				prm_securityUsers_FirstName.Size = 50;
				// Example: on a new instance whose FirstName was never set, both tests fail, so
				// the parameter keeps a null Value and is not sent; after FirstName =
				// SqlString.Null the flag passes the test and a database NULL is sent.
				if (_securityUsers_FirstNameSet || !SecurityUsers_FirstName.IsNull)
				{
					prm_securityUsers_FirstName.Value = SecurityUsers_FirstName;
				}
				SqlParameter prm_securityUsers_LastName = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ATABhAHMAdABOAGEAbQBlAA=="), SqlDbType.VarChar);
				prm_securityUsers_LastName.Direction = ParameterDirection.Input;
				prm_securityUsers_LastName.Size = 50;
				if (_securityUsers_LastNameSet || !SecurityUsers_LastName.IsNull)
				{
					prm_securityUsers_LastName.Value = SecurityUsers_LastName;
				}
				SqlParameter prm_securityUsers_Initial = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ASQBuAGkAdABpAGEAbAA="), SqlDbType.VarChar);
				prm_securityUsers_Initial.Direction = ParameterDirection.Input;
				prm_securityUsers_Initial.Size = 50;
				if (_securityUsers_InitialSet || !SecurityUsers_Initial.IsNull)
				{
					prm_securityUsers_Initial.Value = SecurityUsers_Initial;
				}
				SqlParameter prm_securityUsers_UserName = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8AVQBzAGUAcgBOAGEAbQBlAA=="), SqlDbType.VarChar);
				prm_securityUsers_UserName.Direction = ParameterDirection.Input;
				prm_securityUsers_UserName.Size = 50;
				if (_securityUsers_UserNameSet || !SecurityUsers_UserName.IsNull)
				{
					prm_securityUsers_UserName.Value = SecurityUsers_UserName;
				}
				SqlParameter prm_securityUsers_Password = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABIKAUQIuO9AAGUeSW7WXpLLQZlAMDDcrQiSL7KTAZeTSZTqyH3XS1PeuVbLY=="), SqlDbType.VarChar);
				prm_securityUsers_Password.Direction = ParameterDirection.Input;
				// Size fixes the declared varchar length of the parameter: 350 here and for PwdHx,
				// 50 for the name fields.
				prm_securityUsers_Password.Size = 350;
				if (_securityUsers_PasswordSet || !SecurityUsers_Password.IsNull)
				{
					prm_securityUsers_Password.Value = SecurityUsers_Password;
				}
				// Bit and DateTime parameters are fixed-width, so no Size is set for them.
				SqlParameter prm_securityUsers_ResetPwd = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8AUgBlAHMAZQB0AFAAdwBkAA=="), SqlDbType.Bit);
				prm_securityUsers_ResetPwd.Direction = ParameterDirection.Input;
				if (_securityUsers_ResetPwdSet || !SecurityUsers_ResetPwd.IsNull)
				{
					prm_securityUsers_ResetPwd.Value = SecurityUsers_ResetPwd;
				}
				SqlParameter prm_securityUsers_Notes = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ATgBvAHQAZQBzAA=="), SqlDbType.Text);
				prm_securityUsers_Notes.Direction = ParameterDirection.Input;
				// 2147483647 is Int32.MaxValue, the largest value Size can hold, declared for both
				// text parameters.
				prm_securityUsers_Notes.Size = 2147483647;
				if (_securityUsers_NotesSet || !SecurityUsers_Notes.IsNull)
				{
					prm_securityUsers_Notes.Value = SecurityUsers_Notes;
				}
				SqlParameter prm_securityUsers_ExtendedProp = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ARQB4AHQAZQBuAGQAZQBkAFAAcgBvAHAA"), SqlDbType.Text);
				prm_securityUsers_ExtendedProp.Direction = ParameterDirection.Input;
				prm_securityUsers_ExtendedProp.Size = 2147483647;
				if (_securityUsers_ExtendedPropSet || !SecurityUsers_ExtendedProp.IsNull)
				{
					prm_securityUsers_ExtendedProp.Value = SecurityUsers_ExtendedProp;
				}
				SqlParameter prm_securityUsers_PasswordDate = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABVDQRZHcH5PLFVeTH2QHkQFSNiKNHEsvKjMQ0HIENiWPIPkfE5IS7FnkAgHYLEOWF8LCQL"), SqlDbType.DateTime);
				prm_securityUsers_PasswordDate.Direction = ParameterDirection.Input;
				if (_securityUsers_PasswordDateSet || !SecurityUsers_PasswordDate.IsNull)
				{
					prm_securityUsers_PasswordDate.Value = SecurityUsers_PasswordDate;
				}
				SqlParameter prm_securityUsers_Disabled = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ARABpAHMAYQBiAGwAZQBkAA=="), SqlDbType.Bit);
				prm_securityUsers_Disabled.Direction = ParameterDirection.Input;
				if (_securityUsers_DisabledSet || !SecurityUsers_Disabled.IsNull)
				{
					prm_securityUsers_Disabled.Value = SecurityUsers_Disabled;
				}
				SqlParameter prm_securityUsers_NoPwdExpiration = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ATgBvAFAAdwBkAEUAeABwAGkAcgBhAHQAaQBvAG4A"), SqlDbType.Bit);
				prm_securityUsers_NoPwdExpiration.Direction = ParameterDirection.Input;
				if (_securityUsers_NoPwdExpirationSet || !SecurityUsers_NoPwdExpiration.IsNull)
				{
					prm_securityUsers_NoPwdExpiration.Value = SecurityUsers_NoPwdExpiration;
				}
				SqlParameter prm_securityUsers_LockoutStart = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ATABvAGMAawBvAHUAdABTAHQAYQByAHQA"), SqlDbType.DateTime);
				prm_securityUsers_LockoutStart.Direction = ParameterDirection.Input;
				if (_securityUsers_LockoutStartSet || !SecurityUsers_LockoutStart.IsNull)
				{
					prm_securityUsers_LockoutStart.Value = SecurityUsers_LockoutStart;
				}
				SqlParameter prm_securityUsers_PwdHx = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8AUAB3AGQASAB4AA=="), SqlDbType.VarChar);
				prm_securityUsers_PwdHx.Direction = ParameterDirection.Input;
				prm_securityUsers_PwdHx.Size = 350;
				if (_securityUsers_PwdHxSet || !SecurityUsers_PwdHx.IsNull)
				{
					prm_securityUsers_PwdHx.Value = SecurityUsers_PwdHx;
				}
				SqlParameter prm_securityUsers_ID = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAVQBzAGUAcgBzAF8ASQBEAA=="), SqlDbType.Int);
				// A caller-supplied ID, even SqlInt32.Null, makes the parameter InputOutput so the
				// procedure receives it; otherwise it is Output only and carries no input.
				if (_securityUsers_IDSet)
				{
					prm_securityUsers_ID.Direction = ParameterDirection.InputOutput;
				}
				else
				{
					prm_securityUsers_ID.Direction = ParameterDirection.Output;
				}
				if (_securityUsers_IDSet || !SecurityUsers_ID.IsNull)
				{
					prm_securityUsers_ID.Value = SecurityUsers_ID;
				}
				// The connection is opened only after every parameter is built, so an exception
				// while building them never leaves an open connection.
				conn.Open();
				_recordsAffected = cmd.ExecuteNonQuery();
				// Unboxed straight to Int32 because the parameter was declared SqlDbType.Int and a
				// non-DBNull value arrives as a boxed int.
				if (retval.Value != null && retval.Value is System.DBNull == false)
				{
					_returnValue = (Int32)retval.Value;
				}
				// Three outcomes: a SqlInt32 arrives when the input Value was a SqlInt32, which is
				// the case whenever the ID was set; a boxed int arrives when the parameter was
				// Output only; DBNull and null both become SqlInt32.Null.
				if (prm_securityUsers_ID.Value != null)
				{
					if (prm_securityUsers_ID.Value is SqlInt32)
					{
						SecurityUsers_ID = (SqlInt32)prm_securityUsers_ID.Value;
					}
					else if (prm_securityUsers_ID.Value is System.DBNull == false)
					{
						SecurityUsers_ID = new SqlInt32((Int32)prm_securityUsers_ID.Value);
					}
					else
					{
						SecurityUsers_ID = SqlInt32.Null;
					}
				}
				else
				{
					SecurityUsers_ID = SqlInt32.Null;
				}
			}
			finally
			{
				// Closes only a connection that actually opened, then disposes the connection and
				// command whether Execute succeeded or threw.
				if (conn.State == ConnectionState.Open)
				{
					conn.Close();
				}
				conn.Dispose();
				cmd.Dispose();
			}
		}

		/// <summary>
		/// Every setter is called, so every flag is set: all thirteen inputs are sent, a null one
		/// as database NULL, and the ID goes as InputOutput; for example, passing SqlInt32.Null for
		/// the ID sends NULL in and the ref argument receives whatever the procedure writes back.
		/// </summary>
		public static void Execute(string connectionString, SqlString securityUsers_FirstName, SqlString securityUsers_LastName, SqlString securityUsers_Initial, SqlString securityUsers_UserName, SqlString securityUsers_Password, SqlBoolean securityUsers_ResetPwd, SqlString securityUsers_Notes, SqlString securityUsers_ExtendedProp, SqlDateTime securityUsers_PasswordDate, SqlBoolean securityUsers_Disabled, SqlBoolean securityUsers_NoPwdExpiration, SqlDateTime securityUsers_LockoutStart, SqlString securityUsers_PwdHx, ref SqlInt32 securityUsers_ID)
		{
			usp_InsertSecurityUser theInstance = new usp_InsertSecurityUser();
			theInstance.ConnectionString = connectionString;
			theInstance.SecurityUsers_FirstName = securityUsers_FirstName;
			theInstance.SecurityUsers_LastName = securityUsers_LastName;
			theInstance.SecurityUsers_Initial = securityUsers_Initial;
			theInstance.SecurityUsers_UserName = securityUsers_UserName;
			theInstance.SecurityUsers_Password = securityUsers_Password;
			theInstance.SecurityUsers_ResetPwd = securityUsers_ResetPwd;
			theInstance.SecurityUsers_Notes = securityUsers_Notes;
			theInstance.SecurityUsers_ExtendedProp = securityUsers_ExtendedProp;
			theInstance.SecurityUsers_PasswordDate = securityUsers_PasswordDate;
			theInstance.SecurityUsers_Disabled = securityUsers_Disabled;
			theInstance.SecurityUsers_NoPwdExpiration = securityUsers_NoPwdExpiration;
			theInstance.SecurityUsers_LockoutStart = securityUsers_LockoutStart;
			theInstance.SecurityUsers_PwdHx = securityUsers_PwdHx;
			theInstance.SecurityUsers_ID = securityUsers_ID;
			theInstance.Execute();
			// Copied only after Execute returns; if Execute throws, the ref argument keeps the
			// caller's original value.
			securityUsers_ID = theInstance.SecurityUsers_ID;
		}
	}
}
