// Stand-in for SQL Server: catalog views (INFORMATION_SCHEMA.TABLES/COLUMNS, sys.databases,
// sys.tables/objects/columns/indexes, sysobjects) as temporary views over SQLite's schema, and
// ALTER TABLE, which SQLite can do only in part: the rest rebuilds the table.
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

sealed partial class SqlSession
{
    static string UserObjects(string prefix = "") => $"{prefix}name NOT LIKE 'sqlite\\_%' ESCAPE '\\' AND {prefix}name NOT LIKE '\\_\\_rebuild%' ESCAPE '\\'";

    /// <summary>What stands for a catalog view of a database: a subquery over SQLite's schema (or, for
    /// sys.databases, a temporary table filled from the data folder).</summary>
    List<Tok> CatalogView(string db, string view)
    {
        string schema = db == null ? "main" : SchemaOf(db);
        string dbName = schema == "main" ? Database : schema;
        string key = view.ToLowerInvariant();
        string name = view;
        string s = Id(schema);
        if (key == "sys.databases")
        {
            name = "sys.databases";
            Exec($"CREATE TEMP TABLE IF NOT EXISTS {Id(name)} (name nvarchar COLLATE NOCASE, database_id int, create_date datetime, state tinyint, state_desc nvarchar, " +
                 "compatibility_level tinyint, collation_name nvarchar, recovery_model_desc nvarchar, user_access_desc nvarchar, is_read_only bit)");
            Exec($"DELETE FROM temp.{Id(name)}");
            int id = 1;
            foreach (var db1 in DatabaseNames())
            {
                var f = FileOf(db1);
                string created = (f != null ? File.GetCreationTime(f) : DateTime.Now).ToString(TdsTypes.DateFormat);
                // Every database gets fixed values here: ONLINE, compatibility level 160, SIMPLE
                // recovery, MULTI_USER and not read-only. Every database but master takes an id
                // from 5 upward in listing order. SQL Server reports each database's own settings
                // and gives tempdb, model and msdb the ids 2, 3 and 4.
                Exec($"INSERT INTO temp.{Id(name)} VALUES ({Lit(db1)}, {(db1.Equals("master", StringComparison.OrdinalIgnoreCase) ? 1 : 4 + id++)}, {Lit(created)}, 0, 'ONLINE', 160, 'SQL_Latin1_General_CP1_CI_AS', 'SIMPLE', 'MULTI_USER', 0)");
            }
            return new() { Tok.W("temp"), Tok.O("."), Tok.Q(name) };
        }
        // Every object reports schema dbo and an object_id equal to its SQLite root page, which is
        // 0 for each view and trigger, so those share one id. sys.indexes lists only SQLite's
        // indexes, each as NONCLUSTERED type 2. SQL Server gives each object its own id and also
        // lists a heap or clustered row for every table.
        string body = key switch
        {
            "tables" => $"SELECT {Lit(dbName)} AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, " +
                        $"CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM {s}.sqlite_master WHERE type IN ('table','view') AND {UserObjects()}",
            "columns" => $"SELECT {Lit(dbName)} AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, m.name COLLATE NOCASE AS TABLE_NAME, p.name COLLATE NOCASE AS COLUMN_NAME, " +
                         "p.cid + 1 AS ORDINAL_POSITION, p.dflt_value AS COLUMN_DEFAULT, CASE WHEN p.\"notnull\" OR p.pk THEN 'NO' ELSE 'YES' END AS IS_NULLABLE, " +
                         "CASE WHEN lower(p.type) = 'integer' THEN 'int' ELSE lower(trim(CASE WHEN instr(p.type,'(') > 0 THEN substr(p.type, 1, instr(p.type,'(') - 1) ELSE p.type END)) END AS DATA_TYPE, " +
                         "CASE WHEN lower(p.type) LIKE '%char%' OR lower(p.type) LIKE '%binary%' OR lower(p.type) LIKE '%text%' THEN " +
                         "CASE WHEN instr(p.type,'(') > 0 THEN CAST(substr(p.type, instr(p.type,'(') + 1) AS INTEGER) ELSE -1 END END AS CHARACTER_MAXIMUM_LENGTH, " +
                         "CASE WHEN lower(p.type) IN ('int','integer') THEN 10 WHEN lower(p.type) = 'bigint' THEN 19 WHEN lower(p.type) = 'float' THEN 53 END AS NUMERIC_PRECISION, " +
                         "CASE WHEN lower(p.type) LIKE '%char%' OR lower(p.type) LIKE '%text%' THEN 'SQL_Latin1_General_CP1_CI_AS' END AS COLLATION_NAME " +
                         $"FROM {s}.sqlite_master m JOIN pragma_table_info(m.name, {Lit(schema)}) p WHERE m.type IN ('table','view') AND {UserObjects("m.")}",
            "sys.tables" => $"SELECT name COLLATE NOCASE AS name, rootpage AS object_id, 1 AS schema_id, 'U' AS type, 'USER_TABLE' AS type_desc FROM {s}.sqlite_master WHERE type = 'table' AND {UserObjects()}",
            "sys.views" => $"SELECT name COLLATE NOCASE AS name, rootpage AS object_id, 1 AS schema_id, 'V' AS type, 'VIEW' AS type_desc FROM {s}.sqlite_master WHERE type = 'view'",
            "sys.objects" or "sys.all_objects" => $"SELECT name COLLATE NOCASE AS name, rootpage AS object_id, 1 AS schema_id, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'TR' END AS type, " +
                             $"CASE type WHEN 'table' THEN 'USER_TABLE' WHEN 'view' THEN 'VIEW' ELSE 'SQL_TRIGGER' END AS type_desc FROM {s}.sqlite_master WHERE type IN ('table','view','trigger') AND {UserObjects()}",
            "sysobjects" => $"SELECT name COLLATE NOCASE AS name, rootpage AS id, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'TR' END AS xtype, " +
                            $"CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'TR' END AS type FROM {s}.sqlite_master WHERE type IN ('table','view','trigger') AND {UserObjects()}",
            "sys.columns" => $"SELECT m.rootpage AS object_id, p.name COLLATE NOCASE AS name, p.cid + 1 AS column_id, CASE WHEN p.\"notnull\" THEN 0 ELSE 1 END AS is_nullable, " +
                             $"CASE WHEN p.pk AND lower(p.type) = 'integer' THEN 1 ELSE 0 END AS is_identity FROM {s}.sqlite_master m JOIN pragma_table_info(m.name, {Lit(schema)}) p WHERE m.type IN ('table','view') AND {UserObjects("m.")}",
            "sys.indexes" => $"SELECT t.rootpage AS object_id, i.name COLLATE NOCASE AS name, 2 AS type, 'NONCLUSTERED' AS type_desc FROM {s}.sqlite_master i JOIN {s}.sqlite_master t ON t.name = i.tbl_name AND t.type = 'table' WHERE i.type = 'index'",
            "sys.schemas" => "SELECT 'dbo' AS name, 1 AS schema_id",
            "sys.database_files" => $"SELECT 1 AS file_id, {Lit(dbName)} AS name, 0 AS type, 'ROWS' AS type_desc, {Lit(FileOf(dbName) ?? "")} AS physical_name, " +
                                    $"(SELECT page_count FROM pragma_page_count({Lit(schema)})) * (SELECT page_size FROM pragma_page_size({Lit(schema)})) / 8192 AS size",
            _ => throw new TSqlError(208, $"Invalid object name '{view}'."),
        };
        return Lexer.Tokens("(" + body + ")");
    }

    static bool IsTableConstraint(List<Tok> d) => d.Count > 0 && (d[0].Is("CONSTRAINT") && d.Count > 2 && !d[2].Is("DEFAULT") || d[0].Is("PRIMARY") || d[0].Is("UNIQUE") || d[0].Is("FOREIGN") || d[0].Is("CHECK"));

    void AlterTable(List<Tok> t, Ctx ctx)
    {
        var (db, table, i) = ObjectName(t, 2);
        string schema = db == null ? "main" : SchemaOf(db);
        string target = Id(schema) + "." + Id(table);
        if (i < t.Count && t[i].Is("WITH")) i += 2;
        if (i >= t.Count) throw new TSqlError(102, "Incorrect syntax near ALTER TABLE.");
        var verb = t[i];
        // These forms (constraint or trigger checking on or off, and SET options) are accepted and
        // change nothing here. SQL Server enables or disables the named constraints or triggers,
        // or applies the option.
        if (verb.Is("NOCHECK") || verb.Is("CHECK") || verb.Is("ENABLE") || verb.Is("DISABLE") || verb.Is("SET")) { Done(ctx, false, 0, 0); return; }
        if (verb.Is("ADD"))
        {
            foreach (var def in SplitCommas(t.Skip(i + 1).ToList()))
            {
                if (def.Count > 3 && def[0].Is("CONSTRAINT") && def[2].Is("DEFAULT") && IndexAtDepth0(def, "FOR") > 0)
                {
                    int f = IndexAtDepth0(def, "FOR");
                    string col = def[f + 1].Text;
                    var clause = Rw(ColumnDef(Cat(new List<Tok> { Tok.Q("x"), Tok.W("int") }, def.Take(f).ToList()), out _).Skip(2).ToList(), ctx);
                    Rebuild(schema, table, (cols, cons) =>
                    {
                        var c = FindColumn(cols, col);
                        // Any default the column already has is replaced here, while SQL Server
                        // refuses to add a default to a column that already has one.
                        RemoveDefault(c);
                        c.AddRange(clause);
                    });
                }
                else if (IsTableConstraint(def))
                {
                    // CLUSTERED and NONCLUSTERED are dropped, so the key is kept but no clustered
                    // index is built. SQL Server stores the table's rows in the order of a
                    // clustered key.
                    var con = Rw(def.Where(x => !x.Is("CLUSTERED") && !x.Is("NONCLUSTERED")).ToList(), ctx);
                    Rebuild(schema, table, (cols, cons) => cons.Add(con));
                }
                else
                {
                    var col = Rw(ColumnDef(def, out bool identity), ctx);
                    bool simple = !identity && !col.Any(x => x.Is("PRIMARY") || x.Is("UNIQUE"));
                    try
                    {
                        if (!simple) throw new SqliteException("rebuild", 1);
                        Exec($"ALTER TABLE {target} ADD COLUMN {Lexer.Render(col)}");
                    }
                    catch (SqliteException)
                    {
                        Rebuild(schema, table, (cols, cons) => cols.Add(col));
                    }
                }
            }
        }
        else if (verb.Is("ALTER") && i + 2 < t.Count && t[i + 1].Is("COLUMN"))
        {
            var def = t.Skip(i + 2).ToList();
            string colName = def[0].Text;
            var newDef = Rw(ColumnDef(def, out _), ctx);
            Rebuild(schema, table, (cols, cons) =>
            {
                var c = FindColumn(cols, colName);
                if (c.Any(x => x.Is("AUTOINCREMENT"))) return;
                var keep = DefaultClause(c);
                keep.AddRange(c.SkipWhile(x => !x.Is("REFERENCES")));
                c.Clear();
                c.AddRange(newDef);
                c.AddRange(keep);
            });
        }
        else if (verb.Is("DROP"))
        {
            int k = i + 1;
            bool constraint = t[k].Is("CONSTRAINT");
            if (t[k].Is("COLUMN") || constraint) k++;
            if (k + 1 < t.Count && t[k].Is("IF") && t[k + 1].Is("EXISTS")) k += 2;
            foreach (var item in SplitCommas(t.Skip(k).ToList()))
            {
                string name = item[0].Text;
                if (!constraint)
                {
                    // A column that has a DEFAULT is dropped along with its default here, while
                    // SQL Server refuses to drop a column as long as a default constraint is bound
                    // to it.
                    try { Exec($"ALTER TABLE {target} DROP COLUMN {Id(name)}"); }
                    catch (SqliteException e) when (!e.Message.Contains("no such column"))
                    {
                        Rebuild(schema, table, (cols, cons) => cols.Remove(FindColumn(cols, name)));
                    }
                }
                else
                {
                    Rebuild(schema, table, (cols, cons) =>
                    {
                        int before = cons.Count;
                        cons.RemoveAll(c => c.Count > 1 && c[0].Is("CONSTRAINT") && c[1].Text.Equals(name, StringComparison.OrdinalIgnoreCase));
                        if (before != cons.Count) return;
                        foreach (var c in cols)
                        {
                            int at = c.FindIndex(x => x.Is("CONSTRAINT"));
                            if (at > 0 && at + 1 < c.Count && c[at + 1].Text.Equals(name, StringComparison.OrdinalIgnoreCase))
                            {
                                if (at + 2 < c.Count && c[at + 2].Is("DEFAULT")) RemoveDefault(c);
                                else c.RemoveRange(at, 2);
                                return;
                            }
                        }
                        throw new TSqlError(3728, $"'{name}' is not a constraint.");
                    });
                }
            }
        }
        else throw new TSqlError(102, $"Incorrect syntax near '{verb.Text}'.");
        Done(ctx, false, 0, 0);
    }

    /// <summary>One INTEGER PRIMARY KEY AUTOINCREMENT (the identity) at most; other keys become UNIQUE.</summary>
    static void NormalizeIdentity(List<List<Tok>> cols, List<List<Tok>> cons)
    {
        // Whenever a table has an identity, that column alone keeps a primary key, and any other
        // primary key, inline or as a table constraint, turns into UNIQUE, which still admits
        // NULLs. SQL Server lets the primary key sit on any non-null columns beside an identity.
        var identity = cols.FirstOrDefault(c => c.Any(x => x.Is("AUTOINCREMENT")));
        if (identity != null)
        {
            foreach (var c in cols.Where(c => c != identity))
            {
                int pk = c.FindIndex(x => x.Is("PRIMARY"));
                if (pk > 0 && pk + 1 < c.Count && c[pk + 1].Is("KEY")) { c[pk] = Tok.W("UNIQUE"); c.RemoveAt(pk + 1); }
            }
            for (int k = 0; k < cons.Count; k++)
            {
                var c = cons[k];
                int pk = c.FindIndex(x => x.Is("PRIMARY"));
                if (pk < 0 || pk + 1 >= c.Count || !c[pk + 1].Is("KEY")) continue;
                int open = c.FindIndex(pk, x => x.IsOp("("));
                var keyCols = open < 0 ? new List<string>() : c.GetRange(open, Close(c, open) - open).Where(x => x.IsName && !x.Is("ASC") && !x.Is("DESC")).Select(x => x.Text).ToList();
                if (keyCols.Count == 1 && keyCols[0].Equals(identity[0].Text, StringComparison.OrdinalIgnoreCase)) { cons.RemoveAt(k); k--; }
                else { c[pk] = Tok.W("UNIQUE"); c.RemoveAt(pk + 1); }
            }
        }
    }

    /// <summary>
    /// Every missing column gives this ALTER COLUMN message, also under DROP COLUMN, DROP
    /// CONSTRAINT and DEFAULT ... FOR, where SQL Server words its error after the statement
    /// actually run.
    /// </summary>
    static List<Tok> FindColumn(List<List<Tok>> cols, string name) =>
        cols.FirstOrDefault(c => c[0].Text.Equals(name, StringComparison.OrdinalIgnoreCase))
        ?? throw new TSqlError(4924, $"ALTER TABLE ALTER COLUMN failed because column '{name}' does not exist.");

    /// <summary>[CONSTRAINT name] DEFAULT value of a column definition.</summary>
    static List<Tok> DefaultClause(List<Tok> c)
    {
        int d = c.FindIndex(x => x.Is("DEFAULT"));
        if (d < 0) return new();
        int start = d >= 2 && c[d - 2].Is("CONSTRAINT") ? d - 2 : d;
        int end = d + 1;
        if (end < c.Count && c[end].IsOp("(")) end = Close(c, end) + 1;
        else { if (end < c.Count && (c[end].IsOp("-") || c[end].IsOp("+"))) end++; end++; }
        return c.GetRange(start, Math.Min(end, c.Count) - start);
    }

    static void RemoveDefault(List<Tok> c)
    {
        var clause = DefaultClause(c);
        if (clause.Count == 0) return;
        int start = c.IndexOf(clause[0]);
        c.RemoveRange(start, clause.Count);
    }

    /// <summary>Changes a table's definition: a new table with the changed columns and constraints, the
    /// rows copied over, the old one dropped and the new one renamed, its indexes made again.</summary>
    void Rebuild(string schema, string table, Action<List<List<Tok>>, List<List<Tok>>> change)
    {
        string s = Id(schema);
        var sql = Scalar($"SELECT sql FROM {s}.sqlite_master WHERE type = 'table' AND name = {Lit(table)} COLLATE NOCASE") as string
            ?? throw new TSqlError(4902, $"Cannot find the object \"{table}\" because it does not exist or you do not have permissions.");
        table = (string)Scalar($"SELECT name FROM {s}.sqlite_master WHERE type = 'table' AND name = {Lit(table)} COLLATE NOCASE");
        var toks = Lexer.Tokens(sql);
        int open = toks.FindIndex(x => x.IsOp("("));
        var defs = SplitCommas(toks.GetRange(open + 1, Close(toks, open) - open - 1));
        var cols = defs.Where(d => !IsTableConstraint(d)).ToList();
        var cons = defs.Where(IsTableConstraint).ToList();
        var oldNames = cols.Select(c => c[0].Text).ToList();
        change(cols, cons);
        NormalizeIdentity(cols, cons);
        var common = cols.Select(c => c[0].Text).Where(n => oldNames.Contains(n, StringComparer.OrdinalIgnoreCase)).Select(Id).ToList();
        var indexes = new List<string>();
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = $"SELECT sql FROM {s}.sqlite_master WHERE type = 'index' AND tbl_name = {Lit(table)} COLLATE NOCASE AND sql IS NOT NULL";
            using var rd = cmd.ExecuteReader();
            while (rd.Read()) indexes.Add(rd.GetString(0));
        }
        bool fkOff = tranDepth == 0;
        if (fkOff) Exec("PRAGMA foreign_keys=OFF");
        Exec("SAVEPOINT rebuild");
        try
        {
            Exec($"CREATE TABLE {s}.\"__rebuild\" ({string.Join(", ", cols.Concat(cons).Select(Lexer.Render))})");
            if (common.Count > 0)
                Exec($"INSERT INTO {s}.\"__rebuild\" ({string.Join(", ", common)}) SELECT {string.Join(", ", common)} FROM {s}.{Id(table)}");
            Exec($"DROP TABLE {s}.{Id(table)}");
            Exec($"ALTER TABLE {s}.\"__rebuild\" RENAME TO {Id(table)}");
            foreach (var ix in indexes)
            {
                var it = Lexer.Tokens(ix);
                int at = it.FindIndex(x => x.Is("INDEX")) + 1;
                if (schema != "main") it.InsertRange(at, new[] { Tok.Q(schema), Tok.O(".") });
                try { Exec(Lexer.Render(it)); } catch (SqliteException) { }
            }
            Exec("RELEASE rebuild");
        }
        catch
        {
            Exec("ROLLBACK TO rebuild");
            Exec("RELEASE rebuild");
            throw;
        }
        finally
        {
            if (fkOff) Exec("PRAGMA foreign_keys=ON");
        }
    }
}
