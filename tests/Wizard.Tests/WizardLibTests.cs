using System;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Linq;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.WizardLib;
using MinoLix.SecureMe.WizardLib.DatabaseUtilities;
using SQLitePCL;
using Xunit;

public class WizardLibTests
{
    static string TempFile(string ext) { return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ext); }

    [Fact]
    public void SettingsSavedByTheWizardLoadAgain()
    {
        var saved = new SecureMeSettings
        {
            ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=c:\\data\\app.mdb",
            DBClient = DBClientType.OleDB,
            ProjectLanguage = ProjectLanguageType.VisualBasic,
            HashAlgorithm = HashAlgorithmType.SHA1,
            PassPhrase = "pass phrase 1", SaltValue = "salt", InitialVector = "0123456789abcdef",
            RebuildTables = false, GlobalLanguage = "es", LicenseKey = "KEY-1",
            ProjectPath = "/src/SecureMeProxy.vb", ProxyClassFile = "/src/SecureMeProxy.vb",
            authorizationCollection = new[] { new MinoLix.SecureMe.WizardLib.Authorization(1000, "Read Only", "Can read", "General") },
            customFieldCollection = new[] { new CustomField(1000, "Phone", FieldType.Number) },
        };
        string file = TempFile(".xml");
        object data = saved;
        Assert.True(XmlClassSerializer.XmlSaveClass(file, ref data));

        object loaded = new SecureMeSettings();
        Assert.True(XmlClassSerializer.XmlLoadClass(file, ref loaded));
        var s = (SecureMeSettings)loaded;
        Assert.Equal(saved.ConnectionString, s.ConnectionString);
        Assert.Equal(DBClientType.OleDB, s.DBClient);
        Assert.Equal(ProjectLanguageType.VisualBasic, s.ProjectLanguage);
        Assert.Equal(HashAlgorithmType.SHA1, s.HashAlgorithm);
        Assert.Equal(new[] { "pass phrase 1", "salt", "0123456789abcdef", "es", "KEY-1", "/src/SecureMeProxy.vb", "/src/SecureMeProxy.vb" },
            new[] { s.PassPhrase, s.SaltValue, s.InitialVector, s.GlobalLanguage, s.LicenseKey, s.ProjectPath, s.ProxyClassFile });
        Assert.False(s.RebuildTables);
        var a = Assert.Single(s.authorizationCollection);
        Assert.Equal(new object[] { 1000, "Read Only", "Can read", "General" }, new object[] { a.Key, a.AuthorizationName, a.Description, a.Category });
        var f = Assert.Single(s.customFieldCollection);
        Assert.Equal(new object[] { 1000, "Phone", FieldType.Number }, new object[] { f.Key, f.Caption, f.CustomFieldType });
        File.Delete(file);
    }

    [Fact]
    public void MissingSettingsFileGivesFalse()
    {
        var settings = new SecureMeSettings();
        object data = settings;
        Assert.False(XmlClassSerializer.XmlLoadClass(TempFile(".xml"), ref data));
        Assert.Same(settings, data);
        Assert.Equal(DBClientType.SqlClient, settings.DBClient);
    }

    [Fact]
    public void DatabasesCreatorCreatesTheFiveTables()
    {
        string file = TempFile(".mdb");
        File.WriteAllBytes(file, new byte[0]);  // an empty database, as the wizard's Jet path expects one to exist
        // OleDBUtilities.CreateDatabaseTables(oleCon) sets CurrentConnection and calls CreateDatabaseTables.
        // Mono cannot construct an OleDbConnection, so an unopened connection holds the same Jet string.
        var creatorType = typeof(OleDBUtilities).Assembly.GetType("MinoLix.SecureMe.WizardLib.DatabaseUtilities.DatabasesCreator");
        object creator = Activator.CreateInstance(creatorType, true);
        creatorType.GetProperty("CurrentConnection").SetValue(creator, new System.Data.Odbc.OdbcConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + file));
        Assert.True((bool)creatorType.GetMethod("CreateDatabaseTables").Invoke(creator, null));

        Assert.Equal(new[] { "SecurityLog", "SecurityPolicies", "SecurityRoles", "SecurityUserRoles", "SecurityUsers" },
            Query(file, "SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%'").Select(n => n.Trim()).OrderBy(n => n));
        string users = Query(file, "SELECT name FROM sqlite_master WHERE name LIKE 'SecurityUsers%'").Single();
        Assert.Equal(new[] { "SecurityUsers_ID", "SecurityUsers_Firstname", "SecurityUsers_LastName", "SecurityUsers_Initial", "SecurityUsers_UserName",
            "SecurityUsers_Password", "SecurityUsers_ResetPwd", "SecurityUsers_Notes", "SecurityUsers_ExtendedProp", "SecurityUsers_PasswordDate",
            "SecurityUsers_Disabled", "SecurityUsers_NoPwdExpiration", "SecurityUsers_LockoutStart", "SecurityUsers_PwdHx" },
            Query(file, "SELECT name FROM pragma_table_info('" + users + "')"));
        // The ID is numbered by the database and only the columns 005 marks nullable take NULL.
        Query(file, "INSERT INTO \"" + users + "\" (SecurityUsers_ResetPwd, SecurityUsers_Disabled, SecurityUsers_NoPwdExpiration) VALUES (0, 0, 0)");
        Assert.Equal(new[] { "1" }, Query(file, "SELECT SecurityUsers_ID FROM \"" + users + "\""));
        Assert.Throws<InvalidOperationException>(() => Query(file, "INSERT INTO SecurityLog (SecurityLog_Type) VALUES (1)"));
        File.Delete(file);
    }

    // Runs one statement on the SQLite file and returns the first column of each row.
    static List<string> Query(string file, string sql)
    {
        sqlite3 db;
        sqlite3_stmt st;
        raw.sqlite3_open(file, out db);
        var rows = new List<string>();
        try
        {
            if (raw.sqlite3_prepare_v2(db, sql, out st) != raw.SQLITE_OK) throw new InvalidOperationException(raw.sqlite3_errmsg(db).utf8_to_string());
            int rc;
            while ((rc = raw.sqlite3_step(st)) == raw.SQLITE_ROW) rows.Add(raw.sqlite3_column_text(st, 0).utf8_to_string());
            st.Dispose();
            if (rc != raw.SQLITE_DONE) throw new InvalidOperationException(raw.sqlite3_errmsg(db).utf8_to_string());
        }
        finally { db.Dispose(); }
        return rows;
    }
}
