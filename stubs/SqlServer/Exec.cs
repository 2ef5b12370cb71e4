// Stand-in for SQL Server: runs T-SQL statements (parsed by ScriptDom) on SQLite — control flow, variables, DML, DDL, routines.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlStandIn
{
    partial class Session
    {
        public void RunText(string sql, Ctx ctx)
        {
            IList<ParseError> errs;
            var script = (TSqlScript)new TSql160Parser(true).Parse(new StringReader(sql), out errs);
            if (errs.Count > 0)
            {
                var e = errs[0];
                string near = e.Message;
                var m = System.Text.RegularExpressions.Regex.Match(e.Message, "near (.*?)(, line|\\.?$)");
                // Every parse error becomes error number 102 here, while SQL Server also reports
                // other numbers, such as 156 for a misplaced keyword.
                Error(new SqlError(102, m.Success ? "Incorrect syntax near " + m.Groups[1].Value.Trim() + "." : e.Message) { Line = e.Line });
                return;
            }
            try
            {
                foreach (var b in script.Batches)
                    foreach (var st in b.Statements)
                    {
                        ExecTop(st, ctx);
                        // A RETURN at the top level stops all remaining statements, including
                        // those in later GO batches, whereas in SQL Server RETURN ends only the
                        // current batch.
                        if (ctx.Returned) return;
                    }
            }
            catch (AbortBatch) { }
        }

        class AbortBatch : Exception { }

        void ExecTop(TSqlStatement st, Ctx ctx)
        {
            // Any error raised by a statement ends the rest of the text here, while SQL Server
            // lets many errors, such as a duplicate key, end only the failing statement and goes
            // on with the batch.
            try { Exec(st, ctx); }
            catch (SqlError e) { if (e.Line == 0) e.Line = st.StartLine; Error(e); throw new AbortBatch(); }
            catch (SqliteException e) { var x = Map(e); x.Line = st.StartLine; Error(x); throw new AbortBatch(); }
        }

        void EnsureFunctions()
        {
            if (funcVersion == Db.Version) return;
            funcVersion = Db.Version;
            Conn.CreateFunction<object, string, string, long, object>("__cv", (v, s, d, st) => Guard(() => Conv.To(v, TType.Parse(s), TType.Parse(d), (int)st)), true);
            Conn.CreateFunction<object, string, string, object>("__trycv", (v, s, d) => { try { return Conv.To(v, TType.Parse(s), TType.Parse(d)); } catch { return null; } }, true);
            Conn.CreateFunction<object, object>("__dt", v => Conv.Dt(v), true);
            Conn.CreateFunction<object, object>("__num", v => Guard(() => Num(v)), true);
            Conn.CreateFunction<object>("__ident", () => LastIdentity == 0 ? null : (object)LastIdentity);
            Conn.CreateFunction<object, string>("__objname", v => { var s = Convert.ToString(v) ?? ""; var p = s.Split('.'); return p[p.Length - 1].Trim('[', ']', '"'); }, true);
            Conn.CreateFunction<string, object, object, object>("__dateadd", (p, n, d) => Guard(() => DateAdd(p, n, d)), true);
            Conn.CreateFunction<string, object, object, object>("__datediff", (p, a, b) => Guard(() => DateDiff(p, a, b)), true);
            Conn.CreateFunction<string, object, object>("__datepart", (p, d) => Guard(() => DatePart(p, d)), true);
            Conn.CreateFunction<object>("__charindex", a => { if (a[0] == null || a[1] == null) return null; int st = a.Length > 2 && a[2] != null ? Math.Max(1, Convert.ToInt32(a[2])) : 1; string h = Convert.ToString(a[1]); if (st > h.Length) return 0L; return (long)(h.IndexOf(Convert.ToString(a[0]), st - 1, StringComparison.OrdinalIgnoreCase) + 1); }, true);
            Conn.CreateFunction<object>("__replace", a => { if (a.Any(x => x == null)) return null; var f = Convert.ToString(a[1]); if (f.Length == 0) return Convert.ToString(a[0]); return System.Text.RegularExpressions.Regex.Replace(Convert.ToString(a[0]), System.Text.RegularExpressions.Regex.Escape(f), Convert.ToString(a[2]).Replace("$", "$$"), System.Text.RegularExpressions.RegexOptions.IgnoreCase); }, true);
            Conn.CreateFunction<object, object, object>("__right", (s, n) => { if (s == null || n == null) return null; var x = Convert.ToString(s); int k = Math.Max(0, Convert.ToInt32(n)); return k >= x.Length ? x : x.Substring(x.Length - k); }, true);
            Conn.CreateFunction<object, object>("__reverse", s => s == null ? null : new string(Convert.ToString(s).Reverse().ToArray()), true);
            Conn.CreateFunction<object, object>("__space", n => n == null ? null : new string(' ', Math.Max(0, Convert.ToInt32(n))), true);
            Conn.CreateFunction<object, object, object>("__replicate", (s, n) => s == null || n == null ? null : string.Concat(Enumerable.Repeat(Convert.ToString(s), Math.Max(0, Convert.ToInt32(n)))), true);
            Conn.CreateFunction<object>("__newid", () => Guid.NewGuid().ToString().ToUpperInvariant());
            Conn.CreateFunction<object, object>("__floor", v => v == null ? null : v is long ? v : (object)Math.Floor(Convert.ToDouble(v)), true);
            Conn.CreateFunction<object, object>("__ceiling", v => v == null ? null : v is long ? v : (object)Math.Ceiling(Convert.ToDouble(v)), true);
            Conn.CreateFunction<object, object>("__isnumeric", v => { double d; return v is long || v is double || (v is string && double.TryParse((string)v, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out d)) ? 1L : 0L; }, true);
            Conn.CreateFunction<object, object>("__isdate", v => { DateTime d; return v is string && ((string)v).Trim().Length > 0 && Conv.TryDate((string)v, out d) ? 1L : 0L; }, true);
            // Every string counts two bytes per character and any other non-binary value 8 bytes
            // here, whereas SQL Server's DATALENGTH gives one byte per character for varchar and 4
            // for int.
            Conn.CreateFunction<object, object>("__datalength", v => v == null ? null : v is byte[] ? ((byte[])v).Length : v is string ? (object)(long)(((string)v).Length * 2) : 8L, true);
            Conn.CreateFunction<object>("__str", a => { if (a[0] == null) return null; int len = a.Length > 1 ? Convert.ToInt32(a[1]) : 10, dec = a.Length > 2 ? Convert.ToInt32(a[2]) : 0; var s = Convert.ToDouble(a[0]).ToString("F" + dec, System.Globalization.CultureInfo.InvariantCulture).PadLeft(len); return s.Length > len ? new string('*', len) : s; }, true);
            // Any code is turned into a character here, while SQL Server's CHAR gives NULL for
            // codes outside 0 to 255.
            Conn.CreateFunction<object, object>("__char", v => v == null ? null : ((char)Convert.ToInt32(v)).ToString(), true);
            Conn.CreateFunction<object, object>("__nchar", v => v == null ? null : ((char)Convert.ToInt32(v)).ToString(), true);
            // Here a start one past the end appends, e.g. 'abc' at 4 with 'x' gives 'abcx', while
            // SQL Server's STUFF gives NULL when the start exceeds the string's length.
            Conn.CreateFunction<object>("__stuff", a => { if (a[0] == null) return null; var s = Convert.ToString(a[0]); int st = Convert.ToInt32(a[1]) - 1, n = Convert.ToInt32(a[2]); if (st < 0 || st > s.Length) return null; return s.Substring(0, st) + Convert.ToString(a[3]) + s.Substring(Math.Min(s.Length, st + n)); }, true);
            Conn.CreateFunction<object, object>("__quotename", v => v == null ? null : "[" + Convert.ToString(v).Replace("]", "]]") + "]", true);
            Conn.CreateFunction<object, object>("__sqrt", v => v == null ? null : (object)Math.Sqrt(Convert.ToDouble(v)), true);
            Conn.CreateFunction<object, object, object>("__power", (a, b) => a == null || b == null ? null : (object)Math.Pow(Convert.ToDouble(a), Convert.ToDouble(b)), true);
            Conn.CreateFunction<object, object>("__sign", v => v == null ? null : (object)(long)Math.Sign(Convert.ToDouble(v)), true);
            foreach (var r in Db.Routines(this).Values)
            {
                if (r.IsProc) continue;
                var rt = r;
                Conn.CreateFunction<object>("udf_" + r.Name, a => Guard(() => CallFunc(rt, a)));
            }
        }

        static object Guard(Func<object> f)
        {
            try { return f(); }
            catch (SqlError e) { throw new Exception("[" + e.Number + "] " + e.Message); }
        }

        static object Num(object v)
        {
            if (v == null || !(v is string)) return v;
            var s = ((string)v).Trim();
            long l; double d;
            if (long.TryParse(s, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out l)) return l;
            if (double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out d)) return d;
            if (s.Length == 0) return 0L;
            // 'true' and 'false' become 1 and 0 here, where SQL Server's conversion of those
            // strings to int fails with error 245.
            if (s.Equals("true", StringComparison.OrdinalIgnoreCase)) return 1L;
            if (s.Equals("false", StringComparison.OrdinalIgnoreCase)) return 0L;
            throw new SqlError(245, "Conversion failed when converting the nvarchar value '" + s + "' to data type int.");
        }

        static string PartName(string p)
        {
            switch (p.ToLowerInvariant())
            {
                case "yy": case "yyyy": case "year": return "y";
                case "qq": case "q": case "quarter": return "q";
                case "mm": case "m": case "month": return "m";
                case "dy": case "y": case "dayofyear": return "dy";
                case "dd": case "d": case "day": return "d";
                case "wk": case "ww": case "week": return "wk";
                case "dw": case "w": case "weekday": return "dw";
                case "hh": case "hour": return "h";
                case "mi": case "n": case "minute": return "mi";
                case "ss": case "s": case "second": return "s";
                // Microsecond, nanosecond and ISO week parts are not accepted and raise 155 here,
                // although SQL Server accepts them.
                case "ms": case "millisecond": return "ms";
            }
            throw new SqlError(155, "'" + p + "' is not a recognized datepart option.");
        }

        static object DateAdd(string p, object n, object d)
        {
            if (n == null || d == null) return null;
            var dt = Conv.ToDate(d); double k = Convert.ToDouble(Num(n)); int ik = (int)Math.Truncate(k);
            switch (PartName(p))
            {
                case "y": dt = dt.AddYears(ik); break;
                case "q": dt = dt.AddMonths(3 * ik); break;
                case "m": dt = dt.AddMonths(ik); break;
                // Day parts add the number with its fraction, e.g. 1.5 adds 36 hours, while the
                // other parts here, and all parts in SQL Server's DATEADD, truncate it, e.g. to 1.
                case "dy": case "d": case "dw": dt = dt.AddDays(k); break;
                case "wk": dt = dt.AddDays(7 * ik); break;
                case "h": dt = dt.AddHours(ik); break;
                case "mi": dt = dt.AddMinutes(ik); break;
                case "s": dt = dt.AddSeconds(ik); break;
                case "ms": dt = dt.AddMilliseconds(ik); break;
            }
            return Conv.DtText(dt);
        }

        static object DateDiff(string p, object a, object b)
        {
            if (a == null || b == null) return null;
            var x = Conv.ToDate(a); var y = Conv.ToDate(b);
            switch (PartName(p))
            {
                case "y": return (long)(y.Year - x.Year);
                case "q": return (long)((y.Year * 4 + (y.Month - 1) / 3) - (x.Year * 4 + (x.Month - 1) / 3));
                case "m": return (long)(y.Year * 12 + y.Month - x.Year * 12 - x.Month);
                case "dy": case "d": case "dw": return (long)(y.Date - x.Date).TotalDays;
                case "wk": return (long)Math.Floor(((y.Date - Conv.Base).TotalDays + 1) / 7) - (long)Math.Floor(((x.Date - Conv.Base).TotalDays + 1) / 7);
                case "h": return (long)Math.Floor((y - Conv.Base).TotalHours) - (long)Math.Floor((x - Conv.Base).TotalHours);
                case "mi": return (long)Math.Floor((y - Conv.Base).TotalMinutes) - (long)Math.Floor((x - Conv.Base).TotalMinutes);
                case "s": return (long)Math.Floor((y - Conv.Base).TotalSeconds) - (long)Math.Floor((x - Conv.Base).TotalSeconds);
                default: return (long)(y - x).TotalMilliseconds;
            }
        }

        static object DatePart(string p, object d)
        {
            if (d == null) return null;
            var x = Conv.ToDate(d);
            switch (PartName(p))
            {
                case "y": return (long)x.Year; case "q": return (long)((x.Month - 1) / 3 + 1); case "m": return (long)x.Month;
                // Weekday always counts Sunday as 1, as SQL Server does only when DATEFIRST is 7;
                // SET DATEFIRST has no effect here.
                case "dy": return (long)x.DayOfYear; case "d": return (long)x.Day; case "dw": return (long)x.DayOfWeek + 1;
                case "wk": return (long)((x.DayOfYear + (int)new DateTime(x.Year, 1, 1).DayOfWeek - 1) / 7 + 1);
                case "h": return (long)x.Hour; case "mi": return (long)x.Minute; case "s": return (long)x.Second;
                default: return (long)x.Millisecond;
            }
        }

        // ---------- running SQL ----------
        public SqliteCommand Cmd(string sql, Translator tr, Ctx ctx)
        {
            var c = Conn.CreateCommand();
            c.CommandText = sql;
            c.CommandTimeout = 60;
            foreach (var k in tr.Used)
            {
                var v = ctx.Vars[k].V;
                if (v is DateTime) v = Conv.DtText((DateTime)v);
                else if (v is bool) v = (bool)v ? 1L : 0L;
                else if (v is decimal) v = (double)(decimal)v;
                c.Parameters.AddWithValue(ParamName(k), v ?? DBNull.Value);
            }
            return c;
        }

        public List<object[]> Query(string sql, Translator tr, Ctx ctx)
        {
            EnsureFunctions();
            var rows = new List<object[]>();
            using (var c = Cmd(sql, tr, ctx))
            using (var r = c.ExecuteReader())
            {
                while (r.Read())
                {
                    var row = new object[r.FieldCount];
                    for (int i = 0; i < row.Length; i++) { var v = r.GetValue(i); row[i] = v is DBNull ? null : v; }
                    rows.Add(row);
                }
            }
            return rows;
        }

        public int NonQuery(string sql, Translator tr, Ctx ctx)
        {
            EnsureFunctions();
            using (var c = Cmd(sql, tr, ctx)) return c.ExecuteNonQuery();
        }

        object Scalar(ScalarExpression e, Ctx ctx, out TType t)
        {
            var tr = new Translator(this, ctx);
            string x = tr.Expr(e, new Scope(null), out t);
            var rows = Query("SELECT " + x, tr, ctx);
            return rows.Count > 0 ? rows[0][0] : null;
        }

        bool Cond(BooleanExpression b, Ctx ctx)
        {
            var tr = new Translator(this, ctx);
            var rows = Query("SELECT CASE WHEN " + tr.Bool(b, new Scope(null)) + " THEN 1 ELSE 0 END", tr, ctx);
            return Convert.ToInt64(rows[0][0]) == 1;
        }

        void Assign(Ctx ctx, string name, object v, TType src)
        {
            Var var;
            if (!ctx.Vars.TryGetValue(name.ToLowerInvariant(), out var)) throw new SqlError(137, "Must declare the scalar variable \"" + name + "\".");
            var.V = Conv.To(v, src, var.T);
        }

        // ---------- statements ----------
        void Exec(TSqlStatement st, Ctx ctx)
        {
            if (ctx.Returned || ctx.Break || ctx.Continue) return;
            EnsureFunctions();
            switch (st)
            {
                case SelectStatement s: Select(s, ctx); return;
                case InsertStatement s: Insert(s, ctx); return;
                case UpdateStatement s: Update(s, ctx); return;
                case DeleteStatement s: Delete(s, ctx); return;
                case DeclareVariableStatement s:
                    foreach (var d in s.Declarations)
                    {
                        var tr = new Translator(this, ctx);
                        var v = new Var { T = tr.DataType(d.DataType, 1) };
                        ctx.Vars[d.VariableName.Value.ToLowerInvariant()] = v;
                        if (d.Value != null) { TType t; Assign(ctx, d.VariableName.Value, Scalar(d.Value, ctx, out t), t); }
                    }
                    return;
                case SetVariableStatement s:
                    {
                        TType t;
                        var val = Scalar(s.Expression, ctx, out t);
                        if (s.AssignmentKind != AssignmentKind.Equals)
                        {
                            var tr = new Translator(this, ctx); TType vt;
                            var cur = tr.Var(s.Variable.Name, out vt);
                            string op = s.AssignmentKind == AssignmentKind.AddEquals ? (vt.IsStr ? "||" : "+") : s.AssignmentKind == AssignmentKind.SubtractEquals ? "-" : s.AssignmentKind == AssignmentKind.MultiplyEquals ? "*" : "/";
                            val = Query("SELECT " + cur + " " + op + " " + tr.Expr(s.Expression, new Scope(null), out t), tr, ctx)[0][0];
                        }
                        Assign(ctx, s.Variable.Name, val, t);
                        return;
                    }
                case IfStatement s:
                    if (Cond(s.Predicate, ctx)) Exec(s.ThenStatement, ctx);
                    else if (s.ElseStatement != null) Exec(s.ElseStatement, ctx);
                    return;
                case WhileStatement s:
                    while (!ctx.Returned && Cond(s.Predicate, ctx))
                    {
                        Exec(s.Statement, ctx);
                        if (ctx.Break) { ctx.Break = false; break; }
                        ctx.Continue = false;
                    }
                    return;
                case BreakStatement _: ctx.Break = true; return;
                case ContinueStatement _: ctx.Continue = true; return;
                case BeginEndBlockStatement s:
                    foreach (var x in s.StatementList.Statements) { Exec(x, ctx); if (ctx.Returned || ctx.Break || ctx.Continue) return; }
                    return;
                case ReturnStatement s:
                    {
                        if (s.Expression != null) { TType t; var v = Scalar(s.Expression, ctx, out t); ctx.Ret = v; }
                        ctx.Returned = true;
                        return;
                    }
                case BeginTransactionStatement _: BeginTran(); return;
                case CommitTransactionStatement _: CommitTran(); return;
                case RollbackTransactionStatement _: RollbackTran(); return;
                // No savepoint is recorded here, unlike SQL Server's SAVE TRANSACTION.
                case SaveTransactionStatement _: return;
                case UseStatement s: UseDb(s.DatabaseName.Value); return;
                case PredicateSetStatement s:
                    // Only NOCOUNT is taken from these options; others such as ANSI_NULLS or
                    // QUOTED_IDENTIFIER are accepted and ignored.
                    if ((s.Options & SetOptions.NoCount) != 0) NoCount = s.IsOn;
                    return;
                case SetStatisticsStatement _: case SetTransactionIsolationLevelStatement _: case SetIdentityInsertStatement _:
                // These SET forms are accepted and ignored, so SET ROWCOUNT limits no rows and
                // explicit identity values are taken without SET IDENTITY_INSERT, unlike SQL
                // Server.
                case SetRowCountStatement _: case SetCommandStatement _: case SetOnOffStatement _:
                    return;
                case PrintStatement s: { TType t; Info(Convert.ToString(Conv.To(Scalar(s.Expression, ctx, out t), t, TType.Str))); return; }
                case RaiseErrorStatement s:
                    {
                        TType t; var msg = Convert.ToString(Conv.To(Scalar(s.FirstParameter, ctx, out t), t, TType.Str));
                        var sev = Convert.ToInt32(Scalar(s.SecondParameter, ctx, out t));
                        if (sev <= 10) { Info(msg); return; }
                        // The message is used as given, without substituting printf-style
                        // arguments as SQL Server's RAISERROR does, the state argument is ignored,
                        // and severity above 16 is lowered to 16.
                        throw new SqlError(50000, msg) { Class = (byte)Math.Min(16, sev) };
                    }
                case ExecuteStatement s: Execute(s, ctx); return;
                case CreateTableStatement s: CreateTable(s, ctx); return;
                case CreateViewStatement s: CreateView(s, s.SchemaObjectName, s.Columns, s.SelectStatement, ctx, false); return;
                case AlterViewStatement s: CreateView(s, s.SchemaObjectName, s.Columns, s.SelectStatement, ctx, true); return;
                case CreateOrAlterViewStatement s: CreateView(s, s.SchemaObjectName, s.Columns, s.SelectStatement, ctx, true); return;
                case FunctionStatementBody s: CreateRoutine(s, s.Name.BaseIdentifier.Value, "FN", !(s is CreateFunctionStatement)); return;
                case ProcedureStatementBody s: CreateRoutine(s, s.ProcedureReference.Name.BaseIdentifier.Value, "P", !(s is CreateProcedureStatement)); return;
                case DropObjectsStatement s: Drop(s, ctx); return;
                case TruncateTableStatement s:
                    {
                        var tr = new Translator(this, ctx);
                        var src = tr.AddTable(s.TableName.BaseIdentifier.Value, null, new Scope(null));
                        NonQuery("DELETE FROM " + src.Tab.SqlName, tr, ctx);
                        return;
                    }
                case AlterTableAddTableElementStatement s: AlterAdd(s, ctx); return;
                case CreateIndexStatement s:
                    {
                        var tr = new Translator(this, ctx);
                        var src = tr.AddTable(s.OnName.BaseIdentifier.Value, null, new Scope(null));
                        NonQuery("CREATE " + (s.Unique ? "UNIQUE " : "") + "INDEX IF NOT EXISTS " + Translator.Q(s.OnName.BaseIdentifier.Value + "_" + s.Name.Value) + " ON " + src.Tab.SqlName + "(" + string.Join(", ", s.Columns.Select(c => Translator.Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value))) + ")", tr, ctx);
                        return;
                    }
            }
            throw new SqlError(102, "Statement not supported by the stand-in: " + st.GetType().Name + ".");
        }

        // ---------- SELECT ----------
        void Select(SelectStatement s, Ctx ctx)
        {
            var qs = s.QueryExpression as QuerySpecification;
            if (qs != null && qs.SelectElements.Any(e => e is SelectSetVariable)) { SelectAssign(qs, ctx); return; }
            var tr = new Translator(this, ctx);
            List<Col> cols;
            string sql = tr.Query(s.QueryExpression, null, out cols, s.Into != null);
            if (s.Into != null)
            {
                string name = s.Into.BaseIdentifier.Value;
                bool temp = name.StartsWith("#");
                if (temp ? Temps.ContainsKey(name) : Db.ObjectId(this, name) != 0) throw new SqlError(2714, "There is already an object named '" + name + "' in the database.");
                for (int i = 0; i < cols.Count; i++) if (string.IsNullOrEmpty(cols[i].Name)) throw new SqlError(1038, "An object or column name is missing or empty.");
                if (temp) Temps[name] = new TableInfo { Name = name, SqlName = Translator.Q(name), Cols = cols };
                else Db.AddColumns(this, Db.AddObject(this, name, "U", 0, null), cols);
                NonQuery("CREATE " + (temp ? "TEMP " : "") + "TABLE " + Translator.Q(name) + " (" + string.Join(", ", cols.Select(c => Translator.Q(c.Name) + " " + c.T.SqliteDecl())) + ")", tr, ctx);
                int n = NonQuery("INSERT INTO " + Translator.Q(name) + " SELECT * FROM (" + sql + ")", tr, ctx);
                ctx.RowCount = n; DoneCount(0xC1, n);
                return;
            }
            var rows = Query(sql, tr, ctx);
            ctx.RowCount = rows.Count;
            SendResult(cols, rows);
        }

        // Leftmost operand of a chain of +.
        static ScalarExpression Leftmost(ScalarExpression e, List<ScalarExpression> rest)
        {
            while (e is BinaryExpression && ((BinaryExpression)e).BinaryExpressionType == BinaryExpressionType.Add)
            {
                var b = (BinaryExpression)e;
                rest.Insert(0, b.SecondExpression);
                e = b.FirstExpression;
            }
            while (e is ParenthesisExpression && rest.Count == 0) e = ((ParenthesisExpression)e).Expression;
            return e;
        }

        // SELECT @a = x, @b = @b + y FROM ... : assignments evaluated per row, in order.
        void SelectAssign(QuerySpecification qs, Ctx ctx)
        {
            var tr = new Translator(this, ctx);
            var sc = new Scope(null);
            string from = qs.FromClause != null ? tr.From(qs.FromClause, sc) : null;
            var items = new List<string>();
            var targets = new List<Tuple<string, bool, TType, bool>>(); // var, accumulate, expression type, string concat
            foreach (var el in qs.SelectElements)
            {
                var sv = el as SelectSetVariable;
                if (sv == null) throw new SqlError(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.");
                string key = sv.Variable.Name.ToLowerInvariant();
                Var v;
                if (!ctx.Vars.TryGetValue(key, out v)) throw new SqlError(137, "Must declare the scalar variable \"" + sv.Variable.Name + "\".");
                var rest = new List<ScalarExpression>();
                var left = Leftmost(sv.Expression, rest);
                var lv = left as VariableReference;
                TType t;
                if (sv.AssignmentKind == AssignmentKind.Equals && lv != null && rest.Count > 0 && lv.Name.ToLowerInvariant() == key && !tr.Inline.ContainsKey(key))
                {
                    var parts = new List<string>(); TType pt = TType.Unknown;
                    foreach (var r in rest) { TType t1; parts.Add(tr.Expr(r, sc, out t1)); pt = TType.Max(pt, t1); }
                    bool concat = v.T.IsStr || (v.T.K == TK.Unknown && pt.IsStr);
                    items.Add("(" + string.Join(concat ? " || " : " + ", parts) + ")");
                    targets.Add(Tuple.Create(key, true, pt, concat));
                }
                else
                {
                    string x = tr.Expr(sv.Expression, sc, out t);
                    if (sv.AssignmentKind != AssignmentKind.Equals)
                    {
                        TType vt; string cur = tr.Var(sv.Variable.Name, out vt);
                        x = "(" + cur + (sv.AssignmentKind == AssignmentKind.AddEquals ? (vt.IsStr ? " || " : " + ") : " - ") + x + ")";
                    }
                    items.Add(x);
                    targets.Add(Tuple.Create(key, false, t, false));
                    tr.Inline[key] = new KeyValuePair<string, TType>("(" + tr.Conv(x, t, v.T) + ")", v.T);
                }
            }
            var sb = new StringBuilder("SELECT " + string.Join(", ", items));
            if (from != null) sb.Append(" FROM ").Append(from);
            if (qs.WhereClause != null) sb.Append(" WHERE ").Append(tr.Bool(qs.WhereClause.SearchCondition, sc));
            if (qs.GroupByClause != null)
                sb.Append(" GROUP BY ").Append(string.Join(", ", qs.GroupByClause.GroupingSpecifications.Select(g => { TType t; return tr.Expr(((ExpressionGroupingSpecification)g).Expression, sc, out t); })));
            if (qs.HavingClause != null) sb.Append(" HAVING ").Append(tr.Bool(qs.HavingClause.SearchCondition, sc));
            if (qs.OrderByClause != null)
                sb.Append(" ORDER BY ").Append(string.Join(", ", qs.OrderByClause.OrderByElements.Select(o => { TType t; return tr.Expr(o.Expression, sc, out t) + (o.SortOrder == SortOrder.Descending ? " DESC" : ""); })));
            // TOP becomes a plain LIMIT, so PERCENT and WITH TIES are not applied as in SQL
            // Server.
            if (qs.TopRowFilter != null) { TType t; sb.Append(" LIMIT ").Append(tr.Expr(qs.TopRowFilter.Expression, sc, out t)); }
            var rows = Query(sb.ToString(), tr, ctx);
            foreach (var row in rows)
                for (int i = 0; i < targets.Count; i++)
                {
                    var tg = targets[i]; var v = ctx.Vars[tg.Item1];
                    if (!tg.Item2) { v.V = Conv.To(row[i], tg.Item3, v.T); continue; }
                    if (v.V == null || row[i] == null) { v.V = null; continue; }
                    if (tg.Item4) v.V = Conv.To(Convert.ToString(Conv.To(v.V, v.T, TType.Str)) + Convert.ToString(Conv.To(row[i], tg.Item3, TType.Str)), TType.Str, v.T);
                    else v.V = Conv.To(Convert.ToDouble(Num(v.V)) + Convert.ToDouble(Num(row[i])), TType.Flt, v.T);
                }
            ctx.RowCount = rows.Count;
            if (!NoCount && !ctx.InFunc) DoneCount(0xC1, rows.Count);
        }

        // ---------- DML ----------
        string ValueFor(string x, TType from, Col target, Translator tr)
        {
            if (target.T.K == TK.DateTime && from.K != TK.DateTime) return "__dt(" + x + ")";
            if (target.T.K == TK.Bit && from.K != TK.Bit) return "__cv(" + x + ", " + Translator.Lit(from.ToString()) + ", 'bit', -1)";
            if (target.T.IsStr && from.K == TK.DateTime) return tr.Conv(x, from, target.T);
            if (target.T.IsStr && (from.K == TK.Decimal || from.K == TK.Money || from.K == TK.Float || from.K == TK.Real)) return tr.Conv(x, from, target.T);
            if (target.T.IsInt && (from.K == TK.Decimal || from.K == TK.Money || from.K == TK.Float || from.K == TK.Real)) return tr.Conv(x, from, target.T);
            return x;
        }

        void Insert(InsertStatement s, Ctx ctx)
        {
            var spec = s.InsertSpecification;
            var nt = spec.Target as NamedTableReference;
            if (nt == null) throw new SqlError(102, "INSERT target not supported.");
            var tr = new Translator(this, ctx);
            var tsc = new Scope(null);
            var src = tr.AddTable(nt.SchemaObject.BaseIdentifier.Value, null, tsc);
            // Any view is refused as an INSERT target here, while SQL Server accepts one whose
            // columns come from a single base table.
            if (src.Tab.IsView) throw new SqlError(4405, "View or function '" + src.Tab.Name + "' is not updatable because the modification affects multiple base tables.");
            var cols = new List<Col>();
            if (spec.Columns.Count > 0)
                foreach (var c in spec.Columns)
                {
                    var n = c.MultiPartIdentifier.Identifiers.Last().Value;
                    var col = src.Cols.FirstOrDefault(x => string.Equals(x.Name, n, StringComparison.OrdinalIgnoreCase));
                    if (col == null) throw new SqlError(207, "Invalid column name '" + n + "'.");
                    cols.Add(col);
                }
            else cols = src.Cols.Where(c => !c.Identity).ToList();
            string head = "INSERT INTO " + src.Tab.SqlName + " (" + string.Join(", ", cols.Select(c => Translator.Q(c.Name))) + ") ";
            int n2;
            if (spec.InsertSource is ValuesInsertSource)
            {
                var vs = (ValuesInsertSource)spec.InsertSource;
                if (vs.IsDefaultValues) { n2 = NonQuery("INSERT INTO " + src.Tab.SqlName + " DEFAULT VALUES", tr, ctx); }
                else
                {
                    var rows = new List<string>();
                    foreach (var rv in vs.RowValues)
                    {
                        if (rv.ColumnValues.Count != cols.Count) throw new SqlError(213, "Column name or number of supplied values does not match table definition.");
                        var vals = new List<string>();
                        for (int i = 0; i < cols.Count; i++)
                        {
                            TType t; string x = tr.Expr(rv.ColumnValues[i], new Scope(null), out t);
                            vals.Add(ValueFor(x, t, cols[i], tr));
                        }
                        rows.Add("(" + string.Join(", ", vals) + ")");
                    }
                    n2 = NonQuery(head + "VALUES " + string.Join(", ", rows), tr, ctx);
                }
            }
            else if (spec.InsertSource is SelectInsertSource)
            {
                List<Col> qc;
                string q = tr.Query(((SelectInsertSource)spec.InsertSource).Select, null, out qc, true);
                if (qc.Count != cols.Count) throw new SqlError(213, "Column name or number of supplied values does not match table definition.");
                var vals = new List<string>();
                for (int i = 0; i < cols.Count; i++) vals.Add(ValueFor(Translator.Q("c" + i), qc[i].T, cols[i], tr));
                n2 = NonQuery(head + "SELECT " + string.Join(", ", vals) + " FROM (" + q + ")", tr, ctx);
            }
            else throw new SqlError(102, "INSERT ... EXEC is not supported by the stand-in.");
            if (src.Cols.Any(c => c.Identity) && n2 > 0)
                using (var c = Conn.CreateCommand()) { c.CommandText = "SELECT last_insert_rowid()"; LastIdentity = (long)c.ExecuteScalar(); }
            ctx.RowCount = n2;
            DoneCount(0xC3, n2);
        }

        // Finds the table reference named by an UPDATE/DELETE target (an alias or a table) in its FROM.
        Src TargetSrc(TableReference target, FromClause from, Translator tr, Scope sc, out string fromSql)
        {
            var nt = target as NamedTableReference;
            if (nt == null) throw new SqlError(102, "UPDATE/DELETE target not supported.");
            string name = nt.SchemaObject.BaseIdentifier.Value;
            fromSql = null;
            if (from != null)
            {
                fromSql = tr.From(from, sc);
                var m = sc.Srcs.FirstOrDefault(x => string.Equals(x.Alias, name, StringComparison.OrdinalIgnoreCase))
                    ?? sc.Srcs.FirstOrDefault(x => x.Tab != null && string.Equals(x.Tab.Name, name, StringComparison.OrdinalIgnoreCase));
                if (m != null && m.Tab != null) return m;
            }
            var t = tr.AddTable(name, null, sc);
            if (from != null)
            {
                // the target is not among the FROM tables: add it as a cross join
                fromSql = fromSql + ", " + t.Tab.SqlName + " AS " + Translator.Q(t.Alias);
            }
            return t;
        }

        void Update(UpdateStatement s, Ctx ctx)
        {
            var spec = s.UpdateSpecification;
            var tr = new Translator(this, ctx);
            var sc = new Scope(null);
            string fromSql;
            var t = TargetSrc(spec.Target, spec.FromClause, tr, sc, out fromSql);
            // Any view is refused here too, though SQL Server updates views over one base table.
            if (t.Tab.IsView) throw new SqlError(4405, "View '" + t.Tab.Name + "' is not updatable.");
            var sets = new List<string>();
            foreach (var sc0 in spec.SetClauses)
            {
                var a = sc0 as AssignmentSetClause;
                if (a == null || a.Column == null) throw new SqlError(102, "SET form not supported.");
                var n = a.Column.MultiPartIdentifier.Identifiers.Last().Value;
                var col = t.Cols.FirstOrDefault(x => string.Equals(x.Name, n, StringComparison.OrdinalIgnoreCase));
                if (col == null) throw new SqlError(207, "Invalid column name '" + n + "'.");
                TType vt; string x0 = tr.Expr(a.NewValue, sc, out vt);
                if (a.AssignmentKind != AssignmentKind.Equals)
                {
                    string cur = Translator.Q(t.Alias) + "." + Translator.Q(col.Name);
                    x0 = "(" + cur + (a.AssignmentKind == AssignmentKind.AddEquals ? (col.T.IsStr ? " || " : " + ") : a.AssignmentKind == AssignmentKind.SubtractEquals ? " - " : a.AssignmentKind == AssignmentKind.MultiplyEquals ? " * " : " / ") + x0 + ")";
                }
                sets.Add(Translator.Q(col.Name) + " = " + ValueFor(x0, vt, col, tr));
            }
            string where = spec.WhereClause != null ? tr.Bool(spec.WhereClause.SearchCondition, sc) : null;
            string sql;
            string top = "";
            if (spec.TopRowFilter != null) { TType tt; top = " LIMIT " + tr.Expr(spec.TopRowFilter.Expression, sc, out tt); }
            if (fromSql == null && top == "")
                sql = "UPDATE " + t.Tab.SqlName + " AS " + Translator.Q(t.Alias) + " SET " + string.Join(", ", sets) + (where != null ? " WHERE " + where : "");
            else
            {
                // SQLite's UPDATE ... FROM: the target is matched to its alias in the FROM by rowid
                string tmp = Translator.Q("__upd");
                sql = "UPDATE " + t.Tab.SqlName + " AS " + tmp + " SET " + string.Join(", ", sets) + " FROM " + (fromSql ?? t.Tab.SqlName + " AS " + Translator.Q(t.Alias))
                    + " WHERE " + tmp + ".rowid = " + Translator.Q(t.Alias) + ".rowid" + (where != null ? " AND (" + where + ")" : "")
                    + (top != "" ? " AND " + Translator.Q(t.Alias) + ".rowid IN (SELECT rowid FROM " + t.Tab.SqlName + top + ")" : "");
            }
            int n2 = NonQuery(sql, tr, ctx);
            ctx.RowCount = n2;
            DoneCount(0xC5, n2);
        }

        void Delete(DeleteStatement s, Ctx ctx)
        {
            var spec = s.DeleteSpecification;
            var tr = new Translator(this, ctx);
            var sc = new Scope(null);
            string fromSql;
            var t = TargetSrc(spec.Target, spec.FromClause, tr, sc, out fromSql);
            string where = spec.WhereClause != null ? tr.Bool(spec.WhereClause.SearchCondition, sc) : null;
            string top = "";
            if (spec.TopRowFilter != null) { TType tt; top = " LIMIT " + tr.Expr(spec.TopRowFilter.Expression, sc, out tt); }
            string sql;
            if (fromSql == null && top == "")
                sql = "DELETE FROM " + t.Tab.SqlName + " AS " + Translator.Q(t.Alias) + (where != null ? " WHERE " + where : "");
            else
                sql = "DELETE FROM " + t.Tab.SqlName + " WHERE rowid IN (SELECT " + Translator.Q(t.Alias) + ".rowid FROM " + (fromSql ?? t.Tab.SqlName + " AS " + Translator.Q(t.Alias)) + (where != null ? " WHERE " + where : "") + top + ")";
            int n2 = NonQuery(sql, tr, ctx);
            ctx.RowCount = n2;
            DoneCount(0xC4, n2);
        }

        // ---------- DDL ----------
        void CheckFree(string name)
        {
            if (Db.ObjectId(this, name) != 0) throw new SqlError(2714, "There is already an object named '" + name + "' in the database.");
        }

        string ColumnDdl(ColumnDefinition cd, Translator tr, Col col, List<string> pk, ref string pkName, ref bool identityPk)
        {
            var sb = new StringBuilder(Translator.Q(col.Name) + " ");
            // The identity column becomes SQLite's integer primary key, so seed and increment are
            // ignored and its values must be unique, whereas SQL Server honours the seed and
            // increment and does not make identity values unique by itself.
            if (col.Identity) sb.Append("INTEGER PRIMARY KEY AUTOINCREMENT");
            else sb.Append(col.T.SqliteDecl());
            foreach (var c in cd.Constraints)
            {
                if (c is NullableConstraintDefinition && !((NullableConstraintDefinition)c).Nullable && !col.Identity) sb.Append(" NOT NULL");
                var u = c as UniqueConstraintDefinition;
                if (u != null)
                {
                    if (u.IsPrimaryKey) { pk.Add(col.Name); if (u.ConstraintIdentifier != null) pkName = u.ConstraintIdentifier.Value; }
                    else if (!col.Identity) sb.Append(" UNIQUE");
                }
            }
            if (cd.DefaultConstraint != null)
            {
                TType t; string x = tr.Expr(cd.DefaultConstraint.Expression, new Scope(null), out t);
                sb.Append(" DEFAULT (" + ValueFor(x, t, col, tr) + ")");
            }
            return sb.ToString();
        }

        void CreateTable(CreateTableStatement s, Ctx ctx)
        {
            string name = s.SchemaObjectName.BaseIdentifier.Value;
            bool temp = name.StartsWith("#");
            if (temp) { if (Temps.ContainsKey(name)) throw new SqlError(2714, "There is already an object named '" + name + "' in the database."); }
            else CheckFree(name);
            var tr = new Translator(this, ctx);
            var cols = new List<Col>(); var defs = new List<string>(); var pk = new List<string>(); string pkName = null; bool idpk = false;
            foreach (var cd in s.Definition.ColumnDefinitions)
            {
                if (cd.ComputedColumnExpression != null) throw new SqlError(102, "Computed columns are not supported by the stand-in.");
                var col = new Col(cd.ColumnIdentifier.Value, tr.DataType(cd.DataType, 1)) { Identity = cd.IdentityOptions != null };
                if (col.Identity && cols.Any(c => c.Identity)) throw new SqlError(2744, "Multiple identity columns specified for table '" + name + "'. Only one identity column per table is allowed.");
                cols.Add(col);
                defs.Add(ColumnDdl(cd, tr, col, pk, ref pkName, ref idpk));
            }
            foreach (var tc in s.Definition.TableConstraints)
            {
                var u = tc as UniqueConstraintDefinition;
                // CHECK and FOREIGN KEY constraints are skipped here, so they are not enforced as
                // SQL Server would.
                if (u == null) continue;
                var names = u.Columns.Select(c => c.Column.MultiPartIdentifier.Identifiers.Last().Value).ToList();
                if (u.IsPrimaryKey) { pk.AddRange(names); if (u.ConstraintIdentifier != null) pkName = u.ConstraintIdentifier.Value; }
                else defs.Add("UNIQUE (" + string.Join(", ", names.Select(Translator.Q)) + ")");
            }
            var ident = cols.FirstOrDefault(c => c.Identity);
            // Since the identity column already holds SQLite's primary key, a key on other columns
            // is kept as UNIQUE; e.g. id IDENTITY with PRIMARY KEY (code) gives UNIQUE (code), so
            // code may hold NULLs that SQL Server's key would refuse.
            if (pk.Count > 0 && !(ident != null && pk.Count == 1 && string.Equals(pk[0], ident.Name, StringComparison.OrdinalIgnoreCase)))
                defs.Add((ident != null ? "UNIQUE (" : "PRIMARY KEY (") + string.Join(", ", pk.Select(Translator.Q)) + ")");
            NonQuery("CREATE " + (temp ? "TEMP " : "") + "TABLE " + Translator.Q(name) + " (" + string.Join(", ", defs) + ")", tr, ctx);
            if (temp) { Temps[name] = new TableInfo { Name = name, SqlName = Translator.Q(name), Cols = cols }; return; }
            long id = Db.AddObject(this, name, "U", 0, null);
            Db.AddColumns(this, id, cols);
            if (pk.Count > 0) Db.AddObject(this, pkName ?? "PK_" + name, "PK", id, null);
        }

        void AlterAdd(AlterTableAddTableElementStatement s, Ctx ctx)
        {
            var tr = new Translator(this, ctx);
            string name = s.SchemaObjectName.BaseIdentifier.Value;
            var src = tr.AddTable(name, null, new Scope(null));
            var newCols = new List<Col>();
            foreach (var cd in s.Definition.ColumnDefinitions)
            {
                var col = new Col(cd.ColumnIdentifier.Value, tr.DataType(cd.DataType, 1));
                var pk = new List<string>(); string pkn = null; bool b = false;
                NonQuery("ALTER TABLE " + src.Tab.SqlName + " ADD COLUMN " + ColumnDdl(cd, tr, col, pk, ref pkn, ref b), tr, ctx);
                newCols.Add(col);
            }
            foreach (var tc in s.Definition.TableConstraints)
            {
                var u = tc as UniqueConstraintDefinition;
                // A primary key added here is only entered in the catalog; no SQLite constraint is
                // made, so duplicate keys are still accepted, and other added table constraints
                // are skipped.
                if (u != null && u.IsPrimaryKey)
                {
                    if (Db.ObjectId(this, u.ConstraintIdentifier != null ? u.ConstraintIdentifier.Value : "PK_" + name, "PK") == 0)
                        Db.AddObject(this, u.ConstraintIdentifier != null ? u.ConstraintIdentifier.Value : "PK_" + name, "PK", src.Tab.Id, null);
                }
            }
            Db.AddColumns(this, src.Tab.Id, newCols, src.Cols.Count + 1);
        }

        static string FragmentText(TSqlFragment f)
        {
            var sb = new StringBuilder();
            for (int i = f.FirstTokenIndex; i <= f.LastTokenIndex; i++) sb.Append(f.ScriptTokenStream[i].Text);
            return sb.ToString();
        }

        void CreateView(TSqlStatement s, SchemaObjectName on, IList<Identifier> names, SelectStatement sel, Ctx ctx, bool replace)
        {
            string name = on.BaseIdentifier.Value;
            long old = Db.ObjectId(this, name, "V");
            // ALTER VIEW on a view that does not exist creates it here, while SQL Server fails
            // because the object is missing.
            if (old != 0 && replace) { NonQuery("DROP VIEW IF EXISTS " + Translator.Q(name), new Translator(this, ctx), ctx); Db.DropObject(this, old); }
            else CheckFree(name);
            var tr = new Translator(this, ctx);
            List<Col> cols;
            string sql = tr.Query(sel.QueryExpression, null, out cols, true);
            for (int i = 0; i < cols.Count; i++)
            {
                if (names != null && i < names.Count) cols[i].Name = names[i].Value;
                if (string.IsNullOrEmpty(cols[i].Name)) throw new SqlError(4511, "Create View or Function failed because no column name was specified for column " + (i + 1) + ".");
            }
            NonQuery("CREATE VIEW " + Translator.Q(name) + " (" + string.Join(", ", cols.Select(c => Translator.Q(c.Name))) + ") AS " + sql, tr, ctx);
            long id = Db.AddObject(this, name, "V", 0, FragmentText(s));
            Db.AddColumns(this, id, cols);
        }

        void CreateRoutine(TSqlStatement s, string name, string xtype, bool replace)
        {
            long old = Db.ObjectId(this, name, xtype);
            // Likewise ALTER FUNCTION or ALTER PROCEDURE on a missing routine creates it here
            // instead of failing as in SQL Server.
            if (old != 0 && replace) Db.DropObject(this, old);
            else CheckFree(name);
            var r = Database.MakeRoutine(s, this);
            if (r == null) throw new SqlError(102, "Only scalar functions are supported by the stand-in.");
            string text = FragmentText(s);
            if (s is AlterFunctionStatement || s is AlterProcedureStatement || s is CreateOrAlterFunctionStatement || s is CreateOrAlterProcedureStatement)
                text = System.Text.RegularExpressions.Regex.Replace(text, @"^\s*(alter|create\s+or\s+alter)", "CREATE", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            Db.AddObject(this, name, xtype, 0, text);
            Db.Invalidate();
        }

        void Drop(DropObjectsStatement s, Ctx ctx)
        {
            string[] types = s is DropTableStatement ? new[] { "U" } : s is DropViewStatement ? new[] { "V" } : s is DropFunctionStatement ? new[] { "FN" } : s is DropProcedureStatement ? new[] { "P" } : null;
            if (types == null) throw new SqlError(102, "DROP form not supported by the stand-in.");
            foreach (var o in s.Objects)
            {
                string name = o.BaseIdentifier.Value;
                if (name.StartsWith("#") && types[0] == "U")
                {
                    if (!Temps.Remove(name)) { if (s.IsIfExists) continue; throw new SqlError(3701, "Cannot drop the table '" + name + "', because it does not exist or you do not have permission."); }
                    NonQuery("DROP TABLE IF EXISTS temp." + Translator.Q(name), new Translator(this, ctx), ctx);
                    continue;
                }
                long id = Db.ObjectId(this, name, types);
                if (id == 0)
                {
                    if (s.IsIfExists) continue;
                    throw new SqlError(3701, "Cannot drop the " + (types[0] == "U" ? "table" : types[0] == "V" ? "view" : types[0] == "FN" ? "function" : "procedure") + " '" + name + "', because it does not exist or you do not have permission.");
                }
                var tr = new Translator(this, ctx);
                if (types[0] == "U") NonQuery("DROP TABLE IF EXISTS " + Translator.Q(name), tr, ctx);
                if (types[0] == "V") NonQuery("DROP VIEW IF EXISTS " + Translator.Q(name), tr, ctx);
                Db.DropObject(this, id);
                if (types[0] == "FN" || types[0] == "P") Db.Invalidate();
            }
        }

        // ---------- routines ----------
        object CallFunc(Routine r, object[] args)
        {
            var ctx = new Ctx { InFunc = true };
            for (int i = 0; i < r.Params.Count; i++)
            {
                var p = r.Params[i];
                object v = i < args.Length ? args[i] : null;
                // Missing trailing arguments take the parameter's default here, while SQL Server
                // requires every argument of a scalar function, with DEFAULT written out.
                if (i >= args.Length && r.Defaults[i] != null) { TType t; v = Scalar(r.Defaults[i], ctx, out t); }
                ctx.Vars[p.Name.ToLowerInvariant()] = new Var { T = p.T, V = Conv.To(v, null, p.T) };
            }
            var saved = W; W = new TdsWriter();
            try
            {
                foreach (var st in r.Body.Statements) { Exec(st, ctx); if (ctx.Returned) break; }
            }
            finally { W = saved; }
            var ret = Conv.To(ctx.Ret, null, r.Ret);
            if (ret is DateTime) ret = Conv.DtText((DateTime)ret);
            return ret;
        }

        void CallProc(string name, List<KeyValuePair<string, Var>> args, Ctx outer)
        {
            var parts = name.Split('.');
            string n = parts[parts.Length - 1].Trim('[', ']');
            var r = Db.GetProc(n, this);
            if (r == null) throw new SqlError(2812, "Could not find stored procedure '" + name + "'.");
            var ctx = new Ctx { InProc = true };
            for (int i = 0; i < r.Params.Count; i++)
            {
                var p = r.Params[i];
                Var given = null;
                var named = args.FirstOrDefault(a => string.Equals(a.Key, p.Name, StringComparison.OrdinalIgnoreCase));
                if (named.Value != null) given = named.Value;
                else if (i < args.Count && string.IsNullOrEmpty(args[i].Key)) given = args[i].Value;
                object v = given != null ? given.V : null;
                // A parameter given no value and lacking a default gets NULL here, where SQL
                // Server raises error 201.
                if (given == null && r.Defaults[i] != null) { TType t; v = Scalar(r.Defaults[i], ctx, out t); }
                ctx.Vars[p.Name.ToLowerInvariant()] = new Var { T = p.T, V = Conv.To(v, given != null ? given.T : null, p.T) };
            }
            bool savedRpc = rpcMode; rpcMode = true;
            try { foreach (var st in r.Body.Statements) { Exec(st, ctx); if (ctx.Returned) break; } }
            finally { rpcMode = savedRpc; }
            // Values assigned to OUTPUT parameters stay inside the call; the caller's variables
            // are not updated as in SQL Server.
            outer.Ret = ctx.Ret;
        }

        void Execute(ExecuteStatement s, Ctx ctx)
        {
            var ent = s.ExecuteSpecification.ExecutableEntity;
            if (ent is ExecutableStringList)
            {
                var sb = new StringBuilder();
                foreach (var x in ((ExecutableStringList)ent).Strings) { TType t; sb.Append(Convert.ToString(Scalar(x, ctx, out t))); }
                RunText(sb.ToString(), new Ctx());
                return;
            }
            var pr = ent as ExecutableProcedureReference;
            if (pr == null || pr.ProcedureReference.ProcedureReference == null) throw new SqlError(102, "EXEC form not supported by the stand-in.");
            string name = pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value;
            var args = new List<KeyValuePair<string, Var>>();
            foreach (var p in pr.Parameters)
            {
                TType t; var v = Scalar(p.ParameterValue, ctx, out t);
                args.Add(new KeyValuePair<string, Var>(p.Variable != null ? p.Variable.Name : "", new Var { T = t, V = v }));
            }
            if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
            {
                var c2 = new Ctx();
                // The parameter-definition string in the second argument is not read: only later
                // arguments passed by name become variables, typed as the values given, so
                // positional values and OUTPUT parameters don't work as in SQL Server.
                for (int i = 2; i < args.Count; i++) c2.Vars[args[i].Key.ToLowerInvariant()] = args[i].Value;
                RunText(Convert.ToString(args[0].Value.V), c2);
                return;
            }
            var tmp = new Ctx();
            CallProc(string.Join(".", pr.ProcedureReference.ProcedureReference.Name.Identifiers.Select(i => i.Value)), args, tmp);
            // A procedure ending without a RETURN value leaves NULL here, whereas SQL Server
            // returns 0.
            if (s.ExecuteSpecification.Variable != null) Assign(ctx, s.ExecuteSpecification.Variable.Name, tmp.Ret, TType.Int);
        }
    }
}
