// Stands in for Microsoft SQL Server: reads the T-SQL that reaches it into statements.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace SqlServerStandIn
{
    enum TK { Ident, QIdent, Var, Num, Str, Op, End }

    class Tok
    {
        public TK K; public string S; public bool N; public int Pos;
    }

    class SqlType
    {
        public string Name; public int Len;   // Len -1 = max
        public SqlType(string n, int l = 0) { Name = n; Len = l; }
        public bool IsStr { get { return Name.Contains("char") || Name.EndsWith("text"); } }
        public bool IsUnicode { get { return Name[0] == 'n'; } }
        public override string ToString() { return Len == 0 ? Name : Name + "(" + (Len < 0 ? "max" : Len.ToString()) + ")"; }
        public static readonly SqlType Int = new SqlType("int"), Float = new SqlType("float"), DateTime = new SqlType("datetime"),
            Numeric = new SqlType("numeric"), NVar = new SqlType("nvarchar", 4000);

        // Reads a declared type such as "varchar(50)", "INTEGER" or "nvarchar(max)".
        public static SqlType Parse(string decl)
        {
            if (string.IsNullOrEmpty(decl)) return null;
            decl = decl.Trim().ToLowerInvariant();
            int p = decl.IndexOf('(');
            string n = (p < 0 ? decl : decl.Substring(0, p)).Trim();
            int len = 0;
            if (p >= 0)
            {
                string a = decl.Substring(p + 1).TrimEnd(')', ' ').Split(',')[0].Trim();
                len = a == "max" ? -1 : int.Parse(a, CultureInfo.InvariantCulture);
            }
            return Make(n, len);
        }

        public static SqlType Make(string n, int len)
        {
            switch (n)
            {
                // Only these type names are known here; others such as decimal, money, date or
                // uniqueidentifier give null, so Type throws error 2715, whereas SQL Server
                // accepts them. This stub also folds smalldatetime into datetime and real into
                // float, while SQL Server keeps them as distinct types.
                case "integer": return new SqlType("int");
                case "int": case "tinyint": case "smallint": case "bigint": case "bit": case "datetime": case "float":
                case "text": case "ntext": return new SqlType(n);
                case "smalldatetime": return new SqlType("datetime");
                case "real": return new SqlType("float");
                case "varchar": case "nvarchar": case "char": case "nchar": return new SqlType(n, len);
                case "sysname": return new SqlType("nvarchar", 128);
                case "numeric": return SqlType.Numeric;   // only for SCOPE_IDENTITY() and @@IDENTITY
                default: return null;
            }
        }
    }

    class TsqlError : Exception
    {
        public int Number, Class, State;
        public TsqlError(int number, string msg, int cls = 16, int state = 1) : base(msg) { Number = number; Class = cls; State = state; }
    }

    // ---- expressions ----
    abstract class Expr { }
    class Lit : Expr { public object V; public bool N; }
    class VarRef : Expr { public string Name; }             // "@x" as written
    class SysVar : Expr { public string Name; }             // "@@identity", lower case
    class ColRef : Expr { public List<string> Parts; }      // last part may be "*"
    class Func : Expr { public string Name; public List<Expr> Args = new List<Expr>(); public bool Star, Distinct; }
    class CastE : Expr { public Expr E; public SqlType T; }
    class Unary : Expr { public string Op; public Expr E; }
    class Binary : Expr { public string Op; public Expr L, R, Esc; }
    class Between : Expr { public Expr E, Lo, Hi; public bool Not; }
    class InE : Expr { public Expr E; public List<Expr> List; public Select Sub; public bool Not; }
    class IsNullE : Expr { public Expr E; public bool Not; }
    class Exists : Expr { public Select Sub; }
    class SubQ : Expr { public Select Sub; }
    class CaseE : Expr { public Expr Operand, Else; public List<Expr[]> Whens = new List<Expr[]>(); }

    class SelItem { public Expr E; public string Alias, AssignVar; }
    class Source { public string Join; public List<string> Table; public Select Sub; public string Alias; public Expr On; }
    class Select
    {
        public bool Distinct; public List<SelItem> Items = new List<SelItem>();
        public List<Source> From = new List<Source>(); public Expr Where;
        public List<KeyValuePair<Expr, bool>> OrderBy = new List<KeyValuePair<Expr, bool>>();
    }

    // ---- statements ----
    abstract class Stmt { }
    class Block : Stmt { public List<Stmt> Body = new List<Stmt>(); }
    class SetVar : Stmt { public string Name; public Expr E; }
    class SetOpt : Stmt { public string Name; public bool On; }
    class SelectStmt : Stmt { public Select Q; }
    class Insert : Stmt { public List<string> Table; public List<string> Cols; public List<List<Expr>> Rows; }
    class Update : Stmt { public List<string> Table; public List<KeyValuePair<string, Expr>> Sets = new List<KeyValuePair<string, Expr>>(); public Expr Where; }
    class Delete : Stmt { public List<string> Table; public Expr Where; }
    class If : Stmt { public Expr Cond; public Stmt Then, Else; }
    class Return : Stmt { public Expr E; }
    class ExecStr : Stmt { public Expr E; }
    class ExecArg { public string Name; public Expr E; public bool Default, Output; }
    class ExecProc : Stmt { public string RetVar; public List<string> Proc; public List<ExecArg> Args = new List<ExecArg>(); }
    class ColDef { public string Name; public SqlType T; public bool NotNull, Identity, Pk, Unique; public Expr Default; }
    class CreateTable : Stmt { public List<string> Table; public List<ColDef> Cols = new List<ColDef>(); public List<string> Pk; public List<List<string>> Uniques = new List<List<string>>(); }
    class Drop : Stmt { public bool Proc, IfExists; public List<List<string>> Names = new List<List<string>>(); }
    class CreateProc : Stmt { public ProcDef Def; }

    class ProcParam { public string Name; public SqlType T; public Expr Default; public bool Output; }
    class ProcDef { public string Name, Text; public List<ProcParam> Params = new List<ProcParam>(); public Block Body; }

    class Parser
    {
        static readonly HashSet<string> Reserved = new HashSet<string>(StringComparer.OrdinalIgnoreCase) {
            "select","from","where","group","order","having","union","insert","update","delete","set","if","else","begin","end",
            "return","declare","exec","execute","create","drop","alter","print","truncate","while","join","inner","left","right",
            "outer","cross","full","on","and","or","not","as","with","into","values","top","distinct","by","is","null","like","in",
            "between","exists","case","when","then","use","go","option","for","asc","desc","default","collate","escape","proc",
            "procedure","table","commit","rollback","tran","transaction","raiserror","primary","key","references","constraint",
            "identity","unique","check","foreign","output" };

        readonly List<Tok> t = new List<Tok>();
        readonly string src;
        int i;

        public Parser(string text) { src = text; Lex(); }

        void Lex()
        {
            int p = 0, n = src.Length;
            while (true)
            {
                while (p < n)
                {
                    char c = src[p];
                    if (char.IsWhiteSpace(c)) p++;
                    else if (c == '-' && p + 1 < n && src[p + 1] == '-') { while (p < n && src[p] != '\n') p++; }
                    else if (c == '/' && p + 1 < n && src[p + 1] == '*')
                    {
                        int e = src.IndexOf("*/", p + 2, StringComparison.Ordinal);
                        if (e < 0) throw new TsqlError(113, "Missing end comment mark '*/'.", 15);
                        p = e + 2;
                    }
                    else break;
                }
                var tk = new Tok { Pos = p };
                t.Add(tk);
                if (p >= n) { tk.K = TK.End; tk.S = ""; return; }
                char ch = src[p];
                if (ch == '\'' || ((ch == 'N' || ch == 'n') && p + 1 < n && src[p + 1] == '\''))
                {
                    if (ch != '\'') { tk.N = true; p++; }
                    var sb = new StringBuilder(); p++;
                    while (true)
                    {
                        if (p >= n) throw new TsqlError(105, "Unclosed quotation mark after the character string '" + sb + "'.", 15);
                        if (src[p] == '\'') { if (p + 1 < n && src[p + 1] == '\'') { sb.Append('\''); p += 2; continue; } p++; break; }
                        sb.Append(src[p++]);
                    }
                    tk.K = TK.Str; tk.S = sb.ToString();
                }
                else if (ch == '[' || ch == '"')
                {
                    char close = ch == '[' ? ']' : '"';
                    var sb = new StringBuilder(); p++;
                    while (true)
                    {
                        if (p >= n) throw new TsqlError(105, "Unclosed quotation mark after the character string '" + sb + "'.", 15);
                        if (src[p] == close) { if (p + 1 < n && src[p + 1] == close) { sb.Append(close); p += 2; continue; } p++; break; }
                        sb.Append(src[p++]);
                    }
                    tk.K = TK.QIdent; tk.S = sb.ToString();
                }
                else if (char.IsDigit(ch) || (ch == '.' && p + 1 < n && char.IsDigit(src[p + 1])))
                {
                    int s = p;
                    while (p < n && (char.IsDigit(src[p]) || src[p] == '.')) p++;
                    if (p < n && (src[p] == 'e' || src[p] == 'E')) { p++; if (p < n && (src[p] == '+' || src[p] == '-')) p++; while (p < n && char.IsDigit(src[p])) p++; }
                    tk.K = TK.Num; tk.S = src.Substring(s, p - s);
                }
                else if (char.IsLetter(ch) || ch == '_' || ch == '@' || ch == '#')
                {
                    int s = p; p++;
                    while (p < n && (char.IsLetterOrDigit(src[p]) || src[p] == '_' || src[p] == '@' || src[p] == '#' || src[p] == '$')) p++;
                    tk.S = src.Substring(s, p - s);
                    tk.K = ch == '@' ? TK.Var : TK.Ident;
                }
                else
                {
                    string two = p + 1 < n ? src.Substring(p, 2) : "";
                    if (two == "<>" || two == "!=" || two == ">=" || two == "<=" || two == "!<" || two == "!>") { tk.S = two; p += 2; }
                    else { tk.S = ch.ToString(); p++; }
                    tk.K = TK.Op;
                }
            }
        }

        // ---- token helpers ----
        Tok Cur { get { return t[i]; } }
        Tok Peek(int k = 1) { return t[Math.Min(i + k, t.Count - 1)]; }
        bool IsKw(string kw, int k = 0) { var x = Peek(k); return x.K == TK.Ident && string.Equals(x.S, kw, StringComparison.OrdinalIgnoreCase); }
        bool IsOp(string op, int k = 0) { var x = Peek(k); return x.K == TK.Op && x.S == op; }
        bool AcceptKw(string kw) { if (IsKw(kw)) { i++; return true; } return false; }
        bool AcceptOp(string op) { if (IsOp(op)) { i++; return true; } return false; }
        TsqlError Syntax() { return new TsqlError(102, "Incorrect syntax near '" + (Cur.K == TK.End ? Peek(-1).S : Cur.S) + "'.", 15); }
        void ExpectKw(string kw) { if (!AcceptKw(kw)) throw Syntax(); }
        void ExpectOp(string op) { if (!AcceptOp(op)) throw Syntax(); }

        string Name()
        {
            if (Cur.K == TK.QIdent || (Cur.K == TK.Ident && !Reserved.Contains(Cur.S))) return t[i++].S;
            throw Syntax();
        }

        // [db.][schema.]name
        List<string> MultiName()
        {
            var parts = new List<string> { Name() };
            while (IsOp(".")) { i++; parts.Add(IsOp(".") ? "" : Name()); }
            return parts;
        }

        string VarName() { if (Cur.K != TK.Var || Cur.S.StartsWith("@@")) throw Syntax(); return t[i++].S; }

        // A char type without a length is 1 long, or 30 in CAST, as in SQL Server.
        public SqlType Type(bool cast = false)
        {
            var name = Name(); int len = 0;
            if (AcceptOp("("))
            {
                if (AcceptKw("max")) len = -1;
                else if (Cur.K == TK.Num) len = int.Parse(t[i++].S, CultureInfo.InvariantCulture);
                else throw Syntax();
                if (AcceptOp(",")) { if (Cur.K != TK.Num) throw Syntax(); i++; }
                ExpectOp(")");
            }
            var ty = SqlType.Make(name.ToLowerInvariant(), len);
            // Declaring a column, parameter or variable as numeric throws 2715 in this stub, while
            // SQL Server accepts numeric there.
            if (ty == null || ty.Name == "numeric") throw new TsqlError(2715, "Column, parameter, or variable #1: Cannot find data type " + name + ".");
            if (ty.IsStr && ty.Len == 0 && !ty.Name.EndsWith("text")) ty.Len = cast ? 30 : 1;
            return ty;
        }

        // ---- batches and statements ----
        public List<Stmt> Batch()
        {
            var list = new List<Stmt>();
            while (AcceptOp(";")) { }
            if (Cur.K == TK.Ident && !Reserved.Contains(Cur.S) || Cur.K == TK.QIdent) list.Add(ExecBody());   // a batch may start with a bare procedure name
            while (true)
            {
                while (AcceptOp(";")) { }
                if (Cur.K == TK.End) return list;
                if (IsKw("create") && (IsKw("proc", 1) || IsKw("procedure", 1)))
                {
                    if (list.Count > 0) throw new TsqlError(111, "'CREATE/ALTER PROCEDURE' must be the first statement in a query batch.", 15);
                    list.Add(ProcCreate());
                    return list;
                }
                list.Add(Statement());
            }
        }

        Stmt Statement()
        {
            while (AcceptOp(";")) { }
            var c = Cur;
            if (c.K == TK.Op && c.S == "(" ) { var s = new SelectStmt { Q = Query() }; return s; }
            if (c.K != TK.Ident) throw Syntax();
            switch (c.S.ToLowerInvariant())
            {
                case "begin":
                    i++;
                    // BEGIN TRAN, BEGIN TRANSACTION and BEGIN TRY give error 102 in this stub,
                    // unlike SQL Server, which accepts them.
                    if (IsKw("tran") || IsKw("transaction") || IsKw("try")) throw Syntax();
                    var b = new Block();
                    while (true) { while (AcceptOp(";")) { } if (AcceptKw("end")) return b; if (Cur.K == TK.End) throw Syntax(); b.Body.Add(Statement()); }
                case "set":
                    {
                        i++;
                        if (Cur.K == TK.Var)
                        {
                            var n = VarName();
                            ExpectOp("=");
                            return new SetVar { Name = n, E = Expression() };
                        }
                        var opt = Name();
                        while (AcceptOp(",")) Name();
                        bool on = AcceptKw("on"); if (!on && !AcceptKw("off")) throw Syntax();
                        return new SetOpt { Name = opt.ToLowerInvariant(), On = on };
                    }
                case "select": return new SelectStmt { Q = Query() };
                case "insert":
                    {
                        i++; AcceptKw("into");
                        var ins = new Insert { Table = MultiName() };
                        if (AcceptOp("("))
                        {
                            ins.Cols = new List<string>();
                            do ins.Cols.Add(Name()); while (AcceptOp(","));
                            ExpectOp(")");
                        }
                        // Only the VALUES form is read here, so INSERT ... SELECT and INSERT ...
                        // EXEC give error 102, though SQL Server accepts both.
                        ExpectKw("values");
                        ins.Rows = new List<List<Expr>>();
                        do
                        {
                            ExpectOp("("); var row = new List<Expr>();
                            do row.Add(Expression()); while (AcceptOp(","));
                            ExpectOp(")"); ins.Rows.Add(row);
                        } while (AcceptOp(","));
                        return ins;
                    }
                case "update":
                    {
                        i++; var u = new Update { Table = MultiName() };
                        ExpectKw("set");
                        do
                        {
                            var col = MultiName();
                            ExpectOp("=");
                            u.Sets.Add(new KeyValuePair<string, Expr>(col[col.Count - 1], Expression()));
                        } while (AcceptOp(","));
                        if (AcceptKw("where")) u.Where = Expression();
                        return u;
                    }
                case "delete":
                    {
                        i++; AcceptKw("from");
                        var d = new Delete { Table = MultiName() };
                        if (AcceptKw("where")) d.Where = Expression();
                        return d;
                    }
                case "if":
                    {
                        i++; var s = new If { Cond = Expression() };
                        s.Then = Statement();
                        while (AcceptOp(";")) { }
                        if (AcceptKw("else")) s.Else = Statement();
                        return s;
                    }
                case "return":
                    {
                        i++; var r = new Return();
                        if (Cur.K == TK.Num || Cur.K == TK.Str || Cur.K == TK.Var || IsOp("(") || IsOp("-") || IsKw("null") || IsKw("case")
                            || (Cur.K == TK.Ident && !Reserved.Contains(Cur.S) && IsOp("(", 1))) r.E = Expression();
                        return r;
                    }
                case "exec": case "execute":
                    i++;
                    if (AcceptOp("("))
                    {
                        var e = Expression(); ExpectOp(")");
                        return new ExecStr { E = e };
                    }
                    return ExecBody();
                case "create":
                    i++;
                    // After CREATE, only TABLE is read here; CREATE VIEW, CREATE INDEX and other
                    // forms give error 102, unlike SQL Server.
                    if (AcceptKw("table")) return TableCreate();
                    throw Syntax();
                case "drop":
                    {
                        i++; var d = new Drop();
                        if (AcceptKw("proc") || AcceptKw("procedure")) d.Proc = true; else ExpectKw("table");
                        if (IsKw("if") && IsKw("exists", 1)) { i += 2; d.IfExists = true; }
                        do d.Names.Add(MultiName()); while (AcceptOp(","));
                        return d;
                    }
                // Statement kinds not listed above, such as DECLARE, PRINT, WHILE, ALTER or
                // TRUNCATE, give error 102 in this stub, while SQL Server runs them.
                default: throw Syntax();
            }
        }

        Stmt ExecBody()
        {
            var x = new ExecProc();
            if (Cur.K == TK.Var && IsOp("=", 1)) { x.RetVar = VarName(); i++; }
            x.Proc = MultiName();
            if (Cur.K == TK.End || IsOp(";") || (Cur.K == TK.Ident && Reserved.Contains(Cur.S) && !IsKw("default") && !IsKw("null"))) return x;
            do
            {
                var a = new ExecArg();
                if (Cur.K == TK.Var && IsOp("=", 1)) { a.Name = VarName(); i++; }
                if (AcceptKw("default")) a.Default = true; else a.E = Expression();
                if (AcceptKw("output") || AcceptKw("out")) a.Output = true;
                x.Args.Add(a);
            } while (AcceptOp(","));
            return x;
        }

        Stmt TableCreate()
        {
            var ct = new CreateTable { Table = MultiName() };
            ExpectOp("(");
            do
            {
                // Only PRIMARY KEY and UNIQUE are read as table-level constraints. FOREIGN KEY and
                // CHECK start with reserved words, so Name throws error 102 on them, whereas SQL
                // Server accepts both.
                if (IsKw("constraint") || IsKw("primary") || IsKw("unique"))
                {
                    if (AcceptKw("constraint")) Name();
                    bool pk = AcceptKw("primary");
                    if (pk) ExpectKw("key"); else ExpectKw("unique");
                    if (!AcceptKw("clustered")) AcceptKw("nonclustered");
                    ExpectOp("(");
                    var cols = new List<string>();
                    do { cols.Add(Name()); if (!AcceptKw("asc")) AcceptKw("desc"); } while (AcceptOp(","));
                    ExpectOp(")");
                    SkipWithOn();
                    if (pk) ct.Pk = cols; else ct.Uniques.Add(cols);
                    continue;
                }
                var cd = new ColDef { Name = Name(), T = Type() };
                while (true)
                {
                    if (AcceptKw("null")) continue;
                    if (IsKw("not") && IsKw("null", 1)) { i += 2; cd.NotNull = true; continue; }
                    if (AcceptKw("identity"))
                    {
                        cd.Identity = true;
                        if (AcceptOp("(")) { while (!AcceptOp(")")) { if (Cur.K == TK.End) throw Syntax(); i++; } }
                        continue;
                    }
                    if (AcceptKw("constraint")) { Name(); continue; }
                    if (AcceptKw("primary")) { ExpectKw("key"); cd.Pk = true; if (!AcceptKw("clustered")) AcceptKw("nonclustered"); continue; }
                    if (AcceptKw("unique")) { cd.Unique = true; if (!AcceptKw("clustered")) AcceptKw("nonclustered"); continue; }
                    if (AcceptKw("default")) { cd.Default = Primary(); continue; }
                    if (AcceptKw("collate")) { Name(); continue; }
                    break;
                }
                ct.Cols.Add(cd);
            } while (AcceptOp(","));
            ExpectOp(")");
            SkipWithOn();
            if (AcceptKw("textimage_on")) Name();
            return ct;
        }

        // WITH (PAD_INDEX = OFF, ...) ON [PRIMARY], as generated scripts write them.
        void SkipWithOn()
        {
            if (IsKw("with") && IsOp("(", 1))
            {
                i += 2; int depth = 1;
                while (depth > 0) { if (Cur.K == TK.End) throw Syntax(); if (IsOp("(")) depth++; if (IsOp(")")) depth--; i++; }
            }
            if (AcceptKw("on")) Name();
        }

        Stmt ProcCreate()
        {
            int start = Cur.Pos;
            i += 2;
            var def = new ProcDef();
            var name = MultiName();
            def.Name = name[name.Count - 1];
            bool paren = AcceptOp("(");
            if (Cur.K == TK.Var)
            {
                do
                {
                    var p = new ProcParam { Name = VarName() };
                    AcceptKw("as");
                    p.T = Type();
                    AcceptKw("varying");
                    if (AcceptOp("=")) p.Default = Unary();
                    if (AcceptKw("output") || AcceptKw("out")) p.Output = true;
                    AcceptKw("readonly");
                    def.Params.Add(p);
                } while (AcceptOp(","));
            }
            if (paren) ExpectOp(")");
            if (AcceptKw("with")) { do Name(); while (AcceptOp(",")); }
            ExpectKw("as");
            def.Body = new Block();
            while (true) { while (AcceptOp(";")) { } if (Cur.K == TK.End) break; def.Body.Body.Add(Statement()); }
            def.Text = src.Substring(start);
            return new CreateProc { Def = def };
        }

        // ---- queries ----
        Select Query()
        {
            if (AcceptOp("(")) { var inner = Query(); ExpectOp(")"); return inner; }
            ExpectKw("select");
            var q = new Select();
            // TOP is not read here: "select top 5 *" reaches Primary on the reserved word top and
            // throws error 102, unlike SQL Server.
            if (AcceptKw("distinct")) q.Distinct = true; else AcceptKw("all");
            do
            {
                var it = new SelItem();
                if (Cur.K == TK.Var && !Cur.S.StartsWith("@@") && IsOp("=", 1)) { it.AssignVar = VarName(); i++; it.E = Expression(); }
                else if ((Cur.K == TK.Ident || Cur.K == TK.QIdent) && IsOp("=", 1) && !Reserved.Contains(Cur.S)) { it.Alias = Name(); i++; it.E = Expression(); }
                else
                {
                    it.E = IsOp("*") ? Star() : Expression();
                    if (AcceptKw("as")) it.Alias = Cur.K == TK.Str ? t[i++].S : Name();
                    else if (Cur.K == TK.QIdent || Cur.K == TK.Str || (Cur.K == TK.Ident && !Reserved.Contains(Cur.S))) it.Alias = t[i++].S;
                }
                q.Items.Add(it);
            } while (AcceptOp(","));
            if (AcceptKw("from"))
            {
                q.From.Add(TableSource(null));
                while (true)
                {
                    if (AcceptOp(",")) { q.From.Add(TableSource(",")); continue; }
                    string j = null;
                    // Only comma lists and INNER JOIN are read. LEFT, RIGHT, FULL and CROSS joins
                    // end the query at that word, which then fails as a new statement with error
                    // 102, while SQL Server accepts these joins.
                    if (AcceptKw("join")) j = "JOIN";
                    else if (AcceptKw("inner")) { ExpectKw("join"); j = "JOIN"; }
                    if (j == null) break;
                    var s = TableSource(j);
                    ExpectKw("on"); s.On = Expression();
                    q.From.Add(s);
                }
            }
            if (AcceptKw("where")) q.Where = Expression();
            // GROUP BY, HAVING and UNION are not read. Their keyword ends the query, and then
            // Statement throws error 102 on it, unlike SQL Server.
            if (IsKw("order") && IsKw("by", 1))
            {
                i += 2;
                do
                {
                    var e = Expression(); bool desc = false;
                    if (AcceptKw("desc")) desc = true; else AcceptKw("asc");
                    q.OrderBy.Add(new KeyValuePair<Expr, bool>(e, desc));
                } while (AcceptOp(","));
            }
            return q;
        }

        Expr Star() { i++; return new ColRef { Parts = new List<string> { "*" } }; }

        Source TableSource(string join)
        {
            var s = new Source { Join = join };
            if (AcceptOp("(")) { s.Sub = Query(); ExpectOp(")"); }
            else s.Table = MultiName();
            if (AcceptKw("as")) s.Alias = Name();
            else if (Cur.K == TK.QIdent || (Cur.K == TK.Ident && !Reserved.Contains(Cur.S))) s.Alias = t[i++].S;
            if (s.Sub != null && s.Alias == null) throw Syntax();
            return s;
        }

        // ---- expressions, lowest precedence first ----
        public Expr Expression()
        {
            var l = And();
            while (AcceptKw("or")) l = new Binary { Op = "OR", L = l, R = And() };
            return l;
        }

        Expr And()
        {
            var l = Not();
            while (AcceptKw("and")) l = new Binary { Op = "AND", L = l, R = Not() };
            return l;
        }

        Expr Not()
        {
            if (AcceptKw("not")) return new Unary { Op = "NOT", E = Not() };
            return Predicate();
        }

        Expr Predicate()
        {
            if (AcceptKw("exists")) { ExpectOp("("); var q = Query(); ExpectOp(")"); return new Exists { Sub = q }; }
            var l = Additive();
            if (Cur.K == TK.Op && (Cur.S == "=" || Cur.S == "<>" || Cur.S == "!=" || Cur.S == "<" || Cur.S == ">" || Cur.S == "<=" || Cur.S == ">=" || Cur.S == "!<" || Cur.S == "!>"))
            {
                var op = t[i++].S;
                return new Binary { Op = op == "!<" ? ">=" : op == "!>" ? "<=" : op == "!=" ? "<>" : op, L = l, R = Additive() };
            }
            if (AcceptKw("is"))
            {
                bool not = AcceptKw("not"); ExpectKw("null");
                return new IsNullE { E = l, Not = not };
            }
            bool neg = AcceptKw("not");
            if (AcceptKw("like"))
            {
                var b = new Binary { Op = neg ? "NOT LIKE" : "LIKE", L = l, R = Additive() };
                if (AcceptKw("escape")) b.Esc = Additive();
                return b;
            }
            if (AcceptKw("between"))
            {
                var lo = Additive(); ExpectKw("and");
                return new Between { E = l, Lo = lo, Hi = Additive(), Not = neg };
            }
            if (AcceptKw("in"))
            {
                ExpectOp("(");
                var ie = new InE { E = l, Not = neg };
                if (IsKw("select")) ie.Sub = Query();
                else { ie.List = new List<Expr>(); do ie.List.Add(Expression()); while (AcceptOp(",")); }
                ExpectOp(")");
                return ie;
            }
            if (neg) throw Syntax();
            return l;
        }

        Expr Additive()
        {
            var l = Multiplicative();
            while (Cur.K == TK.Op && (Cur.S == "+" || Cur.S == "-" || Cur.S == "&" || Cur.S == "|"))
                l = new Binary { Op = t[i++].S, L = l, R = Multiplicative() };
            return l;
        }

        Expr Multiplicative()
        {
            var l = Unary();
            while (Cur.K == TK.Op && (Cur.S == "*" || Cur.S == "/" || Cur.S == "%"))
                l = new Binary { Op = t[i++].S, L = l, R = Unary() };
            return l;
        }

        Expr Unary()
        {
            if (Cur.K == TK.Op && (Cur.S == "-" || Cur.S == "+" || Cur.S == "~"))
            {
                var op = t[i++].S; var e = Unary();
                var lit = e as Lit;
                if (op == "-" && lit != null && lit.V is long) return new Lit { V = -(long)lit.V };
                if (op == "-" && lit != null && lit.V is double) return new Lit { V = -(double)lit.V };
                return op == "+" ? e : new Unary { Op = op, E = e };
            }
            return Primary();
        }

        Expr Primary()
        {
            var c = Cur;
            switch (c.K)
            {
                case TK.Num:
                    i++;
                    long lv;
                    // A literal with a decimal point, such as 1.5, becomes a double here, and a
                    // whole number that fits in a long becomes a long. In SQL Server, 1.5 is a
                    // decimal constant, and whole numbers above the int range are decimal as well.
                    if (!c.S.Contains(".") && !c.S.Contains("e") && !c.S.Contains("E") && long.TryParse(c.S, NumberStyles.None, CultureInfo.InvariantCulture, out lv)) return new Lit { V = lv };
                    return new Lit { V = double.Parse(c.S, CultureInfo.InvariantCulture) };
                case TK.Str: i++; return new Lit { V = c.S, N = c.N };
                case TK.Var: i++; return c.S.StartsWith("@@") ? (Expr)new SysVar { Name = c.S.ToLowerInvariant() } : new VarRef { Name = c.S };
                case TK.Op:
                    if (c.S == "(")
                    {
                        i++;
                        if (IsKw("select")) { var q = Query(); ExpectOp(")"); return new SubQ { Sub = q }; }
                        var e = Expression(); ExpectOp(")"); return e;
                    }
                    throw Syntax();
            }
            if (c.K == TK.Ident)
            {
                var kw = c.S.ToLowerInvariant();
                if (kw == "null") { i++; return new Lit { V = null }; }
                if (kw == "case") return Case();
                if (kw == "cast" && IsOp("(", 1))
                {
                    i += 2; var ce = new CastE();
                    ce.E = Expression(); ExpectKw("as"); ce.T = Type(true);
                    ExpectOp(")");
                    return ce;
                }
                if (Reserved.Contains(c.S) && !(IsOp("(", 1) && (kw == "left" || kw == "right"))) throw Syntax();
            }
            else if (c.K != TK.QIdent) throw Syntax();
            var parts = new List<string> { t[i++].S };
            if (c.K == TK.Ident && IsOp("("))
            {
                i++;
                var f = new Func { Name = c.S.ToLowerInvariant() };
                if (AcceptOp("*")) f.Star = true;
                else if (!IsOp(")"))
                {
                    if (AcceptKw("distinct")) f.Distinct = true;
                    do f.Args.Add(Expression()); while (AcceptOp(","));
                }
                ExpectOp(")");
                return f;
            }
            while (AcceptOp("."))
            {
                if (IsOp("*")) { i++; parts.Add("*"); break; }
                if (IsOp(".")) { parts.Add(""); continue; }
                parts.Add(Name());
            }
            return new ColRef { Parts = parts };
        }

        Expr Case()
        {
            i++;
            var ce = new CaseE();
            if (!IsKw("when")) ce.Operand = Expression();
            while (AcceptKw("when"))
            {
                var w = Expression(); ExpectKw("then");
                ce.Whens.Add(new[] { w, Expression() });
            }
            if (ce.Whens.Count == 0) throw Syntax();
            if (AcceptKw("else")) ce.Else = Expression();
            ExpectKw("end");
            return ce;
        }

        // The parameter list of sp_executesql, e.g. "@a int, @b varchar(10) OUTPUT".
        public List<ProcParam> ParamList()
        {
            var list = new List<ProcParam>();
            if (Cur.K == TK.End) return list;
            do
            {
                var p = new ProcParam { Name = VarName() };
                AcceptKw("as"); p.T = Type();
                if (AcceptOp("=")) p.Default = Unary();
                if (AcceptKw("output") || AcceptKw("out")) p.Output = true;
                list.Add(p);
            } while (AcceptOp(","));
            if (Cur.K != TK.End) throw Syntax();
            return list;
        }
    }
}
