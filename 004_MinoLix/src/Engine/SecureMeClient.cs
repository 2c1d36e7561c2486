using System;
using System.Threading;
using System.Globalization;
using System.Windows.Forms;
using System.Security.Cryptography;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Services;
using MinoLix.SecureMe.Exceptions;
using Utilities;
using Resources2;
using LocalizedResources2;
using UserModels;
using Authorization;
using AuthorizationCollections;
using LogOnForms;
using RoleEditor;
using Views;
using Roles;
using Logon;
using UserEditor;
using PolicyModels;
using Encryption;
using CustomFields;
using Logging;

namespace Engine
{
    /// <summary>
    /// Wrapper class for the SecureMe engine.
    /// </summary>
    internal class SecureMeClient : ISecureMe
    {
        internal const int UnlicensedUserLimit = 3;
        private const int MinPass = 10;
        public const string DefaultProfile = "DEFAULT";

        public const int DefaultLimit = 20;
        private const int KeySize = 256;
        /// <summary>
        /// Event fired after a successful logon
        /// </summary>
        public event EventHandler<UserEventArgs> UserLogOn;

        /// <summary>
        /// Event fired after the user logs off
        /// </summary>
        public event EventHandler<UserEventArgs> UserLogOff;

        /// <summary>
        /// Event fired after an invalid logon attempt
        /// </summary>
        public event EventHandler<EventArgs> InvalidLogonAttempt;

        private SymmetricCipher encryptCrypto;
        private string initVector1 = TextHelpers.DecodeBase64Unicode("NQAzAGMAdQByADMAbQAzADgAdwBkAA==");
        private string initVector2 = TextHelpers.DecodeBase64Unicode("cwAzAGMAdQByADMAbQAzAHMAOAAxADcA");
        private string iv1 = TextHelpers.DecodeBase64Unicode("QAAxAEIAMgBjADMARAA0AGUANQBGADYAZwA3AEgAOAA=");
        private readonly PasswordValidator myPolicies = new PasswordValidator();
        private readonly SecureMeStrings strings = new SecureMeStrings();
        private bool myLicenseKeyIsValid;

        public SecureMeClient()
        {
            DatabaseClient = DBClientType.OleDB;
            ApplicationKey = TextHelpers.DecodeBase64Unicode("RABFAEYAQQBVAEwAVAA=");
            HashAlgorithm = HashAlgorithmType.MD5;
            Language = TextHelpers.DecodeBase64Unicode("RQBOAA==");
        }

        internal void RaiseUserLogOn(object sender, UserEventArgs e)
        {
            if (UserLogOn != null)
                UserLogOn(sender, e);
        }

        internal void RaiseUserLogOff(object sender, UserEventArgs e)
        {
            if (UserLogOff != null)
                UserLogOff(sender, e);
        }

        internal void RaiseInvalidLogonAttempt(object sender, EventArgs e)
        {
            if (InvalidLogonAttempt != null)
                InvalidLogonAttempt(sender, e);
        }

        private SymmetricCipher encriptionInterface
        {
            get
            {
                InitEncriptionInterface();
                return encryptCrypto;
            }
        }

        /// <summary>
        /// Gets a value indicating if the engine has been initialized with a valid license key
        /// <see cref="SetLicenseKey">SetLicenseKey</see>
        /// </summary>
        public bool IsLicensed
        {
            get { return myLicenseKeyIsValid; }
            private set { myLicenseKeyIsValid = value; }
        }

        /// <summary>
        /// Sets a license key for this instance of the security engine.
        /// <see cref="IsLicensed">IsLicensed</see>
        /// </summary>
        /// <param name="licenceKey">License key string.</param>
        public void SetLicenseKey(string licenceKey)
        {
            if (licenceKey.Length > 0)
            {
                SymmetricCipher myCryptoService = new SymmetricCipher(
                    TextHelpers.DecodeBase64Unicode("NQAzAGMAdQByADMAbQAzAEsAMwBZAEcAMwBOADMAUgA4ADcAMABSAA=="),
                    TextHelpers.DecodeBase64Unicode("QABaAE4ANABnAGUAYQA2ADIAOABoADgAYQA5AGcAMwA="), 4, 8, KeySize,
                    TextHelpers.DecodeBase64Unicode("UwBIAEEAMQA="),
                    TextHelpers.DecodeBase64Unicode("MgAzADcAZgBlADQANgA5ADcAZgBhAG4A"), 2);

                try
                {
                    myCryptoService.EncryptData(licenceKey);
                    IsLicensed = true;
                }
                catch
                {
                    IsLicensed = false;
                    throw new SecureMeException(ErrorMessages.Exception_Hash);
                }
            }
        }

        private readonly List<CustomField> _CustomFieldList = new List<CustomField>();

        /// <summary>
        /// A collection of Custom properties attached to a user storage.
        /// </summary>
        public List<CustomField> UserCustomFields
        {
            get { return _CustomFieldList; }
        }
        /// <summary>
        /// Will replace the hard coded inicialization vectors with new values each 
        /// time the applicaiton is called.
        /// </summary>
        /// <param name="pass1">Password for the Rijndael algorithm.</param>
        /// <param name="pass2">Password for the Rfc2898DeriveBytes.</param>
        /// <param name="iv1">Initialization vector.</param>
        /// <param name="isCodec">Indicates if the parameters are encoded using the default or current inicialitation vector.</param>
        public void InitializeEncryption(string pass1, string pass2, string iv1, bool isCodec)
        {
            if (pass1.Length < MinPass)
                throw new InvalidOperationException(ErrorMessages.Exception_PasswordLength);

            if (iv1.Length != 16)
                throw new InvalidOperationException(ErrorMessages.Exception_InitVectorLength);

            encryptCrypto = null;

        if (isCodec)
            {
                SymmetricCipher codec = new SymmetricCipher(
                    TextHelpers.DecodeBase64Unicode("NQAzAGMAdQByADMAbQAzADgAdwBkAA=="),
                    TextHelpers.DecodeBase64Unicode("QAAxAEIAMgBjADMARAA0AGUANQBGADYAZwA3AEgAOAA="), 4, 8, KeySize,
                    TextHelpers.DecodeBase64Unicode("TQBEADUA"),
                    TextHelpers.DecodeBase64Unicode("cwAzAGMAdQByADMAbQAzAHMAOAAxADcA"), 2);
                pass1 = codec.EncryptData(pass1);
                pass2 = codec.EncryptData(pass2);
                iv1 = codec.EncryptData(iv1);
            }
            // save the current initialitation vector.
            initVector1 = pass1;
            initVector2 = pass2;
            this.iv1 = iv1;

            InitEncriptionInterface();
        }

        private void InitEncriptionInterface()
        {
                encryptCrypto =
                    new SymmetricCipher(initVector1, this.iv1, 4, 8, KeySize, hashAlgorithm.ToString(), initVector2, 2);
        }

        /// <summary>
        /// Dycrypts and returns the encripted parameter using the current initialitation vector
        /// </summary> 
        /// <remarks>
        /// This operation is symetrical.
        /// </remarks> 
        /// <param name="encriptedValue">Encripted data to be decripted.</param>
        /// <returns>The decrypted string.</returns>
        /// <exception cref="System.Security.Cryptography.CryptographicException">Thrown when the decoding fails.</exception>
        public string Decrypt(string encriptedValue)
        {
            try
            {
                return encriptionInterface.DecryptData(encriptedValue);
            }
            catch (FormatException f)
            {
                throw new CryptographicException(ErrorMessages.Exception_Cryptography, f);
            }
            catch (CryptographicException c)
            {
                throw new CryptographicException(ErrorMessages.Exception_Cryptography, c);
            }
        }

        /// <summary>
        /// Encrypts a string using the current default initialitation vector for Rijndael.
        /// </summary>
        /// <param name="plainValue">Plain text to be encrypted.</param>
        /// <returns>The encrypted string.</returns>
        /// <exception cref="System.Security.Cryptography.CryptographicException">Thrown when the encoding fails.</exception>
        public string Encrypt(string plainValue)
        {
            try
            {
                return encriptionInterface.EncryptData(plainValue);
            }
            catch (FormatException f)
            {
                throw new CryptographicException(ErrorMessages.Exception_Cryptography, f);
            }
            catch (CryptographicException c)
            {
                throw new CryptographicException(ErrorMessages.Exception_Cryptography, c);
            }
        }

        /// <summary>
        /// Stored form of a value, as AuthorizationList.ToEncryptedString needs it.
        /// </summary>
        public string GetSimpleEncryption(string plainValue)
        {
            return Decrypt(plainValue);
        }

        private SecureUser _CurrentUser;
        /// <summary>
        /// Returns the current logged user.
        /// </summary>
        /// <value>An IUser inteface</value>
        public IUser CurrentUser
        {
            get
            {
                return _CurrentUser;
            }
        }
        /// <summary>
        /// Returns the access Policy collection.
        /// </summary>
        /// <value>An ICollection instance that contains the defined Policies in the current installation.</value>
        public IPolicyCollection Policies
        {
            get
            {
                return myPolicies;
            }
        }

        private string myLanguage;
        /// <summary>
        /// Gets or sets the interface language.
        /// </summary>
        /// <value>A ISO 639-1 two letter string.</value>
        public string Language
        {
            get
            {
                return myLanguage;
            }
            set
            {
                string language = value;

                if (String.IsNullOrEmpty(value))
                    language = "EN";

                myLanguage = language;

                CultureInfo cultureInfo = new CultureInfo(myLanguage);
                Thread.CurrentThread.CurrentUICulture = cultureInfo;
            }
        }

        private HashAlgorithmType hashAlgorithm;
        /// <summary>
        /// Gets or sets the hashing algoritm
        /// </summary>
        public HashAlgorithmType HashAlgorithm
        {
            get
            {
                return hashAlgorithm;
            }
            set
            {
                hashAlgorithm = value;
            }
        }

        private string hashKey;
        /// <summary>
        /// Gets or sets the key used to hash the user pass
        /// </summary>
        public string ApplicationKey
        {
            get
            {
                return hashKey;
            }
            set
            {
                hashKey = value;
            }
        }

        private string connString = String.Empty;
        /// <summary>
        /// Gets or sets the connection string used to connect to the DBClient.
        /// </summary>
        public string ConnectionString
        {
            get
            {
                return connString;
            }
            set
            {
                connString = value;
            }
        }

        private DBClientType dbKind;
        /// <summary>
        /// Gets or sets the DBClient kind.
        /// </summary>
        public DBClientType DatabaseClient
        {
            get
            {
                return dbKind;
            }
            set
            {
                dbKind = value;
            }
        }

        private readonly AuthorizationList myGlobalAuthorizations = new AuthorizationList();
        /// <summary>
        /// Gets the collection of global authorizations.
        /// </summary>
        public IAuthorizationCollection GlobalAuthorizations
        {
            get
            {
                return myGlobalAuthorizations;
            }
        }


        /// <summary>
        /// Adds a global Authorization that is valiable for all policies.
        /// </summary>
        /// <param name="number">Domain of the authorization e.g. 1. Must be unique.</param>
        /// <param name="authName">Name of the authorization e.g. Edit. Must be unique.</param>
        /// <param name="authText">Description e.g. Change the behavior of...</param>
        /// <param name="icon">A Base64 encoded image</param>
        /// <exception cref="MinoLix.SecureMe.Exceptions.AuthorizationAlreadyExistsException">Thrown then an authorization with the same 'Name' or 'Id' attribute is already present. </exception>
        public void AddAuthorization(int number, string authName, string authText, string icon)
        {
            foreach (IAuthorization item in myGlobalAuthorizations)
            {
                if (item.Name == authName || item.Id == number)
                    throw new AuthorizationAlreadyExistsException();
            }
            myGlobalAuthorizations.Add(new AuthorizationRecord(authName, number, authText, icon));
        }

        /// <summary>
        /// Gets the global Roles of the installation.
        /// </summary>
        /// <returns>A collection of existing Roles.</returns>
        public IRoleCollection DataGetGlobalRoles()
        {
            IRoleService s = ServiceCreator.GetRoleService();
            return s.GetRoles();
        }

        /// <summary>
        /// Shows a logon prompt to the logon application.
        /// </summary>
        /// <returns>An IUser instance if the logon attempt succeeded, NULL if it failed.</returns>
        public IUser ShowLogOn()
        {
            return ShowLogOn(true);
        }

        /// <summary>
        /// Shows a logon prompt to the logon application.
        /// </summary>
        /// <param name="closeCurrentSession">If set to TRUE the previous user is logged off</param>
        /// <returns>An IUser instance if the logon attempt succeeded, NULL if it failed.</returns>
        public IUser ShowLogOn(bool closeCurrentSession)
        {
            if (closeCurrentSession)
            {
                if (_CurrentUser != null)
                    LogOff();
            }

            if (CanShowLogOn())
            {
                LogOnForm form = new LogOnForm(this, closeCurrentSession);

                form.ShowDialog();

                if (form.AuthenticatedUser != null)
                {
                    UserEventArgs args = new UserEventArgs(_CurrentUser);
                    RaiseUserLogOn(this, args);
                }

                return form.AuthenticatedUser;
            }

            return null;
        }

        internal bool CanShowLogOn()
        {
            if (!IsLicensed)
            {
                IUserService u = ServiceCreator.GetUserService();
                Collection<string> nUsers = u.GetUserList();

                if (nUsers.Count > 3)
                {
                    MessageBox.Show(ErrorMessages.Exception_SecureMeLimit, LocalizedStrings.LocalizedText14, 
                        MessageBoxButtons.OK, MessageBoxIcon.Error);

                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Shows a modified Edit User prompt.
        /// </summary>
        /// <param name="userName">User name</param>
        /// <exception cref="MinoLix.SecureMe.Exceptions.UserDoesntExistException">Thrown when a user doesnt exist</exception>
        public void ShowEditUser(string userName)
        {
            IUserService service = ServiceCreator.GetUserService();

            IUser user = service.GetUser(userName);

            UserEditDialog edit = new UserEditDialog(ref user, false);

            DialogResult result = edit.ShowDialog();

            if (result == DialogResult.OK)
            {
                service.UpdateUser(user);

                WriteLog(LogType.Information, LocalizedStrings.LocalizedText63, LocalizedStrings.LocalizedText58,
                    String.Format(CultureInfo.InvariantCulture, "{0} {1}", LocalizedStrings.LocalizedText32, user.UserName), String.Empty);
            }
        }

        /// <summary>
        /// Shows a Management console for user, roles, policies, log entries and authorizations.
        /// </summary>
        public void ShowSecurityConsole()
        {
            ShowSecurityConsole(LocalizedStrings.LocalizedText59, true, true, true, true);
        }

        /// <summary>
        /// Shows the Management console with the given title.
        /// </summary>
        /// <param name="consoleTitle">Sets the console title.</param>
        /// <param name="showUsers">Enables the users tab.</param>
        /// <param name="showRole">Enables the roles tab.</param>
        /// <param name="showPolicies">Enables the policies tab.</param>
        /// <param name="showLog">Enables the audit trail tab.</param>
        public void ShowSecurityConsole(string consoleTitle, bool showUsers, bool showRole, bool showPolicies, bool showLog)
        {
            MainForm m = new MainForm(showUsers, showRole, showPolicies, showLog);

            m.Text = consoleTitle;

            m.ShowDialog();
        }

        /// <summary>
        /// Displays a modified New Role prompt.
        /// </summary>
        public void ShowNewRole()
        {
            IRoleService service = ServiceCreator.GetRoleService();

            IRole role = new Role();

            RoleEditorForm editor = new RoleEditorForm(ref role);

            DialogResult result = DialogResult.None;

            while(result == DialogResult.None)
            {
                result = editor.ShowDialog();

                if (result == DialogResult.OK)
                {
                    if (!service.InsertRole(role))
                    {
                        MessageBox.Show(LocalizedStrings.LocalizedText54, LocalizedStrings.LocalizedText14, 
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                        result = DialogResult.None;
                    }
                    else
                    {
                        WriteLog(LogType.Information, LocalizedStrings.LocalizedText62, LocalizedStrings.LocalizedText58,
                            String.Format(CultureInfo.InvariantCulture, "{0} {1}", LocalizedStrings.LocalizedText26, role.Name), String.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// Displays a modified New User prompt.
        /// </summary>
        public void ShowNewUser()
        {
            bool maxUsersReached = false;
            IUserService serv = ServiceCreator.GetUserService();
            Collection<string> nUsers = serv.GetUserList();

            if (!IsLicensed)
            {
                if (nUsers.Count >= 3)
                {
                    maxUsersReached = true;
                    MessageBox.Show(ErrorMessages.Exception_IdNotFoundLimitUsers, LocalizedStrings.LocalizedText14, 
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            if (!maxUsersReached)
            {
                IUser user = new SecureUser();

                UserEditDialog editor = new UserEditDialog(ref user, true);

                DialogResult result = DialogResult.None;

                while (result == DialogResult.None)
                {
                    result = editor.ShowDialog();

                    if (result == DialogResult.OK)
                    {
                        if (!serv.InsertUser(user))
                        {
                            MessageBox.Show(LocalizedStrings.LocalizedText64, LocalizedStrings.LocalizedText14, 
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);

                            result = DialogResult.None;
                        }
                        else
                        {
                            WriteLog(LogType.Information, LocalizedStrings.LocalizedText63, LocalizedStrings.LocalizedText58,
                                String.Format(CultureInfo.InvariantCulture, "{0} {1}", LocalizedStrings.LocalizedText21, user.UserName), String.Empty);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Displays a modified New Role prompt
        /// </summary>
        /// <param name="roleName">Existing role name.</param>
        /// <exception cref="MinoLix.SecureMe.Exceptions.RoleDoesntExistException">Thrown when a role doesnt exist.</exception>
        public void ShowEditRole(string roleName)
        {
            IRoleService service = ServiceCreator.GetRoleService();

            IRole role = service.GetRole(roleName);

            if (role != null)
            {
                RoleEditorForm editor = new RoleEditorForm(ref role);

                if (editor.ShowDialog() == DialogResult.OK)
                {
                    service.UpdateRole(role);

                    WriteLog(LogType.Information, LocalizedStrings.LocalizedText62, LocalizedStrings.LocalizedText58,
                        String.Format(CultureInfo.InvariantCulture, "{0} {1}", LocalizedStrings.LocalizedText27, roleName), String.Empty);
                }
            }
        }

        /// <summary>
        /// Returns a new logon session.
        /// </summary>
        public ILogonSession GetLogonSession()
        {
            LogonSession l = new LogonSession(this);
            return l;
        }

        internal void SetCurrentUser(SecureUser user)
        {
            _CurrentUser = user;
        }
        /// <summary>
        /// Ends the current user session
        /// </summary>
        public void LogOff()
        {
            WriteLog(LogType.Information, LocalizedStrings.LocalizedText61, LocalizedStrings.LocalizedText58, LocalizedStrings.LocalizedText30, String.Empty);

            UserEventArgs args = new UserEventArgs(_CurrentUser);
            RaiseUserLogOff(this, args);

            _CurrentUser = null;
        }

        /// <summary>
        /// Adds a custom field to the User class
        /// </summary>
        /// <param name="name">Name of the new field.</param>
        /// <param name="myValue">Default value or empty.</param>
        /// <param name="fieldType">Type of the field</param>
        public void AddUserCustomField(string name, string myValue, FieldType fieldType)
        {
            _CustomFieldList.Add(new CustomField(name, myValue, fieldType));
        }

        /// <summary>
        /// Deletes a user.
        /// </summary>
        /// <param name="userName">User name</param>
        public void DataDeleteUser(string userName)
        {
            IUserService s = ServiceCreator.GetUserService();

            s.DeleteUser(userName);

            WriteLog(LogType.Information, LocalizedStrings.LocalizedText63, LocalizedStrings.LocalizedText58,
                String.Format(CultureInfo.InvariantCulture, "{0} {1}", LocalizedStrings.LocalizedText33, userName), String.Empty);
        }

        /// <summary>
        /// Deletes a role.
        /// </summary>
        /// <param name="roleName">Role name</param>
        /// <exception cref="MinoLix.SecureMe.Exceptions.RoleDoesntExistException">Thrown when a role doesn't exist.</exception>
        public void DataDeleteRole(string roleName)
        {
            IRoleService s = ServiceCreator.GetRoleService();

            s.DeleteRole(roleName);

            WriteLog(LogType.Information, LocalizedStrings.LocalizedText62, LocalizedStrings.LocalizedText58,
                String.Format(CultureInfo.InvariantCulture, "{0} {1}", LocalizedStrings.LocalizedText25, roleName), String.Empty);
        }

        #region LOG METHODS
        /// <summary>
        /// Creates a new log entry with all the parameter string provided.
        /// </summary>
        /// <param name="type">Indicates the type of the event</param>
        /// <param name="timestamp">Indicates the date and time the entry was made.<br/> 
        /// This will not appear in the Log table in the security console as it is not used there, 
        /// but would appear in the event log if used in conunction with the Windows Event Log</param>
        /// <param name="time">Time of the event to be submitted</param>
        /// <param name="source">Indicates the source of the entry</param>
        /// <param name="category">Indicates the sub category of this event</param>
        /// <param name="user">Indicates the user of this event.</param>
        /// <param name="description">Description of the event.</param>
        /// <param name="computerName">The computer name.</param>
        /// <param name="data">An extra property that can be used to store data with the event</param>
        public void NewLogEntry(LogType type, DateTime timestamp, DateTime time, string source, string category, string user, string computerName, string description, string data)
        {
            ILogService logService = ServiceCreator.GetLogService();

            LogEntry le = new LogEntry();
            le.Type = type;
            le.EventDate = timestamp;
            le.Time = time;
            le.Source = source;
            le.Category = category;
            le.User = user;
            le.ComputerName = computerName;
            le.Description = description;
            le.Data = data;

            logService.NewEntry(le);
        }

        /// <summary>
        /// Creates a new log entry.
        /// </summary>
        /// <param name="description">Description of the event</param>
        public void NewLogEntry(string description)
        {
            ILogService logService = ServiceCreator.GetLogService();

            LogEntry le = new LogEntry();
            le.Type = LogType.Information;
            le.EventDate = DateTime.Now;
            le.Time = DateTime.Parse(DateTime.Now.ToShortTimeString(), CultureInfo.CurrentCulture);
            le.Source = String.Empty;
            le.Category = String.Empty;
            le.User = _CurrentUser != null ? _CurrentUser.UserName : String.Empty;
            le.ComputerName = Environment.MachineName;
            le.Description = description;
            le.Data = String.Empty;

            logService.NewEntry(le);
        }

        /// <summary>
        /// Creates a new log entry.
        /// </summary>
        /// <param name="type">Indicates the type of the event</param>
        /// <param name="timestamp">Indicates the date and time the entry was made.<br/> 
        /// This will not appear in the Log table in the security console as it is not used there, 
        /// but would appear in the event log if used in conunction with the Windows Event Log</param>
        /// <param name="time">Time of the event to be submitted</param>
        /// <param name="source">Indicates the source of the entry</param>
        /// <param name="category">Indicates the sub category of this event</param>
        /// <param name="description">Description of the event.</param>
        /// <param name="data">An extra property that can be used to store data with the event</param>
        public void NewLogEntry(LogType type, DateTime timestamp, DateTime time, string source, string category, string description, string data)
        {
            string currentUser = String.Empty;
            if (_CurrentUser != null)
                currentUser = _CurrentUser.UserName;

            ILogService logService = ServiceCreator.GetLogService();

            LogEntry le = new LogEntry();
            le.Type = type;
            le.EventDate = timestamp;
            le.Time = time;
            le.Source = source;
            le.Category = category;
            le.User = currentUser;
            le.ComputerName = Environment.MachineName;
            le.Description = description;
            le.Data = data;

            logService.NewEntry(le);
        }

        /// <summary>
        /// Creates a new log entry for the given user.
        /// </summary>
        /// <param name="type">Indicates the type of the event</param>
        /// <param name="source">Indicates the source of the entry</param>
        /// <param name="category">Indicates the sub category of this event</param>
        /// <param name="description">Description of the event.</param>
        /// <param name="data">An extra property that can be used to store data with the event</param>
        /// <param name="user">Indicates the user of this event.</param>
        public void WriteLogForUser(LogType type, string source, string category, string description, string data, string user)
        {
            ILogService logService = ServiceCreator.GetLogService();

            LogEntry le = new LogEntry();
            le.Type = type;
            le.EventDate = DateTime.Now;
            le.Time = DateTime.Now;
            le.Source = source;
            le.Category = category;
            le.User = user;
            le.ComputerName = Environment.MachineName;
            le.Description = description;
            le.Data = data;

            logService.NewEntry(le);
        }

        /// <summary>
        /// Creates a new log entry.
        /// </summary>
        /// <param name="type">Indicates the type of the event</param>
        /// <param name="source">Indicates the source of the entry</param>
        /// <param name="category">Indicates the sub category of this event</param>
        /// <param name="description">Description of the event.</param>
        /// <param name="data">An extra property that can be used to store data with the event</param>
        public void WriteLog(LogType type, string source, string category, string description, string data)
        {
            string currentUser = String.Empty;
            if (_CurrentUser != null)
                currentUser = _CurrentUser.UserName;

            ILogService logService = ServiceCreator.GetLogService();

            LogEntry le = new LogEntry();
            le.Type = type;
            le.EventDate = DateTime.Now;
            le.Time = DateTime.Now;
            le.Source = source;
            le.Category = category;
            le.User = currentUser;
            le.ComputerName = Environment.MachineName;
            le.Description = description;
            le.Data = data;

            logService.NewEntry(le);
        }

        /// <summary>
        /// Clear the application log.
        /// </summary>
        public void ClearLog()
        {
            ILogService Serv = ServiceCreator.GetLogService();
            Serv.ClearLog();


            WriteLog(LogType.Information,
                LocalizedStrings.LocalizedText60,
                LocalizedStrings.LocalizedText58,
                LocalizedStrings.LocalizedText25,
                String.Empty);
        }

        #endregion

        /// <summary>
        /// Gets the interface strings.
        /// </summary>
        public SecureMeStrings Strings
        {
            get
            {
                return strings;
            }
        }
    }
}
