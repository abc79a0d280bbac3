' Event handlers for list-building and list-query forms, each looking up its controls and tables
' by name on the form or in the global Forms and Tables collections. Many handlers warn with a
' prompt, before the user works with a field, when the type, list number or description field is
' still empty. Others enable or disable controls from radio buttons or field values, fill a combo
' list from an SQL query, clear and save a table when a form closes, and seed a new change-order
' row with the next sequence number. The query handler rebuilds the load filter of the list table
' from a date range plus a prefix match chosen by radio button. Option Compare Text makes string
' comparisons here, such as the user-name check, ignore case.
Option Compare Text
Imports System.Math
Imports Foxtable
Imports Foxtable.Font
Imports Foxtable.WinForm



Partial Public Module UserCode

    ''' <summary>
    ''' A null Value means the control is empty, so any one of the three empty fields triggers the
    ''' prompt; the handler only warns and does not undo the selection.
    ''' </summary>
    Public Sub SelectedIndexChanged_20d59957(e As ControlEventArgs)
      Dim cb As ComboBox = e.Form.Controls("机型")
      Dim tbsymbol As TextBox = e.Form.Controls("清单编号")
      Dim tb As TextBox = e.Form.Controls("机型描述")
      If cb.Value Is Nothing OrElse tbsymbol.Value Is Nothing OrElse tb.Value Is Nothing Then
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub
    ''' <summary>
    ''' Same three-field check on mouse down, so the user is warned before opening the combo rather
    ''' than only after choosing.
    ''' </summary>
    Public Sub MouseDown_20d59957(e As ControlMouseEventArgs)
      Dim cb As ComboBox = e.Form.Controls("机型")
      Dim tbsymbol As TextBox = e.Form.Controls("清单编号")
      Dim tb As TextBox = e.Form.Controls("机型描述")
      If cb.Value Is Nothing OrElse tbsymbol.Value Is Nothing OrElse tb.Value Is Nothing Then
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub

    ''' <summary>
    ''' Variant of the check using the model and function-description fields instead of the
    ''' type-description field.
    ''' </summary>
    Public Sub MouseDown_212f4640(e As ControlMouseEventArgs)
      Dim cb As ComboBox = e.Form.Controls("型号")
      Dim tbsymbol As TextBox = e.Form.Controls("清单编号")
      Dim tb As TextBox = e.Form.Controls("功能描述")
      If cb.Value Is Nothing OrElse tbsymbol.Value Is Nothing OrElse tb.Value Is Nothing Then
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub

    ''' <summary>
    ''' Same check as the other type-description handlers, bound to another control.
    ''' </summary>
    Public Sub SelectedIndexChanged_22444c5f(e As ControlEventArgs)
      Dim cb As ComboBox = e.Form.Controls("机型")
      Dim tbsymbol As TextBox = e.Form.Controls("清单编号")
      Dim tb As TextBox = e.Form.Controls("机型描述")
      If cb.Value Is Nothing OrElse tbsymbol.Value Is Nothing OrElse tb.Value Is Nothing Then
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub
    ''' <summary>
    ''' Mouse-down counterpart of the handler above.
    ''' </summary>
    Public Sub MouseDown_22444c5f(e As ControlMouseEventArgs)
      Dim cb As ComboBox = e.Form.Controls("机型")
      Dim tbsymbol As TextBox = e.Form.Controls("清单编号")
      Dim tb As TextBox = e.Form.Controls("机型描述")
      If cb.Value Is Nothing OrElse tbsymbol.Value Is Nothing OrElse tb.Value Is Nothing Then
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub

    ''' <summary>
    ''' Keeps the create button usable only while no previous-process list number is set; once a
    ''' number is entered, the button is disabled.
    ''' </summary>
    Public Sub ValueChanged_227ea966(e As ControlEventArgs)
      If e.Form.Controls("前工序清单编号").Value Is Nothing Then
        e.Form.Controls("创建前工序清单").Enabled = True
      Else
        e.Form.Controls("创建前工序清单").Enabled = False
      End If
    End Sub

    ''' <summary>
    ''' Same model/function-description check as the earlier mouse-down handler.
    ''' </summary>
    Public Sub MouseDown_262bcdc0(e As ControlMouseEventArgs)
      Dim cb As ComboBox = e.Form.Controls("型号")
      Dim tbsymbol As TextBox = e.Form.Controls("清单编号")
      Dim tb As TextBox = e.Form.Controls("功能描述")
      If cb.Value Is Nothing OrElse tbsymbol.Value Is Nothing OrElse tb.Value Is Nothing Then
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub

    ''' <summary>
    ''' Same type-description check, bound to another control.
    ''' </summary>
    Public Sub SelectedIndexChanged_2bfa8e57(e As ControlEventArgs)
      Dim cb As ComboBox = e.Form.Controls("机型")
      Dim tbsymbol As TextBox = e.Form.Controls("清单编号")
      Dim tb As TextBox = e.Form.Controls("机型描述")
      If cb.Value Is Nothing OrElse tbsymbol.Value Is Nothing OrElse tb.Value Is Nothing Then
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub
    ''' <summary>
    ''' Mouse-down counterpart of the handler above.
    ''' </summary>
    Public Sub MouseDown_2bfa8e57(e As ControlMouseEventArgs)
      Dim cb As ComboBox = e.Form.Controls("机型")
      Dim tbsymbol As TextBox = e.Form.Controls("清单编号")
      Dim tb As TextBox = e.Form.Controls("机型描述")
      If cb.Value Is Nothing OrElse tbsymbol.Value Is Nothing OrElse tb.Value Is Nothing Then
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub

    ''' <summary>
    ''' Same type-description check, bound to another control.
    ''' </summary>
    Public Sub SelectedIndexChanged_2cd23585(e As ControlEventArgs)
      Dim cb As ComboBox = e.Form.Controls("机型")
      Dim tbsymbol As TextBox = e.Form.Controls("清单编号")
      Dim tb As TextBox = e.Form.Controls("机型描述")
      If cb.Value Is Nothing OrElse tbsymbol.Value Is Nothing OrElse tb.Value Is Nothing Then
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub
    ''' <summary>
    ''' Mouse-down counterpart of the handler above.
    ''' </summary>
    Public Sub MouseDown_2cd23585(e As ControlMouseEventArgs)
      Dim cb As ComboBox = e.Form.Controls("机型")
      Dim tbsymbol As TextBox = e.Form.Controls("清单编号")
      Dim tb As TextBox = e.Form.Controls("机型描述")
      If cb.Value Is Nothing OrElse tbsymbol.Value Is Nothing OrElse tb.Value Is Nothing Then
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub

    ''' <summary>
    ''' Rebuilds the optional-function choices for the board model just selected, querying the
    ''' separate 技术文件 connection.
    ''' </summary>
    Public Sub SelectedIndexChanged_2d1b4740(e As ControlEventArgs)
      Dim sc As New SQLCommand
      sc.ConnectionName = "技术文件"
      ' Single quotes in the model are doubled so a value like A'B stays inside the SQL literal
      ' instead of ending it.
      sc.CommandText = "SELECT DISTINCT 功能 From {可选功能} where [型号] = '" & Replace(e.Form.Controls("主板型号").value, "'", "''") & "'"
      Dim dt As DataTable = sc.ExecuteReader
      Dim cb As ComboBox = e.Form.controls("可选功能")
      ' The combo list is replaced on each selection, so functions left from a previous model do
      ' not remain.
      cb.ComboList = dt.GetComboListString("功能")
    End Sub

    ''' <summary>
    ''' When the form closes, every row of the issue table is cleared, and Save then writes that
    ''' removal back so the next opening starts empty.
    ''' </summary>
    Public Sub AfterClose_2d64d0b0(e As FormEventArgs)
      DataTables("机芯车间发料表").DataRows.Clear(True)
      DataTables("机芯车间发料表").Save()
    End Sub

    ''' <summary>
    ''' Choosing the change-order criterion blanks and locks the other four criteria fields, so the
    ''' query only uses the change-order number; unchecking does nothing here, and the others stay
    ''' disabled until re-enabled elsewhere.
    ''' </summary>
    Public Sub CheckedChanged_3236a4e6(e As ControlEventArgs)
      If e.Form.Controls("单选技术文件更改单号").checked = True Then
        e.Form.Controls("技术文件更改单号").Enabled = True
        e.Form.Controls("订单号").value = Nothing
        e.Form.Controls("订单号").Enabled = False
        e.Form.Controls("前工序清单编号").value = Nothing
        e.Form.Controls("前工序清单编号").Enabled = False
        e.Form.Controls("后工序清单编号").value = Nothing
        e.Form.Controls("后工序清单编号").Enabled = False
        e.Form.Controls("计划单号").value = Nothing
        e.Form.Controls("计划单号").Enabled = False
      End If
    End Sub

    ''' <summary>
    ''' Detaches the current list from its previous-process list by nulling four fields, saves the
    ''' row before closing the generator form, and requires a current row.
    ''' </summary>
    Public Sub Click_326b8fb9(e As ControlEventArgs)
      Tables("清单列表").Current("前工序清单编号") = Nothing
      Tables("清单列表").Current("前工序序号") = Nothing
      Tables("清单列表").Current("机芯型号") = Nothing
      Tables("清单列表").Current("机芯功能描述") = Nothing
      Tables("清单列表").Current.Save()
      Forms("客户清单生成器").Close()
    End Sub

    ''' <summary>
    ''' Pending edits are saved first because Load(True) reloads the table under the new filter; the
    ''' filter keeps only rows with a null [_Identify], then 300 blank rows are added for entry.
    ''' </summary>
    Public Sub Click_34fb0dbf(e As ControlEventArgs)
      DataTables("基础清单").Save()
      DataTables("基础清单").LoadFilter = "[_Identify] is null"
      DataTables("基础清单").Load(True)
      Tables("基础清单").AddNew(300)
    End Sub

    Public Sub Click_351378b6(e As ControlEventArgs)
      e.Form.Controls("订单临时更改单号").Enabled = True
    End Sub

    ''' <summary>
    ''' Opens the change-order generator with a fresh header row and a 50-row editable detail grid
    ''' whose function and order-number columns are hidden.
    ''' </summary>
    Public Sub AfterLoad_379be85b(e As FormEventArgs)
      Tables("技术文件更改单列表").AddNew()
      Tables("技术文件更改单生成器_Table1").AllowEdit = True
      Tables("技术文件更改单生成器_Table1").Cols("功能").Visible = False
      Tables("技术文件更改单生成器_Table1").Cols("更改单号").Visible = False
      Tables("技术文件更改单生成器_Table1").AddNew(50)
      Dim sc As New SQLCommand
      sc.ConnectionName = "技术文件"
      sc.CommandText = "Select Max(更改单序号) From {技术文件更改单列表}"
      ' The next number is the current maximum plus one; for a maximum of 41 the row gets 42 and
      ' the order number WP-KG-QG-00042.
      Dim CurMax As Integer = sc.ExecuteScalar()
      Tables("技术文件更改单列表").Current("更改单序号") = CurMax + 1
      ' Format pads to at least five digits, so 7 becomes 00007.
      Tables("技术文件更改单列表").Current("技术文件更改单号") = "WP-KG-QG-" & Format(CurMax + 1, "00000")
      ' The row is saved at once so the next Max query already counts this number.
      Tables("技术文件更改单列表").Current.Save()


    End Sub

    Public Sub Click_37ddc7c4(e As ControlEventArgs)

      ' Saving is allowed only to the row's creator or to the 开发者 and 管理员 users; it needs a
      ' current row in the list table.
      If GlobalProperties.User.Name = Tables("清单列表").Current("制单人") OrElse _
      GlobalProperties.User.Name = "开发者" OrElse _
      GlobalProperties.User.Name = "管理员" Then
        DataTables("清单查询修改_Table1").Save()
      Else
        MessageBox.Show("只有制单人才能保存!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub

    Public Sub Click_380bcbe7(e As ControlEventArgs)
      ' Empty date fields fall back to 2000-01-01 and 2100-01-01 so that side of the range does
      ' not limit the query.
      Dim StartDate, FinalDate As Date
      If e.Form.Controls("起始日期").value IsNot Nothing Then
        StartDate = e.Form.Controls("起始日期").value
      Else
        StartDate = #1/1/2000#
      End If
      If e.Form.Controls("终止日期").value IsNot Nothing Then
        FinalDate = e.Form.Controls("终止日期").value
      Else
        FinalDate = #1/1/2100#
      End If

      ' Each checked radio sets its own filter and reloads; if several are checked, the last block
      ' wins, and if none is checked, nothing is reloaded.
      If e.Form.Controls("单选订单号").checked = True Then
        If e.Form.Controls("订单号").value IsNot Nothing Then
          ' Like with a trailing % makes a prefix match, so entering SO12 also loads SO123; the
          ' dates are turned into text by plain concatenation.
          DataTables("清单列表").LoadFilter = "[日期] >= '" & StartDate & "' And [日期] <= '" & FinalDate & "' And [订单号] Like '" & Replace(e.Form.Controls("订单号").value, "'", "''") & "%" & "'"
          DataTables("清单列表").Load(True)
        Else
          ' With the criterion empty, only the date range filters the list.
          DataTables("清单列表").LoadFilter = "[日期] >= '" & StartDate & "' And [日期] <= '" & FinalDate & "'"
          DataTables("清单列表").Load(True)
        End If
      End If
      ' Plan-number branch, same pattern as the order branch.
      If e.Form.Controls("单选计划单号").checked = True Then
        If e.Form.Controls("计划单号").value IsNot Nothing Then
          DataTables("清单列表").LoadFilter = "[日期] >= '" & StartDate & "' And [日期] <= '" & FinalDate & "' And [计划单号] Like '" & Replace(e.Form.Controls("计划单号").value, "'", "''") & "%" & "'"
          DataTables("清单列表").Load(True)
        Else
          DataTables("清单列表").LoadFilter = "[日期] >= '" & StartDate & "' And [日期] <= '" & FinalDate & "'"
          DataTables("清单列表").Load(True)
        End If
      End If
      ' Previous-process list branch, same pattern.
      If e.Form.Controls("单选前工序清单编号").checked = True Then
        If e.Form.Controls("前工序清单编号").value IsNot Nothing Then
          DataTables("清单列表").LoadFilter = "[日期] >= '" & StartDate & "' And [日期] <= '" & FinalDate & "' And [前工序清单编号] Like '" & Replace(e.Form.Controls("前工序清单编号").value, "'", "''") & "%" & "'"
          DataTables("清单列表").Load(True)
        Else
          DataTables("清单列表").LoadFilter = "[日期] >= '" & StartDate & "' And [日期] <= '" & FinalDate & "'"
          DataTables("清单列表").Load(True)
        End If
      End If
      ' Next-process list branch, same pattern.
      If e.Form.Controls("单选后工序清单编号").checked = True Then
        If e.Form.Controls("后工序清单编号").value IsNot Nothing Then
          DataTables("清单列表").LoadFilter = "[日期] >= '" & StartDate & "' And [日期] <= '" & FinalDate & "' And [后工序清单编号] Like '" & Replace(e.Form.Controls("后工序清单编号").value, "'", "''") & "%" & "'"
          DataTables("清单列表").Load(True)
        Else
          DataTables("清单列表").LoadFilter = "[日期] >= '" & StartDate & "' And [日期] <= '" & FinalDate & "'"
          DataTables("清单列表").Load(True)
        End If
      End If
      ' Change-order branch; this is the only field left enabled when its radio is chosen.
      If e.Form.Controls("单选技术文件更改单号").checked = True Then
        If e.Form.Controls("技术文件更改单号").value IsNot Nothing Then
          DataTables("清单列表").LoadFilter = "[日期] >= '" & StartDate & "' And [日期] <= '" & FinalDate & "' And [技术文件更改单号] Like '" & Replace(e.Form.Controls("技术文件更改单号").value, "'", "''") & "%" & "'"
          DataTables("清单列表").Load(True)
        Else
          DataTables("清单列表").LoadFilter = "[日期] >= '" & StartDate & "' And [日期] <= '" & FinalDate & "'"
          DataTables("清单列表").Load(True)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Reads the change-order combo on the customer-list generator form by name, not from e.Form,
    ''' and only warns if it is empty.
    ''' </summary>
    Public Sub Click_3b2df721(e As ControlEventArgs)
      Dim cb As combobox = Forms("客户清单生成器").Controls("更改单号")
      If cb.Value Is Nothing Then
        MessageBox.Show("请输入技术文件更改单号", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End Sub
End Module
