/*
 * Drives the grid context menu of the 物料 table through Host, covering row and column commands,
 * sorting, the clipboard and the empty-table case. Each test starts on a fresh data file (Rows
 * calls Host.Open) and checks results through the table's rows (Codes), the grid's visible columns
 * (Shown) or the saved store. The column, sort and clipboard commands act on the grid's current
 * cell, so tests set CurrentCell before issuing them.
 */
using System.Linq;
using System.Windows.Forms;
using Foxtable;
using NUnit.Framework;

public class ContextMenuTests
{
    /// <summary>
    /// Gives the 代码 values in the table's row order; a row with no code yields null, which the
    /// insert check relies on.
    /// </summary>
    static object[] Codes() => GlobalProperties.Tables["物料"].Rows.Select(r => r["代码"]).ToArray();
    /// <summary>
    /// Orders by DisplayIndex, so the result is the left-to-right order on screen rather than the
    /// order of the Columns collection.
    /// </summary>
    static string[] Shown(DataGridView g) => g.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).Select(c => c.Name).ToArray();

    /// <summary>
    /// Adds one row per code, cycling through the three add commands so each variant is exercised:
    /// for A, B, C they are 增加行, 增加行2 and 增加行3, and row i then gets codes[i] typed into 代码.
    /// </summary>
    static DataGridView Rows(params string[] codes)
    {
        Host.Open("开发者");
        var g = Host.Tab("物料");
        for (int i = 0; i < codes.Length; i++)
        {
            Host.Context(new[] { "增加行", "增加行2", "增加行3" }[i % 3]);
            Host.TypeCell(g, i, "代码", codes[i]);
        }
        return g;
    }

    [Test]
    public void RowsAreAddedInsertedMovedAndDeleted()
    {
        var g = Rows("A", "B", "C");
        Host.Context("上移行");
        Host.Context("上移行2");
        Assert.That(Codes(), Is.EqualTo(new[] { "C", "A", "B" }));
        Host.Context("下移行");
        Host.Context("下移行2");
        Assert.That(Codes(), Is.EqualTo(new[] { "A", "B", "C" }));
        Host.Context("插入行");
        Host.Context("插入行2");
        // The two inserts place two empty rows before C, which Codes reports as nulls.
        Assert.That(Codes(), Is.EqualTo(new[] { "A", "B", null, null, "C" }));
        Host.Context("删除行");
        Host.Context("删除行2");
        // The store is read sorted by 代码, so the final move-up cannot change the expected A, C;
        // what is checked is that deleting row 1 (B) reaches the store after the save.
        GlobalProperties.ApplicationMenu.Items["Save"].PerformClick();
        g.CurrentCell = g.Rows[1].Cells["代码"];
        Host.Context("删除行");
        Host.Context("上移行");
        Syscmd.Project.Save();
        Assert.That(Store.Table("物料").Select("", "代码").Select(r => r["代码"]), Is.EqualTo(new[] { "A", "C" }));
    }

    [Test]
    public void ColumnsMoveHideFreezeAndResize()
    {
        var g = Rows("A");
        g.CurrentCell = g.Rows[0].Cells["代码"];
        Host.Context("右移列");
        Host.Context("右移列2");
        var moved = new[] { "物料全名", "名称", "规格", "代码", "采购单价" };
        Assert.That(Shown(g), Is.EqualTo(moved));
        // The move must reach the table's column order as well as the grid's display order.
        Assert.That(GlobalProperties.CurrentTable.Cols.Select(c => c.Name), Is.EqualTo(moved));
        Host.Context("左移列");
        Host.Context("左移列2");
        Assert.That(Shown(g), Is.EqualTo(new[] { "物料全名", "代码", "名称", "规格", "采购单价" }));
        Host.Context("隐藏列");
        Host.Context("隐藏列2");
        Assert.That(Shown(g), Is.EqualTo(new[] { "名称", "规格", "采购单价" }));
        // Unhide, hide, then the second unhide must still bring back all five columns.
        Host.Context("取消隐藏列");
        Host.Context("隐藏列");
        Host.Context("取消隐藏列2");
        Assert.That(Shown(g), Has.Length.EqualTo(5));
        g.CurrentCell = g.Rows[0].Cells["名称"];
        Host.Context("冻结列");
        Assert.That(g.Columns["名称"].Frozen, Is.True);
        Host.Context("取消冻结列");
        Assert.That(g.Columns.Cast<DataGridViewColumn>().Any(c => c.Frozen), Is.False);
        // The width has to be queued before the command, because Host's watcher answers the modal
        // input box from Inputs.
        Host.Inputs.Enqueue("150");
        Host.Context("列宽");
        Host.Inputs.Enqueue("40");
        Host.Context("行高");
        Assert.That(new[] { g.Columns["名称"].Width, g.Rows[0].Height }, Is.EqualTo(new[] { 150, 40 }));
        Host.Context("停靠设置");
        Assert.That(g.Dock, Is.EqualTo(DockStyle.None));
    }

    [Test]
    public void CommandsOnAnEmptyTableDoNothing()
    {
        Host.Open("开发者");
        Host.Tab("物料");
        // Every command runs with no rows; the test expects no rows to appear and no message box
        // text to be recorded.
        foreach (var c in new[] { "插入行", "插入行2", "删除行", "删除行2", "左移列", "右移列", "左移列2", "右移列2", "升序", "降序", "升序2", "降序2",
                                  "取消排序", "隐藏列", "隐藏列2", "冻结列", "列宽", "剪切", "复制", "粘贴" })
            Host.Context(c);
        Assert.That(Codes(), Is.Empty);
        Assert.That(Host.Messages, Is.Empty);
    }

    [Test]
    public void TextPastedIntoANumberCellIsRefusedWithoutAnUndoStep()
    {
        var g = Rows("A");
        Host.TypeCell(g, 0, "名称", "后壳(黑)");
        Host.TypeCell(g, 0, "采购单价", "2");
        g.CurrentCell = g.Rows[0].Cells["名称"];
        Host.Context("复制");
        g.CurrentCell = g.Rows[0].Cells["采购单价"];
        Host.Context("粘贴");
        // The text paste into the number cell is refused, so the price stays 2; the single Undo
        // then reverts the typed 2 to null, which shows the refused paste left no undo step
        // behind.
        Assert.That(GlobalProperties.Tables["物料"].Current["采购单价"], Is.EqualTo(2.0));
        GlobalProperties.QAT.Items["Undo"].PerformClick();
        Assert.That(GlobalProperties.Tables["物料"].Current["采购单价"], Is.Null);
    }

    [Test]
    public void SortAndClipboard()
    {
        var g = Rows("B", "A", "C");
        g.CurrentCell = g.Rows[0].Cells["代码"];
        Host.Context("升序");
        Assert.That(Codes(), Is.EqualTo(new[] { "A", "B", "C" }));
        Host.Context("降序");
        Assert.That(Codes(), Is.EqualTo(new[] { "C", "B", "A" }));
        Host.Context("升序2");
        Host.Context("降序2");
        Assert.That(Codes(), Is.EqualTo(new[] { "C", "B", "A" }));
        Host.Context("取消排序");
        // Cancelling the sort restores the entry order B, A, C.
        Assert.That(Codes(), Is.EqualTo(new[] { "B", "A", "C" }));
        Host.Context("复制");
        g.CurrentCell = g.Rows[1].Cells["代码"];
        Host.Context("粘贴");
        g.CurrentCell = g.Rows[2].Cells["代码"];
        Host.Context("剪切");
        g.CurrentCell = g.Rows[0].Cells["代码"];
        Host.Context("粘贴");
        // Traced: copying B from row 0 into row 1 gives B, B, C; cutting C from row 2 leaves null
        // there; pasting into row 0 gives C, B, null.
        Assert.That(Codes(), Is.EqualTo(new[] { "C", "B", null }));
    }
}
