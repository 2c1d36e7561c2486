/*
 * Reads and rewrites a user's role links through stored-procedure commands, each built with the
 * connection string kept in Name. FetchRecord turns each returned row into a role, and SaveUser
 * deletes the links and then inserts one per role. SqlExceptions are wrapped in the component's
 * own exception types.
 */
using System.Data.SqlClient;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Exceptions;
using MinoLix.SecureMe.Services.SqlClient;
using RoleCollections;

namespace Gateways
{
	/// <summary>
	/// The links between users and roles in SQL Server.
	/// </summary>
	internal class SqlUserGateway : EntityModels.EntityBase, IUserGateway
	{
		public SqlUserGateway(string connectionString)
		{
			// Name, inherited from EntityBase, holds the connection string that every command here
			// is built with.
			Name = connectionString;
		}

		public RoleList FetchRecord(int id)
		{
			try
			{
				_SecurityUserRoles_GetUserRoles command = new _SecurityUserRoles_GetUserRoles(Name);
				command.UserID = id;

				RoleList roles = new RoleList();
				// A user with no rows gets an empty list, not null.
				foreach (_SecurityUserRoles_GetUserRolesRow row in command.Execute())
					roles.Add(RoleStore.SqlRoleService.CreateRole(row));
				return roles;
			}
			catch (SqlException ex)
			{
				throw new DataConnectionException(ex);
			}
		}

		/// <summary>
		/// Replaces the user's role links with the roles the user holds now.
		/// </summary>
		public void SaveUser(IUser usr)
		{
			try
			{
				// The delete runs first so the inserts leave exactly the roles in usr.Roles; an
				// empty Roles leaves the user with no links.
				usp_DeleteSecurityUserRolesByUser delete = new usp_DeleteSecurityUserRolesByUser(Name);
				delete.SecurityUserRoles_UserID = usr.UserId;
				delete.Execute();

				foreach (IRole role in usr.Roles)
				{
					usp_InsertSecurityUserRole insert = new usp_InsertSecurityUserRole(Name);
					insert.SecurityUserRoles_UserID = usr.UserId;
					insert.SecurityUserRoles_RoleID = role.Id;
					insert.Execute();
				}
			}
			catch (SqlException ex)
			{
				throw new QueryExecutionException(ex);
			}
		}
	}
}
