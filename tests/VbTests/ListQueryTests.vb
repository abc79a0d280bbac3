''' <summary>
''' Tests the list window and the front and back list forms it opens: querying, editing, saving, and
''' setting or releasing control. Kind maps the front or back case to its form, its 清单列表 column
''' prefix, its row table, its window button and its description control and column, so that most
''' tests loop over both. OpenList seeds list L1 made by 张三 beside a row of L2, opens L1, and clears
''' Messages so that assertions see only the clicks that follow. Rights are decided by User.Name and
''' User.Group.
''' </summary>
Public Class ListQueryTests
    Private Const Win = "清单列表显示窗口", FrontForm = "清单查询修改", BackForm = "后工序清单查询修改"

    ''' <summary>The form, its list prefix and stored table, for the front (False) or back (True) list.</summary>
    Private Function Kind(back As Boolean) As (Form As String, P As String, Rows As String, Button As String, Desc As String, DescCol As String)
        ' The front description control is 功能描述, but its 清单列表 column is 机芯功能描述; the back list uses
        ' 机型描述 for both.
        Return If(back, (BackForm, "后工序", "客户后工序清单", "后工序清单", "机型描述", "机型描述"),
                        (FrontForm, "前工序", "客户清单", "前工序清单", "功能描述", "机芯功能描述"))
    End Function

    ''' <summary>Stores list L1 of order D001 by 张三 (when controlled, reviewed by 王五), locked as closing leaves
    ''' it, with one row and a row of list L2, and opens it from the list window.</summary>
    Private Sub OpenList(name As String, group As String, back As Boolean, Optional controlled As Boolean = False)
        Open(name, group)
        Dim k = Kind(back), reviewer = If(controlled, "王五", Nothing)
        ' The reviewer and approver are set only for a controlled list, and _Locked True matches
        ' the state closing leaves.
        Seed("清单列表", $"日期,订单号,制单人,{k.P}清单编号,{k.P}是否受控,{k.P}审核人,{k.P}批准人,_Locked",
             #1/1/2024#, "D001", "张三", "L1", controlled, reviewer, reviewer, True)
        Seed(k.Rows, "清单编号,材料编码", "L1", "A01", "L2", "Z09")
        Ribbon(Win)
        Click(Win, "查询")
        Click(Win, k.Button)
        Messages.Clear()
    End Sub

    <Test>
    Public Sub ListMadeByListCreationIsFoundEditedAndControlled()
        Open("李工", "技术部_工程师")
        Seed("基础清单", "型号,材料编码,单机量,功能", "M1", "A01", 2.0, "总清单", "M1", "A02", 1.0, "总清单")
        Ribbon("清单生成")
        Control("清单生成", "日期").Value = #3/2/2026#
        Control("清单生成", "制单人").Value = "李工"
        Control("清单生成", "订单号").Value = "D001"
        Click("清单生成", "创建前工序清单")
        Choose("客户清单生成器", "型号", "M1")
        Control("客户清单生成器", "功能描述").Value = "机芯"
        Click("客户清单生成器", "生成")
        Forms(FrontForm).Close()
        Answers.Enqueue(DialogResult.Yes)
        Click("清单生成", "完成")

        Ribbon(Win)
        Control(Win, "订单号").Value = "D0"
        Click(Win, "查询")
        ' The query matches 订单号 by its start, so D0 finds D001.
        Assert.That(Shown("清单列表", "前工序清单编号"), [Is].EqualTo({"WP-KG-JGQ-00001"}))
        Click(Win, "前工序清单")
        Assert.That(Shown(FrontForm & "_Table1", "材料编码"), [Is].EqualTo({"A01", "A02"}))
        Dim grid = Control(FrontForm, "Table1")
        TypeCell(grid, 1, "单机量", "3")
        Click(FrontForm, "保存")
        ' Only the edited cell is saved, so A02 becomes 3.
        Assert.That(Stored("客户清单", "材料编码,单机量"), [Is].EqualTo({"A01,2", "A02,3"}))
        ' Row 2 is the blank line under the last row, so typing there adds a part.
        TypeCell(grid, 2, "材料编码", "B01")
        Forms(FrontForm).Close()
        ' Closing saves the new row, stamping it with the list number and the function 总清单; its
        ' quantity stays empty.
        Assert.That(Stored("客户清单", "清单编号,材料编码,单机量,功能"), [Is].EqualTo(
            {"WP-KG-JGQ-00001,A01,2,总清单", "WP-KG-JGQ-00001,A02,3,总清单", "WP-KG-JGQ-00001,B01,,总清单"}))
        ' The list is not controlled yet, and closing leaves its row locked.
        Assert.That(Stored("清单列表", "前工序是否受控,_Locked"), [Is].EqualTo({",True"}))

        User.Name = "王工"
        ' The group from Open is kept, so this is another engineer, not the maker 李工, and may
        ' control the list, becoming both reviewer and approver.
        Restart()
        Messages.Clear()
        Ribbon(Win)
        Click(Win, "查询")
        Click(Win, "前工序清单")
        Click(FrontForm, "受控")
        Assert.That(Messages, [Is].Empty)
        Assert.That(Stored("清单列表", "前工序是否受控,前工序审核人,前工序批准人,_Locked"), [Is].EqualTo({"True,王工,王工,True"}))
    End Sub

    <Test>
    Public Sub ListWindowOpensEmptyAndEachRadioEnablesOnlyItsBox()
        Open("李四")
        Seed("清单列表", "日期,订单号", #1/1/2024#, "D001")
        Ribbon(Win)
        ' The grid stays empty until 查询 is clicked.
        Assert.That(Tables("清单列表").Rows, [Is].Empty)
        Assert.That(Control(Win, "单选订单号").Checked, [Is].True)
        Dim boxes = {"计划单号", "前工序清单编号", "后工序清单编号", "技术文件更改单号", "订单号"}
        Dim state = Function() boxes.Select(Function(b) $"{b}:{Control(Win, b).Enabled}:{Control(Win, b).Value}")
        ' At first only 订单号 is enabled, and every box is empty.
        Assert.That(state(), [Is].EqualTo(boxes.Select(Function(b) $"{b}:{b = "订单号"}:")))
        For Each chosen In boxes
            For Each b In boxes : Control(Win, b).Value = "x" : Next
            Control(Win, "单选" & chosen).Checked = True
            ' Checking a radio enables only its own box and keeps its text, while every other box
            ' is cleared and disabled.
            Assert.That(state(), [Is].EqualTo(boxes.Select(Function(b) If(b = chosen, $"{b}:True:x", $"{b}:False:"))))
        Next
    End Sub

    <Test>
    Public Sub QueryLoadsRowsInTheDateRangeWhoseChosenNumberStartsWithTheText()
        Open("李四")
        Seed("清单列表", "日期,订单号,计划单号,前工序清单编号,后工序清单编号,技术文件更改单号",
             #1/5/2024#, "D001", "P001", "F001", "B001", "C001",
             #2/10/2024#, "D002", "P002", "F002", "B002", "C002",
             #3/1/2024#, "E001", "Q001", "G001", "H001", "K001")
        Ribbon(Win)
        Dim query = Function()
                        Click(Win, "查询")
                        Return Shown("清单列表", "订单号")
                    End Function
        ' With no filter all three rows load; EquivalentTo ignores row order.
        Assert.That(query(), [Is].EquivalentTo({"D001", "D002", "E001"}))
        Control(Win, "订单号").Value = "D"
        ' Order numbers match by prefix, so D leaves out E001.
        Assert.That(query(), [Is].EquivalentTo({"D001", "D002"}))
        Control(Win, "起始日期").Value = #2/1/2024#
        ' The start date excludes D001, which is dated before it.
        Assert.That(query(), [Is].EqualTo({"D002"}))
        Control(Win, "订单号").Value = Nothing
        Control(Win, "终止日期").Value = #2/10/2024#
        ' The end date is inclusive: D002 falls on it and E001 after it.
        Assert.That(query(), [Is].EqualTo({"D002"}))
        Control(Win, "起始日期").Value = Nothing
        ' With only the end date set, D001 and D002 remain.
        Assert.That(query(), [Is].EquivalentTo({"D001", "D002"}))
        Control(Win, "终止日期").Value = Nothing
        For Each w In {"计划单号|P", "前工序清单编号|F", "后工序清单编号|B", "技术文件更改单号|C"}
            Dim box = w.Split("|"c)(0)
            Control(Win, "单选" & box).Checked = True
            Control(Win, box).Value = w.Split("|"c)(1)
            ' Each other number box filters by prefix once its radio is checked, and Z matches
            ' nothing.
            Assert.That(query(), [Is].EquivalentTo({"D001", "D002"}), box)
            Control(Win, box).Value = "Z"
            Assert.That(query(), [Is].Empty, box)
        Next
    End Sub

    <Test>
    Public Sub ButtonsOpenTheCurrentRowsListsOrSayThereIsNone()
        Open("李四")
        Seed("清单列表", "日期,订单号,前工序清单编号,后工序清单编号,技术文件更改单号",
             #1/1/2024#, "D001", Nothing, Nothing, Nothing, #1/2/2024#, "D002", "F1", "B1", "C1")
        Seed("客户清单", "清单编号,材料编码", "F1", "A01")
        Seed("客户后工序清单", "清单编号,材料编码", "B1", "S01")
        Seed("技术文件更改单列表", "技术文件更改单号", "C1")
        Ribbon(Win)
        Click(Win, "查询")
        Dim buttons = {"前工序清单", "后工序清单", "技术文件更改单"}, windows = {FrontForm, BackForm, "技术文件更改单查询窗口"}
        Assert.That(Tables("清单列表").Current("订单号"), [Is].EqualTo("D001"))
        For Each b In buttons : Click(Win, b) : Next
        ' The first row, D001, has no lists, so each button shows its own message and opens
        ' nothing.
        Assert.That(Messages, [Is].EqualTo({"此订单无前工序清单", "此订单无后工序清单", "此订单未使用技术文件更改单"}))
        Assert.That(windows.Select(Function(f) Forms(f).Opened), [Is].All.False)
        Dim g = CType(Control(Win, "清单列表").BaseControl, DataGridView)
        g.CurrentCell = g.Rows(1).Cells("订单号")
        For Each b In buttons : Click(Win, b) : Next
        Assert.That(Messages.Count, [Is].EqualTo(3))
        ' On D002 each button opens its window on that row's number without a new message, and
        ' each form shows only that list's rows.
        Assert.That({Control(FrontForm, "清单编号").Value, Control(BackForm, "清单编号").Value, Control(windows(2), "单号").Value}, [Is].EqualTo({"F1", "B1", "C1"}))
        Assert.That({Shown(FrontForm & "_Table1", "材料编码"), Shown(BackForm & "_Table1", "材料编码")}, [Is].EqualTo({({"A01"}), ({"S01"})}))
    End Sub

    <Test>
    Public Sub ListGridIsEditableForEngineersAndNamedAccountsAndLockedOnLeave()
        ' Engineers, and 开发者 or 管理员 with no group, may edit, but 李四 of 财务部 may not. Each pass
        ' opens a fresh data file.
        For Each w In {"张三|技术部_工程师", "开发者|", "管理员|", "李四|财务部"}
            Open(w.Split("|"c)(0), w.Split("|"c)(1))
            Dim editable = w <> "李四|财务部"
            Seed("清单列表", "日期,订单号,_Locked", #1/1/2024#, "D001", True)
            Ribbon(Win)
            Click(Win, "查询")
            Dim grid = Control(Win, "清单列表")
            Raise(grid.BaseControl, "OnEnter", EventArgs.Empty)
            Assert.That(CType(grid.BaseControl, DataGridView).ReadOnly, [Is].EqualTo(Not editable), w)
            ' Entering the grid clears ReadOnly and unlocks the current row only for someone
            ' allowed to edit.
            Assert.That(Tables("清单列表").Current.Locked, [Is].EqualTo(Not editable), w)
            If editable Then TypeCell(grid, 0, "计划单号", "P9")
            Raise(grid.BaseControl, "OnLeave", EventArgs.Empty)
            ' Leaving the grid relocks the row for every user, and any 计划单号 an editor typed is
            ' kept.
            Assert.That(Tables("清单列表").Current.Locked, [Is].True)
            Assert.That(Tables("清单列表").Current("计划单号"), [Is].EqualTo(If(editable, "P9", Nothing)))
        Next
    End Sub

    <Test>
    Public Sub OpeningShowsTheListEditableOnlyWhileNotControlledAndClosingStampsNewRowsAndLocks()
        For Each back In {False, True}
            For Each controlled In {False, True}
                Dim k = Kind(back)
                ' 李四 is neither the maker nor in any group, yet can still open and edit an
                ' uncontrolled list.
                OpenList("李四", "", back, controlled)
                Assert.That(Shown(k.Form & "_Table1", "材料编码"), [Is].EqualTo({"A01"}))
                ' Only L1's row is shown. The list number column is hidden, and on the front form
                ' 功能 is hidden too.
                Assert.That(Tables(k.Form & "_Table1").Cols.Where(Function(c) Not c.Visible).Select(Function(c) c.Name),
                            [Is].EquivalentTo(If(back, {"清单编号"}, {"清单编号", "功能"})))
                Assert.That(Tables(k.Form & "_Table1").AllowEdit, [Is].EqualTo(Not controlled))
                Assert.That(Control(k.Form, "受控标志").Visible, [Is].EqualTo(controlled))
                ' Opening an uncontrolled list unlocks its 清单列表 row, while a controlled one stays
                ' locked and read-only with its 受控标志 shown.
                Assert.That(Tables("清单列表").Current.Locked, [Is].EqualTo(controlled))
                If Not controlled Then
                    Dim grid = Control(k.Form, "Table1")
                    ' Typed on the blank line below the last row; then the first row's code is emptied.
                    UserTypes(grid, 1, "材料编码", "type C03", "key Return")
                    UserTypes(grid, 2, "材料名称", "type none", "key Return")
                    UserTypes(grid, 0, "材料编码", "key F2 ctrl+a BackSpace Return")
                    ' Four rows remain: A01 with its code emptied, C03, the name-only row typed on
                    ' the new blank line, and the blank line itself.
                    Assert.That(Shown(k.Form & "_Table1", "材料名称"), [Is].EqualTo({"", "", "none", ""}))
                End If
                Control(k.Form, k.Desc).Value = "改"
                Forms(k.Form).Close()
                ' On close, the emptied A01 row and the row with no code are dropped, and C03 is
                ' stored under L1 after L2. A controlled list is stored unchanged.
                Assert.That(Stored(k.Rows, "清单编号,材料编码"), [Is].EqualTo(If(controlled, {"L1,A01", "L2,Z09"}, {"L2,Z09", "L1,C03"})))
                ' Only the new front row is stamped 总清单.
                If Not back Then Assert.That(Stored("客户清单", "功能"), [Is].EqualTo(If(controlled, {"", ""}, {"", "总清单"})))
                ' The description is saved only when the list is not controlled, and the row ends
                ' locked either way.
                Assert.That(Stored("清单列表", k.DescCol & ",_Locked"), [Is].EqualTo({If(controlled, ",True", "改,True")}))
            Next
        Next
    End Sub

    <Test>
    Public Sub ControlIsForOthersThanTheMakerInTheEngineersOrNamedAccounts()
        For Each back In {False, True}
            Dim k = Kind(back)
            ' The maker is refused even as an engineer, and a 财务部 user has no right at all.
            ' Nothing is stored, and editing stays allowed.
            For Each refused In {"张三|技术部_工程师|制单人不能将清单受控!", "李四|财务部|你没有权限将清单受控!"}
                Dim w = refused.Split("|"c)
                OpenList(w(0), w(1), back)
                Click(k.Form, "受控")
                Assert.That(Messages, [Is].EqualTo({w(2)}))
                Assert.That(Stored("清单列表", $"{k.P}是否受控,{k.P}审核人"), [Is].EqualTo({"False,"}))
                Assert.That(Tables(k.Form & "_Table1").AllowEdit, [Is].True)
            Next
            ' Any engineer who is not the maker, and 开发者 or 管理员 with no group, may control the
            ' list.
            For Each name In {"李四|技术部_工程师", "开发者|", "管理员|"}
                Dim w = name.Split("|"c)
                OpenList(w(0), w(1), back)
                Dim grid = Control(k.Form, "Table1")
                TypeCell(grid, 1, "材料编码", "C03")
                TypeCell(grid, 2, "材料名称", "无编码")
                Click(k.Form, "受控")
                Assert.That(Messages, [Is].Empty)
                Assert.That(Stored("清单列表", $"{k.P}是否受控,{k.P}审核人,{k.P}批准人,_Locked"), [Is].EqualTo({$"True,{w(0)},{w(0)},True"}))
                ' Control stores the grid's edits too: the code-less 无编码 row is dropped and C03 is
                ' stored under L1.
                Assert.That(Stored(k.Rows, "清单编号,材料编码"), [Is].EqualTo({"L1,A01", "L2,Z09", "L1,C03"}))
                If Not back Then Assert.That(Stored("客户清单", "功能"), [Is].EqualTo({"", "", "总清单"}))
                Assert.That(Tables(k.Form & "_Table1").AllowEdit, [Is].False)
                ' A controlled list shows its flag and disables the description box.
                Assert.That({Control(k.Form, "受控标志").Visible, Control(k.Form, k.Desc).Enabled}, [Is].EqualTo({True, False}))
            Next
        Next
    End Sub

    <Test>
    Public Sub ReleaseIsForTheReviewerDevelopersAndAdministrators()
        For Each back In {False, True}
            Dim k = Kind(back), columns = $"{k.P}是否受控,{k.P}审核人,{k.P}批准人,_Locked"
            OpenList("李四", "技术部_工程师", back, True)
            Click(k.Form, "取消受控")
            Assert.That(Messages, [Is].EqualTo({"你无权取消清单受控!"}))
            ' An engineer who is not the reviewer 王五 is refused, and the row stays as seeded.
            Assert.That(Stored("清单列表", columns), [Is].EqualTo({"True,王五,王五,True"}))
            For Each name In {"王五", "开发者", "管理员"}
                ' The reviewer, 开发者 and 管理员 may release the list whatever their group, here 财务部.
                OpenList(name, "财务部", back, True)
                Click(k.Form, "取消受控")
                Assert.That(Messages, [Is].Empty)
                ' Releasing clears the flag, the reviewer and the approver, and unlocks the row.
                Assert.That(Stored("清单列表", columns), [Is].EqualTo({"False,,,False"}))
                Assert.That(Tables(k.Form & "_Table1").AllowEdit, [Is].True)
                Assert.That({Control(k.Form, "受控标志").Visible, Control(k.Form, k.Desc).Enabled}, [Is].EqualTo({False, True}))
            Next
        Next
    End Sub

    <Test>
    Public Sub SaveIsForTheMakerDevelopersAndAdministrators()
        For Each back In {False, True}
            Dim k = Kind(back)
            ' All four users are engineers, but only the maker 张三, 开发者 and 管理员 may save; 李四 is
            ' refused.
            For Each name In {"李四", "张三", "开发者", "管理员"}
                OpenList(name, "技术部_工程师", back)
                TypeCell(Control(k.Form, "Table1"), 0, "单机量", "3")
                Control(k.Form, k.Desc).Value = "改"
                Click(k.Form, "保存")
                Dim saved = name <> "李四"
                Assert.That(Messages, [Is].EqualTo(If(saved, New String() {}, {"只有制单人才能保存!"})))
                ' A refused save leaves A01's quantity empty, and L2's row is never changed.
                Assert.That(Stored(k.Rows, "材料编码,单机量"), [Is].EqualTo({If(saved, "A01,3", "A01,"), "Z09,"}))
                ' The back form's 保存 stores the list row too.
                Assert.That(Stored("清单列表", k.DescCol), [Is].EqualTo({If(saved AndAlso back, "改", "")}))
            Next
        Next
    End Sub
End Class
