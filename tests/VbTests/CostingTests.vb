''' <summary>
''' Drives the two cost calculator forms over seeded lists, parts and purchase prices, then checks
''' what the result grids show and what the temporary tables store. SeedLists must follow Open,
''' because each Open starts on an empty data file. Shown reads the grid cells and the private
''' Stored reads the stored rows in insertion order; both turn DBNull into Nothing so that nulls
''' compare with Nothing. 计算 is clicked twice in a loop to show that a second run replaces the
''' result rather than adding to it.
''' </summary>
Public Class CostingTests
    ''' <summary>Two controlled front lists' and one back list's parts, each code with two purchase prices.</summary>
    Private Sub SeedLists()
        Seed("清单列表", "订单号,前工序清单编号,前工序是否受控,后工序清单编号,后工序是否受控",
             "O1", "F1", True, "B1", True, "O1", "F2", True, Nothing, False, "O2", "F3", False, "B3", False)
        Seed("客户清单", "清单编号,材料编码,材料名称,单机量", "F1", "A", "电阻", 2, "F1", "B", "电容", 3, "F1", "C", "螺钉", 0, "F2", "A", "电阻", 5)
        Seed("客户后工序清单", "清单编号,材料编码,单机量,说明", "B1", "A", 1, "前壳", "B1", "D", 4, Nothing)
        Seed("物料", "代码,采购单价", "A", 2.5, "A", 1.5, "B", 0.25, "B", 0.5, "C", 9, "D", 3, "D", 2)
    End Sub

    ''' <summary>The cells of a column as the form's grid shows them, top to bottom; a null is Nothing.</summary>
    Private Function Shown(form As String, grid As String, column As String) As Object()
        ' Reads the DataGridView itself, so the 总计 row the grid adds is included; the stored rows
        ' lack it.
        Return CType(Control(form, grid).BaseControl, DataGridView).Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) If(IsDBNull(r.Cells(column).Value), Nothing, r.Cells(column).Value)).ToArray()
    End Function

    Private Function Stored(table As String, column As String) As Object()
        ' Rows are ordered by _Identify, which is insertion order. Inside this class this
        ' two-argument Stored hides Host.Stored and returns raw values, not joined strings.
        Return Foxtable.Store.Table(table).Select("", "[_Identify]").Select(Function(r) If(IsDBNull(r(column)), Nothing, r(column))).ToArray()
    End Function

    <Test>
    Public Sub FrontListIsPricedAtHighestPurchasePriceWithOneTotal()
        Open("李四", "财务部")
        SeedLists()
        Ribbon("清单成本计算器")
        Const F = "清单成本计算器", G = "清单成本计算临时表"
        ' Only front lists flagged 是否受控 are offered, so F3 of O2 is left out; the back box
        ' likewise leaves out B3.
        Assert.That(Control(F, "前工序清单编号").ComboList, [Is].EqualTo("F1|F2"))
        Assert.That(Control(F, "后工序清单编号").ComboList, [Is].EqualTo("B1"))
        ' The front radio starts checked, so only the front box is enabled.
        Assert.That({Control(F, "单选前工序清单").Checked, Control(F, "前工序清单编号").Enabled, Control(F, "后工序清单编号").Enabled}, [Is].EqualTo({True, True, False}))
        Choose(F, "前工序清单编号", "F1")
        For i = 1 To 2
            Click(F, "计算")
            Assert.That(Shown(F, G, "材料编码"), [Is].EqualTo({"A", "B", "C", "总计"}))
            ' Each code takes its highest purchase price: A has 2.5 and 1.5, and B has 0.25 and
            ' 0.5. C has price 9 but quantity 0, so it stays in the list with no price.
            Assert.That(Shown(F, G, "单价"), [Is].EqualTo(New Object() {2.5, 0.5, Nothing, Nothing}))
            ' Amount is quantity times price: A gives 2×2.5=5.0 and B gives 3×0.5=1.5. C has no
            ' amount, and the 总计 row carries 6.5.
            Assert.That(Shown(F, G, "金额"), [Is].EqualTo(New Object() {5.0, 1.5, Nothing, 6.5}))
        Next
        ' The 总计 row exists only in the grid; the stored table keeps just the three part rows.
        Assert.That(Stored(G, "材料编码"), [Is].EqualTo({"A", "B", "C"}))
        Assert.That(Stored(G, "单价"), [Is].EqualTo(New Object() {2.5, 0.5, Nothing}))
        ' Closing the form empties the temporary table both in the view and in storage.
        Forms(F).Close()
        Assert.That(Tables(G).Rows.Count, [Is].EqualTo(0))
        Assert.That(Stored(G, "材料编码"), [Is].Empty)
    End Sub

    <Test>
    Public Sub EachRadioEnablesItsListAndClearsTheOther()
        Open("开发者")
        SeedLists()
        Ribbon("清单成本计算器")
        Const F = "清单成本计算器", G = "清单成本计算临时表"
        Choose(F, "前工序清单编号", "F1")
        Click(F, "计算")
        ' Checking the back radio unticks the front one, clears and disables the front box, and
        ' enables the back box.
        Control(F, "单选后工序清单").Checked = True
        Assert.That(Control(F, "单选前工序清单").Checked, [Is].False)
        Assert.That({Control(F, "前工序清单编号").Value, Control(F, "前工序清单编号").Enabled, Control(F, "后工序清单编号").Enabled}, [Is].EqualTo(New Object() {Nothing, False, True}))
        Choose(F, "后工序清单编号", "B1")
        Click(F, "计算")
        Assert.That(Shown(F, G, "材料编码"), [Is].EqualTo({"A", "D", "总计"}))
        Assert.That(Shown(F, G, "说明"), [Is].EqualTo({"前壳", Nothing, Nothing}))
        ' B1 is priced as A 1×2.5=2.5 plus D 4×3=12.0, using the higher of 3 and 2, for a total of
        ' 14.5. 说明 is carried through from the back list.
        Assert.That(Shown(F, G, "金额"), [Is].EqualTo({2.5, 12.0, 14.5}))
        Control(F, "单选前工序清单").Checked = True
        Assert.That({Control(F, "后工序清单编号").Value, Control(F, "后工序清单编号").Enabled, Control(F, "前工序清单编号").Enabled}, [Is].EqualTo(New Object() {Nothing, False, True}))
        Choose(F, "前工序清单编号", "F1")
        ' Choosing F1 after switching back shows that the re-enabled box takes a value again.
        Assert.That(Control(F, "前工序清单编号").Value, [Is].EqualTo("F1"))
    End Sub

    <Test>
    Public Sub OrderRowsCostTheirFrontPlusBackList()
        Open("李四", "财务部")
        SeedLists()
        Ribbon("订单成本计算器")
        Const F = "订单成本计算器", G = "订单成本计算临时表"
        ' The order box lists each order once, whether or not its lists are controlled.
        Assert.That(Control(F, "订单编号").ComboList, [Is].EqualTo("O1|O2"))
        Choose(F, "订单编号", "O1")
        Click(F, "添加")
        ' 添加 loads one row per 清单列表 row of the order; F2 has no back list.
        Assert.That(Stored(G, "前工序清单编号"), [Is].EqualTo({"F1", "F2"}))
        Assert.That(Stored(G, "后工序清单编号"), [Is].EqualTo({"B1", Nothing}))
        For i = 1 To 2
            Click(F, "计算")
            Assert.That(Shown(F, G, "订单号"), [Is].EqualTo({"O1", "O1", "总计"}))
            ' O1's first row is F1 (6.5) plus B1 (14.5), giving 21.0. The second row is F2 alone,
            ' A 5×2.5=12.5, for a total of 33.5.
            Assert.That(Shown(F, G, "金额"), [Is].EqualTo({21.0, 12.5, 33.5}))
        Next
        Choose(F, "订单编号", "O2")
        Click(F, "添加")
        Click(F, "计算")
        Assert.That(Shown(F, G, "前工序清单编号"), [Is].EqualTo({"F1", "F2", "F3", Nothing}))
        ' F3 and B3 have no parts, so their row costs 0.0 and leaves the total unchanged. The
        ' total row has no list number.
        Assert.That(Shown(F, G, "金额"), [Is].EqualTo({21.0, 12.5, 0.0, 33.5}))
        Click(F, "清除")
        Assert.That(Tables(G).Rows.Count, [Is].EqualTo(0))
        Choose(F, "订单编号", "O1")
        Click(F, "添加")
        Forms(F).Close()
        ' Closing empties the temporary table even when the added rows were never calculated.
        Assert.That(Tables(G).Rows.Count, [Is].EqualTo(0))
    End Sub
End Class
