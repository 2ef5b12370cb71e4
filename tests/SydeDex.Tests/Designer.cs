// Test helper: the real SydeDex designer window (FrmPrint) on a fresh Drarolio.sql database. Its
// message boxes are answered with their default button, as Enter would, and their texts kept.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using SydeDex;

public sealed class Designer : IDisposable
{
    const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
    public readonly string Db;
    public readonly List<string> Messages = new List<string>();
    public readonly FrmPrint Form;
    readonly Timer ticker = new Timer { Interval = 50 };

    public Designer(string name, params string[] sql)
    {
        Db = TestDatabase.Create(name);
        foreach (string s in sql) TestDatabase.Execute(Db, s);
        // The canvas is a static field; a closed window disposes it with itself.
        typeof(FrmPrint).GetField("panel", Any).SetValue(null, new Panel());
        ticker.Tick += (s, e) =>
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
            {
                Messages.Add((string)f.GetType().GetField("msgbox_text", Any)?.GetValue(f));
                ((IButtonControl)f.AcceptButton).PerformClick();
            }
        };
        ticker.Start();
        Form = new FrmPrint();
        Form.Show();
        Application.DoEvents();
    }

    public T Get<T>(string field) => (T)typeof(FrmPrint).GetField(field, Any).GetValue(Form);
    public Panel Canvas => Get<Panel>("panel");
    public object Call(string method, params object[] args) => typeof(FrmPrint).GetMethod(method, Any).Invoke(Form, args);
    /// <summary>Runs the handler the designer joined to a control's Click.</summary>
    public void Click(string control) => Call(control + "_Click", Get<object>(control), EventArgs.Empty);
    public void Enter(string textBox, string handler) =>
        Call(handler, Get<TextBox>(textBox), new KeyPressEventArgs('\r'));

    public DataTable Query(string sql)
    {
        var table = new DataTable();
        new SqlDataAdapter(sql, TestDatabase.ConnectionString(Db)).Fill(table);
        return table;
    }

    public string[] Rows(string sql) => Query(sql).Rows.Cast<DataRow>().Select(r => string.Join("|", r.ItemArray)).ToArray();

    /// <summary>The test's connections to the SQL stand-in that are open. A closed connection goes back to
    /// the pool and is opened again, so the number grows only by connections left in use.</summary>
    public static int OpenConnections() =>
        System.IO.File.ReadAllLines("/proc/net/tcp").Skip(1).Select(l => l.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            .Count(f => f[2].EndsWith(":" + 14330.ToString("X4")) && f[3] == "01");

    /// <summary>How many handlers a control's event (MouseMove, MouseDown, ...) has.</summary>
    public static int Handlers(Control c, string name)
    {
        object key = (typeof(Control).GetField(name + "Event", Any) ?? typeof(Control).GetField("Event" + name, Any)).GetValue(null);
        var list = (System.ComponentModel.EventHandlerList)typeof(System.ComponentModel.Component).GetProperty("Events", Any).GetValue(c);
        return list[key]?.GetInvocationList().Length ?? 0;
    }

    public static void Raise(Control c, string method, EventArgs e) =>
        typeof(Control).GetMethod(method, Any).Invoke(c, new object[] { e });
    public static MouseEventArgs At(int x, int y) => new MouseEventArgs(MouseButtons.Left, 1, x, y, 0);

    /// <summary>Clicks an item: the designer's handlers select it, PickBox's show its handles.</summary>
    public static void Pick(Control c)
    {
        Raise(c, "OnMouseDown", At(1, 1));
        Raise(c, "OnClick", EventArgs.Empty);
        Raise(c, "OnMouseClick", At(1, 1));
        Raise(c, "OnMouseUp", At(1, 1));
    }

    /// <summary>Picks an item and drags it by dx, dy.</summary>
    public static void Drag(Control c, int dx, int dy)
    {
        Pick(c);
        Raise(c, "OnMouseDown", At(1, 1));
        Raise(c, "OnMouseMove", At(1 + dx, 1 + dy));
        Raise(c, "OnMouseMove", At(1, 1));
        Raise(c, "OnMouseUp", At(1, 1));
    }

    /// <summary>Drags the picked item's bottom-right PickBox handle by dx, dy with the real pointer (XTest).</summary>
    public static void Resize(Control c, int dx, int dy)
    {
        Pick(c);
        Label corner = c.Parent.Controls.OfType<Label>().Single(l => l.Size == new Size(4, 4) && l.TabIndex == 4);
        if (!corner.Visible) Pick(c);   // every other release hides the handles (PickBox.ISFirstUp), as for a user
        Pointer.Drag(corner, dx, dy);
    }

    public void Dispose()
    {
        ticker.Dispose();
        Form.Dispose();
    }
}
