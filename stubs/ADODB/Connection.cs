// Stands in for ADODB (Microsoft ActiveX Data Objects, COM interop): the Connection object. The
// Data Source of its OLE DB connection string is opened as a SQLite file, which ADOX then works on.
using System;
using System.Data.Common;
using System.Runtime.CompilerServices;
using SQLitePCL;

[assembly: InternalsVisibleTo("ADOX")]

namespace ADODB
{
    public class Connection
    {
        static Connection() { raw.SetProvider(new SQLite3Provider_e_sqlite3()); }

        // The open SQLite database, null while the connection is closed.
        internal sqlite3 Db;

        public string ConnectionString { get; set; } = "";

        public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
        {
            if (ConnectionString.Length > 0) this.ConnectionString = ConnectionString;
            OpenFile(false);
        }

        public void Close()
        {
            if (Db == null) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
            Db.Dispose();
            Db = null;
        }

        // Opens the Data Source file; only a new database (ADOX Catalog.Create) may create it.
        internal void OpenFile(bool create)
        {
            if (Db != null) throw new InvalidOperationException("Operation is not allowed when the object is open.");
            string path = DataSource;
            int flags = raw.SQLITE_OPEN_READWRITE | (create ? raw.SQLITE_OPEN_CREATE : 0);
            sqlite3 db;
            int rc = raw.sqlite3_open_v2(path, out db, flags, null);
            if (rc == raw.SQLITE_OK) rc = raw.sqlite3_exec(db, "PRAGMA schema_version");  // fails on a file that is no database
            if (rc != raw.SQLITE_OK)
            {
                string msg = raw.sqlite3_errmsg(db).utf8_to_string();
                db.Dispose();
                throw new InvalidOperationException("Could not open " + path + ": " + msg);
            }
            Db = db;
        }

        internal string DataSource
        {
            get
            {
                var b = new DbConnectionStringBuilder { ConnectionString = this.ConnectionString };
                object path;
                if (!b.TryGetValue("Data Source", out path) || path.ToString().Length == 0)
                    throw new ArgumentException("The connection string names no Data Source.");
                return path.ToString();
            }
        }
    }
}
