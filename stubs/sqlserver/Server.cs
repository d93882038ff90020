// Stand-in for Microsoft SQL Server for this project's tests and start.
// Server.cs: the command line, the TCP listener and one session per client connection (PRELOGIN,
// LOGIN7, SQLBatch, RPC, TransMgr, Attention). Statements run in Engine.cs.
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

/// <summary>
/// Accepts TDS clients over TCP and gives each connection its own thread and Session, which answers
/// prelogin and login and then passes batches, RPC calls and transaction requests to an Engine
/// under its Gate lock; with --load it instead runs a GO-split script into a database file and
/// exits.
/// </summary>
public static class Program
{
    public static string DataDir = Path.GetFullPath("run/sqldata");
    public static int Spids = 50;

    public static int Main(string[] args)
    {
        int port = 1433; string loadDb = null, loadFile = null;
        for (int i = 0; i < args.Length; i++)
        {
            switch (args[i])
            {
                case "--port": port = int.Parse(args[++i]); break;
                case "--data": DataDir = Path.GetFullPath(args[++i]); break;
                case "--load": loadDb = args[++i]; loadFile = args[++i]; break;
                default: Console.Error.WriteLine("usage: sqlserver.sh [--port N] [--data DIR] [--load DBNAME FILE.sql]"); return 2;
            }
        }
        Directory.CreateDirectory(DataDir);
        SQLitePCL.Batteries_V2.Init();
        if (loadDb != null) return Load(loadDb, loadFile);

        // Binds only the loopback address, so unlike SQL Server no other machine can connect.
        var l = new TcpListener(IPAddress.Loopback, port);
        l.Start();
        Console.WriteLine("SQL Server stand-in (TDS on SQLite), data in " + DataDir);
        Console.WriteLine("listening on 127.0.0.1:" + port);
        Console.Out.Flush();
        while (true)
        {
            var c = l.AcceptTcpClient();
            c.NoDelay = true;
            var th = new Thread(() => new Session(c, Interlocked.Increment(ref Spids)).Run()) { IsBackground = true };
            th.Start();
        }
    }

    /// <summary>Runs a T-SQL file, split on GO lines, into DATA/DBNAME.db.</summary>
    static int Load(string db, string file)
    {
        var e = new Engine(null);
        var path = Engine.DbPath(db);
        if (path == null) { path = Path.Combine(DataDir, db + ".db"); Engine.CreateDbFile(path); }
        e.Open(db);
        int n = 0;
        foreach (var batch in Lexer.SplitGo(File.ReadAllText(file)))
        {
            n++;
            var w = new TdsWriter(); e.W = w;
            e.RunBatch(batch, null, false);
            if (e.LastError != null) { Console.Error.WriteLine("batch " + n + ": " + e.LastError); return 1; }
        }
        if (e.TranCount > 0) e.Commit();
        Console.WriteLine("loaded " + n + " batches into " + path);
        return 0;
    }
}

public class Session
{
    readonly TcpClient client; readonly TdsConn io; readonly int spid;
    Engine eng;
    public Session(TcpClient c, int spid) { client = c; io = new TdsConn(c.GetStream()); this.spid = spid; }

    public void Run()
    {
        try
        {
            while (true)
            {
                var (type, status, body) = io.ReadMessage();
                switch (type)
                {
                    case 18: PreLogin(body); break;
                    case 16: if (!Login(body)) return; break;
                    case 1: lock (eng.Gate) { Batch(body, status); eng.IdleSince = Environment.TickCount64; } break;
                    case 3: lock (eng.Gate) { Rpc(body, status); eng.IdleSince = Environment.TickCount64; } break;
                    case 14: lock (eng.Gate) { TransMgr(body, status); eng.IdleSince = Environment.TickCount64; } break;
                    // Attention is read only after the previous request has finished and is just
                    // acknowledged, so unlike SQL Server it never cancels a running batch.
                    case 6: { var w = new TdsWriter(); w.Done(TdsWriter.DONE, 0x20, 0, 0); io.Send(4, w.Ms.ToArray()); break; }
                    default: { var w = new TdsWriter(); w.Message(true, 40000, 1, 16, "Unsupported TDS message type " + type); w.Done(TdsWriter.DONE, 2, 0, 0); io.Send(4, w.Ms.ToArray()); break; }
                }
            }
        }
        catch (EndOfStreamException) { }
        catch (IOException) { }
        catch (Exception ex) { Console.Error.WriteLine("session " + spid + ": " + ex); }
        finally
        {
            try { if (eng != null) lock (eng.Gate) eng.Close(); } catch { }
            try { client.Close(); } catch { }
        }
    }

    void PreLogin(byte[] body)
    {
        // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
        var w = new TdsWriter();
        int hdr = 5 * 5 + 1; int off = hdr;
        void Opt(byte tok, int len) { w.B(tok); w.B((byte)(off >> 8)); w.B((byte)off); w.B((byte)(len >> 8)); w.B((byte)len); off += len; }
        Opt(0, 6); Opt(1, 1); Opt(2, 1); Opt(3, 4); Opt(4, 1); w.B(0xFF);
        w.Bytes(new byte[] { 15, 0, 0x0F, 0xA0, 0, 0 }); w.B(2); w.B(0); w.I32(spid); w.B(0);
        io.Send(4, w.Ms.ToArray());
    }

    bool Login(byte[] b)
    {
        var r = new TdsReader(b);
        int packetSize = BitConverter.ToInt32(b, 8);
        string Field(int offPos)
        {
            int o = b[offPos] | b[offPos + 1] << 8, n = b[offPos + 2] | b[offPos + 3] << 8;
            return n == 0 ? "" : Encoding.Unicode.GetString(b, o, n * 2);
        }
        // The password field is never read, so any password is accepted, unlike SQL Server, which
        // fails a login with wrong credentials with error 18456.
        string user = Field(36 + 4);
        string db = Field(36 + 32);
        if (string.IsNullOrEmpty(db)) db = "master";
        var w = new TdsWriter();
        eng = new Engine(w) { Spid = spid, User = user };
        if (Engine.DbPath(db) == null && !db.Equals("master", StringComparison.OrdinalIgnoreCase))
        {
            w.Message(true, 4060, 1, 11, "Cannot open database \"" + db + "\" requested by the login. The login failed.");
            w.Message(true, 18456, 1, 14, "Login failed for user '" + user + "'.");
            w.Done(TdsWriter.DONE, 2, 0, 0);
            io.Send(4, w.Ms.ToArray());
            return false;
        }
        eng.Open(db);
        eng.LoginDb = eng.Db;
        w.EnvChange(1, eng.Db, "master");
        w.B(0xE3); w.U16(3 + 5); w.B(7); w.B(5); w.Bytes(TdsWriter.Collation); w.B(0);
        w.EnvChange(2, "us_english", "");
        w.Message(false, 5701, 2, 0, "Changed database context to '" + eng.Db + "'.");
        w.LoginAck();
        if (packetSize < 512 || packetSize > 32767) packetSize = 4096;
        w.EnvChange(4, packetSize.ToString(), "4096");
        w.Done(TdsWriter.DONE, 0, 0, 0);
        io.Send(4, w.Ms.ToArray());
        io.PacketSize = packetSize;
        return true;
    }

    void Reset(byte status)
    {
        if ((status & 0x08) != 0 || (status & 0x10) != 0) eng.ResetSession((status & 0x10) == 0);
    }

    void Batch(byte[] body, byte status)
    {
        var r = new TdsReader(body); r.SkipAllHeaders();
        var sql = Encoding.Unicode.GetString(body, r.Pos, body.Length - r.Pos);
        var w = new TdsWriter(); eng.W = w;
        Reset(status);
        eng.RequestStart = Environment.TickCount64;
        try { eng.RunBatch(sql, null, false); } finally { eng.RequestStart = 0; }
        io.Send(4, w.Ms.ToArray());
    }

    void Rpc(byte[] body, byte status)
    {
        var w = new TdsWriter(); eng.W = w;
        Reset(status);
        var r = new TdsReader(body); r.SkipAllHeaders();
        try
        {
            while (!r.Eof)
            {
                int nameLen = r.U16(); string proc; int procId = 0;
                if (nameLen == 0xFFFF) { procId = r.U16(); proc = null; } else proc = r.Ucs2(nameLen);
                r.U16(); // option flags
                var ps = new List<Param>();
                while (!r.Eof && r.Buf[r.Pos] != 0x80 && r.Buf[r.Pos] != 0xFF && r.Buf[r.Pos] != 0xFE)
                {
                    var p = new Param { Name = r.BVarChar().Trim() };
                    byte st = r.B(); p.Output = (st & 1) != 0;
                    p.Type = r.ReadTypeInfo();
                    p.Value = r.ReadValue(p.Type);
                    ps.Add(p);
                }
                if (!r.Eof) r.B();
                eng.RequestStart = Environment.TickCount64;
                try { eng.RunRpc(proc, procId, ps); } finally { eng.RequestStart = 0; }
            }
        }
        catch (NotSupportedException ex)
        {
            w.Message(true, 8009, 1, 16, ex.Message); w.Done(TdsWriter.DONEPROC, 2, 0, 0);
        }
        io.Send(4, w.Ms.ToArray());
    }

    void TransMgr(byte[] body, byte status)
    {
        var w = new TdsWriter(); eng.W = w;
        Reset(status);
        var r = new TdsReader(body); r.SkipAllHeaders();
        int req = r.U16();
        try
        {
            switch (req)
            {
                case 5: eng.Begin(); break;
                case 7: eng.Commit(); break;
                case 8: eng.Rollback(); break;
                // SQL Server would record a savepoint here; this accepts the request and saves
                // nothing.
                case 9: break; // save point
                case 0:
                    {
                        // get DTC address: a one-row result holding an empty address (no DTC here)
                        var col = new List<ResultCol> { new ResultCol { Name = "", Type = new ColType { T = TT.VarBinary, MaxLen = 8000, Name = "varbinary" } } };
                        w.ColMetadata(col); w.Row(col, new object[] { Array.Empty<byte>() });
                        w.Done(TdsWriter.DONE, 0x10, 0xC1, 1); io.Send(4, w.Ms.ToArray()); return;
                    }
                case 1: break; // propagate a distributed transaction: nothing to join
                default: throw new TSqlException("Transaction request " + req + " is not supported.", 3930);
            }
            w.Done(TdsWriter.DONE, 0, 0, 0);
        }
        catch (Exception ex)
        {
            w.Message(true, ex is TSqlException te ? te.Number : 3902, 1, 16, ex.Message); w.Done(TdsWriter.DONE, 2, 0, 0);
        }
        io.Send(4, w.Ms.ToArray());
    }
}

public class Param
{
    public string Name; public bool Output; public ColType Type; public object Value;
}
