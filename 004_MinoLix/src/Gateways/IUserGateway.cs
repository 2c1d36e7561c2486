/*
 * Declares an internal contract that loads a role list by integer id and saves a user.
 */
using MinoLix.SecureMe.Entities;

namespace Gateways
{
    internal interface IUserGateway
    {
        RoleCollections.RoleList FetchRecord( int id );
        void SaveUser( IUser usr );
    }
}
