// Stands in for SQL Server (a stub, not a product): the T-SQL built-in functions and the
// case/accent-insensitive collation, registered on each SQLite connection as SQLite functions.
using System.Globalization;
using System.Text;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public static class Functions
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

    /// <summary>The last error a function raised on this thread (SQLite keeps only its message).</summary>
    [ThreadStatic] public static SqlError LastError;

    public static void Register(SqliteConnection c)
    {
        void F(string name, Func<object[], object> fn, bool deterministic = false) => c.CreateFunction(name, (object[] a) =>
        {
            try { return fn(a); }
            catch (SqlError e) { LastError = e; throw; }
            catch (Exception e) when (e is FormatException or InvalidCastException or OverflowException)
            { LastError = new SqlError(245, "Conversion failed: " + e.Message); throw LastError; }
        }, deterministic);
        // Compares folded text by code point, so 'A' sorts before '_' here (0x41 < 0x5F). SQL
        // Server's Latin1_General_CI_AI orders by linguistic rules that put punctuation ahead of
        // letters.
        c.CreateCollation("CIAI", (a, b) => string.CompareOrdinal(Fold(a.TrimEnd(' ')), Fold(b.TrimEnd(' '))));
        F("like", (object[] a) => Like(a[0], a[1], a.Length > 2 ? a[2] : null));
        F("upper", (object[] a) => Nul(a[0]) ? null : (object)Str(a[0]).ToUpperInvariant(), true);
        F("lower", (object[] a) => Nul(a[0]) ? null : (object)Str(a[0]).ToLowerInvariant(), true);
        F("ts_getdate", (object[] a) => (object)SqlType.DateText(DateTime.Now));
        F("ts_dateadd", (object[] a) => Nul(a[1]) || Nul(a[2]) ? null : (object)SqlType.DateText(DateAdd(Str(a[0]), Convert.ToDouble(a[1], Inv), Date(a[2]))), true);
        F("ts_datediff", (object[] a) => Nul(a[1]) || Nul(a[2]) ? null : (object)DateDiff(Str(a[0]), Date(a[1]), Date(a[2])), true);
        F("ts_datepart", (object[] a) => Nul(a[1]) ? null : (object)(long)DatePart(Str(a[0]), Date(a[1])), true);
        F("ts_datename", (object[] a) => Nul(a[1]) ? null : (object)DateName(Str(a[0]), Date(a[1])), true);
        F("ts_cast", (object[] a) => Cast(a[0], Str(a[1]), Nul(a[2]) ? -1 : Convert.ToInt32(a[2], Inv), Str(a[3])), true);
        F("ts_charindex", (object[] a) => Nul(a[0]) || Nul(a[1]) ? null : (object)CharIndex(Str(a[0]), Str(a[1]), a.Length > 2 && !Nul(a[2]) ? Convert.ToInt32(a[2], Inv) : 1), true);
        F("ts_replicate", (object[] a) => Nul(a[0]) || Nul(a[1]) ? null : (object)string.Concat(Enumerable.Repeat(Str(a[0]), Math.Max(0, Convert.ToInt32(a[1], Inv)))), true);
        F("ts_space", (object[] a) => Nul(a[0]) ? null : (object)new string(' ', Math.Max(0, Convert.ToInt32(a[0], Inv))), true);
        F("ts_len", (object[] a) => Nul(a[0]) ? null : (object)(long)Str(a[0]).TrimEnd(' ').Length, true);
        // Counts characters for text. SQL Server's DATALENGTH counts bytes, two per character for
        // nvarchar, so N'abc' gives 3 here and 6 there.
        F("ts_datalength", (object[] a) => Nul(a[0]) ? null : (object)(long)(a[0] is byte[] b ? b.Length : Str(a[0]).Length), true);
        F("ts_substring", (object[] a) => Nul(a[0]) || Nul(a[1]) || Nul(a[2]) ? null : (object)Substring(Str(a[0]), Convert.ToInt32(a[1], Inv), Convert.ToInt32(a[2], Inv)), true);
        F("ts_objid", (object[] a) => Nul(a[0]) ? null : (object)(long)ObjectId(Str(a[0])), true);
        F("ts_typename", (object[] a) => Nul(a[0]) ? null : (object)SqlType.FromDecl(Str(a[0])).TsqlName.Split('(')[0], true);
        F("ts_left", (object[] a) => Nul(a[0]) || Nul(a[1]) ? null : (object)Left(Str(a[0]), Convert.ToInt32(a[1], Inv)), true);
        F("ts_right", (object[] a) => Nul(a[0]) || Nul(a[1]) ? null : (object)Right(Str(a[0]), Convert.ToInt32(a[1], Inv)), true);
        F("ts_replace", (object[] a) => Nul(a[0]) || Nul(a[1]) || Nul(a[2]) ? null : (object)(Str(a[1]).Length == 0 ? Str(a[0]) : Str(a[0]).Replace(Str(a[1]), Str(a[2]), StringComparison.OrdinalIgnoreCase)), true);
        F("ts_stuff", (object[] a) => Nul(a[0]) ? null : (object)Stuff(Str(a[0]), Convert.ToInt32(a[1], Inv), Convert.ToInt32(a[2], Inv), Nul(a[3]) ? "" : Str(a[3])), true);
        F("ts_reverse", (object[] a) => Nul(a[0]) ? null : (object)new string(Str(a[0]).Reverse().ToArray()), true);
        F("ts_concat", (object[] a) => (object)string.Concat(a.Select(x => Nul(x) ? "" : Str(x))), true);
        F("ts_round", (object[] a) => Nul(a[0]) || Nul(a[1]) ? null : Round(a[0], Convert.ToInt32(a[1], Inv), a.Length > 2 && !Nul(a[2]) && Convert.ToInt64(a[2], Inv) != 0), true);
        F("ts_floor", (object[] a) => Nul(a[0]) ? null : a[0] is long ? a[0] : Math.Floor(Dbl(a[0])), true);
        F("ts_ceiling", (object[] a) => Nul(a[0]) ? null : a[0] is long ? a[0] : Math.Ceiling(Dbl(a[0])), true);
        // Always returns a float. SQL Server's POWER returns the type of its first argument, so
        // POWER(2, -1) gives 0.5 here and 0 there.
        F("ts_power", (object[] a) => Nul(a[0]) || Nul(a[1]) ? null : (object)Math.Pow(Dbl(a[0]), Dbl(a[1])), true);
        F("ts_sqrt", (object[] a) => Nul(a[0]) ? null : (object)Math.Sqrt(Dbl(a[0])), true);
        F("ts_sign", (object[] a) => Nul(a[0]) ? null : (object)(long)Math.Sign(Dbl(a[0])), true);
        F("ts_isnumeric", (object[] a) => (object)(long)(a[0] is long or double ? 1 : !Nul(a[0]) && double.TryParse(Str(a[0]).Trim(), NumberStyles.Float | NumberStyles.AllowThousands | NumberStyles.AllowCurrencySymbol, Inv, out _) ? 1 : 0), true);
        F("ts_isdate", (object[] a) => (object)(long)(!Nul(a[0]) && SqlType.TryParseDate(Str(a[0]), out _) ? 1 : 0), true);
        F("ts_checksum", (object[] a) => (object)(long)Checksum(a), true);
        F("ts_newid", (object[] a) => (object)Guid.NewGuid().ToString().ToUpperInvariant());
        F("ts_format", (object[] a) => Nul(a[0]) ? null : (object)Format(a[0], Str(a[1]), a.Length > 2 && !Nul(a[2]) ? Str(a[2]) : "en-US", a.Length > 3 ? Str(a[3]) : ""), true);
        c.CreateAggregate("ts_checksum_agg", 0L, (long acc, object[] a) => Nul(a[0]) ? acc : acc ^ Convert.ToInt64(a[0], Inv), acc => (object)acc);
    }

    static bool Nul(object o) => o == null || o is DBNull;
    static string Str(object o) => SqlType.AsText(o);
    static double Dbl(object o) => o is string s ? double.Parse(s, Inv) : Convert.ToDouble(o, Inv);

    /// <summary>Upper case without accents: what Latin1_General_CI_AI compares.</summary>
    public static string Fold(string s)
    {
        var sb = new StringBuilder(s.Length);
        foreach (char ch in s.Normalize(NormalizationForm.FormD))
            if (CharUnicodeInfo.GetUnicodeCategory(ch) != UnicodeCategory.NonSpacingMark) sb.Append(char.ToUpperInvariant(ch));
        return sb.ToString();
    }

    // ---- LIKE with T-SQL patterns (% _ [abc] [a-z] [^a]), case- and accent-insensitive ----
    static object Like(object pattern, object value, object escape)
    {
        if (Nul(pattern) || Nul(value)) return null;
        string p = Fold(Str(pattern)), v = Fold(Str(value));
        char esc = Nul(escape) || Str(escape).Length == 0 ? '\0' : Str(escape)[0];
        return Match(p, 0, v, 0, esc) ? 1L : 0L;
    }

    static bool Match(string p, int pi, string v, int vi, char esc)
    {
        while (pi < p.Length)
        {
            char c = p[pi];
            if (c == '%')
            {
                while (pi < p.Length && p[pi] == '%') pi++;
                if (pi == p.Length) return true;
                for (int k = vi; k <= v.Length; k++) if (Match(p, pi, v, k, esc)) return true;
                return false;
            }
            if (vi >= v.Length) return p.Substring(pi).Trim('%').Length == 0 && p.Substring(pi).All(ch => ch == '%');
            if (c == esc && esc != '\0' && pi + 1 < p.Length)
            {
                if (p[pi + 1] != v[vi]) return false;
                pi += 2; vi++; continue;
            }
            if (c == '_') { pi++; vi++; continue; }
            if (c == '[')
            {
                int end = p.IndexOf(']', pi + 1);
                if (end > pi)
                {
                    string set = p.Substring(pi + 1, end - pi - 1);
                    bool neg = set.StartsWith('^');
                    if (neg) set = set[1..];
                    bool hit = false;
                    for (int i = 0; i < set.Length; i++)
                    {
                        if (i + 2 < set.Length && set[i + 1] == '-') { hit |= v[vi] >= set[i] && v[vi] <= set[i + 2]; i += 2; }
                        else hit |= v[vi] == set[i];
                    }
                    if (hit == neg) return false;
                    pi = end + 1; vi++; continue;
                }
            }
            if (c != v[vi]) return false;
            pi++; vi++;
        }
        return vi == v.Length || v.Substring(vi).Trim(' ').Length == 0;
    }

    // ---- dates ----
    public static DateTime Date(object o)
    {
        if (o is string s) return SqlType.TryParseDate(s, out var d) ? d : throw new SqlError(241, "Conversion failed when converting date and/or time from character string.");
        return new DateTime(1900, 1, 1).AddDays(Dbl(o));
    }

    static string Part(string p) => p.ToLowerInvariant() switch
    {
        "year" or "yy" or "yyyy" => "year", "quarter" or "qq" or "q" => "quarter", "month" or "mm" or "m" => "month",
        "dayofyear" or "dy" or "y" => "dayofyear", "day" or "dd" or "d" => "day", "week" or "wk" or "ww" => "week",
        "weekday" or "dw" or "w" => "weekday", "hour" or "hh" => "hour", "minute" or "mi" or "n" => "minute",
        "second" or "ss" or "s" => "second", "millisecond" or "ms" => "millisecond",
        _ => throw new SqlError(155, $"'{p}' is not a recognized datepart option."),
    };

    static DateTime DateAdd(string part, double n, DateTime d)
    {
        int i = (int)Math.Truncate(n);
        return Part(part) switch
        {
            "year" => d.AddYears(i), "quarter" => d.AddMonths(3 * i), "month" => d.AddMonths(i),
            "dayofyear" or "day" or "weekday" => d.AddDays(i), "week" => d.AddDays(7 * i), "hour" => d.AddHours(i),
            "minute" => d.AddMinutes(i), "second" => d.AddSeconds(i), _ => d.AddMilliseconds(i),
        };
    }

    static long DateDiff(string part, DateTime a, DateTime b) => Part(part) switch
    {
        "year" => b.Year - a.Year,
        "quarter" => (b.Year * 4 + (b.Month - 1) / 3) - (a.Year * 4 + (a.Month - 1) / 3),
        "month" => (b.Year * 12 + b.Month) - (a.Year * 12 + a.Month),
        "dayofyear" or "day" or "weekday" => (long)(b.Date - a.Date).TotalDays,
        "week" => (long)((b.Date.AddDays(-(int)b.DayOfWeek) - a.Date.AddDays(-(int)a.DayOfWeek)).TotalDays / 7),
        "hour" => (long)Math.Floor((b.Ticks / TimeSpan.TicksPerHour) - (double)(a.Ticks / TimeSpan.TicksPerHour)),
        "minute" => b.Ticks / TimeSpan.TicksPerMinute - a.Ticks / TimeSpan.TicksPerMinute,
        "second" => b.Ticks / TimeSpan.TicksPerSecond - a.Ticks / TimeSpan.TicksPerSecond,
        _ => b.Ticks / TimeSpan.TicksPerMillisecond - a.Ticks / TimeSpan.TicksPerMillisecond,
    };

    /// <summary>
    /// Weekday counts Sunday as 1 whatever SET DATEFIRST says, which matches SQL Server only at the
    /// us_english default of 7.
    /// </summary>
    static int DatePart(string part, DateTime d) => Part(part) switch
    {
        "year" => d.Year, "quarter" => (d.Month - 1) / 3 + 1, "month" => d.Month, "dayofyear" => d.DayOfYear, "day" => d.Day,
        "week" => CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday),
        "weekday" => (int)d.DayOfWeek + 1, "hour" => d.Hour, "minute" => d.Minute, "second" => d.Second, _ => d.Millisecond,
    };

    static string DateName(string part, DateTime d) => Part(part) switch
    {
        "month" => d.ToString("MMMM", Inv), "weekday" => d.ToString("dddd", Inv), _ => DatePart(part, d).ToString(Inv),
    };

    // ---- CAST / CONVERT ----
    /// <summary>Converts a value to the T-SQL type named by target; style as CONVERT's; source is the
    /// SQL Server type of the value when known (it decides how a date or decimal is written out).</summary>
    public static object Cast(object v, string target, int style, string source)
    {
        if (Nul(v)) return null;
        var t = SqlType.FromDecl("X " + target);
        var src = string.IsNullOrEmpty(source) ? SqlType.Unknown : SqlType.FromDecl("X " + source);
        if (t.IsString)
        {
            string s = ToText(v, src, style);
            return t.Len > 0 && s.Length > t.Len ? s[..t.Len] : s;
        }
        if (t.IsDate)
        {
            DateTime d = v is string str ? ParseStyled(str, style) : Date(v);
            if (t.Kind == K.Date) d = d.Date;
            if (t.Kind == K.Time) d = new DateTime(1900, 1, 1) + d.TimeOfDay;
            return SqlType.DateText(d);
        }
        if (t.Kind is K.Decimal or K.Money or K.SmallMoney && v is string ds) v = ds.Trim();
        if (t.IsInteger && v is string istr && istr.Contains('.'))
            throw new SqlError(245, $"Conversion failed when converting the varchar value '{istr}' to data type {t.TsqlName}.");
        // Keeps whole days and drops the time, so a time of 18:00 stays on its own day. SQL
        // Server's CAST of datetime to int rounds from noon up to the next day.
        if (t.IsInteger && src.IsDate) v = (long)(Date(v) - new DateTime(1900, 1, 1)).TotalDays;
        return SqlType.ToStore(t.ToClr(v));
    }

    static DateTime ParseStyled(string s, int style)
    {
        s = s.Trim();
        string[] fmts = (style % 100) switch
        {
            1 => ["MM/dd/yyyy", "MM/dd/yy", "M/d/yyyy"], 3 => ["dd/MM/yyyy", "dd/MM/yy", "d/M/yyyy", "dd/MM/yyyy HH:mm:ss", "dd/MM/yyyy HH:mm"],
            4 => ["dd.MM.yyyy", "dd.MM.yy"], 5 => ["dd-MM-yyyy", "dd-MM-yy"], 10 => ["MM-dd-yyyy", "MM-dd-yy"], 11 => ["yyyy/MM/dd", "yy/MM/dd"],
            12 => ["yyyyMMdd", "yyMMdd"], _ => [],
        };
        if (fmts.Length > 0 && DateTime.TryParseExact(s, fmts, Inv, DateTimeStyles.AllowWhiteSpaces, out var d)) return d;
        return SqlType.TryParseDate(s, out d) ? d : throw new SqlError(241, "Conversion failed when converting date and/or time from character string.");
    }

    static string ToText(object v, SqlType src, int style)
    {
        if (src.IsDate && !(v is string s0 && !SqlType.TryParseDate(s0, out _)))
        {
            var d = Date(v);
            if (style < 0) style = src.Kind switch { K.Date => 23, K.Time => 8, K.DateTime2 => 121, _ => 0 };
            return style switch
            {
                0 or 100 => d.ToString("MMM ", Inv) + d.Day.ToString(Inv).PadLeft(2) + d.ToString(" yyyy ", Inv) + d.ToString("h:mm", Inv).PadLeft(5) + d.ToString("tt", Inv),
                1 => d.ToString("MM/dd/yy", Inv), 101 => d.ToString("MM/dd/yyyy", Inv), 2 => d.ToString("yy.MM.dd", Inv), 102 => d.ToString("yyyy.MM.dd", Inv),
                3 => d.ToString("dd/MM/yy", Inv), 103 => d.ToString("dd/MM/yyyy", Inv), 4 => d.ToString("dd.MM.yy", Inv), 104 => d.ToString("dd.MM.yyyy", Inv),
                5 => d.ToString("dd-MM-yy", Inv), 105 => d.ToString("dd-MM-yyyy", Inv), 6 => d.ToString("dd MMM yy", Inv), 106 => d.ToString("dd MMM yyyy", Inv),
                7 => d.ToString("MMM dd, yy", Inv), 107 => d.ToString("MMM dd, yyyy", Inv), 8 or 108 or 24 => d.ToString("HH:mm:ss", Inv),
                10 => d.ToString("MM-dd-yy", Inv), 110 => d.ToString("MM-dd-yyyy", Inv), 11 => d.ToString("yy/MM/dd", Inv), 111 => d.ToString("yyyy/MM/dd", Inv),
                12 => d.ToString("yyMMdd", Inv), 112 => d.ToString("yyyyMMdd", Inv), 13 or 113 => d.ToString("dd MMM yyyy HH:mm:ss:fff", Inv),
                14 or 114 => d.ToString("HH:mm:ss:fff", Inv), 20 or 120 => d.ToString("yyyy-MM-dd HH:mm:ss", Inv),
                21 or 121 or 25 => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv), 23 => d.ToString("yyyy-MM-dd", Inv),
                126 or 127 => d.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv), 131 or 130 => d.ToString("dd MMM yyyy hh:mm:ss:ffftt", Inv),
                _ => d.ToString(SqlType.DateFormat, Inv),
            };
        }
        if (v is double dbl)
        {
            if (src.Kind == K.Decimal) return ((decimal)dbl).ToString("F" + src.Scale, Inv);
            if (src.Kind is K.Money or K.SmallMoney) return style == 1 ? ((decimal)dbl).ToString("#,0.00", Inv) : style == 2 ? ((decimal)dbl).ToString("F4", Inv) : ((decimal)dbl).ToString("F2", Inv);
            if (src.Kind == K.Unknown && Math.Abs(dbl) < 1e15) return ((decimal)dbl).ToString(Inv);
            return FloatText(dbl, style);
        }
        if (v is long l && src.Kind == K.Decimal && src.Scale > 0) return ((decimal)l).ToString("F" + src.Scale, Inv);
        if (v is long l2 && src.Kind is K.Float or K.Real) return FloatText(l2, style);
        if (v is byte[] b) return style is 1 or 2 ? (style == 1 ? "0x" : "") + Convert.ToHexString(b) : TokenWriter.Ansi.GetString(b);
        return SqlType.AsText(v);
    }

    static string FloatText(double d, int style)
    {
        if (style is 1 or 2) return d.ToString(style == 1 ? "0.0000000E+000" : "0.000000000000000E+000", Inv);
        if (d == Math.Truncate(d) && Math.Abs(d) < 1e6) return d.ToString("0", Inv);
        string g = d.ToString("G6", Inv);
        return g.Contains('E') ? d.ToString("0.#####e+000", Inv) : g;
    }

    // ---- strings and numbers ----
    static long CharIndex(string find, string s, int start)
    {
        if (start < 1) start = 1;
        if (start > s.Length || find.Length == 0) return 0;
        int i = Fold(s).IndexOf(Fold(find), start - 1, StringComparison.Ordinal);
        return i + 1;
    }

    static string Substring(string s, int start, int len)
    {
        if (len < 0) throw new SqlError(537, "Invalid length parameter passed to the LEFT or SUBSTRING function.");
        int from = Math.Max(start, 1), to = Math.Min(start + len, s.Length + 1);
        return to <= from ? "" : s.Substring(from - 1, to - from);
    }

    /// <summary>A stable object id for a table, view or procedure name (OBJECT_ID, sysobjects.id).</summary>
    public static int ObjectId(string name)
    {
        unchecked
        {
            int h = 17;
            foreach (char ch in name.ToUpperInvariant()) h = h * 31 + ch;
            return (h & 0x3FFFFFFF) + 1000;
        }
    }

    static string Left(string s, int n) => n < 0 ? throw new SqlError(536, "Invalid length parameter passed to the left function.") : s.Length <= n ? s : s[..n];
    static string Right(string s, int n) => n < 0 ? throw new SqlError(536, "Invalid length parameter passed to the right function.") : s.Length <= n ? s : s[^n..];

    static string Stuff(string s, int start, int len, string repl)
    {
        if (start < 1 || start > s.Length || len < 0) return null;
        return s[..(start - 1)] + repl + (start - 1 + len >= s.Length ? "" : s[(start - 1 + len)..]);
    }

    static object Round(object v, int digits, bool truncate)
    {
        if (v is long l)
        {
            if (digits >= 0) return l;
            long f = (long)Math.Pow(10, -digits);
            return truncate ? l / f * f : (long)Math.Round((decimal)l / f, MidpointRounding.AwayFromZero) * f;
        }
        decimal d;
        try { d = v is string s ? decimal.Parse(s, Inv) : (decimal)Dbl(v); }
        catch (OverflowException) { return Math.Round(Dbl(v), Math.Clamp(digits, 0, 15)); }
        if (digits >= 0)
        {
            digits = Math.Min(digits, 28);
            if (truncate) { decimal f = (decimal)Math.Pow(10, Math.Min(digits, 15)); return (double)(Math.Truncate(d * f) / f); }
            return (double)Math.Round(d, digits, MidpointRounding.AwayFromZero);
        }
        decimal g = (decimal)Math.Pow(10, -digits);
        return (double)((truncate ? Math.Truncate(d / g) : Math.Round(d / g, MidpointRounding.AwayFromZero)) * g);
    }

    static int Checksum(object[] values)
    {
        unchecked
        {
            // FNV-1a over each value's UTF-8 text is case-sensitive, so 'a' and 'A' differ here.
            // SQL Server's CHECKSUM gives them one value under a case-insensitive collation, and
            // its numbers are not these.
            uint h = 2166136261;
            foreach (var v in values)
            {
                string s = Nul(v) ? "\u0001null" : v is double d ? d.ToString("R", Inv) : Str(v);
                foreach (byte b in Encoding.UTF8.GetBytes(s)) { h ^= b; h *= 16777619; }
                h ^= 0x1F; h *= 16777619;
            }
            return (int)h;
        }
    }

    static string Format(object v, string fmt, string culture, string source)
    {
        var ci = CultureInfo.GetCultureInfo(culture);
        var src = string.IsNullOrEmpty(source) ? SqlType.Unknown : SqlType.FromDecl("X " + source);
        if (v is string s && (src.IsDate || src.Kind == K.Unknown) && SqlType.TryParseDate(s, out var d)) return d.ToString(fmt, ci);
        if (v is long l) return l.ToString(fmt, ci);
        if (v is double dbl) return src.Kind is K.Decimal or K.Money or K.SmallMoney ? ((decimal)dbl).ToString(fmt, ci) : dbl.ToString(fmt, ci);
        return Str(v);
    }
}
