using System;
using System.Collections.Generic;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;
using AuthorizationCollections;
using RoleCollections;

namespace UserModels
{
    /// <summary>
    /// A user account. Password holds the clear password; EncryptedPassword holds the stored form.
    /// </summary>
    internal class SecureUser : IUser
    {
        private readonly AuthorizationList authorizations = new AuthorizationList();
        private readonly List<string> passwordHistory = new List<string>();
        private readonly PropertyCollection properties = new PropertyCollection();
        private RoleList roles = new RoleList();

        public SecureUser()
        {
            FirstName = LastName = Initial = UserName = string.Empty;
            Notes = ExtendedProperties = Password = EncryptedPassword = string.Empty;
            PasswordDate = DateTime.Now;
        }

        public int UserId { get; set; }
        public string UserName { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string Initial { get; set; }
        public string Notes { get; set; }
        public string ExtendedProperties { get; set; }
        public string Password { get; set; }
        public string EncryptedPassword { get; set; }
        public bool ResetPassword { get; set; }
        public bool Disabled { get; set; }
        public bool NoPasswordExpiration { get; set; }
        public DateTime? PasswordDate { get; set; }
        public DateTime? LockoutStart { get; set; }

        public string FullName
        {
            get { return (FirstName + " " + LastName).Trim(); }
        }

        public IAuthorizationCollection Authorizations
        {
            get { return authorizations; }
        }

        public IRoleCollection Roles
        {
            get { return roles; }
        }

        public ICollection<string> PasswordHistory
        {
            get { return passwordHistory; }
        }

        public PropertyCollection Properties
        {
            get { return properties; }
        }

        public void LoadRoles(RoleList userRoles)
        {
            roles = userRoles ?? new RoleList();
        }

        /// <summary>
        /// Keeps the newest entries; the oldest are at the start of the history.
        /// </summary>
        public void AdjustPasswordHistory(int size)
        {
            while (passwordHistory.Count > Math.Max(size, 0))
                passwordHistory.RemoveAt(0);
        }

        /// <summary>
        /// Days until the password expires, or null when it does not expire.
        /// </summary>
        private int? DaysToExpiry()
        {
            int days = ComponentCreator.Client.Policies.PasswordExpirationDays;
            if (NoPasswordExpiration || days <= 0 || PasswordDate == null)
                return null;
            return days - (DateTime.Now - PasswordDate.Value).Days;
        }

        public bool IsPasswordExpired()
        {
            int? left = DaysToExpiry();
            return left != null && left <= 0;
        }

        /// <summary>
        /// Positive only inside the PasswordChangePromptDays window, so the logon form asks only
        /// then; zero or negative once expired, zero otherwise.
        /// </summary>
        public int PasswordExpirationDaysLeft()
        {
            int? left = DaysToExpiry();
            if (left == null || left > ComponentCreator.Client.Policies.PasswordChangePromptDays)
                return 0;
            return left.Value;
        }
    }
}
