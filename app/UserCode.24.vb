' Event handlers for Foxtable forms that work with bills (清单), orders, structure lists and
' technical change notices. Each handler reaches controls by name through e.Form.Controls and
' shared tables by name, so handlers for different events share state only through those tables'
' load filters, current rows and row locks. Handlers with the same suffix belong to one form: it
' loads data after opening, tidies and saves before closing, and reloads or relocks after closing.
' Any text spliced into a filter or SQL string first has its single quotes doubled. String
' comparisons in this module ignore case.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Reacts only when 单选订单号 becomes checked: it enables 订单号, then clears and disables the four
    ''' other key fields so only the order number can be used. Unchecking changes nothing here.
    ''' </summary>
    Public Sub CheckedChanged_b887ddcd(ByVal e As Foxtable.ControlEventArgs)
        If e.Form.Controls("单选订单号").checked = True Then
            e.Form.Controls("订单号").Enabled = True
            e.Form.Controls("计划单号").value = Nothing
            e.Form.Controls("计划单号").Enabled = False
            e.Form.Controls("前工序清单编号").value = Nothing
            e.Form.Controls("前工序清单编号").Enabled = False
            e.Form.Controls("后工序清单编号").value = Nothing
            e.Form.Controls("后工序清单编号").Enabled = False
            e.Form.Controls("技术文件更改单号").value = Nothing
            e.Form.Controls("技术文件更改单号").Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Completeness check run on mouse down: the If branch is empty, so the handler only warns when
    ''' any of 型号, 清单编号 or 功能描述 has no value.
    ''' </summary>
    Public Sub MouseDown_ba050e1b(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim 清单编号, 功能描述 As WinForm.TextBox
        Dim 型号 As WinForm.ComboBox
        型号 = e.Form.Controls("型号")
        清单编号 = e.Form.Controls("清单编号")
        功能描述 = e.Form.Controls("功能描述")
        If 型号.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 功能描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Copies every bill of the order in 订单编号 into 订单成本计算临时表, one new row per bill, then resets the
    ''' bill list's filter.
    ''' </summary>
    Public Sub Click_ba91d927(ByVal e As Foxtable.ControlEventArgs)
        ' Appending "" turns a missing value into an empty string, and Replace doubles single
        ' quotes so that a value such as O'1 becomes 'O''1' and stays one literal in the filter.
        DataTables("清单列表").LoadFilter = "[订单号] = '" & Replace(e.Form.Controls("订单编号").value & "", "'", "''") & "'"
        DataTables("清单列表").Load(True)
        If Tables("清单列表").Rows.Count > 0 Then
            For Each r As Foxtable.Row In Tables("清单列表").Rows
                ' AddNew makes the new row Current, so the following assignments and the Save
                ' apply to that row; each row is saved on its own pass through the loop.
                Tables("订单成本计算临时表").AddNew()
                Tables("订单成本计算临时表").Current("日期") = r("日期")
                Tables("订单成本计算临时表").Current("订单号") = r("订单号")
                Tables("订单成本计算临时表").Current("前工序清单编号") = r("前工序清单编号")
                Tables("订单成本计算临时表").Current("前工序是否受控") = r("前工序是否受控")
                Tables("订单成本计算临时表").Current("后工序清单编号") = r("后工序清单编号")
                Tables("订单成本计算临时表").Current("后工序是否受控") = r("后工序是否受控")
                Tables("订单成本计算临时表").Current.Save()
            Next
        End If
        ' Swaps the order filter for the same [_Identify] is null filter the 结构清单 handlers use, so
        ' the list stops holding only this order's bills.
        DataTables("清单列表").LoadFilter = "[_Identify] is null"
        DataTables("清单列表").Load(True)
    End Sub
    ''' <summary>
    ''' Same completeness check as the MouseDown handler with this suffix, but for 机型, 清单编号 and
    ''' 机型描述, run when the selection changes.
    ''' </summary>
    Public Sub SelectedIndexChanged_bbc84c45(ByVal e As Foxtable.ControlEventArgs)
        Dim 清单编号, 机型描述 As WinForm.TextBox
        Dim 机型 As WinForm.ComboBox
        机型 = e.Form.Controls("机型")
        清单编号 = e.Form.Controls("清单编号")
        机型描述 = e.Form.Controls("机型描述")
        If 机型.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 机型描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    Public Sub MouseDown_bbc84c45(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim 清单编号, 机型描述 As WinForm.TextBox
        Dim 机型 As WinForm.ComboBox
        机型 = e.Form.Controls("机型")
        清单编号 = e.Form.Controls("清单编号")
        机型描述 = e.Form.Controls("机型描述")
        If 机型.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 机型描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    Public Sub SelectedIndexChanged_bbdf4e54(ByVal e As Foxtable.ControlEventArgs)
        Dim 清单编号, 机型描述 As WinForm.TextBox
        Dim 机型 As WinForm.ComboBox
        机型 = e.Form.Controls("机型")
        清单编号 = e.Form.Controls("清单编号")
        机型描述 = e.Form.Controls("机型描述")
        If 机型.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 机型描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Public Sub MouseDown_bbdf4e54(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim 清单编号, 机型描述 As WinForm.TextBox
        Dim 机型 As WinForm.ComboBox
        机型 = e.Form.Controls("机型")
        清单编号 = e.Form.Controls("清单编号")
        机型描述 = e.Form.Controls("机型描述")
        If 机型.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 机型描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    Public Sub SelectedIndexChanged_bc332c1f(ByVal e As Foxtable.ControlEventArgs)
        Dim 清单编号, 机型描述 As WinForm.TextBox
        Dim 机型 As WinForm.ComboBox
        机型 = e.Form.Controls("机型")
        清单编号 = e.Form.Controls("清单编号")
        机型描述 = e.Form.Controls("机型描述")
        If 机型.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 机型描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Public Sub MouseDown_bc332c1f(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim 清单编号, 机型描述 As WinForm.TextBox
        Dim 机型 As WinForm.ComboBox
        机型 = e.Form.Controls("机型")
        清单编号 = e.Form.Controls("清单编号")
        机型描述 = e.Form.Controls("机型描述")
        If 机型.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 机型描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    ''' <summary>
    ''' Opens the change notice linked to the current bill, or tells the user the bill has none.
    ''' </summary>
    Public Sub Click_bc849816(ByVal e As Foxtable.ControlEventArgs)
        If Tables("清单列表").Current?("技术文件更改单号") = Nothing Then
            MessageBox.Show("此订单未使用技术文件更改单", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' Loads only the notice with this number, then finds its DataRow so the matching
            ' visible row can be made current before the form opens.
            DataTables("技术文件更改单列表").LoadFilter = "[技术文件更改单号] = '" & Replace(Tables("清单列表").Current("技术文件更改单号") & "", "'", "''") & "'"
            DataTables("技术文件更改单列表").Load(True)
            Dim r As Foxtable.DataRow = DataTables("技术文件更改单列表").Find("[技术文件更改单号] = '" & Replace(Tables("清单列表").Current("技术文件更改单号") & "", "'", "''") & "'")
            If r IsNot Nothing Then
                Tables("技术文件更改单列表").Position = Tables("技术文件更改单列表").FindRow(r)
            End If
            ' The form is shown after positioning, because its AfterLoad handler reads
            ' 技术文件更改单列表.Current.
            Forms("技术文件更改单查询窗口").Show()
        End If
    End Sub
    Public Sub SelectedIndexChanged_c0c43714(ByVal e As Foxtable.ControlEventArgs)
        Dim 清单编号, 机型描述 As WinForm.TextBox
        Dim 机型 As WinForm.ComboBox
        机型 = e.Form.Controls("机型")
        清单编号 = e.Form.Controls("清单编号")
        机型描述 = e.Form.Controls("机型描述")
        If 机型.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 机型描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Public Sub MouseDown_c0c43714(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim 清单编号, 机型描述 As WinForm.TextBox
        Dim 机型 As WinForm.ComboBox
        机型 = e.Form.Controls("机型")
        清单编号 = e.Form.Controls("清单编号")
        机型描述 = e.Form.Controls("机型描述")
        If 机型.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 机型描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    Public Sub SelectedIndexChanged_c14cbf55(ByVal e As Foxtable.ControlEventArgs)
        Dim 清单编号, 机型描述 As WinForm.TextBox
        Dim 机型 As WinForm.ComboBox
        机型 = e.Form.Controls("机型")
        清单编号 = e.Form.Controls("清单编号")
        机型描述 = e.Form.Controls("机型描述")
        If 机型.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 机型描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Public Sub MouseDown_c14cbf55(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim 清单编号, 机型描述 As WinForm.TextBox
        Dim 机型 As WinForm.ComboBox
        机型 = e.Form.Controls("机型")
        清单编号 = e.Form.Controls("清单编号")
        机型描述 = e.Form.Controls("机型描述")
        If 机型.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 机型描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    ''' <summary>
    ''' Same empty-branch check on 型号, 清单编号 and 功能描述 as MouseDown_ba050e1b.
    ''' </summary>
    Public Sub MouseDown_c18b1c7a(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim 清单编号, 功能描述 As WinForm.TextBox
        Dim 型号 As WinForm.ComboBox
        型号 = e.Form.Controls("型号")
        清单编号 = e.Form.Controls("清单编号")
        功能描述 = e.Form.Controls("功能描述")
        If 型号.Value IsNot Nothing AndAlso 清单编号.Value IsNot Nothing AndAlso 功能描述.Value IsNot Nothing Then
        Else
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    ''' <summary>
    ''' Exports 清单成本计算临时表 to an Excel file and opens it.
    ''' </summary>
    Public Sub Click_c5bd8ac1(ByVal e As Foxtable.ControlEventArgs)
        Dim T As Foxtable.Table = Tables("清单成本计算临时表")
        Dim Excel As New Foxtable.XLS.Book
        Dim S As Foxtable.XLS.Sheet = Excel.Sheets(0)
        ' Row 0 of the sheet gets the column names, and data rows are shifted down by one: with 3
        ' rows and 5 columns, the data fills sheet rows 1 to 3, columns 0 to 4.
        For c As Integer = 0 To T.Cols.Count - 1
            S(0, c).Value = T.Cols(c).Name
        Next
        For r As Integer = 0 To T.Rows.Count - 1
            For c As Integer = 0 To T.Cols.Count - 1
                S(r + 1, c).Value = T.Rows(r)(c)
            Next
        Next
        ' The folder c:\reports is created when missing.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName("c:\reports\清单成本.xls"))
        Excel.Save("c:\reports\清单成本.xls")
        ' Starting a process on the .xls file opens it with whatever program handles that file
        ' type.
        Dim P As New Foxtable.Process()
        P.File = "c:\reports\清单成本.xls"        '指定文件
        P.Start()
    End Sub
    ''' <summary>
    ''' Fills the 结构清单编号 combo with the distinct codes read through the 技术文件 connection, then loads
    ''' 结构清单 with the reset filter.
    ''' </summary>
    Public Sub AfterLoad_c87312d7(ByVal e As Foxtable.FormEventArgs)
        Dim Cmd As New SQLCommand                    '新建一个SQLCommand对象
        Cmd.ConnectionName = "技术文件"       '指定数据库连接器的名称
        Cmd.CommandText = "SELECT DISTINCT 结构清单编号 From {结构清单}"    '查询结构清单编号数据列
        Dim T As Foxtable.DataTable = Cmd.ExecuteReader()                       '执行SQL语句，并获取返回的表格
        Dim C As WinForm.ComboBox = e.Form.Controls("结构清单编号")
        C.ComboList = T.GetComboListString("结构清单编号")
        DataTables("结构清单").LoadFilter = "[_Identify] is null"
        DataTables("结构清单").Load(True)

    End Sub
    Public Sub AfterClose_c87312d7(ByVal e As Foxtable.FormEventArgs)
        DataTables("结构清单").LoadFilter = "[_Identify] is null"
        DataTables("结构清单").Load(True)
    End Sub
    ''' <summary>
    ''' Runs before AfterClose: rows with no 材料编码 are dropped and the rest saved, so edits persist
    ''' before AfterClose reloads the table with the reset filter.
    ''' </summary>
    Public Sub BeforeClose_c87312d7(ByVal e As Foxtable.FormEventArgs)
        DataTables("结构清单").DeleteFor("材料编码 Is null")
        DataTables("结构清单").Save()
    End Sub

    Public Sub Click_ca7dadc2(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("订单临时更改单号").Enabled = False

    End Sub
    ''' <summary>
    ''' Relies on the current row of 技术文件更改单列表, which Click_bc849816 positions before showing
    ''' 技术文件更改单查询窗口.
    ''' </summary>
    Public Sub AfterLoad_cc505848(ByVal e As Foxtable.FormEventArgs)
        Tables("技术文件更改单查询窗口_Table1").Fill("Select * From {技术文件更改} where [更改单号] = '" & Replace(Tables("技术文件更改单列表").Current("技术文件更改单号") & "", "'", "''") & "'", "技术文件")
        ' 功能 and 更改单号 are hidden because BeforeClose fills them in for new rows.
        Tables("技术文件更改单查询窗口_Table1").Cols("功能").Visible = False
        Tables("技术文件更改单查询窗口_Table1").Cols("更改单号").Visible = False
        ' An uncontrolled notice (是否受控 False) has its row unlocked and its detail grid editable; a
        ' controlled one gets a read-only grid and shows 受控标志.
        If Tables("技术文件更改单列表").Current("是否受控") = False Then
            Tables("技术文件更改单列表").Current.Locked = False
            Tables("技术文件更改单查询窗口_Table1").AllowEdit = True
        Else
            Tables("技术文件更改单查询窗口_Table1").AllowEdit = False
        End If

        If Tables("技术文件更改单列表").Current("是否受控") = False Then
            e.Form.Controls("受控标志").Visible = False
        Else
            e.Form.Controls("受控标志").Visible = True
        End If
    End Sub
    Public Sub AfterClose_cc505848(ByVal e As Foxtable.FormEventArgs)
        ' With no current notice (a query found none) there is no row to lock.
        If Tables("技术文件更改单列表").Current Is Nothing Then Return
        ' Relocks the row LoadAfter may have unlocked and saves it, so the notice is locked again
        ' whatever its 是否受控 value.
        Tables("技术文件更改单列表").Current.Locked = True
        Tables("技术文件更改单列表").Current.Save()
    End Sub
    Public Sub BeforeClose_cc505848(ByVal e As Foxtable.FormEventArgs)
        ' Rows without 材料编码 are discarded first, so only rows with a material code get stamped and
        ' saved.
        DataTables("技术文件更改单查询窗口_Table1").DeleteFor("材料编码 Is null")
        ' Rows with no 更改单号 are those added in the grid during this session; they take the fixed
        ' 功能 text and the current notice's number before the save.
        Dim rs As List(Of Foxtable.DataRow) = DataTables("技术文件更改单查询窗口_Table1").Select("更改单号 Is null")   '需要获取的数据行集合
        For Each r As Foxtable.DataRow In rs  '循环处理每一行数据
            r("功能") = "配管参数/客户要求"  '改变单元格的值
            r("更改单号") = Tables("技术文件更改单列表").Current?("技术文件更改单号")
        Next
        DataTables("技术文件更改单查询窗口_Table1").Save()
    End Sub
    Public Sub Click_ccc8d87c(ByVal e As Foxtable.ControlEventArgs)
        ' Fills the grid with the plans whose 生产日期 equals the text of the 生产日期 control, read
        ' through the 技术文件 connection.
        Tables("发料清单查询窗口_Table1").Fill("Select * From {机芯生产计划表} where [生产日期] = '" & Replace(e.Form.Controls("生产日期").value & "", "'", "''") & "'", "技术文件")
    End Sub
    Public Sub Enter_ccee7f4a(ByVal e As Foxtable.ControlEventArgs)

        ' Only the users named in these first two conditions get past the check; the empty
        ' branches fall through to make the control editable and unlock the current bill.
        If User.Name = "张三" OrElse User.Name = "管理员" Then
        ElseIf User.Name = "开发者" Then
        Else
            ' Any other user sees a read-only control and leaves before the row is unlocked.
            e.Sender.ReadOnly = BooleanEnum.True
            Exit Sub
        End If
        e.Sender.ReadOnly = BooleanEnum.False
        Tables("清单列表").Current.Locked = False
    End Sub
    ''' <summary>
    ''' Relocks the current bill when focus leaves, undoing the unlock made on Enter.
    ''' </summary>
    Public Sub Leave_ccee7f4a(ByVal e As Foxtable.ControlEventArgs)
        Tables("清单列表").Current.Locked = True
    End Sub
    ''' <summary>
    ''' 创建后工序清单 can be used only while no downstream bill number is set, so a bill gets at most one
    ''' downstream list through this form.
    ''' </summary>
    Public Sub ValueChanged_cd7b3cd4(ByVal e As Foxtable.ControlEventArgs)
        If e.Form.Controls("后工序清单编号").Value Is Nothing Then
            e.Form.Controls("创建后工序清单").Enabled = True
        Else
            e.Form.Controls("创建后工序清单").Enabled = False
        End If
    End Sub

End Module
