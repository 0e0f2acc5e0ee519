// Stands in for SQL Server (a stub, not a product): SQL Server column types, how they are kept in
// SQLite (declared type "AFFINITY tsqltype(p,s)") and how values move between SQLite, T-SQL and TDS.
using System.Globalization;

namespace SqlServerStandIn;

public enum K { Unknown, Bit, TinyInt, SmallInt, Int, BigInt, Decimal, Money, SmallMoney, Float, Real,
    DateTime, SmallDateTime, Date, Time, DateTime2, Char, VarChar, NChar, NVarChar, Binary, VarBinary, Guid }

/// <summary>A SQL Server type; Len -1 is (max).</summary>
public record SqlType(K Kind, int Len = 0, byte Prec = 0, byte Scale = 0)
{
    public static readonly SqlType Unknown = new(K.Unknown), Int = new(K.Int), BigInt = new(K.BigInt), Bit = new(K.Bit),
        Float = new(K.Float), DateTime = new(K.DateTime), Date = new(K.Date), Guid = new(K.Guid),
        NVarMax = new(K.NVarChar, -1), VarBinMax = new(K.VarBinary, -1), Identity = new(K.Decimal, 0, 38, 0);

    public bool IsString => Kind is K.Char or K.VarChar or K.NChar or K.NVarChar;
    public bool IsUnicode => Kind is K.NChar or K.NVarChar;
    public bool IsDate => Kind is K.DateTime or K.SmallDateTime or K.Date or K.DateTime2 or K.Time;
    public bool IsInteger => Kind is K.Bit or K.TinyInt or K.SmallInt or K.Int or K.BigInt;
    public bool IsNumeric => IsInteger || Kind is K.Decimal or K.Money or K.SmallMoney or K.Float or K.Real;
    public bool IsBinary => Kind is K.Binary or K.VarBinary;

    /// <summary>SQL Server's data type precedence (higher wins in an expression).</summary>
    public int Precedence => Kind switch
    {
        K.DateTime2 => 30, K.DateTime => 29, K.SmallDateTime => 28, K.Date => 27, K.Time => 26, K.Float => 25, K.Real => 24,
        K.Decimal => 23, K.Money => 22, K.SmallMoney => 21, K.BigInt => 20, K.Int => 19, K.SmallInt => 18, K.TinyInt => 17,
        K.Bit => 16, K.Guid => 14, K.NVarChar => 12, K.NChar => 11, K.VarChar => 10, K.Char => 9, K.VarBinary => 8, K.Binary => 7, _ => 0
    };

    static readonly Dictionary<string, K> Names = new(StringComparer.OrdinalIgnoreCase)
    {
        ["bit"] = K.Bit, ["tinyint"] = K.TinyInt, ["smallint"] = K.SmallInt, ["int"] = K.Int, ["integer"] = K.Int, ["bigint"] = K.BigInt,
        ["decimal"] = K.Decimal, ["numeric"] = K.Decimal, ["dec"] = K.Decimal, ["money"] = K.Money, ["smallmoney"] = K.SmallMoney,
        ["float"] = K.Float, ["real"] = K.Real, ["datetime"] = K.DateTime, ["smalldatetime"] = K.SmallDateTime, ["date"] = K.Date,
        ["time"] = K.Time, ["datetime2"] = K.DateTime2, ["datetimeoffset"] = K.DateTime2, ["char"] = K.Char, ["character"] = K.Char,
        ["varchar"] = K.VarChar, ["nchar"] = K.NChar, ["nvarchar"] = K.NVarChar, ["sysname"] = K.NVarChar, ["text"] = K.VarChar,
        ["ntext"] = K.NVarChar, ["xml"] = K.NVarChar, ["binary"] = K.Binary, ["varbinary"] = K.VarBinary, ["image"] = K.VarBinary,
        ["timestamp"] = K.Binary, ["rowversion"] = K.Binary, ["uniqueidentifier"] = K.Guid,
    };

    /// <summary>Builds a type from its T-SQL name and the numbers in its parentheses (-1 for max).</summary>
    public static SqlType FromName(string name, int[] args)
    {
        if (!Names.TryGetValue(name.Trim(), out var k)) throw new SqlError(2715, $"Column, parameter, or variable: Cannot find data type {name}.");
        string n = name.Trim().ToLowerInvariant();
        int a0 = args.Length > 0 ? args[0] : 0;
        return k switch
        {
            K.Decimal => new SqlType(k, 17, (byte)(args.Length > 0 ? a0 : 18), (byte)(args.Length > 1 ? args[1] : 0)),
            K.Char or K.VarChar or K.NChar or K.NVarChar or K.Binary or K.VarBinary =>
                new SqlType(k, n is "text" or "ntext" or "xml" or "image" ? -1 : n == "sysname" ? 128 : n is "timestamp" or "rowversion" ? 8 : args.Length > 0 ? a0 : 1),
            K.Time or K.DateTime2 => new SqlType(k, 0, 0, (byte)(args.Length > 0 ? a0 : 7)),
            _ => new SqlType(k),
        };
    }

    public string TsqlName => Kind switch
    {
        K.Decimal => $"decimal({Prec},{Scale})",
        K.Char or K.VarChar or K.NChar or K.NVarChar or K.Binary or K.VarBinary => $"{Kind.ToString().ToLowerInvariant()}({Len})",
        K.Guid => "uniqueidentifier", K.Unknown => "sql_variant",
        _ => Kind.ToString().ToLowerInvariant(),
    };

    public string Affinity => IsInteger ? "INTEGER" : Kind is K.Decimal or K.Money or K.SmallMoney or K.Float or K.Real ? "REAL"
        : IsBinary ? "BLOB" : "TEXT";

    /// <summary>The declared type of a SQLite column: the affinity word, then the SQL Server type.</summary>
    public string SqliteDecl => Affinity + " " + TsqlName;

    /// <summary>Reads a SQLite declared type back (written by SqliteDecl, or a plain SQLite type).</summary>
    public static SqlType FromDecl(string decl)
    {
        if (string.IsNullOrWhiteSpace(decl)) return Unknown;
        decl = decl.Trim();
        int sp = decl.IndexOf(' ');
        string rest = sp < 0 ? "" : decl[(sp + 1)..].Trim();
        if (rest.EndsWith(" identity", StringComparison.OrdinalIgnoreCase)) rest = rest[..^9];
        if (rest.Length == 0)
            return decl.ToUpperInvariant() switch
            {
                "INTEGER" => Int, "REAL" or "BLOB" or "TEXT" or "NUMERIC" => Unknown, // the values decide
                _ => TryName(decl),
            };
        return TryName(rest);
    }

    static SqlType TryName(string text)
    {
        int p = text.IndexOf('(');
        string name = p < 0 ? text : text[..p];
        int[] args = p < 0 ? [] : text[(p + 1)..].TrimEnd(')').Split(',').Select(s => s.Trim().Equals("max", StringComparison.OrdinalIgnoreCase) ? -1 : int.Parse(s.Trim())).ToArray();
        return Names.ContainsKey(name.Trim()) ? FromName(name, args) : Unknown;
    }

    // ---- values ----
    public const string DateFormat = "yyyy-MM-dd HH:mm:ss.fff";
    static readonly string[] DateFormats = ["yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd", "yyyyMMdd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF",
        "yyyyMMdd HH:mm:ss.FFFFFFF", "yyyyMMdd HH:mm", "yyyy-MM-dd HH:mm", "yyyy-MM-ddTHH:mm", "HH:mm:ss.FFFFFFF", "HH:mm", "yyyy/MM/dd", "yyyy/MM/dd HH:mm:ss.FFFFFFF"];

    public static bool TryParseDate(string s, out DateTime d)
    {
        s = s.Trim();
        if (System.DateTime.TryParseExact(s, DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces | DateTimeStyles.NoCurrentDateDefault, out d))
        {
            if (d.Year == 1 && d.Month == 1 && d.Day == 1 && s.Length <= 16 && s.Contains(':')) d = new DateTime(1900, 1, 1) + d.TimeOfDay;
            return true;
        }
        // Other text is read day first (dd/MM/yyyy), as SQL Server reads it for the program's Brazilian logins (DATEFORMAT dmy).
        return System.DateTime.TryParse(s, CultureInfo.GetCultureInfo("pt-BR"), DateTimeStyles.AllowWhiteSpaces, out d);
    }

    public static string DateText(DateTime d) => d.ToString(DateFormat, CultureInfo.InvariantCulture);

    /// <summary>A CLR value (from a client parameter) in the form SQLite keeps it.</summary>
    public static object ToStore(object v) => v switch
    {
        null or DBNull => null,
        bool b => b ? 1L : 0L,
        byte or sbyte or short or ushort or int or uint or long => Convert.ToInt64(v),
        decimal m => (double)m,
        float f => (double)f,
        DateTime d => DateText(d),
        DateTimeOffset o => DateText(o.DateTime),
        TimeSpan t => DateText(new DateTime(1900, 1, 1) + t),
        System.Guid g => g.ToString().ToUpperInvariant(),
        _ => v,
    };

    /// <summary>A SQLite value converted to this type, kept in SQLite form (assignments, variables).</summary>
    public object Coerce(object v)
    {
        if (v == null || v is DBNull || Kind == K.Unknown) return v is DBNull ? null : v;
        object c = ToClr(v);
        // Text longer than Len is cut with no error. With ANSI_WARNINGS on, SQL Server raises
        // error 8152 for a too-long value in an INSERT or UPDATE, and cuts silently only on
        // assignment to a variable.
        if (c is string s && Len > 0 && s.Length > Len) c = s[..Len];
        return ToStore(c);
    }

    /// <summary>A SQLite value converted to the CLR type that goes out over TDS for this type.</summary>
    public object ToClr(object v)
    {
        if (v == null || v is DBNull) return null;
        try
        {
            switch (Kind)
            {
                case K.Bit: return v is string bs ? bs.Trim() is "1" || bs.Trim().Equals("true", StringComparison.OrdinalIgnoreCase) : Convert.ToDouble(v, CultureInfo.InvariantCulture) != 0;
                // The byte cast is unchecked, so 300 gives 44 and -1 gives 255. SQL Server raises
                // an arithmetic overflow error for anything outside 0 to 255.
                case K.TinyInt: return (byte)ToInteger(v);
                case K.SmallInt: return checked((short)ToInteger(v));
                case K.Int: return checked((int)ToInteger(v));
                case K.BigInt: return ToInteger(v);
                // Only the scale is applied and Prec is not checked, so 12345.678 for decimal(5,2)
                // gives 12345.68. SQL Server raises arithmetic overflow error 8115 for that value.
                case K.Decimal: return Math.Round(ToDecimal(v), Scale, MidpointRounding.AwayFromZero);
                case K.Money: case K.SmallMoney: return Math.Round(ToDecimal(v), 4, MidpointRounding.AwayFromZero);
                case K.Float: return v is string fs ? double.Parse(fs.Trim(), CultureInfo.InvariantCulture) : Convert.ToDouble(v, CultureInfo.InvariantCulture);
                case K.Real: return v is string rs ? float.Parse(rs.Trim(), CultureInfo.InvariantCulture) : Convert.ToSingle(v, CultureInfo.InvariantCulture);
                case K.DateTime: case K.SmallDateTime: case K.Date: case K.DateTime2: case K.Time:
                    DateTime d = v is string ds ? (TryParseDate(ds, out var p) ? p : throw Fail(v))
                        : new DateTime(1900, 1, 1).AddDays(Convert.ToDouble(v, CultureInfo.InvariantCulture));
                    // Math.Round rounds a half to even, so 10:00:30 gives 10:00 while 10:01:30
                    // gives 10:02. SQL Server rounds 29.999 seconds and more up to the next
                    // minute, giving 10:01 and 10:02.
                    return Kind == K.Date ? d.Date : Kind == K.SmallDateTime ? d.Date.AddMinutes(Math.Round(d.TimeOfDay.TotalMinutes)) : d;
                case K.Char: case K.NChar:
                    string cs = AsText(v);
                    return Len > 0 && cs.Length < Len ? cs.PadRight(Len) : cs;
                case K.VarChar: case K.NVarChar: return AsText(v);
                case K.Binary: case K.VarBinary:
                    // An integer always becomes 8 bytes here, high byte first, so 1 gives
                    // 0x0000000000000001. SQL Server gives as many bytes as the source type has, 4
                    // for int.
                    return v is byte[] bb ? bb : v is string bt ? System.Text.Encoding.Latin1.GetBytes(bt) : BitConverter.GetBytes(ToInteger(v)).Reverse().ToArray();
                case K.Guid: return v is byte[] gb && gb.Length == 16 ? new System.Guid(gb) : System.Guid.Parse(AsText(v));
                default: return v;
            }
        }
        catch (SqlError) { throw; }
        catch (Exception) { throw Fail(v); }
    }

    SqlError Fail(object v) => v is string
        ? new SqlError(v is string && IsDate ? 241 : 245, IsDate ? "Conversion failed when converting date and/or time from character string."
            : $"Conversion failed when converting the varchar value '{v}' to data type {TsqlName}.")
        : new SqlError(8115, $"Arithmetic overflow error converting expression to data type {TsqlName}.");

    static long ToInteger(object v) => v switch
    {
        long l => l,
        double d => (long)Math.Truncate(d),
        string s => long.Parse(s.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture),
        _ => Convert.ToInt64(v, CultureInfo.InvariantCulture),
    };

    static decimal ToDecimal(object v) => v switch
    {
        long l => l,
        double d => (decimal)d,
        string s => decimal.Parse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture),
        _ => Convert.ToDecimal(v, CultureInfo.InvariantCulture),
    };

    public static string AsText(object v) => v switch
    {
        string s => s,
        double d => d.ToString("0.############", CultureInfo.InvariantCulture),
        byte[] b => System.Text.Encoding.Latin1.GetString(b),
        _ => Convert.ToString(v, CultureInfo.InvariantCulture),
    };
}

/// <summary>An error that goes back to the client as an ERROR token (SqlException on the client).</summary>
public class SqlError(int number, string message, byte severity = 16, byte state = 1) : Exception(message)
{
    public int Number { get; } = number;
    public byte Severity { get; } = severity;
    public byte State { get; } = state;
}
