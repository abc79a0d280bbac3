''' <summary>
''' Tests the change-order forms: a generator window that numbers and saves a new order, a view
''' window showing one order's rows, and a list window that searches stored orders. Each test starts
''' a session as a user in a group, seeds stored tables, drives the forms through ribbon entries,
''' clicks and typed cells, and checks what is stored, shown and put in Messages. OpenOrder is the
''' shared setup that reaches the view window through the list window. The permission tests call it
''' once per user inside a loop and assert on the stored order each time.
''' </summary>
Public Class ChangeOrderTests
    Private Const Gen = "技术文件更改单生成器", View = "技术文件更改单查询窗口", List = "技术文件更改单列表显示窗口"

    ''' <summary>Stores order 00001 by 张三 (when controlled, by reviewer 王五), locked as closing leaves it, with
    ''' one row, a row of order 00002 and a list row naming it; opens it from the list window.</summary>
    Private Sub OpenOrder(name As String, group As String, Optional controlled As Boolean = False)
        Open(name, group)
        Dim reviewer = If(controlled, "王五", Nothing)
        ' Values follow the column list row by row, so six columns and six values make one list
        ' row; when not controlled, reviewer and approver stay Nothing, which the refused cases
        ' later read back as an empty field.
        Seed("技术文件更改单列表", "技术文件更改单号,制单人,是否受控,审核人,批准人,_Locked", "WP-KG-QG-00001", "张三", controlled, reviewer, reviewer, True)
        ' Three columns and six values give two rows, one per order, so the tests can check that
        ' the other order's Z09 row is never shown or changed.
        Seed("技术文件更改", "更改单号,功能,材料编码", "WP-KG-QG-00001", "配管参数/客户要求", "A01", "WP-KG-QG-00002", "配管参数/客户要求", "Z09")
        Seed("清单列表", "日期,技术文件更改单号", #1/1/2024#, "WP-KG-QG-00001")
        Ribbon("清单列表显示窗口")
        Click("清单列表显示窗口", "查询")
        Click("清单列表显示窗口", "技术文件更改单")
        ' Only messages raised after the order is open reach the test's assertions.
        Messages.Clear()
    End Sub

    <Test>
    Public Sub GeneratorNumbersTheOrderSavesStampedRowsAndOpensIt()
        Open("张三", "技术部_工程师")
        Ribbon(Gen)
        Assert.That(Control(Gen, "更改单号").Value, [Is].EqualTo("WP-KG-QG-00001"))
        Assert.That(Stored("技术文件更改单列表", "技术文件更改单号,更改单序号"), [Is].EqualTo({"WP-KG-QG-00001,1"}))
        ' The new order starts with 50 blank rows.
        Assert.That(Shown(Gen & "_Table1", "材料编码"), [Is].EqualTo(Enumerable.Repeat("", 50)))
        ' The two hidden columns are filled by the form, and the stored rows at the save below
        ' come back stamped with the order number and 配管参数/客户要求.
        Assert.That(Tables(Gen & "_Table1").Cols.Where(Function(c) Not c.Visible).Select(Function(c) c.Name), [Is].EqualTo({"更改单号", "功能"}))
        Click(Gen, "检查")
        Assert.That(Messages, [Is].EqualTo({"请输入完整的更改单信息"}))
        Control(Gen, "日期").Value = #3/1/2024#
        Control(Gen, "制单人").Value = "张三"
        Click(Gen, "检查")
        ' The count stays at 1, so the second 检查, made after date and maker are filled in, adds no
        ' message.
        Assert.That(Messages.Count, [Is].EqualTo(1))
        Dim grid = Control(Gen, "Table1")
        TypeCell(grid, 0, "材料编码", "A01") : TypeCell(grid, 0, "单机量", "2")
        ' This row has a name but no material code, and only the two coded rows are stored; B02
        ' has no 单机量, hence its trailing comma.
        TypeCell(grid, 1, "材料名称", "无编码")
        TypeCell(grid, 2, "材料编码", "B02")
        Click(Gen, "保存")
        Assert.That(Stored("技术文件更改", "更改单号,功能,材料编码,单机量"), [Is].EqualTo(
            {"WP-KG-QG-00001,配管参数/客户要求,A01,2", "WP-KG-QG-00001,配管参数/客户要求,B02,"}))
        Assert.That(Stored("技术文件更改单列表", "制单人"), [Is].EqualTo({"张三"}))
        Assert.That(Foxtable.Store.Table("技术文件更改单列表").Rows(0)("日期"), [Is].EqualTo(#3/1/2024#))
        Assert.That(Forms(Gen).Opened, [Is].False)
        ' Saving closes the generator and opens the view window on the order just saved.
        Assert.That(Control(View, "单号").Value, [Is].EqualTo("WP-KG-QG-00001"))
        Assert.That(Shown(View & "_Table1", "材料编码"), [Is].EqualTo({"A01", "B02"}))
        Forms(View).Close()

        ' A second order starts on blank rows only; 取消 deletes it and leaves the first order's rows.
        Ribbon(Gen)
        Assert.That(Control(Gen, "更改单号").Value, [Is].EqualTo("WP-KG-QG-00002"))
        Assert.That(Shown(Gen & "_Table1", "材料编码"), [Is].EqualTo(Enumerable.Repeat("", 50)))
        Click(Gen, "取消")
        Assert.That(Forms(Gen).Opened, [Is].False)
        Assert.That(Stored("技术文件更改单列表", "技术文件更改单号"), [Is].EqualTo({"WP-KG-QG-00001"}))
        Assert.That(Stored("技术文件更改", "材料编码"), [Is].EqualTo({"A01", "B02"}))
        Ribbon(Gen)
        ' After 取消 deletes the second order, the next generator takes 00002 again.
        Assert.That(Control(Gen, "更改单号").Value, [Is].EqualTo("WP-KG-QG-00002"))
    End Sub

    <Test>
    Public Sub ListOpensEmptyAndQueriesByDateRangeAndNumberPrefix()
        Open("李四")
        Seed("技术文件更改单列表", "技术文件更改单号,日期", "WP-KG-QG-00001", #1/5/2024#, "WP-KG-QG-00002", #2/10/2024#,
             "WP-KG-QG-00012", #3/1/2024#, "X-00001", #2/1/2024#)
        Ribbon(List)
        ' Each query clicks 查询 and returns the numbers the list grid then shows.
        Dim query = Function()
                        Click(List, "查询")
                        Return Shown("技术文件更改单列表", "技术文件更改单号")
                    End Function
        Assert.That(Shown("技术文件更改单列表", "技术文件更改单号"), [Is].Empty)
        ' With no filter, all four orders show, including one without the WP prefix.
        Assert.That(query(), [Is].EquivalentTo({"WP-KG-QG-00001", "WP-KG-QG-00002", "WP-KG-QG-00012", "X-00001"}))
        Control(List, "起始日期").Value = #2/1/2024#
        ' The start date is inclusive: 00001 of 1/5 drops out, while X-00001 of 2/1 stays.
        Assert.That(query(), [Is].EquivalentTo({"WP-KG-QG-00002", "WP-KG-QG-00012", "X-00001"}))
        Control(List, "终止日期").Value = #2/10/2024#
        ' The end date is inclusive too: 00012 of 3/1 drops out, while 00002 of 2/10 stays.
        Assert.That(query(), [Is].EquivalentTo({"WP-KG-QG-00002", "X-00001"}))
        Control(List, "技术文件更改单号").Value = "WP-KG-QG-0000"
        ' The prefix WP-KG-QG-0000 matches 00002 but not 00012 or X-00001, leaving one order in
        ' the date range.
        Assert.That(query(), [Is].EqualTo({"WP-KG-QG-00002"}))
        Control(List, "起始日期").Value = Nothing
        ' Without a start date, the end date and the prefix leave 00001 and 00002.
        Assert.That(query(), [Is].EquivalentTo({"WP-KG-QG-00001", "WP-KG-QG-00002"}))
    End Sub

    <Test>
    Public Sub ViewIsEditableUntilControlledAndClosingStampsNewRowsAndLocks()
        OpenOrder("李四", "")
        ' Only the opened order's rows show, so Z09 of order 00002 is absent.
        Assert.That(Shown(View & "_Table1", "材料编码"), [Is].EqualTo({"A01"}))
        Assert.That(Tables(View & "_Table1").AllowEdit, [Is].True)
        Assert.That(Control(View, "受控标志").Visible, [Is].False)
        Dim grid = Control(View, "Table1")
        UserTypes(grid, 1, "材料编码", "type C03", "key Return")
        ' A row with only a name is not stored; the closing check lists C03 as the only new row.
        UserTypes(grid, 2, "材料名称", "type none", "key Return")
        Control(View, "技术要求").Value = "加固"
        Forms(View).Close()
        Assert.That(Stored("技术文件更改", "更改单号,功能,材料编码"), [Is].EqualTo(
            {"WP-KG-QG-00001,配管参数/客户要求,A01", "WP-KG-QG-00002,配管参数/客户要求,Z09", "WP-KG-QG-00001,配管参数/客户要求,C03"}))
        ' Closing stores the edited 技术要求 and locks the order.
        Assert.That(Stored("技术文件更改单列表", "技术要求,_Locked"), [Is].EqualTo({"加固,True"}))

        OpenOrder("李四", "", True)
        Assert.That(Shown(View & "_Table1", "材料编码"), [Is].EqualTo({"A01"}))
        Assert.That(Tables(View & "_Table1").AllowEdit, [Is].False)
        Assert.That(Control(View, "受控标志").Visible, [Is].True)
        Control(View, "技术要求").Value = "加固"
        Forms(View).Close()
        ' On a controlled order, the edit to 技术要求 is not stored, and the order stays controlled
        ' and locked.
        Assert.That(Stored("技术文件更改单列表", "技术要求,是否受控,_Locked"), [Is].EqualTo({",True,True"}))
    End Sub

    <Test>
    Public Sub ControlIsForOthersThanTheCreatorInTheEngineersOrNamedAccounts()
        ' The creator is refused even as an engineer, and a user outside the engineer group is
        ' refused with a different message; either way the order stays uncontrolled with no
        ' reviewer.
        For Each refused In {"张三|技术部_工程师|制单人不能将技术文件更改单受控!", "李四|财务部|你没有权限将技术文件更改单受控!"}
            Dim w = refused.Split("|"c)
            OpenOrder(w(0), w(1))
            Click(View, "受控")
            Assert.That(Messages, [Is].EqualTo({w(2)}))
            Assert.That(Stored("技术文件更改单列表", "是否受控,审核人"), [Is].EqualTo({"False,"}))
        Next
        ' An engineer who did not create the order is granted, as are the 开发者 and 管理员 accounts
        ' with no group.
        For Each granted In {"李四|技术部_工程师", "开发者|", "管理员|"}
            Dim w = granted.Split("|"c)
            OpenOrder(w(0), w(1))
            Dim grid = Control(View, "Table1")
            TypeCell(grid, 1, "材料编码", "C03")
            TypeCell(grid, 2, "材料名称", "无编码")
            Click(View, "受控")
            Assert.That(Messages, [Is].Empty)
            ' The granting user becomes both reviewer and approver.
            Assert.That(Stored("技术文件更改单列表", "是否受控,审核人,批准人,_Locked"), [Is].EqualTo({$"True,{w(0)},{w(0)},True"}))
            ' Rows typed before 受控 are stored and stamped, with the name-only row still left out.
            Assert.That(Stored("技术文件更改", "更改单号,功能,材料编码"), [Is].EqualTo(
                {"WP-KG-QG-00001,配管参数/客户要求,A01", "WP-KG-QG-00002,配管参数/客户要求,Z09", "WP-KG-QG-00001,配管参数/客户要求,C03"}))
            Assert.That(Tables(View & "_Table1").AllowEdit, [Is].False)
            Assert.That(Control(View, "受控标志").Visible, [Is].True)
        Next
    End Sub

    <Test>
    Public Sub ReleaseIsForTheReviewerDevelopersAndAdministrators()
        OpenOrder("李四", "技术部_工程师", True)
        Click(View, "取消受控")
        ' An engineer who is not the reviewer cannot release the order.
        Assert.That(Messages, [Is].EqualTo({"你无权取消技术文件更改单受控!"}))
        Assert.That(Stored("技术文件更改单列表", "是否受控,审核人,批准人,_Locked"), [Is].EqualTo({"True,王五,王五,True"}))
        ' The reviewer and the two named accounts can release even from 财务部.
        For Each name In {"王五", "开发者", "管理员"}
            OpenOrder(name, "财务部", True)
            Click(View, "取消受控")
            Assert.That(Messages, [Is].Empty)
            ' Release clears the reviewer and approver, unlocks the order and makes its rows
            ' editable again.
            Assert.That(Stored("技术文件更改单列表", "是否受控,审核人,批准人,_Locked"), [Is].EqualTo({"False,,,False"}))
            Assert.That(Tables(View & "_Table1").AllowEdit, [Is].True)
            Assert.That(Control(View, "受控标志").Visible, [Is].False)
        Next
    End Sub

    <Test>
    Public Sub SaveIsForTheCreatorDevelopersAndAdministrators()
        For Each name In {"李四", "张三", "开发者", "管理员"}
            OpenOrder(name, "技术部_工程师")
            TypeCell(Control(View, "Table1"), 0, "单机量", "3")
            Control(View, "技术要求").Value = "加固"
            Click(View, "保存")
            Dim saved = name <> "李四"
            Assert.That(Messages, [Is].EqualTo(If(saved, New String() {}, {"只有制单人才能保存!"})))
            ' A refused save leaves 单机量 empty, and the Z09 row of the other order is never
            ' touched.
            Assert.That(Stored("技术文件更改", "材料编码,单机量"), [Is].EqualTo({If(saved, "A01,3", "A01,"), "Z09,"}))
            Assert.That(Stored("技术文件更改单列表", "技术要求"), [Is].EqualTo({If(saved, "加固", "")}))
        Next
        ' The list window opens on an empty list: with no current order, 保存 stores the grid alone and
        ' closing locks nothing.
        Dim errors As New List(Of String)
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception.Message)
        ' Exceptions thrown inside form event handlers go to Application.ThreadException rather
        ' than to the test, so they are collected here and asserted empty below.
        AddHandler Application.ThreadException, onError
        Ribbon(List)
        TypeCell(Control(View, "Table1"), 0, "单机量", "4")
        Click(View, "保存")
        Forms(View).Close()
        RemoveHandler Application.ThreadException, onError
        Assert.That(Messages.Concat(errors), [Is].Empty)
        ' The A01 row's 单机量 becomes 4, replacing the 3 saved in the loop's last pass.
        Assert.That(Stored("技术文件更改", "材料编码,单机量"), [Is].EqualTo({"A01,4", "Z09,"}))
    End Sub
End Class
