' Event handlers for several forms that view and edit bill-of-materials lists (清单) and their
' controlled status. The post-process editor loads the child rows of the current 清单列表 record when
' it opens, and on load it sets edit rights from 后工序是否受控. Before closing, it gives orphaned rows
' the parent's list number and saves them; after closing, it relocks and saves the parent. The
' cost buttons copy a customer list into a temporary table, look up the highest purchase price for
' each material, and total 金额. Option Compare Text makes string comparisons in this module
' case-insensitive, including the user-name checks.
Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties

Partial Public Module UserCode

    '请在此类中添加您的窗体事件代码。代码写好后点上面的保存按钮保存代码。运行时双击窗体的右上角可以执行窗体中的代码。

    'Load事件，当窗体载入内存时发生
    Public Sub AfterLoad_e0aaccae(ByVal e As Foxtable.FormEventArgs)
        '用当前母表记录载入子表记录
        Tables("后工序清单查询修改_Table1").Fill("Select * From {客户后工序清单} where [清单编号] = '" & Replace(Convert.ToString(Tables("清单列表").Current("后工序清单编号")), "'", "''") & "'", "技术文件", False)

        '将清单编号隐藏
        Tables("后工序清单查询修改_Table1").Cols("清单编号").Visible = False

        ''如果后工序不受控，则清单列表及后工序清单查询修改界面一起解锁；如果受控，则锁定数据不能更改
        If Tables("清单列表").Current("后工序是否受控") = False Then
            ' Only the uncontrolled case unlocks the parent row. The controlled case leaves the
            ' row's lock as it is, and AfterClose relocks it in both cases.
            Tables("清单列表").Current.Locked = False
            Tables("后工序清单查询修改_Table1").AllowEdit = True
        Else
            Tables("后工序清单查询修改_Table1").AllowEdit = False
        End If

        ' The same flag also controls the 受控标志 marker, so the marker is visible exactly when
        ' editing of the child table is disabled.
        If Tables("清单列表").Current("后工序是否受控") = False Then
            e.Form.Controls("受控标志").Visible = False
        Else
            e.Form.Controls("受控标志").Visible = True
        End If
    End Sub

    '后工序清单查询修改_Table1关闭时设置窗体
    Public Sub AfterClose_e0aaccae(ByVal e As Foxtable.FormEventArgs)
        ' This runs after BeforeClose has saved the child rows. Locking and saving here reverses
        ' the unlock done on load for uncontrolled lists.
        Tables("清单列表").Current.Locked = True
        Tables("清单列表").Current.Save()
    End Sub

    '后工序清单查询修改_Table1窗体BeforeClose事件，在关闭窗体之前删除多余数据
    Public Sub BeforeClose_e0aaccae(ByVal e As Foxtable.FormEventArgs)
        ''将多余数据删除
        DataTables("后工序清单查询修改_Table1").DeleteFor("材料编码 Is null")
        ''获取清单编号子表的空值
        Dim rows As List(Of DataRow) = DataTables("后工序清单查询修改_Table1").Select("清单编号 Is null")
        ''将子表的清单编号改为母表中的清单编号
        For Each dr As DataRow In rows
            ' Rows added in the grid have no list number because that column is hidden. Rows with
            ' a blank 材料编码 are deleted first, so they are never stamped and saved.
            dr("清单编号") = Tables("清单列表").Current("后工序清单编号")
        Next
        ''将数据进行保存
        DataTables("后工序清单查询修改_Table1").Save()
    End Sub

    'ComboBox SelectedIndexChanged事件，当选中项发生改变时发生
    Public Sub SelectedIndexChanged_e0f9d286(ByVal e As Foxtable.ControlEventArgs)
        Dim cbx机型 As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txt清单编号 As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txt机型描述 As WinForm.TextBox = e.Form.Controls("机型描述")
        ' Any of the three fields being empty leads to the message. Only the final Else, reached
        ' when all three are filled, exits without showing it.
        If cbx机型.Value Is Nothing OrElse txt清单编号.Value Is Nothing Then
        ElseIf txt机型描述.Value Is Nothing Then
        Else
            Exit Sub
        End If
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    'ComboBox MouseDown事件，当在控件中按下鼠标时发生
    Public Sub MouseDown_e0f9d286(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim cbx机型 As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txt清单编号 As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txt机型描述 As WinForm.TextBox = e.Form.Controls("机型描述")
        ' This is the same completeness check as the SelectedIndexChanged handler, so the hint
        ' also appears as soon as the combo box is pressed.
        If cbx机型.Value Is Nothing OrElse txt清单编号.Value Is Nothing Then
        ElseIf txt机型描述.Value Is Nothing Then
        Else
            Exit Sub
        End If
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    'Click事件，当在窗体中单击按钮时发生
    Public Sub Click_e17682d3(ByVal e As Foxtable.ControlEventArgs)
        ' The current user must be the recorded pre-process reviewer or one of the two fixed
        ' account names. The reviewer field is cleared below, so the same reviewer no longer
        ' matches on a later click.
        If GlobalProperties.User.Name = Tables("清单列表").Current("前工序审核人") OrElse GlobalProperties.User.Name = "开发者" OrElse GlobalProperties.User.Name = "管理员" Then
            Tables("清单列表").Current.Locked = False '解锁清单列表的指定行数据
            Tables("清单列表").Current("前工序是否受控") = False
            Tables("清单查询修改_Table1").AllowEdit = True '允许清单查询修改_Table1编辑数据
            e.Form.Controls("受控标志").Visible = False
            Tables("清单列表").Current("前工序审核人") = Nothing
            Tables("清单列表").Current("前工序批准人") = Nothing
            e.Form.Controls("功能描述").Enabled = True
            ' The parent row and the child table are saved here, so the unlock and the cleared
            ' approvals persist without waiting for the form to close.
            Tables("清单列表").Current.Save() '保存清单列表指定行数据
            DataTables("清单查询修改_Table1").Save() '保存清单查询修改_Table1数据表数据
        Else
            MessageBox.Show("你无权取消清单受控!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    'Click事件，当在窗体中单击按钮时发生
    Public Sub Click_e18bdd84(ByVal e As Foxtable.ControlEventArgs)
        ' The two radio branches differ only in the source table, the list-number control and the
        ' extra 说明 column copied for the post-process list. Quotes in the list number are doubled,
        ' so O'1 becomes O''1 in the filter.
        If e.Form.Controls("单选前工序清单").checked = True Then
            '筛选条件
            DataTables("客户清单").LoadFilter = "[清单编号] = '" & Replace(Convert.ToString(e.Form.Controls("前工序清单编号").value), "'", "''") & "'"
            '载入数据
            DataTables("客户清单").Load(True)
            '清空清单成本计算临时表
            DataTables("清单成本计算临时表").DataRows.Clear(True)
            '取数器
            Dim Filler1 As New Filler
            '数据源表
            Filler1.SourceTable = DataTables("客户清单")
            '数据源列
            Filler1.SourceCols = "材料编码,材料名称,型号规格,单机量"
            '目标表
            Filler1.DataTable = DataTables("清单成本计算临时表")
            '目标列
            Filler1.DataCols = "材料编码,材料名称,型号规格,单机量"
            ' 是否已经载入不再载入，True表示原有数据不管，仅载入新数据，False表示已有的将被覆盖
            Filler1.ExcludeExistValue = False
            '是否去除重复值
            Filler1.Distinct = False
            '开始取数，注意如果取数前目标表没有空行，会自动添加新行
            Filler1.Fill()
            ' Rows whose 单机量 is zero are skipped and get no price lookup. Each remaining row runs
            ' one query that reads the highest 采购单价 stored for its material code in 物料.
            Dim rows As List(Of DataRow)
            rows = DataTables("清单成本计算临时表").Select("[单机量] <> 0 ")
            If rows.Count > 0 Then
                For Each r As DataRow In rows
                    Dim sql As New SQLCommand
                    ' 查询获取数据
                    sql.CommandText = "Select Max(采购单价) From {物料} Where 代码 = '" & Replace(Convert.ToString(r("材料编码")), "'", "''") & "'"
                    sql.ConnectionName = "技术文件"

                    '单价赋值
                    Dim price As Double = sql.ExecuteScalar
                    '赋值
                    r("单价") = price

                Next
            End If

            '汇总
            Dim tb As Table = Tables("清单成本计算临时表")
            ' Existing groups are cleared, so repeated clicks do not stack extra total rows.
            tb.SubtotalGroups.Clear() '清除分组
            tb.GroupAboveData = False '数据区域显示，默认向上（上面是数据）

            tb.TreeVisible = False '不显示树形符号

            tb.SpillNode = True '不再是父子汇总，将生成的汇总行全部平铺
            '生成一个分组
            Dim g As New SubtotalGroup
            ' GroupOn "*" makes a single group spanning all rows, which yields one 总计 row holding
            ' the sum of 金额.
            g.Aggregate = AggregateEnum.Sum '汇总计算为总和
            ' 分组列
            g.GroupOn = "*"
            '汇总列
            g.TotalOn = "金额"
            '名称
            g.Caption = "总计"
            '加入到表的汇总分组集合
            tb.SubtotalGroups.Add(g)
            '开始汇总
            tb.Subtotal(False)

            ' Saves the prices written above.
            DataTables("清单成本计算临时表").Save()
        ElseIf e.Form.Controls("单选后工序清单").checked = True Then
            '筛选条件
            DataTables("客户后工序清单").LoadFilter = "[清单编号] = '" & Replace(Convert.ToString(e.Form.Controls("后工序清单编号").value), "'", "''") & "'"
            '载入数据
            DataTables("客户后工序清单").Load(True)
            '清空清单成本计算临时表
            DataTables("清单成本计算临时表").DataRows.Clear(True)

            ' Same copy as the pre-process branch, with 说明 carried over as well.
            Dim filler2 As New Filler
            filler2.SourceTable = DataTables("客户后工序清单")
            filler2.SourceCols = "材料编码,材料名称,型号规格,单机量,说明"
            filler2.DataTable = DataTables("清单成本计算临时表")
            filler2.DataCols = "材料编码,材料名称,型号规格,单机量,说明"
            filler2.Distinct = False
            filler2.ExcludeExistValue = False
            filler2.Fill()

            ' Same per-row price lookup as the pre-process branch, against the same 技术文件
            ' connection.
            Dim rows As List(Of DataRow)
            rows = DataTables("清单成本计算临时表").Select("[单机量] <> 0 ")
            If rows.Count > 0 Then
                For Each r As DataRow In rows
                    Dim sql As New SQLCommand
                    ' 查询获取数据
                    sql.CommandText = "Select Max(采购单价) From {物料} Where 代码 = '" & Replace(Convert.ToString(r("材料编码")), "'", "''") & "'"
                    sql.ConnectionName = "技术文件"

                    '单价赋值
                    Dim price As Double = sql.ExecuteScalar
                    '赋值
                    r("单价") = price
                Next
            End If

            '汇总
            Dim tb As Table = Tables("清单成本计算临时表")
            ' Same grand-total setup as the other branch. Clearing first keeps a single 总计 row
            ' after repeated clicks.
            tb.SubtotalGroups.Clear() '清除分组
            tb.GroupAboveData = False '数据区域显示，默认向上（上面是数据）

            tb.TreeVisible = False '不显示树形符号

            tb.SpillNode = True '不再是父子汇总，将生成的汇总行全部平铺
            '生成一个分组
            Dim g As New SubtotalGroup
            g.Aggregate = AggregateEnum.Sum '汇总计算为总和
            ' 分组列
            g.GroupOn = "*"
            '汇总列
            g.TotalOn = "金额"
            '名称
            g.Caption = "总计"
            '加入到表的汇总分组集合
            tb.SubtotalGroups.Add(g)
            '开始汇总
            tb.Subtotal(False)
            ' Saves the prices written above.
            DataTables("清单成本计算临时表").Save()
        End If
    End Sub

    'Click事件，当在窗体中单击按钮时发生
    Public Sub Click_e406e876(ByVal e As Foxtable.ControlEventArgs)
        ' The list generator form opens only when the date, creator and order number are all
        ' filled. Otherwise the hint is shown.
        Dim dtp1 As WinForm.DateTimePicker = e.Form.Controls("日期")
        Dim cbx1 As WinForm.ComboBox = e.Form.Controls("制单人")
        Dim txt1 As WinForm.TextBox = e.Form.Controls("订单号")
        If dtp1.Value Is Nothing OrElse cbx1.Value Is Nothing Then
        ElseIf txt1.Value Is Nothing Then
        Else
            Forms("后工序清单生成器").Show()
            Exit Sub
        End If
        MessageBox.Show("请输入完整的订单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    'Click事件，当在窗体中单击按钮时发生
    Public Sub Click_e689538b(ByVal e As Foxtable.ControlEventArgs)
        ' The lock is cleared first so that deleting the current row is not blocked. The save then
        ' writes the deletion to the backend.
        Tables("机芯生产计划表").Current.Locked = False
        Tables("机芯生产计划表").Current.Delete()
        DataTables("机芯生产计划表").Save()
    End Sub

    '窗体载入时清空订单成本计算临时表并填充订单编号下拉列表
    Public Sub AfterLoad_e7b80f70(ByVal e As Foxtable.FormEventArgs)
        '清空订单成本计算临时表
        DataTables("订单成本计算临时表").DataRows.Clear(True)
        '查询获取下拉数据
        Dim cmd As New SQLCommand
        ' The distinct order numbers are read by a backend query through the 技术文件 connection, not
        ' from rows already loaded in 清单列表.
        cmd.ConnectionName = "技术文件"
        cmd.CommandText = "SELECT DISTINCT 订单号 From {清单列表}"
        Dim tb As DataTable = cmd.ExecuteReader
        Dim 订单编号 As WinForm.ComboBox = e.Form.Controls("订单编号")
        订单编号.ComboList = tb.GetComboListString("订单号", "", "")
    End Sub

    '窗体关闭时清空订单成本计算临时表
    Public Sub AfterClose_e7b80f70(ByVal e As Foxtable.FormEventArgs)
        '清空订单成本计算临时表
        DataTables("订单成本计算临时表").DataRows.Clear(True)
    End Sub

    '单击按钮时删除结构清单中的多余数据
    Public Sub Click_f4a08ddb(ByVal e As Foxtable.ControlEventArgs)
        ''将多余数据删除
        DataTables("结构清单").DeleteFor("材料编码 Is null")
        ''将数据进行保存
        DataTables("结构清单").Save()
    End Sub

    '单击按钮时添加记录并将指针定位到新添加的行
    Public Sub Click_f755bbda(ByVal e As Foxtable.ControlEventArgs)
        '保存数据
        DataTables("结构清单").Save()
        '载入数据（只载入未分类的数据）
        DataTables("结构清单").LoadFilter = "[_Identify] is null"
        ' Pending edits are saved before the table is reloaded with the new filter, which only
        ' admits rows whose _Identify is null. The 300 rows added next may stay blank; the delete
        ' button for this table removes rows that lack a 材料编码.
        DataTables("结构清单").Load(True)
        '添加记录，并将指针定位到新添加的行
        Tables("结构清单").AddNew(300)

    End Sub

    '单击按钮时删除基础清单中的多余数据
    Public Sub Click_f8065954(ByVal e As Foxtable.ControlEventArgs)
        ''将多余数据删除
        DataTables("基础清单").DeleteFor("材料编码 Is null")
        ''将数据进行保存
        DataTables("基础清单").Save()
    End Sub


    'Click事件，当在窗体中单击按钮时发生
    Public Sub Click_fa10c122(ByVal e As Foxtable.ControlEventArgs)
        ' Only the list's creator or the two fixed account names may save. The child table and the
        ' parent row are saved together.
        If GlobalProperties.User.Name = Tables("清单列表").Current("制单人") OrElse GlobalProperties.User.Name = "开发者" OrElse GlobalProperties.User.Name = "管理员" Then
            DataTables("后工序清单查询修改_Table1").Save()
            Tables("清单列表").Current.Save()
        Else
            MessageBox.Show("只有制单人才能保存!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Module
