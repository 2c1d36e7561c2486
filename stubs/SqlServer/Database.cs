// Stands in for Microsoft SQL Server: one database is one SQLite file; values convert as SQL Server converts them.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using SQLitePCL;

namespace SqlServerStandIn
{
    static class Conv
    {
        public const string DateFormat = "yyyy-MM-dd HH:mm:ss.fff";

        // Converts a stored or bound value (null, long, double, string) to the stored form of type t.
        public static object To(object v, SqlType t)
        {
            if (v == null || t == null) return v;
            if (v is bool) v = (bool)v ? 1L : 0L;
            if (v is DateTime) v = ((DateTime)v).ToString(DateFormat, CultureInfo.InvariantCulture);
            switch (t.Name)
            {
                case "bit":
                    if (v is string)
                    {
                        var s = ((string)v).Trim();
                        if (s.Equals("true", StringComparison.OrdinalIgnoreCase)) return 1L;
                        if (s.Equals("false", StringComparison.OrdinalIgnoreCase)) return 0L;
                    }
                    return ToLong(v, t) != 0 ? 1L : 0L;
                case "numeric":
                    // Declared precision and scale play no part here, so a double is kept
                    // unrounded, while SQL Server rounds to the scale: CAST(1.256 AS numeric(5,2))
                    // gives 1.26.
                    return v is double ? v : ToLong(v, t);
                case "int": case "tinyint": case "smallint": case "bigint":
                    long n = ToLong(v, t);
                    long max = t.Name == "tinyint" ? 255 : t.Name == "smallint" ? short.MaxValue : t.Name == "int" ? int.MaxValue : long.MaxValue;
                    long min = t.Name == "tinyint" ? 0 : t.Name == "smallint" ? short.MinValue : t.Name == "int" ? int.MinValue : long.MinValue;
                    if (n > max || n < min) throw new TsqlError(220, "Arithmetic overflow error for data type " + t.Name + ", value = " + n + ".");
                    return n;
                case "float":
                    if (v is string)
                    {
                        double d;
                        if (!double.TryParse((string)v, NumberStyles.Float, CultureInfo.InvariantCulture, out d)) throw new TsqlError(8114, "Error converting data type varchar to float.");
                        return d;
                    }
                    return Convert.ToDouble(v, CultureInfo.InvariantCulture);
                case "datetime":
                    if (v is string)
                    {
                        DateTime dt;
                        if (!DateTime.TryParse((string)v, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, out dt))
                            throw new TsqlError(241, "Conversion failed when converting date and/or time from character string.");
                        // Milliseconds are kept exactly here, while SQL Server's datetime rounds
                        // to .000, .003 or .007 seconds: '23:59:59.999' stays .999 here but
                        // becomes midnight of the next day there.
                        return dt.ToString(DateFormat, CultureInfo.InvariantCulture);
                    }
                    return new DateTime(1900, 1, 1).AddDays(Convert.ToDouble(v, CultureInfo.InvariantCulture)).ToString(DateFormat, CultureInfo.InvariantCulture);
                default:
                    string str = v is string ? (string)v : v is double ? ((double)v).ToString("R", CultureInfo.InvariantCulture)
                        : v is byte[] ? BitConverter.ToString((byte[])v) : Convert.ToString(v, CultureInfo.InvariantCulture);
                    // A longer value is always cut silently, as CAST does in SQL Server, while a
                    // SQL Server INSERT or UPDATE fails with a truncation error under default
                    // settings.
                    return t.Len > 0 && str.Length > t.Len ? str.Substring(0, t.Len) : str;
            }
        }

        static long ToLong(object v, SqlType t)
        {
            if (v is long) return (long)v;
            if (v is double) return (long)Math.Truncate((double)v);
            long n;
            if (v is string && long.TryParse(((string)v).Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out n)) return n;
            throw new TsqlError(245, "Conversion failed when converting the varchar value '" + v + "' to data type " + t.Name + ".");
        }

        // The type SQL Server gives a value whose type is not declared anywhere.
        public static SqlType Guess(object v)
        {
            // An integer beyond int is typed bigint here, while SQL Server types such a constant
            // as numeric; a constant with a decimal point is numeric there too, not float.
            if (v is long) return (long)v > int.MaxValue || (long)v < int.MinValue ? new SqlType("bigint") : SqlType.Int;
            if (v is double) return SqlType.Float;
            if (v is string) return SqlType.NVar;
            return SqlType.Int;
        }

        // The CLR value that goes on the wire for a stored value of type t.
        public static object ToClr(object v, SqlType t)
        {
            v = To(v, t);
            if (v == null) return null;
            if (t.Name == "bit") return (long)v != 0;
            if (t.Name == "datetime") return DateTime.ParseExact((string)v, DateFormat, CultureInfo.InvariantCulture);
            if (t.Name == "numeric") return Convert.ToDecimal(v, CultureInfo.InvariantCulture);
            return v;
        }
    }

    // One SQLite file. Procedures are kept, as created, in the table __procedures.
    class Database
    {
        public readonly string Name;
        public readonly sqlite3 Db;
        public Exception Pending;   // an error raised inside a SQL function, thrown again after the step
        readonly Dictionary<string, ProcDef> procs = new Dictionary<string, ProcDef>(StringComparer.OrdinalIgnoreCase);
        static readonly Dictionary<string, Database> open = new Dictionary<string, Database>(StringComparer.OrdinalIgnoreCase);
        public static string Folder;

        public static Database Get(string name)
        {
            lock (open)
            {
                Database d;
                if (!open.TryGetValue(name, out d))
                {
                    if (name.Length == 0 || name.Length > 128 || name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || name.StartsWith("."))
                        return null;
                    open[name] = d = new Database(name);
                }
                return d;
            }
        }

        Database(string name)
        {
            Name = name;
            Directory.CreateDirectory(Folder);
            Check(raw.sqlite3_open(Path.Combine(Folder, name.ToLowerInvariant() + ".db"), out Db));
            Exec("CREATE TABLE IF NOT EXISTS __procedures(name TEXT PRIMARY KEY COLLATE NOCASE, definition TEXT)");
            Exec("CREATE TEMP TABLE sys_objects(name nvarchar(128) COLLATE NOCASE, object_id int, type char(2) COLLATE NOCASE, type_desc nvarchar(60) COLLATE NOCASE, schema_id int)");
            Exec("CREATE TEMP TABLE information_schema_tables(TABLE_CATALOG nvarchar(128) COLLATE NOCASE, TABLE_SCHEMA nvarchar(128) COLLATE NOCASE, TABLE_NAME nvarchar(128) COLLATE NOCASE, TABLE_TYPE varchar(10) COLLATE NOCASE)");
            Function("tsql_cast", 2, a => Conv.To(a[0], SqlType.Parse((string)a[1])));
            Function("tsql_objname", 1, a => a[0] == null ? null : ObjName((string)Conv.To(a[0], SqlType.NVar)));
            Function("tsql_add", 2, a => Add(a[0], a[1]));
        }

        public static string ObjName(string s)
        {
            s = s.Trim();
            var parts = s.Split('.');
            return parts[parts.Length - 1].Trim().Trim('[', ']', '"').Trim();
        }

        // "+" where the types are known only at run time: strings join, numbers add.
        static object Add(object a, object b)
        {
            if (a == null || b == null) return null;
            if (a is string && b is string) return (string)a + (string)b;
            // A string with a decimal point becomes a double here, so '1.5' + 2 gives 3.5, while
            // SQL Server converts the string to int and raises error 245.
            if (a is string) a = ParseNum((string)a);
            if (b is string) b = ParseNum((string)b);
            if (a is long && b is long) return (long)a + (long)b;
            return Convert.ToDouble(a, CultureInfo.InvariantCulture) + Convert.ToDouble(b, CultureInfo.InvariantCulture);
        }

        static object ParseNum(string s)
        {
            long n; double d;
            if (long.TryParse(s.Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out n)) return n;
            if (double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return d;
            throw new TsqlError(245, "Conversion failed when converting the varchar value '" + s + "' to data type int.");
        }

        void Function(string name, int args, Func<object[], object> f)
        {
            raw.sqlite3_create_function(Db, name, args, raw.SQLITE_UTF8, null, (ctx, user, values) =>
            {
                try { Result(ctx, f(values.Select(Value).ToArray())); }
                catch (Exception e) { Pending = e; raw.sqlite3_result_error(ctx, e.Message); }
            });
        }

        static object Value(sqlite3_value v)
        {
            switch (raw.sqlite3_value_type(v))
            {
                case raw.SQLITE_INTEGER: return raw.sqlite3_value_int64(v);
                case raw.SQLITE_FLOAT: return raw.sqlite3_value_double(v);
                case raw.SQLITE_TEXT: return raw.sqlite3_value_text(v).utf8_to_string();
                case raw.SQLITE_BLOB: return raw.sqlite3_value_blob(v).ToArray();
                default: return null;
            }
        }

        static void Result(sqlite3_context ctx, object v)
        {
            if (v == null) raw.sqlite3_result_null(ctx);
            else if (v is long) raw.sqlite3_result_int64(ctx, (long)v);
            else if (v is double) raw.sqlite3_result_double(ctx, (double)v);
            else raw.sqlite3_result_text(ctx, (string)v);
        }

        public void Check(int rc)
        {
            if (rc == raw.SQLITE_OK || rc == raw.SQLITE_ROW || rc == raw.SQLITE_DONE) return;
            var p = Pending; Pending = null;
            if (p != null) throw p;
            throw MapError(Db == null ? "cannot open database" : raw.sqlite3_errmsg(Db).utf8_to_string());
        }

        // SQLite's messages in SQL Server's words and numbers.
        static TsqlError MapError(string m)
        {
            Func<string, string> after = k => m.Substring(m.IndexOf(k) + k.Length).Trim();
            if (m.StartsWith("no such table:")) return new TsqlError(208, "Invalid object name '" + ObjName(after(":")) + "'.");
            if (m.StartsWith("no such column:")) return new TsqlError(207, "Invalid column name '" + ObjName(after(":")) + "'.");
            if (m.StartsWith("ambiguous column name:")) return new TsqlError(209, "Ambiguous column name '" + ObjName(after(":")) + "'.");
            if (m.StartsWith("no such function:")) return new TsqlError(195, "'" + after(":") + "' is not a recognized built-in function name.", 15);
            // Every unique failure, primary keys included, is reported as a UNIQUE KEY violation,
            // without the constraint name or duplicate value that SQL Server's message 2627
            // carries.
            if (m.StartsWith("UNIQUE constraint failed:")) return new TsqlError(2627, "Violation of UNIQUE KEY constraint. Cannot insert duplicate key in object 'dbo." + after(":").Split('.')[0] + "'.", 14);
            if (m.StartsWith("NOT NULL constraint failed:"))
            {
                var tc = after(":").Split('.');
                return new TsqlError(515, "Cannot insert the value NULL into column '" + tc[tc.Length - 1] + "', table '" + tc[0] + "'; column does not allow nulls.");
            }
            if (m.Contains("has no column named")) return new TsqlError(207, "Invalid column name '" + after("named") + "'.");
            if (m.Contains("syntax error")) return new TsqlError(102, "Incorrect syntax: " + m + ".", 15);
            return new TsqlError(50000, m);
        }

        public void Exec(string sql, params object[] binds)
        {
            Query(sql, binds, null);
        }

        // Runs one SQLite statement; onStart sees it prepared, and each row is handed to onRow with the statement (for column names and types).
        public int Query(string sql, IList<object> binds, Action<sqlite3_stmt, object[]> onRow, Action<sqlite3_stmt> onStart = null)
        {
            sqlite3_stmt st;
            Check(raw.sqlite3_prepare_v2(Db, sql, out st));
            try
            {
                if (onStart != null) onStart(st);
                for (int k = 0; k < binds.Count; k++)
                {
                    var v = binds[k];
                    if (v == null) raw.sqlite3_bind_null(st, k + 1);
                    else if (v is long) raw.sqlite3_bind_int64(st, k + 1, (long)v);
                    else if (v is double) raw.sqlite3_bind_double(st, k + 1, (double)v);
                    else if (v is byte[]) raw.sqlite3_bind_blob(st, k + 1, (byte[])v);
                    else raw.sqlite3_bind_text(st, k + 1, (string)v);
                }
                int rows = 0, rc;
                while ((rc = raw.sqlite3_step(st)) == raw.SQLITE_ROW)
                {
                    rows++;
                    if (onRow == null) continue;
                    var vals = new object[raw.sqlite3_column_count(st)];
                    for (int c = 0; c < vals.Length; c++)
                    {
                        switch (raw.sqlite3_column_type(st, c))
                        {
                            case raw.SQLITE_INTEGER: vals[c] = raw.sqlite3_column_int64(st, c); break;
                            case raw.SQLITE_FLOAT: vals[c] = raw.sqlite3_column_double(st, c); break;
                            case raw.SQLITE_TEXT: vals[c] = raw.sqlite3_column_text(st, c).utf8_to_string(); break;
                            case raw.SQLITE_BLOB: vals[c] = raw.sqlite3_column_blob(st, c).ToArray(); break;
                        }
                    }
                    onRow(st, vals);
                }
                Check(rc);
                return rows;
            }
            finally { raw.sqlite3_finalize(st); }
        }

        public object Scalar(string sql, IList<object> binds)
        {
            object r = null;
            Query(sql, binds, (st, v) => { if (r == null) r = v[0]; });
            return r;
        }

        public bool TableExists(string name)
        {
            return Scalar("SELECT 1 FROM sqlite_master WHERE type='table' AND name = ?1 COLLATE NOCASE AND name <> '__procedures'", new object[] { name }) != null;
        }

        public Dictionary<string, SqlType> Columns(string table)
        {
            var cols = new Dictionary<string, SqlType>(StringComparer.OrdinalIgnoreCase);
            // An IDENTITY column is SQLite's INTEGER PRIMARY KEY.
            Query("SELECT name, type, pk FROM pragma_table_info(?1)", new object[] { table },
                (st, v) => cols[(string)v[0]] = (string)v[1] == "INTEGER" && (long)v[2] == 1 ? new SqlType("identity") : SqlType.Parse((string)v[1]));
            return cols;
        }

        // Fills the catalog tables behind OBJECT_ID and INFORMATION_SCHEMA.TABLES.
        public void RefreshCatalog()
        {
            Exec("DELETE FROM temp.sys_objects");
            // Only user tables and procedures are listed, while SQL Server's sys.objects also
            // holds views, constraints and other objects.
            Exec("INSERT INTO temp.sys_objects SELECT name, rowid, 'U', 'USER_TABLE', 1 FROM main.sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite%' AND name <> '__procedures'");
            Exec("INSERT INTO temp.sys_objects SELECT name, rowid + 1000000, 'P', 'SQL_STORED_PROCEDURE', 1 FROM main.__procedures");
            Exec("DELETE FROM temp.information_schema_tables");
            Exec("INSERT INTO temp.information_schema_tables SELECT ?1, 'dbo', name, 'BASE TABLE' FROM temp.sys_objects WHERE type = 'U'", Name);
        }

        public ProcDef GetProc(string name)
        {
            ProcDef d;
            if (procs.TryGetValue(name, out d)) return d;
            var text = Scalar("SELECT definition FROM __procedures WHERE name = ?1", new object[] { name }) as string;
            if (text == null) return null;
            d = ((CreateProc)new Parser(text).Batch()[0]).Def;
            procs[name] = d;
            return d;
        }

        public void SaveProc(ProcDef def)
        {
            bool exists = Scalar("SELECT 1 FROM __procedures WHERE name = ?1", new object[] { def.Name }) != null;
            if (exists || TableExists(def.Name)) throw new TsqlError(2714, "There is already an object named '" + def.Name + "' in the database.");
            Exec("INSERT INTO __procedures(name, definition) VALUES (?1, ?2)", def.Name, def.Text);
            procs.Remove(def.Name);
        }

        public bool DropProc(string name)
        {
            procs.Remove(name);
            Exec("DELETE FROM __procedures WHERE name = ?1", name);
            return raw.sqlite3_changes(Db) > 0;
        }
    }
}
