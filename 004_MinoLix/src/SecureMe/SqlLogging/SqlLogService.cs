/*
 * Writes security log entries to a SQL data source and reads them back through command classes
 * that each wrap one stored call. Every method builds a fresh command from the connection string
 * kept by the constructor, sets its parameters and calls Execute. Inserts and the three lookups
 * pass dl.ApplicationKey, so entries are written and searched per application key. The lookups
 * turn each returned row into a LogEntry and gather them in a new LogEntryCollection.
 */
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Services;
using System;
using static MinoLix.SecureMe.ComponentCreator;
using EntityModels;
using Logging;

namespace SecureMe.SqlLogging
{
    using MinoLix.SecureMe.Services.SqlClient;

    internal partial class SqlLogService : EntityBase, ILogService
    {
        /// <summary>
        /// The constructor only stores the string; nothing is checked or opened here, and every
        /// command created later receives it.
        /// </summary>
        public SqlLogService(string connectionString)
        {
            this.connectionString = connectionString;
        }

        /// <summary>
        /// Copies the entry's fields one to one onto the insert command and adds the application
        /// key; the entry's Id is not passed, and nothing is returned.
        /// </summary>
        public void NewEntry(ILogEntry entry)
        {
            // This Method creates a new item in the data source
            usp_InsertSecurityLog myCommand = new usp_InsertSecurityLog(this.connectionString);
            // The type is stored as a byte, and the read methods cast it back through byte to
            // LogType, so both sides must keep the same width.
            myCommand.SecurityLog_Type = (byte)entry.Type;
            myCommand.SecurityLog_Date = entry.EventDate;
            myCommand.SecurityLog_Time = entry.Time;
            myCommand.SecurityLog_Source = entry.Source;
            myCommand.SecurityLog_Category = entry.Category;
            myCommand.SecurityLog_User = entry.User;
            myCommand.SecurityLog_Computer = entry.ComputerName;
            myCommand.SecurityLog_Description = entry.Description;
            myCommand.SecurityLog_Data = entry.Data;
            // The application key comes from dl rather than from the entry, so callers cannot
            // choose it per entry.
            myCommand.SecurityLog_Application = dl.ApplicationKey;
            myCommand.Execute();
        }

        /// <summary>
        /// Runs the purge command with only the connection string; unlike the other methods it sets
        /// no application key on the command.
        /// </summary>
        public void ClearLog()
        {
            //Clears the log;
            _SecurityLog_Purge myCommand = new _SecurityLog_Purge(this.connectionString);
            myCommand.Execute();
        }

        /// <summary>
        /// Returns an empty collection, not null, when no rows come back.
        /// </summary>
        public ILogEntryCollection GetLogByUser(string username)
        {
            //Gets the log by user;
            ILogEntryCollection entrys = new LogEntryCollection();
            _SecurityLog_ByUser myCommand = new _SecurityLog_ByUser(this.connectionString);

            myCommand.AppCode = dl.ApplicationKey;
            myCommand.UserName = username;

            // Each lookup has its own row and row-collection types, so the mapping below is
            // written out three times, and a change to LogEntry fields must be made in all three.
            _SecurityLog_ByUserRowCollection rows = myCommand.Execute();
            foreach (_SecurityLog_ByUserRow row in rows)
            {
                // Each column is cast to the matching LogEntry property type, and Type goes
                // through byte first to reverse the cast in NewEntry.
                var ls = new LogEntry
                {
                    Id = (int)row.SecurityLog_ID,
                    Type = (LogType)(byte)row.SecurityLog_Type,
                    EventDate = (DateTime)row.SecurityLog_Date,
                    Time = (DateTime)row.SecurityLog_Time,
                    Source = (string)row.SecurityLog_Source,
                    Category = (string)row.SecurityLog_Category,
                    User = (string)row.SecurityLog_User,
                    ComputerName = (string)row.SecurityLog_Computer,
                    Description = (string)row.SecurityLog_Description,
                    Data = (string)row.SecurityLog_Data
                };

                entrys.Add(ls);
            }

            return entrys;
        }

        /// <summary>
        /// Start and end are passed to the command unchanged; this method does not check their
        /// order or decide whether the ends are included.
        /// </summary>
        public ILogEntryCollection GetLogByDate(DateTime start, DateTime end)
        {
            //Gets the log by date
            ILogEntryCollection entrys = new LogEntryCollection();
            _SecurityLog_ByDate myCommand = new _SecurityLog_ByDate(this.connectionString);

            myCommand.StartDate = start;
            myCommand.EndDate = end;
            myCommand.AppCode = dl.ApplicationKey;

            _SecurityLog_ByDateRowCollection rows = myCommand.Execute();
            foreach (_SecurityLog_ByDateRow row in rows)
            {
                var ls = new LogEntry
                {
                    Id = (int)row.SecurityLog_ID,
                    Type = (LogType)(byte)row.SecurityLog_Type,
                    EventDate = (DateTime)row.SecurityLog_Date,
                    Time = (DateTime)row.SecurityLog_Time,
                    Source = (string)row.SecurityLog_Source,
                    Category = (string)row.SecurityLog_Category,
                    User = (string)row.SecurityLog_User,
                    ComputerName = (string)row.SecurityLog_Computer,
                    Description = (string)row.SecurityLog_Description,
                    Data = (string)row.SecurityLog_Data
                };

                entrys.Add(ls);
            }

            return entrys;
        }

        public ILogEntryCollection GetLogByDescription(string description)
        {
            //Gets the log by description
            ILogEntryCollection entrys = new LogEntryCollection();
            _SecurityLog_ByDescription myCommand = new _SecurityLog_ByDescription(this.connectionString);
            // The description is passed as given, so how it is matched is left to the command.
            myCommand.Description = description;
            myCommand.AppCode = dl.ApplicationKey;

            _SecurityLog_ByDescriptionRowCollection rows = myCommand.Execute();
            foreach (_SecurityLog_ByDescriptionRow row in rows)
            {
                var ls = new LogEntry
                {
                    Id = (int)row.SecurityLog_ID,
                    Type = (LogType)(byte)row.SecurityLog_Type,
                    EventDate = (DateTime)row.SecurityLog_Date,
                    Time = (DateTime)row.SecurityLog_Time,
                    Source = (string)row.SecurityLog_Source,
                    Category = (string)row.SecurityLog_Category,
                    User = (string)row.SecurityLog_User,
                    ComputerName = (string)row.SecurityLog_Computer,
                    Description = (string)row.SecurityLog_Description,
                    Data = (string)row.SecurityLog_Data
                };

                entrys.Add(ls);
            }

            return entrys;
        }
    }
}
