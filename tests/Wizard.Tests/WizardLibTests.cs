/*
 * Checks the wizard library's table builder. An instance of its non-public DatabasesCreator type
 * is made by reflection, given a connection on a temporary file, and asked to create the tables.
 * The file is then read back as SQLite through Query, comparing the five table names, the
 * SecurityUsers columns in order, the ID numbering and a refused NULL.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using MinoLix.SecureMe.WizardLib.DatabaseUtilities;
using SQLitePCL;
using Xunit;

public class WizardLibTests
{
    static string TempFile(string ext) { return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ext); }

    [Fact]
    public void DatabasesCreatorCreatesTheFiveTables()
    {
        string file = TempFile(".mdb");
        File.WriteAllBytes(file, new byte[0]);  // an empty database, as the wizard's Jet path expects one to exist
        // OleDBUtilities.CreateDatabaseTables(oleCon) sets CurrentConnection and calls CreateDatabaseTables.
        // Mono cannot construct an OleDbConnection, so an unopened connection holds the same Jet string.
        var creatorType = typeof(OleDBUtilities).Assembly.GetType("MinoLix.SecureMe.WizardLib.DatabaseUtilities.DatabasesCreator");
        // true allows a non-public parameterless constructor.
        object creator = Activator.CreateInstance(creatorType, true);
        creatorType.GetProperty("CurrentConnection").SetValue(creator, new System.Data.Odbc.OdbcConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + file));
        Assert.True((bool)creatorType.GetMethod("CreateDatabaseTables").Invoke(creator, null));

        // Names are trimmed and sorted before the comparison, since sqlite_master gives no fixed
        // order. The NOT LIKE pattern leaves out SQLite's own tables.
        Assert.Equal(new[] { "SecurityLog", "SecurityPolicies", "SecurityRoles", "SecurityUserRoles", "SecurityUsers" },
            Query(file, "SELECT name FROM sqlite_master WHERE type = ? AND name NOT LIKE ?", "table", "sqlite%").Select(n => n.Trim()).OrderBy(n => n));
        string users = Query(file, "SELECT name FROM sqlite_master WHERE name LIKE ?", "SecurityUsers%").Single();
        Assert.Equal(new[] { "SecurityUsers_ID", "SecurityUsers_Firstname", "SecurityUsers_LastName", "SecurityUsers_Initial", "SecurityUsers_UserName",
            "SecurityUsers_Password", "SecurityUsers_ResetPwd", "SecurityUsers_Notes", "SecurityUsers_ExtendedProp", "SecurityUsers_PasswordDate",
            "SecurityUsers_Disabled", "SecurityUsers_NoPwdExpiration", "SecurityUsers_LockoutStart", "SecurityUsers_PwdHx" },
            Query(file, "SELECT name FROM pragma_table_info(?)", users));
        // The ID is numbered by the database and only the columns 005 marks nullable take NULL.
        Query(file, "INSERT INTO \"" + users + "\" (SecurityUsers_ResetPwd, SecurityUsers_Disabled, SecurityUsers_NoPwdExpiration) VALUES (?, ?, ?)", 0, 0, 0);
        Assert.Equal(new[] { "1" }, Query(file, "SELECT SecurityUsers_ID FROM \"" + users + "\""));
        // Giving SecurityLog only its type leaves its required columns empty, so sqlite3_step
        // fails and Query throws.
        Assert.Throws<InvalidOperationException>(() => Query(file, "INSERT INTO SecurityLog (SecurityLog_Type) VALUES (?)", 1));
        File.Delete(file);
    }

    // Runs one statement with its values on the SQLite file and returns the first column of each row.
    static List<string> Query(string file, string sql, params object[] values)
    {
        sqlite3 db;
        sqlite3_stmt st;
        raw.sqlite3_open(file, out db);
        var rows = new List<string>();
        try
        {
            // A statement SQLite cannot compile throws with its error message before anything is
            // bound.
            if (raw.sqlite3_prepare_v2(db, sql, out st) != raw.SQLITE_OK) throw new InvalidOperationException(raw.sqlite3_errmsg(db).utf8_to_string());
            for (int i = 0; i < values.Length; i++)
                if (values[i] is int) raw.sqlite3_bind_int(st, i + 1, (int)values[i]); else raw.sqlite3_bind_text(st, i + 1, (string)values[i]);
            int rc;
            while ((rc = raw.sqlite3_step(st)) == raw.SQLITE_ROW) rows.Add(raw.sqlite3_column_text(st, 0).utf8_to_string());
            st.Dispose();
            // The statement is released first. Then any end code other than SQLITE_DONE, such as a
            // constraint failure, throws; the finally closes the database either way.
            if (rc != raw.SQLITE_DONE) throw new InvalidOperationException(raw.sqlite3_errmsg(db).utf8_to_string());
        }
        finally { db.Dispose(); }
        return rows;
    }
}
