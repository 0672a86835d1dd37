// Stand-in for SQL Server: one login's session. Runs T-SQL statements on SQLite (one file per
// database, other databases ATTACHed by name), keeps the transaction, the variables of a batch and
// the current database, and writes the results as TDS tokens.
using System.Globalization;
using Microsoft.Data.Sqlite;
using SQLitePCL;

namespace SqlServerStandIn;

/// <summary>
/// Runs T-SQL batches on SQLite: Execute parses a batch and Run walks its statements with a Ctx
/// that holds the batch's variables, its TRY nesting and the last error. Expressions are evaluated
/// by wrapping them in a SELECT, with variables bound as lower-cased parameters. Query buffers
/// every row before writing the column metadata, because column types are inferred from the values.
/// Inside TRY, an error throws CatchSignal to reach the catch block; outside TRY, it writes an
/// error token and a DONE token. Other databases are attached when first named and detached once
/// another session bumps their generation.
/// </summary>
sealed class Ctx
{
    public TdsWriter W;
    public int DoneToken = 0xFD;
    public Dictionary<string, object> Vars = new(StringComparer.OrdinalIgnoreCase);
    public bool Stop;
    public int TryDepth;
    public long RowCount;
    public int ErrorNumber;
    public string ErrorMessage;
}

sealed class CatchSignal : Exception { }

sealed partial class SqlSession : IDisposable
{
    readonly string dir;
    public string Database;
    SqliteConnection conn;
    readonly HashSet<string> attached = new(StringComparer.OrdinalIgnoreCase);
    int tranDepth;
    long tranId;
    byte[] tranDesc = new byte[8];
    bool nocount;
    readonly HashSet<string> savepoints = new(StringComparer.OrdinalIgnoreCase);
    readonly HashSet<string> identityInsert = new(StringComparer.OrdinalIgnoreCase);
    readonly Dictionary<string, int> attachedGen = new(StringComparer.OrdinalIgnoreCase);
    // Sessions using a database as their current one, and a count bumped when a database file is
    // dropped, renamed or restored (other sessions then detach their stale copy).
    static readonly Dictionary<string, int> inUse = new(StringComparer.OrdinalIgnoreCase);
    static readonly Dictionary<string, int> generation = new(StringComparer.OrdinalIgnoreCase);

    public volatile bool Cancelled;

    public SqlSession(string dataDir) { dir = dataDir; }

    /// <summary>Attention: stops the running statement (called from the connection's reading thread).</summary>
    public void Interrupt()
    {
        Cancelled = true;
        try { var c = conn; if (c != null) raw.sqlite3_interrupt(c.Handle); } catch (Exception) { }
    }

    // ---- databases ----

    public string FileOf(string name)
    {
        if (Directory.Exists(dir))
            foreach (var f in Directory.GetFiles(dir, "*.db"))
                if (string.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase)) return f;
        return null;
    }

    string NameOf(string file) => Path.GetFileNameWithoutExtension(file);

    public IEnumerable<string> DatabaseNames()
    {
        var names = Directory.GetFiles(dir, "*.db").Select(NameOf).ToList();
        // Only master is added when its file is missing; SQL Server always also lists tempdb,
        // model and msdb.
        if (!names.Contains("master", StringComparer.OrdinalIgnoreCase)) names.Insert(0, "master");
        return names;
    }

    public void CreateDatabaseFile(string name)
    {
        Directory.CreateDirectory(dir);
        using var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = Path.Combine(dir, name + ".db"), Pooling = false }.ToString());
        c.Open();
        using var cmd = c.CreateCommand();
        cmd.CommandText = "PRAGMA journal_mode=WAL";
        cmd.ExecuteNonQuery();
    }

    public bool OpenDatabase(string name)
    {
        var file = FileOf(name);
        if (file == null)
        {
            if (!name.Equals("master", StringComparison.OrdinalIgnoreCase)) return false;
            CreateDatabaseFile("master");
            file = FileOf(name);
        }
        CloseConnection();
        conn = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = file, Pooling = false, DefaultTimeout = 30 }.ToString());
        conn.Open();
        Database = NameOf(file);
        Use(file, +1);
        foreach (var sql in new[] { "PRAGMA journal_mode=WAL", "PRAGMA foreign_keys=ON" }) Exec(sql);
        return true;
    }

    static void Use(string file, int delta)
    {
        lock (inUse) { inUse.TryGetValue(file, out int n); n += delta; if (n <= 0) inUse.Remove(file); else inUse[file] = n; }
    }

    static int UsersOf(string file) { lock (inUse) return inUse.TryGetValue(file, out int n) ? n : 0; }

    static int Generation(string name) { lock (generation) return generation.TryGetValue(name, out int g) ? g : 0; }

    static void Bump(string name) { lock (generation) generation[name] = Generation(name) + 1; }

    /// <summary>Detaches databases that were dropped, renamed or restored since they were attached.</summary>
    void DetachStale()
    {
        if (tranDepth > 0 || conn == null) return;
        foreach (var a in attached.ToList())
            if (Generation(a) != attachedGen[a] || FileOf(a) == null) Detach(a);
    }

    /// <summary>After a pooled connection's reset: the login's database, default options, no temp
    /// tables (the connection is opened again). True when the current database changed.</summary>
    public bool Reset(string loginDatabase)
    {
        nocount = false;
        identityInsert.Clear();
        if (tranDepth > 0) { tranDepth = 0; try { Exec("ROLLBACK"); } catch (SqliteException) { } }
        string old = Database;
        OpenDatabase(loginDatabase);
        return !old.Equals(Database, StringComparison.OrdinalIgnoreCase);
    }

    void CloseConnection()
    {
        if (conn == null) return;
        attached.Clear();
        var main = FileOf(Database);
        if (main != null) Use(main, -1);
        conn.Dispose();
        conn = null;
        tranDepth = 0;
    }

    public void Dispose() => CloseConnection();

    void Exec(string sql)
    {
        using var cmd = conn.CreateCommand();
        cmd.CommandText = sql;
        cmd.ExecuteNonQuery();
    }

    object Scalar(string sql)
    {
        using var cmd = conn.CreateCommand();
        cmd.CommandText = sql;
        return cmd.ExecuteScalar();
    }

    /// <summary>The schema name under which a database is reached from this session ("main" for the current one).</summary>
    string SchemaOf(string db)
    {
        if (string.IsNullOrEmpty(db) || db.Equals(Database, StringComparison.OrdinalIgnoreCase)) return "main";
        if (db.Equals("tempdb", StringComparison.OrdinalIgnoreCase)) return "temp";
        if (attached.Contains(db)) return db;
        var file = FileOf(db);
        if (file == null) throw new TSqlError(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.");
        if (tranDepth > 0) throw new TSqlError(3930, $"Database '{db}' cannot be reached inside this transaction (it was created after the transaction began).");
        Exec($"ATTACH DATABASE {Lit(file)} AS {Id(NameOf(file))}");
        Exec($"PRAGMA {Id(NameOf(file))}.journal_mode=WAL");
        attached.Add(NameOf(file));
        attachedGen[NameOf(file)] = Generation(NameOf(file));
        return NameOf(file);
    }

    void Detach(string db)
    {
        if (!attached.Contains(db)) return;
        Exec($"DETACH DATABASE {Id(db)}");
        attached.Remove(db);
    }

    public static string Id(string s) => "\"" + s.Replace("\"", "\"\"") + "\"";
    public static string Lit(string s) => "'" + s.Replace("'", "''") + "'";

    // ---- transactions ----

    public void BeginTran(TdsWriter w)
    {
        if (tranDepth == 0)
        {
            // Databases can't be attached inside a SQLite transaction: attach the others first.
            foreach (var name in DatabaseNames().ToList())
                if (attached.Count < 8 && !name.Equals(Database, StringComparison.OrdinalIgnoreCase) && FileOf(name) != null)
                    SchemaOf(name);
            // The write lock on the database is taken as soon as the transaction begins, while SQL
            // Server takes locks only as statements touch data.
            Exec("BEGIN IMMEDIATE");
            tranId++;
            tranDesc = BitConverter.GetBytes(tranId);
            w.EnvChangeBytes(8, tranDesc, Array.Empty<byte>());
        }
        tranDepth++;
    }

    public void CommitTran(TdsWriter w)
    {
        if (tranDepth == 0) throw new TSqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (--tranDepth > 0) return;
        savepoints.Clear();
        Exec("COMMIT");
        w.EnvChangeBytes(9, Array.Empty<byte>(), tranDesc);
    }

    public void RollbackTran(TdsWriter w, string savepoint)
    {
        if (tranDepth == 0) throw new TSqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (savepoint != null) { Exec("ROLLBACK TO " + Id(savepoint)); return; }
        tranDepth = 0;
        savepoints.Clear();
        try { Exec("ROLLBACK"); } catch (SqliteException) { }
        w.EnvChangeBytes(10, Array.Empty<byte>(), tranDesc);
    }

    public bool IsSavepoint(string name) => savepoints.Contains(name);

    public void SaveTran(string name)
    {
        if (tranDepth == 0) throw new TSqlError(628, "Cannot issue SAVE TRANSACTION when there is no active transaction.");
        Exec("SAVEPOINT " + Id(name));
        savepoints.Add(name);
    }

    // ---- batches ----

    public void Batch(string sql, TdsWriter w) => Execute(sql, null, w, false);


    /// <summary>Runs a batch; returns its variables (for output parameters).</summary>
    public Dictionary<string, object> Execute(string sql, Dictionary<string, object> parameters, TdsWriter w, bool inProc)
    {
        var ctx = new Ctx { W = w, DoneToken = inProc ? 0xFF : 0xFD };
        DetachStale();
        if (parameters != null) foreach (var kv in parameters) ctx.Vars[kv.Key] = kv.Value;
        List<Stmt> stmts;
        try { stmts = new Parser(Lexer.Tokens(sql ?? "")).All(); }
        catch (Exception e) { Error(ctx, 102, "Incorrect syntax: " + e.Message); return ctx.Vars; }
        foreach (var s in stmts) { Run(s, ctx); if (ctx.Stop || Cancelled) break; }
        return ctx.Vars;
    }

    /// <summary>RPC of a procedure other than sp_executesql.</summary>
    public void ExecProc(string proc, List<(string name, object value)> pars, TdsWriter w)
    {
        var ctx = new Ctx { W = w, DoneToken = 0xFF };
        try { SystemProc(proc, pars.Select(p => p.value).ToList(), ctx); }
        catch (Exception e) { Fail(ctx, e); }
    }

    void Error(Ctx ctx, int number, string message)
    {
        ctx.ErrorNumber = number; ctx.ErrorMessage = message;
        if (ctx.TryDepth > 0) throw new CatchSignal();
        // Every error is sent with state 1 and severity 16, whatever its number; SQL Server sends
        // some of these numbers, such as 2627, with a different severity.
        ctx.W.Message(0xAA, number, 1, 16, message);
        ctx.W.Done(ctx.DoneToken, TdsWriter.DoneError, 0, 0);
    }

    void Fail(Ctx ctx, Exception e)
    {
        switch (e)
        {
            case CatchSignal: throw e;
            case TSqlError t: Error(ctx, t.Number, t.Message); break;
            case SqliteException s:
                string msg = s.Message;
                int number = msg.Contains("no such table") ? 208 : msg.Contains("no such column") ? 207
                    : msg.Contains("UNIQUE constraint") ? 2627 : msg.Contains("FOREIGN KEY constraint") ? 547
                    : msg.Contains("NOT NULL constraint") ? 515 : msg.Contains("syntax error") ? 102
                    : msg.Contains("already exists") ? 2714 : s.SqliteErrorCode == 5 ? 1222 : 50000;
                Error(ctx, number, msg);
                if (number == 102) ctx.Stop = true;
                break;
            default: Error(ctx, 50000, e.Message); break;
        }
    }

    void Run(Stmt s, Ctx ctx)
    {
        switch (s)
        {
            case null: return;
            case BlockStmt b:
                foreach (var x in b.Body) { Run(x, ctx); if (ctx.Stop || Cancelled) return; }
                return;
            case IfStmt f:
                // A WHILE loop stops silently after a million passes, whatever its condition; SQL
                // Server keeps looping until the condition is false or the batch is cancelled.
                for (int guard = 0; guard < 1000000; guard++)
                {
                    bool cond;
                    try { cond = Truth(Eval(f.Cond.Count == 0 ? null : Cond(f.Cond), ctx)); }
                    catch (CatchSignal) { throw; }
                    catch (Exception e) { Fail(ctx, e); ctx.Stop = true; return; }
                    if (!f.While) { Run(cond ? f.Then : f.Else, ctx); return; }
                    if (!cond) return;
                    Run(f.Then, ctx);
                    if (ctx.Stop || Cancelled) return;
                }
                return;
            case TryStmt t:
                ctx.TryDepth++;
                bool caught = false;
                try { Run(t.Try, ctx); }
                catch (CatchSignal) { caught = true; }
                finally { ctx.TryDepth--; }
                if (caught) Run(t.Catch, ctx);
                return;
            case SimpleStmt ss:
                try { Simple(ss.T, ctx); }
                catch (CatchSignal) { throw; }
                catch (Exception e) { Fail(ctx, e); }
                return;
        }
    }

    static List<Tok> Cond(List<Tok> c)
    {
        var r = new List<Tok> { Tok.W("CASE"), Tok.W("WHEN") };
        r.AddRange(c);
        r.AddRange(new[] { Tok.W("THEN"), new Tok(K.Num, "1"), Tok.W("ELSE"), new Tok(K.Num, "0"), Tok.W("END") });
        return r;
    }

    static bool Truth(object v) => v switch { long l => l != 0, double d => d != 0, string s => s != "" && s != "0", _ => false };

    /// <summary>The value of a T-SQL expression.</summary>
    object Eval(List<Tok> expr, Ctx ctx)
    {
        if (expr == null) return 0L;
        var toks = new List<Tok> { Tok.W("SELECT") };
        toks.AddRange(Rw(expr, ctx));
        using var cmd = Command(toks, ctx);
        var v = cmd.ExecuteScalar();
        return v ?? DBNull.Value;
    }

    SqliteCommand Command(List<Tok> toks, Ctx ctx)
    {
        // T-SQL variable names ignore case, SQLite parameter names don't.
        toks = toks.Select(t => t.Kind == K.Var ? new Tok(K.Var, t.Text.ToLowerInvariant()) : t).ToList();
        var cmd = conn.CreateCommand();
        cmd.CommandText = Lexer.Render(toks);
        foreach (var t in toks.Where(t => t.Kind == K.Var).Select(t => t.Text).Distinct())
        {
            if (!ctx.Vars.TryGetValue(t.Substring(1), out var v))
                throw new TSqlError(137, $"Must declare the scalar variable \"{t}\".");
            cmd.Parameters.AddWithValue(t, TdsTypes.ToSqlite(v));
        }
        return cmd;
    }

    void Done(Ctx ctx, bool count, int curCmd, long rows)
    {
        ctx.RowCount = rows;
        ctx.W.Done(ctx.DoneToken, count && !nocount ? TdsWriter.DoneCount : 0, curCmd, rows);
    }

    /// <summary>Runs one rewritten statement; a result set goes to the client.</summary>
    void Query(List<Tok> toks, Ctx ctx, int curCmd)
    {
        using var cmd = Command(toks, ctx);
        using var rd = cmd.ExecuteReader();
        if (rd.FieldCount == 0)
        {
            Done(ctx, curCmd is 0xC3 or 0xC4 or 0xC5, curCmd, Math.Max(0, rd.RecordsAffected));
            return;
        }
        var rows = new List<object[]>();
        while (rd.Read())
        {
            var row = new object[rd.FieldCount];
            for (int i = 0; i < row.Length; i++) row[i] = rd.IsDBNull(i) ? DBNull.Value : rd.GetValue(i);
            rows.Add(row);
        }
        var names = ColumnNames(toks, rd);
        var decls = DeclTypes(cmd.CommandText, rd.FieldCount);
        var cols = new List<(string, ST, int)>();
        for (int i = 0; i < rd.FieldCount; i++)
        {
            var (type, scale) = TdsTypes.ColumnType(decls[i], rows, i);
            cols.Add((names[i], type, scale));
        }
        TdsTypes.WriteColMetadata(ctx.W, cols);
        foreach (var row in rows) TdsTypes.WriteRow(ctx.W, cols, row);
        Done(ctx, true, 0xC1, rows.Count);
    }

    string[] DeclTypes(string sql, int n)
    {
        var r = new string[n];
        if (raw.sqlite3_prepare_v2(conn.Handle, sql, out sqlite3_stmt stmt) == 0)
        {
            using (stmt)
                for (int i = 0; i < n && i < raw.sqlite3_column_count(stmt); i++)
                    r[i] = raw.sqlite3_column_decltype(stmt, i).utf8_to_string();
        }
        return r;
    }

    /// <summary>Name, declared type and origin (schema, table, column) of each result column.</summary>
    List<(string name, string decl, string db, string table, string origin)> ColumnInfo(string sql)
    {
        var r = new List<(string, string, string, string, string)>();
        int rc = raw.sqlite3_prepare_v2(conn.Handle, sql, out sqlite3_stmt stmt);
        if (rc != 0) throw new SqliteException(raw.sqlite3_errmsg(conn.Handle).utf8_to_string(), rc);
        using (stmt)
            for (int i = 0; i < raw.sqlite3_column_count(stmt); i++)
                r.Add((raw.sqlite3_column_name(stmt, i).utf8_to_string(), raw.sqlite3_column_decltype(stmt, i).utf8_to_string(),
                       raw.sqlite3_column_database_name(stmt, i).utf8_to_string(), raw.sqlite3_column_table_name(stmt, i).utf8_to_string(),
                       raw.sqlite3_column_origin_name(stmt, i).utf8_to_string()));
        return r;
    }

    /// <summary>SQL Server gives an expression without an alias no column name.</summary>
    static string[] ColumnNames(List<Tok> toks, SqliteDataReader rd)
    {
        var names = new string[rd.FieldCount];
        for (int i = 0; i < names.Length; i++) names[i] = rd.GetName(i);
        var items = SelectItems(toks);
        if (items == null || items.Count != names.Length || items.Any(it => it.Count == 1 && it[0].IsOp("*")) || items.Any(it => it.Count > 0 && it[^1].IsOp("*"))) return names;
        for (int i = 0; i < items.Count; i++)
        {
            var it = items[i];
            bool plainColumn = it.Count == 1 && it[0].IsName && !it[0].Is("NULL") || (it.Count >= 3 && it[^2].IsOp(".") && it[^1].IsName && it.Take(it.Count - 1).All(t => t.IsName || t.IsOp(".")));
            bool aliased = it.Count >= 2 && it[^1].IsName && !it[^1].Is("END")
                && (it[^2].Is("AS") || it[^2].IsOp(")") || it[^2].IsName || it[^2].Kind is K.Str or K.Num or K.Var);
            if (it.Count >= 2 && it[^1].Kind == K.Str && it[^2].Is("AS")) { names[i] = it[^1].Text; continue; }
            if (!plainColumn && !aliased) names[i] = "";
        }
        return names;
    }

    /// <summary>The select list of the statement's top-level SELECT, split at commas.</summary>
    static List<List<Tok>> SelectItems(List<Tok> toks)
    {
        if (toks.Count == 0 || !toks[0].Is("SELECT")) return null;
        var items = new List<List<Tok>> { new() };
        int depth = 0;
        for (int i = 1; i < toks.Count; i++)
        {
            var t = toks[i];
            if (depth == 0 && (t.Is("FROM") || t.Is("WHERE") || t.Is("GROUP") || t.Is("ORDER") || t.Is("LIMIT") || t.Is("UNION") || t.Is("HAVING") || t.Is("INTO"))) break;
            if (i == 1 && (t.Is("DISTINCT") || t.Is("ALL"))) continue;
            if (t.IsOp("(")) depth++;
            if (t.IsOp(")")) depth--;
            if (depth == 0 && t.IsOp(",")) { items.Add(new()); continue; }
            items[^1].Add(t);
        }
        return items;
    }
}
