/*
 * Holds a set of roles and can merge the authorizations of all of them into one new
 * AuthorizationList.
 */
using System.Collections.ObjectModel;
using MinoLix.SecureMe.Entities;
using Authorization;
using AuthorizationCollections;

namespace RoleCollections
{
    /// <summary>
    /// The Role Collection can gather the authorizations of all its roles.
    /// </summary>
    internal class RoleList : Collection<IRole>, IRoleCollection
    {
        /// <summary>
        /// Each authorization is copied as a new record by name and id through Add rather than
        /// AddAuthorization, so an id held by two roles appears twice. The lookups still work,
        /// since they only test for a match.
        /// </summary>
        public IAuthorizationCollection AllAuthorizations()
        {
            AuthorizationList authorizations = new AuthorizationList();
            foreach (IRole role in this)
            {
                foreach (IAuthorization authorization in role.Authorizations)
                {
                    authorizations.Add(new AuthorizationRecord(authorization.Name, authorization.Id));
                }
            }
            return authorizations;
        }
    }
}
