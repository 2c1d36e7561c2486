/*
 * Maps roles to stored procedures, each scoped by the application key given at construction, so
 * two applications can hold roles of the same name. Reads turn rows into Roles.Role objects
 * through CreateRole. Writes send the role's authorizations as the string ToEncryptedString
 * produces. SqlExceptions become DataConnectionException for reads and deletes and
 * QueryExecutionException for inserts and updates.
 */
using System.Data.SqlClient;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Exceptions;
using MinoLix.SecureMe.Services;
using MinoLix.SecureMe.Services.SqlClient;
using RoleCollections;

namespace RoleStore
{
	/// <summary>
	/// Roles of one application (the ApplicationKey) in SQL Server. The authorizations are stored
	/// as the role's encrypted authorization string.
	/// </summary>
	internal class SqlRoleService : EntityModels.EntityBase, IRoleService
	{
		/// <summary>
		/// Passed to every procedure, so reads, writes and deletes touch only this application's
		/// roles.
		/// </summary>
		private readonly string application;

		public SqlRoleService(string connectionString, string applicationKey)
		{
			Name = connectionString;
			application = applicationKey;
		}

		/// <summary>
		/// A NULL authorization column is passed on as null, and a NULL description becomes an
		/// empty string.
		/// </summary>
		internal static Roles.Role CreateRole(usp_SelectSecurityRolesAllRow row)
		{
			Roles.Role role = new Roles.Role((int)row.SecurityRoles_ID, (string)row.SecurityRoles_Name,
				row.SecurityRoles_Authorization.IsNull ? null : (string)row.SecurityRoles_Authorization);
			role.Description = row.SecurityRoles_Description.IsNull ? string.Empty : (string)row.SecurityRoles_Description;
			return role;
		}

		public IRole GetRole(string roleName)
		{
			try
			{
				usp_SelectSecurityRolesBySecurityRoles_Name command = new usp_SelectSecurityRolesBySecurityRoles_Name(Name);
				command.SecurityRoles_Name = roleName;
				command.SecurityRoles_Application = application;

				usp_SelectSecurityRolesBySecurityRoles_NameRowCollection rows = command.Execute();
				// Only the first row is used when several match; no match returns null, which
				// InsertRole relies on.
				return rows.Count > 0 ? CreateRole(rows[0]) : null;
			}
			catch (SqlException ex)
			{
				throw new DataConnectionException(ex);
			}
		}

		public IRoleCollection GetRoles()
		{
			try
			{
				usp_SelectSecurityRolesAll command = new usp_SelectSecurityRolesAll(Name);
				command.SecurityRoles_Application = application;

				RoleList roles = new RoleList();
				// Each row is converted by CreateRole; an application with no roles yields an
				// empty list.
				foreach (usp_SelectSecurityRolesAllRow row in command.Execute())
					roles.Add(CreateRole(row));
				return roles;
			}
			catch (SqlException ex)
			{
				throw new DataConnectionException(ex);
			}
		}

		public void UpdateRole(IRole role)
		{
			try
			{
				usp_UpdateSecurityRole command = new usp_UpdateSecurityRole(Name);
				command.SecurityRoles_ID = role.Id;
				command.SecurityRoles_Name = role.Name;
				// The authorizations are sent in the same encrypted string form that CreateRole
				// later hands back to the Role constructor.
				command.SecurityRoles_Authorization = role.Authorizations.ToEncryptedString();
				command.SecurityRoles_Application = application;
				command.SecurityRoles_Description = role.Description;
				command.Execute();
			}
			catch (SqlException ex)
			{
				throw new QueryExecutionException(ex);
			}
		}

		/// <summary>
		/// Returns false when the application already has a role of that name.
		/// </summary>
		public bool InsertRole(IRole role)
		{
			// The name check runs first as a separate query, and its DataConnectionException
			// propagates unchanged.
			if (GetRole(role.Name) != null)
				return false;

			try
			{
				usp_InsertSecurityRole command = new usp_InsertSecurityRole(Name);
				command.SecurityRoles_Name = role.Name;
				command.SecurityRoles_Authorization = role.Authorizations.ToEncryptedString();
				command.SecurityRoles_Application = application;
				command.SecurityRoles_Description = role.Description;
				command.Execute();

				// The new id comes back from the procedure after Execute and is written into the
				// caller's role, so the same object can be passed to UpdateRole later.
				role.Id = (int)command.SecurityRoles_ID;
				return true;
			}
			catch (SqlException ex)
			{
				throw new QueryExecutionException(ex);
			}
		}

		public void DeleteRole(string roleName)
		{
			try
			{
				// Deletes by name within this application only.
				usp_DeleteSecurityRoleByName command = new usp_DeleteSecurityRoleByName(Name);
				command.SecurityRoles_Name = roleName;
				command.SecurityRoles_Application = application;
				command.Execute();
			}
			catch (SqlException ex)
			{
				throw new DataConnectionException(ex);
			}
		}
	}
}
