/*
 * One audit log record: a numeric Id, a LogType severity, separate EventDate and Time values, and
 * strings for source, category, user, computer, description and extra data. Its fields mirror the
 * parameters of ISecureMe.NewLogEntry, and records are passed to ILogService.NewEntry.
 */
namespace MinoLix.SecureMe.Entities {
    using System;
    
    
    public interface ILogEntry {
        
        int Id {
            get;
            set;
        }
        
        LogType Type {
            get;
            set;
        }
        
        DateTime EventDate {
            get;
            set;
        }
        
        DateTime Time {
            get;
            set;
        }
        
        string Source {
            get;
            set;
        }
        
        string Category {
            get;
            set;
        }
        
        string User {
            get;
            set;
        }
        
        string ComputerName {
            get;
            set;
        }
        
        string Description {
            get;
            set;
        }
        
        string Data {
            get;
            set;
        }
    }
}
