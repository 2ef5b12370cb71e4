// Stand-in for SQL Server: TDS 7.x wire protocol (packets, login, tokens, RPC parameters), for local runs and tests of this project.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace SqlStandIn
{
    // Reads whole TDS messages (one or more packets up to EOM) from the client.
    class TdsReader
    {
        readonly Stream s;
        public TdsReader(Stream s) { this.s = s; }

        void ReadExact(byte[] buf, int off, int n)
        {
            while (n > 0)
            {
                int r = s.Read(buf, off, n);
                if (r <= 0) throw new EndOfStreamException();
                off += r; n -= r;
            }
        }

        // Returns the message type and payload; status of the first packet in firstStatus.
        public byte[] ReadMessage(out byte type, out byte firstStatus)
        {
            var ms = new MemoryStream();
            var hdr = new byte[8];
            type = 0; firstStatus = 0;
            bool first = true;
            while (true)
            {
                ReadExact(hdr, 0, 8);
                if (first) { type = hdr[0]; firstStatus = hdr[1]; first = false; }
                int len = (hdr[2] << 8) | hdr[3];
                var body = new byte[len - 8];
                ReadExact(body, 0, body.Length);
                ms.Write(body, 0, body.Length);
                if ((hdr[1] & 1) != 0) break;
            }
            return ms.ToArray();
        }
    }

    // Builds a token stream and sends it as TDS packets of type 4 (tabular result).
    class TdsWriter
    {
        public MemoryStream Buf = new MemoryStream();
        public int PacketSize = 4096;

        public void B(byte b) { Buf.WriteByte(b); }
        public void U16(int v) { B((byte)v); B((byte)(v >> 8)); }
        public void I32(int v) { U16(v & 0xFFFF); U16((v >> 16) & 0xFFFF); }
        public void I64(long v) { I32((int)v); I32((int)(v >> 32)); }
        public void Bytes(byte[] b) { Buf.Write(b, 0, b.Length); }
        public void BVarChar(string s) { s = s ?? ""; B((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        public void USVarChar(string s) { s = s ?? ""; U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

        public void Flush(Stream net, byte type = 4)
        {
            var data = Buf.ToArray();
            Buf = new MemoryStream();
            int max = PacketSize - 8, off = 0, id = 1;
            do
            {
                int n = Math.Min(max, data.Length - off);
                var pk = new byte[n + 8];
                pk[0] = type;
                pk[1] = (byte)(off + n >= data.Length ? 1 : 0);
                pk[2] = (byte)((n + 8) >> 8); pk[3] = (byte)(n + 8);
                // Bytes 4 and 5 of each header are left zero, whereas SQL Server puts the
                // session's SPID there.
                pk[6] = (byte)(id++);
                Array.Copy(data, off, pk, 8, n);
                net.Write(pk, 0, pk.Length);
                off += n;
            } while (off < data.Length);
            net.Flush();
        }

        // Chinese_PRC_CI_AS: clients encode varchar parameters in its code page, 936 (GBK).
        public static readonly byte[] Collation = { 0x04, 0x08, 0xD0, 0x00, 0x00 };

        // The code page of a collation (LCID and sort id): varchar values are sent in it.
        public static Encoding Ansi(byte[] c)
        {
            int lcid = c[0] | c[1] << 8 | (c[2] & 0x0F) << 16, lang = lcid & 0x3FF;
            // Only Chinese, Japanese and Korean locales get their own code page. Any other locale,
            // and any collation with a nonzero sort id, decodes as 1252, whereas SQL Server uses,
            // for example, 1251 for Cyrillic collations.
            int cp = c[4] != 0 ? 1252 : lang == 0x04 ? (lcid == 0x0404 || lcid == 0x0C04 || lcid == 0x1404 ? 950 : 936)
                : lang == 0x11 ? 932 : lang == 0x12 ? 949 : 1252;
            return Encoding.GetEncoding(cp);
        }

        public void EnvChange(byte kind, string nv, string ov)
        {
            var n = Encoding.Unicode.GetBytes(nv); var o = Encoding.Unicode.GetBytes(ov);
            B(0xE3); U16(3 + n.Length + o.Length); B(kind);
            B((byte)nv.Length); Bytes(n); B((byte)ov.Length); Bytes(o);
        }

        public void EnvChangeBin(byte kind, byte[] nv, byte[] ov)
        {
            B(0xE3); U16(3 + nv.Length + ov.Length); B(kind);
            B((byte)nv.Length); Bytes(nv); B((byte)ov.Length); Bytes(ov);
        }

        public void Message(bool error, int number, byte state, byte cls, string msg, string server, string proc, int line)
        {
            var body = new TdsWriter();
            body.I32(number); body.B(state); body.B(cls); body.USVarChar(msg); body.BVarChar(server); body.BVarChar(proc ?? ""); body.I32(line);
            B(error ? (byte)0xAA : (byte)0xAB); U16((int)body.Buf.Length); Bytes(body.Buf.ToArray());
        }

        public void LoginAck(string prog)
        {
            var body = new TdsWriter();
            body.B(1); body.B(0x74); body.B(0); body.B(0); body.B(4); // TDS 7.4
            body.BVarChar(prog); body.B(15); body.B(0); body.B(0x07); body.B(0xD0);
            B(0xAD); U16((int)body.Buf.Length); Bytes(body.Buf.ToArray());
        }

        public const int DoneMore = 1, DoneError = 2, DoneCount = 0x10, DoneAttn = 0x20;
        public void Done(byte token, int status, int curcmd, long count)
        {
            B(token); U16(status); U16(curcmd); I64(count);
        }

        public void ReturnStatus(int v) { B(0x79); I32(v); }

        // Column metadata and rows for one materialized result set.
        public void ColMetadata(List<Col> cols, List<object[]> rows)
        {
            B(0x81); U16(cols.Count);
            foreach (var c in cols)
            {
                // Every column is announced nullable with user type 0 whatever its definition. SQL
                // Server clears the nullable flag for NOT NULL columns and marks identity columns.
                I32(0); U16(0x01 | 0x08); // nullable, updatable-unknown
                var t = c.T;
                switch (t.K)
                {
                    case TK.Bit: B(0x68); B(1); break;
                    case TK.TinyInt: B(0x26); B(1); break;
                    case TK.SmallInt: B(0x26); B(2); break;
                    case TK.Int: B(0x26); B(4); break;
                    case TK.BigInt: B(0x26); B(8); break;
                    // Decimal columns always use the 17-byte length, while SQL Server sends 5, 9,
                    // 13 or 17 bytes depending on precision.
                    case TK.Decimal: B(0x6A); B(17); B((byte)Math.Max(1, Math.Min(38, t.P))); B((byte)t.S); break;
                    case TK.Money: B(0x6E); B(8); break;
                    case TK.Real: B(0x6D); B(4); break;
                    case TK.Float: B(0x6D); B(8); break;
                    case TK.DateTime: B(0x6F); B(8); break;
                    // Binary columns are always announced as varbinary(max) and sent as PLP,
                    // unlike SQL Server, which reports the declared length.
                    case TK.Binary: B(0xA5); U16(0xFFFF); break;
                    default:
                        {
                            bool big = false;
                            foreach (var r in rows) { var s = r[c.Ord] as string; if (s != null && s.Length > 4000) { big = true; break; } }
                            c.Plp = big;
                            // Every other column is declared nvarchar with this one fixed
                            // collation: nvarchar(4000), or nvarchar(max) if any value in the
                            // result exceeds 4000 characters. SQL Server reports each column's own
                            // type, length and collation, such as varchar.
                            B(0xE7); U16(big ? 0xFFFF : 8000); Bytes(Collation);
                            break;
                        }
                }
                BVarChar(c.Name);
            }
        }

        public void Row(List<Col> cols, object[] row)
        {
            B(0xD1);
            foreach (var c in cols)
            {
                object v = row[c.Ord];
                switch (c.T.K)
                {
                    case TK.Bit: if (v == null) B(0); else { B(1); B((byte)(Convert.ToBoolean(v) ? 1 : 0)); } break;
                    case TK.TinyInt: if (v == null) B(0); else { B(1); B((byte)Convert.ToInt64(v)); } break;
                    case TK.SmallInt: if (v == null) B(0); else { B(2); U16((int)Convert.ToInt64(v)); } break;
                    case TK.Int: if (v == null) B(0); else { B(4); I32((int)Convert.ToInt64(v)); } break;
                    case TK.BigInt: if (v == null) B(0); else { B(8); I64(Convert.ToInt64(v)); } break;
                    case TK.Decimal:
                        if (v == null) B(0);
                        else
                        {
                            decimal d = Math.Round(Convert.ToDecimal(v), c.T.S, MidpointRounding.AwayFromZero);
                            B(17); B((byte)(d < 0 ? 0 : 1));
                            var big = System.Numerics.BigInteger.Parse(Math.Abs(d).ToString("F" + c.T.S, System.Globalization.CultureInfo.InvariantCulture).Replace(".", ""));
                            var mag = big.ToByteArray();
                            var m16 = new byte[16];
                            Array.Copy(mag, m16, Math.Min(16, mag.Length));
                            Bytes(m16);
                        }
                        break;
                    case TK.Money:
                        if (v == null) B(0);
                        else
                        {
                            long m = (long)Math.Round(Convert.ToDecimal(v) * 10000m);
                            B(8); I32((int)(m >> 32)); I32((int)m);
                        }
                        break;
                    case TK.Real: if (v == null) B(0); else { B(4); Bytes(BitConverter.GetBytes(Convert.ToSingle(v))); } break;
                    case TK.Float: if (v == null) B(0); else { B(8); Bytes(BitConverter.GetBytes(Convert.ToDouble(v))); } break;
                    case TK.DateTime:
                        if (v == null) B(0);
                        else
                        {
                            var dt = (DateTime)v;
                            var basis = new DateTime(1900, 1, 1);
                            int days = (int)Math.Floor((dt - basis).TotalDays);
                            var tod = dt - basis.AddDays(days);
                            uint ticks = (uint)Math.Round(tod.Ticks / 10000000.0 * 300.0);
                            B(8); I32(days); I32((int)ticks);
                        }
                        break;
                    case TK.Binary:
                        {
                            var b = v as byte[];
                            if (b == null) { I64(-1); break; }
                            I64(b.Length);
                            if (b.Length > 0) { I32(b.Length); Bytes(b); }
                            I32(0);
                        }
                        break;
                    default:
                        {
                            var s = v as string;
                            if (c.Plp)
                            {
                                if (s == null) { I64(-1); break; }
                                var b = Encoding.Unicode.GetBytes(s);
                                I64(b.Length);
                                if (b.Length > 0) { I32(b.Length); Bytes(b); }
                                I32(0);
                            }
                            else
                            {
                                if (s == null) { U16(0xFFFF); break; }
                                var b = Encoding.Unicode.GetBytes(s);
                                U16(b.Length); Bytes(b);
                            }
                        }
                        break;
                }
            }
        }
    }

    // Parses the parts of client messages: LOGIN7, SQL batch, RPC, transaction manager requests.
    class TdsParse
    {
        public byte[] D; public int P;
        public TdsParse(byte[] d, int p = 0) { D = d; P = p; }
        public byte U8() { return D[P++]; }
        public int U16() { int v = D[P] | (D[P + 1] << 8); P += 2; return v; }
        public int I32() { int v = BitConverter.ToInt32(D, P); P += 4; return v; }
        public long I64() { long v = BitConverter.ToInt64(D, P); P += 8; return v; }
        public byte[] Take(int n) { var b = new byte[n]; Array.Copy(D, P, b, 0, n); P += n; return b; }
        public string BVarChar() { int n = U8(); var s = Encoding.Unicode.GetString(D, P, n * 2); P += n * 2; return s; }
        public string USVarChar() { int n = U16(); var s = Encoding.Unicode.GetString(D, P, n * 2); P += n * 2; return s; }

        public void SkipAllHeaders()
        {
            if (D.Length - P >= 4)
            {
                int total = BitConverter.ToInt32(D, P);
                // Header contents, such as the transaction descriptor, are skipped unread. A block
                // that is absent, or 1000 bytes or longer, counts as no headers, while SQL Server
                // reads these headers.
                if (total >= 4 && total <= D.Length - P && total < 1000) P += total;
            }
        }

        public static string LoginString(byte[] d, int offPos, bool password = false)
        {
            int off = d[offPos] | (d[offPos + 1] << 8);
            int len = d[offPos + 2] | (d[offPos + 3] << 8);
            var b = new byte[len * 2];
            Array.Copy(d, off, b, 0, len * 2);
            if (password)
                for (int i = 0; i < b.Length; i++) { int x = b[i] ^ 0xA5; b[i] = (byte)(((x & 0x0F) << 4) | (x >> 4)); }
            return Encoding.Unicode.GetString(b);
        }

        byte[] ReadPlp()
        {
            long total = I64();
            if (total == -1) return null;
            var ms = new MemoryStream();
            while (true)
            {
                int n = I32();
                if (n == 0) break;
                ms.Write(D, P, n); P += n;
            }
            return ms.ToArray();
        }

        // Reads TYPE_INFO and the value of one RPC parameter.
        public object ReadTypedValue(out TType t)
        {
            byte ty = U8();
            t = new TType(TK.Unknown);
            switch (ty)
            {
                case 0x26: { U8(); int n = U8(); t = new TType(n == 8 ? TK.BigInt : n == 2 ? TK.SmallInt : n == 1 ? TK.TinyInt : TK.Int); if (n == 0) return null; return n == 1 ? (long)U8() : n == 2 ? (long)(short)U16() : n == 4 ? (long)I32() : I64(); }
                case 0x38: t = new TType(TK.Int); return (long)I32();
                case 0x7F: t = new TType(TK.BigInt); return I64();
                case 0x34: t = new TType(TK.SmallInt); return (long)(short)U16();
                case 0x30: t = new TType(TK.TinyInt); return (long)U8();
                case 0x32: t = new TType(TK.Bit); return (long)U8();
                case 0x68: { U8(); int n = U8(); t = new TType(TK.Bit); if (n == 0) return null; return (long)U8(); }
                case 0x6D: { U8(); int n = U8(); t = new TType(TK.Float); if (n == 0) return null; if (n == 4) { var f = BitConverter.ToSingle(D, P); P += 4; return (double)f; } var d = BitConverter.ToDouble(D, P); P += 8; return d; }
                case 0x3E: { t = new TType(TK.Float); var d = BitConverter.ToDouble(D, P); P += 8; return d; }
                case 0x3B: { t = new TType(TK.Real); var f = BitConverter.ToSingle(D, P); P += 4; return (double)f; }
                case 0x6A: case 0x6C: case 0x37: case 0x3F:
                    {
                        U8(); int prec = U8(), scale = U8(); t = new TType(TK.Decimal, prec, scale);
                        int n = U8(); if (n == 0) return null;
                        int sign = U8();
                        var mag = Take(n - 1);
                        var ext = new byte[mag.Length + 1]; Array.Copy(mag, ext, mag.Length);
                        var bi = new System.Numerics.BigInteger(ext);
                        decimal v = (decimal)bi;
                        for (int i = 0; i < scale; i++) v /= 10m;
                        // Decimal and numeric parameters, and money below, come back as double, so
                        // digits beyond double precision are lost. SQL Server keeps the exact
                        // value.
                        return (double)(sign == 0 ? -v : v);
                    }
                case 0x6E: case 0x3C: case 0x7A:
                    {
                        int n = ty == 0x6E ? (U8() > 0 ? U8() : 0) : (ty == 0x3C ? 8 : 4);
                        t = new TType(TK.Money);
                        if (n == 0) return null;
                        long m = n == 4 ? I32() : (((long)I32()) << 32) | (uint)I32();
                        return (double)(m / 10000m);
                    }
                case 0x6F: case 0x3D: case 0x3A:
                    {
                        int n = ty == 0x6F ? (U8() > 0 ? U8() : 0) : (ty == 0x3D ? 8 : 4);
                        t = new TType(TK.DateTime);
                        if (ty == 0x6F) n = D[P - 1];
                        if (n == 0) return null;
                        DateTime dt;
                        if (n == 8) { int days = I32(); uint ticks = (uint)I32(); dt = new DateTime(1900, 1, 1).AddDays(days).AddTicks((long)Math.Round(ticks * 10000000.0 / 300.0)); }
                        else { int days = U16(); int mins = U16(); dt = new DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins); }
                        return Conv.DtText(dt);
                    }
                case 0x28: case 0x29: case 0x2A: case 0x2B:
                    {
                        int scale = ty == 0x28 ? 0 : U8();
                        t = new TType(TK.DateTime);
                        int n = U8(); if (n == 0) return null;
                        var b = Take(n);
                        long time = 0; int tl = ty == 0x28 ? 0 : (scale <= 2 ? 3 : scale <= 4 ? 4 : 5);
                        for (int i = tl - 1; i >= 0; i--) time = (time << 8) | b[i];
                        int days = 0;
                        if (ty != 0x29) days = b[tl] | (b[tl + 1] << 8) | (b[tl + 2] << 16);
                        for (int i = scale; i < 7; i++) time *= 10;
                        var dt = new DateTime(1, 1, 1).AddDays(ty == 0x29 ? 0 : days).AddTicks(time);
                        // The offset is added to the stored UTC time and then dropped, giving
                        // local time with no offset. SQL Server keeps datetimeoffset values with
                        // their offset.
                        if (ty == 0x2B) { int off = (short)(b[tl + 3] | (b[tl + 4] << 8)); dt = dt.AddMinutes(off); }
                        return Conv.DtText(dt);
                    }
                // A uniqueidentifier parameter becomes an upper-case 36-character string rather
                // than a GUID-typed value as in SQL Server.
                case 0x24: { U8(); int n = U8(); t = new TType(TK.String, 36); if (n == 0) return null; return new Guid(Take(16)).ToString().ToUpperInvariant(); }
                case 0xE7: case 0xEF: case 0xA7: case 0xAF:
                    {
                        int max = U16(); var coll = Take(5);
                        bool uni = ty == 0xE7 || ty == 0xEF;
                        t = new TType(TK.String, max == 0xFFFF ? -1 : (uni ? max / 2 : max));
                        byte[] b;
                        if (max == 0xFFFF) b = ReadPlp();
                        else { int n = U16(); if (n == 0xFFFF) return null; b = Take(n); }
                        if (b == null) return null;
                        return uni ? Encoding.Unicode.GetString(b) : TdsWriter.Ansi(coll).GetString(b);
                    }
                case 0xA5: case 0xAD:
                    {
                        int max = U16(); t = new TType(TK.Binary);
                        if (max == 0xFFFF) return ReadPlp();
                        int n = U16(); if (n == 0xFFFF) return null; return Take(n);
                    }
                case 0x63: case 0x23: case 0x22:
                    {
                        I32(); var coll = ty != 0x22 ? Take(5) : null;
                        t = ty == 0x22 ? new TType(TK.Binary) : new TType(TK.String, -1);
                        int n = I32(); if (n == -1) return null;
                        var b = Take(n);
                        if (ty == 0x22) return b;
                        return ty == 0x63 ? Encoding.Unicode.GetString(b) : TdsWriter.Ansi(coll).GetString(b);
                    }
                case 0xF1: { U8(); t = new TType(TK.String, -1); var b = ReadPlp(); return b == null ? null : Encoding.Unicode.GetString(b); }
                default:
                    // Other types, such as table-valued parameters and sql_variant, are rejected
                    // with error 8016, though SQL Server accepts them.
                    throw new SqlError(8016, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Parameter type 0x" + ty.ToString("X2") + " is not supported.");
            }
        }
    }
}
