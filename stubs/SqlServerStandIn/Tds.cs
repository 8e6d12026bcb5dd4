using System.Globalization;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

// Builds a TDS token stream (little-endian unless noted).
sealed class TokenWriter
{
    /// <summary>
    /// Every string column is announced with this one fixed collation, where SQL Server sends each
    /// column's own.
    /// </summary>
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // Latin1_General_CI_AS
    static readonly DateTime Epoch1900 = new(1900, 1, 1);
    readonly MemoryStream ms = new();
    readonly BinaryWriter w;

    public TokenWriter() { w = new BinaryWriter(ms); }
    public byte[] ToArray() => ms.ToArray();

    public void U8(int v) => w.Write((byte)v);
    public void U16(int v) => w.Write((ushort)v);
    public void I32(int v) => w.Write(v);
    public void I64(long v) => w.Write(v);
    public void Bytes(byte[] b) => w.Write(b);
    public void BVarChar(string s) { U8(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void UsVarChar(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void BVarByte(byte[] b) { U8(b.Length); Bytes(b); }

    void WithLength(byte token, Action<TokenWriter> body)
    {
        var t = new TokenWriter();
        body(t);
        var b = t.ToArray();
        U8(token); U16(b.Length); Bytes(b);
    }

    public void EnvChange(int type, string newValue, string oldValue) =>
        WithLength(0xE3, t => { t.U8(type); t.BVarChar(newValue); t.BVarChar(oldValue); });

    public void EnvChange(int type, byte[] newValue, byte[] oldValue) =>
        WithLength(0xE3, t => { t.U8(type); t.BVarByte(newValue); t.BVarByte(oldValue); });

    public void Message(bool error, int number, int cls, string text, string server) =>
        WithLength(error ? (byte)0xAA : (byte)0xAB, t =>
        {
            // State and line number are always 1 and the procedure name is empty here; SQL Server
            // fills them from the failing statement.
            t.I32(number); t.U8(1); t.U8(cls); t.UsVarChar(text); t.BVarChar(server); t.BVarChar(""); t.I32(1);
        });

    public void LoginAck(uint tdsVersion, string program, int major, int minor, int build) =>
        WithLength(0xAD, t =>
        {
            t.U8(1); // interface: SQL
            t.U8((int)(tdsVersion >> 24)); t.U8((int)(tdsVersion >> 16)); t.U8((int)(tdsVersion >> 8)); t.U8((int)tdsVersion);
            t.BVarChar(program);
            t.U8(major); t.U8(minor); t.U8(build >> 8); t.U8(build);
        });

    public void Done(int token, int status, int curCmd, long rows) { U8(token); U16(status); U16(curCmd); I64(rows); }
    public void ReturnStatus(int value) { U8(0x79); I32(value); }

    public void ColMetadata(List<Column> cols)
    {
        U8(0x81); U16(cols.Count);
        foreach (var c in cols)
        {
            I32(0);  // user type
            // Every column is marked nullable whatever its data; SQL Server sets this flag from
            // the column's definition.
            U16(1);  // flags: nullable
            TypeInfo(c);
            BVarChar(c.Name);
        }
    }

    public void Row(List<Column> cols, object[] values)
    {
        U8(0xD1);
        for (int i = 0; i < cols.Count; i++) Value(cols[i], values[i]);
    }

    static int IntSize(string type) => type switch { "tinyint" => 1, "smallint" => 2, "int" => 4, _ => 8 };
    static int DecimalSize(int precision) => precision <= 9 ? 5 : precision <= 19 ? 9 : precision <= 28 ? 13 : 17;

    void TypeInfo(Column c)
    {
        switch (c.Type)
        {
            case "tinyint": case "smallint": case "int": case "bigint": U8(0x26); U8(IntSize(c.Type)); break;
            case "bit": U8(0x68); U8(1); break;
            case "float": U8(0x6D); U8(8); break;
            case "real": U8(0x6D); U8(4); break;
            case "money": U8(0x6E); U8(8); break;
            case "decimal": U8(0x6A); U8(DecimalSize(c.Precision)); U8(c.Precision); U8(c.Scale); break;
            case "datetime": U8(0x6F); U8(8); break;
            case "date": U8(0x28); break;
            // datetime2 always goes out at scale 7 with 8 bytes, whatever the column's scale; SQL
            // Server uses the column's own scale.
            case "datetime2": U8(0x2A); U8(7); break;
            // Non-max character and binary columns always declare 8000 bytes, where SQL Server
            // declares the column's own length, such as 100 for nvarchar(50).
            case "nvarchar": U8(0xE7); U16(c.Max ? 0xFFFF : 8000); Bytes(Collation); break;
            case "varchar": U8(0xA7); U16(c.Max ? 0xFFFF : 8000); Bytes(Collation); break;
            case "varbinary": U8(0xA5); U16(c.Max ? 0xFFFF : 8000); break;
            case "uniqueidentifier": U8(0x24); U8(16); break;
        }
    }

    void Value(Column c, object v)
    {
        bool variable = c.Type is "nvarchar" or "varchar" or "varbinary";
        if (v == null)
        {
            if (variable && c.Max) I64(-1);          // PLP NULL
            else if (variable) U16(0xFFFF);
            else U8(0);
            return;
        }
        switch (c.Type)
        {
            case "tinyint": case "smallint": case "int": case "bigint":
                int n = IntSize(c.Type);
                U8(n);
                Bytes(BitConverter.GetBytes((long)v)[..n]);
                break;
            case "bit": U8(1); U8((bool)v ? 1 : 0); break;
            case "float": U8(8); w.Write((double)v); break;
            case "real": U8(4); w.Write((float)(double)v); break;
            case "money":
                long m = (long)decimal.Round((decimal)v * 10000m);
                U8(8); I32((int)(m >> 32)); I32((int)m);
                break;
            case "decimal":
                {
                    decimal d = (decimal)v;
                    var mag = new BigInteger(decimal.Round(Math.Abs(d) * (decimal)Math.Pow(10, c.Scale)));
                    int size = DecimalSize(c.Precision);
                    var bytes = new byte[size - 1];
                    mag.ToByteArray(isUnsigned: true).CopyTo(bytes, 0);
                    U8(size); U8(d < 0 ? 0 : 1); Bytes(bytes);
                    break;
                }
            case "datetime":
                {
                    var t = (DateTime)v;
                    int days = (t.Date - Epoch1900).Days;
                    long ticks = (long)Math.Round(t.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond);
                    if (ticks >= 300L * 86400) { days++; ticks = 0; }
                    U8(8); I32(days); I32((int)ticks);
                    break;
                }
            case "date": U8(3); Date3((DateTime)v); break;
            case "datetime2":
                U8(8);
                Bytes(BitConverter.GetBytes(((DateTime)v).TimeOfDay.Ticks)[..5]);
                Date3((DateTime)v);
                break;
            case "nvarchar": Var(c, Encoding.Unicode.GetBytes((string)v)); break;
            case "varchar": Var(c, Encoding.Latin1.GetBytes((string)v)); break;
            case "varbinary": Var(c, (byte[])v); break;
            case "uniqueidentifier": U8(16); Bytes(((Guid)v).ToByteArray()); break;
        }
    }

    void Date3(DateTime t) => Bytes(BitConverter.GetBytes((t.Date - DateTime.MinValue).Days)[..3]);

    void Var(Column c, byte[] b)
    {
        if (!c.Max) { U16(b.Length); Bytes(b); return; }
        I64(b.Length);                      // PLP: total length, one chunk, terminator
        if (b.Length > 0) { I32(b.Length); Bytes(b); }
        I32(0);
    }
}

// Reads request data: RPC parameters with their TYPE_INFO.
sealed class Reader
{
    public readonly byte[] B;
    public int P;
    public Reader(byte[] b, int p) { B = b; P = p; }
    public bool End => P >= B.Length;
    public int U8() => B[P++];
    public int U16() { P += 2; return BitConverter.ToUInt16(B, P - 2); }
    public int I32() { P += 4; return BitConverter.ToInt32(B, P - 4); }
    public byte[] Take(int n) { var r = B[P..(P + n)]; P += n; return r; }
    public string Ucs2(int chars) => Encoding.Unicode.GetString(Take(chars * 2));

    static readonly DateTime Epoch1900 = new(1900, 1, 1);

    public object Value()
    {
        int type = U8();
        switch (type)
        {
            case 0x1F: return null;
            case 0x30: case 0x32: case 0x34: case 0x38: case 0x7F: case 0x3B: case 0x3E: case 0x3D: case 0x3C: case 0x7A: case 0x3A:
                int size = type switch { 0x30 or 0x32 => 1, 0x34 => 2, 0x38 or 0x3B or 0x7A or 0x3A => 4, _ => 8 };
                return Fixed(type, Take(size));
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                {
                    U8();
                    int n = U8();
                    return n == 0 ? null : Fixed(type, Take(n));
                }
            case 0x6A: case 0x6C:
                {
                    U8(); U8();
                    int scale = U8(), n = U8();
                    if (n == 0) return null;
                    var b = Take(n);
                    string digits = new BigInteger(b.AsSpan(1), isUnsigned: true).ToString().PadLeft(scale + 1, '0');
                    if (scale > 0) digits = digits.Insert(digits.Length - scale, ".");
                    return new Raw((b[0] == 0 ? "-" : "") + digits);
                }
            case 0x28:
                return U8() == 0 ? null : DateTime.MinValue.AddDays(Int(Take(3)));
            case 0x29: case 0x2A: case 0x2B:
                {
                    int scale = U8(), n = U8();
                    if (n == 0) return null;
                    var b = Take(n);
                    int timeLen = n - (type == 0x29 ? 0 : 3) - (type == 0x2B ? 2 : 0);
                    var time = TimeSpan.FromTicks(Int(b[..timeLen]) * (long)Math.Pow(10, 7 - scale));
                    if (type == 0x29) return new Raw(time.ToString());
                    var dt = DateTime.MinValue.AddDays(Int(b[timeLen..(timeLen + 3)])) + time;
                    return type == 0x2A ? dt : new Raw($"{dt:yyyy-MM-dd HH:mm:ss.fffffff} (UTC{BitConverter.ToInt16(b, n - 2):+0;-0} min)");
                }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
                {
                    int max = U16();
                    bool chars = type is not (0xA5 or 0xAD);
                    if (chars) Take(5);
                    byte[] b;
                    if (max == 0xFFFF) b = Plp();
                    else { int n = U16(); b = n == 0xFFFF ? null : Take(n); }
                    return Decode(type, b);
                }
            case 0x63: case 0x23: case 0x22:
                {
                    I32();
                    if (type != 0x22) Take(5);
                    int n = I32();
                    return Decode(type, n == -1 ? null : Take(n));
                }
            case 0xF1:
                if (U8() == 1) { Ucs2(U8()); Ucs2(U8()); Ucs2(U16()); }
                return Decode(0xE7, Plp());
            default:
                // Parameter types outside this switch, such as table-valued parameters, throw
                // here, while SQL Server accepts them.
                throw new NotSupportedException($"parameter type 0x{type:X2} not understood");
        }
    }

    static long Int(byte[] b) { var x = new byte[8]; b.CopyTo(x, 0); return BitConverter.ToInt64(x); }

    static object Decode(int type, byte[] b) => b == null ? null
        : type is 0xE7 or 0xEF or 0x63 ? Encoding.Unicode.GetString(b)
        : type is 0xA7 or 0xAF or 0x23 ? Encoding.Latin1.GetString(b)
        : b;

    byte[] Plp()
    {
        long total = BitConverter.ToInt64(Take(8));
        if (total == -1) return null;
        var ms = new MemoryStream();
        for (int n = I32(); n > 0; n = I32()) ms.Write(Take(n));
        return ms.ToArray();
    }

    static object Fixed(int type, byte[] b)
    {
        switch (type)
        {
            case 0x68: case 0x32: return b[0] != 0;
            case 0x6D: case 0x3B: case 0x3E: return b.Length == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
            case 0x24: return new Guid(b);
            case 0x6E: case 0x3C: case 0x7A:
                long money = b.Length == 4 ? BitConverter.ToInt32(b) : (long)BitConverter.ToInt32(b) << 32 | BitConverter.ToUInt32(b, 4);
                return new Raw((money / 10000m).ToString(CultureInfo.InvariantCulture));
            case 0x6F: case 0x3D: case 0x3A:
                if (b.Length == 4) return Epoch1900.AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2));
                return Epoch1900.AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3));
            case 0x26 or 0x30 when b.Length == 1: return (long)b[0]; // tinyint is unsigned
            default: return Int(b) << (64 - 8 * b.Length) >> (64 - 8 * b.Length); // sign-extend
        }
    }

    public static string Format(object v) => v switch
    {
        null => "NULL",
        string s => "N'" + s.Replace("'", "''") + "'",
        byte[] b => "0x" + Convert.ToHexString(b),
        bool x => x ? "1" : "0",
        DateTime d => $"'{d:yyyy-MM-dd HH:mm:ss.fff}'",
        Guid g => $"'{g}'",
        Raw r => r.Text,
        IFormattable f => f.ToString(null, CultureInfo.InvariantCulture),
        _ => v.ToString(),
    };
}

sealed record Raw(string Text);
