// Stand-in for osql.exe: runs a T-SQL script, split into batches at GO lines, through System.Data.SqlClient.
// Usage: osql -U user -P pass -S server[,port] -d database -i script.sql [-o output] [-E ignored] [-n]
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Text;

static class Osql
{
    static int Main(string[] args)
    {
        string user = null, pass = "", server = "127.0.0.1", db = null, input = null, output = null, query = null;
        for (int i = 0; i < args.Length; i++)
        {
            string a = args[i];
            if (a.Length < 2 || (a[0] != '-' && a[0] != '/')) continue;
            char k = a[1];
            string v = a.Length > 2 ? a.Substring(2) : (i + 1 < args.Length && !(args[i + 1].StartsWith("-") && args[i + 1].Length == 2) ? args[++i] : "");
            switch (k)
            {
                case 'U': user = v; break;
                case 'P': pass = v; break;
                case 'S': server = v; break;
                case 'd': db = v; break;
                case 'i': input = v; break;
                case 'o': output = v; break;
                // -q runs the query and ends just as -Q does, unlike osql, where -q runs it and
                // then waits for more input.
                case 'Q': case 'q': query = v; break;
            }
        }
        TextWriter o = output != null ? new StreamWriter(output, false, Encoding.UTF8) : Console.Out;
        string text;
        if (query != null) text = query;
        else if (input != null)
        {
            string path = input;
            if (!File.Exists(path) && File.Exists(path.Replace('\\', '/'))) path = path.Replace('\\', '/');
            if (!File.Exists(path)) { o.WriteLine("[SQL Server Native Client]Unable to open input file '" + input + "'"); o.Flush(); return 1; }
            text = File.ReadAllText(path);
        }
        else text = Console.In.ReadToEnd();

        var b = new SqlConnectionStringBuilder { DataSource = server, InitialCatalog = db ?? "master", Pooling = false };
        if (user != null) { b.UserID = user; b.Password = pass; } else b.IntegratedSecurity = true;
        int rc = 0;
        using (var con = new SqlConnection(b.ConnectionString))
        {
            con.InfoMessage += (s, e) => { foreach (SqlError er in e.Errors) o.WriteLine(er.Message); };
            try { con.Open(); }
            catch (SqlException e) { Print(o, e); o.Flush(); return 1; }
            int lineBase = 0;
            foreach (var batch in Split(text))
            {
                if (batch.Text.Trim().Length > 0)
                {
                    try
                    {
                        using (var cmd = new SqlCommand(batch.Text, con) { CommandTimeout = 0 })
                        using (var r = cmd.ExecuteReader())
                        {
                            do
                            {
                                if (r.FieldCount > 0)
                                {
                                    var names = new List<string>();
                                    for (int c = 0; c < r.FieldCount; c++) names.Add(r.GetName(c));
                                    // Headers and values are joined by single spaces, with no
                                    // padding to column width and no dashed line under the header,
                                    // unlike osql's fixed-width table output.
                                    o.WriteLine(" " + string.Join(" ", names));
                                    int n = 0;
                                    while (r.Read())
                                    {
                                        var vals = new List<string>();
                                        for (int c = 0; c < r.FieldCount; c++) vals.Add(r.IsDBNull(c) ? "NULL" : Convert.ToString(r.GetValue(c)));
                                        o.WriteLine(" " + string.Join(" ", vals));
                                        n++;
                                    }
                                    o.WriteLine();
                                    o.WriteLine("(" + n + " row" + (n == 1 ? "" : "s") + " affected)");
                                }
                                else if (r.RecordsAffected >= 0 && false) { }
                            } while (r.NextResult());
                        }
                    }
                    catch (SqlException e) { Print(o, e); rc = 1; }
                }
                lineBase = batch.Line;
            }
        }
        o.Flush();
        return rc;
    }

    static void Print(TextWriter o, SqlException e)
    {
        foreach (SqlError er in e.Errors)
        {
            if (er.Class <= 10) { o.WriteLine(er.Message); continue; }
            o.WriteLine("Msg " + er.Number + ", Level " + er.Class + ", State " + er.State + ", Server " + er.Server + ", Line " + er.LineNumber);
            o.WriteLine(er.Message);
        }
    }

    class Batch { public string Text; public int Line; }

    static IEnumerable<Batch> Split(string text)
    {
        var sb = new StringBuilder();
        int line = 0, start = 1;
        foreach (var raw in text.Replace("\r\n", "\n").Split('\n'))
        {
            line++;
            if (raw.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase))
            {
                yield return new Batch { Text = sb.ToString(), Line = start };
                sb.Clear(); start = line + 1;
                continue;
            }
            sb.Append(raw).Append("\r\n");
        }
        if (sb.Length > 0) yield return new Batch { Text = sb.ToString(), Line = start };
    }
}
