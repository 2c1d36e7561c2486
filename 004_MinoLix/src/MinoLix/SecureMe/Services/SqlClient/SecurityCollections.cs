/*
 * Declares only interfaces: a list, collection and enumerator contract for each of thirteen row
 * types, so code can hold and walk rows of one type without casts. Each list contract extends its
 * collection contract, which supplies Count, CopyTo and GetEnumerator, and that GetEnumerator
 * returns a typed enumerator exposing Current, MoveNext and Reset. Because these members are
 * present, a foreach over a variable of any collection or list type here compiles by pattern and
 * yields typed rows. None of the contracts inherits from System.Collections interfaces.
 */
using MinoLix.SecureMe.Services.SqlClient;

namespace MinoLix.SecureMe.Services.SqlClient
{
    #region Collections

    /// <summary>
    /// Through its base, a reference of this type offers Count, CopyTo and GetEnumerator alongside
    /// the indexer and mutating methods declared here; the same three-part layout repeats for every
    /// row type below.
    /// </summary>
    public interface I_SecurityLog_ByDateRowList : I_SecurityLog_ByDateRowCollection
    {
        /// <summary>
        /// Mirrors IList.IsFixedSize: true means the length may not change, so Add, Insert, Remove
        /// and RemoveAt are not expected to work, while the indexer setter still may.
        /// </summary>
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        /// <summary>
        /// Zero-based by the IList convention; the setter replaces the row in that slot, so after
        /// list[1] = row the Count is unchanged and the old row at slot 1 is gone.
        /// </summary>
        _SecurityLog_ByDateRow this[int index] { get; set; }
        int Add( _SecurityLog_ByDateRow value );
        void Clear();
        bool Contains( _SecurityLog_ByDateRow value );
        int IndexOf( _SecurityLog_ByDateRow value );
        void Insert( int index, _SecurityLog_ByDateRow value );
        void Remove( _SecurityLog_ByDateRow value );
        void RemoveAt( int index );
    }
    /// <summary>
    /// Has no members that change contents: code handed only this type can count, copy and walk the
    /// rows but cannot add or remove any.
    /// </summary>
    public interface I_SecurityLog_ByDateRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        /// <summary>
        /// arrayIndex is the first destination slot: copying 3 rows with arrayIndex 2 fills slots
        /// 2, 3 and 4, so the array must hold at least arrayIndex plus Count elements.
        /// </summary>
        void CopyTo( _SecurityLog_ByDateRow[] array, int arrayIndex );
        I_SecurityLog_ByDateRowEnumerator GetEnumerator();
    }
    /// <summary>
    /// Typed counterpart of IEnumerator whose Current returns the row type directly, so callers
    /// need no cast from object.
    /// </summary>
    public interface I_SecurityLog_ByDateRowEnumerator
    {
        _SecurityLog_ByDateRow Current { get; }
        /// <summary>
        /// Advances one row and returns false once past the end; over a two-row collection the
        /// calls return true, true, then false.
        /// </summary>
        bool MoveNext();
        void Reset();
    }



    /// <summary>
    /// Same shape as the list above but typed for its own row type, so rows of the two kinds cannot
    /// be mixed in one list.
    /// </summary>
    public interface I_SecurityLog_ByDescriptionRowList : I_SecurityLog_ByDescriptionRowCollection
    {
        bool IsFixedSize { get; }
        /// <summary>
        /// Mirrors IList.IsReadOnly: true means neither the indexer setter nor any mutating method
        /// is expected to change the list.
        /// </summary>
        bool IsReadOnly { get; }
        _SecurityLog_ByDescriptionRow this[int index] { get; set; }
        /// <summary>
        /// The int mirrors IList.Add, where it is the position the new row took; adding to an empty
        /// list would give 0.
        /// </summary>
        int Add( _SecurityLog_ByDescriptionRow value );
        void Clear();
        bool Contains( _SecurityLog_ByDescriptionRow value );
        int IndexOf( _SecurityLog_ByDescriptionRow value );
        void Insert( int index, _SecurityLog_ByDescriptionRow value );
        void Remove( _SecurityLog_ByDescriptionRow value );
        void RemoveAt( int index );
    }
    public interface I_SecurityLog_ByDescriptionRowCollection
    {
        int Count { get; }
        /// <summary>
        /// Paired with SyncRoot in the ICollection pattern: when this is false, code sharing the
        /// collection across threads locks on SyncRoot around enumeration and changes.
        /// </summary>
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( _SecurityLog_ByDescriptionRow[] array, int arrayIndex );
        I_SecurityLog_ByDescriptionRowEnumerator GetEnumerator();
    }
    public interface I_SecurityLog_ByDescriptionRowEnumerator
    {
        /// <summary>
        /// Holds a row only after MoveNext has returned true; before the first MoveNext, or after
        /// it returns false, there is no current row to read.
        /// </summary>
        _SecurityLog_ByDescriptionRow Current { get; }
        bool MoveNext();
        void Reset();
    }



    /// <summary>
    /// Code that only reads _SecurityLog_ByUserRow elements can take the collection interface this
    /// extends, which has no mutators.
    /// </summary>
    public interface I_SecurityLog_ByUserRowList : I_SecurityLog_ByUserRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        _SecurityLog_ByUserRow this[int index] { get; set; }
        int Add( _SecurityLog_ByUserRow value );
        /// <summary>
        /// Empties the list, leaving Count at 0; a fixed-size or read-only list is not expected to
        /// allow it.
        /// </summary>
        void Clear();
        bool Contains( _SecurityLog_ByUserRow value );
        int IndexOf( _SecurityLog_ByUserRow value );
        void Insert( int index, _SecurityLog_ByUserRow value );
        void Remove( _SecurityLog_ByUserRow value );
        void RemoveAt( int index );
    }
    public interface I_SecurityLog_ByUserRowCollection
    {
        /// <summary>
        /// For the list that extends this, valid indexes run from 0 to Count minus 1, so an empty
        /// collection has none.
        /// </summary>
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( _SecurityLog_ByUserRow[] array, int arrayIndex );
        I_SecurityLog_ByUserRowEnumerator GetEnumerator();
    }
    public interface I_SecurityLog_ByUserRowEnumerator
    {
        _SecurityLog_ByUserRow Current { get; }
        bool MoveNext();
        void Reset();
    }



    /// <summary>
    /// Declared before the base interface it extends, which C# allows because declaration order
    /// does not matter.
    /// </summary>
    public interface I_SecurityUserRoles_GetUserRolesRowList : I_SecurityUserRoles_GetUserRolesRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        _SecurityUserRoles_GetUserRolesRow this[int index] { get; set; }
        int Add( _SecurityUserRoles_GetUserRolesRow value );
        void Clear();
        /// <summary>
        /// Whether a row counts as present depends on how implementations compare rows; this
        /// contract fixes no comparison.
        /// </summary>
        bool Contains( _SecurityUserRoles_GetUserRolesRow value );
        int IndexOf( _SecurityUserRoles_GetUserRolesRow value );
        void Insert( int index, _SecurityUserRoles_GetUserRolesRow value );
        void Remove( _SecurityUserRoles_GetUserRolesRow value );
        void RemoveAt( int index );
    }
    public interface I_SecurityUserRoles_GetUserRolesRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        /// <summary>
        /// Copies into an array of exactly this row type, so reading the copy back needs no cast.
        /// </summary>
        void CopyTo( _SecurityUserRoles_GetUserRolesRow[] array, int arrayIndex );
        I_SecurityUserRoles_GetUserRolesRowEnumerator GetEnumerator();
    }
    public interface I_SecurityUserRoles_GetUserRolesRowEnumerator
    {
        _SecurityUserRoles_GetUserRolesRow Current { get; }
        bool MoveNext();
        void Reset();
    }



    /// <summary>
    /// Mutable through the indexer setter and the Add, Insert, Remove, RemoveAt and Clear methods.
    /// </summary>
    public interface I_SecurityUsers_GetUserListRowList : I_SecurityUsers_GetUserListRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        _SecurityUsers_GetUserListRow this[int index] { get; set; }
        int Add( _SecurityUsers_GetUserListRow value );
        void Clear();
        bool Contains( _SecurityUsers_GetUserListRow value );
        int IndexOf( _SecurityUsers_GetUserListRow value );
        /// <summary>
        /// Shifts the rows at and after index up by one; in the IList convention an index equal to
        /// Count appends at the end.
        /// </summary>
        void Insert( int index, _SecurityUsers_GetUserListRow value );
        void Remove( _SecurityUsers_GetUserListRow value );
        void RemoveAt( int index );
    }
    public interface I_SecurityUsers_GetUserListRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( _SecurityUsers_GetUserListRow[] array, int arrayIndex );
        /// <summary>
        /// Returning the typed enumerator lets foreach bind to it by pattern, with the loop
        /// variable typed as the row.
        /// </summary>
        I_SecurityUsers_GetUserListRowEnumerator GetEnumerator();
    }
    public interface I_SecurityUsers_GetUserListRowEnumerator
    {
        _SecurityUsers_GetUserListRow Current { get; }
        bool MoveNext();
        void Reset();
    }



    /// <summary>
    /// Element type _SecurityUsers_GetUserListItemsRow is distinct from the
    /// _SecurityUsers_GetUserListRow list above, so the two lists are not interchangeable.
    /// </summary>
    public interface I_SecurityUsers_GetUserListItemsRowList : I_SecurityUsers_GetUserListItemsRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        _SecurityUsers_GetUserListItemsRow this[int index] { get; set; }
        int Add( _SecurityUsers_GetUserListItemsRow value );
        void Clear();
        bool Contains( _SecurityUsers_GetUserListItemsRow value );
        /// <summary>
        /// Gives the zero-based position of the row, and in the IList convention -1 when it is
        /// absent, so a result of -1 must not be passed to the indexer or RemoveAt.
        /// </summary>
        int IndexOf( _SecurityUsers_GetUserListItemsRow value );
        void Insert( int index, _SecurityUsers_GetUserListItemsRow value );
        void Remove( _SecurityUsers_GetUserListItemsRow value );
        void RemoveAt( int index );
    }
    public interface I_SecurityUsers_GetUserListItemsRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( _SecurityUsers_GetUserListItemsRow[] array, int arrayIndex );
        I_SecurityUsers_GetUserListItemsRowEnumerator GetEnumerator();
    }
    public interface I_SecurityUsers_GetUserListItemsRowEnumerator
    {
        _SecurityUsers_GetUserListItemsRow Current { get; }
        /// <summary>
        /// On an empty collection the first call already returns false, so a foreach body never
        /// runs.
        /// </summary>
        bool MoveNext();
        void Reset();
    }



    public interface Iusp_SelectSecurityPoliciesAllRowList : Iusp_SelectSecurityPoliciesAllRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        usp_SelectSecurityPoliciesAllRow this[int index] { get; set; }
        int Add( usp_SelectSecurityPoliciesAllRow value );
        void Clear();
        bool Contains( usp_SelectSecurityPoliciesAllRow value );
        int IndexOf( usp_SelectSecurityPoliciesAllRow value );
        void Insert( int index, usp_SelectSecurityPoliciesAllRow value );
        /// <summary>
        /// Removes by value rather than position; if the same row sits in the list twice, the IList
        /// convention removes only the first match.
        /// </summary>
        void Remove( usp_SelectSecurityPoliciesAllRow value );
        void RemoveAt( int index );
    }
    public interface Iusp_SelectSecurityPoliciesAllRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( usp_SelectSecurityPoliciesAllRow[] array, int arrayIndex );
        Iusp_SelectSecurityPoliciesAllRowEnumerator GetEnumerator();
    }
    public interface Iusp_SelectSecurityPoliciesAllRowEnumerator
    {
        usp_SelectSecurityPoliciesAllRow Current { get; }
        bool MoveNext();
        /// <summary>
        /// Returns the enumerator to before the first row, so a second pass needs Reset or a fresh
        /// enumerator from GetEnumerator.
        /// </summary>
        void Reset();
    }



    public interface Iusp_SelectSecurityRolesAllRowList : Iusp_SelectSecurityRolesAllRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        usp_SelectSecurityRolesAllRow this[int index] { get; set; }
        int Add( usp_SelectSecurityRolesAllRow value );
        void Clear();
        bool Contains( usp_SelectSecurityRolesAllRow value );
        int IndexOf( usp_SelectSecurityRolesAllRow value );
        void Insert( int index, usp_SelectSecurityRolesAllRow value );
        void Remove( usp_SelectSecurityRolesAllRow value );
        /// <summary>
        /// Shifts later rows down one: after RemoveAt(0) on a three-row list, the former row 1 sits
        /// at index 0 and Count is 2.
        /// </summary>
        void RemoveAt( int index );
    }
    public interface Iusp_SelectSecurityRolesAllRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( usp_SelectSecurityRolesAllRow[] array, int arrayIndex );
        Iusp_SelectSecurityRolesAllRowEnumerator GetEnumerator();
    }
    public interface Iusp_SelectSecurityRolesAllRowEnumerator
    {
        usp_SelectSecurityRolesAllRow Current { get; }
        bool MoveNext();
        void Reset();
    }



    /// <summary>
    /// List contract for usp_SelectSecurityRolesBySecurityRoles_NameRow elements.
    /// </summary>
    public interface Iusp_SelectSecurityRolesBySecurityRoles_NameRowList : Iusp_SelectSecurityRolesBySecurityRoles_NameRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        usp_SelectSecurityRolesBySecurityRoles_NameRow this[int index] { get; set; }
        int Add( usp_SelectSecurityRolesBySecurityRoles_NameRow value );
        void Clear();
        bool Contains( usp_SelectSecurityRolesBySecurityRoles_NameRow value );
        int IndexOf( usp_SelectSecurityRolesBySecurityRoles_NameRow value );
        void Insert( int index, usp_SelectSecurityRolesBySecurityRoles_NameRow value );
        void Remove( usp_SelectSecurityRolesBySecurityRoles_NameRow value );
        void RemoveAt( int index );
    }
    /// <summary>
    /// The list above inherits every member declared here.
    /// </summary>
    public interface Iusp_SelectSecurityRolesBySecurityRoles_NameRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( usp_SelectSecurityRolesBySecurityRoles_NameRow[] array, int arrayIndex );
        Iusp_SelectSecurityRolesBySecurityRoles_NameRowEnumerator GetEnumerator();
    }
    public interface Iusp_SelectSecurityRolesBySecurityRoles_NameRowEnumerator
    {
        usp_SelectSecurityRolesBySecurityRoles_NameRow Current { get; }
        bool MoveNext();
        void Reset();
    }



    public interface Iusp_SelectSecurityUserRowList : Iusp_SelectSecurityUserRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        usp_SelectSecurityUserRow this[int index] { get; set; }
        int Add( usp_SelectSecurityUserRow value );
        void Clear();
        bool Contains( usp_SelectSecurityUserRow value );
        int IndexOf( usp_SelectSecurityUserRow value );
        void Insert( int index, usp_SelectSecurityUserRow value );
        void Remove( usp_SelectSecurityUserRow value );
        void RemoveAt( int index );
    }
    /// <summary>
    /// Since it does not inherit IEnumerable, LINQ operators do not apply to it directly, while
    /// foreach still works by pattern.
    /// </summary>
    public interface Iusp_SelectSecurityUserRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( usp_SelectSecurityUserRow[] array, int arrayIndex );
        Iusp_SelectSecurityUserRowEnumerator GetEnumerator();
    }
    public interface Iusp_SelectSecurityUserRowEnumerator
    {
        usp_SelectSecurityUserRow Current { get; }
        bool MoveNext();
        void Reset();
    }



    /// <summary>
    /// List contract for usp_SelectSecurityUsersAllRow elements.
    /// </summary>
    public interface Iusp_SelectSecurityUsersAllRowList : Iusp_SelectSecurityUsersAllRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        usp_SelectSecurityUsersAllRow this[int index] { get; set; }
        int Add( usp_SelectSecurityUsersAllRow value );
        void Clear();
        bool Contains( usp_SelectSecurityUsersAllRow value );
        int IndexOf( usp_SelectSecurityUsersAllRow value );
        void Insert( int index, usp_SelectSecurityUsersAllRow value );
        void Remove( usp_SelectSecurityUsersAllRow value );
        void RemoveAt( int index );
    }
    public interface Iusp_SelectSecurityUsersAllRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( usp_SelectSecurityUsersAllRow[] array, int arrayIndex );
        Iusp_SelectSecurityUsersAllRowEnumerator GetEnumerator();
    }
    public interface Iusp_SelectSecurityUsersAllRowEnumerator
    {
        usp_SelectSecurityUsersAllRow Current { get; }
        bool MoveNext();
        void Reset();
    }



    /// <summary>
    /// List contract for usp_SelectSecurityUsersBySecurityUsers_UserNameRow elements.
    /// </summary>
    public interface Iusp_SelectSecurityUsersBySecurityUsers_UserNameRowList : Iusp_SelectSecurityUsersBySecurityUsers_UserNameRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        usp_SelectSecurityUsersBySecurityUsers_UserNameRow this[int index] { get; set; }
        int Add( usp_SelectSecurityUsersBySecurityUsers_UserNameRow value );
        void Clear();
        bool Contains( usp_SelectSecurityUsersBySecurityUsers_UserNameRow value );
        int IndexOf( usp_SelectSecurityUsersBySecurityUsers_UserNameRow value );
        void Insert( int index, usp_SelectSecurityUsersBySecurityUsers_UserNameRow value );
        void Remove( usp_SelectSecurityUsersBySecurityUsers_UserNameRow value );
        void RemoveAt( int index );
    }
    public interface Iusp_SelectSecurityUsersBySecurityUsers_UserNameRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( usp_SelectSecurityUsersBySecurityUsers_UserNameRow[] array, int arrayIndex );
        Iusp_SelectSecurityUsersBySecurityUsers_UserNameRowEnumerator GetEnumerator();
    }
    public interface Iusp_SelectSecurityUsersBySecurityUsers_UserNameRowEnumerator
    {
        usp_SelectSecurityUsersBySecurityUsers_UserNameRow Current { get; }
        bool MoveNext();
        void Reset();
    }



    /// <summary>
    /// Last of the thirteen list, collection and enumerator groups, here for
    /// usp_SelectSecurityUsersPagedRow.
    /// </summary>
    public interface Iusp_SelectSecurityUsersPagedRowList : Iusp_SelectSecurityUsersPagedRowCollection
    {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        usp_SelectSecurityUsersPagedRow this[int index] { get; set; }
        int Add( usp_SelectSecurityUsersPagedRow value );
        void Clear();
        bool Contains( usp_SelectSecurityUsersPagedRow value );
        int IndexOf( usp_SelectSecurityUsersPagedRow value );
        void Insert( int index, usp_SelectSecurityUsersPagedRow value );
        void Remove( usp_SelectSecurityUsersPagedRow value );
        void RemoveAt( int index );
    }
    public interface Iusp_SelectSecurityUsersPagedRowCollection
    {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo( usp_SelectSecurityUsersPagedRow[] array, int arrayIndex );
        Iusp_SelectSecurityUsersPagedRowEnumerator GetEnumerator();
    }
    public interface Iusp_SelectSecurityUsersPagedRowEnumerator
    {
        usp_SelectSecurityUsersPagedRow Current { get; }
        /// <summary>
        /// In the IEnumerator convention an enumerator is not expected to keep working once its
        /// collection changes, so changes made during a loop belong after it.
        /// </summary>
        bool MoveNext();
        void Reset();
    }

    #endregion
}
