// Stands in for ADOX (Microsoft ADO Ext. for DDL and Security, COM interop): the catalog, table,
// column, index and key objects. Appending a table to the catalog creates it, with its keys and
// indexes, in the SQLite file of the catalog's ADODB connection.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using SQLitePCL;

namespace ADOX
{
    /// <summary>
    /// Only four of ADOX's data types exist here, with ADOX's own numbers; any other DataTypeEnum
    /// value that reaches SqlType throws NotSupportedException.
    /// </summary>
    public enum DataTypeEnum { adInteger = 3, adDate = 7, adBoolean = 11, adVarWChar = 202 }
    public enum KeyTypeEnum { adKeyPrimary = 1, adKeyForeign = 2, adKeyUnique = 3 }
    [Flags] public enum ColumnAttributesEnum { adColNullable = 2 }
    public enum AllowNullsEnum { adIndexNullsDisallow = 1 }

    public class Catalog
    {
        ADODB.Connection conn;

        public Catalog() { Tables = new Tables(this); }

        public Tables Tables { get; }

        public object ActiveConnection
        {
            get { return conn; }
            // Only an ADODB.Connection object can be assigned here, and a connection string fails
            // the cast, whereas ADOX also accepts a connection string.
            set { conn = (ADODB.Connection)value; }
        }

        // Creates a new database file at the connection string's Data Source and connects to it.
        public object Create(string ConnectString)
        {
            var c = new ADODB.Connection { ConnectionString = ConnectString };
            if (File.Exists(c.DataSource)) throw new InvalidOperationException("Database already exists: " + c.DataSource);
            c.OpenFile(true);
            conn = c;
            return c;
        }

        internal void Execute(string sql)
        {
            if (conn == null || conn.Db == null) throw new InvalidOperationException("The catalog has no open connection.");
            string err;
            if (raw.sqlite3_exec(conn.Db, "BEGIN;" + sql + "COMMIT;", null, null, out err) != raw.SQLITE_OK)
            {
                raw.sqlite3_exec(conn.Db, "ROLLBACK");
                throw new InvalidOperationException(err);
            }
        }
    }

    public class Tables
    {
        readonly Catalog catalog;
        internal Tables(Catalog catalog) { this.catalog = catalog; }

        /// <summary>
        /// Append is the only member of this collection, while ADOX's Tables also counts, finds,
        /// deletes and refreshes tables.
        /// </summary>
        public void Append(object Item)
        {
            var t = (Table)Item;
            catalog.Execute(t.Ddl());
            t.ParentCatalog = catalog;
        }
    }

    public class Table
    {
        public Table() { Columns = new Columns(this); }
        public string Name { get; set; }
        public Catalog ParentCatalog { get; set; }
        public Columns Columns { get; }
        public Indexes Indexes { get; } = new Indexes();
        public Keys Keys { get; } = new Keys();

        static string Q(string name) { return "\"" + name.Replace("\"", "\"\"") + "\""; }
        static string List(Columns cols) { return string.Join(", ", cols.Select(c => Q(c.Name))); }

        // CREATE TABLE with its keys, then CREATE INDEX for each index that is not the primary key.
        internal string Ddl()
        {
            var primary = Keys.Where(k => k.Type == KeyTypeEnum.adKeyPrimary).Select(k => new { k.Name, k.Columns })
                .Concat(Indexes.Where(i => i.PrimaryKey).Select(i => new { i.Name, i.Columns })).ToList();
            var pkCols = primary.Select(p => List(p.Columns)).Distinct().ToList();
            if (pkCols.Count > 1) throw new InvalidOperationException("Table " + Name + " has more than one primary key.");
            if (primary.Any(p => p.Columns.Count == 0)) throw new InvalidOperationException("A key or index of table " + Name + " has no column.");
            var notNull = new HashSet<string>(Indexes.Where(i => i.IndexNulls == AllowNullsEnum.adIndexNullsDisallow).SelectMany(i => i.Columns).Select(c => c.Name));
            var defs = new List<string>();
            bool pkInline = false;
            foreach (Column c in Columns)
            {
                string def = Q(c.Name) + " " + SqlType(c);
                if (c.AutoIncrement)
                {
                    // SQLite numbers only an INTEGER PRIMARY KEY column by itself.
                    if (c.Type != DataTypeEnum.adInteger || (pkCols.Count == 1 && pkCols[0] != Q(c.Name)))
                        throw new InvalidOperationException("Auto-number column " + c.Name + " must be the integer primary key.");
                    def += (primary.Count > 0 ? " CONSTRAINT " + Q(primary[0].Name) : "") + " PRIMARY KEY AUTOINCREMENT";
                    pkInline = true;
                }
                else if ((c.Attributes & ColumnAttributesEnum.adColNullable) == 0 || notNull.Contains(c.Name))
                    def += " NOT NULL";
                defs.Add(def);
            }
            if (!pkInline && primary.Count > 0)
                defs.Add("CONSTRAINT " + Q(primary[0].Name) + " PRIMARY KEY (" + pkCols[0] + ")");
            foreach (Key k in Keys.Where(k => k.Type == KeyTypeEnum.adKeyUnique))
                defs.Add("CONSTRAINT " + Q(k.Name) + " UNIQUE (" + List(k.Columns) + ")");
            foreach (Key k in Keys.Where(k => k.Type == KeyTypeEnum.adKeyForeign))
                defs.Add("CONSTRAINT " + Q(k.Name) + " FOREIGN KEY (" + List(k.Columns) + ") REFERENCES " + Q(k.RelatedTable)
                    + " (" + string.Join(", ", k.Columns.Select(c => Q(c.RelatedColumn))) + ")");
            string sql = "CREATE TABLE " + Q(Name) + " (" + string.Join(", ", defs) + ");";
            foreach (Index i in Indexes.Where(i => !i.PrimaryKey))
                sql += "CREATE " + (i.Unique ? "UNIQUE " : "") + "INDEX " + Q(i.Name) + " ON " + Q(Name) + " (" + List(i.Columns) + ");";
            return sql;
        }

        static string SqlType(Column c)
        {
            switch (c.Type)
            {
                case DataTypeEnum.adInteger: return "INTEGER";
                case DataTypeEnum.adDate: return "DATETIME";
                case DataTypeEnum.adBoolean: return "BIT";
                case DataTypeEnum.adVarWChar: return "NVARCHAR(" + (c.DefinedSize > 0 ? c.DefinedSize : 255) + ")";
            }
            throw new NotSupportedException("Type " + (int)c.Type + " of column " + c.Name + " is not supported.");
        }
    }

    public class Column
    {
        internal Table Table;
        Properties properties;
        public string Name { get; set; }
        public DataTypeEnum Type { get; set; }
        public int DefinedSize { get; set; }
        public ColumnAttributesEnum Attributes { get; set; }
        public string RelatedColumn { get; set; }

        // Provider properties are reached only once the table belongs to a catalog.
        public Properties Properties
        {
            get
            {
                if (Table == null || Table.ParentCatalog == null)
                    throw new InvalidOperationException("Provider properties need the table's ParentCatalog.");
                return properties ?? (properties = new Properties());
            }
        }

        internal bool AutoIncrement { get { return properties != null && Convert.ToBoolean(properties["Autoincrement"].Value); } }
    }

    public class Columns : IEnumerable<Column>
    {
        readonly Table table;
        readonly List<Column> list = new List<Column>();
        internal Columns(Table table) { this.table = table; }

        public int Count { get { return list.Count; } }

        public void Append(object Item, DataTypeEnum Type = DataTypeEnum.adVarWChar, int DefinedSize = 0)
        {
            var c = Item as Column ?? new Column { Name = (string)Item, Type = Type, DefinedSize = DefinedSize };
            if (list.Any(x => string.Equals(x.Name, c.Name, StringComparison.OrdinalIgnoreCase)))
                throw new ArgumentException("Column " + c.Name + " already exists.");
            c.Table = table;
            list.Add(c);
        }

        [IndexerName("Item")]
        public Column this[object Item]
        {
            get
            {
                if (Item is int) return list[(int)Item];
                Column c = list.FirstOrDefault(x => string.Equals(x.Name, (string)Item, StringComparison.OrdinalIgnoreCase));
                if (c == null) throw new ArgumentException("Item cannot be found in the collection: " + Item);
                return c;
            }
        }

        public IEnumerator<Column> GetEnumerator() { return list.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return list.GetEnumerator(); }
    }

    public class Property
    {
        public string Name { get; internal set; }
        public object Value { get; set; }
    }

    // The provider properties of a column; the stand-in knows Autoincrement.
    public class Properties
    {
        readonly Property autoincrement = new Property { Name = "Autoincrement", Value = false };

        [IndexerName("Item")]
        public Property this[object Item]
        {
            get
            {
                if (string.Equals(Item as string, autoincrement.Name, StringComparison.OrdinalIgnoreCase)) return autoincrement;
                throw new ArgumentException("Item cannot be found in the collection: " + Item);
            }
        }
    }

    public class Index
    {
        public Index() { Columns = new Columns(null); }
        public string Name { get; set; }
        public bool Clustered { get; set; }
        public bool PrimaryKey { get; set; }
        public bool Unique { get; set; }
        public AllowNullsEnum IndexNulls { get; set; }
        public Columns Columns { get; }
    }

    public class Indexes : List<Index>
    {
        /// <summary>
        /// Item must be an Index object and the Columns argument is ignored, while ADOX also takes
        /// an index name here with its columns.
        /// </summary>
        public void Append(object Item, object Columns = null) { Add((Index)Item); }
    }

    public class Key
    {
        public Key() { Columns = new Columns(null); }
        public string Name { get; set; }
        public KeyTypeEnum Type { get; set; }
        public string RelatedTable { get; set; }
        public Columns Columns { get; }
    }

    public class Keys : List<Key>
    {
        public void Append(object Item, KeyTypeEnum Type = KeyTypeEnum.adKeyPrimary, object Column = null, string RelatedTable = "", string RelatedColumn = "")
        {
            // Item is always cast to a string name, so appending a Key object fails the cast here,
            // though ADOX accepts one.
            var k = new Key { Name = (string)Item, Type = Type, RelatedTable = RelatedTable };
            if (Column != null && (string)Column != "")
                k.Columns.Append(new Column { Name = (string)Column, RelatedColumn = RelatedColumn });
            Add(k);
        }
    }
}
