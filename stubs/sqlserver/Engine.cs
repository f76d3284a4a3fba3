// Stands in for Microsoft SQL Server: the databases (one SQLite file each) and a client session
// that runs T-SQL batches statement by statement on SQLite.
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using SQLitePCL;

namespace SqlServerStub;

class SqlError : Exception
{
    public readonly int Number;
    public SqlError(int number, string message) : base(message) { Number = number; }
}

class ColInfo
{
    public string Name;
    public SqlType Type;
    public bool NotNull, Identity;
}

/// <summary>The databases: master.db and NAME.db in the data folder, plus files attached with FOR ATTACH.</summary>
class Server
{
    public readonly string Dir;
    readonly Dictionary<string, string> attached = new(StringComparer.OrdinalIgnoreCase);
    string MasterPath => Path.Combine(Dir, "master.db");

    public Server(string dir)
    {
        Dir = dir;
        Directory.CreateDirectory(dir);
        foreach (var r in Master("CREATE TABLE IF NOT EXISTS __databases(name TEXT PRIMARY KEY COLLATE NOCASE, path TEXT); SELECT name, path FROM __databases"))
            attached[(string)r[0]] = (string)r[1];
    }

    List<object[]> Master(string sql, params object[] args)
    {
        using var cn = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = MasterPath, Pooling = false }.ToString());
        cn.Open();
        using var cmd = cn.CreateCommand();
        cmd.CommandText = sql;
        for (int i = 0; i < args.Length; i++) cmd.Parameters.AddWithValue("@p" + i, args[i]);
        var rows = new List<object[]>();
        using var r = cmd.ExecuteReader();
        while (r.Read()) { var o = new object[r.FieldCount]; r.GetValues(o); rows.Add(o); }
        return rows;
    }

    public IEnumerable<(string Name, string Path)> All()
    {
        lock (this)
        {
            var l = new List<(string, string)> { ("master", MasterPath) };
            foreach (var f in Directory.GetFiles(Dir, "*.db").OrderBy(f => f))
                if (Path.GetFileNameWithoutExtension(f) is var n && n != "master" && !attached.ContainsKey(n)) l.Add((n, f));
            l.AddRange(attached.Select(a => (a.Key, a.Value)));
            return l;
        }
    }

    public string PathOf(string db) => All().FirstOrDefault(d => d.Name.Equals(db, StringComparison.OrdinalIgnoreCase)).Path;
    public bool Exists(string db) => PathOf(db) != null;
    public string Canonical(string db) => All().FirstOrDefault(d => d.Name.Equals(db, StringComparison.OrdinalIgnoreCase)).Name ?? db;

    public void Create(string name)
    {
        lock (this)
        {
            using var cn = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = Path.Combine(Dir, name + ".db"), Pooling = false }.ToString());
            cn.Open();
            using var cmd = cn.CreateCommand();
            cmd.CommandText = "PRAGMA user_version = 1";
            cmd.ExecuteNonQuery();
        }
    }

    public void Attach(string name, string path)
    {
        lock (this) { Master("INSERT OR REPLACE INTO __databases VALUES (@p0, @p1)", name, path); attached[name] = path; }
    }

    public void Drop(string name)
    {
        lock (this)
        {
            var path = PathOf(name);
            Master("DELETE FROM __databases WHERE name = @p0", name);
            attached.Remove(name);
            File.Delete(path);
        }
    }

    /// <summary>A file named by a client (Windows path, any case) on this machine.</summary>
    public string MapPath(string file)
    {
        var p = file.Replace('\\', '/');
        if (Regex.IsMatch(p, "^[A-Za-z]:")) p = p[2..];
        if (File.Exists(p)) return Path.GetFullPath(p);
        string cur = "/";
        foreach (var part in p.Split('/', StringSplitOptions.RemoveEmptyEntries))
        {
            cur = Directory.Exists(cur) ? Directory.EnumerateFileSystemEntries(cur).FirstOrDefault(e => Path.GetFileName(e).Equals(part, StringComparison.OrdinalIgnoreCase)) : null;
            if (cur == null) break;
        }
        if (cur != null && File.Exists(cur)) return cur;
        var local = Path.Combine(Dir, Path.GetFileName(p));
        return File.Exists(local) ? local : null;
    }
}

/// <summary>One login: current database, variables, transaction, and the statement interpreter.</summary>
class Session : IDisposable
{
    readonly Server srv;
    readonly string loginDb;
    public string Db;
    TokenWriter W;
    SqliteConnection cn;
    sqlite3 H;
    Dictionary<string, Param> Vars = new(StringComparer.OrdinalIgnoreCase);
    readonly Dictionary<string, string> attachedDbs = new(StringComparer.OrdinalIgnoreCase);
    readonly Dictionary<string, List<ColInfo>> cat = new(StringComparer.OrdinalIgnoreCase);
    object identity;
    long rowCount;
    bool fmtOnly, rpc;
    int depth;
    public int DateFirst = 7;
    public bool InTran => H != null && raw.sqlite3_get_autocommit(H) == 0;
    int DoneTok => depth > 0 || rpc ? 0xFF : 0xFD;

    public Session(Server s, string db, TokenWriter w) { srv = s; loginDb = db; W = w; Open(db); }

    public void Dispose() => cn?.Dispose();

    void Open(string db)
    {
        cn?.Dispose();
        cn = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = srv.PathOf(db), Pooling = false }.ToString());
        cn.Open();
        Functions.Register(cn, this);
        H = cn.Handle;
        raw.sqlite3_busy_timeout(H, 30000);
        Run("PRAGMA trusted_schema = ON", out _, out _);
        attachedDbs.Clear();
        cat.Clear();
        Db = srv.Canonical(db);
    }

    /// <summary>What sp_reset_connection does when a pooled connection is reused.</summary>
    public void Reset()
    {
        if (InTran) Run("ROLLBACK", out _, out _);
        if (!Db.Equals(loginDb, StringComparison.OrdinalIgnoreCase)) Open(loginDb);
        DateFirst = 7; fmtOnly = false; identity = null;
    }

    public Param Var(string name) => Vars.TryGetValue(name, out var p) ? p : null;

    // ---- batches ----

    public void Batch(string text, Dictionary<string, Param> ps, TokenWriter w)
    {
        W = w; rpc = ps != null; depth = 0;
        Vars = new Dictionary<string, Param>(ps ?? new(), StringComparer.OrdinalIgnoreCase);
        int status = 0;
        if (Environment.GetEnvironmentVariable("SQLSTUB_TRACE") != null) Console.Error.WriteLine($"[{Db}] {text}");
        // Any error ends the whole batch here; in SQL Server many errors, such as a constraint
        // violation, end only the failing statement and the batch goes on.
        try { RunText(text, false); }
        catch (Exception e)
        {
            W.Error(e is SqlError se ? se.Number : 50000, e.Message);
            status = 2;
        }
        // The RPC return status sent here is always 0; in SQL Server it carries the value of the
        // procedure's RETURN.
        if (rpc) { W.ReturnStatus(0); W.Done(0xFE, status, 0, 0); }
        else W.Done(0xFD, status, 0, 0);
    }

    /// <summary>Runs a script (with GO separators) given on the command line; errors are reported and the next batch runs.</summary>
    public void Script(string text)
    {
        try { RunText(text, true); } catch (Exception e) { Console.Error.WriteLine(e.Message); }
    }

    void RunText(string text, bool keepGoing)
    {
        var frag = (TSqlScript)new TSql160Parser(true).Parse(new StringReader(text), out var errs);
        if (errs.Count > 0) throw new SqlError(102, errs[0].Message + (keepGoing ? $" (line {errs[0].Line})" : ""));
        foreach (var b in frag.Batches)
            try
            {
                foreach (var st in b.Statements) if (!Exec(st)) break;
            }
            catch (Exception e) when (keepGoing) { Console.Error.WriteLine($"{e.Message} (line {b.StartLine})"); }
    }

    /// <summary>What sys.sp_columns_managed answers; SqlConnection.GetSchema("Columns") calls it.</summary>
    const string ColumnsQuery = @"SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, ORDINAL_POSITION, COLUMN_DEFAULT, IS_NULLABLE, DATA_TYPE,
  CHARACTER_MAXIMUM_LENGTH, CHARACTER_OCTET_LENGTH, NUMERIC_PRECISION, NUMERIC_PRECISION_RADIX, NUMERIC_SCALE, DATETIME_PRECISION,
  CHARACTER_SET_CATALOG, CHARACTER_SET_SCHEMA, CHARACTER_SET_NAME, COLLATION_CATALOG, CAST(0 AS bit) AS IS_SPARSE, CAST(0 AS bit) AS IS_COLUMN_SET,
  CAST(0 AS bit) AS IS_FILESTREAM
FROM INFORMATION_SCHEMA.COLUMNS
WHERE (@Catalog IS NULL OR TABLE_CATALOG = @Catalog) AND (@Owner IS NULL OR TABLE_SCHEMA = @Owner)
  AND (@Table IS NULL OR TABLE_NAME = @Table) AND (@Column IS NULL OR COLUMN_NAME = @Column)
ORDER BY TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, ORDINAL_POSITION";

    // ---- statements ----

    bool Exec(TSqlStatement st)
    {
        switch (st)
        {
            case SelectStatement s: Select(s); break;
            case InsertStatement i: Dml(Insert(i, out var ident), 0xC3, ident); break;
            case UpdateStatement u: Dml(Update(u.UpdateSpecification), 0xC5, false); break;
            case DeleteStatement d: Dml(Delete(d.DeleteSpecification), 0xC4, false); break;
            case IfStatement f:
                if (Truth(f.Predicate)) return Exec(f.ThenStatement);
                if (f.ElseStatement != null) return Exec(f.ElseStatement);
                break;
            case BeginEndBlockStatement b:
                foreach (var x in b.StatementList.Statements) if (!Exec(x)) return false;
                break;
            case DeclareVariableStatement dv:
                foreach (var e in dv.Declarations)
                {
                    var t = SqlType.FromRef(e.DataType, 1);
                    Vars[e.VariableName.Value] = new Param(t, e.Value == null ? null : Coerce(Scalar(e.Value), t));
                }
                break;
            case SetVariableStatement sv:
                {
                    var p = Var(sv.Variable.Name) ?? throw new SqlError(137, $"Must declare the scalar variable \"{sv.Variable.Name}\".");
                    p.Value = Coerce(Scalar(sv.Expression), p.Type);
                    break;
                }
            case ExecuteStatement ex: Execute(ex.ExecuteSpecification); break;
            case UseStatement u: Use(u.DatabaseName.Value); break;
            case CreateDatabaseStatement cd: CreateDatabase(cd); break;
            case DropDatabaseStatement dd:
                foreach (var n in dd.Databases)
                {
                    if (!srv.Exists(n.Value)) { if (dd.IsIfExists) continue; throw new SqlError(3701, $"Cannot drop the database '{n.Value}', because it does not exist or you do not have permission."); }
                    if (Db.Equals(n.Value, StringComparison.OrdinalIgnoreCase)) throw new SqlError(3702, $"Cannot drop database \"{n.Value}\" because it is currently in use.");
                    if (attachedDbs.Remove(n.Value)) Run($"DETACH DATABASE {Tx.Q(n.Value)}", out _, out _);
                    srv.Drop(n.Value);
                }
                break;
            // ALTER DATABASE, ALTER AUTHORIZATION, PRINT and SET TRANSACTION ISOLATION LEVEL are
            // accepted and do nothing here; SQL Server applies the change, changes the isolation
            // level, or sends PRINT's message to the client.
            case AlterDatabaseStatement or AlterAuthorizationStatement or PrintStatement or SetTransactionIsolationLevelStatement: break;
            case CreateTableStatement ct: CreateTable(ct); break;
            case AlterTableAddTableElementStatement at: AlterTableAdd(at); break;
            case CreateIndexStatement ci:
                {
                    var tx = new Tx(this, ci);
                    var r = tx.Resolve(ci.OnName);
                    string cols = string.Join(", ", ci.Columns.Select(c => Tx.Q(c.Column.MultiPartIdentifier.Identifiers[^1].Value)));
                    // IF NOT EXISTS makes a second CREATE INDEX with the same name do nothing,
                    // where SQL Server raises an error.
                    Ddl($"CREATE {(ci.Unique ? "UNIQUE " : "")}INDEX IF NOT EXISTS {Tx.Format(r with { Table = ci.Name.Value })} ON {Tx.Q(r.Table)} ({cols})");
                    break;
                }
            case CreateViewStatement cv:
                {
                    var tx = new Tx(this, cv) { Root = cv.SelectStatement.QueryExpression as QuerySpecification };
                    var r = tx.Resolve(cv.SchemaObjectName);
                    Ddl($"CREATE VIEW {Tx.Format(r)} AS {tx.Expr(cv.SelectStatement)}");
                    // SQLite declares no type for a view's computed columns (CAST, CASE, ...): keep the T-SQL ones.
                    Run($"CREATE TABLE IF NOT EXISTS {Tx.Q(r.Schema)}.__viewcols(name TEXT COLLATE NOCASE, ord INTEGER, decl TEXT)", out _, out _);
                    Run($"DELETE FROM {Tx.Q(r.Schema)}.__viewcols WHERE name = @n", out _, out _, new() { ["@n"] = r.Table });
                    if (tx.RootTypes != null && !tx.RootStars.Any(x => x))
                        for (int i = 0; i < tx.RootTypes.Count; i++)
                            if (tx.RootTypes[i] != null)
                                Run($"INSERT INTO {Tx.Q(r.Schema)}.__viewcols VALUES (@n, @o, @d)", out _, out _, new() { ["@n"] = r.Table, ["@o"] = (long)i, ["@d"] = tx.RootTypes[i].ToDecl() });
                    break;
                }
            case CreateTriggerStatement tr: CreateTrigger(tr); break;
            case ProcedureStatementBody pb: StoreProc(pb); break;
            case DropObjectsStatement drop:
                foreach (var o in drop.Objects)
                {
                    var r = new Tx(this, o).Resolve(o);
                    string kind = drop switch { DropViewStatement => "VIEW", DropTriggerStatement => "TRIGGER", _ => "TABLE" };
                    if (drop is DropProcedureStatement) Run($"DELETE FROM {Tx.Q(r.Schema)}.__procs WHERE name = @n", out _, out _, new() { ["@n"] = r.Table });
                    else Ddl($"DROP {kind} {(drop.IsIfExists ? "IF EXISTS " : "")}{Tx.Format(r)}");
                }
                break;
            // TRUNCATE TABLE is a plain DELETE here, so the identity counter kept in
            // sqlite_sequence is not reset; SQL Server resets the identity to its seed.
            case TruncateTableStatement tt: Ddl("DELETE FROM " + Tx.Format(new Tx(this, tt).Resolve(tt.TableName))); break;
            case PredicateSetStatement ps:
                if ((ps.Options & SetOptions.FmtOnly) != 0) fmtOnly = ps.IsOn;
                break;
            case SetCommandStatement sc:
                foreach (var c in sc.Commands)
                    if (c is GeneralSetCommand g && g.CommandType == GeneralSetCommandType.DateFirst) DateFirst = Convert.ToInt32(Conv.Num(Scalar(g.Parameter)));
                break;
            case BeginTransactionStatement: BeginTran(); break;
            case CommitTransactionStatement: CommitTran(); break;
            case RollbackTransactionStatement: RollbackTran(); break;
            // RETURN ends the current statement list and any value it gives is dropped, unlike SQL
            // Server, where RETURN n sets the procedure's return status.
            case ReturnStatement: return false;
            default: throw new SqlError(40000, $"The SQL Server stand-in does not run {st.GetType().Name} statements.");
        }
        return true;
    }

    static string Text(TSqlFragment f) => string.Concat(Enumerable.Range(f.FirstTokenIndex, f.LastTokenIndex - f.FirstTokenIndex + 1).Select(i => f.ScriptTokenStream[i].Text));

    static object Coerce(object v, SqlType t)
    {
        if (t?.IsString == true && !Conv.IsNull(v) && v is not string) v = Conv.Text(v);
        return Conv.ToDb(v, t);
    }

    bool Truth(BooleanExpression p)
    {
        var tx = new Tx(this, p);
        var rows = Run($"SELECT CASE WHEN {tx.Expr(p)} THEN 1 ELSE 0 END", out _, out _);
        return rows.Count > 0 && Convert.ToInt64(rows[0][0]) == 1;
    }

    object Scalar(ScalarExpression e)
    {
        var rows = Run("SELECT " + new Tx(this, e).Expr(e), out _, out _);
        return rows.Count > 0 ? rows[0][0] : null;
    }

    void Select(SelectStatement s)
    {
        if (s.Into != null) throw new SqlError(40000, "SELECT INTO is not run by the SQL Server stand-in.");
        var q = s.QueryExpression as QuerySpecification;
        var tx = new Tx(this, s) { Root = q };
        string sql = tx.Expr(s);
        var rows = Run(sql, out var names, out var decls);
        if (q != null && q.SelectElements.Any(e => e is SelectSetVariable))
        {
            rowCount = rows.Count;
            if (rows.Count == 0) return;
            int i = 0;
            foreach (SelectSetVariable v in q.SelectElements)
            {
                var p = Var(v.Variable.Name) ?? throw new SqlError(137, $"Must declare the scalar variable \"{v.Variable.Name}\".");
                p.Value = Coerce(rows[^1][i++], p.Type);
            }
            return;
        }
        int n = names.Length;
        var st = new SqlType[n];
        if (tx.RootTypes != null)
        {
            int stars = tx.RootStars.Count(x => x), per = stars > 0 ? (n - (tx.RootTypes.Count - stars)) / stars : 0, k = 0;
            for (int e = 0; e < tx.RootTypes.Count && k < n; e++)
                if (!tx.RootStars[e]) st[k++] = tx.RootTypes[e];
                else if (tx.RootStarTypes[e] is { } sts && sts.Count == per) foreach (var x in sts) st[k++] = x;
                else k += per;
        }
        var cols = new List<Column>();
        for (int i = 0; i < n; i++)
        {
            var t = st[i] ?? SqlType.FromDecl(decls[i]) ?? Conv.Infer(rows.Select(r => r[i]));
            if (t.IsString && t.Len > 0 && rows.Any(r => r[i] is string v && v.Length > t.Len)) t = new SqlType(t.Name, -1);
            cols.Add(new Column { Name = names[i], Type = t, Identity = decls[i] == "INTEGER" });
            foreach (var r in rows) r[i] = Conv.Out(r[i], t);
        }
        // With SET FMTONLY ON the query still runs and only its rows are discarded; SQL Server
        // sends the column metadata without running the query.
        if (fmtOnly) rows.Clear();
        W.ColMetadata(cols);
        foreach (var r in rows) W.Row(cols, r);
        W.Done(DoneTok, 0x11, 0xC1, rows.Count);
        rowCount = rows.Count;
    }

    void Dml(string sql, int cmd, bool ident)
    {
        if (fmtOnly) return;
        Run(sql, out _, out _);
        rowCount = raw.sqlite3_changes(H);
        if (ident && rowCount > 0) identity = raw.sqlite3_last_insert_rowid(H);
        W.Done(DoneTok, 0x11, cmd, rowCount);
    }

    static string Wrap(string e, ColInfo c) => c?.Type.IsDate == true ? $"tsql_dt({e}, {(c.Type.Kind == 'D' ? 0 : 1)})" : e;
    // A number stored in a character column takes SQL Server's text (71, not SQLite's 71.0).
    static string Store(string e, ColInfo c) => c?.Type.IsString == true ? $"tsql_text({e})" : Wrap(e, c);

    string Insert(InsertStatement i, out bool ident)
    {
        var spec = i.InsertSpecification;
        var tx = NewTx(i);
        var r = tx.Resolve(((NamedTableReference)spec.Target).SchemaObject);
        var cols = Columns(r.Schema, r.Table);
        if (cols.Count == 0) throw new SqlError(208, $"Invalid object name '{r.Table}'.");
        ident = cols.Any(c => c.Identity);
        var names = spec.Columns.Count > 0 ? spec.Columns.Select(c => c.MultiPartIdentifier.Identifiers[^1].Value).ToList()
                                           : cols.Where(c => !c.Identity).Select(c => c.Name).ToList();
        var target = cols.Select(c => c).ToList();
        ColInfo Col(int k) => k < names.Count ? target.FirstOrDefault(c => c.Name.Equals(names[k], StringComparison.OrdinalIgnoreCase)) : null;
        tx.PushScope(r with { Alias = r.Table });
        // SQLite numbers AUTOINCREMENT rows from 1; an IDENTITY seeded at 0 or below keeps seq < 0 and gets explicit values.
        var id = cols.FirstOrDefault(c => c.Identity);
        long seq = 0;
        if (id != null && !names.Contains(id.Name, StringComparer.OrdinalIgnoreCase) && spec.InsertSource is ValuesInsertSource { IsDefaultValues: false }
            && Run($"SELECT seq FROM {Tx.Q(r.Schema)}.sqlite_sequence WHERE name = @t", out _, out _, new() { ["@t"] = r.Table }) is { Count: > 0 } sq && Convert.ToInt64(sq[0][0]) < 0)
            seq = Convert.ToInt64(sq[0][0]);
        string Id(int row) => seq < 0 ? (seq + 1 + row) + ", " : "";
        if (seq < 0) names.Insert(0, id.Name);
        int skip = seq < 0 ? 1 : 0;
        string src = spec.InsertSource switch
        {
            ValuesInsertSource v when v.IsDefaultValues => "DEFAULT VALUES",
            ValuesInsertSource v => "VALUES " + string.Join(", ", v.RowValues.Select((row, n) => "(" + Id(n) + string.Join(", ", row.ColumnValues.Select((e, k) => Store(tx.Expr(e), Col(k + skip)))) + ")")),
            SelectInsertSource s => tx.Expr(s.Select),
            _ => throw new SqlError(40000, "INSERT ... EXEC is not run by the SQL Server stand-in."),
        };
        return $"INSERT INTO {Tx.Format(r)} " + (src == "DEFAULT VALUES" ? src : $"({string.Join(", ", names.Select(Tx.Q))}) {src}");
    }

    string Update(UpdateSpecification spec)
    {
        var tx = NewTx(spec);
        var target = ((NamedTableReference)spec.Target).SchemaObject;
        var r = tx.Resolve(target);
        var from = new List<TRef>();
        if (spec.FromClause != null) foreach (var t in spec.FromClause.TableReferences) tx.Collect(t, from);
        var aliased = from.FirstOrDefault(f => target.SchemaIdentifier == null && r.Table.Equals(f.Alias, StringComparison.OrdinalIgnoreCase) && f.Table != null);
        if (aliased != null) r = aliased with { Alias = r.Table };
        tx.PushScope(from.Prepend(r with { Alias = r.Alias ?? r.Table }).ToArray());
        var cols = Columns(r.Schema, r.Table);
        var sets = new List<string>();
        foreach (var sc in spec.SetClauses)
        {
            if (sc is not AssignmentSetClause a || a.Column == null) throw new SqlError(40000, "Assigning variables in UPDATE is not run by the SQL Server stand-in.");
            string c = a.Column.MultiPartIdentifier.Identifiers[^1].Value;
            sets.Add(Tx.Q(c) + " = " + Store(tx.Expr(a.NewValue), cols.FirstOrDefault(x => x.Name.Equals(c, StringComparison.OrdinalIgnoreCase))));
        }
        string sql = $"UPDATE {Tx.Format(r)}{(aliased != null ? " AS " + Tx.Q(aliased.Alias) : "")} SET {string.Join(", ", sets)}";
        if (spec.FromClause != null)
        {
            // SQLite's UPDATE ... FROM must not list the target again: the other tables are joined and their ON conditions kept in WHERE.
            var others = new List<string>();
            var conds = new List<string>();
            void Walk(TableReference t)
            {
                if (t is QualifiedJoin j) { Walk(j.FirstTableReference); Walk(j.SecondTableReference); conds.Add(tx.Expr(j.SearchCondition)); }
                else if (t is JoinParenthesisTableReference p) Walk(p.Join);
                else if (t is NamedTableReference n && n == (aliased != null ? FindAlias(spec.FromClause, aliased.Alias) : null)) { }
                else if (t is NamedTableReference n2 && n2.Alias == null && aliased == null && tx.Resolve(n2.SchemaObject).Table.Equals(r.Table, StringComparison.OrdinalIgnoreCase)) { }
                else others.Add(tx.Expr(t));
            }
            foreach (var t in spec.FromClause.TableReferences) Walk(t);
            if (others.Count > 0) sql += " FROM " + string.Join(", ", others);
            if (spec.WhereClause != null) conds.Add(tx.Expr(spec.WhereClause.SearchCondition));
            if (conds.Count > 0) sql += " WHERE " + string.Join(" AND ", conds.Select(c => "(" + c + ")"));
        }
        else if (spec.WhereClause != null) sql += " " + tx.Expr(spec.WhereClause);
        return sql;
    }

    static NamedTableReference FindAlias(FromClause f, string alias)
    {
        NamedTableReference Find(TableReference t) => t switch
        {
            NamedTableReference n when n.Alias?.Value.Equals(alias, StringComparison.OrdinalIgnoreCase) == true => n,
            JoinTableReference j => Find(j.FirstTableReference) ?? Find(j.SecondTableReference),
            JoinParenthesisTableReference p => Find(p.Join),
            _ => null,
        };
        return f.TableReferences.Select(Find).FirstOrDefault(n => n != null);
    }

    string Delete(DeleteSpecification spec)
    {
        var tx = NewTx(spec);
        var r = tx.Resolve(((NamedTableReference)spec.Target).SchemaObject);
        tx.PushScope(r with { Alias = r.Table });
        return $"DELETE FROM {Tx.Format(r)}" + (spec.WhereClause != null ? " " + tx.Expr(spec.WhereClause) : "");
    }

    // ---- procedures ----

    void StoreProc(ProcedureStatementBody pb)
    {
        var r = new Tx(this, pb).Resolve(pb.ProcedureReference.Name);
        Run($"CREATE TABLE IF NOT EXISTS {Tx.Q(r.Schema)}.__procs(name TEXT PRIMARY KEY COLLATE NOCASE, text TEXT)", out _, out _);
        Run($"INSERT OR REPLACE INTO {Tx.Q(r.Schema)}.__procs VALUES (@n, @t)", out _, out _, new() { ["@n"] = r.Table, ["@t"] = Text(pb) });
    }

    void Execute(ExecuteSpecification spec)
    {
        if (spec.ExecutableEntity is ExecutableStringList sl)
        {
            string text = string.Concat(sl.Strings.Select(s => s is StringLiteral l ? l.Value : Conv.Text(Scalar(s))));
            // The string runs with the caller's variables still visible; in SQL Server, EXEC of a
            // string runs in its own scope and cannot see them.
            depth++;
            try { RunText(text, false); } finally { depth--; }
            return;
        }
        var pr = (ExecutableProcedureReference)spec.ExecutableEntity;
        var son = pr.ProcedureReference.ProcedureReference.Name;
        string name = son.BaseIdentifier.Value;
        var args = pr.Parameters;
        // xp_create_subdir does nothing here; in SQL Server it creates the named folder.
        if (name.Equals("xp_create_subdir", StringComparison.OrdinalIgnoreCase)) return;
        if (name.Equals("sp_columns_managed", StringComparison.OrdinalIgnoreCase))
        {
            var ps = new Dictionary<string, Param>(StringComparer.OrdinalIgnoreCase);
            string[] names = { "@Catalog", "@Owner", "@Table", "@Column" };
            for (int i = 0; i < names.Length; i++) ps[names[i]] = new Param(new SqlType("nvarchar", 128), i < args.Count ? Scalar(args[i].ParameterValue) : null);
            RunNested(ColumnsQuery, ps, null);
            return;
        }
        if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            var ps = new Dictionary<string, Param>(StringComparer.OrdinalIgnoreCase);
            // The parameter definition string is not read: each type comes from its value's
            // expression, and OUTPUT parameters are not written back, unlike SQL Server.
            foreach (var a in args.Skip(2)) ps[a.Variable.Name] = new Param(new Tx(this, a).TypeOf(a.ParameterValue), Scalar(a.ParameterValue));
            RunNested(Conv.Text(Scalar(args[0].ParameterValue)), ps, null);
            return;
        }
        var tx = new Tx(this, son);
        var r = tx.Resolve(son);
        var rows = new List<object[]>();
        try { rows = Run($"SELECT text FROM {Tx.Q(r.Schema)}.__procs WHERE name = @n", out _, out _, new() { ["@n"] = name }); } catch (SqlError) { }
        if (rows.Count == 0) throw new SqlError(2812, $"Could not find stored procedure '{name}'.");
        var body = (ProcedureStatementBody)((TSqlScript)new TSql160Parser(true).Parse(new StringReader((string)rows[0][0]), out _)).Batches[0].Statements[0];
        var vars = new Dictionary<string, Param>(StringComparer.OrdinalIgnoreCase);
        for (int i = 0; i < body.Parameters.Count; i++)
        {
            var p = body.Parameters[i];
            var t = SqlType.FromRef(p.DataType, 1);
            var a = args.FirstOrDefault(x => x.Variable?.Name.Equals(p.VariableName.Value, StringComparison.OrdinalIgnoreCase) == true) ?? (i < args.Count && args[i].Variable == null ? args[i] : null);
            vars[p.VariableName.Value] = new Param(t, Coerce(a != null ? Scalar(a.ParameterValue) : p.Value != null ? Scalar(p.Value) : null, t));
        }
        // Parameters are passed in only: OUTPUT parameters are not copied back to the caller's
        // variables, as SQL Server does.
        RunNested(null, vars, body.StatementList.Statements);
    }

    void RunNested(string text, Dictionary<string, Param> vars, IList<TSqlStatement> statements)
    {
        var saved = Vars;
        Vars = vars;
        depth++;
        try
        {
            if (text != null) RunText(text, false);
            else foreach (var s in statements) if (!Exec(s)) break;
        }
        finally { depth--; Vars = saved; }
    }

    // ---- databases ----

    void Use(string db)
    {
        if (!srv.Exists(db)) throw new SqlError(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.");
        string old = Db;
        if (!db.Equals(Db, StringComparison.OrdinalIgnoreCase)) Open(db);
        W.EnvChange(1, Db, old);
    }

    void CreateDatabase(CreateDatabaseStatement cd)
    {
        string name = cd.DatabaseName.Value;
        if (srv.Exists(name)) throw new SqlError(1801, $"Database '{name}' already exists. Choose a different database name.");
        // Without FOR ATTACH the file specifications are ignored and the database becomes NAME.db
        // in the data folder; SQL Server places its files where FILENAME says.
        if (cd.AttachMode is AttachMode.Attach or AttachMode.AttachRebuildLog or AttachMode.AttachForceRebuildLog)
        {
            // Only the first FILENAME given is used; SQL Server attaches every file listed.
            var file = cd.FileGroups.SelectMany(g => g.FileDeclarations).SelectMany(f => f.Options).OfType<FileNameFileDeclarationOption>().First().OSFileName.Value;
            var path = srv.MapPath(file) ?? throw new SqlError(5120, $"Unable to open the physical file \"{file}\". Operating system error 2: \"2(The system cannot find the file specified.)\".");
            srv.Attach(name, path);
        }
        else srv.Create(name);
    }

    /// <summary>The SQLite schema name for a database named in a three-part name (attached on first use).</summary>
    public string SchemaOf(string db)
    {
        if (db == null || db.Equals(Db, StringComparison.OrdinalIgnoreCase)) return "main";
        if (db.Equals("tempdb", StringComparison.OrdinalIgnoreCase)) return "temp";
        if (attachedDbs.TryGetValue(db, out var s)) return s;
        var path = srv.PathOf(db) ?? throw new SqlError(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.");
        s = srv.Canonical(db);
        Run($"ATTACH DATABASE @p AS {Tx.Q(s)}", out _, out _, new() { ["@p"] = path });
        attachedDbs[db] = s;
        return s;
    }

    /// <summary>Fills the temp table that answers a catalog view (sys.databases, INFORMATION_SCHEMA.COLUMNS, ...).</summary>
    public void CatalogView(string view, string db)
    {
        string T(string cols) => $"CREATE TEMP TABLE IF NOT EXISTS {view}({cols})";
        const string N = "nvarchar(128) COLLATE TSQL";
        void Fill(IEnumerable<object[]> rows)
        {
            Run($"DELETE FROM temp.{view}", out _, out _);
            foreach (var r in rows)
            {
                var args = new Dictionary<string, object>();
                for (int i = 0; i < r.Length; i++) args["@p" + i] = r[i];
                Run($"INSERT INTO temp.{view} VALUES ({string.Join(", ", args.Keys)})", out _, out _, args);
            }
        }
        string schema = SchemaOf(db);
        string dbName = schema == "main" ? Db : schema;
        var tables = new List<(string name, string type)>();
        if (view is "is_columns" or "is_tables" or "sys_tables")
            foreach (var r in Run($"SELECT name, type FROM {Tx.Q(schema)}.sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' AND name NOT LIKE '\\_\\_%' ESCAPE '\\' ORDER BY name", out _, out _))
                tables.Add(((string)r[0], (string)r[1]));
        switch (view)
        {
            case "sys_databases":
                Run(T($"name {N}, database_id int, dbid int, filename nvarchar(260), state int, state_desc nvarchar(60), compatibility_level int, create_date datetime"), out _, out _);
                // database_id is the row's place in All(), so it can shift when a database is
                // created or dropped, and state and compatibility_level are fixed values; SQL
                // Server keeps each database's id and reports its actual state and level.
                Fill(srv.All().Select((d, i) => new object[] { d.Name, (long)i + 1, (long)i + 1, d.Path, 0L, "ONLINE", 100L, Conv.DateText(File.GetCreationTime(d.Path), true) }));
                break;
            case "sys_filegroups":
                Run(T($"name {N}, data_space_id int, is_default bit"), out _, out _);
                Fill(new[] { new object[] { "PRIMARY", 1L, 1L } });
                break;
            case "sys_tables":
                Run(T($"name {N}, object_id int, schema_id int, type char(2), type_desc nvarchar(60)"), out _, out _);
                Fill(tables.Where(t => t.type == "table").Select((t, i) => new object[] { t.name, (long)i + 1, 1L, "U", "USER_TABLE" }));
                break;
            case "is_tables":
                Run(T($"TABLE_CATALOG {N}, TABLE_SCHEMA {N}, TABLE_NAME {N}, TABLE_TYPE varchar(10)"), out _, out _);
                Fill(tables.Select(t => new object[] { dbName, "dbo", t.name, t.type == "view" ? "VIEW" : "BASE TABLE" }));
                break;
            case "is_columns":
                Run(T($"TABLE_CATALOG {N}, TABLE_SCHEMA {N}, TABLE_NAME {N}, COLUMN_NAME {N}, ORDINAL_POSITION int, COLUMN_DEFAULT nvarchar(4000), " +
                      $"IS_NULLABLE varchar(3), DATA_TYPE {N}, CHARACTER_MAXIMUM_LENGTH int, CHARACTER_OCTET_LENGTH int, NUMERIC_PRECISION tinyint, " +
                      $"NUMERIC_PRECISION_RADIX smallint, NUMERIC_SCALE int, DATETIME_PRECISION smallint, CHARACTER_SET_CATALOG {N}, " +
                      $"CHARACTER_SET_SCHEMA {N}, CHARACTER_SET_NAME {N}, COLLATION_CATALOG {N}, COLLATION_SCHEMA {N}, COLLATION_NAME {N}, " +
                      $"DOMAIN_CATALOG {N}, DOMAIN_SCHEMA {N}, DOMAIN_NAME {N}"), out _, out _);
                var rows = new List<object[]>();
                foreach (var (t, _) in tables)
                {
                    var cols = Columns(schema, t);
                    for (int i = 0; i < cols.Count; i++)
                    {
                        var c = cols[i].Type;
                        object len = c.IsString || c.Kind == 'x' ? (object)(long)c.Len : null;
                        object octets = len == null ? null : c.Len < 0 ? -1L : (long)c.Len * (c.Name.StartsWith('n') ? 2 : 1);
                        object prec = c.Kind switch { 'i' => (long)(c.IntSize switch { 8 => 19, 2 => 5, 1 => 3, _ => 10 }), 'n' => (long)c.Prec, 'f' => 53L, _ => null };
                        // COLUMN_DEFAULT is always null and TABLE_SCHEMA always dbo here, while
                        // SQL Server reports the default's text and the column's schema.
                        rows.Add(new object[] { dbName, "dbo", t, cols[i].Name, (long)i + 1, null, cols[i].NotNull ? "NO" : "YES", c.Name, len, octets, prec,
                            prec == null ? null : c.Kind == 'f' ? 2L : 10L, c.Kind switch { 'i' => 0L, 'n' => (long)c.Scale, _ => null },
                            c.IsDate ? (c.Kind == 'd' ? 3L : 0L) : null, null, null, c.IsString ? "iso_1" : null, null, null,
                            c.IsString ? "SQL_Latin1_General_CP1_CI_AS" : null, null, null, null });
                    }
                }
                Fill(rows);
                break;
        }
    }

    // ---- tables ----

    public List<ColInfo> Columns(string schema, string table)
    {
        string key = schema + "." + table;
        if (cat.TryGetValue(key, out var l)) return l;
        var info = Run($"PRAGMA {Tx.Q(schema ?? "main")}.table_info({Tx.Q(table)})", out _, out _);
        l = info
            .Select(r => new ColInfo
            {
                Name = (string)r[1],
                Type = SqlType.FromDecl(r[2] as string) ?? new SqlType("nvarchar", -1),
                NotNull = Convert.ToInt64(r[3]) != 0,
                Identity = "INTEGER".Equals(r[2] as string, StringComparison.OrdinalIgnoreCase) && Convert.ToInt64(r[5]) > 0,
            }).ToList();
        if (info.Any(r => string.IsNullOrEmpty(r[2] as string)))
            try
            {
                foreach (var r in Run($"SELECT ord, decl FROM {Tx.Q(schema ?? "main")}.__viewcols WHERE name = @n", out _, out _, new() { ["@n"] = table }))
                    if (Convert.ToInt32(r[0]) < l.Count && string.IsNullOrEmpty(info[Convert.ToInt32(r[0])][2] as string)) l[Convert.ToInt32(r[0])].Type = SqlType.FromDecl((string)r[1]);
            }
            catch (SqlError) { }
        if (l.Count > 0) cat[key] = l;
        return l;
    }

    void Ddl(string sql)
    {
        Run(sql, out _, out _);
        cat.Clear();
    }

    string ColumnSql(Tx tx, ColumnDefinition c, bool identity)
    {
        var t = SqlType.FromRef(c.DataType, 1) ?? new SqlType("nvarchar", -1);
        if (identity) return Tx.Q(c.ColumnIdentifier.Value) + " INTEGER PRIMARY KEY AUTOINCREMENT";
        string s = Tx.Q(c.ColumnIdentifier.Value) + " " + t.ToDecl() + (t.IsString ? " COLLATE TSQL" : "");
        if (c.Constraints.OfType<NullableConstraintDefinition>().Any(n => !n.Nullable)) s += " NOT NULL";
        if (c.DefaultConstraint != null) s += $" DEFAULT ({Wrap(tx.Expr(c.DefaultConstraint.Expression), new ColInfo { Type = t })})";
        return s;
    }

    void CreateTable(CreateTableStatement ct)
    {
        var tx = new Tx(this, ct);
        var r = tx.Resolve(ct.SchemaObjectName);
        if (Columns(r.Schema, r.Table).Count > 0) throw new SqlError(2714, $"There is already an object named '{r.Table}' in the database.");
        var defs = ct.Definition.ColumnDefinitions;
        var ident = defs.FirstOrDefault(c => c.IdentityOptions != null);
        var lines = defs.Select(c => ColumnSql(tx, c, c == ident)).ToList();
        // Only PRIMARY KEY and UNIQUE constraints are carried into SQLite; CHECK and FOREIGN KEY
        // constraints are dropped, so they are not enforced as in SQL Server.
        var keys = defs.SelectMany(c => c.Constraints.OfType<UniqueConstraintDefinition>().Select(u => (u, u.Columns.Count > 0 ? null : c)))
            .Concat(ct.Definition.TableConstraints.OfType<UniqueConstraintDefinition>().Select(u => (u, (ColumnDefinition)null)));
        foreach (var (u, col) in keys)
        {
            var names = col != null ? new List<string> { col.ColumnIdentifier.Value } : u.Columns.Select(x => x.Column.MultiPartIdentifier.Identifiers[^1].Value).ToList();
            if (ident != null && names.Count == 1 && names[0].Equals(ident.ColumnIdentifier.Value, StringComparison.OrdinalIgnoreCase)) continue;
            lines.Add((u.IsPrimaryKey && ident == null ? "PRIMARY KEY (" : "UNIQUE (") + string.Join(", ", names.Select(Tx.Q)) + ")");
        }
        Ddl($"CREATE TABLE {Tx.Format(r)} (\n{string.Join(",\n", lines)}\n)");
        // Only the seed is read: the IDENTITY increment is ignored and values step by 1, whereas
        // SQL Server steps by the declared increment.
        var seed = ident?.IdentityOptions.IdentitySeed;
        if (seed != null && Conv.Num(Scalar(seed)) is object sv && Convert.ToInt64(sv) != 1)
            Run($"INSERT INTO {Tx.Q(r.Schema)}.sqlite_sequence(name, seq) VALUES (@n, @s)", out _, out _, new() { ["@n"] = r.Table, ["@s"] = Convert.ToInt64(sv) - 1 });
    }

    void AlterTableAdd(AlterTableAddTableElementStatement at)
    {
        var tx = new Tx(this, at);
        var r = tx.Resolve(at.SchemaObjectName);
        foreach (var c in at.Definition.ColumnDefinitions)
        {
            var sql = ColumnSql(tx, c, false);
            // Without a default, NOT NULL is dropped and the new column accepts nulls later; SQL
            // Server keeps NOT NULL and fails the ALTER if the table has rows.
            if (c.DefaultConstraint == null) sql = sql.Replace(" NOT NULL", "");
            Ddl($"ALTER TABLE {Tx.Format(r)} ADD COLUMN {sql}");
        }
        foreach (var k in at.Definition.TableConstraints)
            if (k is DefaultConstraintDefinition d)
            {
                var col = Columns(r.Schema, r.Table).FirstOrDefault(x => x.Name.Equals(d.Column.Value, StringComparison.OrdinalIgnoreCase))
                    ?? throw new SqlError(1752, $"Column '{d.Column.Value}' in table '{r.Table}' is invalid for creating a default constraint.");
                SetDefault(r, col.Name, Wrap(tx.Expr(d.Expression), col));
            }
            else if (k is UniqueConstraintDefinition u)
            {
                string cols = string.Join(", ", u.Columns.Select(x => Tx.Q(x.Column.MultiPartIdentifier.Identifiers[^1].Value)));
                string name = u.ConstraintIdentifier?.Value ?? r.Table + "_key";
                Ddl($"CREATE UNIQUE INDEX IF NOT EXISTS {Tx.Format(r with { Table = name })} ON {Tx.Q(r.Table)} ({cols})");
            }
    }

    /// <summary>ALTER TABLE ... ADD DEFAULT ... FOR col: SQLite cannot alter a column, so the stored CREATE TABLE text is edited.</summary>
    void SetDefault(TRef r, string col, string expr)
    {
        string s = Tx.Q(r.Schema);
        string sql = (string)Run($"SELECT sql FROM {s}.sqlite_master WHERE type = 'table' AND name = @t", out _, out _, new() { ["@t"] = r.Table })[0][0];
        int at = sql.IndexOf(Tx.Q(col) + " ", StringComparison.OrdinalIgnoreCase), depthP = 0;
        if (at < 0) return;
        int i = at;
        for (; i < sql.Length; i++)
        {
            char ch = sql[i];
            if (ch == '(') depthP++;
            else if (ch == ')') { if (depthP == 0) break; depthP--; }
            else if (ch == ',' && depthP == 0) break;
            else if (ch == '\'') i = sql.IndexOf('\'', i + 1);
        }
        sql = sql.Insert(i, $" DEFAULT ({expr})");
        long v = Convert.ToInt64(Run($"PRAGMA {s}.schema_version", out _, out _)[0][0]);
        Run($"PRAGMA {s}.writable_schema = ON", out _, out _);
        Run($"UPDATE {s}.sqlite_master SET sql = @q WHERE type = 'table' AND name = @t", out _, out _, new() { ["@q"] = sql, ["@t"] = r.Table });
        Run($"PRAGMA {s}.schema_version = {v + 1}", out _, out _);
        Run($"PRAGMA {s}.writable_schema = OFF", out _, out _);
        cat.Clear();
    }

    void CreateTrigger(CreateTriggerStatement tr)
    {
        var tx = new Tx(this, tr);
        var r = tx.Resolve(tr.TriggerObject.Name);
        tx.TriggerSchema = r.Schema; tx.TriggerTable = r.Table;
        var body = new List<string>();
        void Add(TSqlStatement s)
        {
            switch (s)
            {
                case BeginEndBlockStatement b: foreach (var x in b.StatementList.Statements) Add(x); break;
                case UpdateStatement u: body.Add(Update(u.UpdateSpecification) + ";"); break;
                case DeleteStatement d: body.Add(Delete(d.DeleteSpecification) + ";"); break;
                case InsertStatement i: body.Add(Insert(i, out _) + ";"); break;
                case PredicateSetStatement: break;
                default: throw new SqlError(40000, $"The SQL Server stand-in does not run {s.GetType().Name} in triggers.");
            }
        }
        // The trigger's statements are translated with a Tx that knows the trigger table, so inserted/deleted become NEW/OLD.
        var saved = triggerTx; triggerTx = tx;
        try { foreach (var s in tr.StatementList.Statements) Add(s); } finally { triggerTx = saved; }
        string when = tr.TriggerType == TriggerType.InsteadOf ? "INSTEAD OF" : "AFTER";
        foreach (var a in tr.TriggerActions)
        {
            string act = a.TriggerActionType.ToString().ToUpperInvariant();
            string name = tr.TriggerActions.Count > 1 ? tr.Name.BaseIdentifier.Value + "_" + act : tr.Name.BaseIdentifier.Value;
            // FOR EACH ROW runs the body once per changed row; SQL Server fires a trigger once per
            // statement, with all affected rows in inserted and deleted.
            Ddl($"CREATE TRIGGER {Tx.Format(r with { Table = name })} {when} {act} ON {Tx.Q(r.Table)} FOR EACH ROW BEGIN {string.Join(" ", body)} END");
        }
    }

    Tx triggerTx;

    /// <summary>A translator for a fragment; inside CREATE TRIGGER it shares the trigger's table.</summary>
    public Tx NewTx(TSqlFragment f) => triggerTx == null ? new Tx(this, f) : new Tx(this, f) { TriggerSchema = triggerTx.TriggerSchema, TriggerTable = triggerTx.TriggerTable };

    // ---- transactions ----

    public void BeginTran() { if (!InTran) Run("BEGIN", out _, out _); }
    public void CommitTran() { if (InTran) Run("COMMIT", out _, out _); }
    public void RollbackTran() { if (InTran) Run("ROLLBACK", out _, out _); }

    // ---- SQLite ----

    List<object[]> Run(string sql, out string[] names, out string[] decls, Dictionary<string, object> args = null)
    {
        if (raw.sqlite3_prepare_v2(H, sql, out sqlite3_stmt st) != raw.SQLITE_OK) throw Fail(sql);
        try
        {
            int pc = raw.sqlite3_bind_parameter_count(st);
            for (int i = 1; i <= pc; i++)
            {
                string pn = raw.sqlite3_bind_parameter_name(st, i).utf8_to_string();
                object v;
                if (args != null && args.TryGetValue(pn, out var a)) v = a;
                else if (pn == "@__identity") v = identity;
                else if (pn == "@__rowcount") v = rowCount;
                else if (Var(pn) is Param p) v = Conv.ToDb(p.Value, p.Type);
                else throw new SqlError(137, $"Must declare the scalar variable \"{pn}\".");
                switch (v)
                {
                    case null: raw.sqlite3_bind_null(st, i); break;
                    case long l: raw.sqlite3_bind_int64(st, i, l); break;
                    case double d: raw.sqlite3_bind_double(st, i, d); break;
                    case byte[] b: raw.sqlite3_bind_blob(st, i, b); break;
                    default: raw.sqlite3_bind_text(st, i, Conv.Text(v)); break;
                }
            }
            int n = raw.sqlite3_column_count(st);
            names = new string[n]; decls = new string[n];
            for (int i = 0; i < n; i++)
            {
                names[i] = raw.sqlite3_column_name(st, i).utf8_to_string();
                decls[i] = raw.sqlite3_column_decltype(st, i).utf8_to_string();
            }
            var rows = new List<object[]>();
            int rc;
            while ((rc = raw.sqlite3_step(st)) == raw.SQLITE_ROW)
            {
                var row = new object[n];
                for (int i = 0; i < n; i++)
                    row[i] = raw.sqlite3_column_type(st, i) switch
                    {
                        raw.SQLITE_INTEGER => raw.sqlite3_column_int64(st, i),
                        raw.SQLITE_FLOAT => raw.sqlite3_column_double(st, i),
                        raw.SQLITE_TEXT => raw.sqlite3_column_text(st, i).utf8_to_string(),
                        raw.SQLITE_BLOB => raw.sqlite3_column_blob(st, i).ToArray(),
                        _ => null,
                    };
                rows.Add(row);
            }
            if (rc != raw.SQLITE_DONE) throw Fail(sql);
            return rows;
        }
        finally { raw.sqlite3_finalize(st); }
    }

    Exception Fail(string sql)
    {
        string m = raw.sqlite3_errmsg(H).utf8_to_string();
        if (Environment.GetEnvironmentVariable("SQLSTUB_TRACE") != null) Console.Error.WriteLine($"SQLite: {m}\n  {sql}");
        Match x;
        if ((x = Regex.Match(m, @"^no such table: (?:\w+\.)?(.+)$")).Success) return new SqlError(208, $"Invalid object name '{x.Groups[1].Value}'.");
        if ((x = Regex.Match(m, @"^no such column: (.+)$")).Success) return new SqlError(207, $"Invalid column name '{x.Groups[1].Value.Split('.')[^1]}'.");
        // Every UNIQUE failure becomes error 2627 with a PRIMARY KEY message naming dbo; SQL
        // Server calls UNIQUE KEY constraints by that name and uses 2601 for unique indexes.
        if ((x = Regex.Match(m, @"^UNIQUE constraint failed: (\w+)\.")).Success)
            return new SqlError(2627, $"Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object 'dbo.{x.Groups[1].Value}'.");
        if ((x = Regex.Match(m, @"^NOT NULL constraint failed: (\w+)\.(\w+)")).Success)
            return new SqlError(515, $"Cannot insert the value NULL into column '{x.Groups[2].Value}', table '{x.Groups[1].Value}'; column does not allow nulls.");
        if ((x = Regex.Match(m, @"^table ""?(\w+)""? already exists")).Success) return new SqlError(2714, $"There is already an object named '{x.Groups[1].Value}' in the database.");
        return new SqlError(50000, m);
    }
}
