// Stand-in for Microsoft SQL Server for this project's tests and start.
// Ddl.cs: CREATE/ALTER/DROP (databases, tables, indexes, views, procedures; logins, users and roles
// are accepted), EXEC and RPC calls, and the stored procedures the program calls.
using System.Globalization;
using System.Text;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public partial class Engine
{
    static readonly HashSet<string> TextTypes = new(StringComparer.OrdinalIgnoreCase) { "char", "varchar", "nchar", "nvarchar", "text", "ntext", "uniqueidentifier", "sysname", "xml" };

    // ------------------------------------------------------------ RPC
    /// <summary>SET options a procedure or sp_executesql sets last until it returns, as in SQL Server (the client's
    /// schema query "SET FMTONLY ON; SELECT ..." through sp_executesql sends no FMTONLY OFF after it).</summary>
    T KeepSetOptions<T>(Func<T> run)
    {
        bool nc = NoCount, fo = FmtOnly, br = Browse; int df = DateFirst;
        try { return run(); }
        finally { NoCount = nc; FmtOnly = fo; Browse = br; DateFirst = df; }
    }

    public void RunRpc(string proc, int procId, List<Param> ps) => KeepSetOptions(() => { RunRpcCall(proc, procId, ps); return 0; });

    void RunRpcCall(string proc, int procId, List<Param> ps)
    {
        if (proc == null && procId == 10 || proc != null && proc.TrimStart('[').StartsWith("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            var stmt = Convert.ToString(ps[0].Value);
            var args = new Dictionary<string, Var>(StringComparer.OrdinalIgnoreCase);
            foreach (var p in ps.Skip(2)) args[p.Name] = new Var { T = p.Type, V = p.Value };
            RunBatch(stmt, args, true, ps);
            return;
        }
        // Only procedure id 10 (sp_executesql) is run in this stub; any other well-known RPC
        // procedure id, such as those for sp_prepare or sp_execute, ends with error 2812, while
        // SQL Server runs them.
        if (proc == null) { W.Message(true, 2812, 1, 16, "RPC procedure id " + procId + " is not supported."); W.Done(TdsWriter.DONEPROC, 2, 0, 0); return; }
        var name = ProcName(proc);
        var call = new Dictionary<string, Var>(StringComparer.OrdinalIgnoreCase);
        var def = FindProc(name);
        if (def == null)
        {
            // Login, user, role and option procedures such as sp_addlogin or sp_configure change
            // nothing here and just return status 0, whereas SQL Server carries out the change
            // they ask for.
            if (IsNoOpProc(name)) { W.ReturnStatus(0); W.Done(TdsWriter.DONEPROC, 0, 0, 0); return; }
            W.Message(true, 2812, 1, 16, "Could not find stored procedure '" + name + "'."); W.Done(TdsWriter.DONEPROC, 2, 0, 0); return;
        }
        for (int i = 0; i < ps.Count; i++)
        {
            ps[i].Name = string.IsNullOrEmpty(ps[i].Name) ? (i < def.Params.Count ? def.Params[i].Name : "@p" + i) : ps[i].Name;
        }
        procDepth++;
        try { RunBatch(BindProc(def, ps.Select(p => (p.Name, p.Value)).ToList(), call), call, true, ps); }
        finally { procDepth--; }
    }

    static string ProcName(string s)
    {
        return s.Split('.')[^1].Trim().Trim('[', ']');
    }

    static bool IsNoOpProc(string n) => n.StartsWith("sp_addrolemember", StringComparison.OrdinalIgnoreCase) || n.StartsWith("sp_droprolemember", StringComparison.OrdinalIgnoreCase)
        || new[] { "sp_addlogin", "sp_adduser", "sp_grantdbaccess", "sp_changedbowner", "sp_defaultdb", "sp_password", "sp_dboption", "sp_configure", "sp_addsrvrolemember", "sp_droplogin", "sp_dropuser", "sp_revokedbaccess", "sp_updatestats", "sp_change_users_login" }.Contains(n, StringComparer.OrdinalIgnoreCase);

    class ProcDef { public string Name; public List<(string Name, string Type, List<Tok> Default, bool Output)> Params = new(); public string Body; }

    ProcDef FindProc(string name)
    {
        string text = null;
        using (var cmd = Lite.CreateCommand())
        {
            cmd.CommandText = "SELECT body FROM __procs WHERE name = @n"; cmd.Parameters.AddWithValue("@n", name);
            text = cmd.ExecuteScalar() as string;
        }
        return text == null ? null : ParseProc(text);
    }

    /// <summary>Parses "CREATE PROCEDURE name @a type [= default] [OUTPUT], ... AS body".</summary>
    static ProcDef ParseProc(string text)
    {
        var t = Lexer.Lex(text);
        int i = 2; // CREATE PROC
        var def = new ProcDef();
        string name = t[i].Text; while (i + 2 < t.Count && t[i + 1].IsOp(".")) { i += 2; name = t[i].Text; }
        def.Name = name; i++;
        int asAt = -1, d = 0;
        for (int j = i; j < t.Count; j++) { if (t[j].IsOp("(")) d++; else if (t[j].IsOp(")")) d--; else if (d == 0 && t[j].Is("AS")) { asAt = j; break; } }
        if (asAt < 0) throw new TSqlException("Incorrect syntax in CREATE PROCEDURE.");
        var head = t.GetRange(i, asAt - i);
        if (head.Count > 0 && head[0].IsOp("(") && head[^1].IsOp(")")) head = head.GetRange(1, head.Count - 2);
        int with = Tr.FirstTopLevel(head, "WITH"); if (with >= 0) head = head.Take(with).ToList();
        foreach (var p in Tr.SplitTop(head, ","))
        {
            if (p.Count == 0) continue;
            bool output = p.Any(x => x.Is("OUTPUT") || x.Is("OUT"));
            var rest = p.Skip(1).Where(x => !x.Is("OUTPUT") && !x.Is("OUT") && !x.Is("AS") && !x.Is("READONLY")).ToList();
            int eq = Tr.FirstTopLevel(rest, "=");
            var type = string.Join("", (eq >= 0 ? rest.Take(eq) : rest).Select(x => x.Text));
            def.Params.Add((p[0].Text, type, eq >= 0 ? rest.Skip(eq + 1).ToList() : null, output));
        }
        // the body: source text after the top-level AS
        int idx = IndexOfTopAs(text);
        def.Body = idx >= 0 ? text.Substring(idx + 2) : "";
        return def;
    }

    static int IndexOfTopAs(string s)
    {
        // skip comments/strings and find the first top-level AS word after the parameter list
        int d = 0; int i = 0, n = s.Length;
        while (i < n)
        {
            char c = s[i];
            if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
            if (c == '/' && i + 1 < n && s[i + 1] == '*') { int e = s.IndexOf("*/", i + 2); i = e < 0 ? n : e + 2; continue; }
            if (c == '\'') { i++; while (i < n && !(s[i] == '\'' && (i + 1 >= n || s[i + 1] != '\''))) { if (s[i] == '\'') i++; i++; } i++; continue; }
            if (c == '[') { int e = s.IndexOf(']', i); i = e < 0 ? n : e + 1; continue; }
            if (c == '(') d++; else if (c == ')') d--;
            if (d == 0 && (c == 'A' || c == 'a') && i + 1 < n && (s[i + 1] == 'S' || s[i + 1] == 's') && (i == 0 || !char.IsLetterOrDigit(s[i - 1]) && s[i - 1] != '_' && s[i - 1] != '@') && (i + 2 >= n || !char.IsLetterOrDigit(s[i + 2]) && s[i + 2] != '_'))
                return i;
            i++;
        }
        return -1;
    }

    string BindProc(ProcDef def, List<(string name, object value)> args, Dictionary<string, Var> call)
    {
        for (int i = 0; i < def.Params.Count; i++)
        {
            var p = def.Params[i];
            var ct = ColType.FromDeclared(p.Type) ?? new ColType { T = TT.NVarChar, MaxLen = 4000 };
            var a = args.FirstOrDefault(x => string.Equals(x.name, p.Name, StringComparison.OrdinalIgnoreCase));
            object v = a.name != null ? a.value : p.Default != null ? Scalar("SELECT " + Tr.Emit(Tr.Rewrite(p.Default))) : null;
            // An OUTPUT parameter with no default may be left out here and binds NULL, while SQL
            // Server raises error 201 for any parameter without a default that is not supplied,
            // OUTPUT or not.
            if (a.name == null && p.Default == null && !p.Output) throw new TSqlException("Procedure or function '" + def.Name + "' expects parameter '" + p.Name + "', which was not supplied.", 201);
            call[p.Name] = new Var { T = ct, V = Functions.Coerce(ToLite(v), ct) };
        }
        foreach (var a in args) if (!call.ContainsKey(a.name)) throw new TSqlException("@" + a.name.TrimStart('@') + " is not a parameter for procedure " + def.Name + ".", 8145);
        return def.Body;
    }

    // ------------------------------------------------------------ EXEC in a batch
    void Execute(List<Tok> t, bool rpc)
    {
        int i = 1;
        if (t.Count > 1 && t[1].IsOp("("))
        {
            var s = Convert.ToString(Scalar("SELECT " + Tr.Emit(Tr.Rewrite(t.GetRange(2, t.Count - 3)))));
            RunNested(s, null); return;
        }
        string retVar = null;
        if (t[i].Kind == K.Var && i + 1 < t.Count && t[i + 1].IsOp("=")) { retVar = t[i].Text; i += 2; }
        string name = t[i].Text; while (i + 2 < t.Count && t[i + 1].IsOp(".")) { i += 2; name = t[i].Text; }
        i++;
        var argToks = Tr.SplitTop(t.Skip(i).ToList(), ",").Where(a => a.Count > 0).ToList();
        var args = new List<(string name, object value, string outVar)>();
        foreach (var a in argToks)
        {
            string an = null; var e = a;
            if (a.Count > 2 && a[0].Kind == K.Var && a[1].IsOp("=")) { an = a[0].Text; e = a.Skip(2).ToList(); }
            string outVar = null;
            if (e.Count > 1 && (e[^1].Is("OUTPUT") || e[^1].Is("OUT"))) { e = e.Take(e.Count - 1).ToList(); if (e.Count == 1 && e[0].Kind == K.Var) outVar = e[0].Text; }
            // A DEFAULT argument becomes NULL here, and BindProc then binds that NULL because the
            // argument is present, so the procedure's declared default is not used, unlike SQL
            // Server, which substitutes the default.
            object v = e.Count == 1 && e[0].Kind == K.Word && e[0].Is("DEFAULT") ? null : Scalar("SELECT " + Tr.Emit(Tr.Rewrite(e)));
            args.Add((an, v, outVar));
        }
        if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            var ps = new Dictionary<string, Var>(StringComparer.OrdinalIgnoreCase);
            string decl = args.Count > 1 ? Convert.ToString(args[1].value) : "";
            var declared = decl.Length > 0 ? Tr.SplitTop(Lexer.Lex(decl), ",") : new List<List<Tok>>();
            for (int k = 2; k < args.Count; k++)
            {
                string pn = args[k].name ?? (k - 2 < declared.Count ? declared[k - 2][0].Text : "@p" + k);
                var dt = declared.FirstOrDefault(dd => dd.Count > 0 && string.Equals(dd[0].Text, pn, StringComparison.OrdinalIgnoreCase));
                var ct = dt != null ? ColType.FromDeclared(string.Join("", dt.Skip(1).Where(x => !x.Is("OUTPUT")).Select(x => x.Text))) : null;
                ps[pn] = new Var { T = ct ?? new ColType { T = TT.NVarChar, MaxLen = 4000 }, V = args[k].value };
            }
            RunNested(Convert.ToString(args[0].value), ps); return;
        }
        var def = FindProc(name);
        if (def == null)
        {
            if (IsNoOpProc(name)) return;
            // sp_rename treats every kind other than COLUMN as a table rename here, so 'INDEX' or
            // other object kinds are renamed as tables, unlike SQL Server, which renames the named
            // object kind.
            if (name.Equals("sp_rename", StringComparison.OrdinalIgnoreCase)) { EnsureTran(); Rename(Convert.ToString(args[0].value), Convert.ToString(args[1].value), args.Count > 2 ? Convert.ToString(args[2].value) : null); return; }
            throw new TSqlException("Could not find stored procedure '" + name + "'.", 2812);
        }
        var named = new List<(string, object)>();
        for (int k = 0; k < args.Count; k++) named.Add((args[k].name ?? (k < def.Params.Count ? def.Params[k].Name : "@p" + k), args[k].value));
        var call = new Dictionary<string, Var>(StringComparer.OrdinalIgnoreCase);
        var body = BindProc(def, named, call);
        var saved = vars; vars = call; procDepth++;
        int status = 0;
        try
        {
            var stmts = new Parser(Lexer.Lex(body)).ParseAll();
            KeepSetOptions(() => { try { RunList(stmts, true); } catch (ReturnSignal r) { status = r.Status; } return 0; });
        }
        finally { procDepth--; vars = saved; }
        for (int k = 0; k < args.Count; k++)
            if (args[k].outVar != null) SetVar(args[k].outVar, call[named[k].Item1].V is object o ? ToLite(o) : null);
        if (retVar != null) SetVar(retVar, (long)status);
    }

    void RunNested(string sql, Dictionary<string, Var> ps)
    {
        var saved = vars;
        vars = ps ?? new(StringComparer.OrdinalIgnoreCase);
        procDepth++;
        try { KeepSetOptions(() => { try { RunList(new Parser(Lexer.Lex(sql)).ParseAll(), true); } catch (ReturnSignal) { } return 0; }); }
        finally { procDepth--; vars = saved; }
    }

    void Rename(string from, string to, string kind)
    {
        from = ProcName(from); to = ProcName(to);
        if (kind != null && kind.Equals("COLUMN", StringComparison.OrdinalIgnoreCase))
        {
            var parts = from.Split('.');
            Exec("ALTER TABLE " + Q(parts[0]) + " RENAME COLUMN " + Q(parts[^1]) + " TO " + Q(to)); return;
        }
        Exec("ALTER TABLE " + Q(from) + " RENAME TO " + Q(to));
    }

    // ------------------------------------------------------------ SELECT ... INTO table
    /// <summary>The INTO of "SELECT list INTO table FROM ...", or -1.</summary>
    static int IntoAt(List<Tok> t)
    {
        int d = 0;
        for (int i = 1; i < t.Count; i++)
        {
            if (t[i].IsOp("(")) d++; else if (t[i].IsOp(")")) d--;
            else if (d == 0 && (t[i].Is("FROM") || t[i].Is("WHERE") || t[i].Is("UNION"))) return -1;
            else if (d == 0 && t[i].Is("INTO")) return i;
        }
        return -1;
    }

    /// <summary>SELECT ... INTO table creates the table with the columns and types of the result and fills it.</summary>
    void SelectInto(List<Tok> t, bool rpc)
    {
        int into = IntoAt(t), j = into + 1;
        string name = t[j].Text; while (j + 2 < t.Count && t[j + 1].IsOp(".")) { j += 2; name = t[j].Text; }
        var sel = t.Take(into).Concat(t.Skip(j + 1)).ToList();
        if (ObjectExists(name, "table") || ObjectExists(name, "view")) throw new TSqlException("There is already an object named '" + name + "' in the database.", 2714);
        var rw = Tr.FixOrderByNames(FixBlankVsNumber(Tr.Rewrite(sel)));
        var sql = Tr.Emit(rw);
        var defs = new List<string>();
        using (var cmd = Lite.CreateCommand())
        {
            cmd.CommandText = sql; Bind(cmd, sql, null);
            using var r = cmd.ExecuteReader();
            var cols = Describe(r);
            var its = ItemTypes(rw);
            for (int i = 0; i < cols.Count; i++)
            {
                var c = cols[i];
                if (string.IsNullOrEmpty(c.Name)) throw new TSqlException("An object or column name is missing or empty. For SELECT INTO statements, verify each column has a name.", 1038);
                string decl = c.BaseTable != null ? DeclOf(c.BaseTable, c.BaseColumn) : null;
                var ct = decl != null ? ColType.FromDeclared(decl) : c.Type ?? (its != null && its.Count == cols.Count ? its[i] : null);
                decl ??= ct == null ? "" : ct.T switch
                {
                    TT.Guid => "uniqueidentifier", TT.Int1 => "tinyint", TT.Int2 => "smallint", TT.Int4 => "int", TT.Int8 => "bigint", TT.Bit => "bit",
                    TT.Float4 => "real", TT.Float8 => "float", TT.Money => "money", TT.SmallMoney => "smallmoney", TT.Decimal => "decimal(" + ct.Prec + ", " + ct.Scale + ")",
                    TT.DateTime => "datetime", TT.SmallDateTime => "smalldatetime", TT.Date => "date", TT.DateTime2 => "datetime2",
                    TT.NVarChar or TT.VarChar => "nvarchar(" + (ct.MaxLen > 0 ? ct.MaxLen : 4000) + ")", TT.NText or TT.Text => "ntext", TT.Image => "image",
                    TT.VarBinary => "varbinary(" + (ct.MaxLen > 0 ? ct.MaxLen : 8000) + ")", _ => "sql_variant"
                };
                decl = decl.Replace(" identity", "");
                defs.Add(Q(c.Name) + " " + decl + (ct != null && (ct.IsText || ct.T == TT.Guid) ? " COLLATE NOCASE" : ""));
            }
        }
        EnsureTran();
        Exec("CREATE TABLE " + Q(name) + " (" + string.Join(", ", defs) + ")");
        using var ins = Lite.CreateCommand();
        ins.CommandText = "INSERT INTO " + Q(name) + " " + sql; Bind(ins, sql, null); ins.CommandTimeout = 1;
        DoneCount(rpc, 0xC3, Busy(() => ins.ExecuteNonQuery()));
    }

    // ------------------------------------------------------------ CREATE
    void Create(List<Tok> t, bool rpc)
    {
        int i = 1;
        if (t[i].Is("UNIQUE") || t[i].Is("CLUSTERED") || t[i].Is("NONCLUSTERED"))
        { CreateIndex(t); return; }
        switch (t[i].Up)
        {
            case "TABLE": CreateTable(t); return;
            case "INDEX": CreateIndex(t); return;
            case "DATABASE": CreateDatabase(t); return;
            case "VIEW": { int asAt = Tr.FirstTopLevel(t, "AS"); var name = NameBefore(t, 2, asAt); Exec("CREATE VIEW " + Q(name) + " AS " + Tr.Emit(Tr.Rewrite(t.Skip(asAt + 1).ToList()))); return; }
            case "PROCEDURE": case "PROC": CreateProc(t, false); return;
            // CREATE LOGIN, USER, ROLE, SCHEMA and STATISTICS are accepted and do nothing in this
            // stub, while SQL Server creates these objects.
            case "LOGIN": case "USER": case "ROLE": case "SCHEMA": case "STATISTICS": return;
        }
        throw new TSqlException("CREATE " + t[i].Text + " is not supported by the SQL Server stand-in.", 156);
    }

    static string NameBefore(List<Tok> t, int from, int to)
    {
        string n = t[from].Text; int i = from;
        while (i + 2 < t.Count && (to < 0 || i + 2 < to) && t[i + 1].IsOp(".")) { i += 2; n = t[i].Text; }
        return n;
    }

    void CreateProc(List<Tok> t, bool alter)
    {
        string name = NameBefore(t, 2, -1);
        if (name.Equals("dbo", StringComparison.OrdinalIgnoreCase)) name = t[4].Text;
        // keep the source text: rebuild it from tokens (comments dropped)
        var text = "CREATE PROCEDURE " + Q(name) + " " + Tr.Emit(t.Skip(SkipName(t, 2)));
        if (!alter && Scalar("SELECT 1 FROM __procs WHERE name = @n".Replace("@n", "'" + name.Replace("'", "''") + "'")) != null)
            throw new TSqlException("There is already an object named '" + name + "' in the database.", 2714);
        using var cmd = Lite.CreateCommand();
        // Because of INSERT OR REPLACE and the existence check applying only to CREATE, ALTER
        // PROCEDURE on a procedure that does not exist creates it here; SQL Server reports an
        // error instead.
        cmd.CommandText = "INSERT OR REPLACE INTO __procs(name, body) VALUES (@n, @b)";
        cmd.Parameters.AddWithValue("@n", name); cmd.Parameters.AddWithValue("@b", text);
        cmd.ExecuteNonQuery();
    }
    static int SkipName(List<Tok> t, int i) { while (i + 2 < t.Count && t[i + 1].IsOp(".")) i += 2; return i + 1; }

    void CreateDatabase(List<Tok> t)
    {
        string name = t[2].Text;
        if (DbPath(name) != null)
        {
            if (t.Any(x => x.Is("ATTACH") || x.Is("FOR"))) return;
            throw new TSqlException("Database '" + name + "' already exists. Choose a different database name.", 1801);
        }
        if (name.Length == 0 || name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0) throw new TSqlException("Incorrect database name '" + name + "'.", 102);
        var path = Path.Combine(Program.DataDir, name + ".db");
        // FOR ATTACH of a file that is itself a SQLite database copies it
        var file = t.SkipWhile(x => !x.Is("FILENAME")).Skip(2).FirstOrDefault(x => x.Kind == K.Str)?.Text;
        if (file != null && File.Exists(file))
        {
            var head = new byte[16]; using (var fs = File.OpenRead(file)) fs.Read(head, 0, 16);
            if (Encoding.ASCII.GetString(head).StartsWith("SQLite format 3")) { File.Copy(file, path); return; }
        }
        CreateDbFile(path);
    }

    void CreateTable(List<Tok> t0)
    {
        var t = t0.ToList();
        int i = 2;
        string name = t[i].Text; while (i + 2 < t.Count && t[i + 1].IsOp(".")) { i += 2; name = t[i].Text; }
        i++;
        if (i >= t.Count || !t[i].IsOp("(")) throw new TSqlException("Incorrect syntax near '" + name + "'.");
        int close = i, d = 0;
        for (; close < t.Count; close++) { if (t[close].IsOp("(")) d++; else if (t[close].IsOp(")")) { d--; if (d == 0) break; } }
        var elems = Tr.SplitTop(t.GetRange(i + 1, close - i - 1), ",");
        // table-level primary key
        List<string> pk = null;
        foreach (var e in elems)
        {
            int k = 0; if (e.Count > 0 && e[0].Is("CONSTRAINT")) k = 2;
            if (k < e.Count && e[k].Is("PRIMARY")) pk = ColList(e, k);
        }
        var defs = new List<string>(); var triggers = new List<string>();
        foreach (var e in elems)
        {
            if (e.Count == 0) continue;
            int k = 0; if (e[0].Is("CONSTRAINT")) k = 2;
            if (e[k].Is("PRIMARY")) continue;
            if (e[k].Is("UNIQUE")) { defs.Add("UNIQUE (" + string.Join(", ", ColList(e, k).Select(Q)) + ")"); continue; }
            // FOREIGN KEY and CHECK constraints at table level are dropped, so this stub never
            // enforces them, whereas SQL Server rejects rows that break them.
            if (e[k].Is("FOREIGN") || e[k].Is("CHECK") || e[k].Is("INDEX") || e[k].Is("PERIOD")) continue;
            var col = ColumnDef(e, name, pk, false, out var trig, out _);
            defs.Add(col);
            if (trig != null) triggers.Add(trig);
        }
        if (pk != null && pk.Count > 0) defs.Add("PRIMARY KEY (" + string.Join(", ", pk.Select(Q)) + ")");
        Exec("CREATE TABLE " + Q(name) + " (" + string.Join(", ", defs) + ")");
        foreach (var tr in triggers) Exec(tr);
    }

    static List<string> ColList(List<Tok> e, int from)
    {
        int o = e.FindIndex(from, x => x.IsOp("("));
        var r = new List<string>();
        if (o < 0) return r;
        for (int j = o + 1; j < e.Count && !e[j].IsOp(")"); j++)
            if (e[j].IsName && !e[j].Is("ASC") && !e[j].Is("DESC")) r.Add(e[j].Text);
        return r;
    }

    /// <summary>Translates one column definition; ref pk is cleared when the column becomes the rowid alias.</summary>
    string ColumnDef(List<Tok> e, string table, List<string> pk, bool forAdd, out string trigger, out List<Tok> defaultExpr)
    {
        trigger = null; defaultExpr = null;
        string col = e[0].Text;
        int j = 1;
        if (j < e.Count && e[j].Is("AS"))
            return Q(col) + " AS (" + Tr.Emit(Tr.Rewrite(e.Skip(2).TakeWhile(x => !x.Is("PERSISTED")).ToList())) + ")";
        string typeName = e[j].Text; j++;
        if (j + 1 < e.Count && e[j].IsOp(".")) { typeName = e[j + 1].Text; j += 2; }
        string args = null;
        if (j < e.Count && e[j].IsOp("("))
        {
            var sb = new StringBuilder(); j++;
            while (j < e.Count && !e[j].IsOp(")")) { sb.Append(e[j].Is("MAX") ? "-1" : e[j].Text); if (e[j].IsOp(",")) sb.Append(' '); j++; }
            j++; args = sb.ToString();
        }
        bool identity = false, notNull = false, inlinePk = false, unique = false; List<Tok> def = null;
        while (j < e.Count)
        {
            var x = e[j];
            // The seed and increment in IDENTITY(seed, increment) are skipped; new values here are
            // rowids or max + 1 from the trigger below, unlike SQL Server, which starts at the
            // seed and steps by the increment.
            if (x.Is("IDENTITY")) { identity = true; j++; if (j < e.Count && e[j].IsOp("(")) j = SkipGroup(e, j); continue; }
            if (x.Is("NOT") && j + 1 < e.Count && e[j + 1].Is("NULL")) { notNull = true; j += 2; continue; }
            if (x.Is("NOT") && j + 2 < e.Count && e[j + 1].Is("FOR")) { j += 3; continue; }
            if (x.Is("NULL")) { j++; continue; }
            if (x.Is("CONSTRAINT")) { j += 2; continue; }
            if (x.Is("DEFAULT"))
            {
                j++;
                if (e[j].IsOp("(")) { int c = SkipGroup(e, j); def = e.GetRange(j, c - j); j = c; }
                else if ((e[j].IsOp("-") || e[j].IsOp("+")) && j + 1 < e.Count) { def = e.GetRange(j, 2); j += 2; }
                else if (e[j].IsName && j + 1 < e.Count && e[j + 1].IsOp("(")) { int c = SkipGroup(e, j + 1); def = e.GetRange(j, c - j); j = c; } // NEWID(), GETDATE()
                else { def = new List<Tok> { e[j] }; j++; }
                continue;
            }
            if (x.Is("PRIMARY")) { inlinePk = true; j += 2; continue; }
            if (x.Is("UNIQUE")) { unique = true; j++; continue; }
            // Inline REFERENCES and, below, inline CHECK clauses are consumed and discarded, so
            // neither is enforced here, unlike SQL Server.
            if (x.Is("REFERENCES")) { j += 2; while (j < e.Count && (e[j].IsOp(".") || e[j].IsName && j > 0 && e[j - 1].IsOp("."))) j++; if (j < e.Count && e[j].IsOp("(")) j = SkipGroup(e, j); continue; }
            if (x.Is("ON") && j + 1 < e.Count && (e[j + 1].Is("DELETE") || e[j + 1].Is("UPDATE"))) { j += 2; while (j < e.Count && (e[j].Is("CASCADE") || e[j].Is("NO") || e[j].Is("ACTION") || e[j].Is("SET") || e[j].Is("NULL") || e[j].Is("DEFAULT"))) j++; continue; }
            if (x.Is("CHECK")) { j++; if (j < e.Count && e[j].IsOp("(")) j = SkipGroup(e, j); continue; }
            // A column's COLLATE clause is ignored; text-typed columns get SQLite's NOCASE
            // instead, so comparisons follow that rather than the collation SQL Server would
            // apply.
            if (x.Is("COLLATE")) { j += 2; continue; }
            if (x.Is("WITH")) { j++; if (j < e.Count && e[j].IsOp("(")) j = SkipGroup(e, j); continue; }
            j++; // CLUSTERED, NONCLUSTERED, ROWGUIDCOL, SPARSE, ASC, ...
        }
        string tn = typeName.ToLowerInvariant();
        if (tn == "integer") tn = "int";
        string decl = tn + (args != null ? "(" + args + ")" : "");
        var sbOut = new StringBuilder(Q(col) + " ");
        bool isPkCol = inlinePk || (pk != null && pk.Count == 1 && string.Equals(pk[0], col, StringComparison.OrdinalIgnoreCase));
        if (identity && isPkCol && !forAdd && (tn == "int" || tn == "bigint" || tn == "smallint"))
        {
            if (pk != null && pk.Count == 1) pk.Clear();
            return sbOut.Append("INTEGER PRIMARY KEY AUTOINCREMENT").ToString();
        }
        if (identity)
        {
            decl += " identity"; notNull = false;
            // The identity trigger fills the column after insert with the current maximum plus
            // one, so values freed by deleting the top rows can be handed out again, which SQL
            // Server's identity does not do.
            trigger = "CREATE TRIGGER " + Q("__identity_" + table + "_" + col) + " AFTER INSERT ON " + Q(table) + " WHEN NEW." + Q(col) + " IS NULL BEGIN UPDATE " + Q(table) +
                      " SET " + Q(col) + " = (SELECT ifnull(max(" + Q(col) + "), 0) + 1 FROM " + Q(table) + ") WHERE rowid = NEW.rowid; END";
        }
        if (tn == "bit")
        {
            // SQL Server stores any value other than 0 in a bit as 1 (255, -1, 'TRUE'); 'FALSE' is 0
            string fix = " ON " + Q(table) + " WHEN NEW." + Q(col) + " NOT IN (0, 1) BEGIN UPDATE " + Q(table) + " SET " + Q(col) + " = CASE WHEN upper(NEW." + Q(col) +
                         ") = 'FALSE' OR NEW." + Q(col) + " = 0 THEN 0 ELSE 1 END WHERE rowid = NEW.rowid; END";
            trigger = "CREATE TRIGGER " + Q("__bit_ins_" + table + "_" + col) + " AFTER INSERT" + fix + "; CREATE TRIGGER " + Q("__bit_upd_" + table + "_" + col) + " AFTER UPDATE OF " + Q(col) + fix;
        }
        sbOut.Append(decl);
        if (inlinePk && !forAdd) sbOut.Append(" PRIMARY KEY");
        if (unique && !forAdd) sbOut.Append(" UNIQUE");
        if (TextTypes.Contains(tn)) sbOut.Append(" COLLATE NOCASE");
        if (def != null)
        {
            defaultExpr = Tr.Rewrite(def);
            var lit = ConstantOf(defaultExpr);
            if (forAdd) { if (lit != null) sbOut.Append(" DEFAULT " + lit); else notNull = false; }
            else sbOut.Append(" DEFAULT " + (lit ?? "(" + Tr.Emit(defaultExpr) + ")"));
        }
        else if (forAdd) notNull = false;
        if (notNull) sbOut.Append(" NOT NULL");
        return sbOut.ToString();
    }

    static string ConstantOf(List<Tok> e)
    {
        var x = e.Where(t => !t.IsOp("(") && !t.IsOp(")")).ToList();
        if (x.Count == 1 && (x[0].Kind == K.Str || x[0].Kind == K.Num || x[0].Is("NULL"))) return x[0].Emit();
        if (x.Count == 2 && x[0].IsOp("-") && x[1].Kind == K.Num) return "-" + x[1].Text;
        return null;
    }

    static int SkipGroup(List<Tok> e, int open)
    {
        int d = 0;
        for (int j = open; j < e.Count; j++) { if (e[j].IsOp("(")) d++; else if (e[j].IsOp(")")) { d--; if (d == 0) return j + 1; } }
        return e.Count;
    }

    void CreateIndex(List<Tok> t)
    {
        bool unique = t.Take(4).Any(x => x.Is("UNIQUE"));
        int ix = t.FindIndex(x => x.Is("INDEX"));
        string name = t[ix + 1].Text;
        int on = t.FindIndex(ix, x => x.Is("ON"));
        string table = NameBefore(t, on + 1, -1);
        var colSql = new List<string>();
        int o = t.FindIndex(on, x => x.IsOp("("));
        for (int j = o + 1; j < t.Count && !t[j].IsOp(")"); j++)
        {
            if (t[j].IsName && !t[j].Is("ASC") && !t[j].Is("DESC")) colSql.Add(Q(t[j].Text) + (j + 1 < t.Count && (t[j + 1].Is("DESC")) ? " DESC" : ""));
        }
        if (Scalar("SELECT 1 FROM sysindexes WHERE name = '" + name.Replace("'", "''") + "' AND id = (SELECT rowid FROM main.sqlite_master WHERE type='table' AND name = '" + table.Replace("'", "''") + "' COLLATE NOCASE)") != null)
            throw new TSqlException("The operation failed because an index or statistics with name '" + name + "' already exists on table '" + table + "'.", 1913);
        Exec("CREATE " + (unique ? "UNIQUE " : "") + "INDEX " + Q(table + "$" + name) + " ON " + Q(table) + " (" + string.Join(", ", colSql) + ")");
    }

    // ------------------------------------------------------------ ALTER
    void Alter(List<Tok> t, bool rpc)
    {
        switch (t[1].Up)
        {
            case "TABLE": AlterTable(t); return;
            case "PROCEDURE": case "PROC": CreateProc(t, true); return;
            case "VIEW": { int asAt = Tr.FirstTopLevel(t, "AS"); var name = NameBefore(t, 2, asAt); Exec("DROP VIEW IF EXISTS " + Q(name)); Exec("CREATE VIEW " + Q(name) + " AS " + Tr.Emit(Tr.Rewrite(t.Skip(asAt + 1).ToList()))); return; }
            // ALTER LOGIN, USER, ROLE, DATABASE, AUTHORIZATION, SCHEMA and INDEX return without
            // doing anything here, whereas SQL Server applies the change.
            case "LOGIN": case "USER": case "ROLE": case "DATABASE": case "AUTHORIZATION": case "SCHEMA": case "INDEX": return;
        }
        throw new TSqlException("ALTER " + t[1].Text + " is not supported by the SQL Server stand-in.", 156);
    }

    void AlterTable(List<Tok> t)
    {
        int i = 2; string table = t[i].Text; while (i + 2 < t.Count && t[i + 1].IsOp(".")) { i += 2; table = t[i].Text; }
        i++;
        // WITH CHECK / NOCHECK CONSTRAINT statements return without effect in this stub, while SQL
        // Server enables or disables the named constraints.
        while (i < t.Count && (t[i].Is("WITH") || t[i].Is("CHECK") || t[i].Is("NOCHECK"))) { if (t[i].Is("CHECK") || t[i].Is("NOCHECK")) { if (i + 1 < t.Count && t[i + 1].Is("CONSTRAINT")) return; } i++; }
        if (i >= t.Count) return;
        string act = t[i].Up;
        if (act == "ADD")
        {
            var elems = Tr.SplitTop(t.Skip(i + 1).ToList(), ",");
            foreach (var e0 in elems)
            {
                var e = e0;
                if (e.Count == 0) continue;
                if (e[0].Is("COLUMN")) e = e.Skip(1).ToList();
                if (e[0].Is("CONSTRAINT") || e[0].Is("PRIMARY") || e[0].Is("FOREIGN") || e[0].Is("UNIQUE") || e[0].Is("CHECK") || e[0].Is("DEFAULT")) continue;
                bool notNull = e.Where((x, k) => x.Is("NOT") && k + 1 < e.Count && e[k + 1].Is("NULL")).Any();
                bool withValues = e.Any(x => x.Is("VALUES"));
                var def = ColumnDef(e.ToList(), table, null, true, out var trig, out var dexpr);
                Exec("ALTER TABLE " + Q(table) + " ADD COLUMN " + def);
                if (trig != null) Exec(trig);
                if (dexpr != null && ConstantOf(dexpr) == null && (notNull || withValues))
                    Exec("UPDATE " + Q(table) + " SET " + Q(e[0].Text) + " = " + Tr.Emit(dexpr));
            }
            return;
        }
        if (act == "DROP")
        {
            // DROP CONSTRAINT does nothing here, because constraints other than primary key and
            // unique are never created; in SQL Server it removes the constraint and fails if it
            // does not exist.
            if (i + 1 < t.Count && t[i + 1].Is("CONSTRAINT")) return;
            var rest = t.Skip(i + 1).ToList(); if (rest.Count > 0 && rest[0].Is("COLUMN")) rest = rest.Skip(1).ToList();
            foreach (var c in Tr.SplitTop(rest, ","))
            {
                var cn = c.Where(x => x.IsName && !x.Is("IF") && !x.Is("EXISTS")).LastOrDefault();
                if (cn == null) continue;
                // indexes on the column must go first
                foreach (var idx in IndexesOn(table, cn.Text)) Exec("DROP INDEX " + Q(idx));
                Exec("ALTER TABLE " + Q(table) + " DROP COLUMN " + Q(cn.Text));
            }
            return;
        }
        if (act == "ALTER" && i + 1 < t.Count && t[i + 1].Is("COLUMN"))
        {
            AlterColumn(table, t.Skip(i + 2).ToList()); return;
        }
        // CHECK, NOCHECK, ENABLE, DISABLE and SET actions of ALTER TABLE are silently ignored
        // here, unlike SQL Server, which changes constraint, trigger or table options.
        if (act == "CHECK" || act == "NOCHECK" || act == "ENABLE" || act == "DISABLE" || act == "SET") return;
        throw new TSqlException("ALTER TABLE ... " + t[i].Text + " is not supported by the SQL Server stand-in.", 156);
    }

    List<string> IndexesOn(string table, string col)
    {
        var r = new List<string>();
        using var cmd = Lite.CreateCommand();
        cmd.CommandText = "SELECT m.name FROM main.sqlite_master m JOIN pragma_index_info(m.name) p WHERE m.type = 'index' AND m.tbl_name = @t COLLATE NOCASE AND p.name = @c COLLATE NOCASE AND m.sql IS NOT NULL";
        cmd.Parameters.AddWithValue("@t", table); cmd.Parameters.AddWithValue("@c", col);
        using var rd = cmd.ExecuteReader(); while (rd.Read()) r.Add(rd.GetString(0));
        return r;
    }

    /// <summary>ALTER COLUMN changes the declared type (and so the types clients see) in the stored schema.</summary>
    void AlterColumn(string table, List<Tok> e)
    {
        string col = e[0].Text;
        string tn = e[1].Text.ToLowerInvariant(); string args = null; int j = 2;
        if (j < e.Count && e[j].IsOp("(")) { var sb = new StringBuilder(); j++; while (j < e.Count && !e[j].IsOp(")")) { sb.Append(e[j].Is("MAX") ? "-1" : e[j].Text); if (e[j].IsOp(",")) sb.Append(' '); j++; } args = sb.ToString(); }
        string decl = tn + (args != null ? "(" + args + ")" : "");
        var sql = Scalar("SELECT sql FROM main.sqlite_master WHERE type='table' AND name = '" + table.Replace("'", "''") + "' COLLATE NOCASE") as string;
        if (sql == null) throw new TSqlException("Invalid object name '" + table + "'.", 208);
        var rx = new System.Text.RegularExpressions.Regex("(\"" + System.Text.RegularExpressions.Regex.Escape(col.Replace("\"", "\"\"")) + "\"\\s+)([a-z0-9_]+(\\([^)]*\\))?)", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        if (!rx.IsMatch(sql)) throw new TSqlException("Invalid column name '" + col + "'.", 207);
        var newSql = rx.Replace(sql, m => m.Groups[1].Value + decl, 1);
        if (newSql == sql) return;
        bool inTran = TranCount > 0;
        Exec("PRAGMA writable_schema=ON");
        try
        {
            using var cmd = Lite.CreateCommand();
            cmd.CommandText = "UPDATE sqlite_master SET sql = @s WHERE type='table' AND name = @n COLLATE NOCASE";
            cmd.Parameters.AddWithValue("@s", newSql); cmd.Parameters.AddWithValue("@n", table);
            cmd.ExecuteNonQuery();
            var ver = Convert.ToInt64(Scalar("PRAGMA schema_version"));
            Exec("PRAGMA schema_version=" + (ver + 1));
        }
        finally { Exec("PRAGMA writable_schema=OFF"); }
        // reopen so the new schema is read
        var db = Db; if (!inTran) { var w = W; Open(db); W = w; }
    }

    // ------------------------------------------------------------ DROP
    void Drop(List<Tok> t, bool rpc)
    {
        string what = t[1].Up; int i = 2;
        bool ifExists = false;
        if (i + 1 < t.Count && t[i].Is("IF") && t[i + 1].Is("EXISTS")) { ifExists = true; i += 2; }
        switch (what)
        {
            case "TABLE":
                foreach (var n in Names(t, i)) { if (ifExists && !ObjectExists(n, "table")) continue; Exec("DROP TABLE " + Q(n)); }
                return;
            case "VIEW":
                foreach (var n in Names(t, i)) { if (ifExists && !ObjectExists(n, "view")) continue; Exec("DROP VIEW " + Q(n)); }
                return;
            case "PROCEDURE": case "PROC":
                foreach (var n in Names(t, i))
                {
                    using var cmd = Lite.CreateCommand(); cmd.CommandText = "DELETE FROM __procs WHERE name = @n"; cmd.Parameters.AddWithValue("@n", n);
                    if (cmd.ExecuteNonQuery() == 0 && !ifExists) throw new TSqlException("Cannot drop the procedure '" + n + "', because it does not exist or you do not have permission.", 3701);
                }
                return;
            case "INDEX":
                {
                    // DROP INDEX name ON table | DROP INDEX table.name
                    int on = t.FindIndex(i, x => x.Is("ON"));
                    string name, table = null;
                    if (on > 0) { name = t[on - 1].Text; table = t[on + 1].Text; }
                    else { var parts = t.Skip(i).Where(x => x.IsName).Select(x => x.Text).ToList(); name = parts[^1]; if (parts.Count > 1) table = parts[^2]; }
                    var found = Scalar("SELECT name FROM main.sqlite_master WHERE type='index' AND (name = '" + ((table ?? "") + "$" + name).Replace("'", "''") + "' COLLATE NOCASE OR name LIKE '%$" + name.Replace("'", "''").Replace("_", "!_") + "' ESCAPE '!')") as string;
                    if (found == null) { if (ifExists) return; throw new TSqlException("Cannot drop the index '" + (table != null ? table + "." : "") + name + "', because it does not exist or you do not have permission.", 3701); }
                    Exec("DROP INDEX " + Q(found));
                    return;
                }
            case "DATABASE":
                {
                    foreach (var n in Names(t, i))
                    {
                        var p = DbPath(n);
                        if (p == null) { if (ifExists) continue; throw new TSqlException("Cannot drop the database '" + n + "', because it does not exist or you do not have permission.", 3701); }
                        if (string.Equals(n, Db, StringComparison.OrdinalIgnoreCase)) throw new TSqlException("Cannot drop database \"" + n + "\" because it is currently in use.", 3702);
                        SqliteConnection.ClearAllPools();
                        File.Delete(p); File.Delete(p + "-wal"); File.Delete(p + "-shm");
                    }
                    return;
                }
            // DROP LOGIN, USER, ROLE, SCHEMA and STATISTICS succeed without effect, even for names
            // that do not exist, while SQL Server removes the object or reports that it is
            // missing.
            case "LOGIN": case "USER": case "ROLE": case "SCHEMA": case "STATISTICS": return;
        }
        throw new TSqlException("DROP " + t[1].Text + " is not supported by the SQL Server stand-in.", 156);
    }

    static List<string> Names(List<Tok> t, int i)
    {
        var r = new List<string>();
        foreach (var part in Tr.SplitTop(t.Skip(i).ToList(), ","))
        {
            var names = part.Where(x => x.IsName).ToList();
            if (names.Count > 0) r.Add(names[^1].Text);
        }
        return r;
    }

    bool ObjectExists(string name, string type) =>
        Scalar("SELECT 1 FROM main.sqlite_master WHERE type = '" + type + "' AND name = '" + name.Replace("'", "''") + "' COLLATE NOCASE") != null;
}
