/*
 * Holds a role's id, name, description and authorization collection. The public constructor gives
 * empty strings and Id 1. The internal constructor passes a stored authorization string through
 * ComponentCreator.Client.Encrypt, then splits it on '~' into numeric ids that are looked up in
 * the client's global authorizations. GetStringForListView supplies name and description as two
 * display columns.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml.Serialization;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe;

namespace Roles
{
	/// <summary>
	/// Summary description for Role.
	/// </summary>
	internal class Role : IRole
	{
	
		string roleDescription;
		int roleId;
		string roleName;
		IAuthorizationCollection roleAuthorizations;

		public Role()
		{
			Name = string.Empty;
			Id = 1;
			Authorizations = new AuthorizationCollections.AuthorizationList();
			Description = string.Empty;
		}

		/// <summary>
		/// A null or empty string leaves the authorization collection empty instead of being
		/// parsed.
		/// </summary>
		internal Role(int id, string name, string encryptedAuthorizationString)
		{

			Id = id;
			Name = name;
			Authorizations = new AuthorizationCollections.AuthorizationList();

			if(!string.IsNullOrEmpty(encryptedAuthorizationString))
			{
                encryptedAuthorizationString = ComponentCreator.Client.Encrypt(encryptedAuthorizationString);
				LoadAuthorizations(encryptedAuthorizationString);
			}
		}

		public override string ToString()
		{
			return Name;
		}

		public string Description
		{
			get
			{
				return roleDescription;
			}
			set
			{
				roleDescription = value;
			}
		}

		public int Id
		{
			get
			{
				return roleId;
			}
			set
			{
				roleId = value;
			}
		}

		public string Name
		{
			get
			{
				return roleName;
			}
			set
			{
				roleName = value;
			}
		}

		public IAuthorizationCollection Authorizations
		{
			get
			{
				return roleAuthorizations;
			}
			private set
			{
				roleAuthorizations = value;
			}
		}

		private void LoadAuthorizations(string authorizationString)
		{
			// The authorization string lists the IDs
			// of the authorization objects to add
			// to this role's collection.

			if(authorizationString.Length == 0)
				return;

			string[] parts = authorizationString.Split('~');
			int id;

			foreach(string part in parts)
			{
				// For example, "3~7" adds ids 3 and 7. int.Parse throws FormatException on any
				// non-numeric piece, including the empty piece a trailing '~' produces.
				id = int.Parse(part);

				// The authorization's name comes from FindName on the global authorizations, keyed
				// by the parsed id.
				Authorizations.AddAuthorization(ComponentCreator.Client.GlobalAuthorizations.FindName(id), id);
			}
		}

		public string[] GetStringForListView()
		{
			string[] values = new string[2];
			values[0] = Name;
			values[1] = Description;
			return values;

		}

	}
}
