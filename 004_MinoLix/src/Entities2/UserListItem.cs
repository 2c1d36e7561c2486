/*
 * Holds one user's id, login name, full name and description, and turns them into the text cells
 * of one list row.
 */
namespace Entities2
{
	internal class UserListItem : global::MinoLix.SecureMe.Entities.IUserListItem
	{
		private int userId;

		private string userName;

		private string fullName;

		public int UserId
		{
			get
			{
				return userId;
			}
			set
			{
				userId = value;
			}
		}

		public string UserName
		{
			get
			{
				return userName;
			}
			set
			{
				userName = value;
			}
		}

		public string FullName
		{
			get
			{
				return fullName;
			}
			set
			{
				fullName = value;
			}
		}

		public string Description { get; set; }

		/// <summary>
		/// Returns a new three-cell array ordered name, full name, description; UserId is left out,
		/// and a null property stays null in its cell.
		/// </summary>
		public string[] GetStringForListView()
		{
			string[] result;
			string[] array = new string[]
			{
				UserName,
				FullName,
				Description
			};
			result = array;
			return result;
		}
	}
}
