// SQL Server stand-in for this machine: typed RPC parameters (TYPE_INFO + value) to Npgsql values.
using System.Numerics;
using System.Text;
using NpgsqlTypes;

namespace TdsServer;

static class Params
{
    public static PVal Read(byte[] p, ref int o)
    {
        byte type = p[o++];
        switch (type)
        {
            case 0x30: return new PVal(NpgsqlDbType.Smallint, (short)p[o++]);
            case 0x34: { var v = BitConverter.ToInt16(p, o); o += 2; return new PVal(NpgsqlDbType.Smallint, v); }
            case 0x38: { var v = BitConverter.ToInt32(p, o); o += 4; return new PVal(NpgsqlDbType.Integer, v); }
            case 0x7F: { var v = BitConverter.ToInt64(p, o); o += 8; return new PVal(NpgsqlDbType.Bigint, v); }
            case 0x32: return new PVal(NpgsqlDbType.Smallint, (short)(p[o++] != 0 ? 1 : 0));
            case 0x3E: { var v = BitConverter.ToDouble(p, o); o += 8; return new PVal(NpgsqlDbType.Double, v); }
            case 0x3B: { var v = BitConverter.ToSingle(p, o); o += 4; return new PVal(NpgsqlDbType.Real, v); }
            case 0x3D: { var v = DateTime8(p, o); o += 8; return new PVal(NpgsqlDbType.Timestamp, v); }
            case 0x3A: { var v = DateTime4(p, o); o += 4; return new PVal(NpgsqlDbType.Timestamp, v); }
            case 0x3C: { var v = Money8(p, o); o += 8; return new PVal(NpgsqlDbType.Numeric, v); }
            case 0x7A: { var v = BitConverter.ToInt32(p, o) / 10000m; o += 4; return new PVal(NpgsqlDbType.Numeric, v); }
            case 0x26: // INTN
                {
                    o++; int len = p[o++];
                    object v = len switch { 0 => null, 1 => (short)p[o], 2 => BitConverter.ToInt16(p, o), 4 => BitConverter.ToInt32(p, o), _ => BitConverter.ToInt64(p, o) };
                    var t = len switch { 8 => NpgsqlDbType.Bigint, 4 => NpgsqlDbType.Integer, _ => NpgsqlDbType.Smallint };
                    o += len; return new PVal(t, v);
                }
            case 0x68: { o++; int len = p[o++]; object v = len == 0 ? null : (short)(p[o] != 0 ? 1 : 0); o += len; return new PVal(NpgsqlDbType.Smallint, v); }
            case 0x6D:
                {
                    o++; int len = p[o++];
                    object v = len == 0 ? null : len == 4 ? (double)BitConverter.ToSingle(p, o) : BitConverter.ToDouble(p, o);
                    o += len; return new PVal(NpgsqlDbType.Double, v);
                }
            case 0x6E:
                {
                    o++; int len = p[o++];
                    object v = len == 0 ? null : len == 4 ? BitConverter.ToInt32(p, o) / 10000m : Money8(p, o);
                    o += len; return new PVal(NpgsqlDbType.Numeric, v);
                }
            case 0x6F:
                {
                    o++; int len = p[o++];
                    object v = len == 0 ? null : len == 4 ? DateTime4(p, o) : DateTime8(p, o);
                    o += len; return new PVal(NpgsqlDbType.Timestamp, v);
                }
            case 0x6A: case 0x6C:
                {
                    o++; byte prec = p[o++]; byte scale = p[o++]; int len = p[o++];
                    object v = null;
                    if (len > 0)
                    {
                        bool pos = p[o] == 1;
                        var mag = new BigInteger(p.AsSpan(o + 1, len - 1), isUnsigned: true);
                        decimal d = (decimal)mag;
                        for (int i = 0; i < scale; i++) d /= 10;
                        v = pos ? d : -d;
                    }
                    o += len; return new PVal(NpgsqlDbType.Numeric, v);
                }
            case 0x24:
                {
                    o++; int len = p[o++];
                    object v = len == 0 ? null : new Guid(p.AsSpan(o, 16));
                    o += len; return new PVal(NpgsqlDbType.Uuid, v);
                }
            case 0x28: // date
                {
                    int len = p[o++];
                    // A date parameter is passed as a timestamp at midnight here, whereas SQL
                    // Server's date carries no time of day.
                    object v = len == 0 ? null : new DateTime(1, 1, 1).AddDays(p[o] | (p[o + 1] << 8) | (p[o + 2] << 16));
                    o += len; return new PVal(NpgsqlDbType.Timestamp, v);
                }
            case 0x29: case 0x2A: case 0x2B: // time, datetime2, datetimeoffset
                {
                    byte scale = p[o++]; int len = p[o++];
                    object v = null;
                    if (len > 0)
                    {
                        int tlen = scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                        long t = 0; for (int i = tlen - 1; i >= 0; i--) t = (t << 8) | p[o + i];
                        for (int i = scale; i < 7; i++) t *= 10;
                        // A time parameter becomes a timestamp on 1900-01-01 here, whereas SQL
                        // Server keeps it as a time of day with no date.
                        if (type == 0x29) v = new DateTime(1900, 1, 1).AddTicks(t);
                        else
                        {
                            int days = p[o + tlen] | (p[o + tlen + 1] << 8) | (p[o + tlen + 2] << 16);
                            // For datetimeoffset, the offset bytes after the date are never read,
                            // so the value loses the offset that SQL Server keeps.
                            v = new DateTime(1, 1, 1).AddDays(days).AddTicks(t);
                        }
                    }
                    o += len; return new PVal(NpgsqlDbType.Timestamp, v);
                }
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: // (n)varchar, (n)char
                {
                    // The five collation bytes are skipped, and non-Unicode text is always decoded
                    // as Latin-1. SQL Server decodes it by the code page of the parameter's
                    // collation.
                    int max = BitConverter.ToUInt16(p, o); o += 2; o += 5;
                    bool uni = type == 0xE7 || type == 0xEF;
                    byte[] b = max == 0xFFFF ? Plp(p, ref o) : Short(p, ref o);
                    object v = b == null ? null : uni ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
                    return new PVal(NpgsqlDbType.Unknown, v);
                }
            case 0xA5: case 0xAD: // varbinary, binary
                {
                    int max = BitConverter.ToUInt16(p, o); o += 2;
                    byte[] b = max == 0xFFFF ? Plp(p, ref o) : Short(p, ref o);
                    return new PVal(NpgsqlDbType.Bytea, b);
                }
            case 0x23: case 0x63: case 0x22: // text, ntext, image
                {
                    o += 4;
                    if (type != 0x22) o += 5;
                    int len = BitConverter.ToInt32(p, o); o += 4;
                    byte[] b = null;
                    if (len != -1) { b = p.AsSpan(o, len).ToArray(); o += len; }
                    if (type == 0x22) return new PVal(NpgsqlDbType.Bytea, b);
                    object v = b == null ? null : type == 0x63 ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
                    return new PVal(NpgsqlDbType.Unknown, v);
                }
            case 0xF1: // xml
                {
                    o++;
                    byte[] b = Plp(p, ref o);
                    return new PVal(NpgsqlDbType.Unknown, b == null ? null : Encoding.Unicode.GetString(b));
                }
        }
        throw new TdsError("unsupported parameter type 0x" + type.ToString("X2"));
    }

    static byte[] Short(byte[] p, ref int o)
    {
        int len = BitConverter.ToUInt16(p, o); o += 2;
        if (len == 0xFFFF) return null;
        var b = p.AsSpan(o, len).ToArray(); o += len; return b;
    }

    static byte[] Plp(byte[] p, ref int o)
    {
        ulong total = BitConverter.ToUInt64(p, o); o += 8;
        if (total == ulong.MaxValue) return null;
        var ms = new MemoryStream();
        while (true)
        {
            int chunk = BitConverter.ToInt32(p, o); o += 4;
            if (chunk == 0) break;
            ms.Write(p, o, chunk); o += chunk;
        }
        return ms.ToArray();
    }

    static DateTime DateTime8(byte[] p, int o)
    {
        int days = BitConverter.ToInt32(p, o); uint ticks = BitConverter.ToUInt32(p, o + 4);
        long ms = (long)Math.Round(ticks * 10 / 3.0);
        return new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(ms);
    }

    static DateTime DateTime4(byte[] p, int o)
    {
        int days = BitConverter.ToUInt16(p, o); int mins = BitConverter.ToUInt16(p, o + 2);
        return new DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins);
    }

    static decimal Money8(byte[] p, int o)
    {
        long hi = BitConverter.ToInt32(p, o); uint lo = BitConverter.ToUInt32(p, o + 4);
        return ((hi << 32) | lo) / 10000m;
    }

    /// <summary>Parses "@a int,@b nvarchar(50) OUTPUT" into name -> declared type.</summary>
    public static Dictionary<string, string> ParseDecl(string decl)
    {
        var r = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        var toks = Lexer.Tree(Lexer.Lex(decl));
        for (int i = 0; i < toks.Count; i++)
            if (toks[i].K == TK.Var && i + 1 < toks.Count && toks[i + 1].IsIdent)
                r[toks[i].T] = toks[i + 1].T;
        return r;
    }

    public static NpgsqlDbType DbTypeOf(string pg) => pg switch
    {
        "uuid" => NpgsqlDbType.Uuid,
        "integer" => NpgsqlDbType.Integer,
        "bigint" => NpgsqlDbType.Bigint,
        "smallint" => NpgsqlDbType.Smallint,
        "double precision" => NpgsqlDbType.Double,
        "real" => NpgsqlDbType.Real,
        "timestamp(3)" => NpgsqlDbType.Timestamp,
        "date" => NpgsqlDbType.Date,
        "bytea" => NpgsqlDbType.Bytea,
        "citext" => NpgsqlDbType.Text,
        _ when pg.StartsWith("numeric") => NpgsqlDbType.Numeric,
        _ => NpgsqlDbType.Text
    };
}
