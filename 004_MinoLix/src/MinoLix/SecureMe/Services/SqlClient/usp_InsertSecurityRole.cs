/*
 * Runs one call of a stored procedure through SqlClient, passing four varchar inputs and an
 * integer ID that also comes back out. Callers assign the input properties, call Execute, then
 * read SecurityRoles_ID, ReturnValue and RecordsAffected. Each setter turns on a paired flag, and
 * Execute uses the flags to pick which parameters receive a value and whether the ID is sent in as
 * well as read out. The static overload does the whole sequence on a throwaway instance and
 * returns the ID through its ref argument.
 */
using System;
using System.Data;
using System.Data.SqlTypes;
using System.Data.SqlClient;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// <para>This sproc will insert a new record into the [dbo].[SecurityRoles] table using the supplied parameter values and return the new ID of the created record in the [SecurityRoles_ID] output parameter.</para>
	/// </summary>
	public class usp_InsertSecurityRole
	{
		/// <summary>
		/// Leaves ConnectionString empty, so it must be assigned before Execute opens the
		/// connection.
		/// </summary>
		public usp_InsertSecurityRole()
		{
		}

		public usp_InsertSecurityRole(string connectionString)
		{
			ConnectionString = connectionString;
		}

		protected string _connectionString = string.Empty;
		/// <summary>
		/// Holds -1 until a successful Execute stores the ExecuteNonQuery count.
		/// </summary>
		protected int _recordsAffected = -1;
		protected int _returnValue;
		protected SqlString _securityRoles_Name = SqlString.Null;
		/// <summary>
		/// Turned on by the setter even when the value is SqlString.Null, so an explicit null is
		/// sent as a database NULL instead of leaving the parameter without a value.
		/// </summary>
		protected bool _securityRoles_NameSet;
		protected SqlString _securityRoles_Authorization = SqlString.Null;
		protected bool _securityRoles_AuthorizationSet;
		protected SqlString _securityRoles_Application = SqlString.Null;
		protected bool _securityRoles_ApplicationSet;
		protected SqlString _securityRoles_Description = SqlString.Null;
		protected bool _securityRoles_DescriptionSet;
		protected SqlInt32 _securityRoles_ID = SqlInt32.Null;
		/// <summary>
		/// Execute's read-back goes through the setter and turns this on, so a second Execute on
		/// the same instance sends the returned ID in as InputOutput.
		/// </summary>
		protected bool _securityRoles_IDSet;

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

		public SqlString SecurityRoles_Name
		{
			get
			{
				return _securityRoles_Name;
			}
			set
			{
				_securityRoles_Name = value;
				_securityRoles_NameSet = true;
			}
		}

		public SqlString SecurityRoles_Authorization
		{
			get
			{
				return _securityRoles_Authorization;
			}
			set
			{
				_securityRoles_Authorization = value;
				_securityRoles_AuthorizationSet = true;
			}
		}

		public SqlString SecurityRoles_Application
		{
			get
			{
				return _securityRoles_Application;
			}
			set
			{
				_securityRoles_Application = value;
				_securityRoles_ApplicationSet = true;
			}
		}

		public SqlString SecurityRoles_Description
		{
			get
			{
				return _securityRoles_Description;
			}
			set
			{
				_securityRoles_Description = value;
				_securityRoles_DescriptionSet = true;
			}
		}

		public SqlInt32 SecurityRoles_ID
		{
			get
			{
				return _securityRoles_ID;
			}
			set
			{
				_securityRoles_ID = value;
				_securityRoles_IDSet = true;
			}
		}

		//Executes a non-query stored procedure
		public virtual void Execute()
		{
			// Builds a new command and connection for this call only; if Open or ExecuteNonQuery
			// throws, the exception leaves after cleanup and the ID, return value and record count
			// keep their earlier values.
			SqlCommand cmd = new SqlCommand();
			SqlConnection conn = new SqlConnection(ConnectionString);
			try
			{
				cmd.Connection = conn;
				// The decoded text is used as the procedure name because CommandType is
				// StoredProcedure.
				cmd.CommandText = Utilities.TextHelpers.DecodeBase64Unicode("WwBkAGIAbwBdAC4AWwB1AHMAcABfAEkAbgBzAGUAcgB0AFMAZQBjAHUAcgBpAHQAeQBSAG8AbABlAF0A");
				cmd.CommandType = CommandType.StoredProcedure;
				SqlParameter retval = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABSAEUAVABVAFIATgBfAFYAQQBMAFUARQA="), SqlDbType.Int);
				retval.Direction = ParameterDirection.ReturnValue;
				SqlParameter prm_securityRoles_Name = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAUgBvAGwAZQBzAF8ATgBhAG0AZQA="), SqlDbType.VarChar);
				prm_securityRoles_Name.Direction = ParameterDirection.Input;
				prm_securityRoles_Name.Size = 50;
				// With neither the flag nor a non-null value, Value stays null and SqlClient omits
				// the parameter, so the procedure's own default applies; the IsNull test also
				// catches a value a subclass writes straight into the protected field.
				if (_securityRoles_NameSet || !SecurityRoles_Name.IsNull)
				{
					prm_securityRoles_Name.Value = SecurityRoles_Name;
				}
				SqlParameter prm_securityRoles_Authorization = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAUgBvAGwAZQBzAF8AQQB1AHQAaABvAHIAaQB6AGEAdABpAG8AbgA="), SqlDbType.VarChar);
				prm_securityRoles_Authorization.Direction = ParameterDirection.Input;
				prm_securityRoles_Authorization.Size = 800;
				if (_securityRoles_AuthorizationSet || !SecurityRoles_Authorization.IsNull)
				{
					prm_securityRoles_Authorization.Value = SecurityRoles_Authorization;
				}
				SqlParameter prm_securityRoles_Application = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAUgBvAGwAZQBzAF8AQQBwAHAAbABpAGMAYQB0AGkAbwBuAA=="), SqlDbType.VarChar);
				prm_securityRoles_Application.Direction = ParameterDirection.Input;
				prm_securityRoles_Application.Size = 20;
				if (_securityRoles_ApplicationSet || !SecurityRoles_Application.IsNull)
				{
					prm_securityRoles_Application.Value = SecurityRoles_Application;
				}
				SqlParameter prm_securityRoles_Description = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAUgBvAGwAZQBzAF8ARABlAHMAYwByAGkAcAB0AGkAbwBuAA=="), SqlDbType.VarChar);
				prm_securityRoles_Description.Direction = ParameterDirection.Input;
				prm_securityRoles_Description.Size = 500;
				if (_securityRoles_DescriptionSet || !SecurityRoles_Description.IsNull)
				{
					prm_securityRoles_Description.Value = SecurityRoles_Description;
				}
				SqlParameter prm_securityRoles_ID = cmd.Parameters.Add(Utilities.TextHelpers.DecodeBase64Unicode("QABTAGUAYwB1AHIAaQB0AHkAUgBvAGwAZQBzAF8ASQBEAA=="), SqlDbType.Int);
				// Output only unless the caller set the ID, in which case the procedure also
				// receives the supplied value.
				if (_securityRoles_IDSet)
				{
					prm_securityRoles_ID.Direction = ParameterDirection.InputOutput;
				}
				else
				{
					prm_securityRoles_ID.Direction = ParameterDirection.Output;
				}
				if (_securityRoles_IDSet || !SecurityRoles_ID.IsNull)
				{
					prm_securityRoles_ID.Value = SecurityRoles_ID;
				}
				conn.Open();
				_recordsAffected = cmd.ExecuteNonQuery();
				if (retval.Value != null && retval.Value is System.DBNull == false)
				{
					_returnValue = (Int32)retval.Value;
				}
				// SqlClient hands back a SqlInt32 when the input Value was one, a boxed int
				// otherwise, or DBNull; null and DBNull both map to SqlInt32.Null.
				if (prm_securityRoles_ID.Value != null)
				{
					if (prm_securityRoles_ID.Value is SqlInt32)
					{
						SecurityRoles_ID = (SqlInt32)prm_securityRoles_ID.Value;
					}
					else if (prm_securityRoles_ID.Value is System.DBNull == false)
					{
						SecurityRoles_ID = new SqlInt32((Int32)prm_securityRoles_ID.Value);
					}
					else
					{
						SecurityRoles_ID = SqlInt32.Null;
					}
				}
				else
				{
					SecurityRoles_ID = SqlInt32.Null;
				}
			}
			finally
			{
				// Closes only a connection that reached Open, then disposes both objects on
				// success or failure.
				if (conn.State == ConnectionState.Open)
				{
					conn.Close();
				}
				conn.Dispose();
				cmd.Dispose();
			}
		}

		/// <summary>
		/// Calling every setter sets every flag, so all inputs are sent even when null and the ID
		/// always travels as InputOutput; the ref argument then receives the ID written back.
		/// </summary>
		public static void Execute(string connectionString, SqlString securityRoles_Name, SqlString securityRoles_Authorization, SqlString securityRoles_Application, SqlString securityRoles_Description, ref SqlInt32 securityRoles_ID)
		{
			usp_InsertSecurityRole theInstance = new usp_InsertSecurityRole();
			theInstance.ConnectionString = connectionString;
			theInstance.SecurityRoles_Name = securityRoles_Name;
			theInstance.SecurityRoles_Authorization = securityRoles_Authorization;
			theInstance.SecurityRoles_Application = securityRoles_Application;
			theInstance.SecurityRoles_Description = securityRoles_Description;
			theInstance.SecurityRoles_ID = securityRoles_ID;
			theInstance.Execute();
			securityRoles_ID = theInstance.SecurityRoles_ID;
		}
	}
}
