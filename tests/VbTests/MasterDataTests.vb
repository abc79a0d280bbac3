''' <summary>
''' Drives the master-data maintenance forms the way a user would, then checks both the grids and
''' the persisted store. Each test opens a form from the ribbon, types into grid cells, and saves or
''' closes the form. It then restarts or reopens the form to confirm two things: the key drop-down
''' is rebuilt from the stored rows, and loading by a key brings back only that key's rows. Stored
''' reads the store directly, so asserts on it see what was written rather than what the form shows.
''' </summary>
Public Class MasterDataTests
    Private Function Stored(table As String) As System.Data.DataRow()
        ' An empty filter takes every stored row. Sorting on [_Identify] fixes the order that
        ' order-sensitive asserts compare.
        Return Foxtable.Store.Table(table).Select("", "[_Identify]")
    End Function

    <Test>
    Public Sub BaseListIsTypedSavedAndLoadedByModel()
        Open("开发者")
        Ribbon("主板基础清单维护")
        Click("主板基础清单维护", "新增")
        Assert.That(Tables("基础清单").Rows.Count, [Is].EqualTo(300))
        Dim grid = Control("主板基础清单维护", "基础清单")
        TypeCell(grid, 0, "型号", "M1") : TypeCell(grid, 0, "材料编码", "A01")
        TypeCell(grid, 1, "型号", "M2") : TypeCell(grid, 1, "材料编码", "B01")
        ' Row 2 gets a model but no material code. After saving, only A01 and B01 are stored, so
        ' neither this row nor the untouched blank rows reach the store.
        TypeCell(grid, 2, "型号", "M1")
        Click("主板基础清单维护", "保存")
        Assert.That(Stored("基础清单").Select(Function(r) r("材料编码")), [Is].EqualTo({"A01", "B01"}))
        Forms("主板基础清单维护").Close()
        ' Closing the form empties the table, so rows come back only through the reload below.
        Assert.That(Tables("基础清单").Rows.Count, [Is].EqualTo(0))

        Restart()
        Ribbon("主板基础清单维护")
        ' After a restart, the model drop-down offers the models of the stored rows, M1 and M2.
        Assert.That(Control("主板基础清单维护", "主板型号").ComboList, [Is].EqualTo("M1|M2"))
        Choose("主板基础清单维护", "主板型号", "M2")
        Click("主板基础清单维护", "加载")
        Assert.That(Tables("基础清单").Rows.Select(Function(r) r("材料编码")), [Is].EqualTo({"B01"}))
    End Sub

    <Test>
    Public Sub OptionsNeedAModelAndLoadByModelAndFunction()
        Open("管理员")
        Seed("基础清单", "型号,材料编码", "M1", "A01", "M2", "B01")
        Ribbon("主板可选功能维护")
        Click("主板可选功能维护", "新增")
        Assert.That(Messages, [Is].EqualTo({"请先输入主板型号"}))
        Assert.That(Tables("可选功能").Rows.Count, [Is].EqualTo(0))
        Dim grid = Control("主板可选功能维护", "可选功能表")
        Control("主板可选功能维护", "主板型号").Value = "M1"
        Click("主板可选功能维护", "新增")
        Assert.That(Tables("可选功能").Rows.Count, [Is].EqualTo(100))
        ' The array holds four rows flattened three values each (model, function, code). Index 3 *
        ' i starts row i, so i = 1 reads M1, 宽电源, P1.
        Dim rows = {"M1", "带YUV", "Y1", "M1", "宽电源", "P1", "M1", "宽电源", "P2", "M2", "宽电源", "P3"}
        For i = 0 To 3
            TypeCell(grid, i, "型号", rows(3 * i)) : TypeCell(grid, i, "功能", rows(3 * i + 1)) : TypeCell(grid, i, "材料编码", rows(3 * i + 2))
        Next
        Forms("主板可选功能维护").Close()
        ' There is no 保存 click here: closing the form is what writes the four typed rows, as the
        ' count shows.
        Assert.That(Stored("可选功能").Length, [Is].EqualTo(4))

        Ribbon("主板可选功能维护")
        Messages.Clear()
        Raise(Control("主板可选功能维护", "可选功能").BaseControl, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.That(Messages, [Is].EqualTo({"请先输入主板型号"}))
        Control("主板可选功能维护", "主板型号").Value = "M1"
        Choose("主板可选功能维护", "主板型号", "M1")
        ' Only M1's functions are offered, and 宽电源 appears once even though two M1 rows carry it.
        Assert.That(Control("主板可选功能维护", "可选功能").ComboList, [Is].EqualTo("宽电源|带YUV"))
        Choose("主板可选功能维护", "可选功能", "宽电源")
        Click("主板可选功能维护", "加载")
        ' Filtering by both model and function gives P1 and P2. P3 has the same function but
        ' belongs to M2.
        Assert.That(Tables("可选功能").Rows.Select(Function(r) r("材料编码")), [Is].EqualTo({"P1", "P2"}))
    End Sub

    <Test>
    Public Sub StructureListIsTypedSavedAndLoadedByNumber()
        Open("开发者")
        Ribbon("结构清单维护")
        Click("结构清单维护", "新增")
        Dim grid = Control("结构清单维护", "结构清单")
        TypeCell(grid, 0, "结构清单编号", "S1") : TypeCell(grid, 0, "材料编码", "K1")
        TypeCell(grid, 1, "结构清单编号", "S2") : TypeCell(grid, 1, "材料编码", "K2")
        Click("结构清单维护", "保存")
        ' After saving, the table holds only the two typed rows, not the blank rows from 新增.
        Assert.That(Tables("结构清单").Rows.Count, [Is].EqualTo(2))
        Forms("结构清单维护").Close()
        Restart()
        Ribbon("结构清单维护")
        Assert.That(Control("结构清单维护", "结构清单编号").ComboList, [Is].EqualTo("S1|S2"))
        Choose("结构清单维护", "结构清单编号", "S1")
        Click("结构清单维护", "加载")
        Assert.That(Tables("结构清单").Rows.Select(Function(r) r("材料编码")), [Is].EqualTo({"K1"}))
    End Sub

    <Test>
    Public Sub MaterialTreeLoadsTheMaterialsUnderANode()
        Open("张三", "财务部")
        Dim main = Project.MainWindow
        main.Tabs.SelectedTab = main.Tabs.TabPages.Cast(Of TabPage)().First(Function(p) p.Text = "物料")
        Dim grid = main.Grids(Tables("物料"))
        For Each name In {"电阻_贴片_R1", "电阻_贴片_R10", "电阻_插件_R2", "电容_贴片_C1"}
            grid.ContextMenuStrip.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "增加行").PerformClick()
            ' TypeCell is handed an anonymous object whose BaseControl is the main grid. The
            ' table's Position is the row that 增加行 just added.
            TypeCell(New With {.BaseControl = grid}, Tables("物料").Position, "物料全名", name)
        Next
        ' The first menu of the main window's menu strip holds Save, which persists the four rows
        ' before the 物料 form reads them.
        CType(main.Controls.OfType(Of MenuStrip)().First().Items(0), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Save").PerformClick()
        Ribbon("物料")
        Dim tree = CType(Control("物料", "TreeView1").BaseControl, TreeView)
        ' The top level holds the two distinct first parts of the names, 电容 before 电阻, and the
        ' form opens with no rows loaded.
        Assert.That(tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text), [Is].EqualTo({"电容", "电阻"}))
        Assert.That(Tables("物料").Rows.Count, [Is].EqualTo(0))
        Dim doubleClick = Sub(node As TreeNode) Raise(tree, "OnNodeMouseDoubleClick", New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 2, 0, 0))
        Dim chip = tree.Nodes(1).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "贴片")
        doubleClick(chip)
        Assert.That(Tables("物料").Rows.Select(Function(r) r("物料全名")), [Is].EquivalentTo({"电阻_贴片_R1", "电阻_贴片_R10"}))
        doubleClick(chip.Nodes(0))
        ' The first leaf under 贴片 loads R1 alone. R10 begins with the same text yet stays out.
        Assert.That(Tables("物料").Rows.Select(Function(r) r("物料全名")), [Is].EqualTo({"电阻_贴片_R1"}))
        doubleClick(tree.Nodes(1))
        ' The top node 电阻 loads R1, R10 and R2, across both 贴片 and 插件.
        Assert.That(Tables("物料").Rows.Count, [Is].EqualTo(3))
    End Sub
End Class

