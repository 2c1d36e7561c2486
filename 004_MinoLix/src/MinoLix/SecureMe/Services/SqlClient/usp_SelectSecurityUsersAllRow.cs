using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Represents a row returned by the <see cref="usp_SelectSecurityUsersAll"/> stored procedure.
	/// </summary>
	[Serializable]
	public class usp_SelectSecurityUsersAllRow
	{
		#region Fields

		/// <summary>
		/// Every field starts as its SQL null, so a database NULL column, or a row built without a
		/// reader, shows as IsNull rather than as a default such as 0 or false.
		/// </summary>
		protected SqlInt32 _securityUsers_ID = SqlInt32.Null;
		protected SqlString _securityUsers_FirstName = SqlString.Null;
		protected SqlString _securityUsers_LastName = SqlString.Null;
		protected SqlString _securityUsers_Initial = SqlString.Null;
		protected SqlString _securityUsers_UserName = SqlString.Null;
		/// <summary>
		/// Holds whatever the procedure returns for this column as a plain string; nothing here
		/// transforms or clears it, and the class is marked Serializable, so it travels with the
		/// row.
		/// </summary>
		protected SqlString _securityUsers_Password = SqlString.Null;
		protected SqlBoolean _securityUsers_ResetPwd = SqlBoolean.Null;
		protected SqlString _securityUsers_Notes = SqlString.Null;
		protected SqlString _securityUsers_ExtendedProp = SqlString.Null;
		/// <summary>
		/// Holds the raw column value. SqlDateTime only covers the years 1753 to 9999, so a value
		/// outside that range from a wider column type throws on assignment.
		/// </summary>
		protected SqlDateTime _securityUsers_PasswordDate = SqlDateTime.Null;
		protected SqlBoolean _securityUsers_Disabled = SqlBoolean.Null;
		protected SqlBoolean _securityUsers_NoPwdExpiration = SqlBoolean.Null;
		protected SqlDateTime _securityUsers_LockoutStart = SqlDateTime.Null;
		/// <summary>
		/// Mapped from column 13 as a string, like the other text fields.
		/// </summary>
		protected SqlString _securityUsers_PwdHx = SqlString.Null;

		#endregion // Fields

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="usp_SelectSecurityUsersAllRow"/> class.
		/// </summary>
		public usp_SelectSecurityUsersAllRow()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="usp_SelectSecurityUsersAllRow"/> class.
		/// </summary>
		/// <param name="reader">The <see cref="SqlDataReader"/> to read values from.</param>
		public usp_SelectSecurityUsersAllRow(SqlDataReader reader)
		{
			// A null or closed reader is ignored, which leaves every field SQL null and does not
			// throw.
			LoadFromReader(reader);
		}
	
		/// <summary>
		/// Loads the row's data from the specified <see cref="SqlDataReader"/>.
		/// </summary>
		/// <param name="reader">The <see cref="SqlDataReader"/> to read values from.</param>
		protected void LoadFromReader(SqlDataReader reader)
		{
			// Columns are read by position 0 to 13, not by name, so the procedure's column order
			// must match exactly. A reordered or retyped column throws an InvalidCastException or
			// loads into the wrong field. This method reads the current row only, so the caller
			// must call Read first, or it throws.
			if (reader != null && !reader.IsClosed) 
			{
				// SecurityUsers_ID
				if (!reader.IsDBNull(0))
					_securityUsers_ID = reader.GetInt32(0);

				// SecurityUsers_FirstName
				if (!reader.IsDBNull(1))
					_securityUsers_FirstName = reader.GetString(1);

				// SecurityUsers_LastName
				if (!reader.IsDBNull(2))
					_securityUsers_LastName = reader.GetString(2);

				// SecurityUsers_Initial
				if (!reader.IsDBNull(3))
					_securityUsers_Initial = reader.GetString(3);

				// SecurityUsers_UserName
				if (!reader.IsDBNull(4))
					_securityUsers_UserName = reader.GetString(4);

				// SecurityUsers_Password
				if (!reader.IsDBNull(5))
					_securityUsers_Password = reader.GetString(5);

				// SecurityUsers_ResetPwd
				if (!reader.IsDBNull(6))
					_securityUsers_ResetPwd = reader.GetBoolean(6);

				// SecurityUsers_Notes
				if (!reader.IsDBNull(7))
					_securityUsers_Notes = reader.GetString(7);

				// SecurityUsers_ExtendedProp
				if (!reader.IsDBNull(8))
					_securityUsers_ExtendedProp = reader.GetString(8);

				// SecurityUsers_PasswordDate
				if (!reader.IsDBNull(9))
					_securityUsers_PasswordDate = reader.GetDateTime(9);

				// SecurityUsers_Disabled
				if (!reader.IsDBNull(10))
					_securityUsers_Disabled = reader.GetBoolean(10);

				// SecurityUsers_NoPwdExpiration
				if (!reader.IsDBNull(11))
					_securityUsers_NoPwdExpiration = reader.GetBoolean(11);

				// SecurityUsers_LockoutStart
				if (!reader.IsDBNull(12))
					_securityUsers_LockoutStart = reader.GetDateTime(12);

				// SecurityUsers_PwdHx
				if (!reader.IsDBNull(13))
					_securityUsers_PwdHx = reader.GetString(13);

			}
		}

		#endregion // Constructors
		
		#region Instance Properties

		/// <summary>
		/// The value of the row's SecurityUsers_ID column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlInt32"/> instance containing the column value.
		/// </returns>
		public SqlInt32 SecurityUsers_ID
		{
			get { return _securityUsers_ID; }
			set { _securityUsers_ID = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_FirstName column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlString"/> instance containing the column value.
		/// </returns>
		public SqlString SecurityUsers_FirstName
		{
			get { return _securityUsers_FirstName; }
			set { _securityUsers_FirstName = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_LastName column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlString"/> instance containing the column value.
		/// </returns>
		public SqlString SecurityUsers_LastName
		{
			get { return _securityUsers_LastName; }
			set { _securityUsers_LastName = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_Initial column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlString"/> instance containing the column value.
		/// </returns>
		public SqlString SecurityUsers_Initial
		{
			get { return _securityUsers_Initial; }
			set { _securityUsers_Initial = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_UserName column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlString"/> instance containing the column value.
		/// </returns>
		public SqlString SecurityUsers_UserName
		{
			get { return _securityUsers_UserName; }
			set { _securityUsers_UserName = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_Password column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlString"/> instance containing the column value.
		/// </returns>
		public SqlString SecurityUsers_Password
		{
			get { return _securityUsers_Password; }
			set { _securityUsers_Password = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_ResetPwd column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlBoolean"/> instance containing the column value.
		/// </returns>
		public SqlBoolean SecurityUsers_ResetPwd
		{
			get { return _securityUsers_ResetPwd; }
			set { _securityUsers_ResetPwd = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_Notes column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlString"/> instance containing the column value.
		/// </returns>
		public SqlString SecurityUsers_Notes
		{
			get { return _securityUsers_Notes; }
			set { _securityUsers_Notes = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_ExtendedProp column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlString"/> instance containing the column value.
		/// </returns>
		public SqlString SecurityUsers_ExtendedProp
		{
			get { return _securityUsers_ExtendedProp; }
			set { _securityUsers_ExtendedProp = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_PasswordDate column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlDateTime"/> instance containing the column value.
		/// </returns>
		public SqlDateTime SecurityUsers_PasswordDate
		{
			get { return _securityUsers_PasswordDate; }
			set { _securityUsers_PasswordDate = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_Disabled column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlBoolean"/> instance containing the column value.
		/// </returns>
		public SqlBoolean SecurityUsers_Disabled
		{
			get { return _securityUsers_Disabled; }
			set { _securityUsers_Disabled = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_NoPwdExpiration column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlBoolean"/> instance containing the column value.
		/// </returns>
		public SqlBoolean SecurityUsers_NoPwdExpiration
		{
			get { return _securityUsers_NoPwdExpiration; }
			set { _securityUsers_NoPwdExpiration = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_LockoutStart column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlDateTime"/> instance containing the column value.
		/// </returns>
		public SqlDateTime SecurityUsers_LockoutStart
		{
			get { return _securityUsers_LockoutStart; }
			set { _securityUsers_LockoutStart = value; }
		}

		/// <summary>
		/// The value of the row's SecurityUsers_PwdHx column.
		/// </summary>
		/// <returns>
		/// An <see cref="SqlString"/> instance containing the column value.
		/// </returns>
		public SqlString SecurityUsers_PwdHx
		{
			get { return _securityUsers_PwdHx; }
			set { _securityUsers_PwdHx = value; }
		}

		#endregion // Instance Properties

	}
}
