// Stand-in for SQL Server: T-SQL text split into tokens and statements (IF/ELSE, BEGIN/END blocks),
// so that SqlSession can run each statement on SQLite.
using System.Text;

namespace SqlServerStandIn;

/// <summary>
/// Turns T-SQL text into tokens (Lexer.Tokens) and then into a tree of statements (Parser.All).
/// WHILE is stored as an IfStmt flagged While, and BEGIN TRY/CATCH as a TryStmt. Render joins
/// tokens back into text, and SplitGo cuts a script at GO lines before either step. Since T-SQL
/// needs no semicolons, Collect ends a statement at the next keyword from Starts that StartsHere
/// accepts in that place.
/// </summary>
enum K { Word, QId, Str, Num, Var, Op }

sealed class Tok
{
    public K Kind;
    public string Text;          // word, identifier name, string value, number, @variable, operator
    public Tok(K kind, string text) { Kind = kind; Text = text; }
    public string U => Kind == K.Word ? Text.ToUpperInvariant() : null;
    public bool Is(string word) => Kind == K.Word && string.Equals(Text, word, StringComparison.OrdinalIgnoreCase);
    public bool IsOp(string op) => Kind == K.Op && Text == op;
    public bool IsName => Kind == K.Word || Kind == K.QId;
    public static Tok W(string s) => new(K.Word, s);
    public static Tok O(string s) => new(K.Op, s);
    public static Tok Q(string s) => new(K.QId, s);
    public static Tok S(string s) => new(K.Str, s);
    public override string ToString() => Kind switch
    {
        K.QId => "\"" + Text.Replace("\"", "\"\"") + "\"",
        K.Str => "'" + Text.Replace("'", "''") + "'",
        _ => Text,
    };
}

sealed class TSqlError : Exception
{
    public int Number;
    public TSqlError(int number, string message) : base(message) { Number = number; }
}

static class Lexer
{
    public static List<Tok> Tokens(string s)
    {
        var r = new List<Tok>();
        int i = 0, n = s.Length;
        while (i < n)
        {
            char c = s[i];
            if (char.IsWhiteSpace(c)) { i++; continue; }
            if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
            if (c == '/' && i + 1 < n && s[i + 1] == '*')
            {
                int depth = 0;
                while (i < n)
                {
                    if (i + 1 < n && s[i] == '/' && s[i + 1] == '*') { depth++; i += 2; }
                    else if (i + 1 < n && s[i] == '*' && s[i + 1] == '/') { depth--; i += 2; if (depth == 0) break; }
                    else i++;
                }
                continue;
            }
            // Double-quoted text is always read as an identifier here, whatever the session's
            // QUOTED_IDENTIFIER setting. SQL Server reads it as a string literal when that setting
            // is OFF.
            if (c == '[' || c == '"')
            {
                char close = c == '[' ? ']' : '"';
                var sb = new StringBuilder(); i++;
                while (i < n)
                {
                    if (s[i] == close) { if (i + 1 < n && s[i + 1] == close) { sb.Append(close); i += 2; continue; } i++; break; }
                    sb.Append(s[i++]);
                }
                r.Add(new Tok(K.QId, sb.ToString()));
                continue;
            }
            if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\''))
            {
                if (c != '\'') i++;
                var sb = new StringBuilder(); i++;
                while (i < n)
                {
                    if (s[i] == '\'') { if (i + 1 < n && s[i + 1] == '\'') { sb.Append('\''); i += 2; continue; } i++; break; }
                    sb.Append(s[i++]);
                }
                r.Add(new Tok(K.Str, sb.ToString()));
                continue;
            }
            if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
            {
                int st = i;
                if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X'))
                {
                    i += 2; while (i < n && Uri.IsHexDigit(s[i])) i++;
                    r.Add(new Tok(K.Num, "X'" + s.Substring(st + 2, i - st - 2) + "'"));
                    continue;
                }
                while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || ((s[i + 1] == '-' || s[i + 1] == '+') && i + 2 < n && char.IsDigit(s[i + 2]))))
                { i += 2; while (i < n && char.IsDigit(s[i])) i++; }
                r.Add(new Tok(K.Num, s.Substring(st, i - st)));
                continue;
            }
            if (c == '@')
            {
                int st = i; i++;
                if (i < n && s[i] == '@') i++;
                while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '#' || s[i] == '$' || s[i] == '@')) i++;
                r.Add(new Tok(K.Var, s.Substring(st, i - st)));
                continue;
            }
            if (char.IsLetter(c) || c == '_' || c == '#')
            {
                int st = i;
                while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '#' || s[i] == '$' || s[i] == '@')) i++;
                r.Add(new Tok(K.Word, s.Substring(st, i - st)));
                continue;
            }
            if (i + 1 < n)
            {
                string two = s.Substring(i, 2);
                if (two is "<=" or ">=" or "<>" or "!=" or "!<" or "!>" or "||" or "+=" or "-=" or "*=" or "/=" or "::")
                { r.Add(new Tok(K.Op, two)); i += 2; continue; }
            }
            r.Add(new Tok(K.Op, c.ToString()));
            i++;
        }
        return r;
    }

    public static string Render(IEnumerable<Tok> toks)
    {
        var sb = new StringBuilder();
        Tok prev = null;
        foreach (var t in toks)
        {
            if (prev != null && !t.IsOp(".") && !prev.IsOp(".") && !t.IsOp(",") && !t.IsOp(")") && !prev.IsOp("(")) sb.Append(' ');
            sb.Append(t.ToString());
            prev = t;
        }
        return sb.ToString();
    }

    /// <summary>Splits a script into batches at lines holding only GO.</summary>
    public static List<string> SplitGo(string script)
    {
        var batches = new List<string>();
        var sb = new StringBuilder();
        foreach (var line in script.Replace("\r\n", "\n").Split('\n'))
        {
            var t = line.Trim();
            // A count after GO, as in "GO 3", is dropped and the batch is kept once. The SQL
            // Server tools that read GO run the batch that many times.
            if (t.Equals("GO", StringComparison.OrdinalIgnoreCase) || t.StartsWith("GO ", StringComparison.OrdinalIgnoreCase) || t.Equals("GO;", StringComparison.OrdinalIgnoreCase))
            {
                batches.Add(sb.ToString()); sb.Clear();
            }
            else sb.Append(line).Append('\n');
        }
        if (sb.ToString().Trim().Length > 0) batches.Add(sb.ToString());
        return batches;
    }
}

abstract class Stmt { }
sealed class SimpleStmt : Stmt { public List<Tok> T; public SimpleStmt(List<Tok> t) { T = t; } }
sealed class IfStmt : Stmt { public List<Tok> Cond; public Stmt Then, Else; public bool While; }
sealed class BlockStmt : Stmt { public List<Stmt> Body = new(); }
sealed class TryStmt : Stmt { public BlockStmt Try, Catch; }

/// <summary>Cuts a batch's tokens into statements. T-SQL needs no ';' between statements, so a new
/// statement starts at a keyword that can only start one at that place.</summary>
sealed class Parser
{
    readonly List<Tok> t; int p;
    public Parser(List<Tok> tokens) { t = tokens; }

    static readonly HashSet<string> Starts = new(StringComparer.OrdinalIgnoreCase) {
        "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "ALTER", "DROP", "IF", "ELSE", "BEGIN", "END", "DECLARE",
        "SET", "EXEC", "EXECUTE", "USE", "PRINT", "RETURN", "BACKUP", "RESTORE", "TRUNCATE", "WHILE", "COMMIT",
        "ROLLBACK", "SAVE", "GO", "RAISERROR", "THROW", "MERGE", "GRANT", "DBCC", "OPEN", "CLOSE", "FETCH",
        "DEALLOCATE", "BREAK", "CONTINUE" };

    public List<Stmt> All()
    {
        var r = new List<Stmt>();
        while (p < t.Count) { var s = Statement(); if (s != null) r.Add(s); }
        return r;
    }

    Tok Peek(int o = 0) => p + o < t.Count ? t[p + o] : null;

    Stmt Statement()
    {
        while (p < t.Count && t[p].IsOp(";")) p++;
        if (p >= t.Count) return null;
        var h = t[p];
        if (h.Is("IF") || h.Is("WHILE"))
        {
            p++;
            var s = new IfStmt { While = h.Is("WHILE"), Cond = Collect(true) };
            s.Then = Statement();
            while (p < t.Count && t[p].IsOp(";")) p++;
            if (!s.While && Peek() != null && Peek().Is("ELSE")) { p++; s.Else = Statement(); }
            return s;
        }
        if (h.Is("BEGIN"))
        {
            var n = Peek(1);
            if (n != null && (n.Is("TRAN") || n.Is("TRANSACTION") || n.Is("DISTRIBUTED"))) return new SimpleStmt(Collect(false));
            if (n != null && n.Is("TRY"))
            {
                p += 2;
                var ts = new TryStmt { Try = Block("TRY") };
                if (Peek() != null && Peek().Is("BEGIN") && Peek(1) != null && Peek(1).Is("CATCH")) { p += 2; ts.Catch = Block("CATCH"); }
                return ts;
            }
            p++;
            return Block(null);
        }
        if (h.Is("END") || h.Is("ELSE") || h.Is("GO")) { p++; return null; }
        return new SimpleStmt(Collect(false));
    }

    BlockStmt Block(string kind)
    {
        var b = new BlockStmt();
        while (true)
        {
            while (p < t.Count && t[p].IsOp(";")) p++;
            if (p >= t.Count) break;
            if (t[p].Is("END")) { p++; if (kind != null && Peek() != null && Peek().Is(kind)) p++; break; }
            var s = Statement();
            if (s != null) b.Body.Add(s);
        }
        return b;
    }

    /// <summary>Tokens up to the end of the statement (or of an IF condition).</summary>
    List<Tok> Collect(bool condition)
    {
        var r = new List<Tok>();
        int depth = 0, caseDepth = 0;
        while (p < t.Count)
        {
            var c = t[p];
            if (depth == 0 && c.IsOp(";")) { if (!condition) p++; break; }
            if (c.IsOp("(")) depth++;
            else if (c.IsOp(")")) depth--;
            else if (c.Is("CASE")) caseDepth++;
            else if (c.Is("END") && caseDepth > 0) { caseDepth--; r.Add(c); p++; continue; }
            if (depth == 0 && r.Count > 0 && c.Kind == K.Word && Starts.Contains(c.Text) && (condition || StartsHere(r, c, caseDepth)))
                break;
            r.Add(c); p++;
        }
        return r;
    }

    bool StartsHere(List<Tok> r, Tok c, int caseDepth)
    {
        string head = r[0].U, prev = r[^1].Kind == K.Word ? r[^1].U : r[^1].Text;
        var next = Peek(1);
        bool Has(string w) => r.Any(x => x.Is(w));
        switch (c.U)
        {
            case "SELECT":
                if (prev is "UNION" or "ALL" or "EXCEPT" or "INTERSECT" or "AS" or "(" or "FOR") return false;
                if (head == "INSERT" && !Has("SELECT") && !Has("VALUES")) return false;
                if (head == "WITH" && !Has("SELECT") && !Has("INSERT") && !Has("UPDATE") && !Has("DELETE")) return false;
                return true;
            case "INSERT": case "UPDATE": case "DELETE":
                if (prev is "ON" or "FOR" or "AFTER" or "OF" or ",") return false;
                if (head == "WITH" && !Has("SELECT") && !Has("INSERT") && !Has("UPDATE") && !Has("DELETE")) return false;
                return true;
            case "SET":
                if (head == "UPDATE" && !Has("SET")) return false;
                if (head == "ALTER") return false;
                if (prev is "DELETE" or "UPDATE") return false;
                return true;
            case "ALTER":
                return !(next != null && next.Is("COLUMN"));
            case "DROP":
                return !(head == "ALTER" && next != null && (next.Is("COLUMN") || next.Is("CONSTRAINT")));
            case "IF":
                return !(prev is "TABLE" or "INDEX" or "VIEW" or "PROCEDURE" or "DATABASE" or "COLUMN" or "CONSTRAINT" or "TRIGGER" or "FUNCTION");
            case "ELSE": case "END":
                return caseDepth == 0;
            case "EXEC": case "EXECUTE":
                return head != "INSERT";
            case "ROLLBACK":
                return prev != "WITH";
            default:
                return true;
        }
    }
}
