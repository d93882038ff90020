// Stand-in for Microsoft SQL Server for this project's tests and start.
// Typing.cs: what SQL Server knows from the schema and SQLite does not: the declared types of the
// columns a statement names. Used to type computed result columns (SUM(money) -> money, COUNT -> int,
// CONVERT/CAST -> the target type, ISNULL -> its first argument's type, CASE, COALESCE and arithmetic by
// type precedence) and to convert text compared with a column as SQL Server does ('' with a numeric column
// is 0, a date string with a date column).
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public partial class Engine
{
    long schemaSeen = -1;
    readonly Dictionary<string, Dictionary<string, string>> declCache = new(StringComparer.OrdinalIgnoreCase);

    /// <summary>The declared type of table.col (full text, e.g. "decimal(18, 2)"), or null.</summary>
    string DeclOf(string table, string col)
    {
        if (table == null || col == null) return null;
        var ver = Convert.ToInt64(Scalar("PRAGMA schema_version"));
        if (ver != schemaSeen) { declCache.Clear(); schemaSeen = ver; }
        if (!declCache.TryGetValue(table, out var cols))
        {
            cols = new(StringComparer.OrdinalIgnoreCase);
            using var cmd = Lite.CreateCommand();
            cmd.CommandText = "SELECT name, type FROM pragma_table_info(@t)"; cmd.Parameters.AddWithValue("@t", table);
            using (var r = cmd.ExecuteReader()) while (r.Read()) cols[r.GetString(0)] = r.IsDBNull(1) ? "" : r.GetString(1);
            declCache[table] = cols;
        }
        return cols.TryGetValue(col, out var d) && d.Length > 0 ? d : null;
    }

    /// <summary>The tables a statement names (after FROM, JOIN, UPDATE, INTO and commas in a FROM list) and their aliases.</summary>
    class Scope
    {
        public Dictionary<string, string> Alias = new(StringComparer.OrdinalIgnoreCase); public List<string> Tables = new();
        public Dictionary<string, List<Tok>> Derived = new(StringComparer.OrdinalIgnoreCase); // alias -> "SELECT ..." of a derived table
    }

    static readonly HashSet<string> JoinWords = new(StringComparer.OrdinalIgnoreCase) { "INNER", "LEFT", "RIGHT", "OUTER", "CROSS", "FULL" };

    static Scope ScopeOf(List<Tok> t)
    {
        var sc = new Scope();
        var inFrom = new Stack<bool>(); bool from = false, expect = false;
        for (int i = 0; i < t.Count; i++)
        {
            var x = t[i];
            if (x.IsOp("("))
            {
                if (expect && i + 1 < t.Count && t[i + 1].Is("SELECT"))
                {
                    int c = Tr.Close(t, i), a = c + 1;
                    if (a < t.Count && t[a].Is("AS")) a++;
                    if (a < t.Count && t[a].IsName && !Tr.IsKeyword(t[a])) sc.Derived.TryAdd(t[a].Text, t.GetRange(i + 1, c - i - 1));
                }
                inFrom.Push(from); from = false; expect = false; continue;
            }
            if (x.IsOp(")")) { from = inFrom.Count > 0 && inFrom.Pop(); expect = false; continue; }
            if (x.Is("FROM") || x.Is("JOIN") || x.Is("UPDATE") || x.Is("INTO")) { from = true; expect = true; continue; }
            if (x.IsOp(",") && from) { expect = true; continue; }
            if (x.Kind == K.Word && Tr.IsKeyword(x) && !JoinWords.Contains(x.Text)) { if (!x.Is("AS")) from = expect = false; continue; }
            if (!expect || !x.IsName || JoinWords.Contains(x.Text)) continue;
            string name = x.Text;
            while (i + 2 < t.Count && t[i + 1].IsOp(".") && t[i + 2].IsName) { i += 2; name = t[i].Text; }
            expect = false;
            sc.Tables.Add(name);
            int j = i + 1;
            if (j < t.Count && t[j].Is("AS")) j++;
            if (j < t.Count && t[j].IsName && !Tr.IsKeyword(t[j]) && !JoinWords.Contains(t[j].Text)) { sc.Alias[t[j].Text] = name; i = j; }
        }
        return sc;
    }

    ColType Resolve(Scope sc, string qual, string col)
    {
        if (qual != null)
            return sc.Derived.TryGetValue(qual, out var dq) ? DerivedColType(dq, col) : ColType.FromDeclared(DeclOf(sc.Alias.TryGetValue(qual, out var tn) ? tn : qual, col));
        foreach (var tb in sc.Tables) { var d = DeclOf(tb, col); if (d != null) return ColType.FromDeclared(d); }
        foreach (var dq in sc.Derived.Values) { var ct = DerivedColType(dq, col); if (ct != null) return ct; }
        return null;
    }

    int derivedDepth;
    /// <summary>The type of a derived table's column: its select item of that name, typed as a select item.</summary>
    ColType DerivedColType(List<Tok> sub, string col)
    {
        if (derivedDepth > 8) return null;
        if (sub.Count < 2 || !sub[0].Is("SELECT")) return null;
        int end = sub.Count, d = 0;
        for (int i = 1; i < sub.Count; i++)
        {
            if (sub[i].IsOp("(")) d++; else if (sub[i].IsOp(")")) d--;
            else if (d == 0 && (sub[i].Is("FROM") || sub[i].Is("UNION") || sub[i].Is("WHERE") || sub[i].Is("GROUP") || sub[i].Is("ORDER") || sub[i].Is("LIMIT"))) { end = i; break; }
        }
        int s0 = sub[1].Is("DISTINCT") || sub[1].Is("ALL") ? 2 : 1;
        foreach (var it in Tr.SplitTop(sub.GetRange(s0, end - s0), ","))
        {
            List<Tok> e = null;
            bool named = it.Count >= 1 && it[^1].IsName && string.Equals(it[^1].Text, col, StringComparison.OrdinalIgnoreCase);
            if (named && it.Count >= 3 && it[^2].Is("AS")) e = it.GetRange(0, it.Count - 2);
            else if (named && (it.Count == 1 || it[^2].IsOp("."))) e = it;
            else if (named && it.Count >= 2) e = it.GetRange(0, it.Count - 1);
            if (e == null) continue;
            derivedDepth++;
            try { return ExprType(e, ScopeOf(sub)); } finally { derivedDepth--; }
        }
        return null;
    }

    static bool IsNumeric(ColType c) => c != null && c.T is TT.Int1 or TT.Int2 or TT.Int4 or TT.Int8 or TT.Bit or TT.Float4 or TT.Float8 or TT.Money or TT.SmallMoney or TT.Decimal;

    /// <summary>The T-SQL type of a select-list expression where SQL Server takes it from the schema, or null.</summary>
    ColType ExprType(List<Tok> e, Scope sc)
    {
        while (e.Count > 2 && e[0].IsOp("(") && Tr.Close(e, 0) == e.Count - 1) e = e.GetRange(1, e.Count - 2);
        if (e.Count == 1 && e[0].IsName && !Tr.IsKeyword(e[0])) return Resolve(sc, null, e[0].Text);
        if (e.Count == 3 && e[0].IsName && e[1].IsOp(".") && e[2].IsName) return Resolve(sc, e[0].Text, e[2].Text);
        // numeric literals: int, or decimal with the literal's digits
        if (e.Count >= 2 && (e[0].IsOp("-") || e[0].IsOp("+")) && SplitArith(e.GetRange(1, e.Count - 1)) == null) return ExprType(e.GetRange(1, e.Count - 1), sc);
        if (e.Count == 1 && e[0].Kind == K.Num)
        {
            var n = e[0].Text;
            if (n.IndexOfAny(new[] { 'e', 'E' }) >= 0) return ColType.Of(TT.Float8);
            int dot = n.IndexOf('.');
            if (dot < 0) return long.TryParse(n, out var l) && l <= int.MaxValue ? ColType.Of(TT.Int4) : new ColType { T = TT.Decimal, Name = "decimal", Prec = (byte)Math.Min(38, n.Length), Scale = 0 };
            return new ColType { T = TT.Decimal, Name = "decimal", Prec = (byte)Math.Min(38, Math.Max(1, n.Length - 1)), Scale = (byte)(n.Length - dot - 1) };
        }
        if (e.Count >= 3 && e[0].Is("CASE") && e[^1].Is("END")) return CaseType(e, sc);
        var operands = SplitArith(e);
        if (operands != null) return ArithType(operands.Select(o => ExprType(o, sc)).ToList());
        if (e.Count < 3 || e[0].Kind != K.Word || !e[1].IsOp("(")) return null;
        int close = Tr.Close(e, 1);
        if (close != e.Count - 1 && !(e[close + 1].Is("OVER") && e.Count > close + 2 && Tr.Close(e, close + 2) == e.Count - 1)) return null;
        var args = Tr.SplitTop(e.GetRange(2, close - 2), ",");
        var a0 = args[0].Where(x => !x.Is("DISTINCT") && !x.Is("ALL")).ToList();
        switch (e[0].Text.ToLowerInvariant())
        {
            case "count": return ColType.Of(TT.Int4);
            case "count_big": return ColType.Of(TT.Int8);
            case "sum": case "avg":
                {
                    var a = a0.Count > 0 ? ExprType(a0, sc) : null;
                    if (a == null) return null;
                    switch (a.T)
                    {
                        case TT.Int1: case TT.Int2: case TT.Int4: return ColType.Of(TT.Int4);
                        case TT.Int8: return ColType.Of(TT.Int8);
                        case TT.Money: case TT.SmallMoney: return ColType.Of(TT.Money);
                        case TT.Float4: case TT.Float8: return ColType.Of(TT.Float8);
                        case TT.Decimal: return new ColType { T = TT.Decimal, Name = "decimal", Prec = 38, Scale = e[0].Is("avg") ? Math.Max(a.Scale, (byte)6) : a.Scale };
                    }
                    return null;
                }
            case "min": case "max": case "tsql_round": case "abs": case "tsql_floor": case "tsql_ceiling":
                return a0.Count > 0 ? ExprType(a0, sc) : null;
            // ISNULL has the type of its first argument (ifnull is ISNULL translated; T-SQL has no IFNULL)
            case "ifnull": return ExprType(args[0], sc);
            case "coalesce": return HighestType(args, sc);
            case "tsql_convert": case "tsql_try_convert":
                return args[0].Count == 1 && args[0][0].Kind == K.Str ? ColType.FromDeclared(args[0][0].Text) : null;
            case "tsql_getdate": case "tsql_getutcdate": case "tsql_dateadd": return ColType.Of(TT.DateTime);
            case "tsql_datediff": case "tsql_datepart": case "tsql_year": case "tsql_month": case "tsql_day": case "tsql_len": case "tsql_charindex": return ColType.Of(TT.Int4);
            case "tsql_newid": return ColType.Of(TT.Guid);
            case "tsql_add": case "tsql_sub":
                {
                    // '+' with a text operand joins text; numbers (and dates) take the higher type
                    var ts = args.Select(a => a.Count == 1 && a[0].Kind == K.Str ? new ColType { T = TT.NVarChar, MaxLen = 4000, Name = "nvarchar" } : ExprType(a, sc)).ToList();
                    if (e[0].Is("tsql_add") && ts.Any(x => x != null && x.IsText)) return new ColType { T = TT.NVarChar, MaxLen = 4000, Name = "nvarchar" };
                    return ArithType(ts);
                }
            case "tsql_concat": case "tsql_left": case "tsql_right": case "tsql_substring": case "tsql_replace": case "tsql_stuff": case "tsql_reverse":
            case "lower": case "upper": case "ltrim": case "rtrim": case "tsql_str": case "tsql_space": case "tsql_replicate": case "tsql_datename":
                return new ColType { T = TT.NVarChar, MaxLen = 4000, Name = "nvarchar" };
        }
        return null;
    }

    // SQL Server's data type precedence, highest first (the types a CASE can mix)
    static readonly TT[] Precedence = { TT.DateTime2, TT.DateTime, TT.SmallDateTime, TT.Date, TT.Float8, TT.Float4, TT.Decimal, TT.Money, TT.SmallMoney,
        TT.Int8, TT.Int4, TT.Int2, TT.Int1, TT.Bit, TT.NText, TT.Text, TT.Image, TT.Guid, TT.NVarChar, TT.VarChar, TT.VarBinary };

    /// <summary>A CASE has the highest-precedence type of its results (a NULL result counts for none).</summary>
    ColType CaseType(List<Tok> e, Scope sc)
    {
        var results = new List<List<Tok>>(); List<Tok> cur = null; int d = 0, cd = 0;
        for (int i = 1; i < e.Count - 1; i++)
        {
            var x = e[i];
            if (x.IsOp("(")) d++; else if (x.IsOp(")")) d--;
            else if (d == 0 && x.Is("CASE")) cd++;
            else if (d == 0 && x.Is("END") && cd > 0) cd--;
            else if (d == 0 && cd == 0 && (x.Is("WHEN") || x.Is("ELSE") || x.Is("THEN")))
            {
                cur = null;
                if (!x.Is("WHEN")) results.Add(cur = new List<Tok>());
                continue;
            }
            cur?.Add(x);
        }
        return HighestType(results, sc);
    }

    /// <summary>The highest-precedence type of the expressions (a NULL counts for none), as SQL Server types a
    /// CASE's results and COALESCE's arguments; null when one is unknown.</summary>
    ColType HighestType(List<List<Tok>> results, Scope sc)
    {
        ColType best = null; int bestRank = int.MaxValue;
        foreach (var r in results)
        {
            if (r.Count == 1 && r[0].Is("NULL")) continue;
            var ct = ExprType(r, sc);
            if (ct == null) return null;
            int rank = Array.IndexOf(Precedence, ct.T); if (rank < 0) return null;
            if (rank < bestRank) { best = ct; bestRank = rank; }
            else if (rank == bestRank && ct.T == TT.Decimal && best.T == TT.Decimal) best = new ColType { T = TT.Decimal, Name = "decimal", Prec = 38, Scale = Math.Max(ct.Scale, best.Scale) };
            else if (rank == bestRank && ct.T == TT.NVarChar && ct.MaxLen > best.MaxLen) best = ct;
        }
        return best;
    }

    static readonly HashSet<string> ArithOps = new() { "+", "-", "*", "/", "%" };

    /// <summary>The operands of a top-level arithmetic expression (a * b - c), or null when it is not one.</summary>
    static List<List<Tok>> SplitArith(List<Tok> e)
    {
        var r = new List<List<Tok>> { new() }; int d = 0, cd = 0;
        for (int i = 0; i < e.Count; i++)
        {
            var x = e[i];
            if (x.IsOp("(")) d++; else if (x.IsOp(")")) d--;
            else if (x.Is("CASE")) cd++; else if (x.Is("END") && cd > 0) cd--;
            bool binary = d == 0 && cd == 0 && x.Kind == K.Op && ArithOps.Contains(x.Text) && r[^1].Count > 0;
            if (binary) { r.Add(new()); continue; }
            r[^1].Add(x);
        }
        return r.Count >= 2 && r.All(o => o.Count > 0) ? r : null;
    }

    /// <summary>The type of arithmetic over operands of these types: the highest by precedence (null if one is unknown or text).</summary>
    static ColType ArithType(List<ColType> ts)
    {
        if (ts.Count == 0 || ts.Any(x => x == null || !(IsNumeric(x) || x.IsDate))) return null;
        var best = ts.OrderBy(x => Array.IndexOf(Precedence, x.T)).First();
        if (best.T == TT.Decimal) return new ColType { T = TT.Decimal, Name = "decimal", Prec = 38, Scale = ts.Where(x => x.T == TT.Decimal).Max(x => x.Scale) };
        if (best.T is TT.Int1 or TT.Int2 or TT.Bit) return ColType.Of(TT.Int4);
        return best;
    }

    /// <summary>Types of the items of the outermost select list (null where unknown), or null when it holds a *.</summary>
    List<ColType> ItemTypes(List<Tok> t)
    {
        int d = 0, sel = -1;
        for (int i = 0; i < t.Count; i++)
        {
            if (t[i].IsOp("(")) d++; else if (t[i].IsOp(")")) d--;
            else if (d == 0 && t[i].Is("SELECT")) { sel = i; break; }
        }
        if (sel < 0) return null;
        int s = sel + 1;
        if (s < t.Count && (t[s].Is("DISTINCT") || t[s].Is("ALL"))) s++;
        int k = s; d = 0;
        for (; k < t.Count; k++)
        {
            var x = t[k];
            if (x.IsOp("(")) d++; else if (x.IsOp(")")) { if (d == 0) break; d--; }
            else if (d == 0 && (x.Is("FROM") || x.Is("INTO") || x.Is("WHERE") || x.Is("UNION") || x.Is("ORDER") || x.Is("GROUP") || x.Is("HAVING") || x.Is("LIMIT") || x.Is("EXCEPT") || x.Is("INTERSECT"))) break;
        }
        var items = Tr.SplitTop(t.GetRange(s, k - s), ",");
        // SELECT * FROM (SELECT ...) alias: the derived table's items
        if (items.Count == 1 && items[0].Count == 1 && items[0][0].IsOp("*") && k + 1 < t.Count && t[k].Is("FROM") && t[k + 1].IsOp("(") && k + 2 < t.Count && t[k + 2].Is("SELECT"))
        {
            int c = Tr.Close(t, k + 1), a = c + 1;
            if (a < t.Count && t[a].Is("AS")) a++;
            if (a < t.Count && t[a].IsName) a++;
            if (a == t.Count || t[a].Is("WHERE") || t[a].Is("ORDER") || t[a].Is("LIMIT")) return ItemTypes(t.GetRange(k + 2, c - k - 2));
        }
        if (items.Any(it => it.Count > 0 && it[^1].IsOp("*"))) return null;
        var sc = ScopeOf(t);
        var res = new List<ColType>();
        foreach (var it0 in items)
        {
            var it = it0;
            if (it.Count >= 3 && it[^2].Is("AS")) it = it.GetRange(0, it.Count - 2);
            else if (it.Count >= 2 && it[^1].IsName && !Tr.IsKeyword(it[^1]) && !it[^2].IsOp(".")) it = it.GetRange(0, it.Count - 1);
            ColType ct = null;
            try { ct = it.Count > 0 ? ExprType(it, sc) : null; } catch (TSqlException) { }
            res.Add(ct);
        }
        return res;
    }

    static readonly HashSet<string> CmpOps = new() { "=", "<>", "!=", "<", ">", "<=", ">=" };

    /// <summary>Text as SQL Server converts it for a column of this type: '' is 0 for numbers and 1900-01-01
    /// for dates, a date string is a date (in the stored form); null where nothing changes.</summary>
    static Tok ConvertFor(ColType ct, string text)
    {
        if (ct == null) return null;
        if (text.Trim().Length == 0) return IsNumeric(ct) ? new Tok(K.Num, "0") : ct.IsDate ? new Tok(K.Str, Tr.FormatDate(new DateTime(1900, 1, 1))) : null;
        return ct.IsDate && Tr.ParseDate(text, true) is DateTime dt ? new Tok(K.Str, Tr.FormatDate(ct.T == TT.Date ? dt.Date : dt)) : null;
    }

    /// <summary>INSERT INTO t (cols) VALUES (...): a text variable or '' given for a numeric or date column is
    /// converted as SQL Server converts it (a date string such as "12/14/2024" is stored as a date).</summary>
    List<Tok> FixInsertValues(List<Tok> t)
    {
        int vi = Tr.FirstTopLevel(t, "VALUES");
        if (vi < 0 || t.Count < 4) return t;
        int n = 2; string table = t[n].Text; while (n + 2 < vi && t[n + 1].IsOp(".")) { n += 2; table = t[n].Text; }
        List<string> cols;
        if (n + 1 < vi && t[n + 1].IsOp("(")) cols = Tr.SplitTop(t.GetRange(n + 2, Tr.Close(t, n + 1) - n - 2), ",").Select(c => c.LastOrDefault(x => x.IsName)?.Text).ToList();
        else
        {
            cols = new List<string>();
            using var cmd = Lite.CreateCommand(); cmd.CommandText = "SELECT name FROM pragma_table_info(@t)"; cmd.Parameters.AddWithValue("@t", table);
            using var r = cmd.ExecuteReader(); while (r.Read()) cols.Add(r.GetString(0));
        }
        for (int i = vi + 1; i < t.Count; i++)
        {
            if (!t[i].IsOp("(")) continue;
            int c = Tr.Close(t, i), k = 0, start = i + 1;
            for (int j = i + 1; j <= c; j++)
            {
                if (t[j].IsOp("(")) { j = Tr.Close(t, j); continue; }
                if (!t[j].IsOp(",") && j != c) continue;
                // one value: a lone literal or variable (COLLATE NOCASE may follow)
                int len = j - start;
                if (k < cols.Count && (len == 1 || len == 3 && t[start + 1].Is("COLLATE")))
                {
                    var x = t[start];
                    string text = x.Kind == K.Str ? x.Text : x.Kind == K.Var && vars.TryGetValue(x.Text, out var v) && v.V is string vs ? vs : null;
                    if (text != null && (x.Kind == K.Var || text.Trim().Length == 0) && ConvertFor(ColType.FromDeclared(DeclOf(table, cols[k])), text) is Tok nt) t[start] = nt;
                }
                k++; start = j + 1;
            }
            i = c;
        }
        return t;
    }

    /// <summary>SQL Server converts the text it compares with a column to the column's type: '' (or blanks)
    /// with a numeric column is 0 ("col = ''" matches 0), a date string (literal or variable) with a date column is a
    /// date (also in "col BETWEEN '2026/12/1' AND '2026/12/20'"), and a text
    /// column with a uniqueidentifier column is a uniqueidentifier (trailing blanks dropped).</summary>
    List<Tok> FixBlankVsNumber(List<Tok> t)
    {
        Scope sc = null;
        for (int i = 0; i < t.Count; i++)
        {
            // a literal or a variable holding text: blank (-> 0 for numbers) or a date (-> the stored date form)
            string text = t[i].Kind == K.Str ? t[i].Text : t[i].Kind == K.Var && vars.TryGetValue(t[i].Text, out var v) && v.V is string vs ? vs : null;
            if (text == null) continue;
            string qual = null, col = null;
            List<Tok> expr = null;
            // col op '', col BETWEEN '' AND '' (or a function's value: DATEADD(...) BETWEEN '' AND '')
            int o = i - 1;
            if (o >= 3 && t[o].Is("AND") && (t[o - 1].Kind == K.Str || t[o - 1].Kind == K.Var) && t[o - 2].Is("BETWEEN")) o -= 2;
            bool cmp = o >= 1 && (t[o].Kind == K.Op && CmpOps.Contains(t[o].Text) || t[o].Is("BETWEEN"));
            if (cmp && t[o - 1].IsName && !Tr.IsKeyword(t[o - 1]))
            {
                col = t[o - 1].Text;
                if (o >= 3 && t[o - 2].IsOp(".") && t[o - 3].IsName) qual = t[o - 3].Text;
            }
            else if (cmp && t[o - 1].IsOp(")"))
            {
                int k = o - 1, depth = 0;
                for (; k >= 0; k--) { if (t[k].IsOp(")")) depth++; else if (t[k].IsOp("(") && --depth == 0) break; }
                if (k >= 1 && t[k - 1].IsName) { expr = t.GetRange(k - 1, o - k + 1); col = ""; }
            }
            else
            {
                // '' op col
                int j = i + 1;
                if (j < t.Count && t[j].Is("COLLATE")) j += 2;
                if (j + 1 < t.Count && t[j].Kind == K.Op && CmpOps.Contains(t[j].Text) && t[j + 1].IsName && !Tr.IsKeyword(t[j + 1]))
                {
                    if (j + 3 < t.Count && t[j + 2].IsOp(".") && t[j + 3].IsName) { qual = t[j + 1].Text; col = t[j + 3].Text; if (j + 4 < t.Count && t[j + 4].IsOp("(")) col = null; }
                    else if (!(j + 2 < t.Count && (t[j + 2].IsOp("(") || t[j + 2].IsOp(".")))) col = t[j + 1].Text;
                }
            }
            if (col == null) continue;
            sc ??= ScopeOf(t);
            ColType ct = null;
            try { ct = expr != null ? ExprType(expr, sc) : Resolve(sc, qual, col); } catch (TSqlException) { }
            if (expr != null && ct?.IsDate != true) continue;
            if (ConvertFor(ct, text) is Tok nt) t[i] = nt;
        }
        // a text column compared with a uniqueidentifier column (CONVERT(CHAR(40), id) of a derived table) is converted to uniqueidentifier
        for (int i = 1; i + 1 < t.Count; i++)
        {
            if (!t[i].IsOp("=") && !t[i].IsOp("<>") && !t[i].IsOp("!=")) continue;
            int ls = i >= 3 && t[i - 2].IsOp(".") ? i - 3 : i - 1, re = i + 3 < t.Count && t[i + 2].IsOp(".") ? i + 3 : i + 1;
            bool Col(int a, int b) => t[a].IsName && !Tr.IsKeyword(t[a]) && t[b].IsName && !Tr.IsKeyword(t[b]);
            if (!Col(ls, i - 1) || !Col(i + 1, re) || ls > 0 && (t[ls - 1].IsOp(".") || t[ls - 1].Kind == K.Op && ArithOps.Contains(t[ls - 1].Text))
                || re + 1 < t.Count && (t[re + 1].IsOp("(") || t[re + 1].IsOp(".") || t[re + 1].Kind == K.Op && ArithOps.Contains(t[re + 1].Text))) continue;
            sc ??= ScopeOf(t);
            ColType lt = Resolve(sc, ls < i - 1 ? t[ls].Text : null, t[i - 1].Text), rt = Resolve(sc, re > i + 1 ? t[i + 1].Text : null, t[re].Text);
            int ws, we;
            if (lt?.T == TT.Guid && rt?.IsText == true) { ws = i + 1; we = re; }
            else if (rt?.T == TT.Guid && lt?.IsText == true) { ws = ls; we = i - 1; }
            else continue;
            t.Insert(we + 1, new Tok(K.Op, ")"));
            t.InsertRange(ws, new[] { new Tok(K.Word, "tsql_try_convert"), new Tok(K.Op, "("), new Tok(K.Str, "uniqueidentifier"), new Tok(K.Op, ",") });
            i = re + 5;
        }
        return t;
    }
}
