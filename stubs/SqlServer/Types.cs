// Stand-in for SQL Server: T-SQL types and value conversions done over SQLite storage, for local runs and tests of this project.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace SqlStandIn
{
    enum TK { Unknown, Bit, TinyInt, SmallInt, Int, BigInt, Decimal, Money, Real, Float, DateTime, String, Binary }

    class TType
    {
        public TK K; public int P, S, Len;
        public TType(TK k, int p = 0, int s = 0) { K = k; if (k == TK.String) Len = p; else { P = p; S = s; } }
        public static readonly TType Unknown = new TType(TK.Unknown), Int = new TType(TK.Int), Str = new TType(TK.String, 8000),
            Dt = new TType(TK.DateTime), Flt = new TType(TK.Float), Bit = new TType(TK.Bit), BigInt = new TType(TK.BigInt);
        public bool IsNum { get { return K >= TK.Bit && K <= TK.Float; } }
        public bool IsInt { get { return K >= TK.Bit && K <= TK.BigInt; } }
        public bool IsStr { get { return K == TK.String; } }

        public override string ToString()
        {
            switch (K)
            {
                case TK.Bit: return "bit"; case TK.TinyInt: return "tinyint"; case TK.SmallInt: return "smallint";
                case TK.Int: return "int"; case TK.BigInt: return "bigint"; case TK.Money: return "money";
                case TK.Decimal: return "decimal(" + P + "," + S + ")"; case TK.Real: return "real"; case TK.Float: return "float";
                case TK.DateTime: return "datetime"; case TK.Binary: return "varbinary(max)";
                case TK.String: return Len < 0 ? "nvarchar(max)" : "nvarchar(" + Len + ")";
            }
            return "sql_variant";
        }

        // Parses a T-SQL type name such as "decimal(10,2)", "varchar(50)", "datetime".
        public static TType Parse(string name, List<string> args = null)
        {
            name = name.ToLowerInvariant().Trim();
            if (args == null)
            {
                args = new List<string>();
                int i = name.IndexOf('(');
                if (i >= 0) { foreach (var a in name.Substring(i + 1).TrimEnd(')').Split(',')) args.Add(a.Trim()); name = name.Substring(0, i).Trim(); }
            }
            int A(int k, int d) { if (args.Count <= k) return d; if (args[k] == "max") return -1; int v; return int.TryParse(args[k], out v) ? v : d; }
            switch (name)
            {
                case "bit": return new TType(TK.Bit);
                case "tinyint": return new TType(TK.TinyInt);
                case "smallint": return new TType(TK.SmallInt);
                case "int": case "integer": return new TType(TK.Int);
                case "bigint": return new TType(TK.BigInt);
                case "decimal": case "numeric": case "dec": return new TType(TK.Decimal, A(0, 18), A(1, 0));
                // smallmoney is read as money, so values outside smallmoney's range of about
                // ±214,748.3647 are kept here, where SQL Server raises an overflow error.
                case "money": case "smallmoney": return new TType(TK.Money);
                case "real": return new TType(TK.Real);
                case "float": return A(0, 53) <= 24 ? new TType(TK.Real) : new TType(TK.Float);
                // All six date and time names give one kind, stored as "yyyy-MM-dd HH:mm:ss.fff"
                // text, so date keeps a time and time keeps a date; in SQL Server each is its own
                // type with its own range and precision.
                case "datetime": case "smalldatetime": case "date": case "datetime2": case "time": case "datetimeoffset": return new TType(TK.DateTime);
                // timestamp and rowversion give the same kind as varbinary(max), where SQL Server
                // makes them binary(8) values that the server itself fills on each insert and
                // update.
                case "binary": case "varbinary": case "image": case "timestamp": case "rowversion": return new TType(TK.Binary);
                // char, nchar, varchar and nvarchar all give the same nvarchar(n) kind, with no
                // record of fixed length or single-byte storage, where SQL Server pads char and
                // nchar to n and keeps varchar non-Unicode.
                case "char": case "nchar": case "varchar": case "nvarchar": return new TType(TK.String, A(0, 1));
                case "text": case "ntext": case "xml": case "sysname": return new TType(TK.String, name == "sysname" ? 128 : -1);
                case "uniqueidentifier": return new TType(TK.String, 36);
            }
            // Any other name, a misspelled one included, gives nvarchar(max), where SQL Server
            // rejects a type name it cannot find with an error.
            return new TType(TK.String, -1);
        }

        public string SqliteDecl()
        {
            if (IsInt) return "INTEGER";
            if (IsNum) return "REAL";
            if (K == TK.Binary) return "BLOB";
            if (K == TK.DateTime) return "TEXT";
            return "TEXT COLLATE TSQL";
        }

        static int Rank(TK k)
        {
            switch (k)
            {
                case TK.DateTime: return 10; case TK.Float: return 9; case TK.Real: return 8; case TK.Decimal: return 7;
                case TK.Money: return 6; case TK.BigInt: return 5; case TK.Int: return 4; case TK.SmallInt: return 3;
                case TK.TinyInt: return 2; case TK.Bit: return 1; case TK.String: return 0; case TK.Binary: return -1;
            }
            return -2;
        }

        // Type of a CASE or UNION: the one with the highest precedence.
        public static TType Max(TType a, TType b)
        {
            if (a == null || a.K == TK.Unknown) return b ?? Unknown;
            if (b == null || b.K == TK.Unknown) return a;
            // With a decimal, money counts as decimal(19,4).
            if (a.K == TK.Money && b.K == TK.Decimal) a = new TType(TK.Decimal, 19, 4);
            if (b.K == TK.Money && a.K == TK.Decimal) b = new TType(TK.Decimal, 19, 4);
            // Precision and scale are each taken as the larger one, so decimal(10,2) with
            // decimal(5,4) gives decimal(10,4), where SQL Server gives max scale plus max integer
            // digits, decimal(12,4), and 12345678.12 no longer fits here.
            if (a.K == TK.Decimal && b.K == TK.Decimal) return new TType(TK.Decimal, Math.Max(a.P, b.P), Math.Max(a.S, b.S));
            if (a.K == TK.String && b.K == TK.String) return new TType(TK.String, a.Len < 0 || b.Len < 0 ? -1 : Math.Max(a.Len, b.Len));
            return Rank(a.K) >= Rank(b.K) ? a : b;
        }
    }

    class Col
    {
        public string Name; public TType T; public bool Identity; public int Ord; public bool Plp;
        public Col(string n, TType t) { Name = n; T = t; }
    }

    class SqlError : Exception
    {
        public int Number; public int Line; public byte State = 1; public byte Class = 16;
        public SqlError(int n, string m) : base(m) { Number = n; }
    }

    static class Conv
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        public static readonly DateTime Base = new DateTime(1900, 1, 1);

        /// <summary>
        /// Keeps whole milliseconds, where SQL Server datetime rounds them to steps of .000, .003
        /// and .007 seconds.
        /// </summary>
        public static string DtText(DateTime d) { return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv); }

        static readonly string[] DtFormats = {
            "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss",
            "yyyy-M-d H:m:s.FFFFFFF", "yyyy-M-d H:m:s", "yyyy-M-d H:m", "yyyy-M-d", "yyyy/M/d H:m:s.FFFFFFF", "yyyy/M/d H:m:s", "yyyy/M/d H:m", "yyyy/M/d", "yyyy.M.d", "yyyy.M.d H:m:s",
            "M/d/yyyy H:m:s.FFFFFFF", "M/d/yyyy H:m:s", "M/d/yyyy h:m:s tt", "M/d/yyyy H:m", "M/d/yyyy h:m tt", "M/d/yyyy", "yyyyMMdd", "yyyyMMdd H:m:s",
            "MMM d yyyy h:mmtt", "MMM d yyyy h:mm:ss:ffftt", "MMM d yyyy", "d MMM yyyy", "d MMM yyyy H:m:s", "yyyy年M月d日", "yyyy年M月d日 H:m:s", "H:m:s", "H:m"
        };

        public static bool TryDate(string s, out DateTime d)
        {
            s = s.Trim();
            while (s.Contains("  ")) s = s.Replace("  ", " ");
            if (s.Length == 0) { d = Base; return true; }
            if (DateTime.TryParseExact(s, DtFormats, Inv, DateTimeStyles.AllowWhiteSpaces, out d)) return true;
            return DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, out d);
        }

        public static DateTime ToDate(object v)
        {
            if (v is DateTime) return (DateTime)v;
            if (v is string)
            {
                DateTime d;
                if (TryDate((string)v, out d)) return d;
                throw new SqlError(241, "Conversion failed when converting date and/or time from character string.");
            }
            if (v is long || v is double) return Base.AddDays(Convert.ToDouble(v));
            throw new SqlError(241, "Conversion failed when converting date and/or time from character string.");
        }

        // Normalizes a value compared with or stored into a datetime column.
        public static object Dt(object v)
        {
            if (v == null || v is DBNull) return null;
            if (v is string) { DateTime d; if (TryDate((string)v, out d)) return DtText(d); return v; }
            if (v is long || v is double) return DtText(Base.AddDays(Convert.ToDouble(v)));
            return v;
        }

        public static string NumText(double d, TType src)
        {
            if (src != null && (src.K == TK.Decimal)) return d.ToString("F" + src.S, Inv);
            if (src != null && src.K == TK.Money) return d.ToString("F2", Inv);
            if (src != null && src.IsInt) return ((long)d).ToString(Inv);
            return d.ToString("0.##############", Inv);
        }

        public static string DateStyle(DateTime d, int style)
        {
            switch (style)
            {
                case 1: return d.ToString("MM/dd/yy", Inv); case 101: return d.ToString("MM/dd/yyyy", Inv);
                case 2: return d.ToString("yy.MM.dd", Inv); case 102: return d.ToString("yyyy.MM.dd", Inv);
                case 3: return d.ToString("dd/MM/yy", Inv); case 103: return d.ToString("dd/MM/yyyy", Inv);
                case 8: case 108: return d.ToString("HH:mm:ss", Inv);
                case 10: return d.ToString("MM-dd-yy", Inv); case 110: return d.ToString("MM-dd-yyyy", Inv);
                case 11: return d.ToString("yy/MM/dd", Inv); case 111: return d.ToString("yyyy/MM/dd", Inv);
                case 12: return d.ToString("yyMMdd", Inv); case 112: return d.ToString("yyyyMMdd", Inv);
                case 20: case 120: return d.ToString("yyyy-MM-dd HH:mm:ss", Inv);
                case 21: case 121: case 25: return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);
                case 23: return d.ToString("yyyy-MM-dd", Inv);
                case 126: return d.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv);
                case 9: case 109: return d.ToString("MMM", Inv) + " " + d.Day.ToString().PadLeft(2) + " " + d.ToString("yyyy h:mm:ss:ffftt", Inv).Replace(" ", " ");
            }
            string h = d.ToString("h:mm", Inv);
            return d.ToString("MMM", Inv) + " " + d.Day.ToString().PadLeft(2) + " " + d.Year + " " + h.PadLeft(5) + d.ToString("tt", Inv);
        }

        static Exception Fail(object v, TType dst)
        {
            return new SqlError(245, "Conversion failed when converting the " + (v is string ? "nvarchar" : "numeric") + " value '" + v + "' to data type " + dst + ".");
        }

        // T-SQL conversion of a SQLite value of type src to type dst (CAST/CONVERT/assignments).
        public static object To(object v, TType src, TType dst, int style = -1)
        {
            if (v == null || v is DBNull) return null;
            if (v is bool) v = (bool)v ? 1L : 0L;
            if (v is int) v = (long)(int)v;
            if (v is decimal) v = (double)(decimal)v;
            if (v is DateTime) v = DtText((DateTime)v);
            switch (dst.K)
            {
                case TK.Unknown: return v;
                case TK.String:
                    {
                        string s;
                        if (src != null && src.K == TK.DateTime && v is string) { DateTime d; s = TryDate((string)v, out d) ? DateStyle(d, style) : (string)v; }
                        else if (v is long) s = (src != null && src.K == TK.Money) ? ((long)v).ToString("F2", Inv) : (src != null && src.K == TK.Decimal) ? ((long)v).ToString("F" + src.S, Inv) : ((long)v).ToString(Inv);
                        else if (v is double) s = NumText((double)v, src);
                        else if (v is byte[]) s = Encoding.Unicode.GetString((byte[])v);
                        else s = v.ToString();
                        if (dst.Len > 0 && s.Length > dst.Len) s = s.Substring(0, dst.Len);
                        return s;
                    }
                case TK.Bit:
                    {
                        if (v is string)
                        {
                            var s = ((string)v).Trim();
                            if (s.Equals("true", StringComparison.OrdinalIgnoreCase)) return 1L;
                            if (s.Equals("false", StringComparison.OrdinalIgnoreCase)) return 0L;
                            double d; if (!double.TryParse(s, NumberStyles.Float, Inv, out d)) throw Fail(v, dst);
                            return d != 0 ? 1L : 0L;
                        }
                        if (v is byte[]) return 0L;
                        return Convert.ToDouble(v) != 0 ? 1L : 0L;
                    }
                case TK.TinyInt: case TK.SmallInt: case TK.Int: case TK.BigInt:
                    {
                        if (v is string)
                        {
                            var s = ((string)v).Trim();
                            if (src != null && src.K == TK.DateTime) return (long)Math.Floor((ToDate(s) - Base).TotalDays + 0.5);
                            long l; if (long.TryParse(s, NumberStyles.Integer, Inv, out l)) return l;
                            if (s.Length == 0) return 0L;
                            double d; if (double.TryParse(s, NumberStyles.Float, Inv, out d) && (src == null || src.K != TK.String || s.Contains("."))) { if (src != null && src.K == TK.String) throw Fail(v, dst); return (long)Math.Truncate(d); }
                            throw Fail(v, dst);
                        }
                        if (v is double) return (long)Math.Truncate((double)v);
                        // Binary gives 0 here, where SQL Server reads the bytes as a big-endian
                        // integer, so 0x0000000A casts to 10.
                        if (v is byte[]) return 0L;
                        return v;
                    }
                case TK.Decimal: case TK.Money: case TK.Real: case TK.Float:
                    {
                        double d;
                        if (v is string)
                        {
                            var s = ((string)v).Trim();
                            if (src != null && src.K == TK.DateTime) d = (ToDate(s) - Base).TotalDays;
                            else if (s.Length == 0 && dst.K != TK.Decimal) d = 0;
                            else if (!double.TryParse(s, NumberStyles.Float, Inv, out d)) throw new SqlError(8114, "Error converting data type nvarchar to " + dst + ".");
                        }
                        else if (v is byte[]) d = 0;
                        else d = Convert.ToDouble(v);
                        // The rounded decimal is held as a double, so past about 15 significant
                        // digits it is no longer exact, unlike SQL Server decimal, which is exact
                        // up to 38 digits.
                        if (dst.K == TK.Decimal) d = (double)Math.Round((decimal)d, dst.S, MidpointRounding.AwayFromZero);
                        if (dst.K == TK.Money) d = (double)Math.Round((decimal)d, 4, MidpointRounding.AwayFromZero);
                        return d;
                    }
                case TK.DateTime:
                    return DtText(ToDate(v));
                case TK.Binary:
                    if (v is byte[]) return v;
                    if (v is string) return Encoding.Unicode.GetBytes((string)v);
                    // Every integer, a bigint included, gives 4 big-endian bytes of its low 32
                    // bits, where SQL Server gives 8 bytes for a bigint.
                    if (v is long) { var b = BitConverter.GetBytes((int)(long)v); Array.Reverse(b); return b; }
                    return v;
            }
            return v;
        }

        // Turns a SQLite value into the .NET value sent for a result column of type t.
        public static object Out(object v, TType t)
        {
            if (v == null || v is DBNull) return null;
            switch (t.K)
            {
                case TK.DateTime:
                    {
                        if (v is string) { DateTime d; if (TryDate((string)v, out d)) return d; return null; }
                        if (v is long || v is double) return Base.AddDays(Convert.ToDouble(v));
                        return null;
                    }
                case TK.String:
                    if (v is string) return v;
                    return To(v, null, t);
                case TK.Binary:
                    return To(v, null, t);
                default:
                    return To(v, v is string ? new TType(TK.String) : null, t);
            }
        }

        // Type of a result column whose expression type is unknown: judged from the values.
        public static TType FromValues(List<object[]> rows, int ord)
        {
            TType t = null;
            foreach (var r in rows)
            {
                var v = r[ord];
                if (v == null || v is DBNull) continue;
                TType vt = v is long ? ((long)v > int.MaxValue || (long)v < int.MinValue ? TType.BigInt : TType.Int)
                    : v is double ? TType.Flt : v is byte[] ? new TType(TK.Binary) : TType.Str;
                if (t == null) t = vt;
                else if (t.K != vt.K)
                {
                    if (t.IsNum && vt.IsNum) t = TType.Max(t, vt); else t = TType.Str;
                }
            }
            return t ?? TType.Int;
        }
    }
}
