// Stand-in for SQL Server: SQL Server data types on the wire. Reads typed RPC parameters and writes
// result sets (COLMETADATA + ROW tokens) with the SQL Server type each SQLite column stands for.
using System.Globalization;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

/// <summary>
/// Converts between SQLite values and the SQL Server wire (TDS) form. The public ReadParamValue
/// decodes one typed RPC parameter once, then rewinds to re-read its type header for the declared
/// ST and scale, and leaves the reader just past the value. ToSqlite reshapes a decoded value for
/// storage. ColumnType picks an ST and scale for each result column, and WriteColMetadata must be
/// sent before the WriteRow calls, which encode each value by the same column list.
/// </summary>
enum ST { Int, BigInt, SmallInt, TinyInt, Bit, Float, Real, DateTime, Decimal, NVarChar, NVarCharMax, VarBinary, VarBinaryMax, Guid }

static class TdsTypes
{
    static readonly DateTime Base1900 = new(1900, 1, 1);
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    public const string DateFormat = "yyyy-MM-dd HH:mm:ss.fff";

    // ---- parameters ----

    /// <summary>A parameter's value; st and scale tell its declared type, for an output parameter's answer.</summary>
    public static object ReadParamValue(TdsReader r, out ST st, out int scale)
    {
        int start = r.Pos;
        var v = ReadParamValue(r);
        int end = r.Pos;
        r.Pos = start;
        int type = r.B();
        int len = type is 0x26 or 0x68 or 0x6D or 0x6E or 0x6F or 0x24 or 0x6A or 0x6C ? r.B() : 0;
        int max = type is 0xE7 or 0xA5 or 0xEF or 0xA7 or 0xAF or 0xAD ? r.U16() : 0;
        scale = type is 0x6A or 0x6C ? r.Bytes(2)[1] : type is 0x3C or 0x7A or 0x6E ? 4 : 0;
        if (type == 0x26) type = len switch { 8 => 0x7F, 2 => 0x34, 1 => 0x30, _ => 0x38 };
        if (type == 0x6D) type = len == 4 ? 0x3B : 0x3E;
        st = type switch
        {
            0x38 => ST.Int, 0x7F => ST.BigInt, 0x34 => ST.SmallInt, 0x30 => ST.TinyInt,
            0x32 or 0x68 => ST.Bit,
            0x3E => ST.Float, 0x3B => ST.Real,
            0x3D or 0x3A or 0x6F or 0x28 or 0x2A or 0x2B => ST.DateTime,
            0x6A or 0x6C or 0x3C or 0x7A or 0x6E => ST.Decimal,
            0x24 => ST.Guid,
            0xA5 or 0xAD => max == 0xFFFF ? ST.VarBinaryMax : ST.VarBinary,
            0x22 => ST.VarBinaryMax,
            0x63 or 0x23 or 0xF1 => ST.NVarCharMax,
            _ => max == 0xFFFF ? ST.NVarCharMax : ST.NVarChar,
        };
        r.Pos = end;
        return v;
    }

    static object ReadParamValue(TdsReader r)
    {
        int type = r.B();
        switch (type)
        {
            case 0x1F: return DBNull.Value;
            case 0x30: return (long)r.B();
            case 0x32: return r.B() != 0;
            case 0x34: return (long)(short)r.U16();
            case 0x38: return (long)r.I32();
            case 0x7F: return r.I64();
            case 0x3B: return (double)BitConverter.Int32BitsToSingle(r.I32());
            case 0x3E: return BitConverter.Int64BitsToDouble(r.I64());
            case 0x3D: return ReadDateTime(r, 8);
            case 0x3A: return ReadDateTime(r, 4);
            case 0x3C: return ReadMoney(r, 8);
            case 0x7A: return ReadMoney(r, 4);
        }
        switch (type)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                {
                    r.B();
                    int len = r.B();
                    if (len == 0) return DBNull.Value;
                    return type switch
                    {
                        0x26 => len switch { 1 => (long)r.B(), 2 => (long)(short)r.U16(), 4 => (long)r.I32(), _ => r.I64() },
                        0x68 => r.B() != 0,
                        0x6D => len == 4 ? (double)BitConverter.Int32BitsToSingle(r.I32()) : BitConverter.Int64BitsToDouble(r.I64()),
                        0x6E => ReadMoney(r, len),
                        0x6F => ReadDateTime(r, len),
                        _ => new Guid(r.Bytes(16)),
                    };
                }
            case 0x6A: case 0x6C:
                {
                    r.B(); r.B(); int scale = r.B();
                    int len = r.B();
                    if (len == 0) return DBNull.Value;
                    int sign = r.B();
                    var mag = new BigInteger(r.Bytes(len - 1), isUnsigned: true);
                    decimal v = (decimal)mag / (decimal)BigInteger.Pow(10, scale);
                    return sign == 0 ? -v : v;
                }
            case 0x28:
                {
                    int len = r.B();
                    if (len == 0) return DBNull.Value;
                    return DateTime.MinValue.AddDays(ReadUInt(r, 3));
                }
            case 0x29: case 0x2A: case 0x2B:
                {
                    int scale = r.B();
                    int len = r.B();
                    if (len == 0) return DBNull.Value;
                    int timeLen = scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                    long units = (long)ReadUInt(r, timeLen);
                    var time = TimeSpan.FromTicks(units * (long)Math.Pow(10, 7 - scale));
                    if (type == 0x29) return time;
                    var dt = DateTime.MinValue.AddDays(ReadUInt(r, 3)).Add(time);
                    if (type == 0x2B) { short off = (short)r.U16(); return new DateTimeOffset(dt.AddMinutes(off), TimeSpan.FromMinutes(off)); }
                    return dt;
                }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
                {
                    int max = r.U16();
                    bool text = type is 0xE7 or 0xEF or 0xA7 or 0xAF;
                    // The five collation bytes are skipped, so varchar and text values are always
                    // decoded as Latin-1 in this stub, whereas SQL Server decodes them by the
                    // collation's code page.
                    if (text) r.Bytes(5);
                    byte[] data;
                    if (max == 0xFFFF) data = r.Plp();
                    else { int len = r.U16(); data = len == 0xFFFF ? null : r.Bytes(len); }
                    if (data == null) return DBNull.Value;
                    if (type is 0xE7 or 0xEF) return Encoding.Unicode.GetString(data);
                    if (type is 0xA7 or 0xAF) return Encoding.Latin1.GetString(data);
                    return data;
                }
            case 0x63: case 0x23: case 0x22:
                {
                    r.I32();
                    if (type != 0x22) r.Bytes(5);
                    int len = r.I32();
                    if (len < 0) return DBNull.Value;
                    var data = r.Bytes(len);
                    return type == 0x63 ? Encoding.Unicode.GetString(data) : type == 0x23 ? Encoding.Latin1.GetString(data) : data;
                }
            case 0xF1:
                {
                    if (r.B() != 0) { r.BVarChar(); r.BVarChar(); r.UsVarChar(); }
                    var data = r.Plp();
                    return data == null ? DBNull.Value : Encoding.Unicode.GetString(data);
                }
        }
        // Parameter types not handled above, such as sql_variant (0x62) or table-valued parameters
        // (0xF3), end in this error in this stub, while SQL Server accepts them.
        throw new TSqlError(8016, $"The parameter type 0x{type:X2} is not supported.");
    }

    static ulong ReadUInt(TdsReader r, int n)
    {
        ulong v = 0;
        for (int i = 0; i < n; i++) v |= (ulong)r.B() << (8 * i);
        return v;
    }

    static DateTime ReadDateTime(TdsReader r, int len)
    {
        if (len == 4) { int days = r.U16(); int mins = r.U16(); return Base1900.AddDays(days).AddMinutes(mins); }
        int d = r.I32(); uint t = r.U32();
        return Base1900.AddDays(d).AddMilliseconds(Math.Round(t * 10 / 3.0));
    }

    static decimal ReadMoney(TdsReader r, int len)
    {
        long v = len == 4 ? r.I32() : ((long)r.I32() << 32) | r.U32();
        return v / 10000m;
    }

    /// <summary>A parameter value as SQLite stores it.</summary>
    public static object ToSqlite(object v) => v switch
    {
        null => DBNull.Value,
        bool b => b ? 1L : 0L,
        DateTime d => d.ToString(DateFormat, CultureInfo.InvariantCulture),
        DateTimeOffset o => o.DateTime.ToString(DateFormat, CultureInfo.InvariantCulture),
        TimeSpan ts => ts.ToString(),
        decimal m => (double)m,
        Guid g => g.ToString().ToUpperInvariant(),
        int i => (long)i,
        _ => v,
    };

    // ---- result sets ----

    static readonly Regex DateLike = new(@"^\d{4}-\d{2}-\d{2}[ T]\d{2}:\d{2}(:\d{2}(\.\d+)?)?$", RegexOptions.Compiled);

    /// <summary>The SQL Server type of a result column: from its declared type, else from its values.</summary>
    public static (ST type, int scale) ColumnType(string decl, List<object[]> rows, int col)
    {
        decl = (decl ?? "").ToLowerInvariant().Replace("\"", "").Replace("[", "").Replace("]", "").Trim();
        int scale = 0;
        var m = Regex.Match(decl, @"\(\s*\d+\s*,\s*(\d+)\s*\)");
        if (m.Success) scale = int.Parse(m.Groups[1].Value);
        string baseType = Regex.Replace(decl, @"\(.*$", "").Trim();
        // Every date-like declaration, including date, datetime2 and datetimeoffset, maps to
        // ST.DateTime and so goes out as datetime, and time falls to NVarChar. SQL Server sends
        // each of these as its own wire type.
        ST? t = baseType switch
        {
            "int" or "integer" => ST.Int,
            "bigint" => ST.BigInt,
            "smallint" => ST.SmallInt,
            "tinyint" => ST.TinyInt,
            "bit" => ST.Bit,
            "float" or "double" or "double precision" => ST.Float,
            "real" => ST.Real,
            "datetime" or "smalldatetime" or "datetime2" or "date" or "datetimeoffset" => ST.DateTime,
            "decimal" or "numeric" => ST.Decimal,
            "money" or "smallmoney" => ST.Decimal,
            "uniqueidentifier" => ST.Guid,
            "varbinary" or "binary" or "image" or "blob" or "timestamp" or "rowversion" => ST.VarBinary,
            "" => null,
            _ when baseType.Contains("char") || baseType.Contains("text") || baseType == "sysname" || baseType == "xml" || baseType == "time" => ST.NVarChar,
            _ => null,
        };
        // Money and smallmoney columns are reported as decimal with scale 4, not as the money
        // types that SQL Server sends.
        if (baseType is "money" or "smallmoney") scale = 4;
        if (t == ST.Decimal && !m.Success) scale = rows.Select(r => r[col]).Select(DecimalScale).DefaultIfEmpty(0).Max();
        if (t != null && rows.All(r => Fits(t.Value, r[col]))) return (Widen(t.Value, rows, col), scale);
        return (Infer(rows, col), 0);
    }

    static int DecimalScale(object v)
    {
        if (v is double d) { var s = ((decimal)d).ToString(CultureInfo.InvariantCulture); int i = s.IndexOf('.'); return i < 0 ? 0 : Math.Min(10, s.Length - i - 1); }
        if (v is string str && decimal.TryParse(str, NumberStyles.Float, CultureInfo.InvariantCulture, out var dm)) return DecimalScale((double)dm);
        return 0;
    }

    static ST Widen(ST t, List<object[]> rows, int col)
    {
        if (t == ST.NVarChar && rows.Any(r => r[col] is string s && s.Length > 4000)) return ST.NVarCharMax;
        if (t == ST.VarBinary && rows.Any(r => r[col] is byte[] b && b.Length > 8000)) return ST.VarBinaryMax;
        return t;
    }

    static bool Fits(ST t, object v)
    {
        if (v is DBNull || v == null) return true;
        switch (t)
        {
            case ST.Int: return v is long l && l >= int.MinValue && l <= int.MaxValue;
            case ST.BigInt: return v is long;
            case ST.SmallInt: return v is long s && s >= short.MinValue && s <= short.MaxValue;
            case ST.TinyInt: return v is long b && b >= 0 && b <= 255;
            case ST.Bit: return v is long || (v is string s2 && (bool.TryParse(s2, out _) || s2 == "0" || s2 == "1")) || v is double;
            case ST.Float: case ST.Real: return v is long || v is double;
            case ST.Decimal: return v is long || v is double || (v is string ds && decimal.TryParse(ds, NumberStyles.Float, CultureInfo.InvariantCulture, out _));
            case ST.DateTime: return v is string d && ParseDate(d) != null;
            case ST.Guid: return (v is string g && Guid.TryParse(g, out _)) || (v is byte[] gb && gb.Length == 16);
            case ST.VarBinary: return v is byte[];
            default: return true;
        }
    }

    static ST Infer(List<object[]> rows, int col)
    {
        var vals = rows.Select(r => r[col]).Where(v => v is not DBNull && v != null).ToList();
        if (vals.Count == 0) return ST.Int;
        if (vals.All(v => v is long)) return vals.All(v => Fits(ST.Int, v)) ? ST.Int : ST.BigInt;
        if (vals.All(v => v is long || v is double)) return ST.Float;
        if (vals.All(v => v is byte[])) return vals.Any(v => ((byte[])v).Length > 8000) ? ST.VarBinaryMax : ST.VarBinary;
        if (vals.All(v => v is string s && DateLike.IsMatch(s) && ParseDate(s) != null)) return ST.DateTime;
        return vals.Any(v => Convert.ToString(v, CultureInfo.InvariantCulture).Length > 4000) ? ST.NVarCharMax : ST.NVarChar;
    }

    public static DateTime? ParseDate(string s)
    {
        string[] formats = { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm" };
        if (DateTime.TryParseExact(s.Trim(), formats, CultureInfo.InvariantCulture, DateTimeStyles.None, out var d)) return d;
        if (DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, out d)) return d;
        return null;
    }

    public static void WriteColMetadata(TdsWriter w, List<(string name, ST type, int scale)> cols)
    {
        w.B(0x81); w.U16(cols.Count);
        foreach (var (name, type, scale) in cols)
        {
            // Flags 0x09 set the nullable bit for every column, whatever its declaration, whereas
            // SQL Server reports NOT NULL columns as not nullable.
            w.I32(0); w.U16(0x09);
            WriteTypeInfo(w, type, scale);
            w.BVarChar(name.Length > 128 ? name.Substring(0, 128) : name);
        }
    }

    /// <summary>RETURNVALUE: an output parameter's value after the call.</summary>
    public static void WriteReturnValue(TdsWriter w, int ordinal, string name, ST type, int scale, object value)
    {
        w.B(0xAC); w.U16(ordinal); w.BVarChar(name); w.B(1); w.I32(0); w.U16(0x09);
        WriteTypeInfo(w, type, scale);
        var cols = new List<(string, ST, int)> { (name, type, scale) };
        var row = new TdsWriter();
        WriteRow(row, cols, new[] { ToSqlite(value) });
        w.Bytes(row.Ms.ToArray().AsSpan(1).ToArray());
    }

    static void WriteTypeInfo(TdsWriter w, ST type, int scale)
    {
        {
            switch (type)
            {
                case ST.Int: w.B(0x26); w.B(4); break;
                case ST.BigInt: w.B(0x26); w.B(8); break;
                case ST.SmallInt: w.B(0x26); w.B(2); break;
                case ST.TinyInt: w.B(0x26); w.B(1); break;
                case ST.Bit: w.B(0x68); w.B(1); break;
                case ST.Float: w.B(0x6D); w.B(8); break;
                case ST.Real: w.B(0x6D); w.B(4); break;
                case ST.DateTime: w.B(0x6F); w.B(8); break;
                // Decimal columns always go out with precision 38, whatever precision was
                // declared.
                case ST.Decimal: w.B(0x6A); w.B(17); w.B(38); w.B(scale); break;
                case ST.Guid: w.B(0x24); w.B(16); break;
                // Every nvarchar column is declared with the 8000-byte maximum and every varbinary
                // column with 8000, not with the declared length that SQL Server would report.
                case ST.NVarChar: w.B(0xE7); w.U16(8000); w.Bytes(Collation); break;
                case ST.NVarCharMax: w.B(0xE7); w.U16(0xFFFF); w.Bytes(Collation); break;
                case ST.VarBinary: w.B(0xA5); w.U16(8000); break;
                case ST.VarBinaryMax: w.B(0xA5); w.U16(0xFFFF); break;
            }
        }
    }

    public static void WriteRow(TdsWriter w, List<(string name, ST type, int scale)> cols, object[] row)
    {
        w.B(0xD1);
        for (int i = 0; i < cols.Count; i++)
        {
            var v = row[i];
            var (_, type, scale) = cols[i];
            bool isNull = v is DBNull || v == null;
            switch (type)
            {
                case ST.Int: case ST.BigInt: case ST.SmallInt: case ST.TinyInt:
                    if (isNull) { w.B(0); break; }
                    long l = Convert.ToInt64(v, CultureInfo.InvariantCulture);
                    if (type == ST.Int) { w.B(4); w.I32((int)l); }
                    else if (type == ST.BigInt) { w.B(8); w.I64(l); }
                    else if (type == ST.SmallInt) { w.B(2); w.U16((short)l); }
                    else { w.B(1); w.B((byte)l); }
                    break;
                case ST.Bit:
                    if (isNull) { w.B(0); break; }
                    w.B(1); w.B(ToBool(v) ? 1 : 0);
                    break;
                case ST.Float:
                    if (isNull) { w.B(0); break; }
                    w.B(8); w.I64(BitConverter.DoubleToInt64Bits(Convert.ToDouble(v, CultureInfo.InvariantCulture)));
                    break;
                case ST.Real:
                    if (isNull) { w.B(0); break; }
                    w.B(4); w.I32(BitConverter.SingleToInt32Bits(Convert.ToSingle(v, CultureInfo.InvariantCulture)));
                    break;
                case ST.DateTime:
                    if (isNull) { w.B(0); break; }
                    var d = ParseDate((string)v).Value;
                    var days = (d.Date - Base1900).Days;
                    long ticks = (long)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3);
                    if (ticks >= 25920000) { days++; ticks = 0; }
                    w.B(8); w.I32(days); w.I32((int)ticks);
                    break;
                case ST.Decimal:
                    if (isNull) { w.B(0); break; }
                    decimal dv = v is string ds ? decimal.Parse(ds, NumberStyles.Float, CultureInfo.InvariantCulture) : Convert.ToDecimal(v, CultureInfo.InvariantCulture);
                    var big = new BigInteger(Math.Round(dv * (decimal)Math.Pow(10, scale)));
                    var mag = BigInteger.Abs(big).ToByteArray(isUnsigned: true);
                    var buf = new byte[16]; mag.AsSpan(0, Math.Min(16, mag.Length)).CopyTo(buf);
                    w.B(17); w.B(big.Sign < 0 ? 0 : 1); w.Bytes(buf);
                    break;
                case ST.Guid:
                    if (isNull) { w.B(0); break; }
                    w.B(16); w.Bytes(v is byte[] gb ? gb : Guid.Parse((string)v).ToByteArray());
                    break;
                case ST.NVarChar: case ST.VarBinary:
                    if (isNull) { w.U16(0xFFFF); break; }
                    var bytes = type == ST.NVarChar ? Encoding.Unicode.GetBytes(Text(v)) : (byte[])v;
                    w.U16(bytes.Length); w.Bytes(bytes);
                    break;
                case ST.NVarCharMax: case ST.VarBinaryMax:
                    if (isNull) { w.I64(-1); break; }
                    var pb = type == ST.NVarCharMax ? Encoding.Unicode.GetBytes(Text(v)) : (byte[])v;
                    w.I64(pb.Length);
                    if (pb.Length > 0) { w.I32(pb.Length); w.Bytes(pb); }
                    w.I32(0);
                    break;
            }
        }
    }

    static bool ToBool(object v) => v switch
    {
        long l => l != 0,
        double d => d != 0,
        string s => s == "1" || (bool.TryParse(s, out var b) && b),
        _ => false,
    };

    static string Text(object v) => v switch
    {
        double d => d.ToString("R", CultureInfo.InvariantCulture),
        byte[] b => Convert.ToHexString(b),
        _ => Convert.ToString(v, CultureInfo.InvariantCulture),
    };
}
