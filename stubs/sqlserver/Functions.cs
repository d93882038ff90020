// Stand-in for Microsoft SQL Server for this project's tests and start.
// Functions.cs: the T-SQL built-in functions as SQLite functions (CONVERT with styles, DATEDIFF,
// DATEADD, LEFT/RIGHT/LEN, '+' on strings, NEWID, GETDATE, ...) and value conversions between
// SQLite storage (ISO date text, upper-case GUID text) and the typed values sent to clients.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

/// <summary>
/// SQL Server built-in functions are registered as SQLite functions on the engine's connection.
/// Arithmetic and string helpers, date handling, CONVERT and FORMAT all turn their inputs into
/// SQLite values through the shared conversion helpers. Dates are kept as ISO text and GUIDs as
/// upper-case text. Coerce maps values to the storage form of a declared type, and ToClr maps
/// stored values to the typed values sent to clients.
/// </summary>
public static class Functions
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

    public static void Register(Engine e)
    {
        var c = e.Lite;
        c.CreateFunction("tsql_add", (object a, object b) => Add(a, b), isDeterministic: true);
        c.CreateFunction("tsql_sub", (object a, object b) => Sub(a, b), isDeterministic: true);
        c.CreateFunction("tsql_left", (object s, object n) => s == null || n == null ? null : Left(Str(s), ToInt(n)), isDeterministic: true);
        c.CreateFunction("tsql_right", (object s, object n) => { if (s == null || n == null) return null; var x = Str(s); int k = Math.Max(0, Math.Min(ToInt(n), x.Length)); return x.Substring(x.Length - k); }, isDeterministic: true);
        c.CreateFunction("tsql_len", (object s) => s == null ? (object)null : (long)Str(s).TrimEnd(' ').Length, isDeterministic: true);
        // Every non-binary string counts two bytes per character here, even varchar, unlike SQL
        // Server, where DATALENGTH of a varchar value counts one byte per character.
        c.CreateFunction("tsql_datalength", (object s) => s == null ? (object)null : s is byte[] b ? b.Length : (long)Str(s).Length * 2, isDeterministic: true);
        c.CreateFunction("tsql_substring", (object s, object st, object n) =>
        {
            if (s == null || st == null || n == null) return null;
            var x = Str(s); long start = ToLong(st), len = ToLong(n);
            // A negative length gives an empty string here, unlike SQL Server, which raises an
            // invalid length parameter error.
            long from = Math.Max(1, start), to = start + len; // exclusive
            if (to <= from || from > x.Length) return "";
            return x.Substring((int)from - 1, (int)Math.Min(x.Length + 1, to) - (int)from);
        }, isDeterministic: true);
        c.CreateFunction("tsql_charindex", (object a, object b) => a == null || b == null ? (object)null : (long)(Str(b).IndexOf(Str(a), StringComparison.OrdinalIgnoreCase) + 1), isDeterministic: true);
        c.CreateFunction("tsql_charindex", (object a, object b, object st) =>
        {
            if (a == null || b == null) return null; var s = Str(b); int from = Math.Max(0, ToInt(st) - 1);
            return from > s.Length ? (object)0L : (long)(s.IndexOf(Str(a), from, StringComparison.OrdinalIgnoreCase) + 1);
        }, isDeterministic: true);
        c.CreateFunction("tsql_patindex", (object p, object s) =>
        {
            if (p == null || s == null) return (object)null;
            // The pattern has its leading and trailing % stripped and is tried at every offset
            // without an end anchor, so 'abc' is found in 'xabcz' at 2. SQL Server returns 0 for a
            // pattern without % that does not match the whole string.
            var rx = "^" + LikeToRegex(Str(p).Trim('%'));
            var str = Str(s);
            for (int i = 0; i < str.Length; i++) if (Regex.IsMatch(str.Substring(i), rx, RegexOptions.IgnoreCase)) return (object)(long)(i + 1);
            return (object)0L;
        }, isDeterministic: true);
        c.CreateFunction("tsql_replace", (object s, object a, object b) => s == null || a == null || b == null ? null : Str(a).Length == 0 ? Str(s) : Regex.Replace(Str(s), Regex.Escape(Str(a)), Str(b).Replace("$", "$$"), RegexOptions.IgnoreCase), isDeterministic: true);
        c.CreateFunction("tsql_stuff", (object s, object st, object n, object r) =>
        {
            if (s == null || st == null || n == null) return null; var x = Str(s); int a = ToInt(st) - 1, k = ToInt(n);
            // A start equal to the length plus one appends the replacement here, unlike SQL
            // Server, which returns NULL whenever start is beyond the string's length.
            if (a < 0 || a > x.Length) return null; k = Math.Min(k, x.Length - a);
            return x.Substring(0, a) + (r == null ? "" : Str(r)) + x.Substring(a + k);
        }, isDeterministic: true);
        c.CreateFunction("tsql_reverse", (object s) => s == null ? null : new string(Str(s).Reverse().ToArray()), isDeterministic: true);
        // A negative count gives an empty string here, unlike SQL Server, whose SPACE returns NULL
        // for a negative count.
        c.CreateFunction("tsql_space", (object n) => n == null ? null : new string(' ', Math.Max(0, ToInt(n))), isDeterministic: true);
        // A negative count gives an empty string here, unlike SQL Server, whose REPLICATE returns
        // NULL for a negative count.
        c.CreateFunction("tsql_replicate", (object s, object n) => s == null || n == null ? null : string.Concat(Enumerable.Repeat(Str(s), Math.Max(0, ToInt(n)))), isDeterministic: true);
        // Math.Round with no mode rounds halves to even, so 2.5 gives "2", while SQL Server's STR
        // gives "3". PadLeft never shortens, so a number wider than the length is returned whole,
        // while SQL Server fills the field with asterisks.
        c.CreateFunction("tsql_str", (object v) => v == null ? null : Math.Round(ToDouble(v)).ToString("0", Inv).PadLeft(10), isDeterministic: true);
        c.CreateFunction("tsql_str", (object v, object len) => v == null ? null : Math.Round(ToDouble(v)).ToString("0", Inv).PadLeft(ToInt(len)), isDeterministic: true);
        c.CreateFunction("tsql_str", (object v, object len, object dec) => v == null ? null : ToDouble(v).ToString("F" + ToInt(dec), Inv).PadLeft(ToInt(len)), isDeterministic: true);
        c.CreateFunction("tsql_concat", (object[] a) => string.Concat(a.Select(x => x == null ? "" : Str(x))), isDeterministic: true);
        c.CreateFunction("tsql_format", (object[] a) => a[0] == null ? null : FormatValue(a[0], a.Length > 1 ? Str(a[1]) : ""), isDeterministic: true);
        c.CreateFunction("tsql_choose", (object[] a) => { int i = ToInt(a[0]); return i >= 1 && i < a.Length ? a[i] : null; }, isDeterministic: true);

        c.CreateFunction("tsql_floor", (object v) => v == null ? null : v is long ? v : (object)Math.Floor(ToDouble(v)), isDeterministic: true);
        c.CreateFunction("tsql_ceiling", (object v) => v == null ? null : v is long ? v : (object)Math.Ceiling(ToDouble(v)), isDeterministic: true);
        c.CreateFunction("tsql_round", (object v, object n) => Round(v, n, null), isDeterministic: true);
        c.CreateFunction("tsql_round", (object v, object n, object f) => Round(v, n, f), isDeterministic: true);
        c.CreateFunction("tsql_power", (object a, object b) => a == null || b == null ? null : (object)Math.Pow(ToDouble(a), ToDouble(b)), isDeterministic: true);
        c.CreateFunction("tsql_sqrt", (object a) => a == null ? null : (object)Math.Sqrt(ToDouble(a)), isDeterministic: true);
        c.CreateFunction("tsql_square", (object a) => a == null ? null : (object)(ToDouble(a) * ToDouble(a)), isDeterministic: true);
        c.CreateFunction("tsql_log", (object a) => a == null ? null : (object)Math.Log(ToDouble(a)), isDeterministic: true);
        c.CreateFunction("tsql_pi", () => Math.PI, isDeterministic: true);
        c.CreateFunction("tsql_rand", () => Random.Shared.NextDouble(), isDeterministic: false);
        // The seed is ignored and each call returns the next shared random value, unlike SQL
        // Server, where the same seed always starts the same repeatable sequence.
        c.CreateFunction("tsql_rand", (object seed) => Random.Shared.NextDouble(), isDeterministic: false);
        c.CreateFunction("tsql_isnumeric", (object v) => v == null ? 0L : v is long || v is double ? 1L : double.TryParse(Str(v).Trim(), NumberStyles.Any, Inv, out _) && Str(v).Trim().Length > 0 ? 1L : 0L, isDeterministic: true);
        c.CreateFunction("tsql_isdate", (object v) => v != null && v is string s && Tr.ParseDate(s, true).HasValue ? 1L : 0L, isDeterministic: true);

        c.CreateFunction("tsql_newid", () => Guid.NewGuid().ToString().ToUpperInvariant(), isDeterministic: false);
        c.CreateFunction("tsql_getdate", () => Tr.FormatDate(DateTime.Now), isDeterministic: false);
        c.CreateFunction("tsql_getutcdate", () => Tr.FormatDate(DateTime.UtcNow), isDeterministic: false);
        c.CreateFunction("tsql_year", (object d) => ToDate(d)?.Year, isDeterministic: true);
        c.CreateFunction("tsql_month", (object d) => ToDate(d)?.Month, isDeterministic: true);
        c.CreateFunction("tsql_day", (object d) => ToDate(d)?.Day, isDeterministic: true);
        c.CreateFunction("tsql_eomonth", (object d) => { var x = ToDate(d); return x == null ? null : Tr.FormatDate(new DateTime(x.Value.Year, x.Value.Month, 1).AddMonths(1).AddDays(-1)); }, isDeterministic: true);
        c.CreateFunction("tsql_datediff", (string part, object a, object b) => DateDiff(part, a, b), isDeterministic: true);
        c.CreateFunction("tsql_datediff_big", (string part, object a, object b) => DateDiff(part, a, b), isDeterministic: true);
        c.CreateFunction("tsql_dateadd", (string part, object n, object d) => DateAdd(part, n, d), isDeterministic: true);
        c.CreateFunction("tsql_datepart", (string part, object d) => DatePart(part, d, e.DateFirst), isDeterministic: false);
        c.CreateFunction("tsql_datename", (string part, object d) =>
        {
            var x = ToDate(d); if (x == null) return null;
            var p = NormPart(part);
            if (p == "month") return x.Value.ToString("MMMM", Inv);
            if (p == "weekday") return x.Value.ToString("dddd", Inv);
            return Convert.ToString(DatePart(part, d), Inv);
        }, isDeterministic: true);
        c.CreateFunction("tsql_convert", (string type, object v) => ConvertTo(type, v, null, false), isDeterministic: true);
        c.CreateFunction("tsql_convert", (string type, object v, object style) => ConvertTo(type, v, style, false), isDeterministic: true);
        c.CreateFunction("tsql_try_convert", (string type, object v) => ConvertTo(type, v, null, true), isDeterministic: true);
        c.CreateFunction("tsql_try_convert", (string type, object v, object style) => ConvertTo(type, v, style, true), isDeterministic: true);
        c.CreateFunction("tsql_decstr", (object v, long scale) => v == null ? null : ToDouble(v).ToString("F" + scale, Inv), isDeterministic: true);

        c.CreateFunction("tsql_db_name", () => e.Db, isDeterministic: false);
        // The id is ignored and the current database name is always returned, unlike SQL Server,
        // where DB_NAME(id) names the database with that id.
        c.CreateFunction("tsql_db_name", (object id) => e.Db, isDeterministic: false);
        c.CreateFunction("tsql_serverproperty", (string p) => p.ToLowerInvariant() switch
        {
            "edition" => "Express Edition (64-bit)", "productversion" => "15.0.2000.5", "productlevel" => "RTM", "engineedition" => (object)4L,
            "servername" or "machinename" => "127.0.0.1", "collation" => "SQL_Latin1_General_CP1_CI_AS", _ => null
        }, isDeterministic: true);
        c.CreateFunction("tsql_user", () => "dbo", isDeterministic: true);
        c.CreateFunction("tsql_user", (object x) => "dbo", isDeterministic: true);
        c.CreateFunction("tsql_error_message", () => e.ErrorMessage, isDeterministic: false);
        c.CreateFunction("tsql_error_number", () => (long)e.ErrorNumber, isDeterministic: false);
        c.CreateFunction("tsql_object_id", (object n) => ObjectId(e, n), isDeterministic: false);
        // The type argument is ignored, so any object with the name is found. SQL Server returns
        // NULL when the object is not of the given type.
        c.CreateFunction("tsql_object_id", (object n, object type) => ObjectId(e, n), isDeterministic: false);
        c.CreateFunction("tsql_col_length", (object t, object col) =>
        {
            if (t == null || col == null) return null;
            using var cmd = e.Lite.CreateCommand();
            cmd.CommandText = "SELECT type FROM pragma_table_info(@t) WHERE name = @c COLLATE NOCASE";
            cmd.Parameters.AddWithValue("@t", Unquote(Str(t))); cmd.Parameters.AddWithValue("@c", Str(col));
            var ty = cmd.ExecuteScalar() as string; if (ty == null) return null;
            var m = Regex.Match(ty, @"\((\d+)"); return (object)(m.Success ? long.Parse(m.Groups[1].Value) * (ty.StartsWith("n", StringComparison.OrdinalIgnoreCase) ? 2 : 1) : 16L);
        }, isDeterministic: false);
        c.CreateFunction("tsql_ident_current", (object t) =>
        {
            using var cmd = e.Lite.CreateCommand(); cmd.CommandText = "SELECT seq FROM sqlite_sequence WHERE name = @t COLLATE NOCASE"; cmd.Parameters.AddWithValue("@t", Unquote(Str(t)));
            return cmd.ExecuteScalar();
        }, isDeterministic: false);
        c.CreateFunction("tsql_maxrec", (object n) => ToLong(n) <= 100 ? n : throw new TSqlException("The statement terminated. The maximum recursion 100 has been exhausted before statement completion.", 530), isDeterministic: true);
        c.CreateFunction("tsql_getvar", (string n) => e.GetVar(n), isDeterministic: false);
        c.CreateFunction("tsql_setvar", (string n, object v) => { e.SetVar(n, v); return 1L; }, isDeterministic: false);
    }

    static string Unquote(string n) { var p = n.Split('.'); return p[^1].Trim('[', ']', '"'); }

    static object ObjectId(Engine e, object n)
    {
        if (n == null) return null;
        var name = Unquote(Str(n));
        using var cmd = e.Lite.CreateCommand(); cmd.CommandText = "SELECT id FROM sysobjects WHERE name = @n COLLATE NOCASE"; cmd.Parameters.AddWithValue("@n", name);
        return cmd.ExecuteScalar();
    }

    // ------------------------------------------------------------ basic conversions
    public static string Str(object v) => v switch
    {
        null => null,
        string s => s,
        double d => d == Math.Floor(d) && Math.Abs(d) < 1e15 ? d.ToString("0", Inv) : d.ToString("R", Inv),
        byte[] b => Encoding.UTF8.GetString(b),
        _ => Convert.ToString(v, Inv)
    };
    static int ToInt(object v) => (int)ToLong(v);
    static long ToLong(object v) => v switch { long l => l, double d => (long)d, string s => long.TryParse(s.Trim(), NumberStyles.Any, Inv, out var l) ? l : (long)double.Parse(s.Trim(), Inv), _ => Convert.ToInt64(v, Inv) };
    static double ToDouble(object v) => v switch { long l => l, double d => d, string s => s.Trim().Length == 0 ? 0 : double.Parse(s.Trim(), NumberStyles.Any, Inv), _ => Convert.ToDouble(v, Inv) };
    static bool IsNum(object v) => v is long || v is double;
    static bool TryNum(string s, out object n)
    {
        n = null; var t = s.Trim();
        if (long.TryParse(t, NumberStyles.Integer, Inv, out var l)) { n = l; return true; }
        if (double.TryParse(t, NumberStyles.Float, Inv, out var d)) { n = d; return true; }
        return false;
    }

    static readonly Regex Iso = new(@"^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}:\d{2}(\.\d{1,7})?)?$");
    static object Add(object a, object b)
    {
        if (a == null || b == null) return null;
        if (IsNum(a) && IsNum(b)) return a is long x && b is long y ? (object)(x + y) : ToDouble(a) + ToDouble(b);
        if (a is string sa && b is string sb) return sa + sb;
        // date + number adds days
        if (a is string da && Iso.IsMatch(da) && IsNum(b)) return Tr.FormatDate(ToDate(da).Value.AddDays(ToDouble(b)));
        // a string meeting a number is converted to the number, as SQL Server does
        object n;
        if (a is string s1 && IsNum(b)) { if (!TryNum(s1, out n)) throw new TSqlException("Conversion failed when converting the nvarchar value '" + s1 + "' to data type int.", 245); return Add(n, b); }
        if (b is string s2 && IsNum(a)) { if (!TryNum(s2, out n)) throw new TSqlException("Conversion failed when converting the nvarchar value '" + s2 + "' to data type int.", 245); return Add(a, n); }
        return Str(a) + Str(b);
    }
    static object Sub(object a, object b)
    {
        if (a == null || b == null) return null;
        if (a is string da && Iso.IsMatch(da) && IsNum(b)) return Tr.FormatDate(ToDate(da).Value.AddDays(-ToDouble(b)));
        if (a is string d1 && b is string d2 && Iso.IsMatch(d1) && Iso.IsMatch(d2)) return (ToDate(d1).Value - ToDate(d2).Value).TotalDays;
        if (a is long x && b is long y) return x - y;
        object na = a, nb = b;
        if (a is string s1 && !TryNum(s1, out na)) throw new TSqlException("Conversion failed when converting the nvarchar value '" + s1 + "' to data type int.", 245);
        if (b is string s2 && !TryNum(s2, out nb)) throw new TSqlException("Conversion failed when converting the nvarchar value '" + s2 + "' to data type int.", 245);
        if (na is long p && nb is long q) return p - q;
        return ToDouble(na) - ToDouble(nb);
    }
    static object Round(object v, object n, object f)
    {
        if (v == null || n == null) return null;
        int d = ToInt(n);
        if (v is long l) { if (d >= 0) return l; var p = (long)Math.Pow(10, -d); return (long)Math.Round((double)l / p, MidpointRounding.AwayFromZero) * p; }
        double x = ToDouble(v);
        if (f != null && ToInt(f) != 0) { var p = Math.Pow(10, d); return Math.Truncate(x * p) / p; }
        if (d >= 0) return (double)Math.Round((decimal)x, Math.Min(d, 28), MidpointRounding.AwayFromZero);
        var q = Math.Pow(10, -d); return Math.Round(x / q, MidpointRounding.AwayFromZero) * q;
    }
    static string Left(string s, int n) => n <= 0 ? "" : s.Length <= n ? s : s.Substring(0, n);

    static string LikeToRegex(string p)
    {
        var sb = new StringBuilder();
        for (int i = 0; i < p.Length; i++)
        {
            char ch = p[i];
            if (ch == '%') sb.Append(".*"); else if (ch == '_') sb.Append('.');
            else if (ch == '[') { int e = p.IndexOf(']', i); if (e < 0) { sb.Append("\\["); continue; } sb.Append('[').Append(p.Substring(i + 1, e - i - 1).Replace("^", "^")).Append(']'); i = e; }
            else sb.Append(Regex.Escape(ch.ToString()));
        }
        return sb.ToString();
    }

    // ------------------------------------------------------------ dates
    public static DateTime? ToDate(object v)
    {
        switch (v)
        {
            case null: return null;
            case string s: return Tr.ParseDate(s, true);
            case long l: return new DateTime(1900, 1, 1).AddDays(l);
            case double d: return new DateTime(1900, 1, 1).AddDays(d);
        }
        return null;
    }
    static string NormPart(string p)
    {
        switch (p.ToLowerInvariant())
        {
            case "yy": case "yyyy": case "year": return "year";
            case "qq": case "q": case "quarter": return "quarter";
            case "mm": case "m": case "month": return "month";
            case "dy": case "y": case "dayofyear": return "dayofyear";
            case "dd": case "d": case "day": return "day";
            case "wk": case "ww": case "week": return "week";
            case "dw": case "w": case "weekday": return "weekday";
            case "hh": case "hour": return "hour";
            case "mi": case "n": case "minute": return "minute";
            case "ss": case "s": case "second": return "second";
            case "ms": case "millisecond": return "millisecond";
        }
        throw new TSqlException("'" + p + "' is not a recognized datepart option.", 155);
    }
    static object DateDiff(string part, object a, object b)
    {
        var x = ToDate(a); var y = ToDate(b);
        if (x == null || y == null) return null;
        DateTime d1 = x.Value, d2 = y.Value;
        switch (NormPart(part))
        {
            case "year": return (long)(d2.Year - d1.Year);
            case "quarter": return (long)((d2.Year * 4 + (d2.Month - 1) / 3) - (d1.Year * 4 + (d1.Month - 1) / 3));
            case "month": return (long)((d2.Year * 12 + d2.Month) - (d1.Year * 12 + d1.Month));
            case "day": case "dayofyear": case "weekday": return (long)(d2.Date - d1.Date).TotalDays;
            case "week": return (long)Math.Floor(((d2.Date.AddDays(-(int)d2.DayOfWeek)) - d1.Date.AddDays(-(int)d1.DayOfWeek)).TotalDays / 7);
            case "hour": return (long)Math.Floor((Trunc(d2, TimeSpan.TicksPerHour) - Trunc(d1, TimeSpan.TicksPerHour)).TotalHours);
            case "minute": return (long)Math.Round((Trunc(d2, TimeSpan.TicksPerMinute) - Trunc(d1, TimeSpan.TicksPerMinute)).TotalMinutes);
            case "second": return (long)Math.Round((Trunc(d2, TimeSpan.TicksPerSecond) - Trunc(d1, TimeSpan.TicksPerSecond)).TotalSeconds);
            default: return (long)Math.Round((d2 - d1).TotalMilliseconds);
        }
    }
    static DateTime Trunc(DateTime d, long unit) => new DateTime(d.Ticks / unit * unit);
    static object DateAdd(string part, object n, object v)
    {
        var x = ToDate(v); if (x == null || n == null) return null;
        var d = x.Value; double k = ToDouble(n); int ki = (int)Math.Truncate(k);
        switch (NormPart(part))
        {
            case "year": d = d.AddYears(ki); break;
            case "quarter": d = d.AddMonths(ki * 3); break;
            case "month": d = d.AddMonths(ki); break;
            case "day": case "dayofyear": case "weekday": d = d.AddDays(ki); break;
            case "week": d = d.AddDays(7 * ki); break;
            case "hour": d = d.AddHours(ki); break;
            case "minute": d = d.AddMinutes(ki); break;
            case "second": d = d.AddSeconds(ki); break;
            default: d = d.AddMilliseconds(ki); break;
        }
        return Tr.FormatDate(d);
    }
    static object DatePart(string part, object v, int dateFirst = 7)
    {
        var x = ToDate(v); if (x == null) return null; var d = x.Value;
        switch (NormPart(part))
        {
            case "year": return (long)d.Year;
            case "quarter": return (long)((d.Month - 1) / 3 + 1);
            case "month": return (long)d.Month;
            case "dayofyear": return (long)d.DayOfYear;
            case "day": return (long)d.Day;
            // Weeks here always begin on Sunday, whatever the DATEFIRST setting, unlike SQL
            // Server, whose DATEPART week follows SET DATEFIRST.
            case "week": return (long)((d.DayOfYear + (int)new DateTime(d.Year, 1, 1).DayOfWeek - 1) / 7 + 1);
            case "weekday": return (long)(((int)d.DayOfWeek - dateFirst + 14) % 7 + 1); // SET DATEFIRST (7 = Sunday is day 1)
            case "hour": return (long)d.Hour;
            case "minute": return (long)d.Minute;
            case "second": return (long)d.Second;
            default: return (long)d.Millisecond;
        }
    }

    static readonly string[] Mon = { "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };
    static string DateStyle(DateTime d, int style)
    {
        string hm12 = (d.Hour % 12 == 0 ? 12 : d.Hour % 12).ToString().PadLeft(2) + ":" + d.ToString("mm", Inv) + (d.Hour < 12 ? "AM" : "PM");
        switch (style)
        {
            case 0: case 100: return Mon[d.Month - 1] + " " + d.Day.ToString().PadLeft(2) + " " + d.Year + " " + hm12;
            case 1: return d.ToString("MM/dd/yy", Inv);
            case 101: return d.ToString("MM/dd/yyyy", Inv);
            case 2: return d.ToString("yy.MM.dd", Inv);
            case 102: return d.ToString("yyyy.MM.dd", Inv);
            case 3: return d.ToString("dd/MM/yy", Inv);
            case 103: return d.ToString("dd/MM/yyyy", Inv);
            case 4: return d.ToString("dd.MM.yy", Inv);
            case 104: return d.ToString("dd.MM.yyyy", Inv);
            case 5: return d.ToString("dd-MM-yy", Inv);
            case 105: return d.ToString("dd-MM-yyyy", Inv);
            case 6: return d.ToString("dd ", Inv) + Mon[d.Month - 1] + d.ToString(" yy", Inv);
            case 106: return d.ToString("dd ", Inv) + Mon[d.Month - 1] + " " + d.Year;
            case 7: return Mon[d.Month - 1] + d.ToString(" dd, yy", Inv);
            case 107: return Mon[d.Month - 1] + d.ToString(" dd, yyyy", Inv);
            case 8: case 108: case 24: return d.ToString("HH:mm:ss", Inv);
            case 9: case 109: return Mon[d.Month - 1] + " " + d.Day.ToString().PadLeft(2) + " " + d.Year + " " + (d.Hour % 12 == 0 ? 12 : d.Hour % 12).ToString().PadLeft(2) + d.ToString(":mm:ss:fff", Inv) + (d.Hour < 12 ? "AM" : "PM");
            case 10: return d.ToString("MM-dd-yy", Inv);
            case 110: return d.ToString("MM-dd-yyyy", Inv);
            case 11: return d.ToString("yy/MM/dd", Inv);
            case 111: return d.ToString("yyyy/MM/dd", Inv);
            case 12: return d.ToString("yyMMdd", Inv);
            case 112: return d.ToString("yyyyMMdd", Inv);
            case 13: case 113: return d.ToString("dd ", Inv) + Mon[d.Month - 1] + d.ToString(" yyyy HH:mm:ss:fff", Inv);
            case 14: case 114: return d.ToString("HH:mm:ss:fff", Inv);
            case 20: case 120: return d.ToString("yyyy-MM-dd HH:mm:ss", Inv);
            case 21: case 121: case 25: return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);
            case 22: return d.ToString("MM/dd/yy hh:mm:ss tt", Inv);
            case 23: return d.ToString("yyyy-MM-dd", Inv);
            // Milliseconds are always written, and style 127 adds no time-zone marker. SQL Server
            // leaves out a zero millisecond fraction for styles 126 and 127.
            case 126: case 127: return d.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv);
        }
        throw new TSqlException(style + " is not a valid style number when converting from datetime to a character string.", 281);
    }

    /// <summary>CONVERT/CAST: the target type decides the result; dates use the style.</summary>
    static object ConvertTo(string type, object v, object style, bool tryOnly)
    {
        if (v == null) return null;
        var ct = ColType.FromDeclared(type);
        if (ct == null) throw new TSqlException("Type " + type + " is not a defined system type.", 243);
        try
        {
            int? st = style == null ? null : ToInt(style);
            if (ct.IsText)
            {
                string s;
                if (v is string vs && (st.HasValue || Iso.IsMatch(vs) && vs.Length == 23) && ToDate(vs) is DateTime dt && Iso.IsMatch(vs))
                    s = DateStyle(dt, st ?? 0);
                else if (v is double d && ct.Name is "varchar" or "nvarchar" or "char" or "nchar" && type.Contains('(') == false && st == null)
                    s = Str(d);
                else s = Str(v);
                int max = ct.T == TT.NText ? int.MaxValue : ct.MaxLen > 0 ? ct.MaxLen : 30;
                if (!type.Contains('(') && (ct.Name == "varchar" || ct.Name == "nvarchar" || ct.Name == "char" || ct.Name == "nchar")) max = 30;
                if (s.Length > max) s = s.Substring(0, max);
                if ((ct.Name == "char" || ct.Name == "nchar") && type.Contains('(')) s = s.PadRight(max);
                return s;
            }
            return Coerce(v, ct, true);
        }
        catch (Exception ex) when (tryOnly && (ex is FormatException || ex is TSqlException || ex is OverflowException || ex is InvalidCastException)) { return null; }
        catch (Exception ex) when (ex is FormatException || ex is OverflowException || ex is InvalidCastException)
        {
            throw new TSqlException("Conversion failed when converting the value '" + Str(v) + "' to data type " + ct.Name + ".", 245);
        }
    }

    /// <summary>Converts a SQLite value to the storage form of a T-SQL type (for variables and CONVERT).</summary>
    public static object Coerce(object v, ColType ct, bool strict = false)
    {
        if (v == null || v is DBNull) return null;
        if (ct == null) return v;
        v = Engine.ToLite(v);
        switch (ct.T)
        {
            case TT.Int1: case TT.Int2: case TT.Int4: case TT.Int8:
                if (v is string s0 && s0.Trim().Length == 0) return 0L;
                if (v is double dd) return (long)Math.Truncate(dd);
                if (v is string s1 && !long.TryParse(s1.Trim(), NumberStyles.Integer, Inv, out _)) { if (strict || !double.TryParse(s1.Trim(), NumberStyles.Float, Inv, out _)) throw new FormatException(); return (long)double.Parse(s1.Trim(), Inv); }
                return ToLong(v);
            case TT.Bit:
                if (v is string sb) { if (sb.Equals("true", StringComparison.OrdinalIgnoreCase)) return 1L; if (sb.Equals("false", StringComparison.OrdinalIgnoreCase)) return 0L; }
                return ToDouble(v) != 0 ? 1L : 0L;
            case TT.Float4: case TT.Float8: case TT.Money: case TT.SmallMoney: case TT.Decimal:
                {
                    if (v is string s2 && s2.Trim().Length == 0) return 0.0;
                    double d = ToDouble(v);
                    if (ct.T == TT.Decimal) d = (double)Math.Round((decimal)d, ct.Scale, MidpointRounding.AwayFromZero);
                    if (ct.T == TT.Money) d = (double)Math.Round((decimal)d, 4, MidpointRounding.AwayFromZero);
                    if (ct.T == TT.Decimal && ct.Scale == 0) return (long)d;
                    return d;
                }
            case TT.DateTime: case TT.SmallDateTime: case TT.DateTime2:
                {
                    if (v is string s3 && s3.Trim().Length == 0) return Tr.FormatDate(new DateTime(1900, 1, 1));
                    var d = ToDate(v) ?? throw new FormatException();
                    return Tr.FormatDate(d);
                }
            case TT.Date: { var d = ToDate(v) ?? throw new FormatException(); return Tr.FormatDate(d.Date); }
            case TT.Guid:
                {
                    if (v is byte[] gb && gb.Length == 16) return new Guid(gb).ToString().ToUpperInvariant();
                    var s = Str(v).Trim().Trim('{', '}');
                    return Guid.Parse(s).ToString().ToUpperInvariant();
                }
            case TT.NVarChar: case TT.VarChar: case TT.NText: case TT.Text:
                {
                    var s = v is string str ? str : Str(v);
                    if (ct.MaxLen > 0 && s.Length > ct.MaxLen && strict) s = s.Substring(0, ct.MaxLen);
                    return s;
                }
            case TT.Image: case TT.VarBinary:
                return v is byte[] ? v : Encoding.UTF8.GetBytes(Str(v));
        }
        return v;
    }

    /// <summary>Converts a stored SQLite value to the CLR value a TDS column of this type carries.</summary>
    public static object ToClr(object v, ColType ct)
    {
        if (v == null || v is DBNull) return null;
        try
        {
            switch (ct.T)
            {
                case TT.Guid:
                    if (v is Guid) return v;
                    if (v is byte[] b && b.Length == 16) return new Guid(b);
                    return Guid.TryParse(Str(v).Trim('{', '}'), out var g) ? g : null;
                case TT.Int1: case TT.Int2: case TT.Int4: case TT.Int8:
                    if (v is bool bb) return bb ? 1L : 0L;
                    if (v is string s && s.Trim().Length == 0) return 0L;
                    if (v is double dd) return (long)Math.Truncate(dd); // int from float truncates (AVG of ints, a float stored in an int column)
                    return Convert.ToInt64(v, Inv);
                case TT.Bit:
                    if (v is bool) return v;
                    if (v is string sb) return sb == "1" || sb.Equals("true", StringComparison.OrdinalIgnoreCase);
                    return Convert.ToDouble(v, Inv) != 0;
                case TT.Float4: case TT.Float8: return v is string s1 && s1.Trim().Length == 0 ? 0.0 : Convert.ToDouble(v, Inv);
                case TT.Money: case TT.SmallMoney: case TT.Decimal:
                    if (v is string s2 && s2.Trim().Length == 0) return 0m;
                    if (v is double d) return (decimal)d;
                    return Convert.ToDecimal(v, Inv);
                case TT.DateTime: case TT.SmallDateTime: case TT.Date: case TT.DateTime2:
                    if (v is DateTime) return v;
                    if (v is string sd && sd.Trim().Length == 0) return new DateTime(1900, 1, 1); // '' as a date is 1900-01-01
                    return ToDate(v);
                case TT.NVarChar: case TT.VarChar: case TT.NText: case TT.Text: case TT.Variant:
                    if (v is Guid gg) return gg.ToString();
                    if (v is DateTime dt) return dt.ToString("MMM d yyyy h:mmtt", Inv);
                    return Str(v);
                case TT.Image: case TT.VarBinary:
                    return v is byte[] ? v : Encoding.UTF8.GetBytes(Str(v));
            }
        }
        catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException) { return null; }
        return v;
    }

    static string FormatValue(object v, string fmt)
    {
        if (v is string s && ToDate(s) is DateTime d && Iso.IsMatch(s)) return d.ToString(fmt, Inv);
        if (IsNum(v)) return ToDouble(v).ToString(fmt, Inv);
        return Str(v);
    }
}
