/*
 * Holds one result row of the _SecurityLog_ByDate stored procedure as SqlTypes values, so a
 * database NULL stays distinct from zero or an empty string. A caller passes a SqlDataReader
 * already positioned on a row; the constructor copies columns 0 to 9 by ordinal into protected
 * fields. The properties then read or replace each field directly. The class is Serializable, so
 * rows can be persisted or passed along once loaded.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// This class represents the schema for the _SecurityLog_ByDate stored procedure.
	/// </summary>
	[Serializable]
	public class _SecurityLog_ByDateRow
	{
		#region Private Fields
		/// <summary>
		/// Each field starts as its type's Null, so any column that is NULL or never loaded reports
		/// IsNull as true.
		/// </summary>
		protected SqlInt32  _securityLog_ID = SqlInt32.Null;
		protected SqlByte  _securityLog_Type = SqlByte.Null;
		protected SqlDateTime  _securityLog_Date = SqlDateTime.Null;
		protected SqlDateTime  _securityLog_Time = SqlDateTime.Null;
		protected SqlString  _securityLog_Source = SqlString.Null;
		protected SqlString  _securityLog_Category = SqlString.Null;
		protected SqlString  _securityLog_User = SqlString.Null;
		protected SqlString  _securityLog_Computer = SqlString.Null;
		protected SqlString  _securityLog_Description = SqlString.Null;
		protected SqlString  _securityLog_Data = SqlString.Null;
		#endregion

		#region Constructors
		/// <summary>
		/// Leaves every field at Null; values can be assigned through the properties afterwards.
		/// </summary>
		public _SecurityLog_ByDateRow() {}

		public _SecurityLog_ByDateRow(SqlDataReader reader)
		{
			// Reads only the reader's current row and never calls Read, so the caller must advance
			// the reader first.
			this.LoadFromReader(reader);
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Loads the current row data via the DataReader.
		/// </summary>
		/// <param name="reader">The DataReader to read data.</param>
		protected void LoadFromReader(SqlDataReader reader)
		{
			// A null or closed reader is skipped silently, leaving every field Null.
			if (reader != null && !reader.IsClosed)
			{
				// Columns are fetched by position, so the procedure's column order and types must
				// match these ordinals; a type mismatch makes the typed getter throw
				// InvalidCastException.
				if (!reader.IsDBNull(0))
				{
					_securityLog_ID = reader.GetInt32(0);
				}
				if (!reader.IsDBNull(1))
				{
					_securityLog_Type = reader.GetByte(1);
				}
				if (!reader.IsDBNull(2))
				{
					_securityLog_Date = reader.GetDateTime(2);
				}
				if (!reader.IsDBNull(3))
				{
					// Time is read as a full DateTime independently of column 2; nothing here
					// combines the two values.
					_securityLog_Time = reader.GetDateTime(3);
				}
				if (!reader.IsDBNull(4))
				{
					_securityLog_Source = reader.GetString(4);
				}
				if (!reader.IsDBNull(5))
				{
					_securityLog_Category = reader.GetString(5);
				}
				if (!reader.IsDBNull(6))
				{
					_securityLog_User = reader.GetString(6);
				}
				if (!reader.IsDBNull(7))
				{
					_securityLog_Computer = reader.GetString(7);
				}
				if (!reader.IsDBNull(8))
				{
					_securityLog_Description = reader.GetString(8);
				}
				if (!reader.IsDBNull(9))
				{
					_securityLog_Data = reader.GetString(9);
				}
			}
		}
		#endregion
		#region Schema Properties
		/// <summary>
		/// Setters accept the Null value of each type, which restores the unloaded state.
		/// </summary>
		public SqlInt32 SecurityLog_ID
		{
			get
			{
				return _securityLog_ID ;
			}
			set
			{
				_securityLog_ID = value ;
			}
		}
		public SqlByte SecurityLog_Type
		{
			get
			{
				return _securityLog_Type ;
			}
			set
			{
				_securityLog_Type = value ;
			}
		}
		public SqlDateTime SecurityLog_Date
		{
			get
			{
				return _securityLog_Date ;
			}
			set
			{
				_securityLog_Date = value ;
			}
		}
		public SqlDateTime SecurityLog_Time
		{
			get
			{
				return _securityLog_Time ;
			}
			set
			{
				_securityLog_Time = value ;
			}
		}
		public SqlString SecurityLog_Source
		{
			get
			{
				return _securityLog_Source ;
			}
			set
			{
				_securityLog_Source = value ;
			}
		}
		public SqlString SecurityLog_Category
		{
			get
			{
				return _securityLog_Category ;
			}
			set
			{
				_securityLog_Category = value ;
			}
		}
		public SqlString SecurityLog_User
		{
			get
			{
				return _securityLog_User ;
			}
			set
			{
				_securityLog_User = value ;
			}
		}
		public SqlString SecurityLog_Computer
		{
			get
			{
				return _securityLog_Computer ;
			}
			set
			{
				_securityLog_Computer = value ;
			}
		}
		public SqlString SecurityLog_Description
		{
			get
			{
				return _securityLog_Description ;
			}
			set
			{
				_securityLog_Description = value ;
			}
		}
		public SqlString SecurityLog_Data
		{
			get
			{
				return _securityLog_Data ;
			}
			set
			{
				_securityLog_Data = value ;
			}
		}
		#endregion Schema Properties

	}
}
