// Stand-in for SQL Server: translates T-SQL expressions and queries (ScriptDom trees) into SQLite SQL with inferred T-SQL types.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlStandIn
{
    class Src { public string Alias; public TableInfo Tab; public List<Col> Cols; }

    class Scope
    {
        public Scope Parent; public List<Src> Srcs = new List<Src>(); public List<Col> Outs;
        public Scope(Scope p) { Parent = p; }
    }

    class Translator
    {
        public Session S; public Ctx C;
        public HashSet<string> Used = new HashSet<string>();
        public Dictionary<string, KeyValuePair<string, TType>> Inline = new Dictionary<string, KeyValuePair<string, TType>>();
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public Translator(Session s, Ctx c) { S = s; C = c; }

        public static string Q(string n) { return "\"" + n.Replace("\"", "\"\"") + "\""; }
        public static string Lit(string s) { return "'" + s.Replace("'", "''") + "'"; }
        /// <summary>
        /// Only the base identifier is kept, so the schema and database parts are dropped and dbo.T
        /// and x.T reach the same table here, while SQL Server resolves each name within its
        /// schema.
        /// </summary>
        static string Name(SchemaObjectName n) { return n.BaseIdentifier.Value; }

        // ---------- queries ----------
        public string Query(QueryExpression q, Scope outer, out List<Col> cols, bool aliasAll = false)
        {
            if (q is QuerySpecification) return Spec((QuerySpecification)q, outer, out cols, aliasAll);
            if (q is QueryParenthesisExpression)
            {
                var inner = Query(((QueryParenthesisExpression)q).QueryExpression, outer, out cols, aliasAll);
                return Order(q, "SELECT * FROM (" + inner + ")", cols, outer, true);
            }
            var bq = (BinaryQueryExpression)q;
            List<Col> c2;
            string a = Part(bq.FirstQueryExpression, outer, out cols, true);
            string b = Part(bq.SecondQueryExpression, outer, out c2, true);
            var ts = cols.Select((c, i) => i < c2.Count ? TType.Max(c.T, c2[i].T) : c.T).ToList();
            // As in SQL Server, each column takes the type of higher precedence and every branch's
            // values are converted to it (text '21' beside an int becomes 21).
            a = Branch(a, cols, ts, !aliasAll);
            b = Branch(b, c2, ts, false);
            cols = cols.Select((c, i) => new Col(c.Name, ts[i])).ToList();
            string op = bq.BinaryQueryExpressionType == BinaryQueryExpressionType.Union ? (bq.All ? " UNION ALL " : " UNION ")
                : bq.BinaryQueryExpressionType == BinaryQueryExpressionType.Except ? " EXCEPT " : " INTERSECT ";
            return Order(q, a + op + b, cols, outer, true);
        }

        // A branch translated with columns c0, c1, ... read and converted to the union's types,
        // under their own names or again as c0, c1, ...
        string Branch(string sql, List<Col> cols, List<TType> ts, bool keepNames)
        {
            return "SELECT " + string.Join(", ", cols.Select((c, i) => (i < ts.Count && c.T.K != TK.Unknown ? Conv(Q("c" + i), c.T, ts[i]) : Q("c" + i))
                + " AS " + Q(keepNames ? c.Name : "c" + i))) + " FROM (" + sql + ")";
        }

        string Part(QueryExpression q, Scope outer, out List<Col> cols, bool aliasAll)
        {
            var s = Query(q, outer, out cols, aliasAll);
            if (q.OrderByClause != null || (q is QuerySpecification && ((QuerySpecification)q).TopRowFilter != null) || q is QueryParenthesisExpression)
                return "SELECT * FROM (" + s + ")";
            return s;
        }

        // ORDER BY of a compound query: by result column position.
        string Order(QueryExpression q, string sql, List<Col> cols, Scope outer, bool compound)
        {
            if (q.OrderByClause == null) return sql;
            var parts = new List<string>();
            foreach (var o in q.OrderByClause.OrderByElements)
            {
                string term = null;
                var cr = o.Expression as ColumnReferenceExpression;
                if (cr != null && cr.MultiPartIdentifier != null)
                {
                    var n = cr.MultiPartIdentifier.Identifiers.Last().Value;
                    int i = cols.FindIndex(c => string.Equals(c.Name, n, StringComparison.OrdinalIgnoreCase));
                    if (i >= 0) term = (i + 1).ToString() + (cols[i].T.IsStr ? " COLLATE TSQL" : "");
                }
                var il = o.Expression as IntegerLiteral;
                if (il != null) term = il.Value;
                if (term == null) { TType t; term = Expr(o.Expression, new Scope(outer), out t); }
                parts.Add(term + (o.SortOrder == SortOrder.Descending ? " DESC" : ""));
            }
            return sql + " ORDER BY " + string.Join(", ", parts);
        }

        public string Spec(QuerySpecification qs, Scope outer, out List<Col> cols, bool aliasAll)
        {
            var sc = new Scope(outer);
            var sb = new StringBuilder("SELECT ");
            string from = qs.FromClause != null ? From(qs.FromClause, sc) : null;
            if (qs.UniqueRowFilter == UniqueRowFilter.Distinct) sb.Append("DISTINCT ");
            cols = new List<Col>();
            var items = new List<string>();
            foreach (var el in qs.SelectElements)
            {
                if (el is SelectStarExpression)
                {
                    var st = (SelectStarExpression)el;
                    string qual = st.Qualifier != null ? st.Qualifier.Identifiers.Last().Value : null;
                    bool any = false;
                    foreach (var src in sc.Srcs)
                    {
                        if (qual != null && !string.Equals(src.Alias, qual, StringComparison.OrdinalIgnoreCase) && !(src.Tab != null && string.Equals(src.Tab.Name, qual, StringComparison.OrdinalIgnoreCase))) continue;
                        foreach (var c in src.Cols)
                        {
                            items.Add(Q(src.Alias) + "." + Q(c.Name) + (aliasAll ? " AS " + Q("c" + items.Count) : ""));
                            cols.Add(new Col(c.Name, c.T));
                            any = true;
                        }
                    }
                    if (!any && qual != null) throw new SqlError(4104, "The multi-part identifier \"" + qual + "\" could not be bound.");
                }
                else if (el is SelectScalarExpression)
                {
                    var se = (SelectScalarExpression)el;
                    TType t;
                    string x = Expr(se.Expression, sc, out t);
                    string name = "";
                    if (se.ColumnName != null) name = se.ColumnName.Value;
                    else if (se.Expression is ColumnReferenceExpression && ((ColumnReferenceExpression)se.Expression).MultiPartIdentifier != null)
                        name = ((ColumnReferenceExpression)se.Expression).MultiPartIdentifier.Identifiers.Last().Value;
                    if (aliasAll) x += " AS " + Q("c" + items.Count);
                    else if (se.ColumnName != null) x += " AS " + Q(name);
                    items.Add(x);
                    cols.Add(new Col(name, t));
                }
                else throw new SqlError(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.");
            }
            sb.Append(string.Join(", ", items));
            int tailStart = sb.Length;
            if (from != null) sb.Append(" FROM ").Append(from);
            if (qs.WhereClause != null) sb.Append(" WHERE ").Append(Bool(qs.WhereClause.SearchCondition, sc));
            if (qs.GroupByClause != null)
            {
                var g = new List<string>();
                foreach (var gs in qs.GroupByClause.GroupingSpecifications)
                {
                    var eg = gs as ExpressionGroupingSpecification;
                    // ROLLUP, CUBE, GROUPING SETS and any other grouping that is not a plain
                    // expression give error 102 here, while SQL Server accepts them.
                    if (eg == null) throw new SqlError(102, "GROUP BY form is not supported.");
                    TType t; g.Add(Expr(eg.Expression, sc, out t));
                }
                sb.Append(" GROUP BY ").Append(string.Join(", ", g));
            }
            if (qs.HavingClause != null) sb.Append(" HAVING ").Append(Bool(qs.HavingClause.SearchCondition, sc));
            // FROM to HAVING, and the ORDER BY with a named or numbered column given as its
            // expression: TOP n WITH TIES counts the rows whose rank is at most n.
            string tail = sb.ToString(tailStart, sb.Length - tailStart);
            var ranks = new List<string>();
            sc.Outs = cols;
            if (qs.OrderByClause != null)
            {
                var parts = new List<string>();
                foreach (var o in qs.OrderByClause.OrderByElements)
                {
                    string term = null;
                    int i = -1;
                    var cr = o.Expression as ColumnReferenceExpression;
                    if (cr != null && cr.MultiPartIdentifier != null && cr.MultiPartIdentifier.Identifiers.Count == 1)
                    {
                        var n = cr.MultiPartIdentifier.Identifiers[0].Value;
                        i = cols.FindIndex(c => string.Equals(c.Name, n, StringComparison.OrdinalIgnoreCase));
                        if (i >= 0 && qs.SelectElements[Math.Min(i, qs.SelectElements.Count - 1)] is SelectScalarExpression && ((SelectScalarExpression)qs.SelectElements[i]).ColumnName != null && !aliasAll)
                            term = Q(cols[i].Name);
                        else if (i >= 0 && qs.UniqueRowFilter == UniqueRowFilter.Distinct) term = (i + 1).ToString();
                    }
                    TType ot = TType.Unknown, rt = TType.Unknown;
                    string rank = term;
                    if (term != null && qs.TopRowFilter != null && qs.TopRowFilter.WithTies)
                        rank = Expr(((SelectScalarExpression)qs.SelectElements[i]).Expression, sc, out rt);
                    if (term == null) rank = term = Expr(o.Expression, sc, out ot);
                    if (ot.IsStr) term += " COLLATE TSQL";
                    if (ot.IsStr || rt.IsStr) rank += " COLLATE TSQL";
                    parts.Add(term + (o.SortOrder == SortOrder.Descending ? " DESC" : ""));
                    ranks.Add(rank + (o.SortOrder == SortOrder.Descending ? " DESC" : ""));
                }
                sb.Append(" ORDER BY ").Append(string.Join(", ", parts));
            }
            if (qs.TopRowFilter != null)
            {
                TType t;
                string n = Expr(qs.TopRowFilter.Expression, sc, out t);
                if (qs.TopRowFilter.Percent)
                    n = "(SELECT CAST((count(*) * (" + n + ") + 99) / 100 AS INTEGER) FROM " + (from ?? "(SELECT 1)") + (qs.WhereClause != null ? " WHERE " + Bool(qs.WhereClause.SearchCondition, sc) : "") + ")";
                if (qs.TopRowFilter.WithTies && ranks.Count > 0)
                    n = "(SELECT count(*) FROM (SELECT RANK() OVER (ORDER BY " + string.Join(", ", ranks) + ") AS r" + tail + ") WHERE r <= " + n + ")";
                sb.Append(" LIMIT ").Append(n);
            }
            return sb.ToString();
        }

        public string From(FromClause f, Scope sc)
        {
            var parts = new List<string>();
            foreach (var r in f.TableReferences) parts.Add(TabRef(r, sc));
            return string.Join(", ", parts);
        }

        public Src AddTable(string name, string alias, Scope sc)
        {
            var ti = S.Db.GetTable(name, S);
            if (ti == null) throw new SqlError(208, "Invalid object name '" + name + "'.");
            var src = new Src { Alias = alias ?? ti.Name, Tab = ti, Cols = ti.Cols };
            sc.Srcs.Add(src);
            return src;
        }

        string TabRef(TableReference r, Scope sc)
        {
            if (r is NamedTableReference)
            {
                var nt = (NamedTableReference)r;
                string name = Name(nt.SchemaObject);
                var src = AddTable(name, nt.Alias != null ? nt.Alias.Value : null, sc);
                return src.Tab.SqlName + " AS " + Q(src.Alias);
            }
            if (r is QualifiedJoin)
            {
                var j = (QualifiedJoin)r;
                string a = TabRef(j.FirstTableReference, sc);
                string b = TabRef(j.SecondTableReference, sc);
                string kind = j.QualifiedJoinType == QualifiedJoinType.Inner ? " JOIN " : j.QualifiedJoinType == QualifiedJoinType.LeftOuter ? " LEFT JOIN "
                    : j.QualifiedJoinType == QualifiedJoinType.RightOuter ? " RIGHT JOIN " : " FULL JOIN ";
                return a + kind + b + " ON " + Bool(j.SearchCondition, sc);
            }
            if (r is UnqualifiedJoin)
            {
                var j = (UnqualifiedJoin)r;
                // CROSS APPLY and OUTER APPLY give error 102 here, while SQL Server supports both.
                if (j.UnqualifiedJoinType != UnqualifiedJoinType.CrossJoin) throw new SqlError(102, "APPLY is not supported.");
                return TabRef(j.FirstTableReference, sc) + " CROSS JOIN " + TabRef(j.SecondTableReference, sc);
            }
            if (r is JoinParenthesisTableReference)
                return "(" + TabRef(((JoinParenthesisTableReference)r).Join, sc) + ")";
            if (r is QueryDerivedTable)
            {
                var d = (QueryDerivedTable)r;
                List<Col> cols;
                string sql = Query(d.QueryExpression, sc.Parent, out cols, true);
                var outCols = new List<Col>();
                for (int i = 0; i < cols.Count; i++)
                {
                    string n = d.Columns != null && i < d.Columns.Count ? d.Columns[i].Value : cols[i].Name;
                    outCols.Add(new Col(n, cols[i].T));
                }
                string alias = d.Alias.Value;
                sc.Srcs.Add(new Src { Alias = alias, Cols = outCols });
                var names = string.Join(", ", outCols.Select((c, i) => Q("c" + i) + " AS " + Q(c.Name)));
                return "(SELECT " + names + " FROM (" + sql + ")) AS " + Q(alias);
            }
            throw new SqlError(102, "Unsupported table source " + r.GetType().Name + ".");
        }

        // ---------- columns ----------
        string Column(ColumnReferenceExpression cr, Scope sc, out TType t)
        {
            t = TType.Unknown;
            if (cr.ColumnType == ColumnType.Wildcard) return "*";
            if (cr.ColumnType == ColumnType.IdentityCol)
            {
                foreach (var src in sc.Srcs) foreach (var c in src.Cols) if (c.Identity) { t = c.T; return Q(src.Alias) + "." + Q(c.Name); }
            }
            var ids = cr.MultiPartIdentifier.Identifiers;
            string col = ids.Last().Value;
            string qual = ids.Count > 1 ? ids[ids.Count - 2].Value : null;
            for (var s = sc; s != null; s = s.Parent)
            {
                foreach (var src in s.Srcs)
                {
                    if (qual != null && !string.Equals(src.Alias, qual, StringComparison.OrdinalIgnoreCase)
                        && !(src.Tab != null && string.Equals(src.Tab.Name, qual, StringComparison.OrdinalIgnoreCase) && !s.Srcs.Any(x => string.Equals(x.Alias, qual, StringComparison.OrdinalIgnoreCase))))
                        continue;
                    foreach (var c in src.Cols)
                        if (string.Equals(c.Name, col, StringComparison.OrdinalIgnoreCase)) { t = c.T; return Q(src.Alias) + "." + Q(c.Name); }
                }
                if (qual == null && s.Outs != null)
                    foreach (var c in s.Outs)
                        if (string.Equals(c.Name, col, StringComparison.OrdinalIgnoreCase)) { t = c.T; return Q(c.Name); }
            }
            if (qual != null) throw new SqlError(4104, "The multi-part identifier \"" + string.Join(".", ids.Take(ids.Count).Select(i => i.Value)) + "\" could not be bound.");
            throw new SqlError(207, "Invalid column name '" + col + "'.");
        }

        // ---------- expressions ----------
        public string Conv(string x, TType from, TType to, int style = -1)
        {
            if (to.K == TK.Unknown) return x;
            if (from.K == to.K && to.K != TK.String && to.K != TK.Decimal) return x;
            return "__cv(" + x + "," + Lit(from.ToString()) + "," + Lit(to.ToString()) + "," + style + ")";
        }

        // Brings two compared operands to a common form (dates, numbers held as text).
        void Coerce(ref string a, TType ta, ref string b, TType tb)
        {
            if (ta.K == TK.DateTime && tb.K != TK.DateTime && tb.K != TK.Unknown) b = "__dt(" + b + ")";
            else if (tb.K == TK.DateTime && ta.K != TK.DateTime && ta.K != TK.Unknown) a = "__dt(" + a + ")";
            else if (ta.IsNum && tb.IsStr) b = "__num(" + b + ")";
            else if (tb.IsNum && ta.IsStr) a = "__num(" + a + ")";
        }

        public string Bool(BooleanExpression b, Scope sc)
        {
            if (b is BooleanComparisonExpression)
            {
                var c = (BooleanComparisonExpression)b;
                TType ta, tb;
                string x = Expr(c.FirstExpression, sc, out ta), y = Expr(c.SecondExpression, sc, out tb);
                Coerce(ref x, ta, ref y, tb);
                if (ta.IsStr && tb.IsStr) y += " COLLATE TSQL";
                string op;
                switch (c.ComparisonType)
                {
                    case BooleanComparisonType.Equals: op = "="; break;
                    case BooleanComparisonType.NotEqualToBrackets: case BooleanComparisonType.NotEqualToExclamation: op = "<>"; break;
                    case BooleanComparisonType.GreaterThan: op = ">"; break;
                    case BooleanComparisonType.LessThan: op = "<"; break;
                    case BooleanComparisonType.GreaterThanOrEqualTo: case BooleanComparisonType.NotLessThan: op = ">="; break;
                    case BooleanComparisonType.LessThanOrEqualTo: case BooleanComparisonType.NotGreaterThan: op = "<="; break;
                    default: throw new SqlError(102, "Unsupported comparison.");
                }
                return x + " " + op + " " + y;
            }
            if (b is BooleanBinaryExpression)
            {
                var bb = (BooleanBinaryExpression)b;
                return "(" + Bool(bb.FirstExpression, sc) + (bb.BinaryExpressionType == BooleanBinaryExpressionType.And ? " AND " : " OR ") + Bool(bb.SecondExpression, sc) + ")";
            }
            if (b is BooleanNotExpression) return "NOT (" + Bool(((BooleanNotExpression)b).Expression, sc) + ")";
            if (b is BooleanParenthesisExpression) return "(" + Bool(((BooleanParenthesisExpression)b).Expression, sc) + ")";
            if (b is BooleanIsNullExpression)
            {
                var n = (BooleanIsNullExpression)b; TType t;
                return Expr(n.Expression, sc, out t) + (n.IsNot ? " IS NOT NULL" : " IS NULL");
            }
            if (b is InPredicate)
            {
                var p = (InPredicate)b; TType t;
                string x = Expr(p.Expression, sc, out t);
                string list;
                if (p.Subquery != null)
                {
                    List<Col> cols;
                    list = Query(p.Subquery.QueryExpression, sc, out cols);
                    if (cols.Count > 0 && t.K != TK.Unknown && cols[0].T.K != TK.Unknown)
                    {
                        string dummy = "";
                        if (cols[0].T.K == TK.DateTime && t.K != TK.DateTime) x = "__dt(" + x + ")";
                        else if (cols[0].T.IsNum && t.IsStr) x = "__num(" + x + ")";
                    }
                }
                else
                {
                    var vals = new List<string>();
                    foreach (var v in p.Values)
                    {
                        TType tv; string y = Expr(v, sc, out tv); string xx = x;
                        Coerce(ref xx, t, ref y, tv);
                        vals.Add(y);
                    }
                    list = string.Join(", ", vals);
                    if (t.IsStr && p.Values.Count > 0) { TType tv; Expr(p.Values[0], sc, out tv); if (tv.IsNum) x = "__num(" + x + ")"; }
                }
                return x + (p.NotDefined ? " NOT IN (" : " IN (") + list + ")";
            }
            if (b is LikePredicate)
            {
                var l = (LikePredicate)b; TType t1, t2;
                // The pattern is passed unchanged to SQLite LIKE, which knows only % and _, so SQL
                // Server bracket classes such as [a-c] or [^0-9] are matched here as literal
                // characters.
                string s = Expr(l.FirstExpression, sc, out t1) + (l.NotDefined ? " NOT LIKE " : " LIKE ") + Expr(l.SecondExpression, sc, out t2);
                if (l.EscapeExpression != null) s += " ESCAPE " + Expr(l.EscapeExpression, sc, out t1);
                return s;
            }
            if (b is ExistsPredicate)
            {
                List<Col> cols;
                return "EXISTS (" + Query(((ExistsPredicate)b).Subquery.QueryExpression, sc, out cols) + ")";
            }
            if (b is BooleanTernaryExpression)
            {
                var t = (BooleanTernaryExpression)b; TType t1, t2, t3;
                string x = Expr(t.FirstExpression, sc, out t1), y = Expr(t.SecondExpression, sc, out t2), z = Expr(t.ThirdExpression, sc, out t3);
                string x2 = x;
                Coerce(ref x, t1, ref y, t2); Coerce(ref x2, t1, ref z, t3);
                return x + (t.TernaryExpressionType == BooleanTernaryExpressionType.NotBetween ? " NOT BETWEEN " : " BETWEEN ") + y + " AND " + z;
            }
            throw new SqlError(102, "Unsupported condition " + b.GetType().Name + ".");
        }

        public string Var(string name, out TType t)
        {
            string key = name.ToLowerInvariant();
            KeyValuePair<string, TType> inl;
            if (Inline.TryGetValue(key, out inl)) { t = inl.Value; return inl.Key; }
            Var v;
            if (!C.Vars.TryGetValue(key, out v)) throw new SqlError(137, "Must declare the scalar variable \"" + name + "\".");
            t = v.T;
            Used.Add(key);
            return Session.ParamName(key);
        }

        public string Expr(ScalarExpression e, Scope sc, out TType t)
        {
            t = TType.Unknown;
            if (e is ColumnReferenceExpression) return Column((ColumnReferenceExpression)e, sc, out t);
            if (e is IntegerLiteral)
            {
                var v = ((IntegerLiteral)e).Value; long l = long.Parse(v, Inv);
                // An integer literal above int.MaxValue, such as 3000000000, is typed BigInt here,
                // while SQL Server types an integer constant beyond the int range as decimal.
                t = l > int.MaxValue ? TType.BigInt : TType.Int; return l.ToString(Inv);
            }
            if (e is NumericLiteral)
            {
                var v = ((NumericLiteral)e).Value; int dot = v.IndexOf('.');
                int s = dot < 0 ? 0 : v.Length - dot - 1;
                t = new TType(TK.Decimal, Math.Max(v.Replace(".", "").TrimStart('-').Length, 1), s);
                return v.StartsWith(".") ? "0" + v : v;
            }
            if (e is RealLiteral) { t = TType.Flt; return ((RealLiteral)e).Value; }
            if (e is MoneyLiteral) { t = new TType(TK.Money); return ((MoneyLiteral)e).Value.TrimStart('$', '¥', '￥'); }
            if (e is StringLiteral) { var v = ((StringLiteral)e).Value; t = new TType(TK.String, Math.Max(1, v.Length)); return Lit(v); }
            if (e is NullLiteral) return "NULL";
            if (e is BinaryLiteral) { t = new TType(TK.Binary); var v = ((BinaryLiteral)e).Value.Substring(2); if (v.Length % 2 == 1) v = "0" + v; return "X'" + v + "'"; }
            if (e is DefaultLiteral) return "NULL";
            if (e is VariableReference) return Var(((VariableReference)e).Name, out t);
            if (e is GlobalVariableExpression)
            {
                var n = ((GlobalVariableExpression)e).Name.ToLowerInvariant();
                switch (n)
                {
                    case "@@identity": t = new TType(TK.Decimal, 38, 0); return "__ident()";
                    case "@@rowcount": t = TType.Int; return C.RowCount.ToString();
                    // @@ERROR is always 0 here, while SQL Server gives the error number of the
                    // previous statement.
                    case "@@error": t = TType.Int; return "0";
                    case "@@trancount": t = TType.Int; return S.TranCount.ToString();
                    case "@@spid": t = new TType(TK.SmallInt); return S.Spid.ToString();
                    case "@@version": t = TType.Str; return Lit("Microsoft SQL Server 2019 (stand-in over SQLite)");
                    case "@@servername": t = TType.Str; return Lit(Server.Name);
                }
                throw new SqlError(137, "Must declare the scalar variable \"" + n + "\".");
            }
            if (e is ParenthesisExpression) return "(" + Expr(((ParenthesisExpression)e).Expression, sc, out t) + ")";
            if (e is UnaryExpression)
            {
                var u = (UnaryExpression)e;
                string x = Expr(u.Expression, sc, out t);
                if (u.UnaryExpressionType == UnaryExpressionType.Negative) return "(-" + x + ")";
                if (u.UnaryExpressionType == UnaryExpressionType.Positive) return x;
                if (t.K == TK.Bit) return "((" + x + ") = 0)";
                return "(~" + x + ")";
            }
            if (e is BinaryExpression) return Binary((BinaryExpression)e, sc, out t);
            if (e is CastCall)
            {
                var c = (CastCall)e; TType st;
                string x = Expr(c.Parameter, sc, out st);
                t = DataType(c.DataType, 30);
                return Conv(x, st, t);
            }
            if (e is TryCastCall)
            {
                var c = (TryCastCall)e; TType st;
                string x = Expr(c.Parameter, sc, out st);
                t = DataType(c.DataType, 30);
                return "__trycv(" + x + "," + Lit(st.ToString()) + "," + Lit(t.ToString()) + ")";
            }
            if (e is ConvertCall)
            {
                var c = (ConvertCall)e; TType st, tt;
                string x = Expr(c.Parameter, sc, out st);
                t = DataType(c.DataType, 30);
                int style = -1;
                if (c.Style != null) { var il = c.Style as IntegerLiteral; if (il != null) style = int.Parse(il.Value); }
                return Conv(x, st, t, style);
            }
            if (e is SearchedCaseExpression)
            {
                var c = (SearchedCaseExpression)e;
                var sb = new StringBuilder("CASE");
                foreach (var w in c.WhenClauses)
                {
                    TType tt;
                    sb.Append(" WHEN ").Append(Bool(w.WhenExpression, sc)).Append(" THEN ").Append(Expr(w.ThenExpression, sc, out tt));
                    t = TType.Max(t, tt);
                }
                if (c.ElseExpression != null) { TType tt; sb.Append(" ELSE ").Append(Expr(c.ElseExpression, sc, out tt)); t = TType.Max(t, tt); }
                return sb.Append(" END").ToString();
            }
            if (e is SimpleCaseExpression)
            {
                var c = (SimpleCaseExpression)e; TType ti;
                string input = Expr(c.InputExpression, sc, out ti);
                var sb = new StringBuilder("CASE " + input);
                foreach (var w in c.WhenClauses)
                {
                    TType tw, tt; string wv = Expr(w.WhenExpression, sc, out tw), dummy = input;
                    Coerce(ref dummy, ti, ref wv, tw);
                    sb.Append(" WHEN ").Append(wv).Append(" THEN ").Append(Expr(w.ThenExpression, sc, out tt));
                    t = TType.Max(t, tt);
                }
                if (c.ElseExpression != null) { TType tt; sb.Append(" ELSE ").Append(Expr(c.ElseExpression, sc, out tt)); t = TType.Max(t, tt); }
                return sb.Append(" END").ToString();
            }
            if (e is ScalarSubquery)
            {
                List<Col> cols;
                string q = Query(((ScalarSubquery)e).QueryExpression, sc, out cols);
                if (cols.Count > 0) t = cols[0].T;
                return "(" + q + ")";
            }
            if (e is CoalesceExpression)
            {
                var parts = new List<string>();
                foreach (var x in ((CoalesceExpression)e).Expressions) { TType tt; parts.Add(Expr(x, sc, out tt)); t = TType.Max(t, tt); }
                return "coalesce(" + string.Join(", ", parts) + ")";
            }
            if (e is NullIfExpression)
            {
                var n = (NullIfExpression)e; TType t2;
                string a = Expr(n.FirstExpression, sc, out t), b = Expr(n.SecondExpression, sc, out t2);
                Coerce(ref a, t, ref b, t2);
                return "nullif(" + a + ", " + b + ")";
            }
            if (e is IIfCall)
            {
                var c = (IIfCall)e; TType t2;
                string a = Expr(c.ThenExpression, sc, out t), b = Expr(c.ElseExpression, sc, out t2);
                t = TType.Max(t, t2);
                return "CASE WHEN " + Bool(c.Predicate, sc) + " THEN " + a + " ELSE " + b + " END";
            }
            if (e is LeftFunctionCall || e is RightFunctionCall)
            {
                var ps = e is LeftFunctionCall ? ((LeftFunctionCall)e).Parameters : ((RightFunctionCall)e).Parameters;
                TType t1, t2;
                string a = Expr(ps[0], sc, out t1), b = Expr(ps[1], sc, out t2);
                t = new TType(TK.String, t1.IsStr ? t1.Len : 30);
                return e is LeftFunctionCall ? "substr(" + a + ", 1, " + b + ")" : "__right(" + a + ", " + b + ")";
            }
            if (e is ParameterlessCall)
            {
                var p = (ParameterlessCall)e;
                if (p.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp) { t = TType.Dt; return Now; }
                // Every parameterless call other than CURRENT_TIMESTAMP gives the fixed text 'dbo'
                // here. That covers CURRENT_USER, SESSION_USER, SYSTEM_USER and USER, for which
                // SQL Server returns the current user or login name.
                t = TType.Str; return Lit("dbo");
            }
            if (e is FunctionCall) return Func((FunctionCall)e, sc, out t);
            throw new SqlError(102, "Unsupported expression " + e.GetType().Name + ".");
        }

        const string Now = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')";

        public TType DataType(DataTypeReference d, int defLen)
        {
            var sd = d as SqlDataTypeReference;
            string name = d.Name.BaseIdentifier.Value;
            var args = new List<string>();
            if (sd != null) foreach (var p in sd.Parameters) args.Add(p is MaxLiteral ? "max" : p.Value);
            var t = TType.Parse(name, args);
            if (t.K == TK.String && args.Count == 0 && (name.ToLowerInvariant().Contains("char"))) t.Len = defLen;
            return t;
        }

        string Binary(BinaryExpression b, Scope sc, out TType t)
        {
            TType ta, tb;
            string x = Expr(b.FirstExpression, sc, out ta), y = Expr(b.SecondExpression, sc, out tb);
            switch (b.BinaryExpressionType)
            {
                case BinaryExpressionType.Add:
                    if ((ta.IsStr || ta.K == TK.Unknown) && (tb.IsStr || tb.K == TK.Unknown) && (ta.IsStr || tb.IsStr))
                    {
                        t = new TType(TK.String, ta.Len < 0 || tb.Len < 0 ? -1 : Math.Min(8000, ta.Len + tb.Len));
                        return "(" + x + " || " + y + ")";
                    }
                    if (ta.K == TK.DateTime || tb.K == TK.DateTime)
                    {
                        t = TType.Dt;
                        return ta.K == TK.DateTime ? "__dateadd('dd', " + y + ", " + x + ")" : "__dateadd('dd', " + x + ", " + y + ")";
                    }
                    break;
                case BinaryExpressionType.Subtract:
                    if (ta.K == TK.DateTime && tb.K != TK.DateTime) { t = TType.Dt; return "__dateadd('dd', -(" + y + "), " + x + ")"; }
                    if (ta.K == TK.DateTime && tb.K == TK.DateTime) { t = TType.Dt; return "__dateadd('dd', -__datediff('ms', '1900-01-01', " + y + ")/86400000.0, " + x + ")"; }
                    break;
                case BinaryExpressionType.BitwiseXor:
                    t = TType.Max(ta, tb); return "((" + x + " | " + y + ") - (" + x + " & " + y + "))";
            }
            if (ta.IsStr) { x = "__num(" + x + ")"; ta = TType.Flt; }
            if (tb.IsStr) { y = "__num(" + y + ")"; tb = TType.Flt; }
            t = TType.Max(ta, tb);
            if (ta.K == TK.Decimal && tb.K == TK.Decimal)
            {
                if (b.BinaryExpressionType == BinaryExpressionType.Multiply) t = new TType(TK.Decimal, 38, Math.Min(38, ta.S + tb.S));
                else if (b.BinaryExpressionType == BinaryExpressionType.Divide) t = new TType(TK.Decimal, 38, Math.Max(6, ta.S + 1));
            }
            else if (b.BinaryExpressionType == BinaryExpressionType.Divide && t.K == TK.Decimal) t = new TType(TK.Decimal, 38, Math.Max(6, t.S));
            if (t.K == TK.Bit && b.BinaryExpressionType != BinaryExpressionType.BitwiseAnd && b.BinaryExpressionType != BinaryExpressionType.BitwiseOr) t = TType.Int;
            string op;
            switch (b.BinaryExpressionType)
            {
                case BinaryExpressionType.Add: op = "+"; break;
                case BinaryExpressionType.Subtract: op = "-"; break;
                case BinaryExpressionType.Multiply: op = "*"; break;
                case BinaryExpressionType.Divide:
                    if (!t.IsInt) return "(CAST(" + x + " AS REAL) / " + y + ")";
                    op = "/"; break;
                case BinaryExpressionType.Modulo: op = "%"; break;
                case BinaryExpressionType.BitwiseAnd: op = "&"; break;
                case BinaryExpressionType.BitwiseOr: op = "|"; break;
                default: throw new SqlError(102, "Unsupported operator.");
            }
            return "(" + x + " " + op + " " + y + ")";
        }

        static string Part(ScalarExpression e)
        {
            var c = e as ColumnReferenceExpression;
            if (c != null) return c.MultiPartIdentifier.Identifiers.Last().Value.ToLowerInvariant();
            var s = e as StringLiteral;
            if (s != null) return s.Value.ToLowerInvariant();
            var sb = new StringBuilder();
            for (int i = e.FirstTokenIndex; i <= e.LastTokenIndex && i >= 0; i++) sb.Append(e.ScriptTokenStream[i].Text);
            if (sb.Length > 0) return sb.ToString().Trim().ToLowerInvariant();
            throw new SqlError(1023, "Invalid parameter 1 specified for date function.");
        }

        string Func(FunctionCall f, Scope sc, out TType t)
        {
            string name = f.FunctionName.Value.ToLowerInvariant();
            var ps = f.Parameters;
            t = TType.Unknown;
            if (f.CallTarget != null)
            {
                var fi = S.Db.GetFunc(name, S);
                if (fi == null) throw new SqlError(4121, "Cannot find either column \"dbo\" or the user-defined function or aggregate \"dbo." + f.FunctionName.Value + "\", or the name is ambiguous.");
                t = fi.Ret;
                var args = new List<string>();
                for (int i = 0; i < ps.Count; i++) { TType ta; var a = Expr(ps[i], sc, out ta); args.Add(i < fi.Params.Count ? Conv(a, ta, fi.Params[i].T) : a); }
                return Q("udf_" + fi.Name) + "(" + string.Join(", ", args) + ")";
            }
            var a0 = new List<string>(); var ts = new List<TType>();
            bool isCountStar = false;
            foreach (var p in ps)
            {
                var cr = p as ColumnReferenceExpression;
                if (cr != null && cr.ColumnType == ColumnType.Wildcard) { a0.Add("*"); ts.Add(TType.Unknown); isCountStar = true; continue; }
                if (name == "dateadd" || name == "datediff" || name == "datepart" || name == "datename")
                    if (a0.Count == 0) { a0.Add(Lit(Part(p))); ts.Add(TType.Str); continue; }
                TType tp; a0.Add(Expr(p, sc, out tp)); ts.Add(tp);
            }
            string distinct = f.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "";
            string all = string.Join(", ", a0);
            TType T0 = ts.Count > 0 ? ts[0] : TType.Unknown;
            string over = "";
            if (f.OverClause != null)
            {
                var parts = new List<string>();
                if (f.OverClause.Partitions != null && f.OverClause.Partitions.Count > 0)
                    parts.Add("PARTITION BY " + string.Join(", ", f.OverClause.Partitions.Select(p => { TType tt; return Expr(p, sc, out tt); })));
                if (f.OverClause.OrderByClause != null)
                    parts.Add("ORDER BY " + string.Join(", ", f.OverClause.OrderByClause.OrderByElements.Select(o => { TType tt; return Expr(o.Expression, sc, out tt) + (o.SortOrder == SortOrder.Descending ? " DESC" : ""); })));
                over = " OVER (" + string.Join(" ", parts) + ")";
            }
            switch (name)
            {
                case "isnull":
                    t = T0.K == TK.Unknown ? ts[1] : T0;
                    return "coalesce(" + a0[0] + ", " + Conv(a0[1], ts[1], t) + ")";
                // SYSDATETIME gives the same millisecond text as GETDATE here, because SQLite %f
                // yields seconds with three decimals. SQL Server returns datetime2(7), with
                // 100-nanosecond precision. The same holds for SYSUTCDATETIME beside GETUTCDATE.
                case "getdate": case "sysdatetime": case "current_timestamp": t = TType.Dt; return Now;
                case "getutcdate": case "sysutcdatetime": t = TType.Dt; return "strftime('%Y-%m-%d %H:%M:%f','now')";
                case "count": case "count_big": t = name == "count" ? TType.Int : TType.BigInt; return "count(" + distinct + all + ")" + over;
                case "sum":
                    t = T0.IsInt ? (T0.K == TK.BigInt ? TType.BigInt : TType.Int) : T0.K == TK.Decimal ? new TType(TK.Decimal, 38, T0.S) : T0.K == TK.Unknown || T0.IsStr ? TType.Flt : T0;
                    return "sum(" + distinct + (T0.IsStr ? "__num(" + all + ")" : all) + ")" + over;
                case "avg":
                    t = T0.IsInt ? (T0.K == TK.BigInt ? TType.BigInt : TType.Int) : T0.K == TK.Decimal ? new TType(TK.Decimal, 38, Math.Max(6, T0.S)) : T0.K == TK.Money ? T0 : TType.Flt;
                    if (T0.IsInt) return "CAST(avg(" + distinct + all + ")" + over + " AS INTEGER)";
                    return "avg(" + distinct + all + ")" + over;
                case "max": case "min": t = T0; return name + "(" + distinct + all + ")" + over;
                case "row_number": case "rank": case "dense_rank": t = TType.BigInt; return name + "()" + over;
                case "dateadd": t = TType.Dt; return "__dateadd(" + a0[0] + ", " + a0[1] + ", " + a0[2] + ")";
                case "datediff": t = TType.Int; return "__datediff(" + a0[0] + ", " + a0[1] + ", " + a0[2] + ")";
                case "datepart": t = TType.Int; return "__datepart(" + a0[0] + ", " + a0[1] + ")";
                // DATENAME gives the text of the value DATEPART computes, so a January date with
                // month gives a number as text. SQL Server instead gives names for month and
                // weekday, such as 'January'.
                case "datename": t = TType.Str; return "CAST(__datepart(" + a0[0] + ", " + a0[1] + ") AS TEXT)";
                case "year": case "month": case "day": t = TType.Int; return "__datepart('" + name + "', " + all + ")";
                case "len": t = TType.Int; return "length(rtrim(" + all + "))";
                case "datalength": t = TType.Int; return "__datalength(" + all + ")";
                case "substring": t = new TType(TK.String, T0.IsStr ? T0.Len : 8000); return "substr(" + all + ")";
                case "ltrim": case "rtrim": case "upper": case "lower": case "trim": t = new TType(TK.String, T0.IsStr ? T0.Len : 8000); return name + "(" + all + ")";
                case "replace": t = new TType(TK.String, -1); return "__replace(" + all + ")";
                case "reverse": case "space": case "replicate": case "str": case "newid": case "char": case "nchar": case "stuff": case "quotename":
                    // NEWID is typed here as a string of unlimited length, while SQL Server
                    // returns uniqueidentifier.
                    t = new TType(TK.String, -1); return "__" + name + "(" + all + ")";
                case "charindex": case "patindex": t = TType.Int; return "__" + name + "(" + all + ")";
                case "ascii": case "unicode": t = TType.Int; return "unicode(" + all + ")";
                case "abs": t = T0; return "abs(" + all + ")";
                case "round": t = T0; return T0.IsInt ? "CAST(round(" + a0[0] + ", " + a0[1] + ") AS INTEGER)" : "round(" + a0[0] + ", " + a0[1] + ")";
                case "floor": case "ceiling": t = T0.IsInt ? T0 : T0.K == TK.Decimal ? new TType(TK.Decimal, T0.P, 0) : T0; return "__" + name + "(" + all + ")";
                case "sqrt": case "power": case "exp": case "log": case "log10": case "sign": t = name == "sign" ? T0 : TType.Flt; return "__" + name + "(" + all + ")";
                case "isnumeric": case "isdate": t = TType.Int; return "__" + name + "(" + all + ")";
                case "object_id": t = TType.Int; return "(SELECT id FROM __objects WHERE name = __objname(" + a0[0] + "))";
                case "object_name": t = TType.Str; return "(SELECT name FROM __objects WHERE id = " + a0[0] + ")";
                case "objectproperty":
                    {
                        t = TType.Int;
                        var prop = ps[1] is StringLiteral ? ((StringLiteral)ps[1]).Value.ToLowerInvariant() : "";
                        // A property name that is not listed, or that is not given as a string
                        // literal, maps to "?" and so yields 0 for an existing object here. SQL
                        // Server returns NULL for a property it does not recognize.
                        string x = prop == "isprocedure" ? "P" : prop == "isusertable" || prop == "istable" ? "U" : prop == "isview" ? "V" : prop == "isscalarfunction" ? "FN" : prop == "isprimarykey" ? "PK" : "?";
                        return "(SELECT CASE WHEN xtype = '" + x + "' THEN 1 ELSE 0 END FROM __objects WHERE id = " + a0[0] + ")";
                    }
                case "col_length": t = new TType(TK.SmallInt); return "(SELECT length FROM syscolumns WHERE id = (SELECT id FROM __objects WHERE name = __objname(" + a0[0] + ")) AND name = " + a0[1] + ")";
                case "db_name": t = TType.Str; return Lit(S.DbName);
                case "user_name": case "suser_name": case "suser_sname": t = TType.Str; return Lit(S.User);
                // HOST_NAME and APP_NAME are always empty text here, while SQL Server returns the
                // client workstation name and the application name.
                case "host_name": case "app_name": t = TType.Str; return Lit("");
                // IDENT_CURRENT ignores its table argument and reads __ident() like SCOPE_IDENTITY
                // and @@IDENTITY. SQL Server gives the last identity value of the named table,
                // from any session and scope.
                case "scope_identity": case "ident_current": t = new TType(TK.Decimal, 38, 0); return "__ident()";
                case "coalesce": foreach (var x in ts) t = TType.Max(t, x); return "coalesce(" + all + ")";
                case "nullif": t = T0; return "nullif(" + all + ")";
                case "isnull_": break;
                case "concat": t = new TType(TK.String, -1); return "(" + string.Join(" || ", a0.Select(x => "coalesce(" + x + ", '')")) + ")";
                case "string_agg": t = new TType(TK.String, -1); return "group_concat(" + all + ")";
                case "convert": case "cast": break;
            }
            throw new SqlError(195, "'" + f.FunctionName.Value + "' is not a recognized built-in function name.");
        }
    }
}
