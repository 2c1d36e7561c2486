/*
 * Returns all policies as one Collection and saves a single policy at a time, by integer key with
 * its value passed as a string.
 */
namespace MinoLix.SecureMe.Services {
    using MinoLix.SecureMe.Entities;
    using System.Collections.ObjectModel;
    
    
    public interface IPolicyService {
        
        void SavePolicy(int key, string value);
        
        Collection<IPolicy> GetPolicies();
    }
}
