// Stand-in for SQL Server: rewrites the tokens of one T-SQL statement into SQLite's dialect
// ([names], dbo., db..table, TOP, getdate(), convert(), STRING_AGG, '+' on strings, DDL options, ...).
using System.Globalization;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

sealed partial class SqlSession
{
    static readonly Regex DateLiteral = new(@"^\d{4}-\d{1,2}-\d{1,2}([ T]\d{1,2}:\d{2}(:\d{2}(\.\d{1,7})?)?)?$", RegexOptions.Compiled);
    static readonly HashSet<string> StringFunctions = new(StringComparer.OrdinalIgnoreCase) {
        "UPPER", "LOWER", "LTRIM", "RTRIM", "TRIM", "SUBSTR", "REPLACE", "strftime", "group_concat", "printf", "IFNULL", "char", "hex" };

    static readonly HashSet<string> NotAlias = new(StringComparer.OrdinalIgnoreCase) {
        "WHERE", "JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "ON", "ORDER", "GROUP", "UNION", "HAVING", "LIMIT", "WITH", "EXCEPT", "INTERSECT", "SET", "OPTION" };

    static List<Tok> Now(bool utc = false) => Lexer.Tokens("strftime('%Y-%m-%d %H:%M:%f','now'" + (utc ? ")" : ",'localtime')"));

    List<Tok> Rw(List<Tok> input, Ctx ctx)
    {
        var t = Tops(new List<Tok>(input));
        var o = new List<Tok>();
        for (int i = 0; i < t.Count; i++)
        {
            var x = t[i];
            Tok Next(int k = 1) => i + k < t.Count ? t[i + k] : Tok.O(";");
            if (x.Kind == K.Var && x.Text.StartsWith("@@")) { o.AddRange(Global(x.Text, ctx)); continue; }
            // A string literal shaped like a date or date-time is rewritten into
            // TdsTypes.DateFormat wherever it appears, even where it is only text, such as a value
            // for a varchar column. SQL Server keeps every literal as written.
            if (x.Kind == K.Str) { o.Add(Tok.S(DateLiteral.IsMatch(x.Text) ? CanonDate(x.Text) : x.Text)); continue; }
            if (x.IsName && Next().IsOp(".")) { i = QualifiedName(t, i, o, ctx) - 1; continue; }
            if (x.Kind == K.Word && x.Text.StartsWith('#')) { o.Add(Tok.Q(x.Text)); continue; }
            if (x.Kind == K.Word)
            {
                if (Next().IsOp("("))
                {
                    int c = Close(t, i + 1);
                    var f = Function(x.U, SplitCommas(t.GetRange(i + 2, c - i - 2)), t, ref c, ctx);
                    if (f != null) { o.AddRange(f); i = c; continue; }
                    if (Next(2).Is("max") && Next(3).IsOp(")")) { o.Add(x); i += 3; continue; }
                }
                switch (x.U)
                {
                    case "CLUSTERED": case "NONCLUSTERED": continue;
                    case "WITH":
                        // WITH ( ... ) is dropped whole, so table hints such as NOLOCK and index
                        // or table options have no effect here, where SQL Server applies them.
                        if (Next().IsOp("(")) { i = Close(t, i + 1); continue; }
                        if (Next().Is("CHECK") || Next().Is("NOCHECK")) { i++; continue; }
                        break;
                    case "ON":
                        if (Next().IsName && Next().Text.Equals("PRIMARY", StringComparison.OrdinalIgnoreCase) && !Next(2).Is("KEY")) { i++; continue; }
                        break;
                    case "TEXTIMAGE_ON": case "FILESTREAM_ON": i++; continue;
                    case "CURRENT_TIMESTAMP": o.AddRange(Now()); continue;
                    case "SYSOBJECTS": case "SYSDATABASES":
                        o.AddRange(CatalogView(null, x.U == "SYSOBJECTS" ? "sysobjects" : "sys.databases"));
                        if (o[^1].IsOp(")") && !(Next().Is("AS") || Next().Kind == K.QId || Next().Kind == K.Word && !NotAlias.Contains(Next().Text))) { o.Add(Tok.W("AS")); o.Add(Tok.Q(x.Text)); }
                        continue;
                    case "COLLATE":
                        o.Add(x);
                        // Case-insensitive collations become SQLite's NOCASE, which folds only
                        // ASCII letters. A SQL Server _CI_ collation also folds other letters and
                        // follows its own accent and sort rules.
                        o.Add(Tok.W(Regex.IsMatch(Next().Text, "_CS_|BIN", RegexOptions.IgnoreCase) ? "BINARY" : "NOCASE"));
                        i++;
                        continue;
                }
            }
            o.Add(x);
        }
        Concat(o, ctx);
        return o;
    }

    static string CanonDate(string s) => TdsTypes.ParseDate(s) is DateTime d ? d.ToString(TdsTypes.DateFormat, CultureInfo.InvariantCulture) : s;

    List<Tok> Global(string name, Ctx ctx) => name.ToUpperInvariant() switch
    {
        "@@IDENTITY" => Lexer.Tokens("last_insert_rowid()"),
        "@@ROWCOUNT" => new() { new Tok(K.Num, ctx.RowCount.ToString(CultureInfo.InvariantCulture)) },
        "@@TRANCOUNT" => new() { new Tok(K.Num, tranDepth.ToString(CultureInfo.InvariantCulture)) },
        "@@ERROR" => new() { new Tok(K.Num, ctx.ErrorNumber.ToString(CultureInfo.InvariantCulture)) },
        "@@SPID" => new() { new Tok(K.Num, "51") },
        "@@FETCH_STATUS" => new() { new Tok(K.Num, "-1") },
        "@@VERSION" => new() { Tok.S("Microsoft SQL Server 2022 (16.0.1000) - stand-in on SQLite " + raw_version()) },
        "@@SERVERNAME" => new() { Tok.S(Server.Name) },
        "@@LANGUAGE" => new() { Tok.S("us_english") },
        _ => throw new TSqlError(137, $"Must declare the scalar variable \"{name}\"."),
    };

    static string raw_version() => SQLitePCL.raw.sqlite3_libversion().utf8_to_string();

    /// <summary>Copies a dotted name into o in SQLite's form; returns the index after it.</summary>
    int QualifiedName(List<Tok> t, int i, List<Tok> o, Ctx ctx)
    {
        var parts = new List<Tok> { t[i] };
        int j = i + 1;
        while (j < t.Count && t[j].IsOp("."))
        {
            j++;
            if (j < t.Count && (t[j].IsName || t[j].IsOp("*"))) parts.Add(t[j++]);
            else parts.Add(null);
        }
        bool IsPart(int k, string s) => k < parts.Count && parts[k] != null && parts[k].IsName && parts[k].Text.Equals(s, StringComparison.OrdinalIgnoreCase);
        string db = null;
        List<Tok> rest;
        List<Tok> view = null;
        if (IsPart(0, "INFORMATION_SCHEMA") && parts.Count == 2) view = CatalogView(null, parts[1].Text);
        else if (IsPart(1, "INFORMATION_SCHEMA") && parts.Count == 3) view = CatalogView(parts[0].Text, parts[2].Text);
        else if (IsPart(0, "sys") && parts.Count == 2) view = CatalogView(null, "sys." + parts[1].Text);
        else if (IsPart(1, "sys") && parts.Count == 3) view = CatalogView(parts[0].Text, "sys." + parts[2].Text);
        else if (IsPart(0, "dbo") && IsPart(1, "sysobjects") && parts.Count == 2) view = CatalogView(null, "sysobjects");
        if (view != null)
        {
            o.AddRange(view);
            // the subquery takes the view's name unless the statement gives it an alias
            var n = j < t.Count ? t[j] : null;
            bool alias = n != null && (n.Is("AS") || n.Kind == K.QId || n.Kind == K.Word && !NotAlias.Contains(n.Text));
            if (!alias && view[0].IsOp("(")) { o.Add(Tok.W("AS")); o.Add(Tok.Q(parts[^1].Text)); }
            return j;
        }
        if (IsPart(0, "dbo")) rest = parts.Skip(1).ToList();
        else if (parts.Count >= 3 && parts[0] != null) { db = parts[0].Text; rest = parts.Skip(2).ToList(); }
        else rest = parts;
        if (db != null)
        {
            string schema = SchemaOf(db);
            if (schema != "main") { o.Add(Tok.Q(schema)); o.Add(Tok.O(".")); }
        }
        for (int k = 0; k < rest.Count; k++)
        {
            if (k > 0) o.Add(Tok.O("."));
            var p = rest[k];
            if (p == null) continue;
            o.Add(p.Kind == K.Word && p.Text.StartsWith('#') ? Tok.Q(p.Text) : p);
        }
        return j;
    }

    /// <summary>SELECT [DISTINCT] TOP n ... becomes ... LIMIT n at the end of that SELECT.</summary>
    static List<Tok> Tops(List<Tok> t)
    {
        for (int i = 0; i < t.Count; i++)
        {
            if (!t[i].Is("SELECT") && !t[i].Is("DELETE") && !t[i].Is("UPDATE")) continue;
            int j = i + 1;
            if (j < t.Count && (t[j].Is("DISTINCT") || t[j].Is("ALL"))) j++;
            if (j >= t.Count || !t[j].Is("TOP")) continue;
            int end;
            List<Tok> n;
            if (j + 1 < t.Count && t[j + 1].IsOp("(")) { int c = Close(t, j + 1); n = t.GetRange(j + 1, c - j); end = c + 1; }
            else { n = new() { t[j + 1] }; end = j + 2; }
            bool percent = end < t.Count && t[end].Is("PERCENT");
            if (percent) end++;
            if (end + 1 < t.Count && t[end].Is("WITH") && t[end + 1].Is("TIES")) end += 2;
            // TOP ... PERCENT is removed with no LIMIT added, so all rows come back, and WITH TIES
            // is dropped. DELETE TOP and UPDATE TOP throw error 102 below. SQL Server returns that
            // share of rows, adds the tied rows, and accepts TOP in DELETE and UPDATE.
            t.RemoveRange(j, end - j);
            if (percent) continue;
            if (!t[i].Is("SELECT"))
                throw new TSqlError(102, $"{t[i].Text} TOP is not supported here.");
            int depth = 0, k = i + 1;
            for (; k < t.Count; k++)
            {
                if (t[k].IsOp("(")) depth++;
                else if (t[k].IsOp(")")) { if (depth == 0) break; depth--; }
                else if (depth == 0 && (t[k].Is("UNION") || t[k].Is("EXCEPT") || t[k].Is("INTERSECT"))) break;
            }
            var lim = new List<Tok> { Tok.W("LIMIT") };
            lim.AddRange(n);
            t.InsertRange(k, lim);
        }
        return t;
    }

    /// <summary>'+' between strings is '||' in SQLite.</summary>
    void Concat(List<Tok> o, Ctx ctx)
    {
        for (int k = 0; k < o.Count; k++)
        {
            if (!o[k].IsOp("+")) continue;
            // the run of operands joined at this depth
            int a = k, b = k, depth = 0;
            while (a > 0)
            {
                var p = o[a - 1];
                if (p.IsOp(")")) depth++;
                else if (p.IsOp("(")) { if (depth == 0) break; depth--; }
                else if (depth == 0 && Boundary(p)) break;
                a--;
            }
            depth = 0;
            while (b < o.Count - 1)
            {
                var p = o[b + 1];
                if (p.IsOp("(")) depth++;
                else if (p.IsOp(")")) { if (depth == 0) break; depth--; }
                else if (depth == 0 && Boundary(p)) break;
                b++;
            }
            // '+' becomes '||' only when some operand at this depth is visibly text: a string
            // literal, a variable holding a string, a call to one of StringFunctions, or a CAST to
            // TEXT. For example, first + ' ' + last turns both '+' into '||' because of the
            // literal. Two string columns joined alone stay as SQLite addition, which turns text
            // into numbers, while SQL Server concatenates them by their types.
            bool text = false;
            depth = 0;
            for (int m = a; m <= b && !text; m++)
            {
                var p = o[m];
                if (p.IsOp("(")) { depth++; continue; }
                if (p.IsOp(")")) { depth--; continue; }
                if (depth != 0) continue;
                if (p.Kind == K.Str) text = true;
                else if (p.Kind == K.Var && ctx.Vars.TryGetValue(p.Text.Substring(1), out var v) && v is string) text = true;
                else if (p.Kind == K.Word && m + 1 <= b && o[m + 1].IsOp("(") && StringFunctions.Contains(p.Text)) text = true;
                else if (p.Is("CAST") && m + 1 <= b && o[m + 1].IsOp("(") && o[Close(o, m + 1) - 1].Is("TEXT")) text = true;
            }
            if (!text) continue;
            depth = 0;
            for (int m = a; m <= b; m++)
            {
                if (o[m].IsOp("(")) depth++;
                else if (o[m].IsOp(")")) depth--;
                else if (depth == 0 && o[m].IsOp("+")) o[m] = Tok.O("||");
            }
        }
    }

    static bool Boundary(Tok p) => p.IsOp(",") || p.IsOp("=") || p.IsOp("<") || p.IsOp(">") || p.IsOp("<>") || p.IsOp("!=") || p.IsOp("<=") || p.IsOp(">=") || p.IsOp(";")
        || p.Kind == K.Word && (p.Is("SELECT") || p.Is("FROM") || p.Is("WHERE") || p.Is("AND") || p.Is("OR") || p.Is("WHEN") || p.Is("THEN") || p.Is("ELSE")
            || p.Is("END") || p.Is("AS") || p.Is("SET") || p.Is("VALUES") || p.Is("ON") || p.Is("IS") || p.Is("LIKE") || p.Is("IN") || p.Is("BETWEEN")
            || p.Is("ORDER") || p.Is("GROUP") || p.Is("HAVING") || p.Is("BY") || p.Is("NOT") || p.Is("CASE") || p.Is("RETURN") || p.Is("LIMIT"));

    static readonly Dictionary<string, string> DateUnits = new(StringComparer.OrdinalIgnoreCase)
    {
        ["year"] = "years", ["yy"] = "years", ["yyyy"] = "years", ["quarter"] = "quarters", ["qq"] = "quarters", ["q"] = "quarters",
        ["month"] = "months", ["mm"] = "months", ["m"] = "months",
        ["day"] = "days", ["dd"] = "days", ["d"] = "days", ["dayofyear"] = "days", ["dy"] = "days", ["y"] = "days", ["weekday"] = "days", ["dw"] = "days",
        ["week"] = "weeks", ["wk"] = "weeks", ["ww"] = "weeks",
        ["hour"] = "hours", ["hh"] = "hours", ["minute"] = "minutes", ["mi"] = "minutes", ["n"] = "minutes",
        ["second"] = "seconds", ["ss"] = "seconds", ["s"] = "seconds", ["millisecond"] = "ms", ["ms"] = "ms",
    };

    static readonly Dictionary<int, string> DateStyles = new()
    {
        [0] = "%m %d %Y %H:%M", [100] = "%m %d %Y %H:%M", [1] = "%m/%d/%y", [101] = "%m/%d/%Y", [3] = "%d/%m/%y", [103] = "%d/%m/%Y",
        [4] = "%d.%m.%y", [104] = "%d.%m.%Y", [5] = "%d-%m-%y", [105] = "%d-%m-%Y", [10] = "%m-%d-%y", [110] = "%m-%d-%Y",
        [11] = "%y/%m/%d", [111] = "%Y/%m/%d", [12] = "%y%m%d", [112] = "%Y%m%d", [8] = "%H:%M:%S", [108] = "%H:%M:%S", [14] = "%H:%M:%f", [114] = "%H:%M:%f",
        [20] = "%Y-%m-%d %H:%M:%S", [120] = "%Y-%m-%d %H:%M:%S", [21] = "%Y-%m-%d %H:%M:%f", [121] = "%Y-%m-%d %H:%M:%f",
        [23] = "%Y-%m-%d", [126] = "%Y-%m-%dT%H:%M:%f", [127] = "%Y-%m-%dT%H:%M:%f",
    };

    static List<Tok> Call(string name, params List<Tok>[] args)
    {
        var r = new List<Tok> { Tok.W(name), Tok.O("(") };
        for (int i = 0; i < args.Length; i++) { if (i > 0) r.Add(Tok.O(",")); r.AddRange(args[i]); }
        r.Add(Tok.O(")"));
        return r;
    }

    static List<Tok> Paren(List<Tok> e) { var r = new List<Tok> { Tok.O("(") }; r.AddRange(e); r.Add(Tok.O(")")); return r; }
    static List<Tok> L(string sql) => Lexer.Tokens(sql);
    static List<Tok> Cat(params List<Tok>[] parts) => parts.SelectMany(p => p).ToList();

    static string Unit(List<Tok> a)
    {
        string u = a.Count == 1 ? a[0].Text : "";
        if (!DateUnits.TryGetValue(u, out var unit)) throw new TSqlError(155, $"'{u}' is not a recognized datepart option.");
        return unit;
    }

    /// <summary>T-SQL functions SQLite lacks or names otherwise; null when the call stays as it is.</summary>
    List<Tok> Function(string name, List<List<Tok>> a0, List<Tok> t, ref int close, Ctx ctx)
    {
        List<Tok> A(int k) => Rw(a0[k], ctx);
        int n = a0.Count == 1 && a0[0].Count == 0 ? 0 : a0.Count;
        switch (name)
        {
            case "GETDATE": case "SYSDATETIME": return Now();
            case "GETUTCDATE": case "SYSUTCDATETIME": return Now(true);
            case "ISNULL": return Call("IFNULL", A(0), A(1));
            case "LEN": return Call("LENGTH", Call("RTRIM", A(0)));
            // LENGTH counts characters, while SQL Server's DATALENGTH counts bytes, two for each
            // character of an nvarchar value.
            case "DATALENGTH": return Call("LENGTH", A(0));
            case "SUBSTRING": return Call("SUBSTR", A(0), A(1), A(2));
            case "LEFT": return Call("SUBSTR", A(0), L("1"), A(1));
            case "RIGHT": return Cat(L("CASE WHEN"), Paren(A(1)), L("> 0 THEN"), Call("SUBSTR", A(0), Cat(L("-"), Paren(A(1)))), L("ELSE '' END"));
            case "CHARINDEX":
                if (n == 3) return Cat(L("(CASE WHEN"), Call("INSTR", Call("SUBSTR", A(1), A(2)), A(0)), L("= 0 THEN 0 ELSE"), Call("INSTR", Call("SUBSTR", A(1), A(2)), A(0)), L("+"), Paren(A(2)), L("- 1 END)"));
                return Call("INSTR", A(1), A(0));
            case "COUNT_BIG": return Cat(L("COUNT"), Paren(a0.Count == 1 && a0[0].Count == 1 && a0[0][0].IsOp("*") ? L("*") : A(0)));
            case "SCOPE_IDENTITY": return L("last_insert_rowid()");
            // sqlite_sequence has a row only once an AUTOINCREMENT table has held a row, so a
            // table that never had one gives NULL here. SQL Server gives the seed in that case.
            case "IDENT_CURRENT": return Cat(L("(SELECT seq FROM sqlite_sequence WHERE name ="), Call("REPLACE", Call("REPLACE", Call("REPLACE", A(0), L("'dbo.'"), L("''")), L("'['"), L("''")), L("']'"), L("''")), L("COLLATE NOCASE)"));
            case "NEWID": return L("(SELECT upper(substr(h,1,8)||'-'||substr(h,9,4)||'-'||substr(h,13,4)||'-'||substr(h,17,4)||'-'||substr(h,21)) FROM (SELECT hex(randomblob(16)) AS h))");
            case "DB_NAME": return n == 0 ? new() { Tok.S(Database) } : null;
            // Every user and login function gives dbo here. In SQL Server, SUSER_NAME and
            // SUSER_SNAME give the login, such as sa.
            case "SUSER_NAME": case "SUSER_SNAME": case "USER_NAME": case "CURRENT_USER": return new() { Tok.S("dbo") };
            case "HOST_NAME": return new() { Tok.S(Environment.MachineName) };
            case "ERROR_MESSAGE": return new() { ctx.ErrorMessage == null ? Tok.W("NULL") : Tok.S(ctx.ErrorMessage) };
            case "ERROR_NUMBER": return new() { new Tok(K.Num, ctx.ErrorNumber.ToString(CultureInfo.InvariantCulture)) };
            case "OBJECT_ID": return ObjectId(a0, ctx);
            case "COL_LENGTH":
                return Cat(L("(SELECT CASE WHEN instr(type,'(') > 0 THEN CAST(substr(type, instr(type,'(') + 1) AS INTEGER) ELSE 8 END FROM pragma_table_info("),
                    Call("REPLACE", Call("REPLACE", Call("REPLACE", A(0), L("'dbo.'"), L("''")), L("'['"), L("''")), L("']'"), L("''")), L(") WHERE name ="), A(1), L("COLLATE NOCASE)"));
            case "YEAR": return Cat(L("CAST(strftime('%Y',"), A(0), L(") AS INTEGER)"));
            case "MONTH": return Cat(L("CAST(strftime('%m',"), A(0), L(") AS INTEGER)"));
            case "DAY": return Cat(L("CAST(strftime('%d',"), A(0), L(") AS INTEGER)"));
            case "DATEPART":
                {
                    string u = Unit(a0[0]);
                    // Weeks come from %W, the week of the year counted from its first Monday (00
                    // before it). Weekdays come from %w plus one, so Sunday is 1 whatever SET
                    // DATEFIRST says. SQL Server makes the week holding January 1 week 1, and both
                    // parts follow DATEFIRST.
                    string fmt = u switch { "years" => "%Y", "months" => "%m", "days" => a0[0][0].Text.ToLowerInvariant() is "dayofyear" or "dy" or "y" ? "%j" : a0[0][0].Text.ToLowerInvariant() is "weekday" or "dw" ? "%w" : "%d", "hours" => "%H", "minutes" => "%M", "seconds" => "%S", "weeks" => "%W", _ => "%m" };
                    var e = Cat(L($"CAST(strftime('{fmt}',"), A(1), L(") AS INTEGER)"));
                    if (fmt == "%w") e = Cat(Paren(e), L("+ 1"));
                    if (u == "quarters") e = Cat(L("(("), e, L("- 1) / 3 + 1)"));
                    return e;
                }
            case "DATEADD":
                {
                    string u = Unit(a0[0]);
                    var amount = Paren(A(1));
                    if (u == "weeks") { u = "days"; amount = Cat(amount, L("* 7")); }
                    if (u == "quarters") { u = "months"; amount = Cat(amount, L("* 3")); }
                    if (u == "ms") { u = "seconds"; amount = Cat(amount, L("/ 1000.0")); }
                    return Cat(L("strftime('%Y-%m-%d %H:%M:%f',"), A(2), L(","), amount, L($"|| ' {u}')"));
                }
            case "DATEDIFF":
                {
                    string u = Unit(a0[0]);
                    List<Tok> a = A(1), b = A(2);
                    List<Tok> Part(string f, List<Tok> d) => Cat(L($"CAST(strftime('{f}',"), d, L(") AS INTEGER)"));
                    List<Tok> Jd(string f, List<Tok> d) => Cat(L("julianday(strftime("), L($"'{f}'"), L(","), d, L("))"));
                    // Weeks are whole days over seven, rounded: from a Saturday to the next Sunday
                    // gives ROUND(1 / 7) = 0. SQL Server counts the Sunday boundaries crossed and
                    // gives 1.
                    return u switch
                    {
                        "years" => Cat(L("("), Part("%Y", b), L("-"), Part("%Y", a), L(")")),
                        "quarters" => Cat(L("(("), Part("%Y", b), L("-"), Part("%Y", a), L(") * 4 + ("), Part("%m", b), L("+ 2) / 3 - ("), Part("%m", a), L("+ 2) / 3)")),
                        "months" => Cat(L("(("), Part("%Y", b), L("-"), Part("%Y", a), L(") * 12 +"), Part("%m", b), L("-"), Part("%m", a), L(")")),
                        "days" => Cat(L("CAST(ROUND("), Jd("%Y-%m-%d", b), L("-"), Jd("%Y-%m-%d", a), L(") AS INTEGER)")),
                        "weeks" => Cat(L("CAST(ROUND(("), Jd("%Y-%m-%d", b), L("-"), Jd("%Y-%m-%d", a), L(") / 7) AS INTEGER)")),
                        "hours" => Cat(L("CAST(ROUND(("), Jd("%Y-%m-%d %H:00:00", b), L("-"), Jd("%Y-%m-%d %H:00:00", a), L(") * 24) AS INTEGER)")),
                        "minutes" => Cat(L("CAST(ROUND(("), Jd("%Y-%m-%d %H:%M:00", b), L("-"), Jd("%Y-%m-%d %H:%M:00", a), L(") * 1440) AS INTEGER)")),
                        "seconds" => Cat(L("CAST(ROUND(("), Jd("%Y-%m-%d %H:%M:%S", b), L("-"), Jd("%Y-%m-%d %H:%M:%S", a), L(") * 86400) AS INTEGER)")),
                        _ => Cat(L("CAST(ROUND((julianday("), b, L(") - julianday("), a, L(")) * 86400000) AS INTEGER)")),
                    };
                }
            case "STRING_AGG":
                {
                    var r = Cat(L("group_concat("), A(0), L(","), A(1));
                    if (close + 3 < t.Count && t[close + 1].Is("WITHIN") && t[close + 2].Is("GROUP") && t[close + 3].IsOp("("))
                    {
                        int c2 = Close(t, close + 3);
                        r.AddRange(Rw(t.GetRange(close + 4, c2 - close - 4), ctx));
                        close = c2;
                    }
                    r.Add(Tok.O(")"));
                    return r;
                }
            case "CAST":
                {
                    var inner = a0[0];
                    int asAt = -1, depth = 0;
                    for (int k = 0; k < inner.Count; k++)
                    {
                        if (inner[k].IsOp("(")) depth++;
                        else if (inner[k].IsOp(")")) depth--;
                        else if (depth == 0 && inner[k].Is("AS")) asAt = k;
                    }
                    if (asAt < 0) return null;
                    return ConvertTo(inner.Skip(asAt + 1).ToList(), Rw(inner.Take(asAt).ToList(), ctx), null);
                }
            case "CONVERT":
                {
                    int? style = null;
                    if (n == 3) style = Convert.ToInt32(Eval(a0[2], ctx), CultureInfo.InvariantCulture);
                    return ConvertTo(a0[0], A(1), style);
                }
            // A third style argument is ignored, and the result is whatever the CONVERT rewrite
            // gives, for example 0 for 'abc' as int. SQL Server's TRY_CONVERT honours the style
            // and gives NULL when the conversion fails.
            case "TRY_CONVERT": return ConvertTo(a0[0], A(1), null);
            case "FORMAT": return null;
        }
        return null;
    }

    /// <summary>CAST / CONVERT to a SQL Server type.</summary>
    static List<Tok> ConvertTo(List<Tok> type, List<Tok> e, int? style)
    {
        string tn = type.Count > 0 ? type[0].Text.ToLowerInvariant() : "";
        int? len = type.Count >= 4 && type[1].IsOp("(") && type[2].Kind == K.Num ? int.Parse(type[2].Text, CultureInfo.InvariantCulture) : null;
        int? scale = type.Count >= 6 && type[3].IsOp(",") && type[4].Kind == K.Num ? int.Parse(type[4].Text, CultureInfo.InvariantCulture) : null;
        switch (tn)
        {
            case "date": return Cat(L("strftime('%Y-%m-%d 00:00:00.000',"), e, L(")"));
            case "datetime": case "datetime2": case "smalldatetime": case "datetimeoffset":
                if (style is 103 or 3 or 104 or 4 or 105 or 5)
                    return Cat(L("strftime('%Y-%m-%d %H:%M:%f', substr("), e, L(", 7, 4) || '-' || substr("), e, L(", 4, 2) || '-' || substr("), e, L(", 1, 2) || substr("), e, L(", 11))"));
                if (style is 101 or 1 or 110 or 10)
                    return Cat(L("strftime('%Y-%m-%d %H:%M:%f', substr("), e, L(", 7, 4) || '-' || substr("), e, L(", 1, 2) || '-' || substr("), e, L(", 4, 2) || substr("), e, L(", 11))"));
                return Cat(L("strftime('%Y-%m-%d %H:%M:%f',"), e, L(")"));
            case "char": case "varchar": case "nchar": case "nvarchar": case "text": case "ntext": case "sysname":
                {
                    List<Tok> r;
                    if (style != null && DateStyles.TryGetValue(style.Value, out var fmt))
                        r = Cat(L("CASE WHEN strftime('%Y', "), e, L(") IS NULL THEN CAST("), e, L("AS TEXT) ELSE strftime("), new List<Tok> { Tok.S(fmt) }, L(","), e, L(") END"));
                    else r = Cat(L("CAST("), e, L("AS TEXT)"));
                    if (len != null) r = Cat(L("SUBSTR("), r, L($", 1, {len})"));
                    else if (type.Count == 1 && tn is "char" or "varchar" or "nchar" or "nvarchar") r = Cat(L("SUBSTR("), r, L(", 1, 30)"));
                    return r;
                }
            case "int": case "bigint": case "smallint": case "tinyint": return Cat(L("CAST("), e, L("AS INTEGER)"));
            case "bit": return Cat(L("(CASE WHEN"), e, L("IS NULL THEN NULL WHEN CAST("), e, L("AS TEXT) IN ('0', 'false', 'False', 'FALSE') THEN 0 ELSE 1 END)"));
            case "float": case "real": return Cat(L("CAST("), e, L("AS REAL)"));
            case "decimal": case "numeric": case "money": case "smallmoney":
                // decimal, numeric and the money types become floating-point REAL rounded to the
                // given scale (0 by default, 4 for money), while SQL Server keeps exact
                // fixed-point values.
                return Cat(L("ROUND(CAST("), e, L($"AS REAL), {scale ?? (tn.EndsWith("money") ? 4 : 0)})"));
            case "uniqueidentifier": return Cat(L("upper(CAST("), e, L("AS TEXT))"));
            case "varbinary": case "binary": return Cat(L("CAST("), e, L("AS BLOB)"));
        }
        throw new TSqlError(243, $"Type {tn} is not a defined system type.");
    }

    List<Tok> ObjectId(List<List<Tok>> a, Ctx ctx)
    {
        // Only the first argument is read. SQL Server's OBJECT_ID also takes an object type as a
        // second argument and gives NULL for an object of another type.
        string text = a[0].Count == 1 && a[0][0].Kind == K.Str ? a[0][0].Text : Convert.ToString(Eval(a[0], ctx), CultureInfo.InvariantCulture);
        var parts = Lexer.Tokens(text.Replace("..", ".dbo.")).Where(x => x.IsName).Select(x => x.Text).ToList();
        if (parts.Count == 0) return L("NULL");
        string name = parts[^1];
        string db = parts.Count >= 3 ? parts[^3] : null;
        string schema = name.StartsWith('#') ? "temp" : db == null ? "main" : FileOf(db) == null && !db.Equals("tempdb", StringComparison.OrdinalIgnoreCase) ? null : SchemaOf(db);
        if (schema == null) return L("NULL");
        // Views and triggers have root page 0 in sqlite_master, so OBJECT_ID gives 0 for them,
        // where SQL Server gives each object its own nonzero id.
        return L($"(SELECT rootpage FROM {Id(schema)}.sqlite_master WHERE name = {Lit(name)} COLLATE NOCASE AND type IN ('table','view','index','trigger'))");
    }
}
