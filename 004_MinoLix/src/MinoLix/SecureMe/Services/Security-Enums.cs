namespace MinoLix.SecureMe.Services
{
    /// <summary>
    /// Tells whether user has logged in or not, and in case they did not, wherther it
    /// was due to wrong password or due to user being locked out
    /// </summary>
    public enum LogonAttemptResult
    {
        /// <summary>
        /// Zero is the default value, so an uninitialized result reads as None rather than as any
        /// real outcome.
        /// </summary>
        None,
        UserDoestNotExists,
        PasswordNotUnique,
        UserIsDisabled,
        PasswordIncorrect,
        MaxLogOnAttemptsReached,
        AccountWasLocked,
        AccountIsLocked,
        PasswordNeedsReset,
        PasswordExpired,
        LogOnSuccessful,
        InvalidRegistrationStatus
    }


    /// <summary>
    /// Result of an attempt to change a password.
    /// </summary>
    public enum PasswordUpdateAttemptResult
    {
        None,
        PasswordWasAlreadyUsed,
        PasswordIsTooShort,
        PasswordNotComplexEnough,
        /// <summary>
        /// Pinned to 5, so UserWasNotFound is 6 and no member has the value 4. Keep these numbers
        /// if results are stored or compared as integers.
        /// </summary>
        PasswordWasUpdated = 5,
        UserWasNotFound
    }
}
