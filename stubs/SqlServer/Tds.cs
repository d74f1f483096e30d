// Stand-in for SQL Server (TDS) over MariaDB: TDS packets, tokens and data types.
using System.Buffers.Binary;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

/// <summary>Reads little-endian TDS fields from a message body.</summary>
sealed class Rd
{
    public readonly byte[] B; public int P;
    public Rd(byte[] b, int p = 0) { B = b; P = p; }
    public bool More => P < B.Length;
    public byte U8() => B[P++];
    public ushort U16() { var v = BinaryPrimitives.ReadUInt16LittleEndian(B.AsSpan(P)); P += 2; return v; }
    public int I32() { var v = BinaryPrimitives.ReadInt32LittleEndian(B.AsSpan(P)); P += 4; return v; }
    public uint U32() => (uint)I32();
    public long I64() { var v = BinaryPrimitives.ReadInt64LittleEndian(B.AsSpan(P)); P += 8; return v; }
    public byte[] Bytes(int n) { var r = B.AsSpan(P, n).ToArray(); P += n; return r; }
    public string Uni(int chars) { var s = Encoding.Unicode.GetString(B, P, chars * 2); P += chars * 2; return s; }
    public string BVarChar() => Uni(U8());
}

/// <summary>Builds a TDS message and sends it in packets of the negotiated size.</summary>
sealed class Wr
{
    readonly MemoryStream m = new();
    readonly Stream net; readonly byte type;
    public int PacketSize = 4096; byte packetId = 1;
    public Wr(Stream net, byte type = 4) { this.net = net; this.type = type; }
    public void U8(int v) => m.WriteByte((byte)v);
    public void U16(int v) { Span<byte> b = stackalloc byte[2]; BinaryPrimitives.WriteUInt16LittleEndian(b, (ushort)v); m.Write(b); }
    public void I32(int v) { Span<byte> b = stackalloc byte[4]; BinaryPrimitives.WriteInt32LittleEndian(b, v); m.Write(b); }
    public void I64(long v) { Span<byte> b = stackalloc byte[8]; BinaryPrimitives.WriteInt64LittleEndian(b, v); m.Write(b); }
    public void Bytes(byte[] b) => m.Write(b);
    public void Uni(string s) => Bytes(Encoding.Unicode.GetBytes(s));
    public void BVarChar(string s) { s ??= ""; U8(s.Length); Uni(s); }
    public void USVarChar(string s) { s ??= ""; U16(s.Length); Uni(s); }

    /// <summary>Sends full packets; with final, sends the rest with the end-of-message flag.</summary>
    public void Flush(bool final)
    {
        int size = PacketSize - 8;
        var buf = m.GetBuffer(); int len = (int)m.Length, off = 0;
        while (len - off > size || (final && off < len) || (final && len == 0 && off == 0))
        {
            int n = Math.Min(size, len - off);
            bool last = final && off + n >= len;
            // The two process-ID bytes of every packet header are always zero, and the status byte
            // only ever carries the end-of-message bit, whereas SQL Server puts the session's
            // process ID into those header bytes.
            var hdr = new byte[] { type, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, packetId++, 0 };
            net.Write(hdr); net.Write(buf, off, n); off += n;
            if (last) break;
        }
        var rest = buf.AsSpan(off, len - off).ToArray();
        m.SetLength(0); m.Write(rest);
        if (final) net.Flush();
    }
    public void FlushIfBig() { if (m.Length > PacketSize * 4) Flush(false); }

    // ---- tokens ----
    public const int DoneFinal = 0, DoneMore = 1, DoneError = 2, DoneCount = 0x10, DoneAttn = 0x20;
    public void Done(byte token, int status, int curCmd, long count)
    { U8(token); U16(status); U16(curCmd); I64(count); }
    public void Message(bool info, int number, byte cls, string msg, string proc = "", int line = 1)
    {
        var body = new Wr(Stream.Null);
        // The state byte is always 1 and the server-name field is a fixed string here, while SQL
        // Server sends the state of the actual error and the name of its own instance.
        body.I32(number); body.U8(1); body.U8(cls); body.USVarChar(msg); body.BVarChar("WATERCOST"); body.BVarChar(proc); body.I32(line);
        var b = body.m.ToArray();
        U8(info ? 0xAB : 0xAA); U16(b.Length); Bytes(b);
    }
    public void EnvChange(byte kind, string nv, string ov)
    {
        var body = new Wr(Stream.Null); body.U8(kind); body.BVarChar(nv); body.BVarChar(ov);
        var b = body.m.ToArray(); U8(0xE3); U16(b.Length); Bytes(b);
    }
    public void EnvChangeBytes(byte kind, byte[] nv, byte[] ov)
    {
        var body = new Wr(Stream.Null); body.U8(kind); body.U8(nv.Length); body.Bytes(nv); body.U8(ov.Length); body.Bytes(ov);
        var b = body.m.ToArray(); U8(0xE3); U16(b.Length); Bytes(b);
    }
    public void LoginAck()
    {
        var body = new Wr(Stream.Null);
        // The TDS version and the program version in this acknowledgement are fixed bytes whatever
        // the client asked for in its login, whereas SQL Server answers with the version it
        // settled on and its own build.
        body.U8(1); body.Bytes(new byte[] { 0x73, 0x0B, 0x00, 0x03 }); body.BVarChar("Microsoft SQL Server");
        body.Bytes(new byte[] { 10, 50, 6, 64 });
        var b = body.m.ToArray(); U8(0xAD); U16(b.Length); Bytes(b);
    }
    public void ColMetadata(IList<Col> cols)
    {
        U8(0x81); U16(cols.Count);
        // Every column gets user type 0 and the same flag word, so nullability and the other
        // column flags come out alike for all columns, where SQL Server derives them from each
        // column's definition.
        foreach (var c in cols) { I32(0); U16(0x09); c.T.WriteInfo(this, true); BVarChar(c.Name); }
    }
    public void Row(IList<Col> cols, object[] vals)
    {
        U8(0xD1);
        for (int i = 0; i < cols.Count; i++) cols[i].T.WriteValue(this, vals[i]);
    }
    public void ReturnStatus(int v) { U8(0x79); I32(v); }
    public void ReturnValue(int ordinal, string name, TypeInfo t, object v)
    {
        U8(0xAC); U16(ordinal); BVarChar(name); U8(1); I32(0); U16(0x09); t.WriteInfo(this, false); t.WriteValue(this, v);
    }
}

sealed class Col
{
    public string Name; public TypeInfo T;
    public Col(string name, TypeInfo t) { Name = name; T = t; }
}

/// <summary>A TDS TYPE_INFO with reading and writing of values of that type.</summary>
sealed class TypeInfo
{
    public const byte IntN = 0x26, BitN = 0x68, FltN = 0x6D, DecN = 0x6A, NumN = 0x6C, MoneyN = 0x6E, DateTimeN = 0x6F,
        NVarChar = 0xE7, NChar = 0xEF, VarChar = 0xA7, Char = 0xAF, VarBin = 0xA5, Bin = 0xAD, Text = 0x23, NText = 0x63, Image = 0x22,
        Guid = 0x24, DateN = 0x28, TimeN = 0x29, DateTime2N = 0x2A, DtoN = 0x2B;
    /// <summary>LCID 0x0439, case-insensitive: a locale without an ANSI code page, so Mono's client sends
    /// varchar text in its default encoding, UTF-8, which keeps the private-use unit glyphs (U+E000) that
    /// SQL Server keeps in code page 936 and Mono's 936 encoder turns into "?".</summary>
    public static readonly byte[] DefaultCollation = { 0x39, 0x04, 0xD0, 0x00, 0x00 };
    public byte Type; public int MaxLen; public byte Prec, Scale; public byte[] Collation = DefaultCollation;

    public static TypeInfo Int(int len = 4) => new() { Type = IntN, MaxLen = len };
    public static TypeInfo NStr(int chars) => chars <= 0 || chars > 4000 ? new() { Type = NVarChar, MaxLen = 0xFFFF } : new() { Type = NVarChar, MaxLen = chars * 2 };
    public static TypeInfo Dec(int p, int s) { p = Math.Clamp(p, 1, 38); s = Math.Clamp(s, 0, p); return new() { Type = DecN, MaxLen = 17, Prec = (byte)p, Scale = (byte)s }; }
    public bool Plp => MaxLen == 0xFFFF && (Type == NVarChar || Type == VarChar || Type == VarBin);
    public bool IsString => Type is NVarChar or NChar or VarChar or Char or Text or NText or 0x27 or 0x2F;

    static readonly HashSet<byte> Fixed = new() { 0x30, 0x32, 0x34, 0x38, 0x3A, 0x3B, 0x3C, 0x3D, 0x3E, 0x7A, 0x7F, 0x1F };
    static int FixedLen(byte t) => t switch { 0x30 or 0x32 => 1, 0x34 => 2, 0x38 or 0x3A or 0x3B or 0x7A => 4, 0x1F => 0, _ => 8 };

    public static TypeInfo Read(Rd r)
    {
        var t = new TypeInfo { Type = r.U8() };
        byte ty = t.Type;
        if (Fixed.Contains(ty)) t.MaxLen = FixedLen(ty);
        else if (ty is IntN or BitN or FltN or MoneyN or DateTimeN or Guid or 0x25 or 0x2D) t.MaxLen = r.U8();
        else if (ty is 0x27 or 0x2F) { t.MaxLen = r.U8(); t.Collation = r.Bytes(5); }
        else if (ty is DecN or NumN or 0x37 or 0x3F) { t.MaxLen = r.U8(); t.Prec = r.U8(); t.Scale = r.U8(); }
        else if (ty == DateN) { }
        else if (ty is TimeN or DateTime2N or DtoN) t.Scale = r.U8();
        else if (ty is VarBin or Bin) t.MaxLen = r.U16();
        else if (ty is NVarChar or NChar or VarChar or Char) { t.MaxLen = r.U16(); t.Collation = r.Bytes(5); }
        else if (ty is Text or NText or Image) { t.MaxLen = r.I32(); if (ty != Image) t.Collation = r.Bytes(5); }
        else if (ty == 0xF1) { if (r.U8() != 0) { r.BVarChar(); r.BVarChar(); r.Uni(r.U16()); } t.MaxLen = 0xFFFF; }
        else throw new NotSupportedException($"TDS type 0x{ty:X2}");
        return t;
    }

    public void WriteInfo(Wr w, bool colMeta)
    {
        w.U8(Type);
        switch (Type)
        {
            case IntN: case BitN: case FltN: case MoneyN: case DateTimeN: case Guid: w.U8(MaxLen); break;
            case DecN: case NumN: w.U8(MaxLen); w.U8(Prec); w.U8(Scale); break;
            case DateN: break;
            case TimeN: case DateTime2N: case DtoN: w.U8(Scale); break;
            case VarBin: case Bin: w.U16(MaxLen); break;
            case NVarChar: case NChar: case VarChar: case Char: w.U16(MaxLen); w.Bytes(Collation); break;
            case Text: case NText: case Image:
                w.I32(MaxLen); if (Type != Image) w.Bytes(Collation);
                // Text, ntext and image columns name a fixed one-part table here instead of the
                // table the column comes from, which SQL Server sends.
                if (colMeta) { w.U8(1); w.USVarChar("t"); }
                break;
            default: if (!Fixed.Contains(Type)) throw new NotSupportedException($"TDS type 0x{Type:X2}"); break;
        }
    }

    public Encoding Enc => Type is NVarChar or NChar or NText ? Encoding.Unicode : CodePage(Collation);
    public static Encoding CodePage(byte[] coll)
    {
        int lcid = coll[0] | coll[1] << 8 | (coll[2] & 0x0F) << 16;
        int cp = coll[4] != 0 ? 1252 : lcid switch { 0x804 or 0x1004 => 936, 0x404 or 0xC04 or 0x1404 => 950, 0x411 => 932, 0x412 => 949, 0x439 => 65001, _ => 1252 };
        return Encoding.GetEncoding(cp);
    }

    static readonly DateTime Base1900 = new(1900, 1, 1);
    public object ReadValue(Rd r)
    {
        byte ty = Type; int len;
        if (Fixed.Contains(ty)) len = FixedLen(ty);
        else if (ty is Text or NText or Image) { len = r.I32(); if (len == -1) return DBNull.Value; }
        else if (ty is VarBin or Bin or NVarChar or NChar or VarChar or Char or 0xF1)
        {
            if (MaxLen == 0xFFFF)
            {
                long total = r.I64(); if (total == -1) return DBNull.Value;
                var ms = new MemoryStream();
                for (int n = r.I32(); n != 0; n = r.I32()) ms.Write(r.Bytes(n));
                return Decode(ms.ToArray());
            }
            len = r.U16(); if (len == 0xFFFF) return DBNull.Value;
        }
        else { len = r.U8(); if (len == 0) return DBNull.Value; }
        var b = r.Bytes(len);
        switch (ty)
        {
            case 0x30: return b[0];
            case 0x34: return BitConverter.ToInt16(b);
            case 0x38: return BitConverter.ToInt32(b);
            case 0x7F: return BitConverter.ToInt64(b);
            case IntN: return len switch { 1 => (object)b[0], 2 => BitConverter.ToInt16(b), 4 => BitConverter.ToInt32(b), _ => BitConverter.ToInt64(b) };
            case 0x32: case BitN: return b[0] != 0;
            case 0x3B: return BitConverter.ToSingle(b);
            case 0x3E: return BitConverter.ToDouble(b);
            case FltN: return len == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
            case 0x3C: case 0x7A: case MoneyN:
                long m = len == 4 ? BitConverter.ToInt32(b) : ((long)BitConverter.ToInt32(b, 0) << 32) | BitConverter.ToUInt32(b, 4);
                return m / 10000m;
            case 0x3D: case 0x3A: case DateTimeN:
                if (len == 4) return Base1900.AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2));
                return Base1900.AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3));
            case DecN: case NumN: case 0x37: case 0x3F:
                var mag = new BigInteger(b.AsSpan(1), isUnsigned: true);
                var d = (decimal)mag; int sc = Scale;
                while (sc > 28) { d /= 10; sc--; }
                d /= (decimal)Math.Pow(10, sc); d = decimal.Round(d, sc);
                return b[0] == 1 ? d : -d;
            case Guid: return new System.Guid(b);
            case DateN: return DateFrom3(b, 0);
            case TimeN: return TimeFrom(b, 0, len).TimeOfDay;
            case DateTime2N: return DateFrom3(b, len - 3).Add(TimeFrom(b, 0, len - 3).TimeOfDay);
            case DtoN: return DateFrom3(b, len - 5).Add(TimeFrom(b, 0, len - 5).TimeOfDay);
            default: return Decode(b);
        }
    }
    static DateTime DateFrom3(byte[] b, int o) => DateTime.MinValue.AddDays(b[o] | b[o + 1] << 8 | b[o + 2] << 16);
    DateTime TimeFrom(byte[] b, int o, int n)
    {
        long v = 0; for (int i = n - 1; i >= 0; i--) v = v << 8 | b[o + i];
        for (int s = Scale; s < 7; s++) v *= 10;
        return DateTime.MinValue.AddTicks(v);
    }
    object Decode(byte[] b) => Type is VarBin or Bin or Image or 0x25 or 0x2D ? b : Enc.GetString(b);

    public void WriteValue(Wr w, object v)
    {
        bool nul = v == null || v is DBNull;
        switch (Type)
        {
            case IntN:
                if (nul) { w.U8(0); return; }
                w.U8(MaxLen);
                long l = v is bool bb ? (bb ? 1 : 0) : Convert.ToInt64(v is ulong ul ? (long)ul : v, System.Globalization.CultureInfo.InvariantCulture);
                if (MaxLen == 1) w.U8((byte)l); else if (MaxLen == 2) w.U16((ushort)(short)l); else if (MaxLen == 4) w.I32(unchecked((int)l)); else w.I64(l);
                return;
            case BitN:
                if (nul) { w.U8(0); return; }
                w.U8(1); w.U8(ToBool(v) ? 1 : 0); return;
            case FltN:
                if (nul) { w.U8(0); return; }
                double dv = Convert.ToDouble(v, System.Globalization.CultureInfo.InvariantCulture);
                w.U8(MaxLen);
                if (MaxLen == 4) w.Bytes(BitConverter.GetBytes((float)dv)); else w.Bytes(BitConverter.GetBytes(dv));
                return;
            case MoneyN:
                if (nul) { w.U8(0); return; }
                long mv = (long)decimal.Round(Convert.ToDecimal(v, System.Globalization.CultureInfo.InvariantCulture) * 10000m);
                w.U8(MaxLen);
                if (MaxLen == 4) w.I32((int)mv); else { w.I32((int)(mv >> 32)); w.I32((int)mv); }
                return;
            case DecN: case NumN:
                if (nul) { w.U8(0); return; }
                decimal dec = Convert.ToDecimal(v, System.Globalization.CultureInfo.InvariantCulture);
                var mag = BigInteger.Parse(Math.Abs(decimal.Round(dec, Math.Min((int)Scale, 28))).ToString("F" + Scale, System.Globalization.CultureInfo.InvariantCulture).Replace(".", ""));
                int n = MaxLen <= 0 ? 17 : MaxLen;
                var mb = new byte[n - 1]; mag.TryWriteBytes(mb, out _, isUnsigned: true);
                w.U8(n); w.U8(dec < 0 ? 0 : 1); w.Bytes(mb);
                return;
            case DateTimeN:
                if (nul || !TryDate(v, out var dt)) { w.U8(0); return; }
                if (MaxLen == 4) { w.U8(4); w.U16((dt - Base1900).Days); w.U16((int)dt.TimeOfDay.TotalMinutes); return; }
                int days = (dt.Date - Base1900).Days; long ticks = (long)Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3);
                if (ticks >= 25920000) { days++; ticks = 0; }
                w.U8(8); w.I32(days); w.I32((int)ticks); return;
            case DateN: case DateTime2N: case TimeN: case DtoN:
                if (nul || !TryDate(v, out var d2)) { w.U8(0); return; }
                var tb = new List<byte>();
                int tl = Scale <= 2 ? 3 : Scale <= 4 ? 4 : 5;
                if (Type != DateN) { long t = d2.TimeOfDay.Ticks; for (int s = Scale; s < 7; s++) t /= 10; for (int i = 0; i < tl; i++) tb.Add((byte)(t >> (8 * i))); }
                if (Type != TimeN) { int dd = (d2.Date - DateTime.MinValue).Days; tb.Add((byte)dd); tb.Add((byte)(dd >> 8)); tb.Add((byte)(dd >> 16)); }
                // The time-zone offset is always written as zero minutes, so a datetimeoffset
                // never carries the offset of the stored value as it does from SQL Server.
                if (Type == DtoN) { tb.Add(0); tb.Add(0); }
                w.U8(tb.Count); w.Bytes(tb.ToArray()); return;
            case Guid:
                if (nul) { w.U8(0); return; }
                w.U8(16); w.Bytes((v is System.Guid g ? g : System.Guid.Parse(v.ToString())).ToByteArray()); return;
            case Text: case NText: case Image:
                if (nul) { w.U8(0); return; }
                var tx = Bytes(v);
                // The text pointer and timestamp are filled with zero bytes instead of the values
                // SQL Server returns for the stored row.
                w.U8(16); w.Bytes(new byte[16]); w.Bytes(new byte[8]); w.I32(tx.Length); w.Bytes(tx); return;
            default:
                if (Plp)
                {
                    if (nul) { w.I64(-1); return; }
                    var pb = Bytes(v);
                    w.I64(pb.Length);
                    for (int o = 0; o < pb.Length; o += 8000) { int c = Math.Min(8000, pb.Length - o); w.I32(c); w.Bytes(pb.AsSpan(o, c).ToArray()); w.FlushIfBig(); }
                    w.I32(0); return;
                }
                if (nul) { w.U16(0xFFFF); return; }
                var sb = Bytes(v);
                if (sb.Length > MaxLen) sb = sb.AsSpan(0, MaxLen).ToArray();
                w.U16(sb.Length); w.Bytes(sb); return;
        }
    }
    byte[] Bytes(object v)
    {
        if (v is byte[] b) return Type is VarBin or Bin or Image ? b : Enc.GetBytes(Encoding.UTF8.GetString(b));
        string s = v switch
        {
            DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff"),
            bool bo => bo ? "1" : "0",
            IFormattable f => f.ToString(null, System.Globalization.CultureInfo.InvariantCulture),
            _ => v.ToString()
        };
        return Type is VarBin or Bin or Image ? Encoding.UTF8.GetBytes(s) : Enc.GetBytes(s);
    }
    static bool ToBool(object v) => v switch
    {
        bool b => b, string s => s.Trim() is "1" || s.Trim().Equals("true", StringComparison.OrdinalIgnoreCase),
        byte[] a => a.Any(x => x != 0),
        _ => Convert.ToDecimal(v, System.Globalization.CultureInfo.InvariantCulture) != 0
    };
    static bool TryDate(object v, out DateTime d)
    {
        if (v is DateTime x) d = x;
        else if (v is TimeSpan ts) d = Base1900.Add(ts);
        else if (!DateTime.TryParse(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out d)) return false;
        // Values before 1753 are sent as NULL for every date and time type here, although SQL
        // Server's date, datetime2 and datetimeoffset types reach back to year 1; the 1753 floor
        // belongs to datetime only.
        return d >= new DateTime(1753, 1, 1);
    }
}
