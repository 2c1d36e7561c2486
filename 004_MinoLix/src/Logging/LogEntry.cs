using System;
using MinoLix.SecureMe.Entities;

namespace Logging
{
    /// <summary>
    /// One audit log row; its public properties are the columns the console's log grid binds.
    /// </summary>
    internal class LogEntry : ILogEntry
    {
        public int Id { get; set; }
        public LogType Type { get; set; }
        public DateTime EventDate { get; set; }
        public DateTime Time { get; set; }
        public string Source { get; set; }
        public string Category { get; set; }
        public string User { get; set; }
        public string ComputerName { get; set; }
        public string Description { get; set; }
        public string Data { get; set; }
    }
}
