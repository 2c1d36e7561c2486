/*
 * Handles logon attempts and password changes for the injected SecureMeClient. It counts attempts
 * in a per-instance counter that only ResetSession zeroes. UserLogon runs its checks in a fixed
 * order: registration, attempt limit, user lookup, lockout threshold, password uniqueness,
 * disabled flag, password match, then active lockout. Only when all of them pass does it
 * optionally set the current user, write the log, raise the logon event, and report a reset or
 * expiry. UpdatePassword checks the new password against the current password, the history, the
 * length rule and the complexity rule before saving it through the user service.
 */
using System;
using System.Linq;

using MinoLix.SecureMe.Services;
using MinoLix.SecureMe.Entities;
using LocalizedResources2;
using Utilities;

using MinoLix.SecureMe;
using Engine;
using PolicyModels;

namespace Logon
{
	/// <summary>
	/// Summary description for LogonSessions.
	/// </summary>
	internal class LogonSession : ILogonSession
	{
		/// <summary>
		/// Counts UserLogon calls since construction or the last ResetSession. It is incremented
		/// before any check, so successful and failed calls alike count toward MaxLogOnAttempts and
		/// AccountLockoutThreshold.
		/// </summary>
		int attemptCount;

		readonly SecureMeClient client;

		public LogonSession(SecureMeClient component)
		{
			client = component;
		}

		/// <summary>
		/// Nothing in this class clears the counter after a successful logon, so callers must call
		/// this to start counting afresh.
		/// </summary>
		public void ResetSession()
		{
			attemptCount = 0;
		}

		/// <summary>
		/// Returns UserWasNotFound when the lookup gives null. Otherwise it rejects, in this order,
		/// a password equal to the current one, one in the history (only when history is enforced),
		/// one shorter than a nonzero minimum, or one not complex enough when complexity is
		/// required. For example, with MinimumPasswordLength 8 the password "abc123" (length 6)
		/// returns PasswordIsTooShort.
		/// </summary>
		public PasswordUpdateAttemptResult UpdatePassword(string userName, string newPassword)
		{

			IUserService userService = ServiceCreator.GetUserService();

			// i need to retrive the object...

			UserModels.SecureUser user = (UserModels.SecureUser)
				userService.GetUser(userName);

			if(user != null)
			{
				if(user.Password == newPassword)
					return PasswordUpdateAttemptResult.PasswordWasAlreadyUsed;
				else if(ComponentCreator.Client.Policies.EnforcePasswordHistory > 0 && user.PasswordHistory.Contains(newPassword))
					return PasswordUpdateAttemptResult.PasswordWasAlreadyUsed;
				else if(ComponentCreator.Client.Policies.MinimumPasswordLength != 0 &&
					newPassword.Length < ComponentCreator.Client.Policies.MinimumPasswordLength)
					return PasswordUpdateAttemptResult.PasswordIsTooShort;
				else if(client.Policies.PasswordComplexityRequired &&
					!PasswordValidator.IsComplexEnough(newPassword, PasswordValidator.PasswordCharacterClasses.All, new string[]{ string.Empty }))
					return PasswordUpdateAttemptResult.PasswordNotComplexEnough;

				// The history gets the new entry and is trimmed to the policy count before
				// UpdateUser runs, so the stored history already holds the new password.
				if(client.Policies.EnforcePasswordHistory > 0)
				{
					user.PasswordHistory.Add(newPassword);
					user.AdjustPasswordHistory(client.Policies.EnforcePasswordHistory);
				}
				user.Password = newPassword;
				// EncryptedPassword is recomputed from the new password through the client so it
				// stays in step with Password; IsPasswordUnique checks this field at later logons.
				user.EncryptedPassword = client.Decrypt(newPassword);
				user.PasswordDate = DateTime.Now;
				user.ResetPassword = false;


				// else, update the password...
				userService.UpdateUser(user);
				client.WriteLog(LogType.Information, LocalizedStrings.LocalizedText61, LocalizedStrings.LocalizedText58, LocalizedStrings.LocalizedText29, string.Empty);
				return PasswordUpdateAttemptResult.PasswordWasUpdated;
			}
			return PasswordUpdateAttemptResult.UserWasNotFound;

		}

		/// <summary>
		/// logonUser is assigned as soon as the user is found, so callers also receive the user
		/// with results such as AccountWasLocked or PasswordIncorrect. With AccountLockoutThreshold
		/// 3, a third call with a wrong password locks the account and returns AccountWasLocked
		/// before the password check runs.
		/// </summary>
		public LogonAttemptResult UserLogon(string userName, string password, out IUser logonUser, bool setAsCurrentUser)
		{
			// 1. Increment the attempt counter...
			attemptCount++;

			// reset the out user
			logonUser = null;

			// 2: validate the registration status
			if(!IsRegistrationValid())
			{
				return LogonAttemptResult.InvalidRegistrationStatus;
			}

			// 3: validate some common policies:
			if(client.Policies.MaxLogOnAttempts > 0 &&
				attemptCount >= client.Policies.MaxLogOnAttempts )
			{
				return LogonAttemptResult.MaxLogOnAttemptsReached;
			}

			// retreive the user
			UserModels.SecureUser user;

			if(!TryGetUser(userName, password, out user))
				return LogonAttemptResult.UserDoestNotExists;

			// return user
			logonUser = user;
			
			if(client.Policies.AccountLockoutThreshold > 0 && user.Password != password && LockoutIfThresholdReached(userName))
				return LogonAttemptResult.AccountWasLocked;

			// This runs before the password comparison, so a stored password reported as not
			// unique blocks logon whatever password is supplied.
			if(!IsPasswordUnique(user))
				return LogonAttemptResult.PasswordNotUnique;

			if(user.Disabled)
				return LogonAttemptResult.UserIsDisabled;

			if(!IsPasswordCorrect(user,password))
				return LogonAttemptResult.PasswordIncorrect;
					
			// LockoutUser stores now plus the lockout minutes in this field. A null LockoutStart
			// makes the lifted comparison false, so logon goes on.
			if(user.LockoutStart > DateTime.Now)
				return LogonAttemptResult.AccountIsLocked;

			// The success log and the logon event also happen when the result is
			// PasswordNeedsReset or PasswordExpired.
			if(setAsCurrentUser)
				client.SetCurrentUser(user);

			client.WriteLog(LogType.Information, LocalizedStrings.LocalizedText61, LocalizedStrings.LocalizedText58, LocalizedStrings.LocalizedText31, string.Empty);

			UserEventArgs e = new UserEventArgs(user);

			client.RaiseUserLogOn(this, e);

			if(user.ResetPassword)
				return LogonAttemptResult.PasswordNeedsReset;

			if(user.IsPasswordExpired())
				return LogonAttemptResult.PasswordExpired;

			return LogonAttemptResult.LogOnSuccessful;
		}		

		/// <summary>
		/// The counter belongs to the session, not to a user, so failed attempts against different
		/// user names add up toward the threshold. Returns true after locking the named user for
		/// AccountLockoutDuration minutes.
		/// </summary>
		bool LockoutIfThresholdReached(string userName)
		{
			if(attemptCount >= 
				client.Policies.AccountLockoutThreshold)
			{
				// lock it.

				IUserService userService = ServiceCreator.GetUserService();

				userService.LockoutUser(userName, ComponentCreator.Client.Policies.AccountLockoutDuration);

				ComponentCreator.Client.WriteLog(LogType.Information, LocalizedStrings.LocalizedText61, LocalizedStrings.LocalizedText58
					, string.Format(System.Globalization.CultureInfo.InvariantCulture, TextHelpers.DecodeBase64Unicode("ewAwAH0AIAB7ADEAfQA="), LocalizedStrings.LocalizedText28, userName),string.Empty);
				return true;
			}
			return false;
		}

		/// <summary>
		/// Plain string equality against user.Password; a mismatch logs a warning only when the
		/// LogFailedLogins policy is set.
		/// </summary>
		private static bool IsPasswordCorrect(UserModels.SecureUser user, string password)
		{
			if(user.Password != password)
			{
				if(ComponentCreator.Client.Policies.LogFailedLogins)
				{
					ComponentCreator.Client.WriteLog(LogType.Warning, LocalizedStrings.LocalizedText61,
						LocalizedStrings.LocalizedText58, LocalizedStrings.LocalizedText20 +" "+user.UserName, string.Empty);
				}
				return false;
			}
			return true;
		}

		private static bool IsPasswordUnique(UserModels.SecureUser user)
		{
			IUserService userService = ServiceCreator.GetUserService();
			if(!userService.IsPasswordUnique(user.EncryptedPassword))
			{
				ComponentCreator.Client.WriteLogForUser(LogType.Error, LocalizedStrings.LocalizedText61, LocalizedStrings.LocalizedText58, LocalizedStrings.LocalizedText43, string.Empty, user.UserName);
				return false;
			}
			return true;
		}

		/// <summary>
		/// A missing user logs a warning (if the policy asks for it) and always raises
		/// InvalidLogonAttempt before returning false.
		/// </summary>
		private bool TryGetUser(string userName, string password, out UserModels.SecureUser user)
		{
			IUserService userService = ServiceCreator.GetUserService();
			
			user = (UserModels.SecureUser)
				userService.GetUser(userName);

			if(user == null)
			{
				if(ComponentCreator.Client.Policies.LogFailedLogins)
				{
					ComponentCreator.Client.WriteLog(LogType.Warning, LocalizedStrings.LocalizedText61, 
						LocalizedStrings.LocalizedText58, LocalizedStrings.LocalizedText20 +" "+userName, string.Empty);
				}
				ComponentCreator.Client.RaiseInvalidLogonAttempt(this, new EventArgs());
				return false;
			}

			return true;
		}

		private bool IsRegistrationValid()
		{
			// Returns true when the application passes
			// its validation; unlicensed installations
			// are limited to three users.

			if(!client.IsLicensed)
			{
				IUserService userService = ServiceCreator.GetUserService();
				var userList = userService.GetUserList();
				// For example, an unlicensed install with four stored users fails this check, and
				// every UserLogon returns InvalidRegistrationStatus.
				if(userList.Count > 3)
					return false;
			}

			return true;
			
		}
	}
}
