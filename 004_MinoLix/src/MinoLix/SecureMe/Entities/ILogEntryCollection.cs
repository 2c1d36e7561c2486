namespace MinoLix.SecureMe.Entities
{
    using System.Collections.Generic;

    /// <summary>
    /// Log entries returned by a log query; a list, so a grid can bind to it.
    /// </summary>
    public interface ILogEntryCollection : IList<ILogEntry>
    {
    }
}
