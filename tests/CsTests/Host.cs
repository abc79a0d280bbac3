// Test helper: opens the project as the start does, on a fresh data file, and answers the real
// Windows Forms message boxes, recording their text.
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
        Project.Open(folder, Assembly.Load("App"), Assembly.Load("My"));
        Project.MainWindow.Show();
        watcher.Start();
    }

    public static ToolStripItem Item(ToolStrip strip, string caption) =>
        strip.Items.Cast<ToolStripItem>().First(i => i.Text == caption);

    public static void Ribbon(string caption) => Item(Project.MainWindow.Ribbon, caption).PerformClick();
}
