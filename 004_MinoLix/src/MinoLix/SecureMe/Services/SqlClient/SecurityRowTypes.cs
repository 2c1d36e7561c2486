using System;
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Log rows selected by user; same columns as _SecurityLog_ByDateRow.
	/// </summary>
	[Serializable]
	public class _SecurityLog_ByUserRow : _SecurityLog_ByDateRow
	{
		public _SecurityLog_ByUserRow(SqlDataReader reader) : base(reader) { }
	}

	/// <summary>
	/// Log rows selected by description; same columns as _SecurityLog_ByDateRow.
	/// </summary>
	[Serializable]
	public class _SecurityLog_ByDescriptionRow : _SecurityLog_ByDateRow
	{
		public _SecurityLog_ByDescriptionRow(SqlDataReader reader) : base(reader) { }
	}

	/// <summary>
	/// User list item rows. Columns by position: ID, FirstName, LastName, UserName, Notes.
	/// </summary>
	[Serializable]
	public class _SecurityUsers_GetUserListItemsRow
	{
		public _SecurityUsers_GetUserListItemsRow(SqlDataReader reader)
		{
			if (!reader.IsDBNull(0)) SecurityUsers_ID = reader.GetInt32(0);
			if (!reader.IsDBNull(1)) SecurityUsers_FirstName = reader.GetString(1);
			if (!reader.IsDBNull(2)) SecurityUsers_LastName = reader.GetString(2);
			if (!reader.IsDBNull(3)) SecurityUsers_UserName = reader.GetString(3);
			if (!reader.IsDBNull(4)) SecurityUsers_Notes = reader.GetString(4);
		}

		public SqlInt32 SecurityUsers_ID { get; set; }
		public SqlString SecurityUsers_FirstName { get; set; }
		public SqlString SecurityUsers_LastName { get; set; }
		public SqlString SecurityUsers_UserName { get; set; }
		public SqlString SecurityUsers_Notes { get; set; }
	}

	/// <summary>
	/// A single user row; same columns as usp_SelectSecurityUsersAllRow.
	/// </summary>
	[Serializable]
	public class usp_SelectSecurityUserRow : usp_SelectSecurityUsersAllRow
	{
	}

	/// <summary>
	/// One page of user rows; same columns as usp_SelectSecurityUsersAllRow.
	/// </summary>
	[Serializable]
	public class usp_SelectSecurityUsersPagedRow : usp_SelectSecurityUsersAllRow
	{
	}

	/// <summary>
	/// Role rows. Columns by position: ID, Name, Authorization, Application (not read), Description.
	/// </summary>
	[Serializable]
	public class usp_SelectSecurityRolesAllRow
	{
		public usp_SelectSecurityRolesAllRow(SqlDataReader reader)
		{
			if (!reader.IsDBNull(0)) SecurityRoles_ID = reader.GetInt32(0);
			if (!reader.IsDBNull(1)) SecurityRoles_Name = reader.GetString(1);
			if (!reader.IsDBNull(2)) SecurityRoles_Authorization = reader.GetString(2);
			if (!reader.IsDBNull(4)) SecurityRoles_Description = reader.GetString(4);
		}

		public SqlInt32 SecurityRoles_ID { get; set; }
		public SqlString SecurityRoles_Name { get; set; }
		public SqlString SecurityRoles_Authorization { get; set; }
		public SqlString SecurityRoles_Description { get; set; }
	}

	/// <summary>
	/// Role rows selected by name; same columns as usp_SelectSecurityRolesAllRow.
	/// </summary>
	[Serializable]
	public class usp_SelectSecurityRolesBySecurityRoles_NameRow : usp_SelectSecurityRolesAllRow
	{
		public usp_SelectSecurityRolesBySecurityRoles_NameRow(SqlDataReader reader) : base(reader) { }
	}

	/// <summary>
	/// The roles of one user; same columns as usp_SelectSecurityRolesAllRow.
	/// </summary>
	[Serializable]
	public class _SecurityUserRoles_GetUserRolesRow : usp_SelectSecurityRolesAllRow
	{
		public _SecurityUserRoles_GetUserRolesRow(SqlDataReader reader) : base(reader) { }
	}

	/// <summary>
	/// Stored policy rows. Columns by position: ID (not read), Key, Value.
	/// </summary>
	[Serializable]
	public class usp_SelectSecurityPoliciesAllRow
	{
		public usp_SelectSecurityPoliciesAllRow(SqlDataReader reader)
		{
			if (!reader.IsDBNull(1)) SecurityPolicies_Key = reader.GetInt32(1);
			if (!reader.IsDBNull(2)) SecurityPolicies_Value = reader.GetString(2);
		}

		public SqlInt32 SecurityPolicies_Key { get; set; }
		public SqlString SecurityPolicies_Value { get; set; }
	}
}
