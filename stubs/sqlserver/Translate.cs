// Stands in for Microsoft SQL Server: turns parsed T-SQL (ScriptDom) into SQLite SQL. Tokens are
// copied as written except the fragments that differ between the dialects, which are rewritten,
// and expression types are worked out from the declared column types for the T-SQL rules.
using System.Text;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStub;

/// <summary>A table in scope: its alias, SQLite schema (main, an attached database, temp) and name.</summary>
record TRef(string Alias, string Schema, string Table);

class Tx
{
    readonly Session S;
    readonly IList<TSqlParserToken> T;
    readonly Dictionary<int, List<TSqlFragment>> map = new();
    readonly HashSet<TSqlFragment> busy = new();
    readonly List<List<TRef>> scopes = new();
    public QuerySpecification Root;
    public List<SqlType> RootTypes;
    public List<bool> RootStars;
    /// <summary>The declared types of the columns each star of the root query stands for (null: unknown).</summary>
    public List<List<SqlType>> RootStarTypes;
    public string TriggerSchema, TriggerTable;
    bool xmlPath;

    class All : TSqlFragmentVisitor
    {
        public readonly List<TSqlFragment> Nodes = new();
        public override void Visit(TSqlFragment node) => Nodes.Add(node);
    }

    public Tx(Session s, TSqlFragment root)
    {
        S = s;
        T = root.ScriptTokenStream;
        var all = new All();
        root.Accept(all);
        foreach (var f in all.Nodes)
            if (f.FirstTokenIndex >= 0 && IsSpecial(f))
            {
                if (!map.TryGetValue(f.FirstTokenIndex, out var l)) map[f.FirstTokenIndex] = l = new();
                l.Add(f);
            }
    }

    static bool IsSpecial(TSqlFragment f) => f is Identifier or SchemaObjectName or ColumnReferenceExpression or FunctionCall or CastCall
        or ConvertCall or BinaryExpression or BooleanComparisonExpression or BooleanTernaryExpression or LikePredicate or QuerySpecification
        or GlobalVariableExpression or StringLiteral or SelectScalarExpression or SelectSetVariable or OdbcFunctionCall or LeftFunctionCall
        or RightFunctionCall or ParameterlessCall or BinaryLiteral or NamedTableReference or ExistsPredicate;

    public static string Q(string name) => "\"" + name.Replace("\"", "\"\"") + "\"";

    public string Expr(TSqlFragment f) => f == null ? "" : Emit(f.FirstTokenIndex, f.LastTokenIndex);

    public string Emit(int a, int b)
    {
        var sb = new StringBuilder();
        for (int i = a; i <= b; i++)
        {
            if (map.TryGetValue(i, out var list))
            {
                TSqlFragment best = null;
                foreach (var f in list)
                    if (!busy.Contains(f) && f.LastTokenIndex <= b && (best == null || f.LastTokenIndex > best.LastTokenIndex)) best = f;
                if (best != null)
                {
                    busy.Add(best);
                    try { sb.Append(' ').Append(Special(best)).Append(' '); }
                    finally { busy.Remove(best); }
                    i = best.LastTokenIndex;
                    continue;
                }
            }
            sb.Append(Tok(T[i]));
        }
        return sb.ToString();
    }

    static string Tok(TSqlParserToken t) => t.TokenType switch
    {
        TSqlTokenType.QuotedIdentifier => t.Text[0] == '[' ? Q(t.Text[1..^1].Replace("]]", "]")) : t.Text,
        TSqlTokenType.UnicodeStringLiteral => t.Text[1..],
        TSqlTokenType.Variable => t.Text.ToLowerInvariant(),
        TSqlTokenType.SingleLineComment or TSqlTokenType.MultilineComment or TSqlTokenType.WhiteSpace => " ",
        TSqlTokenType.EndOfFile => "",
        TSqlTokenType.Exists => " ", // written by the ExistsPredicate, whose range starts after the keyword
        _ => t.Text,
    };

    string Special(TSqlFragment f)
    {
        switch (f)
        {
            case Identifier id: return Q(id.Value);
            case StringLiteral s: return "'" + s.Value.Replace("'", "''") + "'";
            case BinaryLiteral b: return "X'" + b.Value[2..] + "'";
            case SchemaObjectName n: return Format(Resolve(n));
            case NamedTableReference nt:
                {
                    var r = Resolve(nt.SchemaObject);
                    string alias = nt.Alias != null ? " AS " + Q(nt.Alias.Value) : "";
                    if (r.Schema == "new" || r.Schema == "old")
                        return "(SELECT " + string.Join(", ", S.Columns(TriggerSchema, TriggerTable).Select(c => r.Schema + "." + Q(c.Name) + " AS " + Q(c.Name)))
                            + ")" + (alias != "" ? alias : " AS " + Q(r.Table));
                    return Format(r) + alias;
                }
            case ColumnReferenceExpression c:
                {
                    var ids = c.MultiPartIdentifier?.Identifiers;
                    if (c.ColumnType == ColumnType.Wildcard) return ids == null ? "*" : Q(ids[^1].Value) + ".*";
                    if (ids == null) return Expr(c);
                    return ids.Count == 1 ? Q(ids[0].Value) : Q(ids[^2].Value) + "." + Q(ids[^1].Value);
                }
            case GlobalVariableExpression g:
                // @@VERSION is a fixed string, @@SPID is 51 for every session and @@TRANCOUNT
                // never exceeds 1. SQL Server gives each session its own id and counts nested
                // transactions.
                return g.Name.ToUpperInvariant() switch
                {
                    "@@ROWCOUNT" => "@__rowcount", "@@IDENTITY" => "@__identity", "@@TRANCOUNT" => S.InTran ? "1" : "0",
                    "@@VERSION" => "'Microsoft SQL Server (stand-in on SQLite)'", "@@SPID" => "51", _ => "0",
                };
            case ParameterlessCall p:
                // CURRENT_TIMESTAMP gives the current time and every other parameterless call
                // gives 'dbo', including SYSTEM_USER, for which SQL Server returns the login name.
                return p.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp ? "tsql_now(0)" : "'dbo'";
            case FunctionCall fc: return Function(fc);
            case OdbcFunctionCall o:
                {
                    string n = o.Name.Value.ToUpperInvariant();
                    var args = o.Parameters.Select(Expr).ToList();
                    return n is "DAYOFYEAR" or "WEEK" or "MONTH" or "YEAR" or "DAYOFMONTH" or "HOUR" or "MINUTE"
                        ? $"tsql_datepart('{(n == "DAYOFMONTH" ? "day" : n.ToLowerInvariant())}', {args[0]})"
                        : n + "(" + string.Join(", ", args) + ")";
                }
            case LeftFunctionCall l: return $"substr({Expr(l.Parameters[0])}, 1, {Expr(l.Parameters[1])})";
            case RightFunctionCall r: return $"substr({Expr(r.Parameters[0])}, -({Expr(r.Parameters[1])}))";
            case CastCall cc: return Cast(cc.Parameter, SqlType.FromRef(cc.DataType, 30), null);
            case ConvertCall cv: return Cast(cv.Parameter, SqlType.FromRef(cv.DataType, 30), cv.Style);
            case BinaryExpression be:
                {
                    string l = Expr(be.FirstExpression), r = Expr(be.SecondExpression);
                    if (be.BinaryExpressionType == BinaryExpressionType.Add)
                    {
                        SqlType a = TypeOf(be.FirstExpression), b = TypeOf(be.SecondExpression);
                        if (a?.IsNumeric == true && b?.IsNumeric == true) return $"({l} + {r})";
                        if (a?.IsString == true && b?.IsString == true) return $"({l} || {r})";
                        return $"tsql_add({l}, {r})";
                    }
                    string op = be.BinaryExpressionType switch
                    {
                        BinaryExpressionType.Subtract => "-", BinaryExpressionType.Multiply => "*", BinaryExpressionType.Divide => "/",
                        BinaryExpressionType.Modulo => "%", BinaryExpressionType.BitwiseAnd => "&", BinaryExpressionType.BitwiseOr => "|", _ => "^",
                    };
                    return $"({l} {op} {r})";
                }
            case BooleanComparisonExpression bc:
                {
                    string op = bc.ComparisonType switch
                    {
                        BooleanComparisonType.Equals => "=", BooleanComparisonType.GreaterThan => ">", BooleanComparisonType.LessThan => "<",
                        BooleanComparisonType.GreaterThanOrEqualTo or BooleanComparisonType.NotLessThan => ">=",
                        BooleanComparisonType.LessThanOrEqualTo or BooleanComparisonType.NotGreaterThan => "<=", _ => "<>",
                    };
                    var s = Compared(bc.FirstExpression, bc.SecondExpression);
                    return $"{s[0]} {op} {s[1]}";
                }
            case BooleanTernaryExpression bt:
                {
                    var s = Compared(bt.FirstExpression, bt.SecondExpression, bt.ThirdExpression);
                    return $"{s[0]} {(bt.TernaryExpressionType == BooleanTernaryExpressionType.NotBetween ? "NOT " : "")}BETWEEN {s[1]} AND {s[2]}";
                }
            case LikePredicate lp:
                // Any ESCAPE clause of the LIKE is dropped, unlike SQL Server, which applies it.
                return (lp.NotDefined ? "NOT " : "") + $"tsql_like({Expr(lp.FirstExpression)}, {Expr(lp.SecondExpression)})";
            case SelectScalarExpression se:
                {
                    string e = Expr(se.Expression);
                    if (se.ColumnName != null) return e + " AS " + Q(xmlPath ? "__x" : se.ColumnName.Value);
                    return se.Expression is ColumnReferenceExpression ? e : e + " AS " + Q(xmlPath ? "__x" : "");
                }
            case SelectSetVariable sv: return Expr(sv.Expression);
            case ExistsPredicate ep: return "EXISTS (" + Expr(ep.Subquery.QueryExpression) + ")";
            case QuerySpecification q: return Query(q);
        }
        return Expr(f);
    }

    string Function(FunctionCall fc)
    {
        string n = fc.FunctionName.Value.ToUpperInvariant();
        var ps = fc.Parameters;
        var a = ps.Select(Expr).ToList();
        string Part() => ps[0] is ColumnReferenceExpression c ? c.MultiPartIdentifier.Identifiers[^1].Value : Conv.Text(Expr(ps[0]).Trim().Trim('\'', '"'));
        string over = fc.OverClause != null ? " " + Expr(fc.OverClause) : "";
        // These differ from SQL Server. DATALENGTH uses SQLite length, which counts characters, so
        // nvarchar 'ab' gives 2 rather than 4 bytes. IDENT_CURRENT gives the session's last
        // identity and ignores its table, and DB_NAME ignores its argument. CHARINDEX drops its
        // start argument and ignores case whatever the collation. NEWID gives 32 lowercase hex
        // digits without hyphens, and ROUND drops its truncation argument.
        string r = n switch
        {
            "ISNULL" => $"ifnull({a[0]}, {a[1]})",
            "GETDATE" or "SYSDATETIME" => "tsql_now(0)",
            "GETUTCDATE" or "SYSUTCDATETIME" => "tsql_now(1)",
            "LEN" => $"tsql_len({a[0]})",
            "DATALENGTH" => $"length({a[0]})",
            "SUBSTRING" => $"substr({a[0]}, {a[1]}, {a[2]})",
            "DATEADD" => $"tsql_dateadd('{Part()}', {a[1]}, {a[2]})",
            "DATEDIFF" => $"tsql_datediff('{Part()}', {a[1]}, {a[2]})",
            "DATEPART" => $"tsql_datepart('{Part()}', {a[1]})",
            "DAY" or "MONTH" or "YEAR" => $"tsql_datepart('{n.ToLowerInvariant()}', {a[0]})",
            "SCOPE_IDENTITY" or "IDENT_CURRENT" => "@__identity",
            "CHARINDEX" => $"instr(lower({a[1]}), lower({a[0]}))",
            "DB_NAME" => "'" + S.Db.Replace("'", "''") + "'",
            "NEWID" => "lower(hex(randomblob(16)))",
            "ROUND" => $"round({a[0]}, {a[1]})",
            _ => null,
        };
        if (r != null) return r + over;
        string distinct = fc.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "";
        return n + "(" + distinct + string.Join(", ", a) + ")" + over;
    }

    string Cast(ScalarExpression e, SqlType t, ScalarExpression style)
    {
        var src = TypeOf(e);
        return $"tsql_cast({Expr(e)}, '{t.Name}', {t.Len}, {t.Prec}, {t.Scale}, {(src == null ? "NULL" : "'" + src.Name + "'")}, {src?.Scale ?? -1}, {(style == null ? "NULL" : Expr(style))})";
    }

    /// <summary>The operands of a comparison with SQL Server's implicit conversions applied.</summary>
    string[] Compared(params ScalarExpression[] es)
    {
        var ts = es.Select(TypeOf).ToArray();
        var s = es.Select(Expr).ToArray();
        bool anyDate = ts.Any(t => t?.IsDate == true), anyNum = ts.Any(t => t?.IsNumeric == true);
        for (int i = 0; i < s.Length; i++)
        {
            if (anyDate) { if (ts.Any(t => t?.Name != ts[i]?.Name)) s[i] = $"tsql_dt({s[i]}, 1)"; }
            else if (anyNum) { if (ts[i]?.IsNumeric != true) s[i] = $"tsql_num({s[i]})"; }
            else if (i > 0) s[i] = $"({s[i]}) COLLATE TSQL";
        }
        return s;
    }

    string Query(QuerySpecification q)
    {
        var scope = new List<TRef>();
        if (q.FromClause != null) foreach (var t in q.FromClause.TableReferences) Collect(t, scope);
        scopes.Add(scope);
        try
        {
            if (q == Root)
            {
                RootTypes = q.SelectElements.Select(e => e is SelectScalarExpression se ? TypeOf(se.Expression) : e is SelectSetVariable sv ? TypeOf(sv.Expression) : null).ToList();
                RootStars = q.SelectElements.Select(e => e is SelectStarExpression).ToList();
                RootStarTypes = q.SelectElements.Select(e => e is SelectStarExpression ss ? StarTypes(ss, scope) : null).ToList();
            }
            var skip = new List<(int First, int Last)>();
            // The whole TOP clause is cut out and only a plain row count becomes LIMIT. TOP ...
            // PERCENT therefore returns every row and WITH TIES is not honored, unlike in SQL
            // Server.
            if (q.TopRowFilter != null) skip.Add((q.TopRowFilter.FirstTokenIndex, q.TopRowFilter.LastTokenIndex));
            if (q.ForClause != null)
            {
                int f = q.ForClause.FirstTokenIndex;
                while (f > q.FirstTokenIndex && T[f].TokenType != TSqlTokenType.For) f--;
                skip.Add((f, q.ForClause.LastTokenIndex));
            }
            bool xml = q.ForClause is XmlForClause, outer = xmlPath;
            xmlPath = xml;
            var sb = new StringBuilder();
            int pos = q.FirstTokenIndex;
            foreach (var k in skip.OrderBy(k => k.First))
            {
                sb.Append(Emit(pos, k.First - 1));
                pos = k.Last + 1;
            }
            sb.Append(Emit(pos, q.LastTokenIndex));
            xmlPath = outer;
            if (q.TopRowFilter != null && !q.TopRowFilter.Percent) sb.Append(" LIMIT ").Append(Expr(q.TopRowFilter.Expression));
            // FOR XML yields the selected values joined by spaces, not the XML elements SQL Server
            // builds. Other FOR clauses, such as FOR JSON, are cut and the rows are returned as
            // they are.
            return xml ? $"SELECT group_concat(\"__x\", ' ') FROM ({sb})" : sb.ToString();
        }
        finally { scopes.RemoveAt(scopes.Count - 1); }
    }

    public void PushScope(params TRef[] refs) => scopes.Add(refs.ToList());

    public void Collect(TableReference t, List<TRef> into)
    {
        switch (t)
        {
            case NamedTableReference n:
                var r = Resolve(n.SchemaObject);
                into.Add(r with { Alias = n.Alias?.Value ?? r.Table });
                break;
            case JoinTableReference j: Collect(j.FirstTableReference, into); Collect(j.SecondTableReference, into); break;
            case JoinParenthesisTableReference p: Collect(p.Join, into); break;
            case TableReferenceWithAlias a: into.Add(new TRef(a.Alias?.Value, null, null)); break;
        }
    }

    /// <summary>The column types a star expands to, table by table in FROM order (a qualified star: that table only).</summary>
    List<SqlType> StarTypes(SelectStarExpression ss, List<TRef> scope)
    {
        var ids = ss.Qualifier?.Identifiers;
        var types = new List<SqlType>();
        foreach (var r in scope)
        {
            if (ids != null && !ids[^1].Value.Equals(r.Alias, StringComparison.OrdinalIgnoreCase) && !ids[^1].Value.Equals(r.Table, StringComparison.OrdinalIgnoreCase)) continue;
            if (r.Table == null || r.Schema is "new" or "old" or "temp") return null;
            types.AddRange(S.Columns(r.Schema, r.Table).Select(c => c.Type));
        }
        return types;
    }

    public static string Format(TRef r) => r.Schema == null || r.Schema == "main" ? Q(r.Table) : Q(r.Schema) + "." + Q(r.Table);

    /// <summary>Where a table name points: the current database, another (attached) one, a catalog view, or a trigger's row.</summary>
    public TRef Resolve(SchemaObjectName n)
    {
        string db = n.DatabaseIdentifier?.Value, schema = n.SchemaIdentifier?.Value, name = n.BaseIdentifier.Value;
        if (TriggerTable != null && schema == null && (name.Equals("inserted", StringComparison.OrdinalIgnoreCase) || name.Equals("deleted", StringComparison.OrdinalIgnoreCase)))
            return new TRef(null, name.Equals("inserted", StringComparison.OrdinalIgnoreCase) ? "new" : "old", name);
        string view = (schema?.ToLowerInvariant(), name.ToLowerInvariant()) switch
        {
            ("sys", "databases") or ("sys", "sysdatabases") or (_, "sysdatabases") => "sys_databases",
            ("sys", "filegroups") => "sys_filegroups",
            ("sys", "tables") => "sys_tables",
            ("information_schema", "columns") => "is_columns",
            ("information_schema", "tables") => "is_tables",
            _ => null,
        };
        if (view != null) { S.CatalogView(view, db); return new TRef(null, "temp", view); }
        return new TRef(null, S.SchemaOf(db), name);
    }

    // ---- expression types ----

    public SqlType TypeOf(ScalarExpression e)
    {
        switch (e)
        {
            case null: return null;
            case ColumnReferenceExpression c: return Column(c)?.Type;
            // A literal above int's range is typed bigint here, while SQL Server types it decimal
            // with scale 0, for example 3000000000 as decimal(10,0).
            case IntegerLiteral i: return new SqlType(long.TryParse(i.Value, out var l) && (l > int.MaxValue) ? "bigint" : "int");
            case NumericLiteral n:
                {
                    var v = n.Value.TrimStart('-', '+');
                    int dot = v.IndexOf('.'), scale = dot < 0 ? 0 : v.Length - dot - 1;
                    return new SqlType("decimal", 0, Math.Max(v.Replace(".", "").Length, scale + 1), scale);
                }
            case RealLiteral: return new SqlType("float");
            case MoneyLiteral: return new SqlType("decimal", 0, 19, 4);
            case StringLiteral s: return new SqlType(s.IsNational ? "nvarchar" : "varchar", Math.Max(1, s.Value.Length));
            case VariableReference v: return S.Var(v.Name)?.Type;
            case GlobalVariableExpression g: return g.Name.ToUpperInvariant() == "@@IDENTITY" ? new SqlType("decimal", 0, 38, 0) : new SqlType("int");
            case CastCall cc: return SqlType.FromRef(cc.DataType, 30);
            case ConvertCall cv: return SqlType.FromRef(cv.DataType, 30);
            case ParenthesisExpression p: return TypeOf(p.Expression);
            case UnaryExpression u: return TypeOf(u.Expression);
            case CoalesceExpression ce: return ce.Expressions.Select(TypeOf).FirstOrDefault(t => t != null);
            case NullIfExpression ni: return TypeOf(ni.FirstExpression);
            case SearchedCaseExpression sc: return sc.WhenClauses.Select(w => TypeOf(w.ThenExpression)).Append(TypeOf(sc.ElseExpression)).FirstOrDefault(t => t != null);
            case SimpleCaseExpression sc: return sc.WhenClauses.Select(w => TypeOf(w.ThenExpression)).Append(TypeOf(sc.ElseExpression)).FirstOrDefault(t => t != null);
            case LeftFunctionCall or RightFunctionCall: return new SqlType("varchar", 8000);
            case OdbcFunctionCall: return new SqlType("int");
            case ParameterlessCall: return new SqlType("datetime");
            case ScalarSubquery sq when sq.QueryExpression is QuerySpecification q && q.SelectElements.FirstOrDefault() is SelectScalarExpression se:
                {
                    if (q.ForClause != null) return new SqlType("nvarchar", -1);
                    var scope = new List<TRef>();
                    if (q.FromClause != null) foreach (var t in q.FromClause.TableReferences) Collect(t, scope);
                    scopes.Add(scope);
                    try { return TypeOf(se.Expression); } finally { scopes.RemoveAt(scopes.Count - 1); }
                }
            case BinaryExpression b:
                {
                    SqlType x = TypeOf(b.FirstExpression), y = TypeOf(b.SecondExpression);
                    if (x == null || y == null) return x ?? y;
                    if (b.BinaryExpressionType == BinaryExpressionType.Add && x.IsString && y.IsString) return new SqlType("varchar", 8000);
                    if (x.IsString) return y;
                    if (y.IsString) return x;
                    if (x.Kind == 'f' || y.Kind == 'f') return new SqlType("float");
                    // Decimal results always get precision 38 and the larger scale, plus 6 for a
                    // division. This is simpler than SQL Server's formulas: decimal(10,2) *
                    // decimal(10,2) is typed decimal(38,2) here, where SQL Server gives
                    // decimal(21,4).
                    if (x.Kind == 'n' || y.Kind == 'n') return new SqlType("decimal", 0, 38, Math.Max(x.Kind == 'n' ? x.Scale : 0, y.Kind == 'n' ? y.Scale : 0) + (b.BinaryExpressionType == BinaryExpressionType.Divide ? 6 : 0));
                    if (x.IsDate) return x;
                    return x.Name == "bigint" || y.Name == "bigint" ? new SqlType("bigint") : new SqlType("int");
                }
            case FunctionCall f:
                {
                    string n = f.FunctionName.Value.ToUpperInvariant();
                    var a0 = f.Parameters.Count > 0 ? f.Parameters[0] : null;
                    switch (n)
                    {
                        case "COUNT": case "LEN": case "DATALENGTH": case "DAY": case "MONTH": case "YEAR": case "DATEPART": case "DATEDIFF": case "CHARINDEX":
                        case "RANK": case "DENSE_RANK": return new SqlType("int");
                        case "ROW_NUMBER": case "COUNT_BIG": return new SqlType("bigint");
                        case "GETDATE": case "GETUTCDATE": case "SYSDATETIME": case "SYSUTCDATETIME": return new SqlType("datetime");
                        case "DATEADD": return TypeOf(f.Parameters[2]) is { IsDate: true } dt ? dt : new SqlType("datetime");
                        case "SCOPE_IDENTITY": case "IDENT_CURRENT": return new SqlType("decimal", 0, 38, 0);
                        case "SUM": case "AVG":
                            {
                                var t = TypeOf(a0);
                                // AVG of decimal(p,s) is typed with scale s+4 here, while SQL
                                // Server gives decimal(38, max(s,6)).
                                if (t?.Kind == 'n') return new SqlType("decimal", 0, 38, t.Scale + (n == "AVG" ? 4 : 0));
                                if (t?.Kind == 'i' || t?.Kind == 'b') return new SqlType(t.Name == "bigint" ? "bigint" : "int");
                                return t?.Kind == 'f' ? t : null;
                            }
                        case "MIN": case "MAX": case "ISNULL": case "ABS": case "ROUND": case "FLOOR": case "CEILING": return TypeOf(a0);
                        case "SUBSTRING": case "RTRIM": case "LTRIM": case "LOWER": case "UPPER": case "REPLACE": case "TRIM": case "DB_NAME": case "NEWID":
                            // They answer varchar/nvarchar, so a char argument loses its padding.
                            return TypeOf(a0) is { IsString: true } st ? (st.Name is "char" or "nchar" ? new SqlType(st.Name == "char" ? "varchar" : "nvarchar", st.Len) : st) : new SqlType("varchar", 8000);
                    }
                    return null;
                }
        }
        return null;
    }

    /// <summary>The declared column a column reference names, looked up in the tables in scope.</summary>
    public ColInfo Column(ColumnReferenceExpression c)
    {
        var ids = c.MultiPartIdentifier?.Identifiers;
        if (ids == null || c.ColumnType != ColumnType.Regular) return null;
        string name = ids[^1].Value, qual = ids.Count > 1 ? ids[^2].Value : null;
        for (int i = scopes.Count - 1; i >= 0; i--)
            foreach (var r in scopes[i])
            {
                if (r.Table == null || (qual != null && !qual.Equals(r.Alias, StringComparison.OrdinalIgnoreCase) && !qual.Equals(r.Table, StringComparison.OrdinalIgnoreCase))) continue;
                var schema = r.Schema is "new" or "old" ? TriggerSchema : r.Schema;
                var table = r.Schema is "new" or "old" ? TriggerTable : r.Table;
                var col = S.Columns(schema, table).FirstOrDefault(x => x.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
                if (col != null) return col;
            }
        return null;
    }
}
