// Stands in for Microsoft SQL Server: runs T-SQL statements and procedures, handing each query to SQLite.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using SQLitePCL;

namespace SqlServerStandIn
{
    class Variable { public SqlType T; public object V; }

    class Scope
    {
        public readonly Dictionary<string, Variable> Vars = new Dictionary<string, Variable>(StringComparer.OrdinalIgnoreCase);
        public object Identity;
        public bool InProc;
    }

    class ReturnSignal : Exception { public long Value; }

    // An argument of a procedure call, from an RPC or an EXEC statement; Value holds the output afterwards.
    class Arg { public string Name; public object Value; public bool Default, Output; public int Ordinal; public ProcParam Param; public VarRef Target; }

    // One statement on its way to SQLite: its text, the values bound to it, and the types SQL Server gives its columns.
    class Sql
    {
        public readonly StringBuilder B = new StringBuilder();
        public readonly List<object> Binds = new List<object>();
        public readonly List<KeyValuePair<string, string>> Sources = new List<KeyValuePair<string, string>>();
        public List<SqlType> Hints;
        public bool Catalog;
        public Scope Sc;
    }

    class Session
    {
        public Database Db;
        public TdsOut Out;
        public bool NoCount;
        object identity;
        long rowCount;
        const ushort CmdSelect = 0xC1, CmdInsert = 0xC3, CmdDelete = 0xC4, CmdUpdate = 0xC5;

        public void RunBatch(string text)
        {
            var stmts = new Parser(text).Batch();
            var sc = new Scope();
            try { foreach (var s in stmts) Exec(s, sc); }
            catch (ReturnSignal) { }
        }

        // An RPC: a stored procedure by name, or sp_executesql. Output values go back in RETURNVALUE tokens.
        public void Rpc(string name, List<Arg> args)
        {
            long status = Call(Database.ObjName(name), args, false);
            Out.ReturnStatus((int)status);
            foreach (var a in args.Where(a => a.Output))
                Out.ReturnValue(a.Ordinal, a.Name, a.Param.T, Conv.ToClr(a.Value, a.Param.T));
        }

        long Call(string name, List<Arg> args, bool fromScript)
        {
            List<ProcParam> prms; List<Stmt> body;
            if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
            {
                if (args.Count == 0 || args[0].Value == null) throw new TsqlError(201, "Procedure or function 'sp_executesql' expects parameter '@statement', which was not supplied.");
                body = new Parser((string)Conv.To(args[0].Value, SqlType.NVar)).Batch();
                bool decl = args.Count > 1 && (string.IsNullOrEmpty(args[1].Name) || args[1].Name.Equals("@params", StringComparison.OrdinalIgnoreCase));
                prms = decl && args[1].Value != null ? new Parser((string)args[1].Value).ParamList() : new List<ProcParam>();
                args = args.Skip(decl ? 2 : 1).ToList();
            }
            else
            {
                var def = Db.GetProc(name);
                if (def == null) throw new TsqlError(2812, fromScript ? "Could not find stored procedure '" + name + "'." : "Could not find stored procedure.");
                prms = def.Params; body = def.Body.Body;
            }
            var sc = Bind(prms, args);
            bool saved = NoCount;
            long ret = 0;
            try { foreach (var s in body) Exec(s, sc); }
            catch (ReturnSignal r) { ret = r.Value; }
            finally { NoCount = saved; }
            foreach (var a in args.Where(a => a.Output)) a.Value = sc.Vars[a.Param.Name].V;
            return ret;
        }

        // Binds arguments by name, or by position, as SQL Server does. The messages name no argument the caller sent.
        Scope Bind(List<ProcParam> prms, List<Arg> args)
        {
            var sc = new Scope { InProc = true };
            var given = new Dictionary<ProcParam, Arg>();
            int pos = 0; bool named = false;
            foreach (var a in args)
            {
                ProcParam p;
                if (!string.IsNullOrEmpty(a.Name))
                {
                    named = true;
                    p = prms.FirstOrDefault(x => x.Name.Equals(a.Name, StringComparison.OrdinalIgnoreCase));
                    if (p == null) throw new TsqlError(8145, "An argument was passed under a name that is not a parameter of the procedure.");
                }
                else
                {
                    if (named) throw new TsqlError(119, "Must pass parameter number " + (pos + 1) + " and subsequent parameters as '@name = value'.", 15);
                    if (pos >= prms.Count) throw new TsqlError(8144, "Procedure or function has too many arguments specified.");
                    p = prms[pos++];
                }
                if (a.Output && !p.Output) throw new TsqlError(8162, "An argument passed with OUTPUT is not an OUTPUT parameter of the procedure.");
                if (given.ContainsKey(p)) throw new TsqlError(8143, "Parameter '" + p.Name + "' was supplied multiple times.");
                a.Param = p; given[p] = a;
            }
            foreach (var p in prms)
            {
                Arg a; object v;
                if (given.TryGetValue(p, out a) && !a.Default) v = a.Value;
                else if (p.Default != null) v = Eval(p.Default, sc);
                else throw new TsqlError(201, "Procedure or function expects parameter '" + p.Name + "', which was not supplied.");
                sc.Vars[p.Name] = new Variable { T = p.T, V = Conv.To(v, p.T) };
            }
            return sc;
        }

        Variable Var(string name, Scope sc)
        {
            Variable v;
            if (!sc.Vars.TryGetValue(name, out v)) throw new TsqlError(137, "Must declare the scalar variable \"" + name + "\".", 15);
            return v;
        }

        void Done(Scope sc, ushort cmd, long count)
        {
            Out.Done(sc.InProc ? TdsOut.DoneInProc : TdsOut.DoneTok, (ushort)(0x01 | (NoCount ? 0 : 0x10)), cmd, count);
        }

        void Exec(Stmt s, Scope sc)
        {
            switch (s)
            {
                case Block b: foreach (var x in b.Body) Exec(x, sc); break;
                case SetVar sv:
                    var target = Var(sv.Name, sc);
                    target.V = Conv.To(Eval(sv.E, sc), target.T);
                    rowCount = 1;
                    break;
                // Only SET NOCOUNT has an effect here; any other SET option is accepted and
                // ignored, while SQL Server applies it.
                case SetOpt so: if (so.Name == "nocount") NoCount = so.On; break;
                case SelectStmt ss: Select(ss.Q, sc); break;
                case Insert ins: Insert(ins, sc); break;
                case Update up: Update(up, sc); break;
                case Delete del:
                    {
                        var t = new Sql { Sc = sc };
                        t.B.Append("DELETE FROM ").Append(TableName(del.Table, t));
                        if (del.Where != null) { t.B.Append(" WHERE "); E(del.Where, t); }
                        Dml(t, sc, CmdDelete, false);
                        break;
                    }
                case If f:
                    if (Cond(f.Cond, sc)) Exec(f.Then, sc);
                    else if (f.Else != null) Exec(f.Else, sc);
                    break;
                case Return r:
                    throw new ReturnSignal { Value = r.E == null ? 0 : (long)(Conv.To(Eval(r.E, sc), SqlType.Int) ?? 0L) };
                case ExecStr es:
                    {
                        var stmts = new Parser((string)Conv.To(Eval(es.E, sc), new SqlType("nvarchar", -1)) ?? "").Batch();
                        var dsc = new Scope { InProc = sc.InProc };
                        try { foreach (var x in stmts) Exec(x, dsc); }
                        catch (ReturnSignal) { }
                        break;
                    }
                case ExecProc ep:
                    {
                        var args = new List<Arg>();
                        foreach (var a in ep.Args)
                        {
                            var arg = new Arg { Name = a.Name, Default = a.Default, Output = a.Output, Value = a.Default ? null : Eval(a.E, sc) };
                            if (a.Output)
                            {
                                arg.Target = a.E as VarRef;
                                if (arg.Target == null) throw new TsqlError(179, "Cannot use the OUTPUT option when passing a constant to a stored procedure.", 15);
                                Var(arg.Target.Name, sc);
                            }
                            args.Add(arg);
                        }
                        // Only the last part of the procedure name is used, so schema and database
                        // qualifiers are ignored, where SQL Server resolves them.
                        long ret = Call(Database.ObjName(ep.Proc[ep.Proc.Count - 1]), args, true);
                        foreach (var a in args.Where(a => a.Output)) { var v = Var(a.Target.Name, sc); v.V = Conv.To(a.Value, v.T); }
                        if (ep.RetVar != null) Var(ep.RetVar, sc).V = ret;
                        break;
                    }
                case CreateTable ct: CreateTable(ct, sc); break;
                case Drop dr:
                    foreach (var n in dr.Names)
                    {
                        // DROP likewise keeps only the last name part, ignoring any schema or
                        // database qualifier.
                        string name = n[n.Count - 1];
                        if (dr.Proc)
                        {
                            if (!Db.DropProc(name) && !dr.IfExists) throw new TsqlError(3701, "Cannot drop the procedure '" + name + "', because it does not exist or you do not have permission.", 11);
                        }
                        else if (Db.TableExists(name)) Db.Exec("DROP TABLE " + Q(name));
                        else if (!dr.IfExists) throw new TsqlError(3701, "Cannot drop the table '" + name + "', because it does not exist or you do not have permission.", 11);
                    }
                    break;
                case CreateProc cp: Db.SaveProc(cp.Def); break;
                default: throw new TsqlError(102, "Incorrect syntax.", 15);
            }
        }

        object Eval(Expr e, Scope sc)
        {
            if (e is Lit) return ((Lit)e).V;
            if (e is VarRef) return Var(((VarRef)e).Name, sc).V;
            var t = new Sql { Sc = sc };
            t.B.Append("SELECT ");
            E(e, t);
            if (t.Catalog) Db.RefreshCatalog();
            return Db.Scalar(t.B.ToString(), t.Binds);
        }

        bool Cond(Expr e, Scope sc)
        {
            var t = new Sql { Sc = sc };
            t.B.Append("SELECT CASE WHEN ");
            E(e, t);
            t.B.Append(" THEN 1 ELSE 0 END");
            if (t.Catalog) Db.RefreshCatalog();
            return 1L.Equals(Db.Scalar(t.B.ToString(), t.Binds));
        }

        void Select(Select q, Scope sc)
        {
            bool assign = q.Items.Any(it => it.AssignVar != null);
            if (assign && q.Items.Any(it => it.AssignVar == null))
                throw new TsqlError(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.", 15);
            var t = new Sql { Sc = sc };
            Query(q, t, !assign);
            if (t.Catalog) Db.RefreshCatalog();
            if (assign)
            {
                var vars = q.Items.Select(it => Var(it.AssignVar, sc)).ToList();
                rowCount = Db.Query(t.B.ToString(), t.Binds, (st, vals) => { for (int k = 0; k < vars.Count; k++) vars[k].V = Conv.To(vals[k], vars[k].T); });
                if (!NoCount) Done(sc, CmdSelect, rowCount);
                return;
            }
            var rows = new List<object[]>();
            List<string> names = null, decls = null;
            Db.Query(t.B.ToString(), t.Binds, (st, vals) => rows.Add(vals), st =>
            {
                int n = raw.sqlite3_column_count(st);
                names = Enumerable.Range(0, n).Select(c => raw.sqlite3_column_name(st, c).utf8_to_string() ?? "").ToList();
                decls = Enumerable.Range(0, n).Select(c => raw.sqlite3_column_decltype(st, c).utf8_to_string()).ToList();
            });
            var cols = new List<Col>();
            for (int c = 0; c < names.Count; c++)
            {
                var ty = SqlType.Parse(decls[c]) ?? (t.Hints != null ? t.Hints[c] : null);
                object first = rows.Select(r => r[c]).FirstOrDefault(v => v != null);
                if (ty == null) ty = Conv.Guess(first);
                // When a stored string is longer than its column's declared length, the column is
                // reported as a max type, whereas SQL Server never returns a value longer than the
                // column's declared length.
                if (ty.IsStr && ty.Len > 0 && rows.Any(r => r[c] is string && ((string)r[c]).Length > ty.Len)) ty = new SqlType(ty.Name, -1);
                cols.Add(new Col { Name = names[c], T = ty });
            }
            Out.ColMetadata(cols);
            foreach (var r in rows) Out.Row(cols, r.Select((v, k) => Conv.ToClr(v, cols[k].T)).ToArray());
            rowCount = rows.Count;
            Done(sc, CmdSelect, rows.Count);
        }

        void Insert(Insert ins, Scope sc)
        {
            string table = ins.Table[ins.Table.Count - 1];
            var cols = Db.Columns(table);
            if (cols.Count == 0) throw new TsqlError(208, "Invalid object name '" + table + "'.");
            var names = ins.Cols ?? cols.Where(c => c.Value.Name != "identity").Select(c => c.Key).ToList();
            foreach (var n in names) if (!cols.ContainsKey(n)) throw new TsqlError(207, "Invalid column name '" + n + "'.");
            var t = new Sql { Sc = sc };
            t.B.Append("INSERT INTO ").Append(Q(table));
            if (names.Count > 0) t.B.Append(" (").Append(string.Join(", ", names.Select(Q))).Append(")");
            t.B.Append(" VALUES ");
            for (int r = 0; r < ins.Rows.Count; r++)
            {
                var row = ins.Rows[r];
                if (row.Count != names.Count)
                    throw new TsqlError(row.Count < names.Count ? 109 : 110, row.Count < names.Count
                        ? "There are more columns in the INSERT statement than values specified in the VALUES clause. The number of values in the VALUES clause must match the number of columns specified in the INSERT statement."
                        : "There are fewer columns in the INSERT statement than values specified in the VALUES clause. The number of values in the VALUES clause must match the number of columns specified in the INSERT statement.", 15);
                t.B.Append(r > 0 ? ", (" : "(");
                for (int k = 0; k < row.Count; k++) { if (k > 0) t.B.Append(", "); Assigned(row[k], cols[names[k]], t); }
                t.B.Append(")");
            }
            Dml(t, sc, CmdInsert, cols.Values.Any(c => c.Name == "identity"));
        }

        void Update(Update up, Scope sc)
        {
            string table = up.Table[up.Table.Count - 1];
            var cols = Db.Columns(table);
            if (cols.Count == 0) throw new TsqlError(208, "Invalid object name '" + table + "'.");
            var t = new Sql { Sc = sc };
            t.Sources.Add(new KeyValuePair<string, string>(table, table));
            t.B.Append("UPDATE ").Append(Q(table)).Append(" SET ");
            for (int k = 0; k < up.Sets.Count; k++)
            {
                SqlType ct;
                if (!cols.TryGetValue(up.Sets[k].Key, out ct)) throw new TsqlError(207, "Invalid column name '" + up.Sets[k].Key + "'.");
                if (k > 0) t.B.Append(", ");
                t.B.Append(Q(up.Sets[k].Key)).Append(" = ");
                Assigned(up.Sets[k].Value, ct, t);
            }
            if (up.Where != null) { t.B.Append(" WHERE "); E(up.Where, t); }
            Dml(t, sc, CmdUpdate, false);
        }

        // A value stored in a column converts to the column's type, as SQL Server converts it.
        void Assigned(Expr e, SqlType col, Sql t)
        {
            if (col.Name == "identity") { E(e, t); return; }
            t.B.Append("tsql_cast(");
            E(e, t);
            t.B.Append(", '").Append(col).Append("')");
        }

        void Dml(Sql t, Scope sc, ushort cmd, bool hasIdentity)
        {
            if (t.Catalog) Db.RefreshCatalog();
            Db.Exec(t.B.ToString(), t.Binds.ToArray());
            rowCount = raw.sqlite3_changes(Db.Db);
            if (hasIdentity && rowCount > 0) sc.Identity = identity = raw.sqlite3_last_insert_rowid(Db.Db);
            Done(sc, cmd, rowCount);
        }

        void CreateTable(CreateTable ct, Scope sc)
        {
            string name = ct.Table[ct.Table.Count - 1];
            if (Db.TableExists(name) || Db.GetProc(name) != null) throw new TsqlError(2714, "There is already an object named '" + name + "' in the database.");
            var idCol = ct.Cols.FirstOrDefault(c => c.Identity);
            var t = new Sql { Sc = new Scope() };
            t.B.Append("CREATE TABLE ").Append(Q(name)).Append(" (");
            for (int k = 0; k < ct.Cols.Count; k++)
            {
                var c = ct.Cols[k];
                if (k > 0) t.B.Append(", ");
                t.B.Append(Q(c.Name)).Append(' ');
                // The identity column becomes SQLite's INTEGER PRIMARY KEY AUTOINCREMENT, so it is
                // always the table's key and any other declared primary key turns into a UNIQUE
                // constraint, whereas SQL Server lets an identity column be an ordinary column.
                if (c == idCol) { t.B.Append("INTEGER PRIMARY KEY AUTOINCREMENT"); continue; }
                t.B.Append(c.T);
                // SQLite's NOCASE folds only ASCII letters, so non-ASCII letters still compare
                // case-sensitively, unlike SQL Server's case-insensitive collations.
                if (c.T.IsStr) t.B.Append(" COLLATE NOCASE");
                if (c.NotNull || c.Pk) t.B.Append(" NOT NULL");
                if (c.Default != null) { t.B.Append(" DEFAULT ("); E(c.Default, t); t.B.Append(")"); }
                if (c.Pk) t.B.Append(idCol == null ? " PRIMARY KEY" : " UNIQUE");
                if (c.Unique) t.B.Append(" UNIQUE");
            }
            if (ct.Pk != null && !(idCol != null && ct.Pk.Count == 1 && ct.Pk[0].Equals(idCol.Name, StringComparison.OrdinalIgnoreCase)))
                t.B.Append(idCol == null ? ", PRIMARY KEY (" : ", UNIQUE (").Append(string.Join(", ", ct.Pk.Select(Q))).Append(")");
            foreach (var u in ct.Uniques) t.B.Append(", UNIQUE (").Append(string.Join(", ", u.Select(Q))).Append(")");
            t.B.Append(")");
            if (t.Binds.Count > 0) throw new TsqlError(128, "Variables are not allowed in the CREATE TABLE statement.", 15);
            Db.Exec(t.B.ToString());
        }

        // ---- translation to SQLite ----
        // Backticks: SQLite would read an unknown "name" as a string.
        static string Q(string n) { return "`" + n.Replace("`", "``") + "`"; }

        string TableName(List<string> parts, Sql t)
        {
            string last = parts[parts.Count - 1].ToLowerInvariant(), schema = parts.Count > 1 ? parts[parts.Count - 2].ToLowerInvariant() : "";
            if (schema == "information_schema" && last == "tables") { t.Catalog = true; return "temp.information_schema_tables"; }
            // Apart from INFORMATION_SCHEMA.TABLES, the schema part is dropped, so dbo.T and
            // another schema's T name one and the same table, whereas SQL Server keeps schemas
            // apart.
            return Q(parts[parts.Count - 1]);
        }

        void Query(Select q, Sql t, bool result)
        {
            var b = t.B;
            foreach (var s in q.From.Where(s => s.Table != null))
                t.Sources.Add(new KeyValuePair<string, string>(s.Alias ?? s.Table[s.Table.Count - 1], s.Table[s.Table.Count - 1]));
            b.Append("SELECT ");
            if (q.Distinct) b.Append("DISTINCT ");
            bool star = q.Items.Any(it => it.E is ColRef && ((ColRef)it.E).Parts.Last() == "*");
            if (result && !star) t.Hints = new List<SqlType>();
            for (int k = 0; k < q.Items.Count; k++)
            {
                var it = q.Items[k];
                if (k > 0) b.Append(", ");
                E(it.E, t);
                bool col = it.E is ColRef;
                if (it.Alias != null || (result && !col)) b.Append(" AS ").Append(Q(it.Alias ?? ""));
                if (t.Hints != null && result) t.Hints.Add(col ? null : Infer(it.E, t));
            }
            var hints = t.Hints;
            t.Hints = null;
            foreach (var s in q.From)
            {
                b.Append(s.Join == null ? " FROM " : s.Join == "," ? ", " : " " + s.Join + " ");
                if (s.Sub != null) { b.Append("("); Query(s.Sub, t, false); b.Append(")"); }
                else b.Append(TableName(s.Table, t));
                if (s.Alias != null) b.Append(" AS ").Append(Q(s.Alias));
                else if (s.Table != null && s.Table.Count > 1) b.Append(" AS ").Append(Q(s.Table[s.Table.Count - 1]));
                if (s.On != null) { b.Append(" ON "); E(s.On, t); }
            }
            if (q.Where != null) { b.Append(" WHERE "); E(q.Where, t); }
            for (int k = 0; k < q.OrderBy.Count; k++) { b.Append(k == 0 ? " ORDER BY " : ", "); E(q.OrderBy[k].Key, t); if (q.OrderBy[k].Value) b.Append(" DESC"); }
            t.Hints = hints;
        }

        void Bind(Sql t, object v) { t.Binds.Add(v); t.B.Append('?').Append(t.Binds.Count); }

        void E(Expr e, Sql t)
        {
            var b = t.B;
            switch (e)
            {
                case Lit l:
                    if (l.V == null) b.Append("NULL");
                    else if (l.V is string) b.Append('\'').Append(((string)l.V).Replace("'", "''")).Append('\'');
                    else b.Append(Convert.ToString(l.V, CultureInfo.InvariantCulture) + (l.V is double && !((double)l.V).ToString("R", CultureInfo.InvariantCulture).Contains(".") ? ".0" : ""));
                    break;
                case VarRef v: Bind(t, Var(v.Name, t.Sc).V); break;
                // Only @@IDENTITY and @@ROWCOUNT have values here; any other system variable, such
                // as @@ERROR or @@VERSION, raises error 137, where SQL Server returns its value.
                case SysVar sv:
                    if (sv.Name == "@@identity") Bind(t, identity);
                    else if (sv.Name == "@@rowcount") Bind(t, rowCount);
                    else throw new TsqlError(137, "Must declare the scalar variable \"" + sv.Name + "\".", 15);
                    break;
                case ColRef c:
                    var parts = c.Parts;
                    if (parts.Count > 1) b.Append(parts[parts.Count - 2] == "" ? "" : Q(parts[parts.Count - 2]) + ".");
                    b.Append(parts.Last() == "*" ? "*" : Q(parts.Last()));
                    break;
                case Func f: Function(f, t); break;
                case CastE ce:
                    b.Append("tsql_cast("); E(ce.E, t); b.Append(", '").Append(ce.T).Append("')");
                    break;
                case Unary u: b.Append(u.Op == "NOT" ? "(NOT " : "(" + u.Op); E(u.E, t); b.Append(")"); break;
                case Binary bi:
                    if (bi.Op == "+")
                    {
                        SqlType lt = Infer(bi.L, t), rt = Infer(bi.R, t);
                        if (lt != null && rt != null && lt.IsStr && rt.IsStr) { b.Append("("); E(bi.L, t); b.Append(" || "); E(bi.R, t); b.Append(")"); break; }
                        if ((lt != null && !lt.IsStr) || (rt != null && !rt.IsStr)) { b.Append("("); E(bi.L, t); b.Append(" + "); E(bi.R, t); b.Append(")"); break; }
                        b.Append("tsql_add("); E(bi.L, t); b.Append(", "); E(bi.R, t); b.Append(")");
                        break;
                    }
                    b.Append("("); E(bi.L, t); b.Append(" ").Append(bi.Op).Append(" "); E(bi.R, t);
                    // Every comparison is forced to NOCASE, so values that SQL Server would
                    // compare under a case-sensitive collation compare case-insensitively here.
                    if (bi.Op == "=" || bi.Op == "<>" || bi.Op == "<" || bi.Op == ">" || bi.Op == "<=" || bi.Op == ">=") b.Append(" COLLATE NOCASE");
                    if (bi.Esc != null) { b.Append(" ESCAPE "); E(bi.Esc, t); }
                    b.Append(")");
                    break;
                case Between bt:
                    b.Append("("); E(bt.E, t); b.Append(bt.Not ? " NOT BETWEEN " : " BETWEEN "); E(bt.Lo, t); b.Append(" AND "); E(bt.Hi, t); b.Append(")");
                    break;
                case InE ie:
                    b.Append("("); E(ie.E, t); b.Append(ie.Not ? " NOT IN (" : " IN (");
                    if (ie.Sub != null) Query(ie.Sub, t, false);
                    else for (int k = 0; k < ie.List.Count; k++) { if (k > 0) b.Append(", "); E(ie.List[k], t); }
                    b.Append("))");
                    break;
                case IsNullE n: b.Append("("); E(n.E, t); b.Append(n.Not ? " IS NOT NULL)" : " IS NULL)"); break;
                case Exists ex: b.Append("EXISTS ("); Query(ex.Sub, t, false); b.Append(")"); break;
                case SubQ sq: b.Append("("); Query(sq.Sub, t, false); b.Append(")"); break;
                case CaseE cs:
                    b.Append("CASE");
                    if (cs.Operand != null) { b.Append(" "); E(cs.Operand, t); }
                    foreach (var w in cs.Whens) { b.Append(" WHEN "); E(w[0], t); b.Append(" THEN "); E(w[1], t); }
                    if (cs.Else != null) { b.Append(" ELSE "); E(cs.Else, t); }
                    b.Append(" END");
                    break;
            }
        }

        void Function(Func f, Sql t)
        {
            var b = t.B;
            switch (f.Name)
            {
                case "count": case "sum": case "min": case "max": case "avg":
                    b.Append(f.Name).Append("(");
                    if (f.Star) b.Append("*");
                    else { if (f.Distinct) b.Append("DISTINCT "); Args(f, t, 1); }
                    b.Append(")");
                    return;
                case "isnull": b.Append("ifnull("); Args(f, t, 2); b.Append(")"); return;
                case "getdate": Args(f, t, 0); b.Append("strftime('%Y-%m-%d %H:%M:%f', 'now', 'localtime')"); return;
                case "scope_identity": Args(f, t, 0); Bind(t, t.Sc.Identity); return;
                case "object_id":
                    t.Catalog = true;
                    b.Append("(SELECT object_id FROM temp.sys_objects WHERE name = tsql_objname(");
                    E(f.Args[0], t);
                    b.Append(")");
                    if (f.Args.Count > 1) { b.Append(" AND type = tsql_objname("); E(f.Args[1], t); b.Append(")"); }
                    b.Append(")");
                    return;
                // Built-ins other than the five aggregates, ISNULL, GETDATE, SCOPE_IDENTITY and
                // OBJECT_ID raise error 195 here, though SQL Server recognizes many more.
                default: throw new TsqlError(195, "'" + f.Name + "' is not a recognized built-in function name.", 15);
            }
        }

        void Args(Func f, Sql t, int count)
        {
            if (f.Args.Count != count) throw new TsqlError(174, "The " + f.Name + " function requires " + count + " argument(s).", 15);
            for (int k = 0; k < f.Args.Count; k++) { if (k > 0) t.B.Append(", "); E(f.Args[k], t); }
        }

        // The type SQL Server gives an expression, where it can be told before the query runs.
        SqlType Infer(Expr e, Sql t)
        {
            switch (e)
            {
                case Lit l:
                    if (l.V is string) return new SqlType(l.N ? "nvarchar" : "varchar", Math.Max(1, ((string)l.V).Length));
                    return l.V == null ? null : Conv.Guess(l.V);
                case VarRef v: return Var(v.Name, t.Sc).T;
                case SysVar sv: return sv.Name == "@@identity" ? SqlType.Numeric : SqlType.Int;
                case ColRef c:
                    {
                        string col = c.Parts.Last(), tab = c.Parts.Count > 1 ? c.Parts[c.Parts.Count - 2] : null;
                        foreach (var s in t.Sources)
                        {
                            if (tab != null && !s.Key.Equals(tab, StringComparison.OrdinalIgnoreCase)) continue;
                            SqlType ct;
                            if (Db.Columns(s.Value).TryGetValue(col, out ct)) return ct.Name == "identity" ? SqlType.Int : ct;
                        }
                        return null;
                    }
                case CastE ce: return ce.T;
                case Unary u: return u.Op == "NOT" ? null : Infer(u.E, t);
                case Binary bi:
                    {
                        if (!"+-*/%&|".Contains(bi.Op)) return null;
                        SqlType l = Infer(bi.L, t), r = Infer(bi.R, t);
                        if (l != null && r != null && l.IsStr && r.IsStr) return new SqlType(l.IsUnicode || r.IsUnicode ? "nvarchar" : "varchar", l.Len < 0 || r.Len < 0 ? -1 : l.Len + r.Len);
                        if (l != null && r != null && (l.Name == "float" || r.Name == "float")) return SqlType.Float;
                        return l != null && !l.IsStr ? (l.Name == "bit" || l.Name == "tinyint" || l.Name == "smallint" ? SqlType.Int : l) : r;
                    }
                case CaseE cs: return cs.Whens.Select(w => Infer(w[1], t)).FirstOrDefault(x => x != null) ?? (cs.Else == null ? null : Infer(cs.Else, t));
                case SubQ sq: return sq.Sub.Items.Count == 1 && !(sq.Sub.Items[0].E is ColRef) ? Infer(sq.Sub.Items[0].E, t) : null;
                case Func f:
                    switch (f.Name)
                    {
                        case "count": case "object_id": return SqlType.Int;
                        case "getdate": return SqlType.DateTime;
                        case "scope_identity": return SqlType.Numeric;
                        case "isnull": return f.Args.Select(a => Infer(a, t)).FirstOrDefault(x => x != null);
                        default: return f.Args.Count > 0 ? Infer(f.Args[0], t) : null;
                    }
            }
            return null;
        }
    }
}
