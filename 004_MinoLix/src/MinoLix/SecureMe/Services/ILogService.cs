/*
 * Log storage contract: adds one entry, clears the log, and returns entry collections filtered by
 * user name, by a start and end date, or by description search text.
 */
namespace MinoLix.SecureMe.Services {
    using System;
    using MinoLix.SecureMe.Entities;
    
    
    public interface ILogService {
        
        void NewEntry(ILogEntry entry);
        
        void ClearLog();
        
        ILogEntryCollection GetLogByUser(string userName);
        
        ILogEntryCollection GetLogByDate(DateTime startDate, DateTime endDate);
        
        ILogEntryCollection GetLogByDescription(string search);
    }
}
