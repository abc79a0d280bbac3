''' <summary>
''' Walks the 清单生成 form and the generators it opens, from the order details to stored list rows and
''' the 清单列表 row written by 完成 or on close. OrderInfo fills the three order fields that must be set
''' before a generator will open. A generated front list takes the chosen model's base rows and
''' merges the ticked option's or the chosen change order's rows into them: quantities are added,
''' and positions are joined or removed. Message boxes are answered by Host, so a Yes must be queued
''' before any click whose prompt has to be confirmed.
''' </summary>
Public Class ListCreationTests
    Private Sub OrderInfo()
        Control("清单生成", "日期").Value = #3/2/2026#
        Control("清单生成", "制单人").Value = "李工"
        Control("清单生成", "订单号").Value = "D001"
    End Sub

    <Test>
    Public Sub FrontListIsBuiltFromBaseListAndTickedOption()
        Open("张三", "技术部_工程师")
        Seed("基础清单", "型号,材料编码,单机量,装入位号,分工,功能",
             "M1", "A01", 2.0, "R1 R2", "插件", "总清单",
             "M1", "A02", 1.0, "C1", "插件", "总清单",
             "M1", "A03", 1.0, "U1", "贴片", "总清单",
             "M2", "Z99", 1.0, "X1", "插件", "总清单")
        Seed("可选功能", "型号,材料编码,单机量,装入位号,分工,功能",
             "M1", "A01", -1.0, "R2", "插件", "带YUV",
             "M1", "Y01", 1.0, "R9", "插件", "带YUV",
             "M1", "A02", 1.0, "C2", "插件", "带YUV")
        Ribbon("清单生成")
        Click("清单生成", "创建前工序清单")
        ' Without order details the generator stays closed and a message is shown instead.
        Assert.That(Messages, [Is].EqualTo({"请输入完整的订单信息"}))
        Assert.That(Forms("客户清单生成器").Opened, [Is].False)
        OrderInfo()
        Click("清单生成", "创建前工序清单")
        ' This is the first front list number on an empty data file. The create button is then
        ' disabled, so a second front list cannot be started.
        Assert.That(Control("客户清单生成器", "清单编号").Value, [Is].EqualTo("WP-KG-JGQ-00001"))
        Assert.That(Control("清单生成", "创建前工序清单").Enabled, [Is].False)
        ' Each model in 基础清单 appears once in the model box.
        Assert.That(Control("客户清单生成器", "型号").ComboList, [Is].EqualTo("M1|M2"))
        Raise(Control("客户清单生成器", "CBA4").BaseControl, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Click("客户清单生成器", "生成")
        ' With no model chosen, both pressing the option box and clicking 生成 give the same
        ' message.
        Assert.That(Messages.Skip(1), [Is].EqualTo({"请先输入完整清单信息", "请先输入完整清单信息"}))
        Choose("客户清单生成器", "型号", "M1")
        Control("客户清单生成器", "功能描述").Value = "带YUV机芯"
        Control("客户清单生成器", "CBA4").Checked = True
        Click("客户清单生成器", "生成")

        Dim stored = Foxtable.Store.Table("客户清单").Select("", "[材料编码]")
        ' Sorted by code: A01 is 2 + (−1) = 1 and loses R2, and A02 is 1 + 1 = 2 with C2 added
        ' after C1. Y01 is new with R9. The option rows take the function 总清单, and M2's Z99 is
        ' left out.
        Assert.That(stored.Select(Function(r) $"{r("清单编号")} {r("材料编码")} {r("单机量")} {r("装入位号")} {r("功能")}"),
            [Is].EqualTo({"WP-KG-JGQ-00001 A01 1 R1 总清单", "WP-KG-JGQ-00001 A02 2 C1 C2 总清单",
                          "WP-KG-JGQ-00001 A03 1 U1 总清单", "WP-KG-JGQ-00001 Y01 1 R9 总清单"}))
        Assert.That(Forms("客户清单生成器").Opened, [Is].False)
        Assert.That(Forms("清单查询修改").Opened, [Is].True)
        Forms("清单查询修改").Close()

        ' With no back list, 完成 asks for confirmation, and the queued Yes lets it finish.
        Answers.Enqueue(DialogResult.Yes)
        Click("清单生成", "完成")
        Assert.That(Messages.Last(), [Is].EqualTo("后工序清单没有建立,确定已完成清单创建?"))
        Assert.That(Forms("清单生成").Opened, [Is].False)
        Dim row = Foxtable.Store.Table("清单列表").Rows(0)
        ' The list row keeps the order details, the model and its description, and marks the front
        ' sequence as 1. The row is stored locked.
        Assert.That({row("订单号"), row("制单人"), row("机芯型号"), row("机芯功能描述"), row("前工序序号"), row("_Locked")},
            [Is].EqualTo({"D001", "李工", "M1", "带YUV机芯", 1, True}))
    End Sub
    <Test>
    Public Sub SwapRowsTakeWholePositionsAndTheirQuantityOnce()
        Open("开发者")
        Seed("基础清单", "型号,材料编码,单机量,装入位号,分工,功能",
             "M1", "B10", 1.0, "R10 R11", "插件", "总清单",
             "M1", "A01", 1.0, "R1", "插件", "总清单",
             "M1", "A02", 2.0, "C3 C4", "插件", "总清单")
        Seed("可选功能", "型号,材料编码,单机量,装入位号,分工,功能",
             "M1", "A01", -1.0, "R1", "插件", "带YUV",
             "M1", "A02", -1.0, "X9  C3", "插件", "带YUV",
             "M1", "A05", -1.0, Nothing, "插件", "带YUV")
        Ribbon("清单生成")
        OrderInfo()
        Click("清单生成", "创建前工序清单")
        Choose("客户清单生成器", "型号", "M1")
        Control("客户清单生成器", "功能描述").Value = "带YUV机芯"
        Control("客户清单生成器", "CBA4").Checked = True
        Click("客户清单生成器", "生成")
        ' A01 is 1 − 1 = 0, so its row is dropped. A02 is 2 − 1 = 1 and loses C3, while the absent
        ' X9 and the double space are ignored. A05 has no base row and adds nothing, and B10 keeps
        ' both of its positions.
        Assert.That(Stored("客户清单", "材料编码,单机量,装入位号"), [Is].EqualTo({"B10,1,R10 R11", "A02,1,C4"}))
    End Sub

    <Test>
    Public Sub OrderFormButtonsCancelAndFinishRules()
        Open("开发者")
        Seed("清单列表", "订单号", "D000")
        ' Restart reopens the project on the same data file, so the seeded order row is already
        ' present.
        Restart()
        Ribbon("清单生成")
        Assert.That(Control("清单生成", "订单临时更改单号").Enabled, [Is].False)
        Click("清单生成", "启用临时更改单号")
        Assert.That(Control("清单生成", "订单临时更改单号").Enabled, [Is].True)
        Click("清单生成", "禁用临时更改单号")
        Assert.That(Control("清单生成", "订单临时更改单号").Enabled, [Is].False)
        Click("清单生成", "完成")
        ' 完成 refuses while no list has been created.
        Assert.That(Messages, [Is].EqualTo({"请先创建清单"}))
        Click("清单生成", "取消")
        Assert.That(Forms("清单生成").Opened, [Is].False)
        ' Cancelling leaves only the seeded row.
        Assert.That(Tables("清单列表").Rows.Count, [Is].EqualTo(1))

        Ribbon("清单生成")
        OrderInfo()
        Click("清单生成", "创建前工序清单")
        Click("客户清单生成器", "取消")
        Assert.That(Forms("客户清单生成器").Opened, [Is].False)
        ' Cancelling the generator clears the front list number and enables creation again.
        Assert.That(Control("清单生成", "前工序清单编号").Value, [Is].Null)
        Assert.That(Control("清单生成", "创建前工序清单").Enabled, [Is].True)
        Forms("清单生成").Close()
        Dim row = Foxtable.Store.Table("清单列表").Rows(1)
        ' Closing the form still stores a row for the order, with no front list number and no
        ' sequence, and leaves it locked.
        Assert.That({row("订单号"), row("前工序清单编号"), row("前工序序号")}, [Is].EqualTo({"D001", DBNull.Value, DBNull.Value}))
        Assert.That(Tables("清单列表").Current.Locked, [Is].True)
    End Sub

    <Test>
    Public Sub ControlledChangeOrderRowsJoinTheFrontList()
        Open("开发者")
        Seed("基础清单", "型号,材料编码,单机量,装入位号,分工,功能", "M1", "A01", 2.0, "R1 R2", "插件", "总清单")
        Seed("技术文件更改单列表", "技术文件更改单号,是否受控", "WP-KG-QG-00001", True, "WP-KG-QG-00002", False)
        Seed("技术文件更改", "更改单号,功能,材料编码,单机量,装入位号,分工",
             "WP-KG-QG-00001", "配管参数/客户要求", "A01", -1.0, "R2", "插件",
             "WP-KG-QG-00001", "配管参数/客户要求", "N01", 1.0, "R7", "插件",
             "WP-KG-QG-00002", "配管参数/客户要求", "Z01", 1.0, "R8", "插件")
        Ribbon("清单生成")
        OrderInfo()
        Click("清单生成", "创建前工序清单")
        ' Only change orders marked 是否受控 are offered.
        Assert.That(Control("客户清单生成器", "更改单号").ComboList, [Is].EqualTo("WP-KG-QG-00001"))
        Control("客户清单生成器", "CBA99").Checked = True
        Control("客户清单生成器", "CBA99").Checked = False
        ' Unticking CBA99 hides the change order box and disables the matching option control;
        ' ticking it shows the box again.
        Assert.That(Control("客户清单生成器", "更改单号").Visible, [Is].False)
        Assert.That(Control("客户清单生成器", "配管参数/客户要求").Enabled, [Is].False)
        Control("客户清单生成器", "CBA99").Checked = True
        Assert.That(Control("客户清单生成器", "更改单号").Visible, [Is].True)
        Choose("客户清单生成器", "更改单号", "WP-KG-QG-00001")
        ' Choosing a change order loads its rows into the generator's table with 功能 hidden.
        Assert.That(Tables("客户清单生成器_配管参数/客户要求").Rows.Select(Function(r) r("材料编码")), [Is].EqualTo({"A01", "N01"}))
        Assert.That(Tables("客户清单生成器_配管参数/客户要求").Cols("功能").Visible, [Is].False)
        Choose("客户清单生成器", "型号", "M1")
        Control("客户清单生成器", "功能描述").Value = "配管"
        Click("客户清单生成器", "生成")
        Dim stored = Foxtable.Store.Table("客户清单").Select("", "[材料编码]")
        ' The change order merges like an option: A01 becomes 2 − 1 = 1 without R2, and N01 is
        ' added with R7. Both rows are stored under 总清单.
        Assert.That(stored.Select(Function(r) $"{r("材料编码")} {r("单机量")} {r("装入位号")} {r("功能")}"),
            [Is].EqualTo({"A01 1 R1 总清单", "N01 1 R7 总清单"}))
        Answers.Enqueue(DialogResult.Yes)
        Click("清单生成", "完成")
        ' 完成 records on the list row the change order that was used.
        Assert.That(Foxtable.Store.Table("清单列表").Rows(0)("技术文件更改单号"), [Is].EqualTo("WP-KG-QG-00001"))
    End Sub
End Class

''' <summary>
''' Builds a back list from the structure list mapped to the chosen case model, storing only the
''' parts the chosen options select.
''' </summary>
Public Class BackListCreationTests
    <Test>
    Public Sub BackListIsBuiltFromStructureListAndChosenParts()
        Open("开发者")
        Seed("机壳结构清单对应表", "前壳型号,后壳型号,结构清单编号", "K21", "H21", "S1")
        Seed("结构清单", "结构清单编号,材料编码,材料名称,型号规格,单机量,说明",
             "S1", "F1", "前壳全旧料", "K21(黑)", 1.0, "",
             "S1", "F2", "前壳全新料", "K21(黑)", 1.0, "",
             "S1", "P1", "排键", "PJ-1", 1.0, "",
             "S1", "P2", "排键", "PJ-2", 1.0, "",
             "S1", "G1", "高压环", "HV", 1.0, "",
             "S1", "B1", "纸箱", "双包", 1.0, "双包箱",
             "S1", "L1", "螺钉", "M3", 4.0, "")
        Ribbon("清单生成")
        Control("清单生成", "日期").Value = #3/2/2026#
        Control("清单生成", "制单人").Value = "李工"
        Control("清单生成", "订单号").Value = "D002"
        Click("清单生成", "创建后工序清单")
        Assert.That(Control("后工序清单生成器", "清单编号").Value, [Is].EqualTo("WP-KG-HGQ-00001"))
        Assert.That(Control("清单生成", "创建后工序清单").Enabled, [Is].False)
        ' Choosing a key model before any case model gives no message.
        Choose("后工序清单生成器", "排键型号", "")
        Assert.That(Messages, [Is].Empty)
        Choose("后工序清单生成器", "机型", "K21")
        ' Once K21 is chosen, the key box offers the 型号规格 values of S1's key rows, and the back
        ' case box offers the mapped back case model.
        Assert.That(Control("后工序清单生成器", "排键型号").ComboList, [Is].EqualTo("PJ-1|PJ-2"))
        Assert.That(Control("后工序清单生成器", "后壳型号").ComboList, [Is].EqualTo("H21"))
        Choose("后工序清单生成器", "排键型号", "PJ-2")
        ' Choosing a key model while the description is empty gives the incomplete-information
        ' message.
        Assert.That(Messages, [Is].EqualTo({"请先输入完整清单信息"}))
        Control("后工序清单生成器", "机型描述").Value = "21寸"
        Click("后工序清单生成器", "生成")
        ' No answer is queued, so the confirmation is answered OK, and nothing is stored.
        Assert.That(Messages.Last(), [Is].EqualTo("确认选项没有遗漏?"))
        Assert.That(Foxtable.Store.Table("客户后工序清单").Rows.Count, [Is].EqualTo(0))

        Choose("后工序清单生成器", "前壳用料", "前壳全旧料")
        Control("后工序清单生成器", "前壳型号").Value = "K21"
        Control("后工序清单生成器", "前壳喷漆").Value = "黑"
        Choose("后工序清单生成器", "有无高压环", "无")
        Control("后工序清单生成器", "复选遥控器").Checked = True
        Answers.Enqueue(DialogResult.Yes)
        Click("后工序清单生成器", "生成")
        Dim stored = Foxtable.Store.Table("客户后工序清单").Select("", "[材料编码]")
        ' Sorted by code: the old-material front case F1, key PJ-2's P2, the screws L1 with
        ' quantity 4, and a 2.K. row that appears once the remote box is ticked. With no
        ' high-voltage ring chosen, G1 is absent, and the double-pack box B1 is not included.
        Assert.That(stored.Select(Function(r) $"{r("清单编号")} {r("材料编码")} {r("单机量")}"),
            [Is].EqualTo({"WP-KG-HGQ-00001 2.K. 1", "WP-KG-HGQ-00001 F1 1", "WP-KG-HGQ-00001 L1 4", "WP-KG-HGQ-00001 P2 1"}))
        Assert.That(Forms("后工序清单查询修改").Opened, [Is].True)
        ' The case model is written to the current 清单列表 row.
        Assert.That(Tables("清单列表").Current("机壳型号"), [Is].EqualTo("K21"))
    End Sub
End Class
