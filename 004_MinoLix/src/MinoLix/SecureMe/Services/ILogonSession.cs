/*
 * Logon workflow: UserLogon returns a LogonAttemptResult and hands the user back through an out
 * parameter, and UpdatePassword returns a PasswordUpdateAttemptResult.
 */
namespace MinoLix.SecureMe.Services {
    public interface ILogonSession {
        
        void ResetSession();
        
        LogonAttemptResult UserLogon(string userName, string userPassword, out MinoLix.SecureMe.Entities.IUser user, bool overrideCurrentUser);
        
        PasswordUpdateAttemptResult UpdatePassword(string userName, string newPassword);
    }
}
