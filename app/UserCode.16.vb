' Event handlers for Foxtable forms. They mark the current bill of materials as controlled, switch
' the change-order controls on or off, and check that required fields are filled. They also filter
' the material table from a tree path, correct a production quantity, and build a workshop
' material-issue table. The handlers share no state of their own; each one reads the current rows
' of named tables and form controls, writes values back, and saves. Option Compare Text makes the
' string comparisons with User.Name ignore case.
Option Compare Text

Imports Foxtable
Imports Foxtable.WinForm

Partial Public Module UserCode

    ''' <summary>
    ''' Only a user other than the current list's 制单人 can reach the control steps. Among those
    ''' users, the 技术部_工程师 group, 开发者 and 管理员 fall through to the steps below, because the first
    ''' branch is empty. Everyone else gets the message and leaves.
    ''' </summary>
    Public Sub Click_8227e1ad(ByVal e As Foxtable.ControlEventArgs)
        If User.Name <> Tables("清单列表").Current.Item("制单人") Then                     '受控清单必须要制单人审核过的

            '技术和开发者禁止使用受控按钮，变更清单删除时需要使用
            '管理员因为生成客清会给谁都授权，过滤掉
            If (User.Group = "技术部_工程师" OrElse User.Name = "开发者") Then

            ElseIf User.Name <> "管理员" Then
                '其他错手的人
                MessageBox.Show("你没有权限将清单受控!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' The row is unlocked so the assignments below can be written, and it is locked again
            ' once they are done.
            Tables("清单列表").Current.Locked = False
            Tables("清单列表").Current("前工序是否受控") = True

            ' Detail rows without a 材料编码 are deleted before anything else runs, so they are not
            ' saved.
            DataTables("清单查询修改_Table1").DeleteFor("材料编码 Is null")                 '删除掉空行

            Dim dr As DataRow
            ' Every remaining row without a 清单编号 becomes the 总清单 row and takes the current list's
            ' 前工序清单编号, so each saved row carries a list number.
            For Each dr In DataTables("清单查询修改_Table1").Select("清单编号 Is null")     '最后一行做成总金额
                dr("功能") = "总清单"
                dr("清单编号") = Tables("清单列表").Current("前工序清单编号")
            Next

            ' The current user is recorded as both reviewer and approver.
            Tables("清单列表").Current("前工序审核人") = User.Name
            Tables("清单列表").Current("前工序批准人") = User.Name
            Tables("清单查询修改_Table1").AllowEdit = False
            Tables("清单列表").Current.Locked = True

            e.Form.Controls("受控标志").Visible = True
            e.Form.Controls("功能描述").Enabled = False

            ' The list row is saved first, then the detail table.
            Tables("清单列表").Current.Save()
            DataTables("清单查询修改_Table1").Save()

        Else
            MessageBox.Show("制单人不能将清单受控!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Unchecking hides the change-number controls, disables the two requirement controls, and
    ''' reloads the change-order list and the parameter table with only the rows whose [_Identify]
    ''' is null. Checking only shows and enables the controls and reloads nothing.
    ''' </summary>
    Public Sub CheckedChanged_88d5a2a1(ByVal e As Foxtable.ControlEventArgs) '更改标志

        If e.Form.Controls("CBA99").checked = False Then

            e.Form.Controls("Label2").Visible = False
            e.Form.Controls("更改单号").Visible = False
            e.Form.Controls("配管参数/客户要求").Enabled = False
            e.Form.Controls("技术要求").Enabled = False


            DataTables("技术文件更改单列表").LoadFilter = "[_Identify] is null"      '不含Identify的为有效单号
            DataTables("技术文件更改单列表").Load(True)

            Tables("客户清单生成器_配管参数/客户要求").Fill("Select * From {技术文件更改} where [_Identify] Is null", "技术文件", True)

        Else
            e.Form.Controls("Label2").Visible = True
            e.Form.Controls("更改单号").Visible = True
            e.Form.Controls("配管参数/客户要求").Enabled = True
            e.Form.Controls("技术要求").Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Both branches return. The only effect is the message, shown when any of the three control
    ''' values is Nothing.
    ''' </summary>
    Public Sub MouseDown_88d5a2a1(ByVal e As Foxtable.ControlMouseEventArgs)           '输入清单后打来更改
        Dim 型号 As ComboBox = e.Form.Controls("型号")
        Dim 清单编号 As TextBox = e.Form.Controls("清单编号")
        Dim 功能描述 As TextBox = e.Form.Controls("功能描述")

        If 型号.Value Is Nothing = False AndAlso 清单编号.Value Is Nothing = False AndAlso 功能描述.Value Is Nothing = False Then


            Return

        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
    End Sub

    ''' <summary>
    ''' Empties every row of the temporary cost table.
    ''' </summary>
    Public Sub Click_8a61dfea(ByVal e As Foxtable.ControlEventArgs)        '清除数据           
        DataTables("订单成本计算临时表").DataRows.Clear(True)
    End Sub

    ''' <summary>
    ''' Copies the correction value into the current plan row's 生产数量 while the row is unlocked, then
    ''' saves the whole table.
    ''' </summary>
    Public Sub Click_8b67ca56(ByVal e As Foxtable.ControlEventArgs)
        Tables("机芯生产计划表").Current.Locked = False
        Tables("机芯生产计划表").Current("生产数量") = e.Form.Controls("数量修正值").value
        Tables("机芯生产计划表").Current.Locked = True

        DataTables("机芯生产计划表").Save()
    End Sub

    Public Sub NodeMouseDoubleClick_8d2e1a57(ByVal e As Foxtable.TreeViewEventArgs) '双击过滤物料窗口
        Dim 选中 As String = e.Node.FullPath
        Dim 过滤 As String
        Dim ArrStr() As String
        ' Apostrophes are doubled so they don't end the quoted filter text. The path levels are
        ' split on the backslash.
        ArrStr = 选中.Replace("'", "''").Split("\")
        ' Levels 0 and 1 match by prefix, and level 2 matches the whole name. For example, a
        ' level-1 node with path A\B gives [物料全名] LIKE 'A_B*'. A deeper level leaves 过滤
        ' unassigned.
        Select Case e.Node.Level
            Case Is = 0
                过滤 = "[物料全名] LIKE '" & ArrStr(0) & "*'"

            Case Is = 1
                过滤 = "[物料全名] LIKE '" & ArrStr(0) & "_" & ArrStr(1) & "*'"
            Case Is = 2
                过滤 = "[物料全名] LIKE '" & ArrStr(0) & "_" & ArrStr(1) & "_" & ArrStr(2) & "'"
        End Select

        DataTables("物料").LoadFilter = 过滤
        DataTables("物料").Load(True)

    End Sub

    ''' <summary>
    ''' Same completeness check as the list handlers, applied to date, maker and change number.
    ''' </summary>
    Public Sub Click_9798474a(ByVal e As Foxtable.ControlEventArgs) '输入更改单信息
        Dim 日期 As DateTimePicker = e.Form.Controls("日期")
        Dim 制单人 As ComboBox = e.Form.Controls("制单人")
        Dim 更改单号 As TextBox = e.Form.Controls("更改单号")

        If 日期.Value Is Nothing = False AndAlso 制单人.Value Is Nothing = False AndAlso 更改单号.Value Is Nothing = False Then


            Return

        Else
            MessageBox.Show("请输入完整的更改单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
    End Sub

    Public Sub Click_9a82258a(ByVal e As Foxtable.ControlEventArgs) '发料表生成
        DataTables("机芯车间发料表").DataRows.Clear(True) '清除数据
        ' For each plan row, the customer list rows for its 前工序清单编号 are loaded and appended;
        ' duplicates are kept. The source 清单编号 lands in 前工序清单编号.
        For Each rw In Tables("发料清单查询窗口_Table1").Rows
            DataTables("客户清单").LoadFilter = "[清单编号] = '" & Replace(rw("前工序清单编号") & "", "'", "''") & "'" '创建客清通过前工序清单编号的填充器
            DataTables("客户清单").Load(True)
            Dim fl As New Filler
            fl.SourceTable = DataTables("客户清单")
            fl.SourceCols = "材料编码,材料名称,型号规格,单机量,分工,清单编号"
            fl.DataTable = DataTables("机芯车间发料表")
            fl.DataCols = "材料编码,材料名称,型号规格,单机量,分工,前工序清单编号"
            fl.ExcludeExistValue = False
            fl.Distinct = False
            fl.Fill()
            ' Only the rows just filled for this plan row (no 生产数量 yet) receive its 生产数量.
            Dim drc1 As List(Of DataRow) = DataTables("机芯车间发料表").Select("前工序清单编号 = '" & Replace(rw("前工序清单编号") & "", "'", "''") & "' And 生产数量 Is Null")
            For Each dr1 In drc1
                dr1("生产数量") = rw("生产数量")
                ' The issue quantity is the per-unit amount times the production quantity, for
                ' example 2 × 50 = 100.
                dr1("发料数量") = dr1("单机量") * dr1("生产数量")
            Next
        Next
        ' The loop walks backward so that deleting rows does not shift the rows still to be
        ' visited. Each visited row is marked "AAA", and Find only matches unmarked rows with the
        ' same 材料编码 and 分工. For example, with 100, 30 and 20 at indexes 0 to 2, index 0 ends up
        ' holding 150 and the other two rows are deleted.
        For i = Tables("机芯车间发料表").Rows.Count - 1 To 0 Step -1
            Tables("机芯车间发料表").Rows(i)("装入位号") = "AAA"
            Dim drd = DataTables("机芯车间发料表").Find("装入位号 is null and 材料编码 = '" & Tables("机芯车间发料表").Rows(i)("材料编码") & "' And 分工 = '" & Tables("机芯车间发料表").Rows(i)("分工") & "'", "", 0)
            If drd Is Nothing = False Then
                drd("发料数量") = drd("发料数量") + Tables("机芯车间发料表").Rows(i)("发料数量")
                Tables("机芯车间发料表").Rows(i).Delete()
            End If
        Next
        ' The helper columns are hidden and the rows are grouped by 分工 before saving.
        Tables("机芯车间发料表").Cols("单机量").Visible = False
        Tables("机芯车间发料表").Cols("装入位号").Visible = False
        Tables("机芯车间发料表").Cols("生产数量").Visible = False
        Tables("机芯车间发料表").Cols("前工序清单编号").Visible = False
        Tables("机芯车间发料表").Sort = "分工"
        DataTables("机芯车间发料表").Save()
    End Sub

    ''' <summary>
    ''' Same check as MouseDown_88d5a2a1.
    ''' </summary>
    Public Sub MouseDown_9ad2b5c4(ByVal e As Foxtable.ControlMouseEventArgs) '型号规格变更清单后打开物料窗口
        Dim 型号 As ComboBox = e.Form.Controls("型号")
        Dim 清单编号 As TextBox = e.Form.Controls("清单编号")
        Dim 功能描述 As TextBox = e.Form.Controls("功能描述")

        If 型号.Value Is Nothing = False AndAlso 清单编号.Value Is Nothing = False AndAlso 功能描述.Value Is Nothing = False Then


            Return

        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
    End Sub


End Module
