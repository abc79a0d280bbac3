/*
 * Checks the status bar: panel 1 totals the selected numeric cells, panel 0 is cleared on
 * selection, and panel 2 shows the current table's name and row count. Select marks every cell of
 * the named columns from row first down to the last row through the grid's non-public
 * SetSelectedCellCore.
 */
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Foxtable;
using NUnit.Framework;

public class StatusBarTests
{
    /// <summary>Selects the cells of these columns (rows from first on) as the grid does for the mouse.</summary>
    static void Select(DataGridView g, int first, params string[] columns)
    {
        g.ClearSelection();
        var core = typeof(DataGridView).GetMethod("SetSelectedCellCore", BindingFlags.NonPublic | BindingFlags.Instance);
        foreach (var c in columns) for (int r = first; r < g.Rows.Count; r++) core.Invoke(g, new object[] { g.Columns[c].Index, r, true });
    }

    [Test]
    public void SelectedNumbersAreSummed()
    {
        Host.Open("开发者");
        var g = Host.Tab("清单成本计算临时表");
        Host.Context("增加行");
        Host.Context("增加行");
        Host.TypeCell(g, 0, "单机量", "2");
        Host.TypeCell(g, 0, "单价", "3");
        Host.TypeCell(g, 1, "单机量", "4");
        Host.TypeCell(g, 1, "单价", "5");
        var status = Project.MainWindow.Status;
        status[0].Text = "旧消息";
        // The expected 34 is the 单价 values 3 + 5 plus a 金额 total of 26, matching 2×3 + 4×5; the
        // old message in panel 0 is cleared.
        Select(g, 0, "单价", "金额");
        Assert.That(status.Select(s => s.Text).Take(2), Is.EqualTo(new[] { "", "合计: 34" }));
        // A selection that includes the text column 说明 shows no total.
        Select(g, 0, "说明", "单价");
        Assert.That(status[1].Text, Is.Empty);
        Select(g, 0, "单机量");
        Assert.That(status[1].Text, Is.EqualTo("合计: 6"));
        // From row 1 on, a single cell with 5 is selected, and the expected total is empty.
        Select(g, 1, "单价");
        Assert.That(status[1].Text, Is.Empty);
        Select(g, 0, "单价");
        Host.Tab("物料");
        Assert.That(status[1].Text, Is.Empty);
        Host.Tab("清单成本计算临时表");
        // The total disappears on another tab and comes back as 3 + 5 = 8 when the tab with the
        // selection is shown again.
        Assert.That(status[1].Text, Is.EqualTo("合计: 8"));
    }

    [Test]
    public void TableNameAndRowsFollowTheTab()
    {
        Host.Open("开发者");
        Host.Tab("物料");
        Host.Context("增加行");
        Host.Context("增加行");
        Host.Tab("清单列表");
        Assert.That(Project.MainWindow.Status[2].Text, Is.EqualTo("清单列表: 0 行"));
        Host.Tab("物料");
        Assert.That(Project.MainWindow.Status[2].Text, Is.EqualTo("物料: 2 行"));
    }
}
