// Stand-in for SQL Server: what each kind of T-SQL statement does here (DML and queries go to
// SQLite after Rewrite.cs; variables, transactions, databases and DDL details are handled here).
using System.Globalization;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

sealed partial class SqlSession
{
    static readonly HashSet<string> CharTypes = new(StringComparer.OrdinalIgnoreCase) { "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname" };

    void Simple(List<Tok> t, Ctx ctx)
    {
        if (t.Count == 0) return;
        var h = t[0];
        if (h.Kind != K.Word) throw new TSqlError(102, $"Incorrect syntax near '{h.Text}'.");
        Tok At(int i) => i < t.Count ? t[i] : Tok.O(";");
        switch (h.U)
        {
            case "SELECT":
                {
                    int i = 1;
                    if (At(i).Is("DISTINCT") || At(i).Is("ALL")) i++;
                    if (At(i).Is("TOP")) i += At(i + 1).IsOp("(") ? Close(t, i + 1) - i + 1 : 2;
                    if (At(i).Kind == K.Var && At(i + 1).IsOp("=")) { SelectAssign(t, ctx); return; }
                    int into = IndexAtDepth0(t, "INTO");
                    if (into > 0) { SelectInto(t, into, ctx); return; }
                    Query(Rw(t, ctx), ctx, 0xC1);
                    return;
                }
            case "INSERT": Query(Rw(Insert(t), ctx), ctx, 0xC3); return;
            case "UPDATE": Query(Rw(t, ctx), ctx, 0xC5); return;
            case "DELETE": Query(Rw(t, ctx), ctx, 0xC4); return;
            case "WITH": Query(Rw(t, ctx), ctx, t.Any(x => x.Is("INSERT")) ? 0xC3 : t.Any(x => x.Is("UPDATE")) ? 0xC5 : t.Any(x => x.Is("DELETE")) ? 0xC4 : 0xC1); return;
            case "TRUNCATE":
                {
                    // TRUNCATE runs here as DELETE FROM, so the AUTOINCREMENT counter SQLite keeps
                    // for the table survives and new identity values carry on from the old highest
                    // one. SQL Server's TRUNCATE TABLE resets the identity to its seed.
                    var r = new List<Tok> { Tok.W("DELETE"), Tok.W("FROM") };
                    r.AddRange(t.Skip(2));
                    Query(Rw(r, ctx), ctx, 0);
                    return;
                }
            case "DECLARE": Declare(t, ctx); return;
            case "SET": SetStatement(t, ctx); return;
            case "BEGIN": BeginTran(ctx.W); Done(ctx, false, 0, 0); return;
            case "COMMIT": CommitTran(ctx.W); Done(ctx, false, 0, 0); return;
            case "ROLLBACK":
                {
                    // ROLLBACK TRAN name goes back to a savepoint of that name, else rolls the whole transaction back
                    string name = t.Count > 2 && (At(1).Is("TRAN") || At(1).Is("TRANSACTION")) ? (At(2).Kind == K.Var ? Convert.ToString(ctx.Vars[At(2).Text.Substring(1)]) : At(2).Text) : null;
                    // An unknown name falls back to rolling back the whole transaction without an
                    // error. SQL Server raises error 6401 when the name matches neither the
                    // outermost transaction nor a savepoint.
                    RollbackTran(ctx.W, name != null && savepoints.Contains(name) ? name : null);
                    Done(ctx, false, 0, 0);
                    return;
                }
            case "SAVE": SaveTran(At(2).Kind == K.Var ? Convert.ToString(ctx.Vars[At(2).Text.Substring(1)]) : At(2).Text); Done(ctx, false, 0, 0); return;
            case "USE":
                {
                    string name = At(1).Text, old = Database;
                    if (FileOf(name) == null && !name.Equals("master", StringComparison.OrdinalIgnoreCase))
                        throw new TSqlError(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
                    // USE inside an open transaction fails here with 3930, while SQL Server allows
                    // switching database within a transaction.
                    if (tranDepth > 0) throw new TSqlError(3930, "USE is not supported inside a transaction here.");
                    OpenDatabase(name);
                    ctx.W.EnvChange(1, Database, old);
                    ctx.W.Message(0xAB, 5701, 1, 0, $"Changed database context to '{Database}'.");
                    Done(ctx, false, 0, 0);
                    return;
                }
            case "PRINT":
                ctx.W.Message(0xAB, 0, 1, 0, Convert.ToString(Eval(t.Skip(1).ToList(), ctx), CultureInfo.InvariantCulture));
                return;
            case "RAISERROR":
                {
                    var args = Args(t, 1);
                    // Only the message and severity are used: the state argument and any
                    // substitution arguments are ignored, so %d or %s placeholders stay in the
                    // text and the error number is always 50000. SQL Server fills the
                    // placeholders, keeps the state, and takes a numeric first argument as a
                    // message id to look up.
                    string msg = Convert.ToString(Eval(args[0], ctx), CultureInfo.InvariantCulture);
                    int sev = args.Count > 1 ? Convert.ToInt32(Eval(args[1], ctx)) : 16;
                    if (sev <= 10) { ctx.W.Message(0xAB, 50000, 1, sev, msg); return; }
                    throw new TSqlError(50000, msg);
                }
            case "THROW":
                {
                    if (t.Count == 1) throw new TSqlError(ctx.ErrorNumber, ctx.ErrorMessage);
                    var args = SplitCommas(t.Skip(1).ToList());
                    // The number is not range-checked and the state argument is ignored. SQL
                    // Server requires a THROW number from 50000 upward and fails otherwise.
                    throw new TSqlError(Convert.ToInt32(Eval(args[0], ctx)), Convert.ToString(Eval(args[1], ctx), CultureInfo.InvariantCulture));
                }
            case "RETURN": ctx.Stop = true; return;
            case "EXEC": case "EXECUTE": Exec(t, ctx); return;
            case "CREATE":
                if (At(1).Is("DATABASE")) { CreateDatabase(t, ctx); return; }
                if (At(1).Is("TABLE")) { CreateTable(t, ctx); return; }
                if (t.Take(5).Any(x => x.Is("INDEX"))) { CreateIndex(t, ctx); return; }
                Query(Rw(t, ctx), ctx, 0);
                return;
            case "DROP":
                if (At(1).Is("DATABASE")) { DropDatabase(t, ctx); return; }
                if (At(1).Is("INDEX")) { DropIndex(t, ctx); return; }
                Query(Rw(t, ctx), ctx, 0);
                return;
            case "ALTER":
                if (At(1).Is("DATABASE")) { AlterDatabase(t, ctx); return; }
                if (At(1).Is("TABLE")) { AlterTable(t, ctx); return; }
                throw new TSqlError(102, $"ALTER {At(1).Text} is not supported.");
            case "BACKUP": Backup(t, ctx); return;
            case "RESTORE": Restore(t, ctx); return;
            // These statements only send a done token and change nothing, whereas SQL Server
            // applies the permission change, runs the DBCC command or writes the checkpoint.
            case "GRANT": case "DENY": case "REVOKE": case "DBCC": case "CHECKPOINT":
                Done(ctx, false, 0, 0);
                return;
        }
        throw new TSqlError(102, $"Incorrect syntax near '{h.Text}'.");
    }

    // ---- helpers on token lists ----

    /// <summary>Index of the ')' that closes the '(' at open.</summary>
    static int Close(List<Tok> t, int open)
    {
        int depth = 0;
        for (int i = open; i < t.Count; i++)
        {
            if (t[i].IsOp("(")) depth++;
            else if (t[i].IsOp(")") && --depth == 0) return i;
        }
        throw new TSqlError(102, "Incorrect syntax: missing ')'.");
    }

    static int IndexAtDepth0(List<Tok> t, string word, int from = 0)
    {
        int depth = 0;
        for (int i = from; i < t.Count; i++)
        {
            if (t[i].IsOp("(")) depth++;
            else if (t[i].IsOp(")")) depth--;
            else if (depth == 0 && t[i].Is(word)) return i;
        }
        return -1;
    }

    static List<List<Tok>> SplitCommas(List<Tok> t)
    {
        var r = new List<List<Tok>> { new() };
        int depth = 0;
        foreach (var x in t)
        {
            if (x.IsOp("(")) depth++;
            if (x.IsOp(")")) depth--;
            if (depth == 0 && x.IsOp(",")) { r.Add(new()); continue; }
            r[^1].Add(x);
        }
        return r;
    }

    /// <summary>Comma-separated arguments after position i, with or without parentheses around them.</summary>
    static List<List<Tok>> Args(List<Tok> t, int i)
    {
        if (i < t.Count && t[i].IsOp("(")) { int c = Close(t, i); return SplitCommas(t.GetRange(i + 1, c - i - 1)); }
        return SplitCommas(t.Skip(i).ToList());
    }

    /// <summary>A (possibly qualified) object name at i: its database (or null) and last part; next is the index after it.</summary>
    static (string db, string name, int next) ObjectName(List<Tok> t, int i)
    {
        if (i >= t.Count || !t[i].IsName) throw new TSqlError(102, "Incorrect syntax: object name expected.");
        var parts = new List<string> { t[i++].Text };
        while (i < t.Count && t[i].IsOp("."))
        {
            i++;
            if (i < t.Count && t[i].IsName) parts.Add(t[i++].Text);
            else parts.Add(null);
        }
        return (parts.Count >= 3 ? parts[^3] : null, parts[^1], i);
    }

    string Qualified(string db, string name) => (db == null ? "" : Id(SchemaOf(db)) + ".") + Id(name);

    // ---- variables ----

    void Declare(List<Tok> t, Ctx ctx)
    {
        foreach (var d in SplitCommas(t.Skip(1).ToList()))
        {
            if (d.Count == 0 || d[0].Kind != K.Var) throw new TSqlError(102, "Incorrect syntax near DECLARE.");
            string name = d[0].Text.Substring(1);
            int eq = d.FindIndex(x => x.IsOp("="));
            ctx.Vars[name] = eq > 0 ? Eval(d.Skip(eq + 1).ToList(), ctx) : DBNull.Value;
        }
    }

    void SetStatement(List<Tok> t, Ctx ctx)
    {
        if (t.Count > 1 && t[1].Kind == K.Var)
        {
            string name = t[1].Text.Substring(1);
            if (!ctx.Vars.ContainsKey(name)) throw new TSqlError(137, $"Must declare the scalar variable \"{t[1].Text}\".");
            if (t.Count < 3) throw new TSqlError(102, "Incorrect syntax near SET.");
            var expr = t.Skip(3).ToList();
            string op = t[2].Text;
            if (op.Length == 2 && op[1] == '=')
            {
                expr.Insert(0, Tok.O("("));
                expr.Insert(0, Tok.O(op.Substring(0, 1)));
                expr.Insert(0, t[1]);
                expr.Add(Tok.O(")"));
            }
            ctx.Vars[name] = Eval(expr, ctx);
            return;
        }
        if (t.Count > 2 && t[1].Is("NOCOUNT")) nocount = t[2].Is("ON");
        if (t.Count > 2 && t[1].Is("IDENTITY_INSERT"))
        {
            var (_, table, next) = ObjectName(t, 2);
            // Several tables may have IDENTITY_INSERT ON at once in this stub, keyed only by the
            // last name part. SQL Server allows just one table per session and raises error 8107
            // for a second one.
            if (next < t.Count && t[next].Is("ON")) identityInsert.Add(table); else identityInsert.Remove(table);
        }
        // SET LANGUAGE, DATEFORMAT, ANSI_*, QUOTED_IDENTIFIER, XACT_ABORT, TRANSACTION ISOLATION LEVEL, ...: accepted.
    }

    void SelectAssign(List<Tok> t, Ctx ctx)
    {
        var items = SelectItems(t);
        int end = 1 + items.Sum(x => x.Count) + items.Count - 1;
        // find the end of the select list in t (first FROM/WHERE/... at depth 0 after SELECT)
        int depth = 0, i = 1;
        for (; i < t.Count; i++)
        {
            if (t[i].IsOp("(")) depth++;
            if (t[i].IsOp(")")) depth--;
            if (depth == 0 && (t[i].Is("FROM") || t[i].Is("WHERE") || t[i].Is("GROUP") || t[i].Is("ORDER") || t[i].Is("UNION") || t[i].Is("HAVING"))) break;
        }
        var targets = new List<string>();
        var q = new List<Tok> { Tok.W("SELECT") };
        int start = 1;
        var head = new List<Tok>();
        if (t[1].Is("TOP")) { int e = t[2].IsOp("(") ? Close(t, 2) + 1 : 3; head.AddRange(t.GetRange(1, e - 1)); start = e; }
        q.AddRange(head);
        foreach (var item in SplitCommas(t.GetRange(start, i - start)))
        {
            if (item.Count < 3 || item[0].Kind != K.Var || !item[1].IsOp("="))
                throw new TSqlError(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.");
            if (!ctx.Vars.ContainsKey(item[0].Text.Substring(1))) throw new TSqlError(137, $"Must declare the scalar variable \"{item[0].Text}\".");
            targets.Add(item[0].Text.Substring(1));
            if (q.Count > 1 + head.Count) q.Add(Tok.O(","));
            q.AddRange(item.Skip(2));
        }
        q.AddRange(t.Skip(i));
        using var cmd = Command(Rw(q, ctx), ctx);
        using var rd = cmd.ExecuteReader();
        long n = 0;
        while (rd.Read())
        {
            n++;
            for (int k = 0; k < targets.Count; k++) ctx.Vars[targets[k]] = rd.IsDBNull(k) ? DBNull.Value : rd.GetValue(k);
        }
        Done(ctx, true, 0xC1, n);
    }

    // ---- EXEC ----

    void Exec(List<Tok> t, Ctx ctx)
    {
        int i = 1;
        string resultVar = null;
        if (t.Count > 2 && t[1].Kind == K.Var && t[2].IsOp("=")) { resultVar = t[1].Text.Substring(1); i = 3; }
        if (t.Count > i && t[i].IsOp("("))
        {
            string sql = Convert.ToString(Eval(t.GetRange(i + 1, Close(t, i) - i - 1), ctx), CultureInfo.InvariantCulture);
            foreach (var s in new Parser(Lexer.Tokens(sql)).All()) { Run(s, ctx); if (ctx.Stop) break; }
            ctx.Stop = false;
            return;
        }
        var (_, proc, next) = ObjectName(t, i);
        var values = new List<object>();
        var named = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        foreach (var a in SplitCommas(t.Skip(next).ToList()))
        {
            if (a.Count == 0) continue;
            if (a.Count > 2 && a[0].Kind == K.Var && a[1].IsOp("=")) named[a[0].Text.Substring(1)] = Eval(a.Skip(2).Where(x => !x.Is("OUTPUT")).ToList(), ctx);
            else values.Add(Eval(a.Where(x => !x.Is("OUTPUT")).ToList(), ctx));
        }
        if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            // Only named arguments become variables of the inner batch. The parameter-declaration
            // string is not parsed, and values assigned to OUTPUT parameters are never copied back
            // to the caller's variables, unlike SQL Server's sp_executesql.
            var inner = new Ctx { W = ctx.W, DoneToken = 0xFF };
            foreach (var kv in named) inner.Vars[kv.Key] = kv.Value;
            foreach (var s in new Parser(Lexer.Tokens(Convert.ToString(values[0]))).All()) { Run(s, inner); if (inner.Stop) break; }
            return;
        }
        values.AddRange(named.Values);
        SystemProc(proc, values, ctx);
        if (resultVar != null) ctx.Vars[resultVar] = 0L;
    }

    void SystemProc(string proc, List<object> args, Ctx ctx)
    {
        switch (proc.ToLowerInvariant())
        {
            case "sp_rename": Rename(Convert.ToString(args[0]), Convert.ToString(args[1]), args.Count > 2 ? Convert.ToString(args[2]) : "OBJECT", ctx); return;
            case "sp_executesql":
                Execute(Convert.ToString(args[0]), new(), ctx.W, true);
                return;
        }
        // Any procedure other than sp_rename and sp_executesql fails with 2812 here, including
        // other system procedures that SQL Server provides.
        throw new TSqlError(2812, $"Could not find stored procedure '{proc}'.");
    }

    void Rename(string obj, string newName, string kind, Ctx ctx)
    {
        var parts = obj.Split('.').Select(p => p.Trim('[', ']', '"')).Where(p => p != "" && !p.Equals("dbo", StringComparison.OrdinalIgnoreCase)).ToList();
        newName = newName.Trim('[', ']');
        if (kind.Equals("COLUMN", StringComparison.OrdinalIgnoreCase))
            Exec($"ALTER TABLE {Id(parts[^2])} RENAME COLUMN {Id(parts[^1])} TO {Id(newName)}");
        else if (kind.Equals("INDEX", StringComparison.OrdinalIgnoreCase))
        {
            var sql = Convert.ToString(Scalar($"SELECT sql FROM sqlite_master WHERE type='index' AND name={Lit(parts[^1])} COLLATE NOCASE"));
            if (sql == "") throw new TSqlError(15248, $"Either the parameter @objname is ambiguous or the claimed @objtype (INDEX) is wrong.");
            Exec($"DROP INDEX {Id(parts[^1])}");
            var toks = Lexer.Tokens(sql);
            toks[2] = Tok.Q(newName);
            Exec(Lexer.Render(toks));
        }
        else Exec($"ALTER TABLE {Id(parts[^1])} RENAME TO {Id(newName)}");
        ctx.W.Message(0xAB, 15477, 1, 10, "Caution: Changing any part of an object name could break scripts and stored procedures.");
        Done(ctx, false, 0, 0);
    }

    /// <summary>The identity column of a table (its INTEGER PRIMARY KEY AUTOINCREMENT), or null.</summary>
    string IdentityColumn(string schema, string table)
    {
        if (Scalar($"SELECT sql FROM {Id(schema)}.sqlite_master WHERE type = 'table' AND name = {Lit(table)} COLLATE NOCASE") is not string sql) return null;
        var toks = Lexer.Tokens(sql);
        int open = toks.FindIndex(x => x.IsOp("("));
        return SplitCommas(toks.GetRange(open + 1, Close(toks, open) - open - 1)).FirstOrDefault(d => d.Any(x => x.Is("AUTOINCREMENT")))?[0].Text;
    }

    /// <summary>INSERT without a column list leaves the identity column out; an explicit value for it
    /// needs IDENTITY_INSERT ON.</summary>
    List<Tok> Insert(List<Tok> t)
    {
        int i = 1;
        if (i < t.Count && t[i].Is("INTO")) i++;
        if (i >= t.Count || !t[i].IsName) return t;
        var (db, table, next) = ObjectName(t, i);
        string schema = table.StartsWith('#') ? "temp" : db == null ? "main" : SchemaOf(db);
        string identity = IdentityColumn(schema, table);
        if (identity == null) return t;
        if (next < t.Count && t[next].IsOp("("))
        {
            var cols = t.GetRange(next + 1, Close(t, next) - next - 1);
            if (cols.Any(c => c.IsName && c.Text.Equals(identity, StringComparison.OrdinalIgnoreCase)) && !identityInsert.Contains(table))
                throw new TSqlError(544, $"Cannot insert explicit value for identity column in table '{table}' when IDENTITY_INSERT is set to OFF.");
            return t;
        }
        if (next >= t.Count || !(t[next].Is("VALUES") || t[next].Is("SELECT") || t[next].Is("WITH"))) return t;
        if (identityInsert.Contains(table))
            throw new TSqlError(8101, $"An explicit value for the identity column in table '{table}' can only be specified when a column list is used and IDENTITY_INSERT is ON.");
        var list = new List<Tok> { Tok.O("(") };
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = $"SELECT name FROM pragma_table_info({Lit(table)}, {Lit(schema)}) ORDER BY cid";
            using var rd = cmd.ExecuteReader();
            while (rd.Read())
            {
                if (rd.GetString(0).Equals(identity, StringComparison.OrdinalIgnoreCase)) continue;
                if (list.Count > 1) list.Add(Tok.O(","));
                list.Add(Tok.Q(rd.GetString(0)));
            }
        }
        list.Add(Tok.O(")"));
        var r = new List<Tok>(t);
        r.InsertRange(next, list);
        return r;
    }

    // ---- databases ----

    void CreateDatabase(List<Tok> t, Ctx ctx)
    {
        string name = t[2].Text;
        if (FileOf(name) != null || name.Equals("master", StringComparison.OrdinalIgnoreCase))
            throw new TSqlError(1801, $"Database '{name}' already exists. Choose a different database name.");
        if (tranDepth > 0) throw new TSqlError(226, "CREATE DATABASE statement not allowed within multi-statement transaction.");
        CreateDatabaseFile(name);
        Done(ctx, false, 0, 0);
    }

    void DropDatabase(List<Tok> t, Ctx ctx)
    {
        int i = 2;
        bool ifExists = false;
        if (t.Count > 3 && t[2].Is("IF") && t[3].Is("EXISTS")) { ifExists = true; i = 4; }
        foreach (var n in SplitCommas(t.Skip(i).ToList()))
        {
            string name = n[0].Text;
            var file = FileOf(name);
            if (file == null)
            {
                if (ifExists) continue;
                throw new TSqlError(3701, $"Cannot drop the database '{name}', because it does not exist or you do not have permission.");
            }
            if (name.Equals(Database, StringComparison.OrdinalIgnoreCase))
                throw new TSqlError(3702, $"Cannot drop database \"{name}\" because it is currently in use.");
            Detach(NameOf(file));
            if (UsersOf(file) > 0) throw new TSqlError(3702, $"Cannot drop database \"{name}\" because it is currently in use.");
            Bump(NameOf(file));
            foreach (var f in new[] { file, file + "-wal", file + "-shm" }) if (File.Exists(f)) File.Delete(f);
        }
        Done(ctx, false, 0, 0);
    }

    void AlterDatabase(List<Tok> t, Ctx ctx)
    {
        string name = t[2].Text;
        if (name.Equals("CURRENT", StringComparison.OrdinalIgnoreCase)) name = Database;
        var file = FileOf(name);
        if (file == null) throw new TSqlError(5011, $"User does not have permission to alter database '{name}', the database does not exist, or the database is not in a state that allows access checks.");
        if (t.Count > 6 && t[3].Is("MODIFY") && t[4].Is("NAME"))
        {
            string newName = t[6].Text;
            Detach(NameOf(file));
            if (UsersOf(file) > 0) throw new TSqlError(5030, "The database could not be exclusively locked to perform the operation.");
            Bump(NameOf(file));
            foreach (var ext in new[] { "", "-wal", "-shm" })
                if (File.Exists(file + ext)) File.Move(file + ext, Path.Combine(dir, newName + ".db" + ext));
        }
        // SET options (recovery model, single user, ...): accepted.
        Done(ctx, false, 0, 0);
    }

    void Backup(List<Tok> t, Ctx ctx)
    {
        if (!t[1].Is("DATABASE")) throw new TSqlError(3013, "BACKUP LOG is not supported here.");
        string name = t[2].Kind == K.Var ? Convert.ToString(ctx.Vars[t[2].Text.Substring(1)]) : t[2].Text;
        int disk = t.FindIndex(x => x.Is("DISK"));
        if (disk < 0 || disk + 2 >= t.Count) throw new TSqlError(102, "Incorrect syntax near BACKUP.");
        string path = Convert.ToString(Eval(new List<Tok> { t[disk + 2] }, ctx), CultureInfo.InvariantCulture).Replace('\\', '/');
        if (tranDepth > 0) throw new TSqlError(3021, "Cannot perform a backup or restore operation within a transaction.");
        var schema = SchemaOf(name);
        var folder = Path.GetDirectoryName(Path.GetFullPath(path));
        if (!Directory.Exists(folder))
            throw new TSqlError(3201, $"Cannot open backup device '{path}'. Operating system error 3(The system cannot find the path specified.).");
        // An existing backup file is deleted and replaced. SQL Server's default (NOINIT) appends a
        // new backup set to the existing media instead.
        if (File.Exists(path)) File.Delete(path);
        Exec($"VACUUM {Id(schema)} INTO {Lit(path)}");
        ctx.W.Message(0xAB, 3014, 1, 0, $"BACKUP DATABASE successfully processed.");
        Done(ctx, false, 0, 0);
    }

    void Restore(List<Tok> t, Ctx ctx)
    {
        if (!t[1].Is("DATABASE")) throw new TSqlError(3013, "Only RESTORE DATABASE is supported here.");
        string name = t[2].Text;
        int disk = t.FindIndex(x => x.Is("DISK"));
        string path = Convert.ToString(Eval(new List<Tok> { t[disk + 2] }, ctx), CultureInfo.InvariantCulture).Replace('\\', '/');
        if (!File.Exists(path)) throw new TSqlError(3201, $"Cannot open backup device '{path}'.");
        var file = FileOf(name) ?? Path.Combine(dir, name + ".db");
        if (name.Equals(Database, StringComparison.OrdinalIgnoreCase)) throw new TSqlError(3102, $"RESTORE cannot process database '{name}' because it is in use by this session.");
        Detach(name);
        if (UsersOf(file) > 0) throw new TSqlError(3101, "Exclusive access could not be obtained because the database is in use.");
        Bump(name);
        foreach (var ext in new[] { "-wal", "-shm" }) if (File.Exists(file + ext)) File.Delete(file + ext);
        File.Copy(path, file, true);
        Done(ctx, false, 0, 0);
    }

    // ---- tables ----

    /// <summary>SELECT ... INTO t: a table with the query's column types, then the rows.</summary>
    void SelectInto(List<Tok> t, int into, Ctx ctx)
    {
        var (db, name, next) = ObjectName(t, into + 1);
        var select = t.Take(into).Concat(t.Skip(next)).ToList();
        var q = Rw(select, ctx);
        string target = name.StartsWith('#') ? "temp." + Id(name) : Qualified(db, name);
        var cols = new List<string>();
        string sql = Lexer.Render(q);
        var info = ColumnInfo(sql);
        var identities = info.Where(c => c.table != null && c.origin != null && c.origin.Equals(IdentityColumn(c.db, c.table), StringComparison.OrdinalIgnoreCase)).ToList();
        foreach (var c in info)
        {
            string decl = c.decl ?? "";
            if (identities.Count == 1 && identities[0] == c) decl = "INTEGER PRIMARY KEY AUTOINCREMENT";
            else if (decl.Equals("INTEGER", StringComparison.OrdinalIgnoreCase)) decl = "int";
            cols.Add(Id(c.name) + " " + decl + (CharTypes.Contains(decl.Split('(')[0].Trim()) ? " COLLATE NOCASE" : ""));
        }
        Exec($"CREATE TABLE {target} ({string.Join(", ", cols)})");
        var ins = Lexer.Tokens($"INSERT INTO {target}");
        ins.AddRange(q);
        using var c2 = Command(ins, ctx);
        long n = c2.ExecuteNonQuery();
        Done(ctx, true, 0, n);
    }

    void CreateTable(List<Tok> t, Ctx ctx)
    {
        var (db, name, next) = ObjectName(t, 2);
        if (next >= t.Count || !t[next].IsOp("(")) throw new TSqlError(102, $"Incorrect syntax near '{name}'.");
        int close = Close(t, next);
        var defs = SplitCommas(t.GetRange(next + 1, close - next - 1));
        var (cols, cons) = TableDefs(defs);
        string target = name.StartsWith('#') ? "TEMP TABLE " + Id(name) : "TABLE " + Qualified(db, name);
        Exec($"CREATE {target} ({string.Join(", ", cols.Concat(cons).Select(d => Lexer.Render(Rw(d, ctx))))})");
        Done(ctx, false, 0, 0);
    }

    /// <summary>T-SQL column definitions and table constraints in SQLite's form.</summary>
    static (List<List<Tok>> cols, List<List<Tok>> cons) TableDefs(List<List<Tok>> defs)
    {
        var cols = new List<List<Tok>>();
        var cons = new List<List<Tok>>();
        foreach (var d0 in defs)
        {
            var d = d0.Where(x => !x.Is("CLUSTERED") && !x.Is("NONCLUSTERED")).ToList();
            if (d.Count == 0) continue;
            if (d[0].Is("CONSTRAINT") || d[0].Is("PRIMARY") || d[0].Is("UNIQUE") || d[0].Is("FOREIGN") || d[0].Is("CHECK") || d[0].Is("INDEX"))
            {
                // An inline INDEX definition inside CREATE TABLE is dropped, so no index is built.
                // SQL Server creates that index along with the table.
                if (d[0].Is("INDEX")) continue;
                cons.Add(d);
                continue;
            }
            cols.Add(ColumnDef(d, out _));
        }
        NormalizeIdentity(cols, cons);
        return (cols, cons);
    }

    /// <summary>One column definition: IDENTITY becomes INTEGER PRIMARY KEY AUTOINCREMENT, text columns
    /// compare without case (as the server's default collation), a function default gets its parentheses.</summary>
    static List<Tok> ColumnDef(List<Tok> d, out bool isIdentity)
    {
        isIdentity = false;
        var r = new List<Tok> { d[0] };
        int i = 1;
        var type = new List<Tok>();
        if (i < d.Count && d[i].IsName && !IsConstraintWord(d[i]))
        {
            // Only built-in type names in Types are accepted. An alias type made with CREATE TYPE,
            // which SQL Server accepts, fails here with 2715.
            if (!Types.Contains(d[i].Text)) throw new TSqlError(2715, $"Column, parameter, or variable #1: Cannot find data type {d[i].Text}.");
            type.Add(Tok.W(d[i++].Text));
            if (i < d.Count && d[i].IsOp("(")) { int c = Close(d, i); type.AddRange(d.GetRange(i, c - i + 1)); i = c + 1; }
        }
        var rest = d.Skip(i).ToList();
        int id = rest.FindIndex(x => x.Is("IDENTITY"));
        if (id >= 0)
        {
            int end = id + 1 < rest.Count && rest[id + 1].IsOp("(") ? Close(rest, id + 1) + 1 : id + 1;
            // The seed and increment in IDENTITY(seed, increment) are thrown away, so values start
            // at 1 and step by 1. SQL Server starts at the seed and adds the increment.
            rest.RemoveRange(id, end - id);
            isIdentity = true;
            r.Add(Tok.W("INTEGER"));
            int pk = rest.FindIndex(x => x.Is("PRIMARY"));
            if (pk >= 0)
            {
                int after = pk + 2;
                if (after < rest.Count && (rest[after].Is("ASC") || rest[after].Is("DESC"))) after++;
                rest.Insert(after, Tok.W("AUTOINCREMENT"));
            }
            else rest.InsertRange(0, new[] { Tok.W("PRIMARY"), Tok.W("KEY"), Tok.W("AUTOINCREMENT") });
            rest.RemoveAll(x => x.Is("NULL") && false);
        }
        else
        {
            // nvarchar(max) -> nvarchar
            if (type.Count == 4 && type[2].Is("max")) type.RemoveRange(1, 3);
            r.AddRange(type);
            if (type.Count > 0 && CharTypes.Contains(type[0].Text) && !rest.Any(x => x.Is("COLLATE")))
                rest.InsertRange(0, new[] { Tok.W("COLLATE"), Tok.W("NOCASE") });
        }
        for (int k = 0; k < rest.Count - 1; k++)
        {
            if (rest[k].Is("DEFAULT") && rest[k + 1].Kind == K.Word && k + 2 < rest.Count && rest[k + 2].IsOp("("))
            {
                int c = Close(rest, k + 2);
                rest.Insert(c + 1, Tok.O(")"));
                rest.Insert(k + 1, Tok.O("("));
            }
        }
        rest.RemoveAll(x => x.Is("ROWGUIDCOL") || x.Is("SPARSE"));
        r.AddRange(rest);
        return r;
    }

    static readonly HashSet<string> Types = new(StringComparer.OrdinalIgnoreCase) {
        "bigint", "binary", "bit", "char", "character", "date", "datetime", "datetime2", "datetimeoffset", "dec", "decimal", "double", "float", "image",
        "int", "integer", "money", "nchar", "ntext", "numeric", "nvarchar", "real", "rowversion", "smalldatetime", "smallint", "smallmoney", "sql_variant",
        "sysname", "text", "time", "timestamp", "tinyint", "uniqueidentifier", "varbinary", "varchar", "xml", "national" };

    static bool IsConstraintWord(Tok t) => t.Is("NOT") || t.Is("NULL") || t.Is("PRIMARY") || t.Is("UNIQUE") || t.Is("DEFAULT")
        || t.Is("CONSTRAINT") || t.Is("REFERENCES") || t.Is("CHECK") || t.Is("IDENTITY") || t.Is("COLLATE");

    /// <summary>CREATE [UNIQUE] [[NON]CLUSTERED] INDEX name ON table (columns) [INCLUDE (...)] [WHERE ...] [WITH (...)] [ON ...]</summary>
    void CreateIndex(List<Tok> t, Ctx ctx)
    {
        int idx = t.FindIndex(x => x.Is("INDEX"));
        bool unique = t.Take(idx).Any(x => x.Is("UNIQUE"));
        string name = t[idx + 1].Text;
        int on = IndexAtDepth0(t, "ON", idx);
        if (on < 0) throw new TSqlError(102, "Incorrect syntax near INDEX.");
        var (db, table, next) = ObjectName(t, on + 1);
        if (next >= t.Count || !t[next].IsOp("(")) throw new TSqlError(102, $"Incorrect syntax near '{table}'.");
        int close = Close(t, next);
        // Only the key column list and any WHERE filter reach SQLite. INCLUDE columns and WITH
        // options, which SQL Server applies to the index, are left out.
        var cols = Rw(t.GetRange(next, close - next + 1), ctx);
        int where = IndexAtDepth0(t, "WHERE", close);
        var filter = new List<Tok>();
        if (where > 0)
        {
            int end = t.Count;
            foreach (var stop in new[] { "WITH", "ON" }) { int k = IndexAtDepth0(t, stop, where); if (k > 0 && k < end) end = k; }
            filter = Rw(t.GetRange(where, end - where), ctx);
        }
        string schema = table.StartsWith('#') ? "temp" : db == null ? "main" : SchemaOf(db);
        // Index names belong to a table in SQL Server, to the database in SQLite.
        var owner = Scalar($"SELECT tbl_name FROM {Id(schema)}.sqlite_master WHERE type = 'index' AND name = {Lit(name)} COLLATE NOCASE");
        if (owner is string o && !o.Equals(table, StringComparison.OrdinalIgnoreCase)) name = table + "." + name;
        Exec($"CREATE {(unique ? "UNIQUE " : "")}INDEX {Id(schema)}.{Id(name)} ON {Id(table)} {Lexer.Render(cols)} {Lexer.Render(filter)}");
        Done(ctx, false, 0, 0);
    }

    void DropIndex(List<Tok> t, Ctx ctx)
    {
        int i = 2;
        bool ifExists = false;
        if (t.Count > 3 && t[2].Is("IF") && t[3].Is("EXISTS")) { ifExists = true; i = 4; }
        foreach (var spec in SplitCommas(t.Skip(i).ToList()))
        {
            string table, name; string schema = "main";
            int on = spec.FindIndex(x => x.Is("ON"));
            if (on > 0) { name = spec[0].Text; var o = ObjectName(spec, on + 1); table = o.name; if (o.db != null) schema = SchemaOf(o.db); }
            else { var names = spec.Where(x => x.IsName).Select(x => x.Text).ToList(); name = names[^1]; table = names.Count > 1 ? names[^2] : null; }
            string actual = null;
            foreach (var candidate in new[] { table + "." + name, name })
            {
                var found = Scalar($"SELECT name FROM {Id(schema)}.sqlite_master WHERE type='index' AND name={Lit(candidate)} COLLATE NOCASE" + (table != null ? $" AND tbl_name={Lit(table)} COLLATE NOCASE" : ""));
                if (found is string f) { actual = f; break; }
            }
            if (actual == null)
            {
                if (ifExists) continue;
                throw new TSqlError(3701, $"Cannot drop the index '{(table != null ? table + "." : "")}{name}', because it does not exist or you do not have permission.");
            }
            Exec($"DROP INDEX {Id(schema)}.{Id(actual)}");
        }
        Done(ctx, false, 0, 0);
    }
}
