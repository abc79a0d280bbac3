// Test helper: opens the project as the start does, on a fresh data file, and answers the real
// Windows Forms message boxes (recording their text) and input boxes (with Inputs).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Foxtable;
using NUnit.Framework;

[assembly: Apartment(System.Threading.ApartmentState.STA)]

public static class Host
{
    public static readonly List<string> Messages = new List<string>();
    public static readonly Queue<DialogResult> Answers = new Queue<DialogResult>();
    public static readonly Queue<string> Inputs = new Queue<string>();
    static readonly Timer watcher = new Timer { Interval = 50 };

    static Host()
    {
        watcher.Tick += (s, e) =>
        {
            foreach (var f in Application.OpenForms.Cast<Form>().Where(x => x.GetType().Name == "MessageBoxForm").ToList())
            {
                Messages.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                f.DialogResult = Answers.Count > 0 ? Answers.Dequeue() : DialogResult.OK;
            }
            foreach (var f in Application.OpenForms.Cast<Form>().Where(x => x.Modal && x.GetType() == typeof(Form) && Inputs.Count > 0).ToList())
            {
                f.Controls.OfType<TextBox>().Single().Text = Inputs.Dequeue();
                ((Button)f.AcceptButton).PerformClick();
            }
        };
    }

    /// <summary>Signs the user in and opens the project on an empty data file.</summary>
    public static void Open(string name, string group = "")
    {
        foreach (var f in Application.OpenForms.Cast<Form>().ToList()) f.Close();
        var folder = Path.Combine(Path.GetTempPath(), "project-" + Guid.NewGuid().ToString("N"));
        var source = Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../../project");
        Directory.CreateDirectory(Path.Combine(folder, "images"));
        foreach (var f in Directory.GetFiles(source, "*", SearchOption.AllDirectories).Where(x => !x.EndsWith("settings.txt")))
            File.Copy(f, Path.Combine(folder, f.Substring(source.Length + 1)));
        File.WriteAllLines(Path.Combine(folder, "settings.txt"), new[] { "data=" + Path.Combine(folder, "data.xml"), "output=" + Path.Combine(folder, "output") });
        GlobalProperties.User.Name = name;
        GlobalProperties.User.Group = group;
        Messages.Clear();
        Answers.Clear();
        Inputs.Clear();
        // A fresh start: the code keeps no quick-access buttons of an earlier main window.
        foreach (var f in Assembly.Load("My").GetType("UserCode").GetFields(BindingFlags.NonPublic | BindingFlags.Static)) f.SetValue(null, null);
        Project.Open(folder, Assembly.Load("App"), Assembly.Load("My"));
        Project.MainWindow.Show();
        watcher.Start();
    }

    public static ToolStripItem Item(ToolStrip strip, string caption) =>
        strip.Items.Cast<ToolStripItem>().First(i => i.Text == caption);

    public static void Ribbon(string caption) => Item(Project.MainWindow.Ribbon, caption).PerformClick();

    /// <summary>Shows the table's tab; its grid.</summary>
    public static DataGridView Tab(string table)
    {
        var w = Project.MainWindow;
        w.Tabs.SelectedTab = w.Tabs.TabPages.Cast<TabPage>().First(p => p.Text == table);
        return w.Grids[GlobalProperties.Tables[table]];
    }

    /// <summary>Clicks an item of the grid context menu on the current table.</summary>
    public static void Context(string caption) => Item(Project.MainWindow.CurrentGrid.ContextMenuStrip, caption).PerformClick();

    public static void TypeCell(DataGridView g, int row, string column, string text)
    {
        g.CurrentCell = g.Rows[row].Cells[column];
        g.BeginEdit(true);
        g.EditingControl.Text = text;
        g.EndEdit();
        g.BindingContext[g.DataSource].EndCurrentEdit();
    }

    /// <summary>Lets the main window run (its timer ticks once a second).</summary>
    public static void Wait(int milliseconds)
    {
        var end = DateTime.Now.AddMilliseconds(milliseconds);
        while (DateTime.Now < end) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
    }
}
