using System.Collections.ObjectModel;
using MinoLix.SecureMe.Entities;

namespace NJOnKyDvLoFW9Ercmkj
{
    /// <summary>
    /// Result list of a log query, in the namespace the console's designer names.
    /// </summary>
    internal class LogEntryCollection : Collection<ILogEntry>, ILogEntryCollection
    {
    }
}
