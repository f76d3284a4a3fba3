// Stands in for Microsoft SQL Server: SQL Server data types, value conversions and the T-SQL
// built-in functions and comparison rules, registered as SQLite functions and a collation.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStub;

/// <summary>A SQL Server type: name plus length (-1 = max), precision and scale.</summary>
class SqlType
{
    public string Name;
    public int Len, Prec, Scale;

    public SqlType(string name, int len = 0, int prec = 0, int scale = 0)
    {
        Name = name; Len = len; Prec = prec; Scale = scale;
        if (Kind == 'n' && Prec == 0) { Prec = 18; }
    }

    public char Kind => Name switch
    {
        "int" or "bigint" or "smallint" or "tinyint" => 'i',
        "bit" => 'b',
        "float" or "real" => 'f',
        "decimal" or "numeric" => 'n',
        "datetime" or "datetime2" or "smalldatetime" or "datetimeoffset" => 'd',
        "date" => 'D',
        "varbinary" or "binary" or "image" or "timestamp" or "rowversion" => 'x',
        _ => 's',
    };
    public int IntSize => Name switch { "bigint" => 8, "smallint" => 2, "tinyint" => 1, _ => 4 };
    public bool IsNumeric => Kind is 'i' or 'b' or 'f' or 'n';
    public bool IsString => Kind == 's';
    public bool IsDate => Kind is 'd' or 'D';
    public override string ToString() => Len != 0 ? $"{Name}({(Len < 0 ? "max" : Len)})" : Kind == 'n' ? $"{Name}({Prec},{Scale})" : Name;

    /// <summary>The declared type written into the SQLite schema; it keeps the SQL Server type and picks the affinity.</summary>
    public string ToDecl() => Kind switch
    {
        'n' => $"real_decimal({Prec},{Scale})",
        's' or 'x' => Len > 0 ? $"{Name}({Len})" : Name,
        _ => Name,
    };

    public static SqlType FromDecl(string decl)
    {
        if (string.IsNullOrWhiteSpace(decl)) return null;
        var m = Regex.Match(decl.Trim().ToLowerInvariant(), @"^(real_)?([a-z_0-9 ]+?)\s*(?:\(\s*(-?\d+)\s*(?:,\s*(\d+)\s*)?\))?$");
        if (!m.Success) return new SqlType("nvarchar", -1);
        string n = m.Groups[2].Value;
        int a = m.Groups[3].Success ? int.Parse(m.Groups[3].Value) : -2, b = m.Groups[4].Success ? int.Parse(m.Groups[4].Value) : 0;
        return Make(n, a, b, -1);
    }

    static SqlType Make(string n, int a, int b, int defLen)
    {
        n = n switch
        {
            "integer" => "int", "dec" or "numeric" => "decimal", "double" or "double precision" => "float", "blob" => "varbinary",
            "character" => "char", "sysname" => "nvarchar", "clob" => "text", _ => n,
        };
        // Money types map to decimal(19,4) and decimal(10,4), so clients see decimal columns,
        // while SQL Server keeps money and smallmoney as their own types.
        if (n == "money") return new SqlType("decimal", 0, 19, 4);
        if (n == "smallmoney") return new SqlType("decimal", 0, 10, 4);
        if (n == "sysname") return new SqlType("nvarchar", 128);
        var t = new SqlType(n);
        if (t.Kind == 'n') { t.Prec = a > 0 ? a : 18; t.Scale = a > 0 ? b : 0; }
        else if (t.Kind is 's' or 'x') t.Len = n is "text" or "ntext" or "image" or "xml" ? -1 : a != -2 ? a : defLen;
        return t;
    }

    public static SqlType FromRef(DataTypeReference r, int defLen)
    {
        if (r == null) return null;
        string n = r is SqlDataTypeReference s ? s.SqlDataTypeOption.ToString().ToLowerInvariant() : r.Name.BaseIdentifier.Value.ToLowerInvariant();
        var ps = (r as ParameterizedDataTypeReference)?.Parameters ?? new List<Literal>();
        int a = ps.Count > 0 ? (ps[0] is MaxLiteral ? -1 : int.Parse(ps[0].Value)) : -2, b = ps.Count > 1 ? int.Parse(ps[1].Value) : 0;
        return Make(n, a, b, defLen);
    }
}

/// <summary>Conversions between SQLite storage values, .NET values and SQL Server semantics.</summary>
static class Conv
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static readonly string[] DateFormats =
    {
        "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss.ff", "yyyy-MM-dd HH:mm:ss.f", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm",
        "yyyy-MM-dd", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm:ss.fff", "yyyyMMdd HH:mm", "yyyyMMdd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF",
        "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy/MM/dd HH:mm:ss", "yyyy/MM/dd",
    };

    public static bool IsNull(object v) => v == null || v is DBNull;

    public static DateTime? Date(object v)
    {
        if (IsNull(v)) return null;
        if (v is DateTime d) return d;
        if (v is long l) return new DateTime(1900, 1, 1).AddDays(l);
        if (v is double f) return new DateTime(1900, 1, 1).AddDays(f);
        var s = Convert.ToString(v, Inv).Trim();
        if (DateTime.TryParseExact(s, DateFormats, Inv, DateTimeStyles.None, out d)) return d;
        if (DateTime.TryParse(s, Inv, DateTimeStyles.None, out d)) return d;
        return null;
    }

    public static string DateText(DateTime d, bool full) => full ? d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv) : d.ToString("yyyy-MM-dd", Inv);

    /// <summary>A number from a SQLite value, or null when it is not numeric.</summary>
    public static object Num(object v)
    {
        if (IsNull(v)) return null;
        if (v is long or double) return v;
        if (v is bool b) return b ? 1L : 0L;
        if (v is int or short or byte) return Convert.ToInt64(v);
        if (v is decimal m) return (double)m;
        var s = Convert.ToString(v, Inv).Trim();
        if (long.TryParse(s, NumberStyles.Integer, Inv, out var l)) return l;
        if (double.TryParse(s, NumberStyles.Float, Inv, out var f)) return f;
        if (s == "") return 0L;
        return null;
    }

    /// <summary>
    /// A double prints as a plain decimal with up to twelve fraction digits, whereas SQL Server's
    /// default float-to-string conversion keeps at most six significant digits and can switch to
    /// scientific notation.
    /// </summary>
    public static string Text(object v) => v switch
    {
        null or DBNull => null,
        double f => f.ToString("0.############", Inv),
        decimal m => m.ToString(Inv),
        byte[] b => Encoding.UTF8.GetString(b),
        DateTime d => DateText(d, true),
        bool b => b ? "1" : "0",
        _ => Convert.ToString(v, Inv),
    };

    /// <summary>The value bound to a SQLite statement for a parameter or variable.</summary>
    public static object ToDb(object v, SqlType t)
    {
        if (IsNull(v)) return null;
        switch (v)
        {
            case DateTime d: return DateText(d, t?.Kind != 'D');
            case bool b: return b ? 1L : 0L;
            case int or short or byte or long: return Convert.ToInt64(v);
            case decimal or float or double: return Convert.ToDouble(v);
            case byte[]: return v;
        }
        var s = Convert.ToString(v, Inv);
        if (t == null) return s;
        if (t.IsDate) return Date(s) is DateTime x ? DateText(x, t.Kind != 'D') : s;
        if (t.IsNumeric) return Num(s) ?? s;
        if (t.Len > 0 && s.Length > t.Len) s = s[..t.Len];
        return s;
    }

    /// <summary>The .NET value written to the client for a column of type t.</summary>
    public static object Out(object v, SqlType t)
    {
        if (IsNull(v)) return null;
        try
        {
            switch (t.Kind)
            {
                case 'i': { var n = Num(v); return n is double f ? (long)Math.Truncate(f) : n; }
                case 'b': { var n = Num(v); return n == null ? (Text(v).Equals("true", StringComparison.OrdinalIgnoreCase)) : Convert.ToDouble(n) != 0; }
                case 'f': { var n = Num(v); return n == null ? null : Convert.ToDouble(n); }
                case 'n': { var n = Num(v); return n == null ? null : Convert.ToDecimal(n, Inv); }
                case 'd': case 'D': return Date(v);
                case 'x': return v is byte[] ? v : Encoding.UTF8.GetBytes(Text(v));
                default:
                    var s = Text(v);
                    if ((t.Name == "char" || t.Name == "nchar") && t.Len > 0 && s.Length < t.Len) s = s.PadRight(t.Len);
                    return s;
            }
        }
        catch (OverflowException) { return null; }
    }

    /// <summary>The type of a result column that has no declared or inferred type, from its values.</summary>
    public static SqlType Infer(IEnumerable<object> values)
    {
        bool anyStr = false, anyDbl = false, anyBlob = false, big = false;
        foreach (var v in values)
            switch (v)
            {
                case string: anyStr = true; break;
                case double: anyDbl = true; break;
                case byte[]: anyBlob = true; break;
                case long l: big |= l > int.MaxValue || l < int.MinValue; break;
            }
        if (anyStr) return new SqlType("nvarchar", -1);
        if (anyBlob) return new SqlType("varbinary", -1);
        if (anyDbl) return new SqlType("float");
        return new SqlType(big ? "bigint" : "int");
    }
}

/// <summary>T-SQL functions and rules run inside SQLite.</summary>
static class Functions
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static readonly Dictionary<string, Regex> likeCache = new();

    /// <summary>
    /// Ordering is ordinal and case-insensitive with trailing spaces ignored, so accents always
    /// count and the order is not the linguistic order of a SQL Server collation.
    /// </summary>
    public static int Compare(string a, string b) => string.Compare(a.TrimEnd(' '), b.TrimEnd(' '), StringComparison.OrdinalIgnoreCase);

    public static void Register(SqliteConnection cn, Session s)
    {
        cn.CreateCollation("TSQL", Compare);
        cn.CreateFunction("tsql_add", (object a, object b) => Add(a, b));
        cn.CreateFunction("tsql_like", (object v, object p) => Conv.IsNull(v) || Conv.IsNull(p) ? null : (object)(Like(Conv.Text(v), Conv.Text(p)) ? 1L : 0L));
        cn.CreateFunction("tsql_len", (object v) => Conv.IsNull(v) ? null : (object)(long)Conv.Text(v).TrimEnd(' ').Length);
        cn.CreateFunction("tsql_num", (object v) => Conv.IsNull(v) ? null : Conv.Num(v) ?? v);
        cn.CreateFunction("tsql_text", (object v) => v is double ? Conv.Text(v) : v);
        cn.CreateFunction("tsql_dt", (object v, long full) => Conv.Date(v) is DateTime d ? Conv.DateText(d, full != 0) : Conv.IsNull(v) ? null : v);
        cn.CreateFunction("tsql_now", (long utc) => Conv.DateText(utc != 0 ? DateTime.UtcNow : DateTime.Now, true), false);
        cn.CreateFunction("tsql_dateadd", (string part, object n, object d) => DateAdd(part, n, d));
        cn.CreateFunction("tsql_datediff", (string part, object a, object b) => DateDiff(part, a, b));
        cn.CreateFunction("tsql_datepart", (string part, object d) => Conv.Date(d) is DateTime x ? (object)DatePart(part, x, s.DateFirst) : null);
        cn.CreateFunction("tsql_cast", (object v, string type, long len, long prec, long scale, string src, long srcScale, object style) =>
            Cast(v, type, (int)len, (int)prec, (int)scale, src, (int)srcScale, style));
    }

    static object Add(object a, object b)
    {
        if (Conv.IsNull(a) || Conv.IsNull(b)) return null;
        if (a is string sa && b is string sb) return sa + sb;
        var x = Conv.Num(a); var y = Conv.Num(b);
        // A non-numeric operand turns the sum into a concatenation of texts, where SQL Server
        // converts the string to the numeric type and fails, as with 1 + 'abc'.
        if (x == null || y == null) return Conv.Text(a) + Conv.Text(b);
        // Integer sums wrap in 64-bit arithmetic without an error, while SQL Server raises an
        // arithmetic overflow when an int or bigint result leaves its range.
        if (x is long l && y is long m) return l + m;
        return Convert.ToDouble(x) + Convert.ToDouble(y);
    }

    public static bool Like(string v, string p)
    {
        Regex re;
        lock (likeCache)
            if (!likeCache.TryGetValue(p, out re))
            {
                var sb = new StringBuilder("^");
                for (int i = 0; i < p.Length; i++)
                {
                    char c = p[i];
                    if (c == '%') sb.Append(".*");
                    else if (c == '_') sb.Append('.');
                    else if (c == '[')
                    {
                        int j = p.IndexOf(']', i + 2 <= p.Length ? i + 2 : i + 1);
                        if (j < 0) { sb.Append(@"\["); continue; }
                        string set = p.Substring(i + 1, j - i - 1);
                        bool neg = set.StartsWith('^');
                        if (neg) set = set[1..];
                        sb.Append('[').Append(neg ? "^" : "").Append(set.Replace(@"\", @"\\").Replace("[", @"\[")).Append(']');
                        i = j;
                    }
                    else sb.Append(Regex.Escape(c.ToString()));
                }
                likeCache[p] = re = new Regex(sb.Append('$').ToString(), RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant);
            }
        return re.IsMatch(v.TrimEnd(' ')) || re.IsMatch(v);
    }

    static string Part(string p) => p.ToLowerInvariant() switch
    {
        "yy" or "yyyy" => "year", "qq" or "q" => "quarter", "mm" or "m" => "month", "dy" or "y" => "dayofyear", "dd" or "d" => "day",
        "wk" or "ww" => "week", "dw" or "w" => "weekday", "hh" => "hour", "mi" or "n" => "minute", "ss" or "s" => "second",
        "ms" => "millisecond", var x => x,
    };

    static object DateAdd(string part, object n, object d)
    {
        if (Conv.Date(d) is not DateTime x || Conv.Num(n) is not object k) return null;
        double v = Convert.ToDouble(k);
        int i = (int)Math.Truncate(v);
        x = Part(part) switch
        {
            "year" => x.AddYears(i), "quarter" => x.AddMonths(3 * i), "month" => x.AddMonths(i), "week" => x.AddDays(7 * i),
            "hour" => x.AddHours(i), "minute" => x.AddMinutes(i), "second" => x.AddSeconds(i), "millisecond" => x.AddMilliseconds(i),
            _ => x.AddDays(i),
        };
        // The result is always full datetime text, even for a date argument, whereas SQL Server's
        // DATEADD returns the type of its date argument.
        return Conv.DateText(x, true);
    }

    static object DateDiff(string part, object a, object b)
    {
        if (Conv.Date(a) is not DateTime x || Conv.Date(b) is not DateTime y) return null;
        return Part(part) switch
        {
            "year" => (long)(y.Year - x.Year),
            "quarter" => (long)((y.Year - x.Year) * 4 + (y.Month - 1) / 3 - (x.Month - 1) / 3),
            "month" => (long)((y.Year - x.Year) * 12 + y.Month - x.Month),
            "week" => (long)((y.Date.AddDays(-(int)y.DayOfWeek) - x.Date.AddDays(-(int)x.DayOfWeek)).Days / 7),
            "hour" => (long)(Trunc(y, TimeSpan.TicksPerHour) - Trunc(x, TimeSpan.TicksPerHour)),
            "minute" => (long)(Trunc(y, TimeSpan.TicksPerMinute) - Trunc(x, TimeSpan.TicksPerMinute)),
            "second" => (long)(Trunc(y, TimeSpan.TicksPerSecond) - Trunc(x, TimeSpan.TicksPerSecond)),
            "millisecond" => (long)(y - x).TotalMilliseconds,
            _ => (long)(y.Date - x.Date).Days,
        };
    }

    static long Trunc(DateTime d, long unit) => d.Ticks / unit;

    static long DatePart(string part, DateTime d, int dateFirst)
    {
        int first = dateFirst % 7;
        switch (Part(part))
        {
            case "year": return d.Year;
            case "quarter": return (d.Month - 1) / 3 + 1;
            case "month": return d.Month;
            case "dayofyear": return d.DayOfYear;
            case "week":
                int off = ((int)new DateTime(d.Year, 1, 1).DayOfWeek - first + 7) % 7;
                return (d.DayOfYear - 1 + off) / 7 + 1;
            case "weekday": return ((int)d.DayOfWeek - first + 7) % 7 + 1;
            case "hour": return d.Hour;
            case "minute": return d.Minute;
            case "second": return d.Second;
            case "millisecond": return d.Millisecond;
            default: return d.Day;
        }
    }

    static object Cast(object v, string type, int len, int prec, int scale, string src, int srcScale, object style)
    {
        if (Conv.IsNull(v)) return null;
        var t = new SqlType(type, len, prec, scale);
        switch (t.Kind)
        {
            case 'i':
            case 'b':
                {
                    var n = Conv.Num(v);
                    if (n == null && t.Kind == 'b' && v is string bs && bool.TryParse(bs.Trim(), out var bv)) return bv ? 1L : 0L;
                    if (n == null || (n is double && v is string && t.Kind == 'i'))
                        throw new Exception($"Conversion failed when converting the varchar value '{Conv.Text(v)}' to data type {type}.");
                    if (t.Kind == 'b') return Convert.ToDouble(n) != 0 ? 1L : 0L;
                    return n is double f ? (long)Math.Truncate(f) : n;
                }
            case 'n':
            case 'f':
                {
                    var n = Conv.Num(v) ?? throw new Exception($"Error converting data type varchar to {type}.");
                    double f = Convert.ToDouble(n);
                    // Precision is not checked and the value passes through double, so digits
                    // beyond about fifteen are lost, while SQL Server raises an arithmetic
                    // overflow when the value needs more digits than the precision allows.
                    return t.Kind == 'n' ? Math.Round(f, scale, MidpointRounding.AwayFromZero) : f;
                }
            case 'd':
            case 'D':
                return Conv.Date(v) is DateTime d ? Conv.DateText(d, t.Kind == 'd')
                    : throw new Exception("Conversion failed when converting date and/or time from character string.");
            // A string becomes its UTF-8 bytes, whereas SQL Server gives the bytes in the source
            // type's own encoding, such as UTF-16 for nvarchar.
            case 'x': return v is byte[] ? v : Encoding.UTF8.GetBytes(Conv.Text(v));
        }
        string s;
        var st = src == null ? null : new SqlType(src);
        // Without a matching style, a datetime prints as MMM dd yyyy followed by two spaces and
        // h:mmtt, while SQL Server pads a one-digit day with a space instead of a zero and puts
        // one space before a two-digit hour.
        if (st?.IsDate == true && Conv.Date(v) is DateTime dt)
            s = (Conv.IsNull(style) ? 0 : Convert.ToInt32(style)) switch
            {
                20 or 120 => dt.ToString("yyyy-MM-dd HH:mm:ss", Inv),
                21 or 25 or 121 => dt.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv),
                23 => dt.ToString("yyyy-MM-dd", Inv),
                101 => dt.ToString("MM/dd/yyyy", Inv),
                103 => dt.ToString("dd/MM/yyyy", Inv),
                108 => dt.ToString("HH:mm:ss", Inv),
                112 => dt.ToString("yyyyMMdd", Inv),
                126 => dt.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv),
                _ => st.Kind == 'D' ? dt.ToString("yyyy-MM-dd", Inv) : dt.ToString("MMM dd yyyy  h:mmtt", Inv),
            };
        else if (st?.Kind == 'n' && Conv.Num(v) is object n) s = Convert.ToDouble(n).ToString("F" + Math.Max(0, srcScale), Inv);
        else s = Conv.Text(v);
        if (len > 0 && s.Length > len) s = s[..len];
        return s;
    }
}
