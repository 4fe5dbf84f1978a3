// Part of the SQL Server stand-in: TDS data types, read from RPC parameters and written in results.
using System.Globalization;
using System.Text;

/// <summary>
/// Converts between .NET values and TDS wire types: TypeOf picks a Kind per result column,
/// WriteType and Write emit it, and Read decodes one RPC parameter.
/// </summary>
enum Kind { Int4, Int8, Float, NVarChar, NVarCharMax, VarBinary }

static class TdsValue
{
    static readonly byte[] Collation = [0x09, 0x04, 0xD0, 0x00, 0x34];

    /// <summary>The column's type from its values, or from its declared type when all are null.</summary>
    public static Kind TypeOf(Result r, int i)
    {
        // Unlike SQL Server, whose result columns carry one fixed type, this infers the type from
        // the row values, so the same column can come out as Int4 or Int8 depending on the data.
        var values = r.Rows.Select(row => row[i]).Where(v => v != null).ToList();
        if (values.Count == 0)
        {
            var declared = r.Declared[i].ToUpperInvariant();
            return declared.Contains("INT") ? Kind.Int4
                : new[] { "REAL", "FLOA", "DOUB", "DEC", "NUM", "MONEY" }.Any(declared.Contains) ? Kind.Float
                : declared.Contains("BLOB") || declared.Contains("BINARY") || declared.Contains("IMAGE") ? Kind.VarBinary
                : Kind.NVarChar;
        }
        if (values.All(v => v is long)) return values.All(v => (long)v is >= int.MinValue and <= int.MaxValue) ? Kind.Int4 : Kind.Int8;
        if (values.All(v => v is long or double)) return Kind.Float;
        if (values.All(v => v is byte[])) return Kind.VarBinary;
        return values.Any(v => Text(v).Length > 4000) ? Kind.NVarCharMax : Kind.NVarChar;
    }

    static string Text(object v) => v is byte[] b ? Convert.ToHexString(b) : Convert.ToString(v, CultureInfo.InvariantCulture);

    public static void WriteType(BinaryWriter w, Kind kind)
    {
        switch (kind)
        {
            case Kind.Int4: w.Write((byte)0x26); w.Write((byte)4); break;
            case Kind.Int8: w.Write((byte)0x26); w.Write((byte)8); break;
            case Kind.Float: w.Write((byte)0x6D); w.Write((byte)8); break;
            case Kind.VarBinary: w.Write((byte)0xA5); w.Write((ushort)0xFFFF); break;
            default: w.Write((byte)0xE7); w.Write(kind == Kind.NVarChar ? (ushort)8000 : (ushort)0xFFFF); w.Write(Collation); break;
        }
    }

    public static void Write(BinaryWriter w, Kind kind, object v)
    {
        switch (kind)
        {
            case Kind.Int4 or Kind.Int8 or Kind.Float when v == null: w.Write((byte)0); break;
            case Kind.Int4: w.Write((byte)4); w.Write((int)(long)v); break;
            case Kind.Int8: w.Write((byte)8); w.Write((long)v); break;
            case Kind.Float: w.Write((byte)8); w.Write(Convert.ToDouble(v, CultureInfo.InvariantCulture)); break;
            case Kind.NVarChar when v == null: w.Write((ushort)0xFFFF); break;
            case Kind.NVarChar:
                var text = Encoding.Unicode.GetBytes(Text(v));
                w.Write((ushort)text.Length); w.Write(text); break;
            default:
                if (v == null) { w.Write(ulong.MaxValue); break; }
                var data = kind == Kind.VarBinary ? (byte[])v : Encoding.Unicode.GetBytes(Text(v));
                w.Write((ulong)data.Length);
                if (data.Length > 0) { w.Write(data.Length); w.Write(data); }
                w.Write(0);
                break;
        }
    }

    /// <summary>Reads a TYPE_INFO and its value, as an RPC parameter carries them.</summary>
    public static object Read(BinaryReader r)
    {
        var type = r.ReadByte();
        switch (type)
        {
            case 0x26 or 0x68 or 0x6D:
            {
                r.ReadByte();
                var b = r.ReadBytes(r.ReadByte());
                return b.Length switch
                {
                    0 => null,
                    1 => (long)b[0],
                    2 => (long)BitConverter.ToInt16(b),
                    4 when type == 0x6D => (double)BitConverter.ToSingle(b),
                    4 => (long)BitConverter.ToInt32(b),
                    _ when type == 0x6D => BitConverter.ToDouble(b),
                    _ => BitConverter.ToInt64(b),
                };
            }
            case 0xE7 or 0xEF or 0xA7 or 0xAF or 0xA5 or 0xAD:
            {
                var max = r.ReadUInt16();
                if (type is 0xE7 or 0xEF or 0xA7 or 0xAF) r.ReadBytes(5);
                byte[] data;
                if (max == 0xFFFF)
                {
                    var total = r.ReadUInt64();
                    if (total == ulong.MaxValue) return null;
                    var plp = new MemoryStream();
                    for (var chunk = r.ReadInt32(); chunk > 0; chunk = r.ReadInt32()) plp.Write(r.ReadBytes(chunk));
                    data = plp.ToArray();
                }
                else
                {
                    var length = r.ReadUInt16();
                    if (length == 0xFFFF) return null;
                    data = r.ReadBytes(length);
                }
                return type switch { 0xE7 or 0xEF => Encoding.Unicode.GetString(data), 0xA7 or 0xAF => Encoding.Latin1.GetString(data), _ => data };
            }
            // Other parameter types, such as dates or bit, throw here, while SQL Server accepts
            // them.
            default: throw new IOException($"parameter type 0x{type:X2}");
        }
    }
}
