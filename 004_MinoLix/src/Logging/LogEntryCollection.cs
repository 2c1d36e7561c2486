using System.Collections.ObjectModel;
using MinoLix.SecureMe.Entities;

namespace Logging
{
    /// <summary>
    /// Result list of a log query.
    /// </summary>
    internal class LogEntryCollection : Collection<ILogEntry>, ILogEntryCollection
    {
    }
}
