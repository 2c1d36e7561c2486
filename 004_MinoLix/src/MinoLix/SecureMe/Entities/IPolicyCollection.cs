/*
 * Enumerable policy set that LoadPolicies fills and SavePolicies writes back. It also offers one
 * typed property per known setting, covering logon attempts, account lockout, logon by combo box,
 * the welcome text, and the password length, expiry, change prompt, failed-login logging, history
 * and complexity rules.
 */
namespace MinoLix.SecureMe.Entities {
    using System.Collections.Generic;
    using System.Data.OleDb;
    
    
    public interface IPolicyCollection : IEnumerable<IPolicy> {
        
        void LoadPolicies();
        
        void SavePolicies();
        
        int MaxLogOnAttempts {
            get;
            set;
        }
        
        int AccountLockoutThreshold {
            get;
            set;
        }
        
        int AccountLockoutDuration {
            get;
            set;
        }
        
        bool UseComboForLogOn {
            get;
            set;
        }
        
        string WelcomeMessage {
            get;
            set;
        }
        
        int MinimumPasswordLength {
            get;
            set;
        }
        
        int PasswordExpirationDays {
            get;
            set;
        }
        
        int PasswordChangePromptDays {
            get;
            set;
        }
        
        bool LogFailedLogins {
            get;
            set;
        }
        
        /// <summary>
        /// An int, unlike the bool settings around it, so it carries a count rather than an on/off
        /// flag.
        /// </summary>
        int EnforcePasswordHistory {
            get;
            set;
        }
        
        bool PasswordComplexityRequired {
            get;
            set;
        }
    }
}
