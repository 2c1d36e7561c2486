/*
 * Entry point of the security library. It holds connection and crypto settings, the current user,
 * the policies and the global authorizations, and it raises events on logon, logoff and invalid
 * logon attempts. Setup calls register the license key, encryption parameters, custom user fields
 * and authorizations. Data calls delete users and roles, write or clear log entries and fetch the
 * global roles. Show methods open the logon dialog and the administration screens.
 */
namespace MinoLix.SecureMe {
    using System;
    using MinoLix.SecureMe.Entities;
    
    
    public interface ISecureMe {
        
        event EventHandler<UserEventArgs> UserLogOn;
        
        event EventHandler<UserEventArgs> UserLogOff;
        
        event EventHandler<EventArgs> InvalidLogonAttempt;
        
        IUser CurrentUser {
            get;
        }
        
        string Language {
            get;
            set;
        }
        
        IPolicyCollection Policies {
            get;
        }
        
        HashAlgorithmType HashAlgorithm {
            get;
            set;
        }
        
        string ConnectionString {
            get;
            set;
        }
        
        string ApplicationKey {
            get;
            set;
        }
        
        DBClientType DatabaseClient {
            get;
            set;
        }
        
        /// <summary>
        /// Registers a custom user field by key, with a display caption and a FieldType.
        /// </summary>
        void AddUserCustomField(string key, string caption, FieldType fieldType);
        
        IAuthorizationCollection GlobalAuthorizations {
            get;
        }
        
        void AddAuthorization(int id, string name, string description, string category);
        
        /// <summary>
        /// Returns an ILogonSession, the object that carries out logons and password updates.
        /// </summary>
        MinoLix.SecureMe.Services.ILogonSession GetLogonSession();
        
        void SetLicenseKey(string licenseKey);
        
        void LogOff();
        
        /// <summary>
        /// Takes the pass phrase, salt and initialization vector as strings, plus a flag named
        /// decryptValues that selects whether values are decrypted.
        /// </summary>
        void InitializeEncryption(string passPhrase, string saltValue, string initVector, bool decryptValues);
        
        IRoleCollection DataGetGlobalRoles();
        
        void DataDeleteUser(string userName);
        
        void DataDeleteRole(string roleName);
        
        /// <summary>
        /// Fullest overload: the caller supplies the user and computer names explicitly.
        /// </summary>
        void NewLogEntry(LogType type, DateTime eventDate, DateTime time, string source, string category, string user, string computer, string description, string data);
        
        /// <summary>
        /// Same as the overload above without the user and computer arguments.
        /// </summary>
        void NewLogEntry(LogType type, DateTime eventDate, DateTime time, string source, string category, string description, string data);
        
        /// <summary>
        /// Takes only a description; every other entry field is left to the implementation.
        /// </summary>
        void NewLogEntry(string description);
        
        void ClearLog();
        
        /// <summary>
        /// Returns the IUser produced by the logon dialog.
        /// </summary>
        IUser ShowLogOn();
        
        /// <summary>
        /// overrideCurrentUser is the same flag that ILogonSession.UserLogon takes.
        /// </summary>
        IUser ShowLogOn(bool overrideCurrentUser);
        
        void ShowEditUser(string userName);
        
        /// <summary>
        /// Takes a caption and one flag for each console section: users, roles, policies and audit
        /// trail.
        /// </summary>
        void ShowSecurityConsole(string caption, bool enableUsers, bool enableRoles, bool enablePolicies, bool enableAuditTrail);
        
        void ShowSecurityConsole();
        
        void ShowNewUser();
        
        void ShowEditRole(string roleName);
        
        void ShowNewRole();
        
        SecureMeStrings Strings {
            get;
        }
    }
}
