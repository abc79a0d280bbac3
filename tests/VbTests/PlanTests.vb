''' <summary>
''' Exercises the production plan window and the issue query built on it. Plan rows are added per
''' order from the seeded, locked 清单列表 rows, then corrected, deleted, saved and reloaded by
''' production date. The issue query multiplies each planned list's per-unit quantities by the plan
''' quantity, either merged by material and section or row by row. A double-clicked plan opens its
''' order, editable only for the developer user.
''' </summary>
Public Class PlanTests
    Private ReadOnly Day As New Date(2024, 5, 1)

    Private Function Stored(table As String) As Object()()
        ' Column 0 is skipped and DBNull becomes Nothing. Index 3 is then the front list number
        ' and index 6 the quantity, as the asserts below use them.
        Return Foxtable.Store.Table(table).Select("", "[_Identify]").Select(Function(r) r.ItemArray.Skip(1).Select(Function(v) If(IsDBNull(v), Nothing, v)).ToArray()).ToArray()
    End Function

    ''' <summary>Lists of orders O1 (two) and O2 as 清单生成 stores them: locked.</summary>
    Private Sub SeedLists()
        Seed("清单列表", "订单号,前工序清单编号,前工序是否受控,技术文件更改单号,_Locked",
             "O1", "F1", True, "C1", True, "O1", "F2", False, Nothing, True, "O2", "F3", False, Nothing, True)
    End Sub

    <Test>
    Public Sub PlanIsAddedCorrectedDeletedAndLoadedByDay()
        Open("张小明")
        SeedLists()
        Seed("机芯生产计划表", "生产日期,订单号,生产数量", Day.AddDays(1), "O2", 5)
        Ribbon("机芯生产计划窗口")
        Dim plan = Tables("机芯生产计划表")
        Assert.That(plan.Rows.Count, [Is].EqualTo(0))
        Assert.That(Control("机芯生产计划窗口", "订单编号").ComboList, [Is].EqualTo("O1|O2"))
        Choose("机芯生产计划窗口", "订单编号", "O1")
        Control("机芯生产计划窗口", "生产数量").Value = "50"
        Click("机芯生产计划窗口", "添加")
        Assert.That(Messages, [Is].EqualTo({"请先输入生产日期"}))
        ' The refused add wrote nothing: the store still holds only the seeded next-day row.
        Assert.That(Stored("机芯生产计划表").Length, [Is].EqualTo(1))

        Control("机芯生产计划窗口", "生产日期").Value = Day
        Click("机芯生产计划窗口", "添加")
        ' Adding O1 creates one plan row per O1 list, copying its control flag and change order
        ' number, with quantity 50. Skip(1) passes over the seeded O2 row.
        Assert.That(Stored("机芯生产计划表").Skip(1), [Is].EqualTo({
            New Object() {True, Day, "O1", "F1", True, "C1", 50.0},
            New Object() {True, Day, "O1", "F2", False, Nothing, 50.0}}))
        Assert.That(Tables("清单列表").Rows.Count, [Is].EqualTo(0))

        Control("机芯生产计划窗口", "数量修正值").Value = "60"
        Click("机芯生产计划窗口", "修正")
        ' The correction to 60 is stored on the F2 row.
        Assert.That(Stored("机芯生产计划表")(2), [Is].EqualTo(New Object() {True, Day, "O1", "F2", False, Nothing, 60.0}))
        plan.Position = 0
        Click("机芯生产计划窗口", "删除")
        ' Position 0 is the F1 row. After deleting it, the store keeps the seeded O2 row (no list
        ' number) and the F2 row.
        Assert.That(Stored("机芯生产计划表").Select(Function(r) r(3)), [Is].EqualTo({Nothing, "F2"}))
        Forms("机芯生产计划窗口").Close()
        Assert.That(plan.Rows.Count, [Is].EqualTo(0))

        Ribbon("机芯生产计划窗口")
        Control("机芯生产计划窗口", "生产日期").Value = Day
        ' Setting the date alone loads the day's remaining F2 row. The next day shows only the
        ' seeded O2 row.
        Assert.That(plan.Rows.Select(Function(r) r("前工序清单编号")), [Is].EqualTo({"F2"}))
        Control("机芯生产计划窗口", "生产日期").Value = Day.AddDays(1)
        Assert.That(plan.Rows.Select(Function(r) r("订单号")), [Is].EqualTo({"O2"}))
        Dim grid = Control("机芯生产计划窗口", "机芯生产计划表")
        TypeCell(grid, 0, "生产数量", "8")
        Click("机芯生产计划窗口", "保存")
        Assert.That(Stored("机芯生产计划表")(0)(6), [Is].EqualTo(8.0))
        TypeCell(grid, 0, "生产数量", "9")
        Forms("机芯生产计划窗口").Close()
        ' 9 was typed but never saved, yet closing the form writes it to the store.
        Assert.That(Stored("机芯生产计划表")(0)(6), [Is].EqualTo(9.0))

        Ribbon("机芯生产计划窗口")
        Control("机芯生产计划窗口", "生产日期").Value = Day
        Click("机芯生产计划窗口", "删除")
        ' With only F2 loaded, 删除 leaves the grid empty, and clearing the date leaves the table
        ' empty as well.
        Assert.That(CType(Control("机芯生产计划窗口", "机芯生产计划表").BaseControl, DataGridView).Rows.Count, [Is].EqualTo(0))
        Control("机芯生产计划窗口", "生产日期").Value = Nothing
        Assert.That(plan.Rows.Count, [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub TickingAndUntickingTheDateLoadsAndClearsThePlan()
        Open("张小明")
        Seed("机芯生产计划表", "生产日期,订单号", Date.Today, "O1")
        Ribbon("机芯生产计划窗口")
        Dim box = Control("机芯生产计划窗口", "生产日期")
        ' The point 10 pixels in, halfway down, hits the date box's tick box. The plan is seeded
        ' on today because the ticked box is expected to load today.
        UserClicks(box, 10, box.BaseControl.Height \ 2)
        Assert.That(Shown("机芯生产计划表", "订单号"), [Is].EqualTo({"O1"}))
        UserClicks(box, 10, box.BaseControl.Height \ 2)
        Assert.That(Shown("机芯生产计划表", "订单号"), [Is].Empty)
    End Sub

    ''' <summary>Plans F1 × 50 and F2 × 10 on the day, F3 × 7 the next day (F1 and F2 share A01 in 插件) and queries the day, first without a date.</summary>
    Private Sub SeedIssue()
        Seed("客户清单", "清单编号,材料编码,单机量,装入位号,分工",
             "F1", "A01", 2, "R1", "插件", "F1", "A02", 1, "R2", "贴片", "F1", "A01", 1, "R3", "贴片",
             "F2", "A01", 3, "R4", "插件", "F2", "B01", 1, "R5", "焊接", "F3", "C01", 1, "R6", "插件")
        Seed("机芯生产计划表", "生产日期,订单号,前工序清单编号,生产数量,_Locked",
             Day, "O1", "F1", 50, True, Day, "O2", "F2", 10, True, Day.AddDays(1), "O2", "F3", 7, True)
        Ribbon("发料清单查询窗口")
        Click("发料清单查询窗口", "查询")
        Assert.That(Tables("发料清单查询窗口_Table1").Rows.Count, [Is].EqualTo(0))
        Control("发料清单查询窗口", "生产日期").Value = Day
        Click("发料清单查询窗口", "查询")
    End Sub

    <Test>
    Public Sub IssueListIsMergedByCodeAndSectionAndDetailIsShown()
        Open("张三")
        SeedIssue()
        Assert.That(Tables("发料清单查询窗口_Table1").Rows.Select(Function(r) r("前工序清单编号")), [Is].EqualTo({"F1", "F2"}))
        Dim issue = Tables("机芯车间发料表")
        Click("发料清单查询窗口", "发料表")
        Dim rows = Function() issue.Rows.Select(Function(r) r("分工") & " " & r("材料编码") & " " & r("发料数量")).ToArray()
        ' Merged by material and section: 插件 A01 = 2 × 50 + 3 × 10 = 130, 焊接 B01 = 1 × 10, 贴片 A02
        ' = 1 × 50 and 贴片 A01 = 1 × 50. F3's C01 is absent because its plan falls on the next day.
        Assert.That(rows(), [Is].EquivalentTo({"插件 A01 130", "焊接 B01 10", "贴片 A02 50", "贴片 A01 50"}))
        ' Only the order of the first two rows is checked; the two 贴片 rows may come in either
        ' order.
        Assert.That(rows().Take(2), [Is].EqualTo({"插件 A01 130", "焊接 B01 10"}))
        ' Column 9 of the stored rows is the issue quantity, so the merged rows are written to the
        ' store as well as shown.
        Assert.That(Stored("机芯车间发料表").Select(Function(r) r(9)), [Is].EquivalentTo({130.0, 10.0, 50.0, 50.0}))
        Assert.That(issue.Cols.Where(Function(c) c.Visible).Select(Function(c) c.Name), [Is].EqualTo({"材料编码", "材料名称", "型号规格", "分工", "发料数量"}))

        Click("发料清单查询窗口", "发料明细")
        ' Detail keeps one row per position: R1 = 2 × 50 = 100, R4 = 3 × 10 = 30, and each other
        ' row is one unit times its plan quantity.
        Assert.That(issue.Rows.Select(Function(r) r("装入位号") & " " & r("前工序清单编号") & " " & r("生产数量") & " " & r("发料数量")),
                    [Is].EquivalentTo({"R1 F1 50 100", "R2 F1 50 50", "R3 F1 50 50", "R4 F2 10 30", "R5 F2 10 10"}))
        Assert.That(issue.Rows.Select(Function(r) r("前工序清单编号") & " " & r("分工")), [Is].Ordered)
        Assert.That(Stored("机芯车间发料表").Length, [Is].EqualTo(5))
        Assert.That(issue.Cols.All(Function(c) c.Visible), [Is].True)
        Forms("发料清单查询窗口").Close()
        ' Closing the query window removes the issue rows it stored.
        Assert.That(Stored("机芯车间发料表").Length, [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub ListPlannedTwiceOnADayIssuesEachPlanRowsQuantity()
        Open("张三")
        ' F1 is planned twice on the day (50 and 20), and the list number F'2 contains a single
        ' quote. All three plans must still be matched.
        Seed("客户清单", "清单编号,材料编码,单机量,装入位号,分工", "F1", "A01", 2, "R1", "插件", "F'2", "A01", 1, "R2", "插件")
        Seed("机芯生产计划表", "生产日期,订单号,前工序清单编号,生产数量", Day, "O1", "F1", 50, Day, "O2", "F1", 20, Day, "O3", "F'2", 10)
        Ribbon("发料清单查询窗口")
        Control("发料清单查询窗口", "生产日期").Value = Day
        Click("发料清单查询窗口", "查询")
        Click("发料清单查询窗口", "发料明细")
        Assert.That(Shown("机芯车间发料表", "生产数量"), [Is].EquivalentTo({"50", "20", "10"}))
        Assert.That(Shown("机芯车间发料表", "发料数量"), [Is].EquivalentTo({"100", "40", "10"}))
        Click("发料清单查询窗口", "发料表")
        ' All three detail rows are 插件 A01, so they merge into 2 × 50 + 2 × 20 + 1 × 10 = 150.
        Assert.That(Shown("机芯车间发料表", "发料数量"), [Is].EqualTo({"150"}))
    End Sub

    Private Sub OpenOrder(user As String)
        Open(user)
        SeedLists()
        SeedIssue()
        Dim g = CType(Control("发料清单查询窗口", "Table1").BaseControl, DataGridView)
        ' Row 1 of the day's result is the O2 plan on F2, since the query lists F1 before F2.
        g.CurrentCell = g.Rows(1).Cells("订单号")
        Raise(g, "OnCellDoubleClick", New DataGridViewCellEventArgs(g.CurrentCell.ColumnIndex, 1))
    End Sub

    <Test>
    Public Sub DoubleClickedPlanOpensItsOrderForEditing()
        OpenOrder("开发者")
        Assert.That(Forms("订单查询窗口").Opened, [Is].True)
        Dim lists = Tables("清单列表")
        ' The order window shows O2's lists, and SeedLists gives O2 only F3.
        Assert.That(lists.Rows.Select(Function(r) r("前工序清单编号")), [Is].EqualTo({"F3"}))
        Dim grid = Control("订单查询窗口", "清单列表")
        Raise(grid.BaseControl, "OnEnter", EventArgs.Empty)
        ' For this user, entering the grid unlocks the current row, and leaving it locks the row
        ' again with the typed value kept.
        Assert.That(lists.Current.Locked, [Is].False)
        TypeCell(grid, 0, "计划单号", "P9")
        Raise(grid.BaseControl, "OnLeave", EventArgs.Empty)
        Assert.That(lists.Current.Locked, [Is].True)
        Assert.That(lists.Current("计划单号"), [Is].EqualTo("P9"))
    End Sub

    <Test>
    Public Sub OrderStaysReadOnlyForOtherUsers()
        OpenOrder("李四")
        Dim grid = Control("订单查询窗口", "清单列表")
        Raise(grid.BaseControl, "OnEnter", EventArgs.Empty)
        ' For this user, entering the grid changes nothing: the grid stays read-only and the row
        ' stays locked.
        Assert.That(CType(grid.BaseControl, DataGridView).ReadOnly, [Is].True)
        Assert.That(Tables("清单列表").Current.Locked, [Is].True)
    End Sub
End Class
