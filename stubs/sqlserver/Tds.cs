// Stand-in for Microsoft SQL Server for this project's tests and start.
// Tds.cs: the TDS 7.4 wire format (packets, tokens, typed values) as System.Data.SqlClient uses it.
using System.Globalization;
using System.Net.Sockets;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

/// <summary>The TDS type a result column or parameter is sent with.</summary>
public enum TT { Guid, Int1, Int2, Int4, Int8, Bit, Float4, Float8, Money, SmallMoney, Decimal, DateTime, SmallDateTime, Date, DateTime2, NVarChar, VarChar, NText, Text, Image, VarBinary, Variant }

/// <summary>
/// Builds and parses the TDS bytes that SqlClient exchanges with the server. ColType maps a
/// declared T-SQL type to one of the few wire types that TT names. TdsWriter appends little-endian
/// fields and whole tokens (login ack, messages, column metadata, rows, output parameters) to its
/// MemoryStream. TdsReader walks a received body by moving Pos. Row encodes each value from the
/// same ColType that ColMetadata described, so both must get the same column list. TdsConn cuts a
/// finished body into packets and joins incoming packets until the end-of-message status bit.
/// </summary>
public class ColType
{
    public TT T;
    public int MaxLen;      // chars for NVarChar, bytes for VarBinary; -1 = max
    public byte Prec = 18, Scale;
    public string Name;     // T-SQL type name

    public static ColType Of(TT t) => new ColType { T = t, Name = t.ToString().ToLowerInvariant() };

    /// <summary>Maps a declared T-SQL type ("nvarchar(50)", "money", "int") to its TDS form.</summary>
    public static ColType FromDeclared(string decl)
    {
        if (string.IsNullOrWhiteSpace(decl)) return null;
        string d = decl.Trim().ToLowerInvariant().Replace("[", "").Replace("]", "");
        string baseName = d; string args = null;
        int p = d.IndexOf('(');
        if (p >= 0) { baseName = d.Substring(0, p).Trim(); int q = d.IndexOf(')', p); args = d.Substring(p + 1, (q > p ? q : d.Length) - p - 1); }
        baseName = baseName.Replace(" identity", "").Trim();
        if (baseName.StartsWith("dbo.")) baseName = baseName.Substring(4);
        int n = 0; bool max = false;
        if (args != null) { var a = args.Split(','); if (a[0].Trim() == "max" || a[0].Trim() == "-1") max = true; else int.TryParse(a[0].Trim(), out n); }
        var c = new ColType { Name = baseName };
        switch (baseName)
        {
            case "uniqueidentifier": c.T = TT.Guid; break;
            case "int": case "integer": c.T = TT.Int4; break;
            case "smallint": c.T = TT.Int2; break;
            case "tinyint": c.T = TT.Int1; break;
            case "bigint": c.T = TT.Int8; break;
            case "bit": c.T = TT.Bit; break;
            case "float": c.T = TT.Float8; break;
            case "real": c.T = TT.Float4; break;
            case "money": c.T = TT.Money; break;
            case "smallmoney": c.T = TT.SmallMoney; break;
            case "decimal": case "numeric":
                c.T = TT.Decimal; c.Prec = 18; c.Scale = 0;
                if (args != null) { var a = args.Split(','); byte.TryParse(a[0].Trim(), out c.Prec); if (a.Length > 1) byte.TryParse(a[1].Trim(), out c.Scale); }
                break;
            case "datetime": c.T = TT.DateTime; break;
            case "smalldatetime": c.T = TT.SmallDateTime; break;
            case "date": c.T = TT.Date; break;
            // datetimeoffset becomes DateTime2 here, so its offset is lost, while SQL Server has a
            // separate datetimeoffset type.
            case "datetime2": case "datetimeoffset": c.T = TT.DateTime2; break;
            // varchar, char, xml and time all become Unicode text here, while SQL Server keeps
            // single-byte varchar and char and has its own time type.
            case "nvarchar": case "nchar": case "varchar": case "char": case "sysname": case "xml": case "time":
                if (baseName == "sysname") n = 128;
                if (max || n > 4000 || baseName == "xml") { c.T = TT.NText; }
                else { c.T = TT.NVarChar; c.MaxLen = n <= 0 ? (args == null && (baseName == "char" || baseName == "nchar") ? 1 : 4000) : n; }
                break;
            case "ntext": case "text": c.T = TT.NText; break;
            case "image": c.T = TT.Image; break;
            case "varbinary": case "binary": case "timestamp": case "rowversion":
                if (max || n == 0 && args != null) c.T = TT.Image; else { c.T = TT.VarBinary; c.MaxLen = n <= 0 ? (baseName == "timestamp" || baseName == "rowversion" ? 8 : 8000) : n; }
                break;
            case "sql_variant": c.T = TT.Variant; break;
            default: return null;
        }
        return c;
    }

    public bool IsText => T == TT.NVarChar || T == TT.VarChar || T == TT.NText || T == TT.Text;
    public bool IsDate => T == TT.DateTime || T == TT.SmallDateTime || T == TT.Date || T == TT.DateTime2;
}

public class TdsWriter
{
    public MemoryStream Ms = new MemoryStream();
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    public void B(byte b) => Ms.WriteByte(b);
    public void Bytes(byte[] b) => Ms.Write(b, 0, b.Length);
    public void U16(int v) { B((byte)v); B((byte)(v >> 8)); }
    public void I32(int v) { U16(v & 0xFFFF); U16((v >> 16) & 0xFFFF); }
    public void I64(long v) { I32((int)v); I32((int)(v >> 32)); }
    public void BVarChar(string s) { s ??= ""; B((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void UsVarChar(string s) { s ??= ""; U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

    // ---- tokens ----
    public void EnvChange(byte type, string nv, string ov)
    {
        var nb = Encoding.Unicode.GetBytes(nv ?? ""); var ob = Encoding.Unicode.GetBytes(ov ?? "");
        B(0xE3); U16(3 + nb.Length + ob.Length); B(type);
        B((byte)(nv ?? "").Length); Bytes(nb); B((byte)(ov ?? "").Length); Bytes(ob);
    }
    public void EnvChangeBin(byte type, byte[] nv, byte[] ov)
    {
        B(0xE3); U16(3 + nv.Length + ov.Length); B(type);
        B((byte)nv.Length); Bytes(nv); B((byte)ov.Length); Bytes(ov);
    }
    /// <summary>
    /// The acknowledgement always gives the same program name and version, whatever the client
    /// sent.
    /// </summary>
    public void LoginAck()
    {
        string prog = "Microsoft SQL Server";
        B(0xAD); U16(1 + 4 + 1 + prog.Length * 2 + 4);
        B(1); B(0x74); B(0x00); B(0x00); B(0x04);
        BVarChar(prog); B(15); B(0); B(0x0F); B(0xA0);
    }
    public void Message(bool error, int number, byte state, byte cls, string msg, string proc = "", int line = 1)
    {
        msg ??= "";
        // Message text longer than 4000 characters is cut to 4000 before it is sent.
        if (msg.Length > 4000) msg = msg.Substring(0, 4000);
        // Every info and error token names this one fixed server.
        string server = "STANDIN";
        B(error ? (byte)0xAA : (byte)0xAB);
        U16(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + proc.Length * 2 + 4);
        I32(number); B(state); B(cls); UsVarChar(msg); BVarChar(server); BVarChar(proc); I32(line);
    }
    public const byte DONE = 0xFD, DONEPROC = 0xFE, DONEINPROC = 0xFF;
    public void Done(byte token, int status, int curCmd, long count)
    {
        B(token); U16(status); U16(curCmd); I64(count);
    }
    public void ReturnStatus(int v) { B(0x79); I32(v); }

    // ---- metadata ----
    public void TypeInfo(ColType c, string table)
    {
        switch (c.T)
        {
            case TT.Guid: B(0x24); B(16); break;
            case TT.Int1: B(0x26); B(1); break;
            case TT.Int2: B(0x26); B(2); break;
            case TT.Int4: B(0x26); B(4); break;
            case TT.Int8: B(0x26); B(8); break;
            case TT.Bit: B(0x68); B(1); break;
            case TT.Float4: B(0x6D); B(4); break;
            case TT.Float8: B(0x6D); B(8); break;
            case TT.Money: B(0x6E); B(8); break;
            case TT.SmallMoney: B(0x6E); B(4); break;
            // The length byte is always 17 here, while SQL Server sends a shorter length for lower
            // precisions.
            case TT.Decimal: B(0x6A); B(17); B(c.Prec == 0 ? (byte)38 : c.Prec); B(c.Scale); break;
            // datetime2 is described and sent as the 8-byte datetime here, unlike SQL Server,
            // which has its own datetime2 type, so its finer precision is lost.
            case TT.DateTime: case TT.DateTime2: B(0x6F); B(8); break;
            case TT.SmallDateTime: B(0x6F); B(4); break;
            case TT.Date: B(0x28); break;
            // VarChar columns are described as nvarchar (0xE7) here, unlike SQL Server, which uses
            // the single-byte varchar type.
            case TT.NVarChar: case TT.VarChar: B(0xE7); U16(Math.Min(c.MaxLen, 4000) * 2); Bytes(Collation); break;
            case TT.VarBinary: B(0xA5); U16(Math.Min(c.MaxLen, 8000)); break;
            case TT.NText: case TT.Text: B(0x63); I32(0x7FFFFFFE); Bytes(Collation); TableName(table); break;
            case TT.Image: B(0x22); I32(0x7FFFFFFF); TableName(table); break;
            case TT.Variant: B(0x62); I32(8016); break;
        }
    }
    void TableName(string t)
    {
        if (string.IsNullOrEmpty(t)) { B(0); return; }
        B(1); UsVarChar(t);
    }

    public void ColMetadata(IList<ResultCol> cols)
    {
        B(0x81); U16(cols.Count);
        foreach (var c in cols)
        {
            I32(0);
            int flags = 0;
            if (c.Nullable) flags |= 0x01;
            if (c.BaseTable != null && !c.Identity) flags |= 0x08; // read/write
            if (c.Identity) flags |= 0x10;
            if (c.BaseTable == null) flags |= 0x20; // computed
            U16(flags);
            TypeInfo(c.Type, c.BaseTable);
            BVarChar(c.Name);
        }
    }

    public void BrowseInfo(IList<ResultCol> cols)
    {
        var tables = cols.Where(c => c.BaseTable != null).Select(c => c.BaseTable).Distinct(StringComparer.OrdinalIgnoreCase).ToList();
        var tw = new TdsWriter();
        foreach (var t in tables) { tw.B(1); tw.UsVarChar(t); }
        B(0xA4); U16((int)tw.Ms.Length); Bytes(tw.Ms.ToArray());
        var cw = new TdsWriter();
        for (int i = 0; i < cols.Count; i++)
        {
            var c = cols[i];
            int tn = c.BaseTable == null ? 0 : tables.FindIndex(t => string.Equals(t, c.BaseTable, StringComparison.OrdinalIgnoreCase)) + 1;
            int st = 0;
            if (tn == 0) st |= 0x04;
            if (c.IsKey) st |= 0x08;
            bool diff = tn != 0 && c.BaseColumn != null && !string.Equals(c.BaseColumn, c.Name, StringComparison.Ordinal);
            if (diff) st |= 0x20;
            cw.B((byte)(i + 1)); cw.B((byte)tn); cw.B((byte)st);
            if (diff) cw.BVarChar(c.BaseColumn);
        }
        B(0xA5); U16((int)cw.Ms.Length); Bytes(cw.Ms.ToArray());
    }

    public void Row(IList<ResultCol> cols, object[] vals)
    {
        B(0xD1);
        for (int i = 0; i < cols.Count; i++) Value(cols[i].Type, vals[i]);
    }

    public void ReturnValue(int ordinal, string name, ColType t, object v)
    {
        B(0xAC); U16(ordinal); BVarChar(name.StartsWith("@") ? name : "@" + name); B(0x01); I32(0); U16(0x09);
        // Output parameters of text, image or max types are sent as nvarchar(4000) or
        // varbinary(8000) here, while SQL Server keeps the declared type; Value then cuts longer
        // text to 4000 characters.
        if (t.T == TT.NText || t.T == TT.Text || (t.T == TT.NVarChar || t.T == TT.VarChar) && t.MaxLen <= 0) t = new ColType { T = TT.NVarChar, MaxLen = 4000 };
        if (t.T == TT.Image || t.T == TT.VarBinary && t.MaxLen <= 0) t = new ColType { T = TT.VarBinary, MaxLen = 8000 };
        TypeInfo(t, null); Value(t, v);
    }

    internal static readonly DateTime Base1900 = new DateTime(1900, 1, 1);
    public void Value(ColType c, object v)
    {
        bool isNull = v == null || v is DBNull;
        switch (c.T)
        {
            case TT.Guid:
                if (isNull) { B(0); break; }
                B(16); Bytes(((Guid)v).ToByteArray()); break;
            case TT.Int1: if (isNull) { B(0); break; } B(1); B((byte)Convert.ToInt64(v)); break;
            case TT.Int2: if (isNull) { B(0); break; } B(2); U16((short)Convert.ToInt64(v)); break;
            case TT.Int4: if (isNull) { B(0); break; } B(4); I32((int)Convert.ToInt64(v)); break;
            case TT.Int8: if (isNull) { B(0); break; } B(8); I64(Convert.ToInt64(v)); break;
            case TT.Bit: if (isNull) { B(0); break; } B(1); B((bool)v ? (byte)1 : (byte)0); break;
            case TT.Float4: if (isNull) { B(0); break; } B(4); Bytes(BitConverter.GetBytes((float)Convert.ToDouble(v))); break;
            case TT.Float8: if (isNull) { B(0); break; } B(8); Bytes(BitConverter.GetBytes(Convert.ToDouble(v))); break;
            case TT.Money:
                {
                    if (isNull) { B(0); break; }
                    long m = (long)decimal.Round(Convert.ToDecimal(v) * 10000m);
                    B(8); I32((int)(m >> 32)); I32((int)m); break;
                }
            case TT.SmallMoney:
                if (isNull) { B(0); break; }
                B(4); I32((int)decimal.Round(Convert.ToDecimal(v) * 10000m)); break;
            case TT.Decimal:
                {
                    if (isNull) { B(0); break; }
                    decimal d = decimal.Round(Convert.ToDecimal(v), c.Scale);
                    var bi = new BigInteger(d * (decimal)Math.Pow(10, c.Scale));
                    B(17); B(bi.Sign < 0 ? (byte)0 : (byte)1);
                    var bytes = BigInteger.Abs(bi).ToByteArray();
                    var buf = new byte[16]; Array.Copy(bytes, buf, Math.Min(16, bytes.Length)); Bytes(buf); break;
                }
            case TT.DateTime: case TT.DateTime2:
                {
                    if (isNull) { B(0); break; }
                    // Dates before 1753-01-01 become that date here, while SQL Server raises an
                    // error when such a value is converted to datetime.
                    var dt = (DateTime)v; if (dt < new DateTime(1753, 1, 1)) dt = new DateTime(1753, 1, 1);
                    int days = (int)(dt.Date - Base1900).TotalDays;
                    long ticks = (long)Math.Round((dt - dt.Date).TotalMilliseconds * 0.3);
                    if (ticks >= 25920000) { days++; ticks = 0; }
                    B(8); I32(days); I32((int)ticks); break;
                }
            case TT.SmallDateTime:
                {
                    if (isNull) { B(0); break; }
                    var dt = (DateTime)v;
                    B(4); U16((int)(dt.Date - Base1900).TotalDays); U16((int)(dt - dt.Date).TotalMinutes); break;
                }
            case TT.Date:
                {
                    if (isNull) { B(0); break; }
                    int days = (int)(((DateTime)v).Date - DateTime.MinValue).TotalDays;
                    B(3); B((byte)days); B((byte)(days >> 8)); B((byte)(days >> 16)); break;
                }
            case TT.NVarChar: case TT.VarChar:
                {
                    if (isNull) { U16(0xFFFF); break; }
                    var b = Encoding.Unicode.GetBytes(v.ToString());
                    if (b.Length > 8000) b = b.AsSpan(0, 8000).ToArray();
                    U16(b.Length); Bytes(b); break;
                }
            case TT.VarBinary:
                {
                    if (isNull) { U16(0xFFFF); break; }
                    var b = (byte[])v; U16(b.Length); Bytes(b); break;
                }
            case TT.NText: case TT.Text: case TT.Image:
                {
                    if (isNull) { B(0); break; }
                    var b = c.T == TT.Image ? (byte[])v : Encoding.Unicode.GetBytes(v.ToString());
                    B(16); Bytes(new byte[16]); Bytes(new byte[8]); I32(b.Length); Bytes(b); break;
                }
            case TT.Variant:
                {
                    // Every non-null sql_variant is sent as its invariant-culture text with an
                    // nvarchar base type, while SQL Server keeps the stored value's base type, so
                    // the client reads back a string.
                    if (isNull) { I32(0); break; }
                    var s = Convert.ToString(v, CultureInfo.InvariantCulture);
                    var b = Encoding.Unicode.GetBytes(s);
                    I32(2 + 7 + b.Length); B(0xE7); B(7); Bytes(Collation); U16(8000); Bytes(b); break;
                }
        }
    }
}

public class ResultCol
{
    public string Name;
    public ColType Type;
    public string BaseTable, BaseColumn;
    public bool IsKey, Identity, Nullable = true;
}

/// <summary>Reads the fields of a TDS message body.</summary>
public class TdsReader
{
    public byte[] Buf; public int Pos;
    public TdsReader(byte[] b) { Buf = b; }
    public bool Eof => Pos >= Buf.Length;
    public byte B() => Buf[Pos++];
    public int U16() { int v = Buf[Pos] | Buf[Pos + 1] << 8; Pos += 2; return v; }
    public int I32() { int v = BitConverter.ToInt32(Buf, Pos); Pos += 4; return v; }
    public long I64() { long v = BitConverter.ToInt64(Buf, Pos); Pos += 8; return v; }
    public byte[] Bytes(int n) { var r = new byte[n]; Array.Copy(Buf, Pos, r, 0, n); Pos += n; return r; }
    public string Ucs2(int chars) { var s = Encoding.Unicode.GetString(Buf, Pos, chars * 2); Pos += chars * 2; return s; }
    public string BVarChar() => Ucs2(B());
    public string UsVarChar() => Ucs2(U16());
    public void SkipAllHeaders()
    {
        if (Buf.Length - Pos < 4) return;
        int total = BitConverter.ToInt32(Buf, Pos);
        // The header block is skipped only when its stated length fits in the buffer and is under
        // 1000 bytes; otherwise it is left in place and read as body.
        if (total >= 4 && total <= Buf.Length - Pos && total < 1000) Pos += total;
    }

    public ColType ReadTypeInfo()
    {
        byte t = B();
        var c = new ColType();
        switch (t)
        {
            case 0x24: B(); c.T = TT.Guid; c.Name = "uniqueidentifier"; break;
            case 0x26: { int n = B(); c.T = n == 1 ? TT.Int1 : n == 2 ? TT.Int2 : n == 8 ? TT.Int8 : TT.Int4; c.Name = n == 8 ? "bigint" : n == 2 ? "smallint" : n == 1 ? "tinyint" : "int"; break; }
            case 0x30: c.T = TT.Int1; c.Name = "tinyint"; c.MaxLen = -2; break;
            case 0x34: c.T = TT.Int2; c.Name = "smallint"; c.MaxLen = -2; break;
            case 0x38: c.T = TT.Int4; c.Name = "int"; c.MaxLen = -2; break;
            case 0x7F: c.T = TT.Int8; c.Name = "bigint"; c.MaxLen = -2; break;
            case 0x68: B(); c.T = TT.Bit; c.Name = "bit"; break;
            case 0x32: c.T = TT.Bit; c.Name = "bit"; c.MaxLen = -2; break;
            case 0x6D: { int n = B(); c.T = n == 4 ? TT.Float4 : TT.Float8; c.Name = "float"; break; }
            case 0x3E: c.T = TT.Float8; c.Name = "float"; c.MaxLen = -2; break;
            case 0x6E: { int n = B(); c.T = n == 4 ? TT.SmallMoney : TT.Money; c.Name = "money"; break; }
            case 0x3C: c.T = TT.Money; c.Name = "money"; c.MaxLen = -2; break;
            case 0x6A: case 0x6C: B(); c.Prec = B(); c.Scale = B(); c.T = TT.Decimal; c.Name = "decimal"; break;
            case 0x6F: { int n = B(); c.T = n == 4 ? TT.SmallDateTime : TT.DateTime; c.Name = "datetime"; break; }
            case 0x3D: c.T = TT.DateTime; c.Name = "datetime"; c.MaxLen = -2; break;
            case 0x28: c.T = TT.Date; c.Name = "date"; break;
            case 0x2A: c.Scale = B(); c.T = TT.DateTime2; c.Name = "datetime2"; break;
            case 0xE7: case 0xEF: { int n = U16(); Bytes(5); c.T = TT.NVarChar; c.MaxLen = n == 0xFFFF ? -1 : n / 2; c.Name = "nvarchar"; break; }
            case 0xA7: case 0xAF: { int n = U16(); Bytes(5); c.T = TT.VarChar; c.MaxLen = n == 0xFFFF ? -1 : n; c.Name = "varchar"; break; }
            case 0x63: I32(); Bytes(5); c.T = TT.NText; c.Name = "ntext"; break;
            case 0x23: I32(); Bytes(5); c.T = TT.Text; c.Name = "text"; break;
            case 0x22: I32(); c.T = TT.Image; c.Name = "image"; break;
            case 0xA5: case 0xAD: { int n = U16(); c.T = TT.VarBinary; c.MaxLen = n == 0xFFFF ? -1 : n; c.Name = "varbinary"; break; }
            case 0x62: I32(); c.T = TT.Variant; c.Name = "sql_variant"; break;
            // Type codes not listed, such as those of time or datetimeoffset, throw here, while
            // SQL Server accepts them.
            default: throw new NotSupportedException("TDS type 0x" + t.ToString("X2") + " is not supported by this stand-in");
        }
        return c;
    }

    byte[] ReadPlp()
    {
        long total = I64();
        if (total == -1) return null;
        var ms = new MemoryStream();
        while (true) { int n = I32(); if (n == 0) break; ms.Write(Buf, Pos, n); Pos += n; }
        return ms.ToArray();
    }

    public object ReadValue(ColType c)
    {
        int len;
        switch (c.T)
        {
            case TT.Guid: len = B(); return len == 0 ? null : new Guid(Bytes(16));
            case TT.Int1: case TT.Int2: case TT.Int4: case TT.Int8:
                len = c.MaxLen == -2 ? (c.T == TT.Int1 ? 1 : c.T == TT.Int2 ? 2 : c.T == TT.Int8 ? 8 : 4) : B();
                if (len == 0) return null;
                if (len == 1) return (long)B();
                if (len == 2) return (long)(short)U16();
                if (len == 4) return (long)I32();
                return I64();
            case TT.Bit: len = c.MaxLen == -2 ? 1 : B(); return len == 0 ? null : B() != 0;
            case TT.Float4: case TT.Float8:
                len = c.MaxLen == -2 ? 8 : B(); if (len == 0) return null;
                if (len == 4) { var f = BitConverter.ToSingle(Buf, Pos); Pos += 4; return (double)f; }
                { var d = BitConverter.ToDouble(Buf, Pos); Pos += 8; return d; }
            case TT.Money: case TT.SmallMoney:
                len = c.MaxLen == -2 ? 8 : B(); if (len == 0) return null;
                if (len == 4) return I32() / 10000m;
                { long hi = (uint)I32(); long lo = (uint)I32(); return ((hi << 32) | lo) / 10000m; }
            case TT.Decimal:
                {
                    len = B(); if (len == 0) return null;
                    int sign = B(); var mag = Bytes(len - 1);
                    var bi = new BigInteger(mag.Concat(new byte[] { 0 }).ToArray());
                    decimal d = (decimal)bi / (decimal)Math.Pow(10, c.Scale);
                    return sign == 0 ? -d : d;
                }
            case TT.DateTime: case TT.SmallDateTime:
                len = c.MaxLen == -2 ? 8 : B(); if (len == 0) return null;
                if (len == 4) { int dd = U16(); int mm = U16(); return TdsWriter.Base1900.AddDays(dd).AddMinutes(mm); }
                { int days = I32(); uint t = (uint)I32(); return TdsWriter.Base1900.AddDays(days).AddMilliseconds(Math.Round(t * 10 / 3.0)); }
            case TT.Date:
                { len = B(); if (len == 0) return null; int days = Buf[Pos] | Buf[Pos + 1] << 8 | Buf[Pos + 2] << 16; Pos += 3; return DateTime.MinValue.AddDays(days); }
            case TT.DateTime2:
                {
                    len = B(); if (len == 0) return null;
                    int tl = len - 3; long t = 0; for (int i = 0; i < tl; i++) t |= (long)Buf[Pos + i] << (8 * i); Pos += tl;
                    int days = Buf[Pos] | Buf[Pos + 1] << 8 | Buf[Pos + 2] << 16; Pos += 3;
                    return DateTime.MinValue.AddDays(days).AddTicks(t * (long)Math.Pow(10, 7 - c.Scale));
                }
            case TT.NVarChar: case TT.VarChar:
                {
                    byte[] b;
                    if (c.MaxLen == -1) b = ReadPlp();
                    else { len = U16(); if (len == 0xFFFF) return null; b = Bytes(len); }
                    if (b == null) return null;
                    return c.T == TT.NVarChar ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
                }
            case TT.VarBinary:
                {
                    if (c.MaxLen == -1) return ReadPlp();
                    len = U16(); if (len == 0xFFFF) return null; return Bytes(len);
                }
            case TT.NText: case TT.Text: case TT.Image:
                {
                    len = I32(); if (len == -1) return null;
                    var b = Bytes(len);
                    return c.T == TT.Image ? b : c.T == TT.NText ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
                }
            case TT.Variant:
                {
                    len = I32(); if (len == 0) return null;
                    int end = Pos + len;
                    var bt = B(); B(); // the property byte count, not read
                    // rebuild a type info from the base type and its properties
                    object r;
                    var sub = new TdsReader(Buf) { Pos = Pos };
                    switch (bt)
                    {
                        case 0xE7: case 0xEF: sub.Pos += 7; r = Encoding.Unicode.GetString(Buf, sub.Pos, end - sub.Pos); break;
                        case 0xA7: case 0xAF: sub.Pos += 7; r = Encoding.Latin1.GetString(Buf, sub.Pos, end - sub.Pos); break;
                        case 0x6A: case 0x6C:
                            {
                                byte prec = Buf[sub.Pos], scale = Buf[sub.Pos + 1]; sub.Pos += 2;
                                int sign = sub.B(); var mag = sub.Bytes(end - sub.Pos);
                                decimal d = (decimal)new BigInteger(mag.Concat(new byte[] { 0 }).ToArray()) / (decimal)Math.Pow(10, scale);
                                r = sign == 0 ? -d : d; break;
                            }
                        case 0x24: r = new Guid(sub.Bytes(16)); break;
                        case 0x28: { var b = sub.Bytes(3); r = DateTime.MinValue.AddDays(b[0] | b[1] << 8 | b[2] << 16); break; }
                        case 0xA5: case 0xAD: sub.Pos += 2; r = sub.Bytes(end - sub.Pos); break;
                        default:
                            {
                                var ct = new TdsReader(new byte[] { bt }).ReadTypeInfo();
                                r = sub.ReadValue(ct); break;
                            }
                    }
                    Pos = end; return r;
                }
        }
        throw new NotSupportedException();
    }
}

/// <summary>Reads and writes whole TDS messages on a socket.</summary>
public class TdsConn
{
    readonly NetworkStream s;
    public int PacketSize = 4096;
    public TdsConn(NetworkStream st) { s = st; }

    void ReadExact(byte[] b, int off, int n)
    {
        while (n > 0) { int r = s.Read(b, off, n); if (r <= 0) throw new EndOfStreamException(); off += r; n -= r; }
    }

    /// <summary>Returns the message type, the status of its first packet and its body.</summary>
    public (byte type, byte status, byte[] body) ReadMessage()
    {
        var ms = new MemoryStream(); byte type = 0, first = 0; bool firstPkt = true;
        var h = new byte[8];
        while (true)
        {
            ReadExact(h, 0, 8);
            int len = h[2] << 8 | h[3];
            var body = new byte[len - 8]; ReadExact(body, 0, body.Length);
            if (firstPkt) { type = h[0]; first = h[1]; firstPkt = false; }
            ms.Write(body, 0, body.Length);
            if ((h[1] & 0x01) != 0) break;
        }
        return (type, first, ms.ToArray());
    }

    public void Send(byte type, byte[] data)
    {
        int max = PacketSize - 8; int off = 0; byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - off);
            bool last = off + n >= data.Length;
            var pkt = new byte[n + 8];
            // The SPID bytes and the window byte of each header stay zero here, while SQL Server
            // puts the session id in its replies.
            pkt[0] = type; pkt[1] = (byte)(last ? 1 : 0); pkt[2] = (byte)((n + 8) >> 8); pkt[3] = (byte)(n + 8);
            pkt[6] = id++; Array.Copy(data, off, pkt, 8, n);
            s.Write(pkt, 0, pkt.Length);
            off += n;
        } while (off < data.Length);
        s.Flush();
    }
}
