''' <summary>
''' Checks what the list, change order, issue and cost windows print and export. PreviewAndPrint
''' captures the text of the preview window and of the printed file, and Doc builds their expected
''' form by appending a footer. Export captures the path the export writes to the console, and Sheet
''' reads that workbook back cell by cell. Printouts show chosen columns with a running 序号 and
''' header lines, while exports carry every column of the detail table.
''' </summary>
Public Class PrintExportTests
    ''' <summary>
    ''' This line appears in the printouts of the controlled rows below and not in those of the
    ''' uncontrolled ones.
    ''' </summary>
    Private Const Stamp = "[image 受控标志2.JPG]"
    Private ReadOnly Day As New Date(2024, 1, 5), Day2 As New Date(2024, 2, 3)

    ''' <summary>Clicks 预览 and 打印: the text of the one preview window it opened, and of the one printout file.</summary>
    Private Function PreviewAndPrint(form As String) As String()
        Click(form, "预览")
        Click(form, "打印")
        ' Single fails unless exactly one preview window is open, and likewise below unless
        ' exactly one file is in the output folder.
        Dim window = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "打印预览")
        Dim file = IO.Directory.GetFiles(Foxtable.Project.Settings("output")).Single()
        Dim texts = {window.Controls(0).Text, IO.File.ReadAllText(file)}
        ' Closing the window and deleting the file restore that state, so the next call again
        ' finds exactly one of each.
        window.Close()
        IO.File.Delete(file)
        Return texts
    End Function

    ''' <summary>A printout as the stand-in renders it: its lines (Nothing left out), then the footer with today's date and page 1 of 1.</summary>
    Private Function Doc(code As String, ParamArray lines As String()) As String
        ' Only Nothing is dropped. An empty string still adds a blank line, which the back list
        ' and the change order use for a missing requirement.
        Return String.Join(Environment.NewLine, lines.Where(Function(l) l IsNot Nothing).Concat({"打印时间:" & Date.Today & " | " & code & "          第1页,共1页"}))
    End Function

    ''' <summary>The rows of the first sheet of an export in c:\reports, cells joined by " | ".</summary>
    Private Function Sheet(file As String) As String()
        Using s = IO.File.OpenRead("c:\reports\" & file)
            Dim sh = New NPOI.HSSF.UserModel.HSSFWorkbook(s).GetSheetAt(0)
            ' LastRowNum is the last row index, hence the + 1, while LastCellNum is already one
            ' past the last cell. GetCell gives Nothing for an absent cell, and Convert.ToString
            ' turns Nothing into an empty string, so gaps come out as empty fields.
            Return Enumerable.Range(0, sh.LastRowNum + 1).Select(Function(r) String.Join(" | ",
                Enumerable.Range(0, sh.GetRow(r).LastCellNum).Select(Function(c) Convert.ToString(sh.GetRow(r).GetCell(c))))).ToArray()
        End Using
    End Function

    ''' <summary>Clicks 导出; gives what it wrote to the output (the path, with no program here to open it).</summary>
    Private Function Export(form As String) As String
        Dim out = Console.Out, written As New IO.StringWriter
        ' The Finally block restores the original writer even if the click throws, so later output
        ' still reaches the console.
        Console.SetOut(written)
        Try
            Click(form, "导出")
        Finally
            Console.SetOut(out)
        End Try
        Return written.ToString().Trim()
    End Function

    ''' <summary>Two rows of order lists on front list F1 and back list B1, the first controlled and signed, the second
    ''' not; opens the list window on them.</summary>
    Private Sub OpenLists()
        Open("开发者")
        ' Row 0 is controlled and signed; row 1 is neither. Both point at front list F1 and back
        ' list B1, so the item tables are the same for either row.
        Seed("清单列表", "日期,订单号,前工序清单编号,机芯型号,制单人,前工序审核人,前工序批准人,机芯功能描述,前工序是否受控,后工序清单编号,机壳型号,后工序审核人,后工序批准人,机型描述,后工序技术要求,后工序是否受控",
             Day, "O1", "F1", "M1", "张三", "王五", "赵六", "带YUV", True, "B1", "K1", "王五", "赵六", "21寸", "加固", True,
             Day2, "O2", "F1", "M2", "李四", Nothing, Nothing, "单声道", False, "B1", "K2", Nothing, Nothing, "14寸", Nothing, False)
        Seed("客户清单", "清单编号,材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注",
             "F1", "A01", "电阻", "1K", 2, "R1 R2", "插件", "总清单", "备1", "F1", "A02", "电容", Nothing, 1.5, Nothing, "贴片", "带YUV", Nothing)
        Seed("客户后工序清单", "清单编号,材料编码,材料名称,型号规格,单机量,说明,备注", "B1", "K01", "前壳", "21A", 1, "白", "备2", "B1", "K02", "螺钉", Nothing, 4, Nothing, Nothing)
        Ribbon("清单列表显示窗口")
        Click("清单列表显示窗口", "查询")
    End Sub

    Private Sub OpenList(row As Integer, button As String)
        Tables("清单列表").Position = row
        Click("清单列表显示窗口", button)
    End Sub

    <Test>
    Public Sub FrontListPrintsHeaderStampAndShownColumnsAndExportsEveryColumn()
        OpenLists()
        Const F = "清单查询修改"
        ' The printed table leaves out 清单编号 and 功能, and 序号 counts the rows. A missing spec or
        ' position prints as an empty cell, and 1.5 keeps its fraction.
        Dim table = {"序号 | 材料编码 | 材料名称 | 型号规格 | 单机量 | 装入位号 | 分工 | 备注", "1 | A01 | 电阻 | 1K | 2 | R1 R2 | 插件 | 备1", "2 | A02 | 电容 |  | 1.5 |  | 贴片 | "}
        OpenList(0, "前工序清单")
        Dim body = {"示范工业集团", "前工序工艺清单", "日期: " & Day & " 清单编号: F1", "型号: M1 制单人: 张三", "审核人: 王五 批准人: 赵六", "功能描述: 带YUV", Stamp}.Concat(table).ToArray()
        ' Preview and printout carry the same body and differ only in the footer code.
        Assert.That(PreviewAndPrint(F), [Is].EqualTo({Doc("JH-QR-KG-014A", body), Doc("SF-QR-KG-014A", body)}))
        ' GetFullPath normalises the forward slashes into the path form the export writes.
        Assert.That(Export(F), [Is].EqualTo(IO.Path.GetFullPath("c:/reports/前工序.xls")))
        Assert.That(Sheet("前工序.xls"), [Is].EqualTo({"清单编号 | 材料编码 | 材料名称 | 型号规格 | 单机量 | 装入位号 | 分工 | 功能 | 备注",
            "F1 | A01 | 电阻 | 1K | 2 | R1 R2 | 插件 | 总清单 | 备1", "F1 | A02 | 电容 |  | 1.5 |  | 贴片 | 带YUV | "}))
        Forms(F).Close()

        OpenList(1, "前工序清单")
        ' For the uncontrolled row, the signer fields are empty, there is no Stamp line, and the
        ' table is unchanged.
        body = {"示范工业集团", "前工序工艺清单", "日期: " & Day2 & " 清单编号: F1", "型号: M2 制单人: 李四", "审核人:  批准人: ", "功能描述: 单声道"}.Concat(table).ToArray()
        Assert.That(PreviewAndPrint(F), [Is].EqualTo({Doc("JH-QR-KG-014A", body), Doc("SF-QR-KG-014A", body)}))
    End Sub

    <Test>
    Public Sub BackListPrintsHeaderStampShownColumnsAndRequirementsAndExportsEveryColumn()
        OpenLists()
        Const F = "后工序清单查询修改"
        Dim table = {"序号 | 材料编码 | 材料名称 | 型号规格 | 单机量 | 说明 | 备注", "1 | K01 | 前壳 | 21A | 1 | 白 | 备2", "2 | K02 | 螺钉 |  | 4 |  | "}
        OpenList(0, "后工序清单")
        Dim body = {"日期: " & Day & " 清单编号: B1", "机型: K1 制单人: 张三", "审核人: 王五 批准人: 赵六", "机型描述: 21寸", Stamp}.Concat(table).Concat({"加固"}).ToArray()
        ' Preview and printout differ in the company header line and the footer code, while the
        ' body, ending with the requirement text, is shared.
        Assert.That(PreviewAndPrint(F), [Is].EqualTo({Doc("ZALRERIX-QR-KG-015A", {"示例工业股份公司", "后工序工艺清单"}.Concat(body).ToArray()),
                                                       Doc("XH-QR-KG-015A", {"星河精密制造厂", "后工序工艺清单"}.Concat(body).ToArray())}))
        Export(F)
        Assert.That(Sheet("后工序.xls"), [Is].EqualTo({"清单编号 | 材料编码 | 材料名称 | 型号规格 | 单机量 | 说明 | 备注",
            "B1 | K01 | 前壳 | 21A | 1 | 白 | 备2", "B1 | K02 | 螺钉 |  | 4 |  | "}))
        Forms(F).Close()

        OpenList(1, "后工序清单")
        ' With no requirement, the last body line is empty rather than missing.
        body = {"日期: " & Day2 & " 清单编号: B1", "机型: K2 制单人: 李四", "审核人:  批准人: ", "机型描述: 14寸"}.Concat(table).Concat({""}).ToArray()
        Assert.That(PreviewAndPrint(F), [Is].EqualTo({Doc("ZALRERIX-QR-KG-015A", {"示例工业股份公司", "后工序工艺清单"}.Concat(body).ToArray()),
                                                       Doc("XH-QR-KG-015A", {"星河精密制造厂", "后工序工艺清单"}.Concat(body).ToArray())}))
    End Sub

    <Test>
    Public Sub ChangeOrderPrintsHeaderStampShownColumnsAndRequirementsAndExportsEveryColumn()
        Open("开发者")
        Seed("技术文件更改单列表", "技术文件更改单号,日期,制单人,审核人,批准人,是否受控,技术要求,_Locked",
             "WP-KG-QG-00001", Day, "张三", "王五", "赵六", True, "加固", True, "WP-KG-QG-00002", Day2, "李四", Nothing, Nothing, False, Nothing, True)
        Seed("技术文件更改", "更改单号,功能,材料编码,材料名称,型号规格,单机量,装入位号,分工", "WP-KG-QG-00001", "配管参数/客户要求", "A01", "电阻", "1K", 2, "R1", "插件",
             "WP-KG-QG-00001", "配管参数/客户要求", "A02", Nothing, Nothing, -1, Nothing, "贴片", "WP-KG-QG-00002", "配管参数/客户要求", "Z09", "线", "1m", 1, "W1", "焊接")
        ' Each list row points at one change order: row 0 opens the first order and row 1 the
        ' second.
        Seed("清单列表", "日期,技术文件更改单号", Day, "WP-KG-QG-00001", Day, "WP-KG-QG-00002")
        Ribbon("清单列表显示窗口")
        Click("清单列表显示窗口", "查询")
        Const F = "技术文件更改单查询窗口"
        Dim head = {"序号 | 材料编码 | 材料名称 | 型号规格 | 单机量 | 装入位号 | 分工"}
        OpenList(0, "技术文件更改单")
        ' Only the first order's two detail rows print, since Z09 belongs to the second order.
        ' A02's missing name and spec print empty, and its -1 quantity prints as is.
        Dim body = {"日期: " & Day & " 单号: WP-KG-QG-00001", "制单人: 张三 审核人: 王五", "批准人: 赵六", "更改明细:", Stamp}.Concat(head).
            Concat({"1 | A01 | 电阻 | 1K | 2 | R1 | 插件", "2 | A02 |  |  | -1 |  | 贴片", "技术要求:", "加固"}).ToArray()
        ' Both printouts share the footer code and differ only in the first header line.
        Assert.That(PreviewAndPrint(F), [Is].EqualTo({Doc("JH-QR-KG-016A", {"示范制造厂", "技术文件更改单"}.Concat(body).ToArray()),
                                                       Doc("JH-QR-KG-016A", {"示范工业集团", "技术文件更改单"}.Concat(body).ToArray())}))
        Export(F)
        Assert.That(Sheet("技术文件更改.xls"), [Is].EqualTo({"更改单号 | 功能 | 材料编码 | 材料名称 | 型号规格 | 单机量 | 装入位号 | 分工",
            "WP-KG-QG-00001 | 配管参数/客户要求 | A01 | 电阻 | 1K | 2 | R1 | 插件", "WP-KG-QG-00001 | 配管参数/客户要求 | A02 |  |  | -1 |  | 贴片"}))
        Forms(F).Close()

        OpenList(1, "技术文件更改单")
        body = {"日期: " & Day2 & " 单号: WP-KG-QG-00002", "制单人: 李四 审核人: ", "批准人: ", "更改明细:"}.Concat(head).Concat({"1 | Z09 | 线 | 1m | 1 | W1 | 焊接", "技术要求:", ""}).ToArray()
        Assert.That(PreviewAndPrint(F), [Is].EqualTo({Doc("JH-QR-KG-016A", {"示范制造厂", "技术文件更改单"}.Concat(body).ToArray()),
                                                       Doc("JH-QR-KG-016A", {"示范工业集团", "技术文件更改单"}.Concat(body).ToArray())}))
    End Sub

    <Test>
    Public Sub IssueListPrintsTheDaysPlanAndItsIssueRows()
        Open("张三")
        Seed("客户清单", "清单编号,材料编码,材料名称,单机量,装入位号,分工", "F1", "A01", "电阻", 2, "R1", "插件", "F1", "A02", "电容", 1, "R2", "贴片")
        ' Only the plan on Day is printed; the Day2 plan for O2 is left out.
        Seed("机芯生产计划表", "生产日期,订单号,前工序清单编号,前工序是否受控,生产数量,_Locked", Day, "O1", "F1", True, 50, True, Day2, "O2", "F1", False, 7, True)
        Const F = "发料清单查询窗口"
        Ribbon(F)
        Control(F, "生产日期").Value = Day
        Click(F, "查询")
        Click(F, "发料表")
        ' Preview and printout are the same text with no footer. Issue quantities: A01 = 2 × 50 =
        ' 100, A02 = 1 × 50 = 50.
        Dim doc = String.Join(Environment.NewLine, {"机芯车间发料表", "生产日期: " & Day, "生产计划:",
            "序号 | 生产日期 | 订单号 | 前工序清单编号 | 前工序是否受控 | 技术文件更改单号 | 生产数量", "1 | " & Day & " | O1 | F1 | True |  | 50",
            "发料清单:", "序号 | 材料编码 | 材料名称 | 型号规格 | 分工 | 发料数量", "1 | A01 | 电阻 |  | 插件 | 100", "2 | A02 | 电容 |  | 贴片 | 50"})
        Assert.That(PreviewAndPrint(F), [Is].EqualTo({doc, doc}))
    End Sub

    <Test>
    Public Sub CostCalculatorsExportEveryRowShownWithTheTotal()
        Open("开发者")
        Seed("清单列表", "日期,订单号,前工序清单编号,前工序是否受控,后工序清单编号,后工序是否受控", Day, "O1", "F1", True, "B1", False)
        Seed("客户清单", "清单编号,材料编码,材料名称,型号规格,单机量", "F1", "A01", "电阻", "1K", 2, "F1", "A02", "电容", Nothing, 3)
        Seed("客户后工序清单", "清单编号,材料编码,单机量", "B1", "A01", 1)
        Seed("物料", "代码,采购单价", "A01", 2.5, "A02", 0.5)
        Ribbon("清单成本计算器")
        Choose("清单成本计算器", "前工序清单编号", "F1")
        Click("清单成本计算器", "计算")
        ' Removing the reports folder first means the export has to create it before Sheet can
        ' read the file.
        If IO.Directory.Exists("c:/reports") Then IO.Directory.Delete("c:/reports", True)
        Export("清单成本计算器")
        ' Each amount is 单机量 × 采购单价 of the matching 物料 代码: 2 × 2.5 = 5 and 3 × 0.5 = 1.5,
        ' totalling 6.5.
        Assert.That(Sheet("清单成本.xls"), [Is].EqualTo({"材料编码 | 材料名称 | 型号规格 | 单机量 | 说明 | 单价 | 金额",
            "A01 | 电阻 | 1K | 2 |  | 2.5 | 5", "A02 | 电容 |  | 3 |  | 0.5 | 1.5", "总计 |  |  |  |  |  | 6.5"}))
        Ribbon("订单成本计算器")
        Choose("订单成本计算器", "订单编号", "O1")
        Click("订单成本计算器", "添加")
        Click("订单成本计算器", "计算")
        Export("订单成本计算器")
        ' The order's amount adds front list F1 (6.5) and back list B1 (1 × 2.5 = 2.5), giving 9.
        ' The total row's first cell is empty.
        Assert.That(Sheet("订单成本.xls"), [Is].EqualTo({"日期 | 订单号 | 前工序清单编号 | 前工序是否受控 | 后工序清单编号 | 后工序是否受控 | 金额",
            Day & " | O1 | F1 | True | B1 | False | 9", " | 总计 |  |  |  |  | 9"}))
    End Sub
End Class
