// Test helper: gives each test class a fresh database on the SQL Server stand-in that
// tests/run.sh starts, made by the program's own Drarolio.sql, and points regedit.xml beside the
// test runner (Application.StartupPath, where ClassSQL reads it) at that database.
using System;
using System.Data.SqlClient;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;

public static class TestDatabase
{
    public const string Server = "127.0.0.1,14330";
    public const string User = "sa";
    public const string Password = "123";

    public static string ConnectionString(string database)
    {
        return "server=" + Server + ";database=" + database + ";uid=" + User + ";pwd=" + Password + ";";
    }

    /// <summary>Creates the database anew with Drarolio.sql and makes it the one regedit.xml names.</summary>
    public static string Create(string database)
    {
        string name = database + "_" + DateTime.Now.Ticks;
        File.WriteAllText(Path.Combine(Application.StartupPath, "regedit.xml"),
            "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<item>\n  <isRemember /><server /><datasource /><uid /><pwd /><username /><uPwd />\n" +
            "  <SoftKind>0</SoftKind>\n  <SName>" + Server + "</SName>\n  <DBName>" + name + "</DBName>\n" +
            "  <DBUser>" + User + "</DBUser>\n  <DBPass>" + Password + "</DBPass>\n</item>\n");
        string script = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Drarolio.sql"));
        foreach (string batch in Regex.Split(script, @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
            if (batch.Trim() != "")
                Execute(name, batch);
        return name;
    }

    public static void Execute(string database, string sql)
    {
        using (SqlConnection con = new SqlConnection(ConnectionString(database)))
        {
            con.Open();
            new SqlCommand(sql, con).ExecuteNonQuery();
        }
    }
}
