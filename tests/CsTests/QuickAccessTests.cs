/*
 * Tests the quick-access Undo, Redo and Save buttons and the application menu's Save, Update and
 * Exit on the 物料 table. Idle waits 1200 ms so the main window's once-a-second timer can refresh
 * the buttons' enabled states before they are asserted. Mouse imitates real clicks by raising
 * ToolStrip's non-public mouse handlers, where PerformClick would bypass them.
 */
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Foxtable;
using NUnit.Framework;

public class QuickAccessTests
{
    static ToolStripItem Qat(string caption) => GlobalProperties.QAT.Items[caption].Item;
    static object Code => GlobalProperties.Tables["物料"].Rows[0]["代码"];

    /// <summary>Clicks the quick-access button with the mouse: the second click of a double-click has Clicks = 2.</summary>
    static void Mouse(string caption, params int[] clicks)
    {
        var item = Qat(caption);
        var strip = item.GetCurrentParent();
        // The point lies 3 pixels inside the button's bounds, so the strip hit-tests it as the
        // item under the mouse.
        void Raise(string method, MouseButtons b, int n) => typeof(ToolStrip).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance)
            .Invoke(strip, new object[] { new MouseEventArgs(b, n, item.Bounds.X + 3, item.Bounds.Y + 3, 0) });
        // The move comes first so the strip has the item under the mouse before the down and up
        // events.
        Raise("OnMouseMove", MouseButtons.None, 0);
        foreach (var n in clicks) { Raise("OnMouseDown", MouseButtons.Left, n); Raise("OnMouseUp", MouseButtons.Left, n); }
    }

    static void Idle(bool undo, bool redo)
    {
        Host.Wait(1200);
        Assert.That(new[] { Qat("Undo").Enabled, Qat("Redo").Enabled }, Is.EqualTo(new[] { undo, redo }));
    }

    [Test]
    public void UndoAndRedoCellEdits()
    {
        Host.Open("开发者");
        var g = Host.Tab("物料");
        Host.Context("增加行");
        Idle(false, false);
        Host.TypeCell(g, 0, "代码", "A1");
        Host.TypeCell(g, 0, "代码", "A2");
        Idle(true, false);
        Qat("Undo").PerformClick();
        Assert.That(Code, Is.EqualTo("A1"));
        Idle(true, true);
        Qat("Redo").PerformClick();
        Assert.That(Code, Is.EqualTo("A2"));
        Qat("Undo").PerformClick();
        Qat("Undo").PerformClick();
        Assert.That(Code, Is.Null);
        Idle(false, true);
        // With Undo disabled, a single mouse click must leave the cell at null.
        Mouse("Undo", 1);
        Assert.That(Code, Is.Null);
        Qat("Redo").PerformClick();
        // A click followed by a second event with Clicks = 2 imitates a double-click; the test
        // expects the value to remain A1.
        Mouse("Undo", 1, 2);
        Assert.That(Code, Is.EqualTo("A1"));
    }

    [Test]
    public void SaveUpdateAndExit()
    {
        Host.Open("开发者");
        var g = Host.Tab("物料");
        Host.Context("增加行");
        Qat("Save").PerformClick();
        Assert.That(Store.Table("物料").Rows.Count, Is.EqualTo(1));
        Idle(false, false);
        Host.TypeCell(g, 0, "代码", "A1");
        GlobalProperties.ApplicationMenu.Items["Save"].PerformClick();
        Host.TypeCell(g, 0, "代码", "B");
        // Update must discard the unsaved B and bring back A1, and the store must hold only the
        // saved A1.
        GlobalProperties.ApplicationMenu.Items["Update"].PerformClick();
        Assert.That(Code, Is.EqualTo("A1"));
        Assert.That(Store.Table("物料").Rows.Cast<System.Data.DataRow>().Select(r => r["代码"]), Is.EqualTo(new[] { "A1" }));
        Idle(false, false);
        GlobalProperties.ApplicationMenu.Items["Exit"].PerformClick();
        Assert.That(Project.MainWindow.IsDisposed, Is.True);
    }
}
