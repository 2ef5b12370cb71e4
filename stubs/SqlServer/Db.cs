// Stand-in for SQL Server: one SQLite file per database, with a side catalog of T-SQL objects and column types.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlStandIn
{
    class TableInfo { public string Name, SqlName; public long Id; public bool IsView; public List<Col> Cols = new List<Col>(); }

    class Routine
    {
        public string Name; public bool IsProc; public TType Ret = TType.Unknown;
        public List<Col> Params = new List<Col>(); public List<ScalarExpression> Defaults = new List<ScalarExpression>();
        public StatementList Body;
    }

    class Database
    {
        public string Name, Path;
        public int Version; // bumped when routines change
        Dictionary<string, Routine> routines;
        static readonly Dictionary<string, Database> all = new Dictionary<string, Database>(StringComparer.OrdinalIgnoreCase);
        public static string Folder;

        public static Database Get(string name)
        {
            lock (all)
            {
                Database d;
                if (!all.TryGetValue(name, out d))
                {
                    d = new Database { Name = name, Path = System.IO.Path.Combine(Folder, name + ".db") };
                    all[name] = d;
                }
                return d;
            }
        }

        /// <summary>
        /// The system views give uid 1, category 0 and length 0 for every row, whereas SQL Server's
        /// syscolumns.length holds each column's stored byte length.
        /// </summary>
        const string Init = @"
CREATE TABLE IF NOT EXISTS __objects(id INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT COLLATE NOCASE, xtype TEXT COLLATE NOCASE, parent_obj INTEGER DEFAULT 0, crdate TEXT, definition TEXT);
CREATE TABLE IF NOT EXISTS __columns(id INTEGER, name TEXT COLLATE NOCASE, colid INTEGER, type TEXT, colstat INTEGER DEFAULT 0, isnullable INTEGER DEFAULT 1);
CREATE VIEW IF NOT EXISTS sysobjects AS SELECT name, id, xtype, xtype AS type, 1 AS uid, parent_obj, crdate, 0 AS category FROM __objects;
CREATE VIEW IF NOT EXISTS syscolumns AS SELECT id, name, colid, colstat, isnullable, type AS typename, 0 AS length FROM __columns;";

        // Like SQL Server's Chinese_PRC_CI_AS: case- and width-insensitive, pinyin order, trailing spaces ignored.
        static readonly System.Globalization.CompareInfo Zh = System.Globalization.CultureInfo.GetCultureInfo("zh-CN").CompareInfo;
        public static int Compare(string a, string b)
        {
            return Zh.Compare(a.TrimEnd(' '), b.TrimEnd(' '), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreWidth | System.Globalization.CompareOptions.IgnoreKanaType);
        }

        public SqliteConnection Open()
        {
            var c = new SqliteConnection("Data Source=" + Path + ";Pooling=False;Default Timeout=60");
            c.Open();
            c.CreateCollation("TSQL", Compare);
            using (var cmd = c.CreateCommand())
            {
                cmd.CommandText = "PRAGMA busy_timeout=60000; PRAGMA journal_mode=WAL; PRAGMA synchronous=NORMAL;";
                cmd.ExecuteNonQuery();
                lock (this)
                {
                    cmd.CommandText = Init;
                    cmd.ExecuteNonQuery();
                }
            }
            return c;
        }

        static readonly TableInfo SysObjects = Sys("sysobjects", "name:nvarchar(128)", "id:int", "xtype:char(2)", "type:char(2)", "uid:smallint", "parent_obj:int", "crdate:datetime", "category:int");
        static readonly TableInfo SysColumns = Sys("syscolumns", "id:int", "name:nvarchar(128)", "colid:smallint", "colstat:smallint", "isnullable:int", "typename:nvarchar(128)", "length:smallint");

        static TableInfo Sys(string name, params string[] cols)
        {
            var t = new TableInfo { Name = name, SqlName = Translator.Q(name), IsView = true };
            foreach (var c in cols) { var p = c.Split(':'); t.Cols.Add(new Col(p[0], TType.Parse(p[1]))); }
            return t;
        }

        public TableInfo GetTable(string name, Session s)
        {
            if (name.Equals("sysobjects", StringComparison.OrdinalIgnoreCase)) return SysObjects;
            if (name.Equals("syscolumns", StringComparison.OrdinalIgnoreCase)) return SysColumns;
            TableInfo t = null;
            if (name.StartsWith("#")) return s.Temps.TryGetValue(name, out t) ? t : null;
            using (var cmd = s.Conn.CreateCommand())
            {
                // Objects are found by bare name through a NOCASE column, which folds only ASCII
                // letters, and no schema is kept, so two tables of one name in different schemas
                // can't both exist as they can in SQL Server.
                cmd.CommandText = "SELECT id, name, xtype FROM __objects WHERE name = $n AND xtype IN ('U','V')";
                cmd.Parameters.AddWithValue("$n", name);
                using (var r = cmd.ExecuteReader())
                    if (r.Read()) t = new TableInfo { Id = r.GetInt64(0), Name = r.GetString(1), IsView = r.GetString(2).ToUpperInvariant() == "V" };
                if (t == null) return null;
                t.SqlName = Translator.Q(t.Name);
                cmd.CommandText = "SELECT name, type, colstat FROM __columns WHERE id = $i ORDER BY colid";
                cmd.Parameters.AddWithValue("$i", t.Id);
                using (var r = cmd.ExecuteReader())
                    while (r.Read()) t.Cols.Add(new Col(r.GetString(0), TType.Parse(r.GetString(1))) { Identity = (r.GetInt64(2) & 1) != 0 });
            }
            return t;
        }

        public long ObjectId(Session s, string name, params string[] types)
        {
            using (var cmd = s.Conn.CreateCommand())
            {
                cmd.CommandText = "SELECT id FROM __objects WHERE name = $n" + (types.Length > 0 ? " AND xtype IN (" + string.Join(",", types.Select(x => "'" + x + "'")) + ")" : "");
                cmd.Parameters.AddWithValue("$n", name);
                var v = cmd.ExecuteScalar();
                return v == null ? 0 : (long)v;
            }
        }

        public long AddObject(Session s, string name, string xtype, long parent, string def)
        {
            using (var cmd = s.Conn.CreateCommand())
            {
                cmd.CommandText = "INSERT INTO __objects(name, xtype, parent_obj, crdate, definition) VALUES ($n, $x, $p, $d, $def); SELECT last_insert_rowid();";
                cmd.Parameters.AddWithValue("$n", name); cmd.Parameters.AddWithValue("$x", xtype); cmd.Parameters.AddWithValue("$p", parent);
                cmd.Parameters.AddWithValue("$d", Conv.DtText(DateTime.Now)); cmd.Parameters.AddWithValue("$def", (object)def ?? DBNull.Value);
                return (long)cmd.ExecuteScalar();
            }
        }

        public void AddColumns(Session s, long id, List<Col> cols, int start = 1)
        {
            using (var cmd = s.Conn.CreateCommand())
            {
                cmd.CommandText = "INSERT INTO __columns(id, name, colid, type, colstat) VALUES ($i, $n, $c, $t, $s)";
                int k = start;
                foreach (var c in cols)
                {
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("$i", id); cmd.Parameters.AddWithValue("$n", c.Name); cmd.Parameters.AddWithValue("$c", k++);
                    cmd.Parameters.AddWithValue("$t", c.T.ToString()); cmd.Parameters.AddWithValue("$s", c.Identity ? 1 : 0);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        public void DropObject(Session s, long id)
        {
            using (var cmd = s.Conn.CreateCommand())
            {
                cmd.CommandText = "DELETE FROM __columns WHERE id = $i; DELETE FROM __objects WHERE id = $i OR parent_obj = $i;";
                cmd.Parameters.AddWithValue("$i", id);
                cmd.ExecuteNonQuery();
            }
        }

        // Routines (scalar functions and procedures) are parsed from their stored definitions.
        public Dictionary<string, Routine> Routines(Session s)
        {
            lock (this)
            {
                if (routines != null) return routines;
                var map = new Dictionary<string, Routine>(StringComparer.OrdinalIgnoreCase);
                var defs = new List<string>();
                using (var cmd = s.Conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT definition FROM __objects WHERE xtype IN ('FN','P') AND definition IS NOT NULL";
                    using (var r = cmd.ExecuteReader()) while (r.Read()) defs.Add(r.GetString(0));
                }
                foreach (var d in defs)
                {
                    IList<ParseError> errs;
                    var script = (TSqlScript)new TSql160Parser(true).Parse(new StringReader(d), out errs);
                    if (errs.Count > 0) continue;
                    foreach (var b in script.Batches) foreach (var st in b.Statements)
                    {
                        var r = MakeRoutine(st, s);
                        if (r != null) map[r.Name] = r;
                    }
                }
                routines = map;
                return map;
            }
        }

        public void Invalidate() { lock (this) { routines = null; Version++; } }

        public static Routine MakeRoutine(TSqlStatement st, Session s)
        {
            var tr = new Translator(s, new Ctx());
            if (st is FunctionStatementBody)
            {
                var f = (FunctionStatementBody)st;
                var sr = f.ReturnType as ScalarFunctionReturnType;
                // A function whose return type is not scalar gives null here, so table-valued
                // functions are never loaded as routines, while SQL Server supports them.
                if (sr == null) return null;
                var r = new Routine { Name = f.Name.BaseIdentifier.Value, Ret = tr.DataType(sr.DataType, 1), Body = f.StatementList };
                foreach (var p in f.Parameters) { r.Params.Add(new Col(p.VariableName.Value, tr.DataType(p.DataType, 1))); r.Defaults.Add(p.Value); }
                return r;
            }
            if (st is ProcedureStatementBody)
            {
                var f = (ProcedureStatementBody)st;
                var r = new Routine { Name = f.ProcedureReference.Name.BaseIdentifier.Value, IsProc = true, Body = f.StatementList };
                foreach (var p in f.Parameters) { r.Params.Add(new Col(p.VariableName.Value, tr.DataType(p.DataType, 1))); r.Defaults.Add(p.Value); }
                return r;
            }
            return null;
        }

        public Routine GetFunc(string name, Session s)
        {
            Routine r;
            return Routines(s).TryGetValue(name, out r) && !r.IsProc ? r : null;
        }

        public Routine GetProc(string name, Session s)
        {
            Routine r;
            return Routines(s).TryGetValue(name, out r) && r.IsProc ? r : null;
        }
    }
}
