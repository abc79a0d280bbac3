' Form event handlers that check list input, reload the 基础清单 table by board model, switch which
' reference fields can be edited, filter change orders by date range and number prefix, and save
' change orders after a user check. Each handler reads controls from e.Form by name and works on
' tables through GlobalProperties, with no state shared between handlers. Option Compare Text
' makes every string comparison here case-insensitive, including the user-name checks.
Option Compare Text

Imports System.Windows.Forms
Imports Foxtable

Partial Module UserCode
    Public Sub MouseDown_ae7a2423(ByVal e As Foxtable.ControlMouseEventArgs)
        '在下拉框内的鼠标按下事件中检查型号、清单编号和功能描述是否都已输入
        Dim sourcecomb As Foxtable.WinForm.ComboBox = e.Form.Controls("型号")
        Dim sourcetexbox1 As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim sourcetexbox2 As Foxtable.WinForm.TextBox = e.Form.Controls("功能描述")
        ' Only a Nothing value triggers the prompt, and the prompt is only a warning, since the
        ' mouse-down goes on afterwards.
        If sourcecomb.Value Is Nothing OrElse sourcetexbox1.Value Is Nothing OrElse sourcetexbox2.Value Is Nothing Then
            System.Windows.Forms.MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub


    Public Sub Click_aeeac41b(ByVal e As Foxtable.ControlEventArgs)
        '【不要修改此过程名】
        '同步基础清单的智能表
        GlobalProperties.DataTables("基础清单").Save()
        ' Doubling single quotes keeps a model such as O'X a valid string literal: [型号] = 'O''X'.
        GlobalProperties.DataTables("基础清单").LoadFilter = "[型号] = '" & Replace(e.Form.Controls("主板型号").Value, "'", "''") & "'"
        GlobalProperties.DataTables("基础清单").Load(True)

    End Sub


    Public Sub CheckedChanged_b00d80d9(ByVal e As Foxtable.ControlEventArgs)
        '【不要修改此过程名】
        '后工序清单编号可以选择，控件激活
        If e.Form.Controls("单选后工序清单编号").checked = True Then
            ' Choosing the 后工序 option clears and disables the other four reference fields, so
            ' their old values are not left in place.
            e.Form.Controls("后工序清单编号").Enabled = True
            e.Form.Controls("订单号").value = Nothing
            e.Form.Controls("订单号").Enabled = False
            e.Form.Controls("前工序清单编号").value = Nothing
            e.Form.Controls("前工序清单编号").Enabled = False
            e.Form.Controls("计划单号").value = Nothing
            e.Form.Controls("计划单号").Enabled = False
            e.Form.Controls("技术文件更改单号").value = Nothing
            e.Form.Controls("技术文件更改单号").Enabled = False

        End If

    End Sub


    Public Sub Click_b19ee7ce(ByVal e As Foxtable.ControlEventArgs)
        '【不要修改此过程名】
        Dim starttime As Date
        Dim stoptime As Date
        If e.Form.Controls("起始日期").value IsNot Nothing Then
            starttime = e.Form.Controls("起始日期").value
        Else
            ' An empty start or end date falls back to 2000-01-01 or 2100-01-01, which in effect
            ' leaves that side of the range open.
            starttime = #1/1/2000#
        End If
        If e.Form.Controls("终止日期").value IsNot Nothing Then
            stoptime = e.Form.Controls("终止日期").value
        Else
            stoptime = #1/1/2100#
        End If

        If e.Form.Controls("技术文件更改单号").value IsNot Nothing Then
            ' The typed number is matched as a prefix, so entering AB loads every change order
            ' whose number starts with AB.
            GlobalProperties.DataTables("技术文件更改单列表").LoadFilter = "[日期] >= '" & starttime & "' And [日期] <= '" & stoptime & "' And [技术文件更改单号] Like '" & Replace(e.Form.Controls("技术文件更改单号").value, "'", "''") & "%" & "'"
            GlobalProperties.DataTables("技术文件更改单列表").Load(True)
        Else
            GlobalProperties.DataTables("技术文件更改单列表").LoadFilter = "[日期] >= '" & starttime & "' And [日期] <= '" & stoptime & "'"
            GlobalProperties.DataTables("技术文件更改单列表").Load(True)
        End If

    End Sub


    Public Sub Click_b3415317(ByVal e As Foxtable.ControlEventArgs)
        '【不要修改此过程名】
        If GlobalProperties.User.Name = GlobalProperties.Tables("技术文件更改单列表").Current?("制单人") OrElse GlobalProperties.User.Name = "开发者" OrElse GlobalProperties.User.Name = "管理员" Then
            ' Only the current row's 制单人, 开发者 or 管理员 reach this save; with no current row there is
            ' only the grid to save.
            GlobalProperties.DataTables("技术文件更改单查询窗口_Table1").Save()
            GlobalProperties.Tables("技术文件更改单列表").Current?.Save()
            Exit Sub
        Else
            ' Any other user, including any user when no row is current, gets only this message
            ' and nothing is saved.
            System.Windows.Forms.MessageBox.Show("只有制单人才能保存!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

End Module
