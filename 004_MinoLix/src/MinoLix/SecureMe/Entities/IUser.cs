/*
 * User account contract: identity and name parts, password state, lockout and disabled flags,
 * roles and direct authorizations, notes, and custom data exposed both as an ExtendedProperties
 * string and as a PropertyCollection. Password state covers the password itself, its date, an
 * exemption from expiry, a reset flag and a history of earlier values. It also offers expiry
 * checks based on that state.
 */
namespace MinoLix.SecureMe.Entities {
    using System;
    using System.Collections.Generic;
    
    
    public interface IUser {
        
        IAuthorizationCollection Authorizations {
            get;
        }
        
        string ExtendedProperties {
            get;
            set;
        }
        
        string FirstName {
            get;
            set;
        }
        
        /// <summary>
        /// Read-only here, unlike FirstName, Initial and LastName, so it cannot be set directly.
        /// </summary>
        string FullName {
            get;
        }
        
        string Initial {
            get;
            set;
        }
        
        string LastName {
            get;
            set;
        }
        
        string Notes {
            get;
            set;
        }
        
        string Password {
            get;
            set;
        }
        
        bool ResetPassword {
            get;
            set;
        }
        
        IRoleCollection Roles {
            get;
        }
        
        int UserId {
            get;
            set;
        }
        
        string UserName {
            get;
            set;
        }
        
        /// <summary>
        /// Nullable, so an account can exist without a recorded password date.
        /// </summary>
        DateTime? PasswordDate {
            get;
            set;
        }
        
        bool Disabled {
            get;
            set;
        }
        
        bool NoPasswordExpiration {
            get;
            set;
        }
        
        /// <summary>
        /// Nullable: null means no lockout start has been recorded.
        /// </summary>
        DateTime? LockoutStart {
            get;
            set;
        }
        
        /// <summary>
        /// Exposed only through a getter, so callers change the contents of this collection and
        /// never replace it; AdjustPasswordHistory takes the size it should have.
        /// </summary>
        ICollection<string> PasswordHistory {
            get;
        }
        
        void AdjustPasswordHistory(int size);
        
        PropertyCollection Properties {
            get;
        }
        
        int PasswordExpirationDaysLeft();
        

        bool IsPasswordExpired();
    }
}
