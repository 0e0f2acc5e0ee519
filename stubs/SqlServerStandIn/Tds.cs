// Stands in for SQL Server (a stub, not a product): the part of TDS 7.x that SqlClient uses.
// Packets, pre-login, LOGIN7, and the tokens of a response; values of the SQL Server types in and out.
using System.Buffers.Binary;
using System.Net.Sockets;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

public static class PacketType
{
    public const byte SqlBatch = 1, Rpc = 3, Reply = 4, Attention = 6, TransactionManager = 14, Login7 = 16, PreLogin = 18;
}

/// <summary>Reads whole TDS messages (one or more packets up to end-of-message) from the socket.</summary>
public class TdsStream(NetworkStream net)
{
    public int PacketSize = 4096;
    public byte LastStatus;

    void ReadExactly(byte[] buf, int count)
    {
        int got = 0;
        while (got < count)
        {
            int n = net.Read(buf, got, count - got);
            if (n == 0) throw new EndOfStreamException();
            got += n;
        }
    }

    /// <summary>Returns the message type and its payload; the status of the first packet is kept in LastStatus.</summary>
    public (byte Type, byte[] Data) ReadMessage()
    {
        var ms = new MemoryStream();
        var head = new byte[8];
        byte type = 0;
        bool first = true;
        while (true)
        {
            ReadExactly(head, 8);
            int len = BinaryPrimitives.ReadUInt16BigEndian(head.AsSpan(2));
            var body = new byte[len - 8];
            ReadExactly(body, body.Length);
            if (first) { type = head[0]; LastStatus = head[1]; first = false; }
            ms.Write(body);
            if ((head[1] & 1) != 0) return (type, ms.ToArray());
        }
    }

    public void WriteMessage(byte type, byte[] data)
    {
        int max = PacketSize - 8, off = 0;
        byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - off);
            var pkt = new byte[n + 8];
            pkt[0] = type;
            pkt[1] = (byte)(off + n >= data.Length ? 1 : 0);
            BinaryPrimitives.WriteUInt16BigEndian(pkt.AsSpan(2), (ushort)(n + 8));
            // Bytes 4 and 5 of the header, the SPID, stay 0 in every packet. SQL Server puts the
            // session's SPID in the packets it sends.
            pkt[6] = id++;
            Array.Copy(data, off, pkt, 8, n);
            net.Write(pkt);
            off += n;
        } while (off < data.Length);
        net.Flush();
    }
}

/// <summary>Builds the tokens of a response.</summary>
public class TokenWriter
{
    readonly MemoryStream ms = new();
    readonly BinaryWriter w;
    public static readonly Encoding Ansi;
    /// <summary>
    /// Every char, varchar, nchar and nvarchar column and return value is sent with this one
    /// collation. SQL Server sends the collation of each column.
    /// </summary>
    public static readonly byte[] Collation = [0x09, 0x04, 0xF0, 0x00, 0x00]; // Latin1_General_CI_AI (LCID 1033, code page 1252)

    static TokenWriter()
    {
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
        Ansi = Encoding.GetEncoding(1252);
    }

    public TokenWriter() { w = new BinaryWriter(ms, Encoding.Unicode); }
    public bool Empty => ms.Length == 0;
    public byte[] Take() { var b = ms.ToArray(); ms.SetLength(0); return b; }

    void BVarChar(string s) { s ??= ""; w.Write((byte)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }
    void UsVarChar(string s) { s ??= ""; w.Write((ushort)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }

    /// <summary>Writes a token whose body starts with a 2-byte length.</summary>
    void Sized(byte token, Action<BinaryWriter> body)
    {
        var inner = new MemoryStream();
        var bw = new BinaryWriter(inner, Encoding.Unicode);
        body(bw);
        w.Write(token);
        w.Write((ushort)inner.Length);
        w.Write(inner.ToArray());
    }

    public void EnvChange(byte type, string newValue, string oldValue) => Sized(0xE3, b =>
    {
        b.Write(type);
        b.Write((byte)newValue.Length); b.Write(Encoding.Unicode.GetBytes(newValue));
        b.Write((byte)oldValue.Length); b.Write(Encoding.Unicode.GetBytes(oldValue));
    });

    public void EnvChangeBytes(byte type, byte[] newValue, byte[] oldValue) => Sized(0xE3, b =>
    {
        b.Write(type);
        b.Write((byte)newValue.Length); b.Write(newValue);
        b.Write((byte)oldValue.Length); b.Write(oldValue);
    });

    public void LoginAck(uint tdsVersion) => Sized(0xAD, b =>
    {
        b.Write((byte)1);
        b.Write(BitConverter.GetBytes(tdsVersion).Reverse().ToArray());
        const string name = "Microsoft SQL Server";
        b.Write((byte)name.Length); b.Write(Encoding.Unicode.GetBytes(name));
        b.Write(new byte[] { 13, 0, 0x0F, 0xA0 }); // reports itself as 13.0.4000
    });

    public void Message(bool error, int number, byte state, byte severity, string text, string proc = "", int line = 1) => Sized(error ? (byte)0xAA : (byte)0xAB, b =>
    {
        b.Write(number); b.Write(state); b.Write(severity);
        b.Write((ushort)text.Length); b.Write(Encoding.Unicode.GetBytes(text));
        // The server name is always this fixed text, where SQL Server sends its own server name.
        b.Write((byte)"SqlServerStandIn".Length); b.Write(Encoding.Unicode.GetBytes("SqlServerStandIn"));
        b.Write((byte)proc.Length); b.Write(Encoding.Unicode.GetBytes(proc));
        b.Write(line);
    });

    public const ushort DoneMore = 1, DoneError = 2, DoneCount = 0x10, DoneAttn = 0x20;
    public const ushort CmdSelect = 0xC1, CmdInsert = 0xC3, CmdDelete = 0xC4, CmdUpdate = 0xC5;

    public void Done(byte token, ushort status, ushort curCmd, long rows)
    {
        w.Write(token); w.Write(status); w.Write(curCmd); w.Write(rows);
    }

    public void ReturnStatus(int value) { w.Write((byte)0x79); w.Write(value); }

    public void ColMetadata(IReadOnlyList<(string Name, SqlType Type)> cols)
    {
        w.Write((byte)0x81);
        w.Write((ushort)cols.Count);
        foreach (var (name, type) in cols)
        {
            w.Write(0); // user type
            // Every column is flagged nullable, where SQL Server sets the flag from each column's
            // own nullability.
            w.Write((ushort)0x09); // nullable, updateable-unknown
            TypeInfo(type);
            BVarChar(name);
        }
    }

    public void Row(IReadOnlyList<(string Name, SqlType Type)> cols, object[] values)
    {
        w.Write((byte)0xD1);
        for (int i = 0; i < cols.Count; i++) Value(cols[i].Type, values[i]);
    }

    public void ReturnValue(int ordinal, string name, SqlType type, object value)
    {
        w.Write((byte)0xAC);
        w.Write((ushort)ordinal);
        BVarChar(name);
        w.Write((byte)1);
        w.Write(0);
        w.Write((ushort)0x09);
        TypeInfo(type);
        Value(type, value);
    }

    static bool IsMax(SqlType t) => t.Len < 0 || (t.IsUnicode ? t.Len > 4000 : t.Len > 8000);

    void TypeInfo(SqlType t)
    {
        switch (t.Kind)
        {
            case K.Bit: w.Write((byte)0x68); w.Write((byte)1); break;
            case K.TinyInt: w.Write((byte)0x26); w.Write((byte)1); break;
            case K.SmallInt: w.Write((byte)0x26); w.Write((byte)2); break;
            case K.BigInt: w.Write((byte)0x26); w.Write((byte)8); break;
            case K.Decimal: w.Write((byte)0x6A); w.Write((byte)17); w.Write(Math.Max((byte)1, t.Prec)); w.Write(t.Scale); break;
            case K.Money: w.Write((byte)0x6E); w.Write((byte)8); break;
            case K.SmallMoney: w.Write((byte)0x6E); w.Write((byte)4); break;
            case K.Float: w.Write((byte)0x6D); w.Write((byte)8); break;
            case K.Real: w.Write((byte)0x6D); w.Write((byte)4); break;
            case K.DateTime: w.Write((byte)0x6F); w.Write((byte)8); break;
            case K.SmallDateTime: w.Write((byte)0x6F); w.Write((byte)4); break;
            case K.Date: w.Write((byte)0x28); break;
            // Time and datetime2 are always described with scale 7, whatever Scale holds, and
            // Value always writes 5 time bytes for them. SQL Server sends the declared scale and
            // sizes the value by it.
            case K.Time: w.Write((byte)0x29); w.Write((byte)7); break;
            case K.DateTime2: w.Write((byte)0x2A); w.Write((byte)7); break;
            case K.Guid: w.Write((byte)0x24); w.Write((byte)16); break;
            case K.Char: case K.VarChar:
                w.Write(t.Kind == K.Char && !IsMax(t) ? (byte)0xAF : (byte)0xA7);
                w.Write(IsMax(t) ? (ushort)0xFFFF : (ushort)Math.Max(1, t.Len)); w.Write(Collation); break;
            case K.NChar: case K.NVarChar:
                w.Write(t.Kind == K.NChar && !IsMax(t) ? (byte)0xEF : (byte)0xE7);
                w.Write(IsMax(t) ? (ushort)0xFFFF : (ushort)(Math.Max(1, t.Len) * 2)); w.Write(Collation); break;
            case K.Binary: case K.VarBinary:
                w.Write(t.Kind == K.Binary && !IsMax(t) ? (byte)0xAD : (byte)0xA5);
                w.Write(IsMax(t) ? (ushort)0xFFFF : (ushort)Math.Max(1, t.Len)); break;
            // Int and Unknown both fall here, so a value of no known type is described as int. SQL
            // Server describes a sql_variant column as type 0x62.
            default: w.Write((byte)0x26); w.Write((byte)4); break; // int
        }
    }

    void Value(SqlType t, object v)
    {
        if (t.IsString || t.IsBinary)
        {
            byte[] bytes = v == null ? null : t.IsBinary ? (byte[])v : (t.IsUnicode ? Encoding.Unicode : Ansi).GetBytes((string)v);
            if (IsMax(t))
            {
                if (bytes == null) { w.Write(ulong.MaxValue); return; }
                w.Write((ulong)bytes.Length);
                if (bytes.Length > 0) { w.Write(bytes.Length); w.Write(bytes); }
                w.Write(0);
            }
            else if (bytes == null) w.Write((ushort)0xFFFF);
            else { w.Write((ushort)bytes.Length); w.Write(bytes); }
            return;
        }
        if (v == null) { w.Write((byte)0); return; }
        switch (t.Kind)
        {
            case K.Bit: w.Write((byte)1); w.Write((bool)v ? (byte)1 : (byte)0); break;
            case K.TinyInt: w.Write((byte)1); w.Write((byte)v); break;
            case K.SmallInt: w.Write((byte)2); w.Write((short)v); break;
            case K.BigInt: w.Write((byte)8); w.Write((long)v); break;
            case K.Decimal:
            {
                decimal d = (decimal)v;
                var mant = new BigInteger(Math.Abs(d) * Pow10(t.Scale));
                var bytes = new byte[16];
                mant.TryWriteBytes(bytes, out _, isUnsigned: true);
                w.Write((byte)17); w.Write(d < 0 ? (byte)0 : (byte)1); w.Write(bytes);
                break;
            }
            case K.Money: case K.SmallMoney:
            {
                long m = (long)Math.Round((decimal)v * 10000m);
                if (t.Kind == K.SmallMoney) { w.Write((byte)4); w.Write((int)m); }
                else { w.Write((byte)8); w.Write((int)(m >> 32)); w.Write((int)m); }
                break;
            }
            case K.Float: w.Write((byte)8); w.Write((double)v); break;
            case K.Real: w.Write((byte)4); w.Write((float)v); break;
            case K.DateTime:
            {
                var d = (DateTime)v;
                int days = (d.Date - new DateTime(1900, 1, 1)).Days;
                long ticks = (long)Math.Round(d.TimeOfDay.Ticks / 10000.0 * 0.3);
                if (ticks >= 25920000) { days++; ticks = 0; }
                w.Write((byte)8); w.Write(days); w.Write((uint)ticks);
                break;
            }
            case K.SmallDateTime:
            {
                var d = (DateTime)v;
                w.Write((byte)4); w.Write((ushort)(d.Date - new DateTime(1900, 1, 1)).Days); w.Write((ushort)d.TimeOfDay.TotalMinutes);
                break;
            }
            case K.Date: w.Write((byte)3); Write3(((DateTime)v).Date.Ticks / TimeSpan.TicksPerDay); break;
            case K.Time: w.Write((byte)5); Write5(((DateTime)v).TimeOfDay.Ticks); break;
            case K.DateTime2: w.Write((byte)8); Write5(((DateTime)v).TimeOfDay.Ticks); Write3(((DateTime)v).Date.Ticks / TimeSpan.TicksPerDay); break;
            case K.Guid: w.Write((byte)16); w.Write(((Guid)v).ToByteArray()); break;
            default: w.Write((byte)4); w.Write(Convert.ToInt32(v)); break;
        }
    }

    void Write3(long x) { w.Write((byte)x); w.Write((byte)(x >> 8)); w.Write((byte)(x >> 16)); }
    void Write5(long x) { for (int i = 0; i < 5; i++) w.Write((byte)(x >> (8 * i))); }

    static decimal Pow10(int n) { decimal r = 1; for (int i = 0; i < n; i++) r *= 10; return r; }
}

/// <summary>Reads the payload of a client message: strings, TYPE_INFO and parameter values.</summary>
public class PayloadReader(byte[] data, int pos = 0)
{
    public int Pos = pos;
    public bool AtEnd => Pos >= data.Length;
    public byte Byte() => data[Pos++];
    public byte Peek() => data[Pos];
    public ushort UShort() { var v = BinaryPrimitives.ReadUInt16LittleEndian(data.AsSpan(Pos)); Pos += 2; return v; }
    public int Int() { var v = BinaryPrimitives.ReadInt32LittleEndian(data.AsSpan(Pos)); Pos += 4; return v; }
    public long Long() { var v = BinaryPrimitives.ReadInt64LittleEndian(data.AsSpan(Pos)); Pos += 8; return v; }
    public byte[] Bytes(int n) { var b = data.AsSpan(Pos, n).ToArray(); Pos += n; return b; }
    public string Unicode(int chars) { var s = Encoding.Unicode.GetString(data, Pos, chars * 2); Pos += chars * 2; return s; }
    public string BVarChar() => Unicode(Byte());
    public string UsVarChar() => Unicode(UShort());

    /// <summary>Skips ALL_HEADERS and returns the transaction descriptor found there (0 if none).</summary>
    public long AllHeaders()
    {
        int start = Pos, total = Int();
        long descriptor = 0;
        while (Pos < start + total)
        {
            int hlen = Int();
            int htype = UShort();
            if (htype == 2) descriptor = BinaryPrimitives.ReadInt64LittleEndian(data.AsSpan(Pos));
            Pos += hlen - 6;
        }
        Pos = start + total;
        return descriptor;
    }

    /// <summary>Reads TYPE_INFO then the value of a parameter; returns the SQL Server type and the CLR value.</summary>
    public (SqlType Type, object Value) TypedValue()
    {
        byte tok = Byte();
        switch (tok)
        {
            case 0x1F: return (SqlType.Int, null); // NULLTYPE
            case 0x30: return (new SqlType(K.TinyInt), Byte());
            case 0x32: return (SqlType.Bit, Byte() != 0);
            case 0x34: return (new SqlType(K.SmallInt), (short)UShort());
            case 0x38: return (SqlType.Int, Int());
            case 0x7F: return (SqlType.BigInt, Long());
            case 0x3E: return (SqlType.Float, BitConverter.Int64BitsToDouble(Long()));
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F:
            {
                byte max = Byte(), len = Byte();
                SqlType t = tok switch
                {
                    0x26 => max switch { 1 => new SqlType(K.TinyInt), 2 => new SqlType(K.SmallInt), 8 => SqlType.BigInt, _ => SqlType.Int },
                    0x68 => SqlType.Bit,
                    0x6D => max == 4 ? new SqlType(K.Real) : SqlType.Float,
                    0x6E => new SqlType(max == 4 ? K.SmallMoney : K.Money),
                    _ => max == 4 ? new SqlType(K.SmallDateTime) : SqlType.DateTime,
                };
                if (len == 0) return (t, null);
                object v = tok switch
                {
                    0x26 => len switch { 1 => (object)Byte(), 2 => (short)UShort(), 8 => Long(), _ => Int() },
                    0x68 => Byte() != 0,
                    0x6D => len == 4 ? BitConverter.Int32BitsToSingle(Int()) : BitConverter.Int64BitsToDouble(Long()),
                    0x6E => len == 4 ? Int() / 10000m : (((long)Int() << 32) | (uint)Int()) / 10000m,
                    _ => len == 4 ? new DateTime(1900, 1, 1).AddDays(UShort()).AddMinutes(UShort())
                        : new DateTime(1900, 1, 1).AddDays(Int()).AddTicks((long)Math.Round((uint)Int() / 0.3) * 10000),
                };
                return (t, v);
            }
            case 0x6A: case 0x6C: case 0x37: case 0x3F:
            {
                Byte(); byte prec = Byte(), scale = Byte(), len = Byte();
                var t = new SqlType(K.Decimal, 17, prec, scale);
                if (len == 0) return (t, null);
                bool pos = Byte() == 1;
                var mant = new BigInteger(Bytes(len - 1), isUnsigned: true);
                decimal d = (decimal)mant;
                for (int i = 0; i < scale; i++) d /= 10;
                return (t, pos ? d : -d);
            }
            case 0x28: { byte len = Byte(); return (SqlType.Date, len == 0 ? null : new DateTime(Read3() * TimeSpan.TicksPerDay)); }
            case 0x29: case 0x2A: case 0x2B:
            {
                byte scale = Byte(), len = Byte();
                var t = new SqlType(tok == 0x29 ? K.Time : K.DateTime2, 0, 0, scale);
                if (len == 0) return (t, null);
                int tlen = scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                long units = 0;
                for (int i = 0; i < tlen; i++) units |= (long)Byte() << (8 * i);
                long ticks = units * (long)Math.Pow(10, 7 - scale);
                if (tok == 0x29) return (t, new DateTime(1900, 1, 1).AddTicks(ticks));
                var d = new DateTime(Read3() * TimeSpan.TicksPerDay + ticks);
                // The offset is added to the UTC time and then dropped, so a datetimeoffset
                // parameter arrives as a datetime2 in local time. SQL Server keeps the value
                // together with its offset.
                if (tok == 0x2B) { short offMin = (short)UShort(); d = d.AddMinutes(offMin); }
                return (t, d);
            }
            case 0x24: { Byte(); byte len = Byte(); return (SqlType.Guid, len == 0 ? null : new Guid(Bytes(16))); }
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
            {
                ushort max = UShort();
                bool unicode = tok is 0xE7 or 0xEF, binary = tok is 0xA5 or 0xAD;
                // The five collation bytes are skipped, and non-Unicode text is always decoded as
                // code page 1252. SQL Server decodes it by the collation the client sent.
                if (!binary) Bytes(5);
                K kind = tok switch { 0xA7 => K.VarChar, 0xAF => K.Char, 0xE7 => K.NVarChar, 0xEF => K.NChar, 0xA5 => K.VarBinary, _ => K.Binary };
                var t = new SqlType(kind, max == 0xFFFF ? -1 : unicode ? max / 2 : max);
                byte[] raw;
                if (max == 0xFFFF) raw = Plp();
                else { ushort len = UShort(); raw = len == 0xFFFF ? null : Bytes(len); }
                return (t, raw == null ? null : binary ? raw : (unicode ? Encoding.Unicode : TokenWriter.Ansi).GetString(raw));
            }
            case 0x23: case 0x63: case 0x22: // TEXT, NTEXT, IMAGE
            {
                Int();
                if (tok != 0x22) Bytes(5);
                int len = Int();
                byte[] raw = len < 0 ? null : Bytes(len);
                var t = tok == 0x22 ? SqlType.VarBinMax : new SqlType(tok == 0x63 ? K.NVarChar : K.VarChar, -1);
                return (t, raw == null ? null : tok == 0x22 ? raw : (tok == 0x63 ? Encoding.Unicode : TokenWriter.Ansi).GetString(raw));
            }
            case 0xF1: // XML
            {
                if (Byte() != 0) { BVarChar(); BVarChar(); UsVarChar(); }
                var raw = Plp();
                return (SqlType.NVarMax, raw == null ? null : Encoding.Unicode.GetString(raw));
            }
            // Any other type, such as sql_variant (0x62) or a table-valued parameter (0xF3), ends
            // in this error here. SQL Server accepts both.
            default: throw new SqlError(8016, $"The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Type 0x{tok:X2} is not supported by the stand-in.");
        }
    }

    long Read3() => Byte() | (Byte() << 8) | (Byte() << 16);

    byte[] Plp()
    {
        ulong total = (ulong)Long();
        if (total == ulong.MaxValue) return null;
        var ms = new MemoryStream();
        while (true)
        {
            int chunk = Int();
            if (chunk == 0) break;
            ms.Write(data, Pos, chunk);
            Pos += chunk;
        }
        return ms.ToArray();
    }
}
