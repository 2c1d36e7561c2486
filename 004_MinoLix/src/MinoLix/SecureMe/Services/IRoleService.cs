/*
 * Role persistence: fetch one role by name or all roles, insert a role (which returns a bool),
 * update one from an IRole, or delete one by name.
 */
namespace MinoLix.SecureMe.Services {
    using MinoLix.SecureMe.Entities;
    
    
    public interface IRoleService {
        
        IRole GetRole(string roleName);
        
        IRoleCollection GetRoles();
        
        void UpdateRole(IRole role);
        
        bool InsertRole(IRole role);
        
        void DeleteRole(string roleName);
    }
}
