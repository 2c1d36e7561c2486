/*
 * Keeps query results in memory. SqlRowList wraps a List of one row type and exposes list-style
 * members. Each concrete collection binds a row type to its own list interface and typed
 * enumerator. The procedure wrappers create a collection, Add one row per reader row and return
 * it; callers then index it or walk it with GetEnumerator. Nothing here touches the database, and
 * the list is not synchronized.
 */
using System.Collections.Generic;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Typed row list behind the I…RowList contracts of SecurityCollections.cs. Each collection
	/// below adds its own typed enumerator.
	/// </summary>
	public abstract class SqlRowList<TRow>
	{
		/// <summary>
		/// The only state: every member delegates to it, so row order is the order in which rows
		/// were added or inserted.
		/// </summary>
		private readonly List<TRow> rows = new List<TRow>();

		public int Count { get { return rows.Count; } }
		/// <summary>
		/// False: concurrent users must lock SyncRoot themselves, and SyncRoot is the inner list.
		/// </summary>
		public bool IsSynchronized { get { return false; } }
		public object SyncRoot { get { return rows; } }
		public bool IsFixedSize { get { return false; } }
		public bool IsReadOnly { get { return false; } }

		/// <summary>
		/// The index runs from 0 to Count - 1; any other value throws ArgumentOutOfRangeException
		/// from List. The setter replaces a row in place.
		/// </summary>
		public TRow this[int index]
		{
			get { return rows[index]; }
			set { rows[index] = value; }
		}

		/// <summary>
		/// Returns the new row's index, which is Count - 1 after adding: on an empty list the first
		/// Add returns 0 and the second returns 1.
		/// </summary>
		public int Add(TRow value)
		{
			rows.Add(value);
			return rows.Count - 1;
		}

		public void Clear() { rows.Clear(); }
		/// <summary>
		/// Contains, IndexOf and Remove use the row type's default equality; for rows that don't
		/// override Equals, only the same instance matches, not an equal-looking row.
		/// </summary>
		public bool Contains(TRow value) { return rows.Contains(value); }
		public int IndexOf(TRow value) { return rows.IndexOf(value); }
		public void Insert(int index, TRow value) { rows.Insert(index, value); }
		/// <summary>
		/// Removes only the first match and does nothing when there is none.
		/// </summary>
		public void Remove(TRow value) { rows.Remove(value); }
		public void RemoveAt(int index) { rows.RemoveAt(index); }
		/// <summary>
		/// Throws if the array has no room for Count rows starting at arrayIndex.
		/// </summary>
		public void CopyTo(TRow[] array, int arrayIndex) { rows.CopyTo(array, arrayIndex); }

		/// <summary>
		/// Walks the list by index rather than with List's own enumerator, so changes made during a
		/// walk are not detected: a row added mid-walk is visited, and removing an earlier row
		/// shifts the rest left so that one row is skipped.
		/// </summary>
		public class RowEnumerator
		{
			private readonly SqlRowList<TRow> list;
			/// <summary>
			/// -1 means before the first row, so MoveNext must be called before Current.
			/// </summary>
			private int index = -1;

			public RowEnumerator(SqlRowList<TRow> list) { this.list = list; }

			/// <summary>
			/// Reads the live list; before the first MoveNext, or after MoveNext has returned
			/// false, this throws ArgumentOutOfRangeException.
			/// </summary>
			public TRow Current { get { return list[index]; } }
			/// <summary>
			/// Pre-increments: with 2 rows, the calls return true (index 0), true (index 1), then
			/// false (index 2), and further calls keep returning false.
			/// </summary>
			public bool MoveNext() { return ++index < list.Count; }
			public void Reset() { index = -1; }
		}
	}

	/// <summary>
	/// Each collection pairs a row type with its list interface. GetEnumerator returns a new
	/// Enumerator positioned before the first row, and the nested Enumerator only adds the
	/// interface to RowEnumerator. The collections below repeat this pattern with other row types.
	/// </summary>
	public class _SecurityLog_ByDateRowCollection : SqlRowList<_SecurityLog_ByDateRow>, I_SecurityLog_ByDateRowList
	{
		public I_SecurityLog_ByDateRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, I_SecurityLog_ByDateRowEnumerator { public Enumerator(_SecurityLog_ByDateRowCollection c) : base(c) { } }
	}

	public class _SecurityLog_ByDescriptionRowCollection : SqlRowList<_SecurityLog_ByDescriptionRow>, I_SecurityLog_ByDescriptionRowList
	{
		public I_SecurityLog_ByDescriptionRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, I_SecurityLog_ByDescriptionRowEnumerator { public Enumerator(_SecurityLog_ByDescriptionRowCollection c) : base(c) { } }
	}

	public class _SecurityLog_ByUserRowCollection : SqlRowList<_SecurityLog_ByUserRow>, I_SecurityLog_ByUserRowList
	{
		public I_SecurityLog_ByUserRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, I_SecurityLog_ByUserRowEnumerator { public Enumerator(_SecurityLog_ByUserRowCollection c) : base(c) { } }
	}

	public class _SecurityUserRoles_GetUserRolesRowCollection : SqlRowList<_SecurityUserRoles_GetUserRolesRow>, I_SecurityUserRoles_GetUserRolesRowList
	{
		public I_SecurityUserRoles_GetUserRolesRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, I_SecurityUserRoles_GetUserRolesRowEnumerator { public Enumerator(_SecurityUserRoles_GetUserRolesRowCollection c) : base(c) { } }
	}

	public class _SecurityUsers_GetUserListRowCollection : SqlRowList<_SecurityUsers_GetUserListRow>, I_SecurityUsers_GetUserListRowList
	{
		public I_SecurityUsers_GetUserListRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, I_SecurityUsers_GetUserListRowEnumerator { public Enumerator(_SecurityUsers_GetUserListRowCollection c) : base(c) { } }
	}

	public class _SecurityUsers_GetUserListItemsRowCollection : SqlRowList<_SecurityUsers_GetUserListItemsRow>, I_SecurityUsers_GetUserListItemsRowList
	{
		public I_SecurityUsers_GetUserListItemsRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, I_SecurityUsers_GetUserListItemsRowEnumerator { public Enumerator(_SecurityUsers_GetUserListItemsRowCollection c) : base(c) { } }
	}

	public class usp_SelectSecurityPoliciesAllRowCollection : SqlRowList<usp_SelectSecurityPoliciesAllRow>, Iusp_SelectSecurityPoliciesAllRowList
	{
		public Iusp_SelectSecurityPoliciesAllRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, Iusp_SelectSecurityPoliciesAllRowEnumerator { public Enumerator(usp_SelectSecurityPoliciesAllRowCollection c) : base(c) { } }
	}

	public class usp_SelectSecurityRolesAllRowCollection : SqlRowList<usp_SelectSecurityRolesAllRow>, Iusp_SelectSecurityRolesAllRowList
	{
		public Iusp_SelectSecurityRolesAllRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, Iusp_SelectSecurityRolesAllRowEnumerator { public Enumerator(usp_SelectSecurityRolesAllRowCollection c) : base(c) { } }
	}

	public class usp_SelectSecurityRolesBySecurityRoles_NameRowCollection : SqlRowList<usp_SelectSecurityRolesBySecurityRoles_NameRow>, Iusp_SelectSecurityRolesBySecurityRoles_NameRowList
	{
		public Iusp_SelectSecurityRolesBySecurityRoles_NameRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, Iusp_SelectSecurityRolesBySecurityRoles_NameRowEnumerator { public Enumerator(usp_SelectSecurityRolesBySecurityRoles_NameRowCollection c) : base(c) { } }
	}

	public class usp_SelectSecurityUsersAllRowCollection : SqlRowList<usp_SelectSecurityUsersAllRow>, Iusp_SelectSecurityUsersAllRowList
	{
		public Iusp_SelectSecurityUsersAllRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, Iusp_SelectSecurityUsersAllRowEnumerator { public Enumerator(usp_SelectSecurityUsersAllRowCollection c) : base(c) { } }
	}

	public class usp_SelectSecurityUsersBySecurityUsers_UserNameRowCollection : SqlRowList<usp_SelectSecurityUsersBySecurityUsers_UserNameRow>, Iusp_SelectSecurityUsersBySecurityUsers_UserNameRowList
	{
		public Iusp_SelectSecurityUsersBySecurityUsers_UserNameRowEnumerator GetEnumerator() { return new Enumerator(this); }
		private class Enumerator : RowEnumerator, Iusp_SelectSecurityUsersBySecurityUsers_UserNameRowEnumerator { public Enumerator(usp_SelectSecurityUsersBySecurityUsers_UserNameRowCollection c) : base(c) { } }
	}
}
