/*
 * Stores users through SQL stored-procedure command classes, each built from the connection string
 * kept in Name. Rows are mapped into SecureUser objects. GetUser then loads the user's roles
 * through the user gateway and copies each role's authorization records into the user's own list.
 * InsertUser and UpdateUser write the user row first and then call gateway.SaveUser. Password and
 * history values pass through the client's Decrypt before storage and through Encrypt when read
 * back. SqlExceptions are wrapped in library exception types.
 */
using System;
using System.Collections.ObjectModel;

using System.Data.SqlTypes;

using MinoLix.SecureMe.Exceptions;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Services;


using MinoLix.SecureMe.Services.SqlClient;

using MinoLix.SecureMe;

namespace UserStore
{
	/// <summary>
	/// Summary description for UserService.
	/// </summary>
	internal class SqlUserService : EntityModels.EntityBase,
		MinoLix.SecureMe.Services.IUserService
	{
		/// <summary>
		/// Name holds the connection string that every command in this class is created with.
		/// </summary>
		public SqlUserService(string connectionString)
		{
			Name = connectionString;
		}

		/// <summary>
		/// A null LockoutStart column stays null. The history column is passed through Encrypt as a
		/// whole and then split on ':', skipping empty pieces, so "a:b:" yields the two entries a
		/// and b.
		/// </summary>
		private static UserModels.SecureUser CreateUser(usp_SelectSecurityUsersBySecurityUsers_UserNameRow row)
		{
			// returns a copy of the object
			// not a reference to one

			UserModels.SecureUser user = new UserModels.SecureUser();

			user.UserId = (int)row.SecurityUsers_ID;
			user.FirstName = (string)row.SecurityUsers_FirstName;
			user.LastName = (string)row.SecurityUsers_LastName;
			user.Initial = (string)row.SecurityUsers_Initial;
			user.UserName = (string)row.SecurityUsers_UserName;
            user.Password = ComponentCreator.Client.Encrypt((string)row.SecurityUsers_Password);
			user.EncryptedPassword = (string)row.SecurityUsers_Password;
			user.ResetPassword = (bool)row.SecurityUsers_ResetPwd;
			user.Notes = (string)row.SecurityUsers_Notes;
			user.ExtendedProperties = (string)row.SecurityUsers_ExtendedProp;
			user.PasswordDate = (DateTime)row.SecurityUsers_PasswordDate;
			user.Disabled = (bool)row.SecurityUsers_Disabled;
			user.NoPasswordExpiration = (bool)row.SecurityUsers_NoPwdExpiration;
			if(!row.SecurityUsers_LockoutStart.IsNull)
				user.LockoutStart = (DateTime)row.SecurityUsers_LockoutStart;
			else
				user.LockoutStart = null;

			string history = (string)row.SecurityUsers_PwdHx;
			
			if(history.Length > 0)
			{
                history = ComponentCreator.Client.Encrypt(history);
				string[] entries = history.Split(':');

				foreach(string entry in entries)
				{
					if(entry.Length > 0)
					{
						user.PasswordHistory.Add(entry);
					}
				}
			}
			return user;
		}

		public bool UserExists(string userName)
		{
			// selects a user by name.
			// returns true if the user exist

			usp_SelectSecurityUsersBySecurityUsers_UserName command = new 
				usp_SelectSecurityUsersBySecurityUsers_UserName(Name);

			command.SecurityUsers_UserName = userName;

			usp_SelectSecurityUsersBySecurityUsers_UserNameRowCollection rows = command.Execute();

			if(rows.Count > 0)
				return true;

			return false;
		}

		public void DeleteUser(string userName)
		{
			// this is an easy one.

			try
			{
				usp_DeleteSecurityUserByName 
					command = new usp_DeleteSecurityUserByName(Name);

				command.SecurityUsers_UserName = userName;
				command.Execute();
			}
			catch(System.Data.SqlClient.SqlException ex)
			{
				throw new DataConnectionException(ex);
			}
		}

		/// <summary>
		/// Returns null when no row matches and uses only the first row otherwise. Roles must be
		/// loaded before the loop because it reads user.Roles; each role's authorization is copied
		/// as a new record with the same name and id.
		/// </summary>
		public IUser GetUser(string userName)
		{
			// Get user by name
			// returns an IUser interface

			try
			{
				usp_SelectSecurityUsersBySecurityUsers_UserName command 
					= new usp_SelectSecurityUsersBySecurityUsers_UserName(Name);

				command.SecurityUsers_UserName = userName;

				usp_SelectSecurityUsersBySecurityUsers_UserNameRowCollection rows = 
					command.Execute();

				// i should not need to check for duplicates
				// this is handled elsewhere; which include
				// "Insert", and "Update" methods...

				UserModels.SecureUser user = null;

				if(rows.Count > 0)
				{
					user = CreateUser(rows[0]);
				}

				if(user != null)
				{
					Gateways.IUserGateway
						gateway = ServiceCreator.GetUserGateway();

					user.LoadRoles(gateway.FetchRecord(user.UserId));


					foreach(Roles.Role role in user.Roles)
					{
						foreach(Authorization.AuthorizationRecord authorization in role.Authorizations)
						{
							((AuthorizationCollections.AuthorizationList)user.Authorizations).Add(new Authorization.AuthorizationRecord(authorization.Name, authorization.Id));
						}
					}	
				}
				return user;
			}
			catch(System.Data.SqlClient.SqlException ex)
			{
				throw new UserRetrievalException(userName, ex);
			}
		}

		public int GetUserId(string userName)
		{
			try
			{
				_SecurityUsers_GetUserID command = 
					new _SecurityUsers_GetUserID(Name);

				command.UserName = userName;
				command.Execute();

				// The stored procedure returns the id through the command's UserID output, cast to
				// int.
				return (int)command.UserID;
			}
			catch(System.Data.SqlClient.SqlException ex)
			{
				throw new DataConnectionException(ex);
			}
		}

		public Collection<string> GetUserList()
		{
			Collection<string> userNames = new Collection<string>();

			_SecurityUsers_GetUserList 
				command = new _SecurityUsers_GetUserList(Name);

			try
			{
				_SecurityUsers_GetUserListRowCollection rows = command.Execute();

				foreach(_SecurityUsers_GetUserListRow row in rows)
				{
					userNames.Add((string)row.SecurityUsers_UserName);
				}

				return userNames;
			}
			catch(System.Data.SqlClient.SqlException ex)
			{
				throw new DataConnectionException(ex);
			}
		}
		
		public Collection<IUserListItem> GetUserListItems()
		{
			Collection<IUserListItem> items = new Collection<IUserListItem>();

			_SecurityUsers_GetUserListItems 
				command = new _SecurityUsers_GetUserListItems(Name);

			try
			{
				_SecurityUsers_GetUserListItemsRowCollection rows = command.Execute();

				foreach(_SecurityUsers_GetUserListItemsRow row in rows)
				{
					Entities2.UserListItem
						item = new Entities2.UserListItem();

					// FullName joins first and last name with a single space.
					item.FullName = (string)(row.SecurityUsers_FirstName+ " " + row.SecurityUsers_LastName);
					item.Description = (string)row.SecurityUsers_Notes;
					item.UserId = (int)row.SecurityUsers_ID;
					item.UserName = (string)row.SecurityUsers_UserName;


					items.Add(item);
				}
				return items;
			}
			catch(System.Data.SqlClient.SqlException ex)
			{
				throw new DataConnectionException(ex);
			}
		}

		/// <summary>
		/// Returns false without writing anything when the user name already exists. History is
		/// serialized only when it is non-empty and the policy enforces history, so ["a","b"] is
		/// stored as "a:b:"; otherwise an empty string is stored. PasswordDate.Value throws
		/// InvalidOperationException when PasswordDate is null.
		/// </summary>
		public bool InsertUser(IUser user)
		{
			if(UserExists(user.UserName))
			{
				return false;
			}

			usp_InsertSecurityUser command = new usp_InsertSecurityUser(Name);

			command.SecurityUsers_FirstName = user.FirstName;
			command.SecurityUsers_LastName = user.LastName;
			command.SecurityUsers_Initial = user.Initial;
			command.SecurityUsers_UserName = user.UserName;
			command.SecurityUsers_Password = ComponentCreator.Client.Decrypt(user.Password);
			command.SecurityUsers_ResetPwd = user.ResetPassword;
			command.SecurityUsers_Notes = user.Notes;
			command.SecurityUsers_ExtendedProp = user.ExtendedProperties;
			command.SecurityUsers_PasswordDate = user.PasswordDate.Value;
			command.SecurityUsers_Disabled = user.Disabled;
			command.SecurityUsers_NoPwdExpiration = user.NoPasswordExpiration;

			if(user.LockoutStart != null)
				command.SecurityUsers_LockoutStart = user.LockoutStart.Value;
			else
				command.SecurityUsers_LockoutStart = SqlDateTime.Null;

			string history = string.Empty;

			if(user.PasswordHistory.Count > 0 &&
				ComponentCreator.Client.Policies.EnforcePasswordHistory > 0)
			{
				System.Text.StringBuilder
					builder = new System.Text.StringBuilder();

				foreach(string entry in user.PasswordHistory)
				{
					builder.Append(entry + ":");
				}
				history = builder.ToString();
			}

			command.SecurityUsers_PwdHx = ComponentCreator.Client.Decrypt(history);
			try
			{
				command.Execute();

				// after our little insertion, grab the
				// ID:
				user.UserId = GetUserId(user.UserName);
						
				Gateways.IUserGateway
					gateway = ServiceCreator.GetUserGateway();

				gateway.SaveUser(user);

				return true;

			}
			catch(System.Data.SqlClient.SqlException ex)
			{
				throw new UserInsertionException(
					ex, command.ToString());
			}
		}

		/// <summary>
		/// Uses the same field mapping as InsertUser, keyed by UserId. When EnforcePasswordHistory
		/// is 0, an empty history is written, which clears any stored entries.
		/// </summary>
		public void UpdateUser(IUser user)
		{
			usp_UpdateSecurityUser command = new usp_UpdateSecurityUser(Name);

			command.SecurityUsers_ID= user.UserId;
			command.SecurityUsers_FirstName = user.FirstName;
			command.SecurityUsers_LastName = user.LastName;
			command.SecurityUsers_Initial = user.Initial;
			command.SecurityUsers_UserName = user.UserName;
			command.SecurityUsers_Password = ComponentCreator.Client.Decrypt(user.Password);
			command.SecurityUsers_ResetPwd = user.ResetPassword;
			command.SecurityUsers_Notes = user.Notes;
			command.SecurityUsers_ExtendedProp = user.ExtendedProperties;
			command.SecurityUsers_PasswordDate = user.PasswordDate.Value;
			command.SecurityUsers_Disabled = user.Disabled;
			command.SecurityUsers_NoPwdExpiration = user.NoPasswordExpiration;

			if(user.LockoutStart != null)
				command.SecurityUsers_LockoutStart = user.LockoutStart.Value;
			else
				command.SecurityUsers_LockoutStart = SqlDateTime.Null;

			string history = string.Empty;

			if(user.PasswordHistory.Count > 0 &&
				ComponentCreator.Client.Policies.EnforcePasswordHistory > 0)
			{
				System.Text.StringBuilder
					builder = new System.Text.StringBuilder();

				foreach(string entry in user.PasswordHistory)
				{
					builder.Append(entry + ":");
				}
				history = builder.ToString();
			}

			command.SecurityUsers_PwdHx = ComponentCreator.Client.Decrypt(history);

			Gateways.IUserGateway gateway;
			try
			{
				command.Execute();

				// Roles...
				gateway = ServiceCreator.GetUserGateway();

				gateway.SaveUser(user);
			}
			catch(System.Data.SqlClient.SqlException ex)
			{
				throw new UserUpdateException(ex);
			}
		}

		public void LockoutUser(string userName, int minutes)
		{
			// Stores the lockout date, which is the current
			// time plus the number of minutes to lock
			// the user out for.

			try
			{
				MinoLix.SecureMe.Services.SqlClient._SecurityUsers_LockOut lockout =
					new MinoLix.SecureMe.Services.SqlClient._SecurityUsers_LockOut(Name);

				// For example, minutes 30 at 10:00 stores 10:30; LogonSession compares this value
				// against the current time.
				lockout.Date = DateTime.Now.AddMinutes(minutes);
				lockout.UserName = userName;
				lockout.Execute();

			}
			catch(System.Data.SqlClient.SqlException ex
				)
			{
				//wraps and re-throws the exception so that it would remain transparent
				//from any other component using the currnt one

				throw new QueryExecutionException(ex);
			}

		}

		public bool IsPasswordUnique(string encryptedPassword)
		{
			// returns true where the password is unique...

			try
			{	
				MinoLix.SecureMe.Services.SqlClient.SecurityUsersIsPasswordUnique
					command = new MinoLix.SecureMe.Services.SqlClient.SecurityUsersIsPasswordUnique(Name);

				command.EncryptedPassword = (SqlString)(encryptedPassword);
				command.Execute();

				// Only a return value of 1 counts as unique; any other value gives false.
				if (command.ReturnValue == 1) 
					return true;
				
				return false;
			}
			catch(System.Data.SqlClient.SqlException ex)
			{
				throw new DataConnectionException(ex);
			}
		}

	}
}
