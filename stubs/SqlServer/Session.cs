// Stand-in for SQL Server: one client connection — login, batches, RPC, transactions — answered over TDS.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using Microsoft.Data.Sqlite;

namespace SqlStandIn
{
    class Var { public TType T; public object V; }

    class Ctx
    {
        public Dictionary<string, Var> Vars = new Dictionary<string, Var>();
        public int RowCount; public bool InProc, InFunc, Returned, Break, Continue; public object Ret;
    }

    partial class Session
    {
        public SqliteConnection Conn; public Database Db; public string DbName = "master", User = "";
        public Dictionary<string, TableInfo> Temps = new Dictionary<string, TableInfo>(StringComparer.OrdinalIgnoreCase);
        public int TranCount, Spid; public bool NoCount; public long LastIdentity;
        readonly Stream net; readonly TcpClient client;
        public TdsWriter W = new TdsWriter();
        int funcVersion = -1;
        static int spids = 50;
        static long tranIds = 1;
        byte[] tranDesc = new byte[8];
        bool rpcMode; bool hadError;

        public Session(TcpClient c) { client = c; net = c.GetStream(); Spid = System.Threading.Interlocked.Increment(ref spids); }

        public static string ParamName(string key)
        {
            var sb = new StringBuilder("@v_");
            foreach (var ch in key.Substring(1)) sb.Append(char.IsLetterOrDigit(ch) || ch == '_' ? ch.ToString() : "_" + ((int)ch).ToString("x"));
            return sb.ToString();
        }

        public void Run()
        {
            var rd = new TdsReader(net);
            try
            {
                while (true)
                {
                    byte type, status;
                    var msg = rd.ReadMessage(out type, out status);
                    if ((status & 0x08) != 0 && Conn != null) ResetSession(true);
                    else if ((status & 0x10) != 0 && Conn != null) ResetSession(false);
                    switch (type)
                    {
                        case 0x12: PreLogin(msg); break;
                        case 0x10: if (!Login(msg)) return; break;
                        case 0x01: Batch(msg); break;
                        case 0x03: Rpc(msg); break;
                        case 0x0E: Tm(msg); break;
                        case 0x06: W.Done(0xFD, TdsWriter.DoneAttn, 0, 0); W.Flush(net); break;
                        default: return;
                    }
                }
            }
            catch (EndOfStreamException) { }
            catch (IOException) { }
            catch (Exception e) { Console.Error.WriteLine("session " + Spid + ": " + e); }
            finally
            {
                try { if (Conn != null) { if (TranCount > 0) Exec0("ROLLBACK"); Conn.Dispose(); } } catch { }
                try { client.Close(); } catch { }
            }
        }

        /// <summary>
        /// Only the open transaction, NOCOUNT and the temporary tables are reset; the current
        /// database stays as it is. SQL Server's connection reset also returns to the login
        /// database and restores other session settings.
        /// </summary>
        void ResetSession(bool tran)
        {
            if (tran && TranCount > 0) { try { Exec0("ROLLBACK"); } catch { } TranCount = 0; }
            NoCount = false;
            foreach (var t in Temps.Keys.ToList()) { try { Exec0("DROP TABLE IF EXISTS temp." + Translator.Q(t)); } catch { } }
            Temps.Clear();
        }

        /// <summary>
        /// The client's prelogin payload is never read, and the same fixed reply is sent every
        /// time. SQL Server answers according to the encryption and other options the client asks
        /// for.
        /// </summary>
        void PreLogin(byte[] msg)
        {
            // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
            var opts = new List<KeyValuePair<byte, byte[]>> {
                new KeyValuePair<byte, byte[]>(0, new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }),
                new KeyValuePair<byte, byte[]>(1, new byte[] { 2 }),
                new KeyValuePair<byte, byte[]>(2, new byte[] { 0 }),
                new KeyValuePair<byte, byte[]>(3, new byte[0]),
                new KeyValuePair<byte, byte[]>(4, new byte[] { 0 }) };
            int off = opts.Count * 5 + 1;
            foreach (var o in opts) { W.B(o.Key); W.B((byte)(off >> 8)); W.B((byte)off); W.B(0); W.B((byte)o.Value.Length); off += o.Value.Length; }
            W.B(0xFF);
            foreach (var o in opts) W.Bytes(o.Value);
            W.Flush(net);
        }

        bool Login(byte[] m)
        {
            int pkt = BitConverter.ToInt32(m, 8);
            string user = TdsParse.LoginString(m, 40), pass = TdsParse.LoginString(m, 44, true), db = TdsParse.LoginString(m, 68);
            string expected;
            if (!Server.Logins.TryGetValue(user, out expected) || expected != pass)
            {
                W.Message(true, 18456, 1, 14, "Login failed for user '" + user + "'.", Server.Name, "", 1);
                W.Done(0xFD, TdsWriter.DoneError, 0, 0);
                W.Flush(net);
                return false;
            }
            User = user;
            if (string.IsNullOrEmpty(db)) db = "master";
            UseDb(db);
            W.Message(false, 5701, 2, 0, "Changed database context to '" + db + "'.", Server.Name, "", 1);
            W.EnvChangeBin(7, TdsWriter.Collation, new byte[0]);
            W.EnvChange(2, "us_english", "");
            W.LoginAck("Microsoft SQL Server");
            if (pkt >= 512 && pkt <= 32767) { W.EnvChange(4, pkt.ToString(), "4096"); }
            W.Done(0xFD, 0, 0, 0);
            W.Flush(net);
            if (pkt >= 512 && pkt <= 32767) W.PacketSize = pkt;
            return true;
        }

        void UseDb(string db)
        {
            if (!System.Text.RegularExpressions.Regex.IsMatch(db, @"^[\w\-. ]+$")) throw new SqlError(911, "Database '" + db + "' does not exist. Make sure that the name is entered correctly.");
            var old = DbName;
            if (Conn != null) { if (TranCount > 0) Exec0("ROLLBACK"); TranCount = 0; Conn.Dispose(); }
            Temps.Clear();
            Db = Database.Get(db);
            Conn = Db.Open();
            DbName = Db.Name;
            funcVersion = -1;
            W.EnvChange(1, db, old);
        }

        void Exec0(string sql)
        {
            using (var c = Conn.CreateCommand()) { c.CommandText = sql; c.ExecuteNonQuery(); }
        }

        // ---------- requests ----------
        void Batch(byte[] msg)
        {
            var p = new TdsParse(msg); p.SkipAllHeaders();
            string sql = Encoding.Unicode.GetString(msg, p.P, msg.Length - p.P);
            rpcMode = false; hadError = false;
            RunText(sql, new Ctx());
            W.Done(0xFD, hadError ? TdsWriter.DoneError : 0, 0, 0);
            W.Flush(net);
        }

        void Rpc(byte[] msg)
        {
            var p = new TdsParse(msg); p.SkipAllHeaders();
            while (p.P < msg.Length)
            {
                string name = null; int procId = 0;
                int nl = p.U16();
                if (nl == 0xFFFF) procId = p.U16(); else { p.P -= 2; name = p.USVarChar(); }
                p.U16();
                var args = new List<KeyValuePair<string, Var>>();
                hadError = false;
                try
                {
                    while (p.P < msg.Length && msg[p.P] != 0xFF && msg[p.P] != 0x80)
                    {
                        string pn = p.BVarChar(); p.U8();
                        TType t; var v = p.ReadTypedValue(out t);
                        args.Add(new KeyValuePair<string, Var>(pn, new Var { T = t, V = v }));
                    }
                }
                catch (SqlError e) { Error(e); p.P = msg.Length; }
                if (p.P < msg.Length) p.P++;
                if (hadError) { W.Done(0xFE, TdsWriter.DoneError, 0, 0); continue; }
                rpcMode = true;
                var ctx = new Ctx { InProc = true };
                // Of the numbered system procedures only id 10, sp_executesql, is run. Any other
                // id, such as those of sp_prepare or sp_execute, ends in error 2812, whereas SQL
                // Server runs them.
                if (procId == 10 || (name != null && name.TrimStart('[').StartsWith("sp_executesql", StringComparison.OrdinalIgnoreCase)))
                {
                    string sql = args.Count > 0 ? args[0].Value.V as string : "";
                    for (int i = 2; i < args.Count; i++)
                        ctx.Vars[args[i].Key.ToLowerInvariant()] = args[i].Value;
                    RunText(sql ?? "", ctx);
                }
                else if (name != null)
                {
                    try { CallProc(name, args, ctx); }
                    catch (SqlError e) { Error(e); }
                }
                else Error(new SqlError(2812, "Could not find stored procedure '" + procId + "'."));
                W.ReturnStatus(ctx.Ret is long ? (int)(long)ctx.Ret : 0);
                W.Done(0xFE, (hadError ? TdsWriter.DoneError : 0) | (p.P < msg.Length ? TdsWriter.DoneMore : 0), 0, 0);
            }
            W.Flush(net);
        }

        void Tm(byte[] msg)
        {
            var p = new TdsParse(msg); p.SkipAllHeaders();
            int kind = p.U16();
            hadError = false;
            try
            {
                // Save-transaction requests (kind 9) are accepted without creating a savepoint,
                // and other request kinds get only a DONE. SQL Server acts on both.
                if (kind == 5) BeginTran();
                else if (kind == 7 || kind == 8)
                {
                    // Any transaction name is skipped, so a rollback request that names a
                    // savepoint still rolls back the whole transaction. SQL Server rolls back only
                    // to that savepoint.
                    int n = p.U8(); p.P += n * 2;
                    int flags = p.P < msg.Length ? p.U8() : 0;
                    if (kind == 7) { while (TranCount > 0) CommitTran(); } else RollbackTran();
                    if ((flags & 1) != 0) BeginTran();
                }
                else if (kind == 9) { }
            }
            catch (SqlError e) { Error(e); }
            catch (SqliteException e) { Error(Map(e)); }
            W.Done(0xFD, hadError ? TdsWriter.DoneError : 0, 0, 0);
            W.Flush(net);
        }

        void BeginTran()
        {
            if (TranCount == 0)
            {
                Exec0("BEGIN IMMEDIATE");
                var old = tranDesc;
                tranDesc = BitConverter.GetBytes(System.Threading.Interlocked.Increment(ref tranIds));
                W.EnvChangeBin(8, tranDesc, new byte[0]);
            }
            TranCount++;
        }

        void CommitTran()
        {
            if (TranCount == 0) throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
            TranCount--;
            if (TranCount == 0) { Exec0("COMMIT"); W.EnvChangeBin(9, new byte[0], tranDesc); }
        }

        void RollbackTran()
        {
            if (TranCount == 0) throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
            TranCount = 0;
            Exec0("ROLLBACK");
            Db.Invalidate();
            W.EnvChangeBin(10, new byte[0], tranDesc);
        }

        // ---------- output ----------
        public void Error(SqlError e)
        {
            hadError = true;
            W.Message(true, e.Number, e.State, e.Class, e.Message, Server.Name, "", Math.Max(1, e.Line));
            W.Done(rpcMode ? (byte)0xFF : (byte)0xFD, TdsWriter.DoneError | TdsWriter.DoneMore, 0, 0);
        }

        public void Info(string msg)
        {
            W.Message(false, 0, 1, 0, msg, Server.Name, "", 1);
        }

        public void DoneCount(int cmd, long n)
        {
            W.Done(rpcMode ? (byte)0xFF : (byte)0xFD, TdsWriter.DoneMore | (NoCount ? 0 : TdsWriter.DoneCount), cmd, n);
        }

        public void SendResult(List<Col> cols, List<object[]> rows)
        {
            for (int i = 0; i < cols.Count; i++)
            {
                var c = cols[i]; c.Ord = i;
                if (c.T.K == TK.Unknown) c.T = Conv.FromValues(rows, i);
                var conv = new object[rows.Count];
                try { for (int r = 0; r < rows.Count; r++) conv[r] = Conv.Out(rows[r][i], c.T); }
                catch (Exception)
                {
                    c.T = Conv.FromValues(rows, i);
                    for (int r = 0; r < rows.Count; r++) conv[r] = Conv.Out(rows[r][i], c.T);
                }
                for (int r = 0; r < rows.Count; r++) rows[r][i] = conv[r];
            }
            W.ColMetadata(cols, rows);
            foreach (var r in rows) W.Row(cols, r);
            DoneCount(0xC1, rows.Count);
        }

        public static SqlError Map(SqliteException e)
        {
            string m = e.Message;
            int i = m.IndexOf("SQLite Error");
            if (i >= 0) { int j = m.IndexOf(": '", i); if (j >= 0) m = m.Substring(j + 3).TrimEnd('.', '\''); }
            var mm = System.Text.RegularExpressions.Regex.Match(m, @"^\[(\d+)\] (.*)$", System.Text.RegularExpressions.RegexOptions.Singleline);
            if (mm.Success) return new SqlError(int.Parse(mm.Groups[1].Value), mm.Groups[2].Value);
            if (m.StartsWith("no such table: ")) return new SqlError(208, "Invalid object name '" + m.Substring(15).Replace("main.", "") + "'.");
            if (m.StartsWith("no such column: ")) return new SqlError(207, "Invalid column name '" + m.Substring(16) + "'.");
            // The duplicate-key text carries the SQLite message in parentheses, not SQL Server's
            // constraint name, object name and key value.
            if (m.Contains("UNIQUE constraint failed")) return new SqlError(2627, "Violation of PRIMARY KEY or UNIQUE KEY constraint. Cannot insert duplicate key. (" + m + ")");
            if (m.Contains("NOT NULL constraint failed")) return new SqlError(515, "Cannot insert the value NULL into column '" + m.Substring(m.LastIndexOf('.') + 1) + "'; column does not allow nulls. INSERT fails.");
            if (m.Contains("database is locked")) return new SqlError(1222, "Lock request time out period exceeded.");
            var inner = e.InnerException as SqlError;
            if (inner != null) return inner;
            return new SqlError(50000, m);
        }
    }
}
