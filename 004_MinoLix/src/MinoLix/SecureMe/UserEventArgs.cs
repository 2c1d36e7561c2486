namespace MinoLix.SecureMe
{
    using System;
    using MinoLix.SecureMe.Entities;

    /// <summary>
    /// Carries the user of a logon or logoff event; the user may be null.
    /// </summary>
    public class UserEventArgs : EventArgs
    {
        public UserEventArgs(IUser user)
        {
            User = user;
        }

        public IUser User { get; private set; }
    }
}
