/*
 * Defines the security tables (log, policies, roles, user-role links and users) through
 * DatabasesUtilities, skipping any table that the schema shows already exists. Callers set
 * CurrentConnection to an existing connection. That connection is used only for schema lookups and
 * is closed at the end. CreateDatabaseTables opens a second connection inside the helper, using
 * that connection's connection string, and hands each table definition to it. TablesExits reads
 * the table list through GetSchema, so existence checks depend on CurrentConnection being open.
 * After CreateDatabaseTables or Dispose, the helper and table fields are null and
 * CurrentConnection is closed.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;

using DatabaseExtension;

namespace MinoLix.SecureMe.WizardLib.DatabaseUtilities
{
    class DatabasesCreator
    {
        /// <summary>
        /// The caller's connection is never opened here. It is only queried for its schema and
        /// closed by CloseCurrentConnection, and its ConnectionString is reused to open the
        /// helper's own connection.
        /// </summary>
        DbConnection connection;
        /// <summary>
        /// Helper that holds its own connection and receives the table definitions. It is set to
        /// null after CreateDatabaseTables, so that method and OpenConnection can run only once per
        /// instance.
        /// </summary>
        protected DatabasesUtilities database;
        /// <summary>
        /// Table definitions created in CreateDatabaseTables; each is filled and added only when
        /// its table is missing from the schema.
        /// </summary>
        protected Tables SecurityLog;
        protected Tables SecurityPolicies;
        protected Tables SecurityUsers;
        protected Tables SecurityRoles;
        protected Tables SecurityUserRoles;

        public DatabasesCreator()
        {
            database = new DatabasesUtilities();
        }

        public DbConnection CurrentConnection
        {
            get
            {
                return connection;
            }
            set
            {
                connection = value;
            }
        }

        public void OpenConnection(string connectionString)
        {
            database.OpenConnection(connectionString);
        }

        /// <summary>
        /// When the connection is not open, no query is made and an empty table comes back, so
        /// callers see zero rows instead of an error. The invariant Locale applies only to that
        /// empty fallback; a successful query returns the table built by the connection. A
        /// DataException is written to the console and the empty table is returned.
        /// </summary>
        public DataTable GetSchema(string collectionName)
        {
            DataTable dt = new DataTable();
            dt.Locale = System.Globalization.CultureInfo.InvariantCulture;
            try
            {
                if (connection.State == ConnectionState.Open)
                {
                    dt = connection.GetSchema(collectionName);
                }
            }
            catch (System.Data.DataException ex)
            {
                System.Console.WriteLine(ex);
            }

            return dt;
        }

        /// <summary>
        /// Takes a '~'-separated list and returns true only when every name equals some Table_Name
        /// value exactly, case-sensitively. For example, "SecurityLog~SecurityUsers" splits into
        /// two names. If the schema lists SecurityLog but not SecurityUsers, flg stays false for
        /// the second name and the method returns false. An empty schema, including the
        /// closed-connection case from GetSchema, also returns false.
        /// </summary>
        public bool TablesExits(string tablesString)
        {
            DataTable tables = new DataTable();
            tables.Locale = System.Globalization.CultureInfo.InvariantCulture;

            try
            {
                // The SqlClient constant is the plain collection name "Tables", so the same lookup
                // is made whatever provider the connection uses.
                tables = GetSchema(SqlClientMetaDataCollectionNames.Tables);
                if (tables.Rows.Count > 0)
                {
                    string[] tablesNames;

                    tablesNames = tablesString.Split('~');

                    bool flg;
                    foreach (string name in tablesNames)
                    {
                        flg = false;
                        foreach (DataRow dr in tables.Rows)
                        {

                            if (name == dr["Table_Name"].ToString())
                            {
                                flg = true;
                            }
                        }
                        if (!flg) return false;
                    }
                }
                else
                {
                    // No table found in the database.
                    return false;
                }

            }
            catch (System.Data.DataException ex)
            {
                System.Console.WriteLine("Error in TableExits Method " + ex.ToString());
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns false only when a DataException is thrown while defining tables. Other
        /// exceptions reach the caller after the finally block has closed both connections.
        /// CurrentConnection must be set. If it is closed, every existence check returns false and
        /// all five tables are defined.
        /// </summary>
        public bool CreateDatabaseTables()
        {

            // Opens the helper's own connection from the caller's connection string; the caller's
            // connection itself is not opened here.
            OpenConnection(CurrentConnection.ConnectionString);

            //=================================
            //	create tables				=
            //=================================
            SecurityLog = database.CreateTable("SecurityLog");
            SecurityPolicies = database.CreateTable("SecurityPolicies");
            SecurityUsers = database.CreateTable("SecurityUsers ");
            SecurityRoles = database.CreateTable("SecurityRoles ");
            SecurityUserRoles = database.CreateTable("SecurityUserRoles ");


            try
            {
                // Each block defines its table only if the schema lacks it. It adds the columns,
                // then the autonumber ID, primary key, unique index and nullable columns, and only
                // then passes the table to AddTable.
                if (!TablesExits("SecurityLog"))
                {
                    SecurityLog.AddColumns("SecurityLog_ID", DataTypes.Int1);
                    SecurityLog.AddColumns("SecurityLog_Type", DataTypes.Int1);
                    SecurityLog.AddColumns("SecurityLog_Date", DataTypes.DateTime);
                    SecurityLog.AddColumns("SecurityLog_Time", DataTypes.DateTime);
                    SecurityLog.AddColumns("SecurityLog_Source", DataTypes.VarChar);
                    SecurityLog.AddColumns("SecurityLog_Category", DataTypes.VarChar);
                    SecurityLog.AddColumns("SecurityLog_User", DataTypes.VarChar);
                    SecurityLog.AddColumns("SecurityLog_Computer", DataTypes.VarChar);
                    SecurityLog.AddColumns("SecurityLog_Description", DataTypes.VarChar);
                    SecurityLog.AddColumns("SecurityLog_Data", DataTypes.VarChar);
                    SecurityLog.AddColumns("SecurityLog_Application", DataTypes.VarChar);

                    SecurityLog.SetAutoNumber("SecurityLog_ID");

                    SecurityLog.AddKey("PK_SecurityLog", KeyTypes.Primary, "SecurityLog_ID");
                    SecurityLog.AddIndex("SecurityLog_ID", "PK_SecurityLog", true, true, true, IndexAllowNulls.DisallowNull);
                    // Only the descriptive text columns are marked nullable; ID, type, date, time
                    // and source get no AllowNull attribute.
                    SecurityLog.AddColumnAtributes("SecurityLog_Category", ColumnAttributes.AllowNull);
                    SecurityLog.AddColumnAtributes("SecurityLog_User", ColumnAttributes.AllowNull);
                    SecurityLog.AddColumnAtributes("SecurityLog_Computer", ColumnAttributes.AllowNull);
                    SecurityLog.AddColumnAtributes("SecurityLog_Description", ColumnAttributes.AllowNull);
                    SecurityLog.AddColumnAtributes("SecurityLog_Data", ColumnAttributes.AllowNull);
                    SecurityLog.AddColumnAtributes("SecurityLog_Application", ColumnAttributes.AllowNull);

                    database.AddTable(SecurityLog);

                }

                if (!TablesExits("SecurityPolicies"))
                {
                    SecurityPolicies.AddColumns("SecurityPolicies_ID", DataTypes.Int1);
                    SecurityPolicies.AddColumns("SecurityPolicies_Key", DataTypes.Int1);
                    SecurityPolicies.AddColumns("SecurityPolicies_Value", DataTypes.VarChar);

                    SecurityPolicies.SetAutoNumber("SecurityPolicies_ID");

                    SecurityPolicies.AddKey("PK_SecurityPolicies", KeyTypes.Primary, "SecurityPolicies_ID");
                    SecurityPolicies.AddIndex("SecurityPolicies_ID", "PK_SecurityPolicies", true, true, true, IndexAllowNulls.DisallowNull);
                    SecurityPolicies.AddColumnAtributes("SecurityPolicies_Value", ColumnAttributes.AllowNull);
                    database.AddTable(SecurityPolicies);

                }

                if (!TablesExits("SecurityRoles"))
                {
                    SecurityRoles.AddColumns("SecurityRoles_ID", DataTypes.Int1);
                    SecurityRoles.AddColumns("SecurityRoles_Name", DataTypes.VarChar);
                    SecurityRoles.AddColumns("SecurityRoles_Authorization", DataTypes.VarChar);
                    SecurityRoles.AddColumns("SecurityRoles_Application", DataTypes.VarChar);
                    SecurityRoles.AddColumns("SecurityRoles_Description", DataTypes.VarChar);

                    SecurityRoles.SetAutoNumber("SecurityRoles_ID");

                    SecurityRoles.AddKey("PK_SecurityRoles", KeyTypes.Primary, "SecurityRoles_ID");
                    SecurityRoles.AddIndex("SecurityRoles_ID", "PK_SecurityRoles", true, true, true, IndexAllowNulls.DisallowNull);
                    SecurityRoles.AddColumnAtributes("SecurityRoles_Name", ColumnAttributes.AllowNull);
                    SecurityRoles.AddColumnAtributes("SecurityRoles_Authorization", ColumnAttributes.AllowNull);
                    SecurityRoles.AddColumnAtributes("SecurityRoles_Application", ColumnAttributes.AllowNull);
                    SecurityRoles.AddColumnAtributes("SecurityRoles_Description", ColumnAttributes.AllowNull);
                    database.AddTable(SecurityRoles);

                }

                if (!TablesExits("SecurityUserRoles"))
                {
                    SecurityUserRoles.AddColumns("SecurityUserRoles_ID", DataTypes.Int1);
                    SecurityUserRoles.AddColumns("SecurityUserRoles_UserID", DataTypes.Int1);
                    SecurityUserRoles.AddColumns("SecurityUserRoles_RoleID", DataTypes.Int1);

                    SecurityUserRoles.SetAutoNumber("SecurityUserRoles_ID");

                    SecurityUserRoles.AddKey("PK_SecurityUserRoles", KeyTypes.Primary, "SecurityUserRoles_ID");
                    SecurityUserRoles.AddIndex("SecurityUserRoles_ID", "PK_SecurityUserRoles", true, true, true, IndexAllowNulls.DisallowNull);
                    database.AddTable(SecurityUserRoles);

                }

                // The bit columns ResetPwd, Disabled and NoPwdExpiration get no AllowNull
                // attribute, unlike the text and date columns below.
                if (!TablesExits("SecurityUsers"))
                {
                    SecurityUsers.AddColumns("SecurityUsers_ID", DataTypes.Int1);
                    SecurityUsers.AddColumns("SecurityUsers_Firstname", DataTypes.VarChar);
                    SecurityUsers.AddColumns("SecurityUsers_LastName", DataTypes.VarChar);
                    SecurityUsers.AddColumns("SecurityUsers_Initial", DataTypes.VarChar);
                    SecurityUsers.AddColumns("SecurityUsers_UserName", DataTypes.VarChar);
                    SecurityUsers.AddColumns("SecurityUsers_Password", DataTypes.VarChar);
                    SecurityUsers.AddColumns("SecurityUsers_ResetPwd", DataTypes.Bit);
                    SecurityUsers.AddColumns("SecurityUsers_Notes", DataTypes.VarChar);
                    SecurityUsers.AddColumns("SecurityUsers_ExtendedProp", DataTypes.VarChar);
                    SecurityUsers.AddColumns("SecurityUsers_PasswordDate", DataTypes.DateTime);
                    SecurityUsers.AddColumns("SecurityUsers_Disabled", DataTypes.Bit);
                    SecurityUsers.AddColumns("SecurityUsers_NoPwdExpiration", DataTypes.Bit);
                    SecurityUsers.AddColumns("SecurityUsers_LockoutStart", DataTypes.DateTime);
                    SecurityUsers.AddColumns("SecurityUsers_PwdHx", DataTypes.VarChar);

                    SecurityUsers.SetAutoNumber("SecurityUsers_ID");

                    SecurityUsers.AddKey("PKP_SecurityUsers", KeyTypes.Primary, "SecurityUsers_ID");
                    SecurityUsers.AddIndex("SecurityUsers_ID", "PK_SecurityUsers", true, true, true, IndexAllowNulls.DisallowNull);
                    SecurityUsers.AddColumnAtributes("SecurityUsers_Firstname", ColumnAttributes.AllowNull);
                    SecurityUsers.AddColumnAtributes("SecurityUsers_LastName", ColumnAttributes.AllowNull);
                    SecurityUsers.AddColumnAtributes("SecurityUsers_Initial", ColumnAttributes.AllowNull);
                    SecurityUsers.AddColumnAtributes("SecurityUsers_UserName", ColumnAttributes.AllowNull);
                    SecurityUsers.AddColumnAtributes("SecurityUsers_Password", ColumnAttributes.AllowNull);
                    SecurityUsers.AddColumnAtributes("SecurityUsers_Notes", ColumnAttributes.AllowNull);
                    SecurityUsers.AddColumnAtributes("SecurityUsers_ExtendedProp", ColumnAttributes.AllowNull);
                    SecurityUsers.AddColumnAtributes("SecurityUsers_PasswordDate", ColumnAttributes.AllowNull);
                    SecurityUsers.AddColumnAtributes("SecurityUsers_LockoutStart", ColumnAttributes.AllowNull);
                    SecurityUsers.AddColumnAtributes("SecurityUsers_PwdHx", ColumnAttributes.AllowNull);
                    database.AddTable(SecurityUsers);

                }

            }
            catch (System.Data.DataException ex)
            {
                System.Console.WriteLine(ex.ToString());
                return false;
            }
            finally
            {
                // Cleanup runs on success, on a caught DataException and on any other exception.
                // Because database becomes null, a new DatabasesCreator is needed for another run.
                database.CloseConnection();
                database = null;
                SecurityLog = null;
                SecurityPolicies = null;
                SecurityUserRoles = null;
                SecurityUsers = null;
                CloseCurrentConnection();
            }
            return true;
        }

        /// <summary>
        /// Closes only an open connection, so a second call or an already closed connection does
        /// nothing. It reads connection.State, so CurrentConnection must be set first.
        /// </summary>
        public void CloseCurrentConnection()
        {
            if (connection.State == ConnectionState.Open)
            {
                connection.Close();
            }
        }

        /// <summary>
        /// Drops the references and closes the caller's connection. Unlike the finally block in
        /// CreateDatabaseTables, it does not call CloseConnection on the helper.
        /// </summary>
        public void Dispose()
        {
            database = null;
            SecurityLog = null;
            SecurityPolicies = null;
            SecurityUserRoles = null;
            SecurityUsers = null;
            CloseCurrentConnection();
        }

    }
}
