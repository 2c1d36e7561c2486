// Stands in for Microsoft SQL Server: the TDS 7.4 tokens it sends and the RPC parameters it reads.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    class Col { public string Name; public SqlType T; }

    class TdsOut
    {
        public const byte DoneTok = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF;
        // SQL_Latin1_General_CP1_CI_AS: LCID 1033, case-insensitive, sort id 52 (code page 1252).
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        public static readonly Encoding Ansi = Encoding.GetEncoding(1252);
        readonly MemoryStream ms = new MemoryStream();
        readonly BinaryWriter w;

        public TdsOut() { w = new BinaryWriter(ms); }
        public byte[] ToArray() { w.Flush(); return ms.ToArray(); }

        void BVar(string s) { w.Write((byte)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }
        void UsVar(string s) { w.Write((ushort)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }

        public void Error(TsqlError e) { Message(0xAA, e.Number, e.State, e.Class, e.Message); }

        void Message(byte token, int number, int state, int cls, string msg)
        {
            // The server name is fixed here. SQL Server puts its own server name in every message
            // token.
            const string server = "SQLSTANDIN";
            w.Write(token);
            w.Write((ushort)(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + 4));
            w.Write(number); w.Write((byte)state); w.Write((byte)cls);
            // The procedure name is always empty and the line number always 1. SQL Server reports
            // the procedure and batch line the message came from.
            UsVar(msg); BVar(server); BVar(""); w.Write(1);
        }

        public void Done(byte token, ushort status, ushort cmd, long count) { w.Write(token); w.Write(status); w.Write(cmd); w.Write(count); }

        public void EnvChange(byte type, string nv, string ov)
        {
            w.Write((byte)0xE3); w.Write((ushort)(3 + 2 * (nv.Length + ov.Length))); w.Write(type); BVar(nv); BVar(ov);
        }

        public void LoginAck()
        {
            w.Write((byte)0xE3); w.Write((ushort)8); w.Write((byte)7); w.Write((byte)5); w.Write(Collation); w.Write((byte)0);
            const string prog = "Microsoft SQL Server";
            w.Write((byte)0xAD); w.Write((ushort)(1 + 4 + 1 + prog.Length * 2 + 4));
            w.Write((byte)1); w.Write(new byte[] { 0x74, 0, 0, 4 });   // TDS 7.4
            BVar(prog); w.Write(new byte[] { 11, 0, 0x1B, 0x59 });       // 11.0.7001
        }

        static bool Plp(SqlType t) { return t.Len < 0 || t.Len > (t.IsUnicode ? 4000 : 8000); }

        void TypeInfo(SqlType t, bool colMeta)
        {
            switch (t.Name)
            {
                case "int": w.Write((byte)0x26); w.Write((byte)4); return;
                case "tinyint": w.Write((byte)0x26); w.Write((byte)1); return;
                case "smallint": w.Write((byte)0x26); w.Write((byte)2); return;
                case "bigint": w.Write((byte)0x26); w.Write((byte)8); return;
                case "bit": w.Write((byte)0x68); w.Write((byte)1); return;
                case "float": w.Write((byte)0x6D); w.Write((byte)8); return;
                case "datetime": w.Write((byte)0x6F); w.Write((byte)8); return;
                // Numeric always goes out with precision 38 and scale 0, and Value rounds the
                // decimal to a whole number. SQL Server sends the column's own precision and scale
                // and keeps the fraction.
                case "numeric": w.Write((byte)0x6C); w.Write((byte)17); w.Write((byte)38); w.Write((byte)0); return;
                case "text": case "ntext":
                    w.Write((byte)(t.Name == "text" ? 0x23 : 0x63)); w.Write(int.MaxValue); w.Write(Collation);
                    if (colMeta) { w.Write((byte)1); UsVar("dbo"); }
                    return;
                default:
                    bool plp = Plp(t);
                    w.Write((byte)(t.IsUnicode ? (t.Name == "nchar" && !plp ? 0xEF : 0xE7) : (t.Name == "char" && !plp ? 0xAF : 0xA7)));
                    w.Write(plp ? (ushort)0xFFFF : (ushort)(t.IsUnicode ? t.Len * 2 : t.Len));
                    w.Write(Collation);
                    return;
            }
        }

        void Value(SqlType t, object v)
        {
            switch (t.Name)
            {
                case "int": case "tinyint": case "smallint": case "bigint":
                    if (v == null) { w.Write((byte)0); return; }
                    long n = Convert.ToInt64(v);
                    if (t.Name == "tinyint") { w.Write((byte)1); w.Write((byte)n); }
                    else if (t.Name == "smallint") { w.Write((byte)2); w.Write((short)n); }
                    else if (t.Name == "int") { w.Write((byte)4); w.Write((int)n); }
                    else { w.Write((byte)8); w.Write(n); }
                    return;
                case "bit": if (v == null) w.Write((byte)0); else { w.Write((byte)1); w.Write((bool)v ? (byte)1 : (byte)0); } return;
                case "float": if (v == null) w.Write((byte)0); else { w.Write((byte)8); w.Write(Convert.ToDouble(v)); } return;
                case "datetime":
                    if (v == null) { w.Write((byte)0); return; }
                    var dt = (DateTime)v;
                    int days = (dt.Date - new DateTime(1900, 1, 1)).Days;
                    uint ticks = (uint)Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3);
                    if (ticks >= 300u * 86400) { days++; ticks = 0; }
                    w.Write((byte)8); w.Write(days); w.Write(ticks);
                    return;
                case "numeric":
                    if (v == null) { w.Write((byte)0); return; }
                    decimal d = Math.Round((decimal)v);
                    w.Write((byte)17); w.Write((byte)(d < 0 ? 0 : 1));
                    int[] bits = decimal.GetBits(Math.Abs(d));
                    w.Write(bits[0]); w.Write(bits[1]); w.Write(bits[2]); w.Write(0);
                    return;
            }
            byte[] data = v == null ? null : (t.IsUnicode ? Encoding.Unicode : Ansi).GetBytes((string)v);
            if (t.Name.EndsWith("text"))
            {
                if (data == null) { w.Write((byte)0); return; }
                w.Write((byte)16); w.Write(new byte[16]); w.Write(new byte[8]); w.Write(data.Length); w.Write(data);
            }
            else if (Plp(t))
            {
                if (data == null) { w.Write(ulong.MaxValue); return; }
                w.Write((ulong)data.Length);
                if (data.Length > 0) { w.Write(data.Length); w.Write(data); }
                w.Write(0);
            }
            else if (data == null) w.Write((ushort)0xFFFF);
            else { w.Write((ushort)data.Length); w.Write(data); }
        }

        public void ColMetadata(List<Col> cols)
        {
            w.Write((byte)0x81); w.Write((ushort)cols.Count);
            foreach (var c in cols) { w.Write(0); w.Write((ushort)0x0001); TypeInfo(c.T, true); BVar(c.Name); }
        }

        public void Row(List<Col> cols, object[] vals)
        {
            w.Write((byte)0xD1);
            for (int k = 0; k < cols.Count; k++) Value(cols[k].T, vals[k]);
        }

        public void ReturnStatus(int v) { w.Write((byte)0x79); w.Write(v); }

        public void ReturnValue(int ordinal, string name, SqlType t, object v)
        {
            w.Write((byte)0xAC); w.Write((ushort)ordinal); BVar(name ?? ""); w.Write((byte)1);
            w.Write(0); w.Write((ushort)0x0001); TypeInfo(t, false); Value(t, v);
        }
    }

    // Reads the parameters of an RPC request as Mono's SqlClient sends them.
    class RpcReader
    {
        readonly byte[] b; int p;
        public RpcReader(byte[] data) { b = data; p = BitConverter.ToInt32(b, 0); }   // skips ALL_HEADERS

        byte U8() { return b[p++]; }
        ushort U16() { p += 2; return BitConverter.ToUInt16(b, p - 2); }
        int I32() { p += 4; return BitConverter.ToInt32(b, p - 4); }
        byte[] Bytes(int n) { var r = new byte[n]; Array.Copy(b, p, r, 0, n); p += n; return r; }
        string Ucs2(int chars) { p += chars * 2; return Encoding.Unicode.GetString(b, p - chars * 2, chars * 2); }

        public string ProcName()
        {
            ushort len = U16();
            if (len != 0xFFFF) { var n = Ucs2(len); U16(); return n; }
            ushort id = U16(); U16();
            // Only the well-known procedure id 10 (sp_executesql) is accepted. SQL Server also
            // runs its other built-in procedures when called by id, such as sp_prepare and
            // sp_execute.
            if (id != 10) throw new TsqlError(2812, "Could not find stored procedure.");
            return "sp_executesql";
        }

        public List<Arg> Args()
        {
            var list = new List<Arg>();
            while (p < b.Length && b[p] != 0xFF && b[p] != 0x80)
            {
                var a = new Arg { Ordinal = list.Count, Name = Ucs2(U8()) };
                byte status = U8();
                a.Output = (status & 1) != 0; a.Default = (status & 2) != 0;
                a.Value = ReadValue();
                list.Add(a);
            }
            return list;
        }

        object ReadValue()
        {
            byte type = U8();
            int fixedLen = type == 0x30 || type == 0x32 ? 1 : type == 0x34 ? 2 : type == 0x38 || type == 0x3B ? 4 : type == 0x7F || type == 0x3E || type == 0x3D ? 8 : type == 0x1F ? 0 : -1;
            if (fixedLen >= 0) return type == 0x1F ? null : Decode(type, Bytes(fixedLen));
            switch (type)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6F:
                    U8();
                    int n = U8();
                    return n == 0 ? null : Decode(type, Bytes(n));
                case 0x6A: case 0x6C:
                    {
                        U8(); U8(); byte scale = U8();
                        int len = U8();
                        if (len == 0) return null;
                        bool pos = U8() == 1;
                        var raw = Bytes(len - 1);
                        var mag = new int[4];
                        for (int k = 0; k < raw.Length; k++) mag[k / 4] |= raw[k] << (8 * (k % 4));
                        var d = new decimal(mag[0], mag[1], mag[2], !pos, scale);
                        if (d == Math.Truncate(d) && Math.Abs(d) <= long.MaxValue) return (long)d;
                        return (double)d;
                    }
                case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
                    {
                        ushort max = U16();
                        if (type != 0xA5 && type != 0xAD) Bytes(5);
                        byte[] data;
                        if (max == 0xFFFF)
                        {
                            ulong total = BitConverter.ToUInt64(b, p); p += 8;
                            if (total == ulong.MaxValue) return null;
                            var chunks = new MemoryStream();
                            for (int c; (c = I32()) != 0;) chunks.Write(Bytes(c), 0, c);
                            data = chunks.ToArray();
                        }
                        else
                        {
                            ushort len = U16();
                            if (len == 0xFFFF) return null;
                            data = Bytes(len);
                        }
                        if (type == 0xA5 || type == 0xAD) return data;
                        return (type == 0xE7 || type == 0xEF ? Encoding.Unicode : TdsOut.Ansi).GetString(data);
                    }
                case 0x23: case 0x63:
                    {
                        I32(); Bytes(5);
                        int len = I32();
                        if (len == -1) return null;
                        return (type == 0x63 ? Encoding.Unicode : TdsOut.Ansi).GetString(Bytes(len));
                    }
                // Types not handled above are refused here, while SQL Server also reads parameters
                // of types such as uniqueidentifier, money and date.
                default: throw new TsqlError(8016, "The incoming RPC request has a parameter of a data type (0x" + type.ToString("X2") + ") that is not supported here.");
            }
        }

        static object Decode(byte type, byte[] d)
        {
            switch (type)
            {
                case 0x3B: return (double)BitConverter.ToSingle(d, 0);
                case 0x3E: return BitConverter.ToDouble(d, 0);
                case 0x6D: return d.Length == 4 ? BitConverter.ToSingle(d, 0) : BitConverter.ToDouble(d, 0);
                case 0x3D: case 0x6F:
                    var dt = d.Length == 4
                        ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2))
                        : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(d, 4) / 0.3));
                    return dt.ToString(Conv.DateFormat, System.Globalization.CultureInfo.InvariantCulture);
                case 0x32: case 0x68: return d[0] != 0 ? 1L : 0L;
                default:
                    switch (d.Length)
                    {
                        case 1: return (long)d[0];
                        case 2: return (long)BitConverter.ToInt16(d, 0);
                        case 4: return (long)BitConverter.ToInt32(d, 0);
                        default: return BitConverter.ToInt64(d, 0);
                    }
            }
        }
    }
}
