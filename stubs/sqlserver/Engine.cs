// Stand-in for Microsoft SQL Server for this project's tests and start.
// Engine.cs: runs T-SQL batches of one session against SQLite (one file per database): control
// flow, variables, DDL and DML through TSql.cs, result sets typed from the declared column types,
// transactions and the stored procedures.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public class Var { public ColType T; public object V; }

class ReturnSignal : Exception { public int Status; }
class BreakSignal : Exception { public bool Continue; }

public partial class Engine
{
    public TdsWriter W;
    public SqliteConnection Lite;
    public string Db, LoginDb, User;
    public int Spid, TranCount;
    public bool NoCount, FmtOnly, Browse;
    public int DateFirst = 7;
    public string LastError;
    long tranDesc;
    long rowCount;
    Dictionary<string, Var> vars = new(StringComparer.OrdinalIgnoreCase);
    int procDepth;
    string lastErrorMessage = ""; int lastErrorNumber;

    public Engine(TdsWriter w) { W = w; }

    // a request still running after this long is interrupted, so a runaway statement cannot hold a session
    // (and SQLite's write lock) for good
    const long RequestLimitMs = 300_000;
    public long RequestStart; // set by the session while a request runs
    SQLitePCL.delegate_progress progress;

    // ------------------------------------------------------------ databases
    public static string DbPath(string db)
    {
        if (string.IsNullOrEmpty(db) || db.IndexOfAny(new[] { '/', '\\' }) >= 0) return null;
        var exact = Path.Combine(Program.DataDir, db + ".db");
        if (File.Exists(exact)) return exact;
        foreach (var f in Directory.GetFiles(Program.DataDir, "*.db"))
            if (string.Equals(Path.GetFileNameWithoutExtension(f), db, StringComparison.OrdinalIgnoreCase)) return f;
        return null;
    }

    public static void CreateDbFile(string path)
    {
        using var c = new SqliteConnection("Data Source=" + path + ";Pooling=False");
        c.Open();
        using var cmd = c.CreateCommand();
        cmd.CommandText = "PRAGMA journal_mode=WAL; CREATE TABLE IF NOT EXISTS __procs(name TEXT PRIMARY KEY COLLATE NOCASE, body TEXT);";
        cmd.ExecuteNonQuery();
    }

    public void Open(string db)
    {
        var path = DbPath(db);
        if (path == null)
        {
            if (!db.Equals("master", StringComparison.OrdinalIgnoreCase)) throw new TSqlException("Database '" + db + "' does not exist. Make sure that the name is entered correctly.", 911);
            path = Path.Combine(Program.DataDir, "master.db"); CreateDbFile(path);
        }
        if (TranCount > 0) Rollback();
        Lite?.Close(); Lite?.Dispose();
        Lite = new SqliteConnection("Data Source=" + path + ";Pooling=False;Default Timeout=60");
        Lite.Open();
        SQLitePCL.raw.sqlite3_progress_handler(Lite.Handle, 100000, progress ??= _ => RequestStart != 0 && Environment.TickCount64 - RequestStart > RequestLimitMs ? 1 : 0, null);
        Db = Path.GetFileNameWithoutExtension(path);
        dbPath = path;
        // SQLite waits 1 s for a lock; Microsoft.Data.Sqlite retries a busy statement until its command timeout (60 s)
        Exec("PRAGMA busy_timeout=1000; PRAGMA journal_mode=WAL; PRAGMA synchronous=NORMAL; PRAGMA case_sensitive_like=OFF; PRAGMA recursive_triggers=OFF;");
        Exec("CREATE TABLE IF NOT EXISTS __procs(name TEXT PRIMARY KEY COLLATE NOCASE, body TEXT);");
        Functions.Register(this);
        Exec(SysViews);
    }

    public void Close() { try { if (TranCount > 0) Rollback(); } catch { } Lite?.Close(); Lite?.Dispose(); }

    const string SysViews = @"
CREATE TEMP VIEW IF NOT EXISTS sysobjects AS
  SELECT name COLLATE NOCASE AS name, rowid AS id, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS xtype, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS type, 0 AS uid
  FROM main.sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite!_%' ESCAPE '!' AND name NOT LIKE '!_!_%' ESCAPE '!'
  UNION ALL SELECT name, 1000000 + rowid, 'P', 'P', 0 FROM main.__procs;
CREATE TEMP VIEW IF NOT EXISTS sys_objects AS SELECT name, id AS object_id, type, CASE type WHEN 'U' THEN 'USER_TABLE' WHEN 'V' THEN 'VIEW' ELSE 'SQL_STORED_PROCEDURE' END AS type_desc, 1 AS schema_id FROM sysobjects;
CREATE TEMP VIEW IF NOT EXISTS sys_tables AS SELECT name, id AS object_id, 1 AS schema_id, 'U' AS type FROM sysobjects WHERE xtype = 'U';
CREATE TEMP VIEW IF NOT EXISTS sys_views AS SELECT name, id AS object_id, 1 AS schema_id FROM sysobjects WHERE xtype = 'V';
CREATE TEMP VIEW IF NOT EXISTS sys_procedures AS SELECT name, id AS object_id, 1 AS schema_id FROM sysobjects WHERE xtype = 'P';
CREATE TEMP VIEW IF NOT EXISTS sysindexes AS
  SELECT substr(m.name, instr(m.name, '$') + 1) COLLATE NOCASE AS name, t.rowid AS id, 2 AS indid
  FROM main.sqlite_master m JOIN main.sqlite_master t ON t.type = 'table' AND t.name = m.tbl_name WHERE m.type = 'index' AND m.name NOT LIKE 'sqlite!_%' ESCAPE '!';
CREATE TEMP VIEW IF NOT EXISTS sys_indexes AS SELECT name, id AS object_id, indid AS index_id, 2 AS type, 0 AS is_primary_key, 0 AS is_unique FROM sysindexes;
CREATE TEMP VIEW IF NOT EXISTS sys_columns AS
  SELECT p.name COLLATE NOCASE AS name, t.rowid AS object_id, p.cid + 1 AS column_id, CASE WHEN p.""notnull"" THEN 0 ELSE 1 END AS is_nullable
  FROM main.sqlite_master t JOIN pragma_table_info(t.name) p WHERE t.type IN ('table','view');
CREATE TEMP VIEW IF NOT EXISTS syscolumns AS SELECT name, object_id AS id, column_id AS colid FROM sys_columns;
CREATE TEMP VIEW IF NOT EXISTS information_schema_tables AS
  SELECT tsql_db_name() AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, CASE xtype WHEN 'U' THEN 'BASE TABLE' ELSE 'VIEW' END AS TABLE_TYPE FROM sysobjects WHERE xtype IN ('U','V');
CREATE TEMP VIEW IF NOT EXISTS information_schema_columns AS
  SELECT tsql_db_name() AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, t.name COLLATE NOCASE AS TABLE_NAME, p.name COLLATE NOCASE AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION,
    p.dflt_value AS COLUMN_DEFAULT, CASE WHEN p.""notnull"" THEN 'NO' ELSE 'YES' END AS IS_NULLABLE,
    lower(trim(CASE WHEN instr(p.type, '(') > 0 THEN substr(p.type, 1, instr(p.type, '(') - 1) ELSE replace(p.type, ' identity', '') END)) AS DATA_TYPE,
    CASE WHEN instr(p.type, '(') > 0 THEN CAST(substr(p.type, instr(p.type, '(') + 1) AS INTEGER) END AS CHARACTER_MAXIMUM_LENGTH
  FROM main.sqlite_master t JOIN pragma_table_info(t.name) p WHERE t.type IN ('table','view') AND t.name NOT LIKE '!_!_%' ESCAPE '!';
";

    // ------------------------------------------------------------ helpers
    public int Exec(string sql, Dictionary<string, Var> ps = null)
    {
        using var cmd = Lite.CreateCommand(); cmd.CommandText = sql;
        Bind(cmd, sql, ps);
        return cmd.ExecuteNonQuery();
    }

    object Scalar(string sql)
    {
        using var cmd = Lite.CreateCommand(); cmd.CommandText = sql;
        Bind(cmd, sql, null);
        var r = cmd.ExecuteScalar();
        return r is DBNull ? null : r;
    }

    static readonly Regex ParamRx = new(@"(?<![\w@])@[\w@#$]+", RegexOptions.Compiled);

    /// <param name="verbatim">parameters bound as sent, not normalised (see TextColumnParams)</param>
    void Bind(SqliteCommand cmd, string sql, Dictionary<string, Var> ps, HashSet<string> verbatim = null)
    {
        ps ??= vars;
        foreach (var name in StripLiterals(sql).Let(s => ParamRx.Matches(s)).Select(m => m.Value).Distinct(StringComparer.OrdinalIgnoreCase))
        {
            object v;
            if (name.Equals("@__rowcount", StringComparison.OrdinalIgnoreCase)) v = rowCount;
            else if (name.Equals("@__trancount", StringComparison.OrdinalIgnoreCase)) v = TranCount;
            else if (name.Equals("@__spid", StringComparison.OrdinalIgnoreCase)) v = Spid;
            else if (ps.TryGetValue(name, out var x)) v = x.V is string vs && verbatim != null && verbatim.Contains(name) ? vs : ToLite(x.V);
            else throw new TSqlException("Must declare the scalar variable \"" + name + "\".", 137);
            cmd.Parameters.AddWithValue(name, v ?? DBNull.Value);
        }
    }

    static string StripLiterals(string sql) => Regex.Replace(sql, @"'([^']|'')*'|""([^""]|"""")*""", "''");

    public static object ToLite(object v)
    {
        switch (v)
        {
            case null: return null;
            case DBNull: return null;
            case Guid g: return g.ToString().ToUpperInvariant();
            case DateTime d: return Tr.FormatDate(d);
            case bool b: return b ? 1L : 0L;
            case decimal m: return (double)m;
            case string s: return s.Length == 36 || s.Length == 38 ? Tr.NormLiteral(s) : s;
            case int i: return (long)i;
            case short sh: return (long)sh;
            case byte by: return (long)by;
            case float f: return (double)f;
            default: return v;
        }
    }

    // ------------------------------------------------------------ batches
    /// <summary>Runs one batch; writes its tokens to W ending with a final DONE (or DONEPROC for RPC).</summary>
    public void RunBatch(string sql, Dictionary<string, Var> ps, bool rpc, List<Param> outs = null)
    {
        if (Trace) TraceOut.WriteLine("[" + Spid + "] " + (rpc ? "rpc" : "batch") + ": " + sql);
        LastError = null;
        bool err = false; int ret = 0;
        if (rpc || procDepth == 0) statementFailed = false;
        var saved = vars;
        vars = new(StringComparer.OrdinalIgnoreCase);
        if (ps != null) foreach (var kv in ps) vars[kv.Key] = kv.Value;
        try
        {
            var stmts = new Parser(Lexer.Lex(sql)).ParseAll();
            try { RunList(stmts, rpc); }
            catch (ReturnSignal r) { ret = r.Status; }
        }
        catch (Exception ex) when (ex is not ReturnSignal && ex is not BreakSignal)
        {
            err = true; Error(ex);
        }
        if (rpc)
        {
            W.ReturnStatus(ret);
            if (outs != null)
                for (int i = 0; i < outs.Count; i++)
                    if (outs[i].Output && vars.TryGetValue(outs[i].Name, out var v))
                        W.ReturnValue(i, outs[i].Name, outs[i].Type, Functions.ToClr(v.V, outs[i].Type));
            W.Done(TdsWriter.DONEPROC, err || statementFailed ? 2 : 0, 0, 0);
        }
        else W.Done(TdsWriter.DONE, err || statementFailed ? 2 : 0, 0, 0);
        vars = saved;
    }

    void Error(Exception ex)
    {
        int num = ex is TSqlException te ? te.Number : ex is SqliteException se ? MapSqliteError(se) : 245;
        string msg = ex is SqliteException se2 ? MapSqliteMessage(se2) : ex.Message;
        LastError = msg; lastErrorMessage = msg; lastErrorNumber = num;
        if (Trace) TraceOut.WriteLine("[" + Spid + "] error: " + ex);
        // Every error goes out with state 1 and severity 16, whereas SQL Server's severity and
        // state depend on the error.
        W.Message(true, num, 1, 16, msg);
    }

    static int MapSqliteError(SqliteException e)
    {
        // Any SQLite constraint failure other than UNIQUE or PRIMARY KEY, such as a CHECK or
        // FOREIGN KEY failure, is reported as 515. SQL Server reports those as 547, and a
        // duplicate in a unique index as 2601 rather than 2627.
        if (e.SqliteErrorCode == 19) return e.Message.Contains("UNIQUE") || e.Message.Contains("PRIMARY") ? 2627 : 515;
        if (e.Message.Contains("no such table")) return 208;
        if (e.Message.Contains("no such column")) return 207;
        if (e.Message.Contains("already exists")) return 2714;
        if (e.Message.Contains("ambiguous column name")) return 209;
        if (e.Message.Contains("maximum recursion")) return 530;
        if (e.Message.Contains("Conversion failed")) return 245;
        if (e.Message.Contains("duplicate column name")) return 2705;
        if (e.SqliteErrorCode == 5 || e.SqliteErrorCode == 6) return 1205;
        if (e.SqliteErrorCode == 9) return 3617;
        return 102;
    }
    static string MapSqliteMessage(SqliteException e)
    {
        var m = e.Message; var mm = Regex.Match(m, @"^SQLite Error \d+: '(.*)'\.?$", RegexOptions.Singleline); if (mm.Success) m = mm.Groups[1].Value;
        var nt = Regex.Match(m, "no such table: (?:main\\.)?(\\S+)");
        if (nt.Success) return "Invalid object name '" + nt.Groups[1].Value.Trim('\'') + "'.";
        var nc = Regex.Match(m, "no such column: (\\S+)");
        if (nc.Success) return "Invalid column name '" + nc.Groups[1].Value.Split('.').Last() + "'.";
        var am = Regex.Match(m, "ambiguous column name: (\\S+)");
        if (am.Success) return "Ambiguous column name '" + am.Groups[1].Value.Split('.').Last() + "'.";
        var dc = Regex.Match(m, "duplicate column name: (\\S+)");
        if (dc.Success) return "Column names in each table must be unique. Column name '" + dc.Groups[1].Value + "' is specified more than once.";
        var ae = Regex.Match(m, "^(?:table|index|view|trigger) \"?([^\" ]+)\"? already exists");
        if (ae.Success) return "There is already an object named '" + ae.Groups[1].Value + "' in the database.";
        if (e.SqliteErrorCode == 9) return "The request ran longer than " + RequestLimitMs / 1000 + " s and was stopped by the SQL Server stand-in.";
        if (m.Contains("UNIQUE constraint failed")) return "Violation of PRIMARY KEY or UNIQUE constraint. Cannot insert duplicate key (" + m + ").";
        if (m.Contains("NOT NULL constraint failed")) return "Cannot insert the value NULL into column (" + m + "); column does not allow nulls.";
        return m;
    }

    // A constraint violation ends its statement only, and the batch goes on (outside TRY), as in SQL Server.
    int tryDepth; bool statementFailed;
    void RunList(List<Stmt> list, bool rpc)
    {
        foreach (var s in list)
        {
            try { Run(s, rpc); }
            catch (SqliteException se) when (tryDepth == 0 && se.SqliteErrorCode == 19) { Error(se); statementFailed = true; }
        }
    }

    void Run(Stmt s, bool rpc)
    {
        switch (s)
        {
            case BlockStmt b:
                if (!b.Try) { RunList(b.Body, rpc); return; }
                Exception caught = null;
                tryDepth++;
                try { RunList(b.Body, rpc); }
                catch (Exception ex) when (ex is not ReturnSignal && ex is not BreakSignal) { caught = ex; }
                finally { tryDepth--; }
                if (caught != null)
                {
                    lastErrorMessage = caught is SqliteException cs ? MapSqliteMessage(cs) : caught.Message;
                    lastErrorNumber = caught is TSqlException te ? te.Number : caught is SqliteException cs2 ? MapSqliteError(cs2) : 50000;
                    if (b.Catch != null) RunList(b.Catch, rpc);
                }
                return;
            case IfStmt i:
                if (Cond(i.Cond)) Run(i.Then, rpc); else if (i.Else != null) Run(i.Else, rpc);
                return;
            case WhileStmt wh:
                for (int guard = 0; Cond(wh.Cond); guard++)
                {
                    // WHILE stops with an error after about a million passes, while SQL Server
                    // sets no such limit on a loop.
                    if (guard > 1000000) throw new TSqlException("WHILE loop ran too long.");
                    try { Run(wh.Body, rpc); }
                    catch (BreakSignal bs) { if (!bs.Continue) break; }
                }
                return;
            case SqlStmt q:
                RunSql(q.T, rpc); return;
        }
    }

    bool Cond(List<Tok> cond)
    {
        var sql = "SELECT CASE WHEN " + Tr.Emit(FixBlankVsNumber(Tr.Rewrite(cond))) + " THEN 1 ELSE 0 END";
        return Convert.ToInt64(Scalar(sql)) == 1;
    }

    void DoneCount(bool rpc, int cmd, long count, bool hasCount = true)
    {
        rowCount = count;
        // Under SET NOCOUNT ON the count is dropped only for statements other than SELECT (0xC1),
        // so a SELECT's DONE token keeps its row count, unlike SQL Server, which leaves the count
        // out for every statement.
        if (NoCount && cmd != 0xC1) hasCount = false;
        W.Done(rpc || procDepth > 0 ? TdsWriter.DONEINPROC : TdsWriter.DONE, 0x01 | (hasCount ? 0x10 : 0), cmd, hasCount ? count : 0);
    }

    // ------------------------------------------------------------ statements
    void RunSql(List<Tok> t, bool rpc)
    {
        if (t.Count == 0) return;
        string k = t[0].Up, k2 = t.Count > 1 ? t[1].Up : "";
        if (tranPending && (k is "INSERT" or "UPDATE" or "DELETE" or "MERGE" or "TRUNCATE" or "CREATE" or "ALTER" or "DROP" || k == "WITH" && BodyAfterCte(t) is int b && b >= 0 && !t[b].Is("SELECT"))) EnsureTran();
        switch (k)
        {
            case "SELECT":
                if (IsAssignSelect(t)) { AssignSelect(t); return; }
                if (IntoAt(t) > 0) { SelectInto(t, rpc); return; }
                Query(t, rpc); return;
            case "WITH":
                {
                    int body = BodyAfterCte(t);
                    if (body >= 0 && t[body].Is("SELECT")) Query(t, rpc);
                    else Dml(t, rpc, t[body].Up);
                    return;
                }
            case "INSERT": case "UPDATE": case "DELETE": case "MERGE": Dml(t, rpc, k); return;
            case "TRUNCATE":
                { var name = t.Skip(2).ToList(); Dml(new[] { new Tok(K.Word, "DELETE"), new Tok(K.Word, "FROM") }.Concat(name).ToList(), rpc, "DELETE"); return; }
            case "DECLARE": Declare(t); return;
            case "SET": Set(t, rpc); return;
            case "PRINT": { var v = Scalar("SELECT " + Tr.Emit(Tr.Rewrite(t.Skip(1).ToList()))); W.Message(false, 0, 1, 0, Convert.ToString(v, CultureInfo.InvariantCulture)); return; }
            case "RETURN":
                {
                    int st = 0;
                    if (t.Count > 1) st = Convert.ToInt32(Scalar("SELECT " + Tr.Emit(Tr.Rewrite(t.Skip(1).ToList()))) ?? 0);
                    throw new ReturnSignal { Status = st };
                }
            case "BREAK": throw new BreakSignal();
            case "CONTINUE": throw new BreakSignal { Continue = true };
            case "USE":
                {
                    var name = t[1].Text; var old = Db;
                    if (DbPath(name) == null && !name.Equals("master", StringComparison.OrdinalIgnoreCase)) throw new TSqlException("Database '" + name + "' does not exist. Make sure that the name is entered correctly.", 911);
                    Open(name);
                    W.EnvChange(1, Db, old);
                    return;
                }
            // BEGIN DISTRIBUTED TRANSACTION opens the same local transaction as BEGIN TRAN, and no
            // distributed coordinator takes part as it would in SQL Server.
            case "BEGIN": if (k2 == "TRAN" || k2 == "TRANSACTION" || k2 == "DISTRIBUTED") { Begin(); return; } break;
            case "COMMIT": if (TranCount == 0) throw new TSqlException("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3902); if (TranCount > 1) TranCount--; else Commit(); return;
            case "ROLLBACK": if (TranCount == 0) throw new TSqlException("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3903); Rollback(); return;
            // SAVE TRANSACTION sets no savepoint, and ROLLBACK above always ends the whole
            // transaction. In SQL Server, ROLLBACK TRANSACTION with a savepoint name undoes only
            // back to that savepoint and leaves the transaction open.
            case "SAVE": return;
            // These statements succeed without effect: permissions do not change, DBCC returns
            // nothing and WAITFOR does not wait, unlike in SQL Server.
            case "GRANT": case "DENY": case "REVOKE": case "DBCC": case "CHECKPOINT": case "WAITFOR": return;
            case "RAISERROR":
                {
                    var args = Tr.SplitTop(t.Skip(2).ToList(), ",");
                    // Only the first two arguments are used, and the state is ignored. The first
                    // is evaluated as the message text, so a message number is sent as its digits
                    // with number 50000 rather than looked up. Printf-style arguments are not put
                    // into %d or %s as SQL Server does.
                    string msg = Convert.ToString(Scalar("SELECT " + Tr.Emit(Tr.Rewrite(args[0]))));
                    int sev = args.Count > 1 ? Convert.ToInt32(Scalar("SELECT " + Tr.Emit(Tr.Rewrite(args[1].Where(x => !x.IsOp(")")).ToList())))) : 16;
                    // Severity 11 or higher throws, and outside TRY this ends the whole batch. In
                    // SQL Server, such a RAISERROR outside TRY sends the error and the batch goes
                    // on with the next statement.
                    if (sev >= 11) throw new TSqlException(msg, 50000);
                    W.Message(false, 50000, 1, (byte)sev, msg); return;
                }
            case "EXEC": case "EXECUTE": Execute(t, rpc); return;
            case "CREATE": Create(t, rpc); return;
            case "ALTER": Alter(t, rpc); return;
            case "DROP": Drop(t, rpc); return;
        }
        throw new TSqlException("Incorrect syntax near '" + t[0].Text + "' (statement not supported by the SQL Server stand-in).", 156);
    }

    static int BodyAfterCte(List<Tok> t)
    {
        int d = 0;
        for (int i = 1; i < t.Count; i++)
        {
            if (t[i].IsOp("(")) d++; else if (t[i].IsOp(")")) d--;
            else if (d == 0 && (t[i].Is("SELECT") || t[i].Is("INSERT") || t[i].Is("UPDATE") || t[i].Is("DELETE"))) return i;
        }
        return -1;
    }

    static bool IsAssignSelect(List<Tok> t)
    {
        int i = 1;
        if (i < t.Count && t[i].Is("TOP")) { i++; if (t[i].IsOp("(")) { while (!t[i].IsOp(")")) i++; } i++; }
        return i + 1 < t.Count && t[i].Kind == K.Var && !t[i].Text.StartsWith("@@") && t[i + 1].IsOp("=");
    }

    // SELECT @a = expr, @b = expr FROM ... : evaluated row by row in SQLite through tsql_setvar
    void AssignSelect(List<Tok> t)
    {
        var rw = FixBlankVsNumber(Tr.Rewrite(t));
        // the select list items "@v = expr" -> tsql_setvar('@v', expr); other @v -> tsql_getvar('@v')
        var outp = new List<Tok>();
        int d = 0; bool inList = true; bool itemStart = true;
        for (int i = 0; i < rw.Count; i++)
        {
            var x = rw[i];
            if (x.IsOp("(")) d++; else if (x.IsOp(")")) d--;
            if (d == 0 && (x.Is("FROM") || x.Is("WHERE") || x.Is("ORDER") || x.Is("GROUP") || x.Is("LIMIT") || x.Is("HAVING"))) inList = false;
            if (inList && d == 0 && itemStart && x.Kind == K.Var && i + 1 < rw.Count && rw[i + 1].IsOp("="))
            {
                // find the end of this item
                int e = i + 2, dd = 0;
                for (; e < rw.Count; e++)
                {
                    if (rw[e].IsOp("(")) dd++; else if (rw[e].IsOp(")")) dd--;
                    if (dd == 0 && (rw[e].IsOp(",") || rw[e].Is("FROM") || rw[e].Is("WHERE") || rw[e].Is("ORDER") || rw[e].Is("GROUP") || rw[e].Is("LIMIT") || rw[e].Is("HAVING"))) break;
                    if (dd < 0) break;
                }
                outp.Add(new Tok(K.Word, "tsql_setvar")); outp.Add(new Tok(K.Op, "(")); outp.Add(new Tok(K.Str, x.Text.ToLowerInvariant())); outp.Add(new Tok(K.Op, ","));
                outp.AddRange(GetVars(rw.GetRange(i + 2, e - i - 2)));
                outp.Add(new Tok(K.Op, ")"));
                i = e - 1; itemStart = false; continue;
            }
            itemStart = x.IsOp(",") || x.Is("SELECT") || (x.Is("TOP"));
            if (x.Kind == K.Var && !x.Text.StartsWith("@__")) { outp.AddRange(GetVars(new List<Tok> { x })); continue; }
            outp.Add(x);
        }
        var sql = Tr.Emit(outp);
        using var cmd = Lite.CreateCommand(); cmd.CommandText = sql; Bind(cmd, sql, null);
        long n = 0;
        using (var r = cmd.ExecuteReader()) while (r.Read()) n++;
        rowCount = n;
    }

    static List<Tok> GetVars(List<Tok> t)
    {
        var r = new List<Tok>();
        foreach (var x in t)
        {
            if (x.Kind == K.Var && !x.Text.StartsWith("@__") && !x.Text.StartsWith("@@"))
            { r.Add(new Tok(K.Word, "tsql_getvar")); r.Add(new Tok(K.Op, "(")); r.Add(new Tok(K.Str, x.Text.ToLowerInvariant())); r.Add(new Tok(K.Op, ")")); }
            else r.Add(x);
        }
        return r;
    }

    public object GetVar(string name) => vars.TryGetValue(name, out var v) ? ToLite(v.V) : throw new TSqlException("Must declare the scalar variable \"" + name + "\".", 137);
    public void SetVar(string name, object value)
    {
        if (!vars.TryGetValue(name, out var v)) throw new TSqlException("Must declare the scalar variable \"" + name + "\".", 137);
        v.V = Functions.Coerce(value, v.T);
    }
    public string ErrorMessage => lastErrorMessage;
    public int ErrorNumber => lastErrorNumber;

    void Declare(List<Tok> t)
    {
        foreach (var part in Tr.SplitTop(t.Skip(1).ToList(), ","))
        {
            if (part.Count == 0) continue;
            if (part[0].Kind != K.Var) throw new TSqlException("Incorrect syntax near 'DECLARE'.");
            int eq = Tr.FirstTopLevel(part, "=");
            var typeToks = part.Skip(1).Take((eq < 0 ? part.Count : eq) - 1).Where(x => !x.Is("AS")).ToList();
            // SQL Server supports both table variables and cursors, but here they are rejected.
            if (typeToks.Count > 0 && (typeToks[0].Is("TABLE") || typeToks[0].Is("CURSOR"))) throw new TSqlException("Table variables and cursors are not supported by the SQL Server stand-in.", 156);
            // Where ColType.FromDeclared gives null, the variable becomes nvarchar(4000). SQL
            // Server instead rejects a declaration whose data type it cannot find.
            var ct = ColType.FromDeclared(string.Join("", typeToks.Select(x => x.Text))) ?? new ColType { T = TT.NVarChar, MaxLen = 4000, Name = "nvarchar" };
            var v = new Var { T = ct };
            vars[part[0].Text] = v;
            if (eq >= 0) v.V = Functions.Coerce(Scalar("SELECT " + Tr.Emit(Tr.Rewrite(part.Skip(eq + 1).ToList()))), ct);
        }
    }

    void Set(List<Tok> t, bool rpc)
    {
        if (t.Count > 1 && t[1].Kind == K.Var)
        {
            string op = t[2].Text; List<Tok> expr = t.Skip(3).ToList();
            if ((op == "+" || op == "-" || op == "*" || op == "/") && t[3].IsOp("="))
            { expr = new List<Tok> { t[1], new Tok(K.Op, op), new Tok(K.Op, "(") }.Concat(t.Skip(4)).Append(new Tok(K.Op, ")")).ToList(); }
            SetVar(t[1].Text, Scalar("SELECT " + Tr.Emit(Tr.Rewrite(expr))));
            return;
        }
        string opt = t.Count > 1 ? t[1].Up : "";
        bool on = t.Count > 2 && t[^1].Is("ON");
        switch (opt)
        {
            case "NOCOUNT": NoCount = on; break;
            case "FMTONLY": FmtOnly = on; break;
            case "NO_BROWSETABLE": Browse = on; break;
            case "DATEFIRST": DateFirst = Convert.ToInt32(Scalar("SELECT " + Tr.Emit(Tr.Rewrite(t.Skip(2).ToList())))); break;
        }
        // other SET options (DATEFIRST, DATEFORMAT, ANSI_*, TRANSACTION ISOLATION LEVEL, ...) change nothing here
    }

    // ------------------------------------------------------------ queries
    void Query(List<Tok> t, bool rpc)
    {
        var rw = Tr.FixOrderByNames(FixBlankVsNumber(Tr.Rewrite(t)));
        if (rw[0].Is("WITH") && !(rw.Count > 1 && rw[1].Is("RECURSIVE"))) rw.Insert(1, new Tok(K.Word, "RECURSIVE"));
        rw = Tr.LimitRecursion(rw);
        var sql = Tr.Emit(rw[0].Is("SELECT") ? Tr.HoistOuterAggregates(rw) : rw);
        SendQuery(sql, rpc, rw);
    }

    // SQLSTANDIN_TRACE=1 prints each batch and translated statement to stderr; SQLSTANDIN_TRACE=<file> appends them there
    static readonly TextWriter TraceOut = Environment.GetEnvironmentVariable("SQLSTANDIN_TRACE") switch
    {
        null or "" or "0" => null, "1" => Console.Error, var f => TextWriter.Synchronized(new StreamWriter(f, true) { AutoFlush = true })
    };
    static bool Trace => TraceOut != null;

    public void SendQuery(string sql, bool rpc, List<Tok> rw = null)
    {
        if (Trace) TraceOut.WriteLine("[" + Spid + "] " + sql);
        using var cmd = Lite.CreateCommand(); cmd.CommandText = sql; Bind(cmd, sql, null);
        using var r = cmd.ExecuteReader();
        var cols = Describe(r);
        var inferred = new bool[cols.Count];
        if (rw != null && cols.Any(c => c.Type == null))
        {
            var its = ItemTypes(rw);
            if (its != null && its.Count == cols.Count)
                for (int i = 0; i < cols.Count; i++) if (cols[i].Type == null && its[i] != null) { cols[i].Type = its[i]; inferred[i] = true; }
            // SELECT * over a recursive CTE joined to a derived table: a computed column takes the type of
            // the derived table's item of its name (an all-NULL MAX(float) stays float, not text)
            if (its == null)
            {
                var sc = ScopeOf(rw);
                for (int i = 0; i < cols.Count; i++)
                    if (cols[i].Type == null && sc.Derived.Values.Select(dq => DerivedColType(dq, cols[i].Name)).FirstOrDefault(ct => ct != null) is ColType dt) { cols[i].Type = dt; inferred[i] = true; }
            }
        }
        var rows = new List<object[]>();
        if (!FmtOnly)
            while (r.Read())
            {
                var row = new object[r.FieldCount];
                r.GetValues(row);
                rows.Add(row);
            }
        // a type inferred from the statement that a value does not fit gives way to typing from the values
        for (int i = 0; i < cols.Count; i++)
            if (inferred[i] && rows.Any(row => row[i] != null && row[i] is not DBNull && Functions.ToClr(row[i], cols[i].Type) == null)) cols[i].Type = null;
        TypeUntyped(cols, rows);
        if (Trace) TraceOut.WriteLine("[" + Spid + "] -> " + rows.Count + " rows");
        W.ColMetadata(cols);
        if (Browse) W.BrowseInfo(cols);
        foreach (var row in rows)
        {
            for (int i = 0; i < row.Length; i++) row[i] = Functions.ToClr(row[i], cols[i].Type);
            W.Row(cols, row);
        }
        DoneCount(rpc, 0xC1, rows.Count);
    }

    static readonly Dictionary<string, (bool key, bool notnull, bool autoinc)> NoMeta = new();

    List<ResultCol> Describe(SqliteDataReader r)
    {
        var cols = new List<ResultCol>();
        System.Data.DataTable schema;
        // the reader's schema probes the base table of each column, which fails for a column of a
        // recursive CTE; such columns are typed from the select list or their values
        try { schema = r.GetSchemaTable(); }
        catch (SqliteException)
        {
            for (int i = 0; i < r.FieldCount; i++) cols.Add(new ResultCol { Name = r.GetName(i) });
            return cols;
        }
        for (int i = 0; i < r.FieldCount; i++)
        {
            var row = schema.Rows[i];
            string decl = row["DataTypeName"] as string;
            string table = row["BaseTableName"] as string, column = row["BaseColumnName"] as string;
            if (string.IsNullOrEmpty(table) || table.StartsWith("sqlite_") || table.StartsWith("pragma_")) { table = null; }
            var c = new ResultCol { Name = r.GetName(i), BaseTable = table, BaseColumn = table == null ? null : column };
            if (table != null)
            {
                c.IsKey = row["IsKey"] is bool k && k;
                c.Nullable = !(row["AllowDBNull"] is bool a && !a);
                c.Identity = (row["IsAutoIncrement"] is bool ai && ai) || (decl != null && decl.IndexOf("identity", StringComparison.OrdinalIgnoreCase) >= 0);
                if (decl == "INTEGER" && c.IsKey) c.Identity = true;
                c.Type = decl == "INTEGER" ? ColType.Of(TT.Int4) : ColType.FromDeclared(decl);
                // the reader gives the type without its arguments: decimal keeps its scale
                if (c.Type != null && c.Type.T == TT.Decimal && column != null) c.Type = ColType.FromDeclared(DeclOf(table, column)) ?? c.Type;
            }
            cols.Add(c);
        }
        return cols;
    }

    static readonly Regex IsoStored = new(@"^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}\.\d{3}$");
    static readonly Regex GuidStored = new(@"^[0-9A-F]{8}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{12}$");

    /// <summary>Types a computed column from its values.</summary>
    static void TypeUntyped(List<ResultCol> cols, List<object[]> rows)
    {
        for (int i = 0; i < cols.Count; i++)
        {
            if (cols[i].Type != null) continue;
            bool anyLong = false, anyDouble = false, anyText = false, anyBlob = false, allDate = true, allGuid = true, big = false; int maxLen = 0;
            bool any = false;
            foreach (var row in rows)
            {
                var v = row[i];
                if (v == null || v is DBNull) continue;
                any = true;
                switch (v)
                {
                    case long l: anyLong = true; if (l > int.MaxValue || l < int.MinValue) big = true; allDate = allGuid = false; break;
                    case double: anyDouble = true; allDate = allGuid = false; break;
                    case byte[]: anyBlob = true; allDate = allGuid = false; break;
                    case string s:
                        anyText = true; maxLen = Math.Max(maxLen, s.Length);
                        if (!IsoStored.IsMatch(s)) allDate = false;
                        if (!GuidStored.IsMatch(s)) allGuid = false;
                        break;
                }
            }
            ColType ct;
            if (!any) ct = new ColType { T = TT.NVarChar, MaxLen = 4000, Name = "nvarchar" };
            else if (anyText && allDate && !anyLong && !anyDouble) ct = ColType.Of(TT.DateTime);
            else if (anyText && allGuid && !anyLong && !anyDouble) ct = ColType.Of(TT.Guid);
            else if (anyText) ct = maxLen > 4000 ? ColType.Of(TT.NText) : new ColType { T = TT.NVarChar, MaxLen = 4000, Name = "nvarchar" };
            else if (anyBlob) ct = ColType.Of(TT.Image);
            else if (anyDouble) ct = ColType.Of(TT.Float8);
            else ct = big ? ColType.Of(TT.Int8) : ColType.Of(TT.Int4);
            cols[i].Type = ct;
        }
    }

    // ------------------------------------------------------------ DML
    void Dml(List<Tok> t, bool rpc, string kind)
    {
        if (FmtOnly) return;
        string sql;
        switch (kind)
        {
            case "INSERT": sql = TranslateInsert(t); break;
            case "UPDATE": sql = TranslateUpdate(t); break;
            case "DELETE": sql = TranslateDelete(t); break;
            // MERGE reaches this point and is rejected, although SQL Server supports it.
            default: throw new TSqlException(kind + " is not supported by the SQL Server stand-in.", 156);
        }
        if (Trace) TraceOut.WriteLine("[" + Spid + "] " + sql);
        using var cmd = Lite.CreateCommand(); cmd.CommandText = sql; Bind(cmd, sql, null, kind == "DELETE" ? null : TextColumnParams(t, kind)); cmd.CommandTimeout = 1;
        int n = Busy(() => cmd.ExecuteNonQuery());
        DoneCount(rpc, kind == "INSERT" ? 0xC3 : kind == "UPDATE" ? 0xC5 : 0xC4, n);
    }

    /// <summary>The parameters an INSERT or UPDATE stores in a text column: kept as sent, as SQL Server keeps nvarchar text
    /// (a GUID-looking value is normalised only where it meets a uniqueidentifier).</summary>
    HashSet<string> TextColumnParams(List<Tok> t, string kind)
    {
        var r = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        bool IsText(string tbl, string col) => ColType.FromDeclared(DeclOf(tbl, col))?.IsText == true;
        if (kind == "INSERT")
        {
            int open = t.FindIndex(x => x.IsOp("(")), vals = Tr.FirstTopLevel(t, "VALUES");
            if (open < 2 || vals < open || vals + 3 > t.Count || !t[open - 1].IsName) return r;
            var cols = Tr.SplitTop(t.GetRange(open + 1, vals - open - 2), ",");
            var exprs = Tr.SplitTop(t.GetRange(vals + 2, t.Count - vals - 3), ",");
            for (int i = 0; i < cols.Count && i < exprs.Count; i++)
                if (exprs[i].Count == 1 && exprs[i][0].Kind == K.Var && IsText(t[open - 1].Text, cols[i][^1].Text)) r.Add(exprs[i][0].Text);
        }
        else
        {
            int set = Tr.FirstTopLevel(t, "SET");
            if (set != 2) return r;
            foreach (var a in Tr.SplitTop(t.Skip(set + 1).TakeWhile(x => !x.Is("WHERE") && !x.Is("FROM")).ToList(), ","))
                if (a.Count == 3 && a[1].IsOp("=") && a[2].Kind == K.Var && IsText(t[1].Text, a[0].Text)) r.Add(a[2].Text);
        }
        return r;
    }

    string Cte(List<Tok> t, out List<Tok> rest)
    {
        rest = t;
        if (!t[0].Is("WITH")) return "";
        int b = BodyAfterCte(t);
        rest = t.Skip(b).ToList();
        var head = t.Take(b).ToList();
        var ctes = new List<Tok> { new Tok(K.Word, "WITH"), new Tok(K.Word, "RECURSIVE") };
        ctes.AddRange(Tr.Rewrite(head.Skip(head.Count > 1 && head[1].Is("RECURSIVE") ? 2 : 1).ToList()));
        return Tr.Emit(Tr.LimitRecursion(ctes)) + " ";
    }

    string TranslateInsert(List<Tok> t0)
    {
        var cte = Cte(t0, out var t);
        var rw = FixBlankVsNumber(Tr.Rewrite(t));
        if (!rw[1].Is("INTO")) rw.Insert(1, new Tok(K.Word, "INTO"));
        rw = FixInsertValues(rw);
        int ex = Tr.FirstTopLevel(rw, "EXEC"); if (ex < 0) ex = Tr.FirstTopLevel(rw, "EXECUTE");
        // INSERT ... EXEC is rejected here, although SQL Server supports it.
        if (ex >= 0) throw new TSqlException("INSERT ... EXEC is not supported by the SQL Server stand-in.", 156);
        return cte + Tr.Emit(rw);
    }

    /// <summary>A table reference in a FROM list: its name, alias and position.</summary>
    class TRef { public string Name, Alias; }

    static List<TRef> FromRefs(List<Tok> from)
    {
        var refs = new List<TRef>(); int d = 0; bool expect = true;
        for (int i = 0; i < from.Count; i++)
        {
            var x = from[i];
            if (x.IsOp("(")) { if (d == 0 && expect) { int c = i, dd = 0; for (; c < from.Count; c++) { if (from[c].IsOp("(")) dd++; else if (from[c].IsOp(")")) { dd--; if (dd == 0) break; } } i = c; expect = false; ReadAlias(from, ref i, null, refs); continue; } d++; continue; }
            if (x.IsOp(")")) { d--; continue; }
            if (d > 0) continue;
            if (x.IsOp(",") || x.Is("JOIN")) { expect = true; continue; }
            if (expect && x.IsName && !x.Is("INNER") && !x.Is("LEFT") && !x.Is("RIGHT") && !x.Is("OUTER") && !x.Is("CROSS") && !x.Is("FULL"))
            {
                string name = x.Text;
                while (i + 2 < from.Count && from[i + 1].IsOp(".")) { i += 2; name = from[i].Text; }
                expect = false;
                ReadAlias(from, ref i, name, refs);
            }
        }
        return refs;
    }
    static void ReadAlias(List<Tok> from, ref int i, string name, List<TRef> refs)
    {
        string alias = null;
        int j = i + 1;
        if (j < from.Count && from[j].Is("AS")) j++;
        if (j < from.Count && from[j].IsName && !Kw(from[j])) { alias = from[j].Text; i = j; }
        refs.Add(new TRef { Name = name, Alias = alias });
    }
    static bool Kw(Tok t) => t.Kind == K.Word && new[] { "ON", "JOIN", "INNER", "LEFT", "RIGHT", "OUTER", "CROSS", "FULL", "WHERE", "GROUP", "ORDER", "HAVING", "UNION", "SET", "LIMIT", "OPTION" }.Contains(t.Up);

    static string Q(string name) => "\"" + name.Replace("\"", "\"\"") + "\"";

    string TranslateUpdate(List<Tok> t0)
    {
        var cte = Cte(t0, out var t);
        var rw = FixBlankVsNumber(Tr.Rewrite(t));
        int set = Tr.FirstTopLevel(rw, "SET");
        if (set < 0) throw new TSqlException("Incorrect syntax near 'UPDATE'.");
        var target = rw.GetRange(1, set - 1).Where(x => !x.IsOp(".")).ToList();
        if (target.Count > 0 && target[0].Is("LIMIT")) target = target.Skip(2).ToList();
        string tgt = target.Count > 0 ? target[^1].Text : "";
        if (target.Count > 1 && !target[^2].IsOp(".") && target.Count == 2) tgt = target[0].Text; // "UPDATE t alias" is not T-SQL; keep name
        int from = Tr.FirstTopLevel(rw, "FROM", set), where = Tr.FirstTopLevel(rw, "WHERE", set);
        int setEnd = from >= 0 ? from : where >= 0 ? where : rw.Count;
        var assigns = Tr.SplitTop(rw.GetRange(set + 1, setEnd - set - 1), ",");
        var cols = new List<string>(); var exprs = new List<List<Tok>>();
        foreach (var a in assigns)
        {
            int eq = Tr.FirstTopLevel(a, "=");
            if (eq < 0) throw new TSqlException("Incorrect syntax near 'SET'.");
            var lhs = a.Take(eq).ToList();
            var rhs = a.Skip(eq + 1).ToList();
            if (lhs.Count == 2 && lhs[1].IsOp("=") == false && (lhs[1].IsOp("+") || lhs[1].IsOp("-")))
            { rhs = new List<Tok> { lhs[0], lhs[1], new Tok(K.Op, "(") }.Concat(rhs).Append(new Tok(K.Op, ")")).ToList(); lhs = lhs.Take(1).ToList(); }
            // SQL Server allows SET @variable = expression in an UPDATE, but here it is rejected.
            if (lhs.Count == 1 && lhs[0].Kind == K.Var) throw new TSqlException("UPDATE ... SET @variable is not supported by the SQL Server stand-in.", 156);
            // an aggregate outside a subquery (SQL Server's Msg 157)
            var sub = new Stack<bool>();
            for (int k = 0; k + 1 < rhs.Count; k++)
                if (rhs[k].IsOp("(")) sub.Push(rhs[k + 1].Is("SELECT") || sub.Count > 0 && sub.Peek()); else if (rhs[k].IsOp(")")) sub.TryPop(out _);
                else if (!(sub.Count > 0 && sub.Peek()) && rhs[k + 1].IsOp("(") && (rhs[k].Is("SUM") || rhs[k].Is("COUNT") || rhs[k].Is("AVG") || rhs[k].Is("MIN") || rhs[k].Is("MAX")))
                    throw new TSqlException("An aggregate may not appear in the set list of an UPDATE statement.", 157);
            cols.Add(lhs[^1].Text); exprs.Add(rhs);
        }
        var whereToks = where >= 0 ? rw.Skip(where + 1).ToList() : null;
        if (from < 0)
        {
            var sb = new StringBuilder(cte + "UPDATE " + Q(tgt) + " SET ");
            sb.Append(string.Join(", ", cols.Select((c, i) => Q(c) + " = " + Tr.Emit(exprs[i]))));
            if (whereToks != null) sb.Append(" WHERE " + Tr.Emit(whereToks));
            return sb.ToString();
        }
        var fromToks = rw.GetRange(from + 1, (where >= 0 ? where : rw.Count) - from - 1);
        var refs = FromRefs(fromToks);
        var hit = refs.FirstOrDefault(r => string.Equals(r.Alias, tgt, StringComparison.OrdinalIgnoreCase))
               ?? refs.FirstOrDefault(r => r.Alias == null && string.Equals(r.Name, tgt, StringComparison.OrdinalIgnoreCase));
        // a table named once in FROM is the target even under an alias, as in SQL Server
        var named = refs.Where(r => string.Equals(r.Name, tgt, StringComparison.OrdinalIgnoreCase)).ToList();
        if (hit == null && named.Count == 1) hit = named[0];
        string f = Tr.Emit(fromToks), w = whereToks != null ? "(" + Tr.Emit(whereToks) + ")" : "1";
        string list = "(" + string.Join(", ", cols.Select(Q)) + ")";
        string vals = string.Join(", ", exprs.Select(e => Tr.Emit(e)));
        if (hit == null)
            return cte + "UPDATE " + Q(tgt) + " SET " + list + " = (SELECT " + vals + " FROM " + f + " WHERE " + w + " LIMIT 1) WHERE EXISTS (SELECT 1 FROM " + f + " WHERE " + w + ")";
        string refName = Q(hit.Alias ?? hit.Name);
        return cte + "UPDATE " + Q(hit.Name) + " AS __u SET " + list + " = (SELECT " + vals + " FROM " + f + " WHERE " + refName + ".rowid = __u.rowid AND " + w + " LIMIT 1) WHERE __u.rowid IN (SELECT " + refName + ".rowid FROM " + f + " WHERE " + w + ")";
    }

    string TranslateDelete(List<Tok> t0)
    {
        var cte = Cte(t0, out var t);
        var rw = FixBlankVsNumber(Tr.Rewrite(t));
        int i = 1;
        if (i < rw.Count && rw[i].Is("LIMIT")) i += 2;
        if (i < rw.Count && rw[i].Is("FROM")) i++;
        string tgt = rw[i].Text;
        while (i + 2 < rw.Count && rw[i + 1].IsOp(".")) { i += 2; tgt = rw[i].Text; }
        i++;
        int where = Tr.FirstTopLevel(rw, "WHERE", i);
        var whereToks = where >= 0 ? rw.Skip(where + 1).ToList() : null;
        if (i < rw.Count && rw[i].Is("FROM"))
        {
            var fromToks = rw.GetRange(i + 1, (where >= 0 ? where : rw.Count) - i - 1);
            var refs = FromRefs(fromToks);
            var hit = refs.FirstOrDefault(r => string.Equals(r.Alias, tgt, StringComparison.OrdinalIgnoreCase))
                   ?? refs.FirstOrDefault(r => string.Equals(r.Name, tgt, StringComparison.OrdinalIgnoreCase));
            if (hit == null) throw new TSqlException("The object '" + tgt + "' is not in the FROM clause.", 4104);
            string refName = Q(hit.Alias ?? hit.Name);
            return cte + "DELETE FROM " + Q(hit.Name) + " WHERE rowid IN (SELECT " + refName + ".rowid FROM " + Tr.Emit(fromToks) + (whereToks != null ? " WHERE " + Tr.Emit(whereToks) : "") + ")";
        }
        // DELETE FROM t alias WHERE ... (alias allowed)
        string alias = i < rw.Count && rw[i].IsName && !rw[i].Is("WHERE") ? rw[i].Text : null;
        return cte + "DELETE FROM " + Q(tgt) + (alias != null ? " AS " + Q(alias) : "") + (whereToks != null ? " WHERE " + Tr.Emit(whereToks) : "");
    }

    // ------------------------------------------------------------ transactions
    // A transaction takes SQLite's write lock at its first write (as SQL Server takes locks only as
    // statements touch rows), so a transaction that has only begun or read blocks no other connection.
    bool tranPending;
    void EnsureTran()
    {
        if (TranCount > 0 && tranPending)
        {
            using var cmd = Lite.CreateCommand(); cmd.CommandText = "BEGIN IMMEDIATE"; cmd.CommandTimeout = 1;
            Busy(() => cmd.ExecuteNonQuery());
            tranPending = false; lock (Writers) Writers[dbPath] = this;
        }
    }

    // SQL Server locks rows, SQLite the whole file: a connection that leaves its transaction open (the web app's
    // Session("cnGlobal"), or a transaction the program never ends) would make every other writer wait. A writer
    // kept waiting on the lock for a second makes a holder that has been idle (no request running) for a second
    // commit what it has written so far; the holder's transaction goes on and takes the lock again at its next write.
    public readonly object Gate = new();          // held by the session while it runs a request
    public long IdleSince = Environment.TickCount64;
    string dbPath;
    static readonly Dictionary<string, Engine> Writers = new(StringComparer.Ordinal); // database file -> engine in a write transaction

    /// <summary>Runs a write whose command waits about a second for the lock, retrying for up to 60 s and making an idle
    /// holder of the lock commit between tries.</summary>
    T Busy<T>(Func<T> write)
    {
        long start = Environment.TickCount64;
        while (true)
        {
            try { return write(); }
            catch (SqliteException e) when ((e.SqliteErrorCode == 5 || e.SqliteErrorCode == 6) && Environment.TickCount64 - start < 60000) { YieldIdleWriter(); }
        }
    }

    void YieldIdleWriter()
    {
        Engine h;
        lock (Writers) if (!Writers.TryGetValue(dbPath, out h) || h == this) return;
        if (!Monitor.TryEnter(h.Gate)) return;
        try
        {
            if (h.RequestStart != 0 || Environment.TickCount64 - h.IdleSince < 1000 || h.TranCount == 0 || h.tranPending) return;
            // The holder's writes so far become permanent, so a later ROLLBACK in that session
            // undoes only what it writes after this. In SQL Server, a transaction is never
            // committed by another session.
            h.Exec("COMMIT"); h.tranPending = true;
            lock (Writers) if (Writers.TryGetValue(dbPath, out var x) && x == h) Writers.Remove(dbPath);
            if (Trace) TraceOut.WriteLine("[" + Spid + "] made idle session " + h.Spid + " commit its open transaction");
        }
        catch (SqliteException) { }
        finally { Monitor.Exit(h.Gate); }
    }

    void LeftWriteLock() { lock (Writers) if (dbPath != null && Writers.TryGetValue(dbPath, out var x) && x == this) Writers.Remove(dbPath); }

    public void Begin()
    {
        if (TranCount == 0)
        {
            tranPending = true;
            tranDesc = Interlocked.Increment(ref lastDesc);
            W.EnvChangeBin(8, BitConverter.GetBytes(tranDesc), Array.Empty<byte>());
        }
        TranCount++;
    }
    static long lastDesc = 0x1000;
    public void Commit()
    {
        if (TranCount == 0) throw new TSqlException("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3902);
        if (!tranPending) Exec("COMMIT");
        TranCount = 0; tranPending = false; LeftWriteLock();
        W.EnvChangeBin(9, Array.Empty<byte>(), BitConverter.GetBytes(tranDesc));
    }
    public void Rollback()
    {
        if (TranCount == 0) return;
        if (!tranPending) try { Exec("ROLLBACK"); } catch (SqliteException) { }
        TranCount = 0; tranPending = false; LeftWriteLock();
        W?.EnvChangeBin(10, Array.Empty<byte>(), BitConverter.GetBytes(tranDesc));
    }

    public void ResetSession(bool keepTran)
    {
        if (TranCount > 0 && !keepTran) { var w = W; W = new TdsWriter(); Rollback(); W = w; }
        NoCount = FmtOnly = Browse = false; DateFirst = 7;
        if (!string.Equals(Db, LoginDb, StringComparison.OrdinalIgnoreCase)) Open(LoginDb);
    }
}

static class Ext
{
    public static TR Let<T, TR>(this T v, Func<T, TR> f) => f(v);
}
