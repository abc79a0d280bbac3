' Holds Foxtable form and control event handlers for product material lists, technical change
' orders and a material issue table. The handlers share state through GlobalProperties: the
' current row of 清单列表 or 技术文件更改单列表, and named working tables that several forms load, edit and
' save. Several forms follow one cycle: AfterLoad loads the working table empty, the user edits,
' BeforeClose drops rows with no 材料编码 and saves, and AfterClose empties the table again. Option
' Compare Text makes the = and <> string tests in the permission checks case-insensitive.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode

    ''''' <summary>
    ''''' 选择机型后，如果机型、清单编号或机型描述为空，提示先输入完整清单信息
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub SelectedIndexChanged_6003db06(ByVal e As Foxtable.ControlEventArgs)
        ' Controls are fetched by name from the form that raised the event, so each form using
        ' this handler needs controls named 机型, 清单编号 and 机型描述 of these types.
        Dim cmbModel As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txtModelDesc As WinForm.TextBox = e.Form.Controls("机型描述")
        ' The check only shows a message; it does not cancel the selection or change any value, so
        ' it repeats on each later change until all three controls have values.
        If cmbModel.Value Is Nothing OrElse txtListNo.Value Is Nothing OrElse txtModelDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''''' <summary>
    ''''' 鼠标按下时，如果机型、清单编号或机型描述为空，提示先输入完整清单信息
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub MouseDown_6003db06(ByVal e As ControlMouseEventArgs)
        ' Same three-control test as the selection handler, raised when a mouse button is pressed
        ' on the control.
        Dim cmbModel As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txtModelDesc As WinForm.TextBox = e.Form.Controls("机型描述")
        If cmbModel.Value Is Nothing OrElse txtListNo.Value Is Nothing OrElse txtModelDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''''' <summary>
    ''''' 删除当前技术文件更改单，清空“技术文件更改单生成器_Table1”的数据并关闭生成器窗体
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub Click_61ce813a(ByVal e As Foxtable.ControlEventArgs)
        ' Needs a current row in the change order list; it is deleted and saved at once, so the
        ' deletion is stored before the generator data is touched.
        GlobalProperties.Tables("技术文件更改单列表").Current.Delete()
        GlobalProperties.DataTables("技术文件更改单列表").Save()
        ' The generator's working table is cleared and saved so it is left empty, then the
        ' generator form is closed last.
        GlobalProperties.DataTables("技术文件更改单生成器_Table1").DataRows.Clear(True)
        GlobalProperties.DataTables("技术文件更改单生成器_Table1").Save()
        GlobalProperties.Forms("技术文件更改单生成器").Close()
    End Sub

    ''''' <summary>
    ''''' 将后工序清单受控：制单人不能受控；工程师、开发者或管理员受控后锁定清单并记录审核人和批准人
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub Click_62a1c47a(ByVal e As Foxtable.ControlEventArgs)
        ' With Option Compare Text this test ignores case, so a creator named "Wang" is refused
        ' even when logged in as "wang", whatever their group.
        If GlobalProperties.User.Name <> GlobalProperties.Tables("清单列表").Current("制单人") Then
            ' Besides the creator rule, only the 技术部_工程师 group or the two fixed account names may
            ' set the list as controlled.
            If GlobalProperties.User.Group = "技术部_工程师" OrElse GlobalProperties.User.Name = "开发者" OrElse GlobalProperties.User.Name = "管理员" Then
                ' The current list row is unlocked so the field writes below are accepted; it is
                ' locked again after they are made.
                GlobalProperties.Tables("清单列表").Current.Locked = False
                GlobalProperties.Tables("清单列表").Current("后工序是否受控") = True
                ' Rows without a material code are dropped first, so blank grid lines never get a
                ' list number or get saved.
                GlobalProperties.DataTables("后工序清单查询修改_Table1").DeleteFor("材料编码 Is null")
                ' Rows added in the grid have no list number yet; they get the current row's
                ' 后工序清单编号 so they belong to this list.
                Dim rows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("后工序清单查询修改_Table1").Select("清单编号 Is null")
                Dim row As Foxtable.DataRow
                For Each row In rows
                    row("清单编号") = GlobalProperties.Tables("清单列表").Current("后工序清单编号")
                Next
                ' The same user is recorded as both reviewer and approver.
                GlobalProperties.Tables("清单列表").Current("后工序审核人") = GlobalProperties.User.Name
                GlobalProperties.Tables("清单列表").Current("后工序批准人") = GlobalProperties.User.Name
                ' The detail grid becomes read-only and the row is locked again, which matches a
                ' controlled list.
                GlobalProperties.Tables("后工序清单查询修改_Table1").AllowEdit = False
                GlobalProperties.Tables("清单列表").Current.Locked = True
                e.Form.Controls("受控标志").Visible = True
                e.Form.Controls("机型描述").Enabled = False
                ' The list row is saved after it is locked, so the lock and the new fields are
                ' stored together, then the detail rows.
                GlobalProperties.Tables("清单列表").Current.Save()
                GlobalProperties.DataTables("后工序清单查询修改_Table1").Save()
            Else
                MessageBox.Show("你没有权限将清单受控!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("制单人不能将清单受控!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''''' <summary>
    ''''' 选择机型后，如果机型、清单编号或机型描述为空，提示先输入完整清单信息
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub SelectedIndexChanged_6368758f(ByVal e As Foxtable.ControlEventArgs)
        Dim cmbModel As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txtModelDesc As WinForm.TextBox = e.Form.Controls("机型描述")
        If cmbModel.Value Is Nothing OrElse txtListNo.Value Is Nothing OrElse txtModelDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''''' <summary>
    ''''' 鼠标按下时，如果机型、清单编号或机型描述为空，提示先输入完整清单信息
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub MouseDown_6368758f(ByVal e As ControlMouseEventArgs)
        Dim cmbModel As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txtModelDesc As WinForm.TextBox = e.Form.Controls("机型描述")
        If cmbModel.Value Is Nothing OrElse txtListNo.Value Is Nothing OrElse txtModelDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''''' <summary>
    ''''' 鼠标按下时，如果型号、清单编号或功能描述为空，提示先输入完整清单信息
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub MouseDown_665d74b0(ByVal e As ControlMouseEventArgs)
        Dim cmbModel As WinForm.ComboBox = e.Form.Controls("型号")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txtFuncDesc As WinForm.TextBox = e.Form.Controls("功能描述")
        If cmbModel.Value Is Nothing OrElse txtListNo.Value Is Nothing OrElse txtFuncDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''''' <summary>
    ''''' 窗体加载后，设置默认选项，加载受控的更改单号和型号下拉列表，并生成新的前工序清单编号
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub AfterLoad_68443f6f(ByVal e As FormEventArgs)
        e.Form.Controls("CBB").checked = True
        e.Form.Controls("单选粗颈").checked = True
        ' The current list row is unlocked so the numbering fields below can be written on load.
        GlobalProperties.Tables("清单列表").Current.Locked = False

        Dim cmdChange As New SQLCommand
        cmdChange.ConnectionName = "技术文件"
        ' Only change orders with 是否受控 = 1 feed the 更改单号 list; DISTINCT gives one entry per
        ' number.
        cmdChange.CommandText = "SELECT DISTINCT 技术文件更改单号 From {技术文件更改单列表} where 是否受控 = 1"
        Dim dtChange As Foxtable.DataTable = cmdChange.ExecuteReader
        Dim cmbChange As WinForm.ComboBox = e.Form.Controls("更改单号")
        cmbChange.ComboList = dtChange.GetComboListString("技术文件更改单号", "", "")

        Dim cmdModel As New SQLCommand
        cmdModel.ConnectionName = "技术文件"
        cmdModel.CommandText = "SELECT DISTINCT 型号 From {基础清单}"
        Dim dtModel As Foxtable.DataTable = cmdModel.ExecuteReader
        Dim cmbModel As WinForm.ComboBox = e.Form.Controls("型号")
        cmbModel.ComboList = dtModel.GetComboListString("型号", "", "")

        Dim cmdMax As New SQLCommand
        cmdMax.ConnectionName = "技术文件"
        cmdMax.CommandText = "Select Max(前工序序号) From {清单列表}"
        ' The new number is the stored maximum plus one: with a maximum of 41 the row gets 42 and
        ' "WP-KG-JGQ-00042"; Format pads to five digits.
        Dim maxNo As Integer = cmdMax.ExecuteScalar
        GlobalProperties.Tables("清单列表").Current("前工序序号") = maxNo + 1
        GlobalProperties.Tables("清单列表").Current("前工序清单编号") = "WP-KG-JGQ-" & Format(maxNo + 1, "00000")
        ' Saving at once stores this number, so the next form load reads it as the maximum and
        ' continues from it.
        GlobalProperties.Tables("清单列表").Current.Save()

        ' Stored rows carry an _Identify value, so this filter matches none of them and the change
        ' order table starts empty.
        GlobalProperties.DataTables("技术文件更改单列表").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("技术文件更改单列表").Load(True)
    End Sub

    ''''' <summary>
    ''''' 审核人、开发者或管理员取消技术文件更改单受控，清空审核人和批准人
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub Click_695f9ec5(ByVal e As Foxtable.ControlEventArgs)
        ' The reviewer test ignores case; since success clears 审核人, after one cancel only the two
        ' fixed accounts pass this check until a reviewer is set again.
        If GlobalProperties.User.Name = GlobalProperties.Tables("技术文件更改单列表").Current("审核人") OrElse GlobalProperties.User.Name = "开发者" OrElse GlobalProperties.User.Name = "管理员" Then
            ' Unlike the approval path, the row is not locked again here, so it stays editable
            ' after the save.
            GlobalProperties.Tables("技术文件更改单列表").Current.Locked = False
            GlobalProperties.Tables("技术文件更改单列表").Current("是否受控") = False
            ' The query grid is made editable again and the controlled mark hidden, matching an
            ' uncontrolled order.
            GlobalProperties.Tables("技术文件更改单查询窗口_Table1").AllowEdit = True
            e.Form.Controls("受控标志").Visible = False
            GlobalProperties.Tables("技术文件更改单列表").Current("审核人") = Nothing
            GlobalProperties.Tables("技术文件更改单列表").Current("批准人") = Nothing
            GlobalProperties.Tables("技术文件更改单列表").Current.Save()
            GlobalProperties.DataTables("技术文件更改单查询窗口_Table1").Save()
        Else
            MessageBox.Show("你无权取消技术文件更改单受控!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''''' <summary>
    ''''' 点击“加载功能”按钮，加载相应主板可添加的功能
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub Click_6acd2cc9(ByVal e As Foxtable.ControlEventArgs)
        Dim cmbBoard As WinForm.ComboBox = e.Form.Controls("主板型号")
        ' Only the board is required; an empty 可选功能 control gives an empty string, so the filter
        ' then compares 功能 with ''.
        If cmbBoard.Value Is Nothing Then
            MessageBox.Show("请先输入主板型号", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' Pending edits are saved first, because Load(True) replaces the rows held in memory.
            GlobalProperties.DataTables("可选功能").Save()
            ' Replace doubles single quotes, so a value such as O'K becomes 'O''K' inside the
            ' filter string.
            GlobalProperties.DataTables("可选功能").LoadFilter = "[型号] = '" & Replace(e.Form.Controls("主板型号").value & "", "'", "''") & "' and [功能] = '" & Replace(e.Form.Controls("可选功能").value & "", "'", "''") & "'"
            GlobalProperties.DataTables("可选功能").Load(True)
        End If
    End Sub

    ''''' <summary>
    ''''' 删除材料编码为空的行并保存可选功能表
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub Click_6e0717f9(ByVal e As Foxtable.ControlEventArgs)
        ' Blank rows are removed before saving, so lines without a material code are not stored.
        GlobalProperties.DataTables("可选功能").DeleteFor("材料编码 Is null")
        GlobalProperties.DataTables("可选功能").Save()
    End Sub

    ''''' <summary>
    ''''' 单击按钮后，若订单信息完整，弹出“客户清单生成器”窗体
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub Click_6ee77cc1(ByVal e As Foxtable.ControlEventArgs)
        Dim dtpDate As WinForm.DateTimePicker = e.Form.Controls("日期")
        Dim cmbMaker As WinForm.ComboBox = e.Form.Controls("制单人")
        Dim txtOrderNo As WinForm.TextBox = e.Form.Controls("订单号")
        ' All three order fields must have values before the generator form opens; otherwise only
        ' a message is shown.
        If dtpDate.Value Is Nothing OrElse cmbMaker.Value Is Nothing OrElse txtOrderNo.Value Is Nothing Then
            MessageBox.Show("请输入完整的订单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            GlobalProperties.Forms("客户清单生成器").Show(Integer.MaxValue, Integer.MaxValue)
        End If
    End Sub

    ''''' <summary>
    ''''' 窗体加载后，加载主板型号下拉列表，并清空可选功能表的数据
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub AfterLoad_7084ea44(ByVal e As FormEventArgs)
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "技术文件"
        cmd.CommandText = "SELECT DISTINCT 型号 From {基础清单}"
        Dim dt As Foxtable.DataTable = cmd.ExecuteReader
        Dim com As WinForm.ComboBox = e.Form.Controls("主板型号")
        ' The board list is built from the distinct 型号 values in 基础清单.
        com.ComboList = dt.GetComboListString("型号", "", "")

        ' The filter matches no stored rows, so the optional feature grid starts empty on each
        ' opening.
        GlobalProperties.DataTables("可选功能").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("可选功能").Load(True)
    End Sub

    ''''' <summary>
    ''''' 窗体关闭后，清空可选功能表的数据
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub AfterClose_7084ea44(ByVal e As FormEventArgs)
        ' Emptying again after close keeps the rows from the last session out of memory.
        GlobalProperties.DataTables("可选功能").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("可选功能").Load(True)
    End Sub

    ''''' <summary>
    ''''' 窗体关闭前，删除材料编码为空的行并保存可选功能表
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub BeforeClose_7084ea44(ByVal e As FormEventArgs)
        ' BeforeClose runs before AfterClose, so rows are saved before the table is emptied; in
        ' the other order edits would be lost.
        GlobalProperties.DataTables("可选功能").DeleteFor("材料编码 Is null")
        GlobalProperties.DataTables("可选功能").Save()
    End Sub

    ''''' <summary>
    ''''' 选择机型后，如果机型、清单编号或机型描述为空，提示先输入完整清单信息
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub SelectedIndexChanged_74c0914b(ByVal e As Foxtable.ControlEventArgs)
        ' Same completeness check as the other 机型 handlers, for the form this handler is attached
        ' to.
        Dim cmbModel As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txtModelDesc As WinForm.TextBox = e.Form.Controls("机型描述")
        If cmbModel.Value Is Nothing OrElse txtListNo.Value Is Nothing OrElse txtModelDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''''' <summary>
    ''''' 鼠标按下时，如果机型、清单编号或机型描述为空，提示先输入完整清单信息
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub MouseDown_74c0914b(ByVal e As ControlMouseEventArgs)
        ' Mouse-press version of the same three-control check.
        Dim cmbModel As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txtModelDesc As WinForm.TextBox = e.Form.Controls("机型描述")
        If cmbModel.Value Is Nothing OrElse txtListNo.Value Is Nothing OrElse txtModelDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''''' <summary>
    ''''' 将技术文件更改单查询结果导出为 Excel 文件并打开
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub Click_74fa28b1(ByVal e As Foxtable.ControlEventArgs)
        Dim tbl As Table = GlobalProperties.Tables("技术文件更改单查询窗口_Table1")
        Dim xlsBook As New XLS.Book
        Dim sheet As XLS.Sheet = xlsBook.Sheets(0)
        Dim colIndex As Integer
        Dim rowIndex As Integer
        Dim cellCol As Integer
        ' Row 0 of the sheet holds the column names, not captions; data rows are shifted down one,
        ' so grid row 0 goes to sheet row 1.
        For colIndex = 0 To tbl.Cols.Count - 1
            sheet(0, colIndex).Value = tbl.Cols(colIndex).Name
        Next
        For rowIndex = 0 To tbl.Rows.Count - 1
            For cellCol = 0 To tbl.Cols.Count - 1
                ' Cells are copied by column index, so sheet columns follow the grid's column
                ' order.
                sheet(rowIndex + 1, cellCol).Value = tbl.Rows(rowIndex)(cellCol)
            Next
        Next
        ' The folder c:\reports is created when missing, and each export overwrites the previous file.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName("c:\reports\技术文件更改.xls"))
        xlsBook.Save("c:\reports\技术文件更改.xls")
        ' The saved file is opened with the program that the system associates with .xls files.
        Dim proc As New Foxtable.Process
        proc.File = "c:\reports\技术文件更改.xls"
        proc.Start()
    End Sub

    ''''' <summary>
    ''''' 根据发料清单的前工序清单编号，从客户清单填充机芯车间发料表，并计算发料数量
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub Click_77124b99(ByVal e As Foxtable.ControlEventArgs)
        ' The issue table is emptied first, so each click rebuilds it from the rows now in the
        ' issue list grid.
        GlobalProperties.DataTables("机芯车间发料表").DataRows.Clear(True)
        Dim fill As Filler
        Dim rows As List(Of Foxtable.DataRow)
        Dim listRow As Row
        Dim row As Foxtable.DataRow
        For Each listRow In GlobalProperties.Tables("发料清单查询窗口_Table1").Rows
            ' For each issue list row, the customer list is reloaded with only the rows of its
            ' 前工序清单编号.
            GlobalProperties.DataTables("客户清单").LoadFilter = "[清单编号] = '" & Replace(listRow("前工序清单编号") & "", "'", "''") & "'"
            GlobalProperties.DataTables("客户清单").Load(True)
            fill = New Filler
            fill.SourceTable = GlobalProperties.DataTables("客户清单")
            ' Source and target columns pair by position, so 清单编号 in the customer list fills
            ' 前工序清单编号 here.
            fill.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,清单编号"
            fill.DataTable = GlobalProperties.DataTables("机芯车间发料表")
            fill.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,前工序清单编号"
            ' Existing values and duplicates are kept: if two grid rows share a list number, its
            ' materials are appended twice.
            fill.ExcludeExistValue = False
            fill.Distinct = False
            fill.Fill()
            ' Only the rows just filled for this row (no production quantity yet) receive its production quantity.
            rows = GlobalProperties.DataTables("机芯车间发料表").Select("前工序清单编号 = '" & Replace(listRow("前工序清单编号") & "", "'", "''") & "' And 生产数量 Is Null")
            For Each row In rows
                row("生产数量") = listRow("生产数量")
                ' Issue quantity is per-unit quantity times production quantity: 单机量 2 and 生产数量
                ' 150 give 发料数量 300.
                row("发料数量") = row("单机量") * row("生产数量")
            Next
        Next
        GlobalProperties.Tables("机芯车间发料表").Cols("单机量").Visible = True
        GlobalProperties.Tables("机芯车间发料表").Cols("装入位号").Visible = True
        GlobalProperties.Tables("机芯车间发料表").Cols("生产数量").Visible = True
        GlobalProperties.Tables("机芯车间发料表").Cols("前工序清单编号").Visible = True
        GlobalProperties.Tables("机芯车间发料表").Sort = "前工序清单编号"
        ' This assignment sets the final order: by list number, then by 分工 within each list.
        GlobalProperties.Tables("机芯车间发料表").Sort = "前工序清单编号, 分工"
        GlobalProperties.DataTables("机芯车间发料表").Save()
    End Sub

    ''''' <summary>
    ''''' 窗体加载后，加载主板型号下拉列表，并清空基础清单表的数据
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub AfterLoad_77dedfa8(ByVal e As FormEventArgs)
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "技术文件"
        cmd.CommandText = "SELECT DISTINCT 型号 From {基础清单}"
        Dim dt As Foxtable.DataTable = cmd.ExecuteReader
        Dim com As WinForm.ComboBox = e.Form.Controls("主板型号")
        ' The board list comes from the distinct 型号 values in 基础清单, read before that table is
        ' emptied.
        com.ComboList = dt.GetComboListString("型号", "", "")

        ' Loading with this filter leaves the 基础清单 working table empty, so the grid starts without
        ' stored rows.
        GlobalProperties.DataTables("基础清单").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("基础清单").Load(True)
    End Sub

    ''''' <summary>
    ''''' 窗体关闭后，清空基础清单表的数据
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub AfterClose_77dedfa8(ByVal e As FormEventArgs)
        ' After close the table is emptied again, after BeforeClose has already saved the edits.
        GlobalProperties.DataTables("基础清单").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("基础清单").Load(True)
    End Sub

    ''''' <summary>
    ''''' 窗体关闭前，删除材料编码为空的行并保存基础清单表
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub BeforeClose_77dedfa8(ByVal e As FormEventArgs)
        ' Blank rows are dropped before the save, following the same close cycle as the optional
        ' feature form.
        GlobalProperties.DataTables("基础清单").DeleteFor("材料编码 Is null")
        GlobalProperties.DataTables("基础清单").Save()
    End Sub

    ''''' <summary>
    ''''' 保存结构清单后，按结构清单编号重新加载结构清单
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub Click_7ac6610b(ByVal e As Foxtable.ControlEventArgs)
        ' Edits are saved first, because the reload below replaces the rows held in memory.
        GlobalProperties.DataTables("结构清单").Save()
        ' The table is reloaded for the list number in the combo box, so only that list's rows are
        ' shown.
        GlobalProperties.DataTables("结构清单").LoadFilter = "[结构清单编号] = '" & Replace(e.Form.Controls("结构清单编号").value & "", "'", "''") & "'"
        GlobalProperties.DataTables("结构清单").Load(True)
    End Sub

    ''''' <summary>
    ''''' 窗体关闭前，保存并锁定当前清单
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub BeforeClose_7fb7f9fd(ByVal e As FormEventArgs)
        ' The row is locked before it is saved, so the lock is stored.
        GlobalProperties.Tables("清单列表").Current.Locked = True
        GlobalProperties.Tables("清单列表").Current.Save()
    End Sub

    ''''' <summary>
    ''''' 窗体加载后，加载当前前工序清单；未受控时允许编辑并隐藏受控标志，受控时禁止编辑并显示受控标志
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub AfterLoad_80ebec71(ByVal e As FormEventArgs)
        ' Loads only the detail rows whose 清单编号 equals the current list's 前工序清单编号.
        GlobalProperties.Tables("清单查询修改_Table1").Fill("Select * From {前工序清单} where [清单编号] = '" & Replace(GlobalProperties.Tables("清单列表").Current("前工序清单编号") & "", "'", "''") & "'", "技术文件", False)
        ' 功能 and 清单编号 are hidden because BeforeClose fills them for new rows.
        GlobalProperties.Tables("清单查询修改_Table1").Cols("功能").Visible = False
        GlobalProperties.Tables("清单查询修改_Table1").Cols("清单编号").Visible = False
        ' An uncontrolled list unlocks its row and allows grid edits; a controlled one only makes
        ' the grid read-only and leaves the row lock as it is.
        If GlobalProperties.Tables("清单列表").Current("前工序是否受控") = False Then
            GlobalProperties.Tables("清单列表").Current.Locked = False
            GlobalProperties.Tables("清单查询修改_Table1").AllowEdit = True
        Else
            GlobalProperties.Tables("清单查询修改_Table1").AllowEdit = False
        End If
        If GlobalProperties.Tables("清单列表").Current("前工序是否受控") = False Then
            e.Form.Controls("受控标志").Visible = False
        Else
            e.Form.Controls("受控标志").Visible = True
        End If
    End Sub

    ''''' <summary>
    ''''' 窗体关闭后，锁定并保存当前清单
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub AfterClose_80ebec71(ByVal e As FormEventArgs)
        ' Locks the row again after the form closes, pairing with the unlock done on load for an
        ' uncontrolled list.
        GlobalProperties.Tables("清单列表").Current.Locked = True
        GlobalProperties.Tables("清单列表").Current.Save()
    End Sub

    ''''' <summary>
    ''''' 窗体关闭前，删除材料编码为空的行，为新行填写功能和清单编号后保存
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub BeforeClose_80ebec71(ByVal e As FormEventArgs)
        ' Blank rows are deleted first; the remaining rows without a list number are the ones
        ' added in this session.
        GlobalProperties.DataTables("清单查询修改_Table1").DeleteFor("材料编码 Is null")
        Dim rows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("清单查询修改_Table1").Select("清单编号 Is null")
        Dim row As Foxtable.DataRow
        For Each row In rows
            ' New rows get 功能 "总清单" and the current list's number, so the next load's filter on
            ' 清单编号 finds them.
            row("功能") = "总清单"
            row("清单编号") = GlobalProperties.Tables("清单列表").Current("前工序清单编号")
        Next
        GlobalProperties.DataTables("清单查询修改_Table1").Save()
    End Sub

    ''''' <summary>
    ''''' 选择机型后，如果机型、清单编号或机型描述为空，提示先输入完整清单信息
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub SelectedIndexChanged_81a16017(ByVal e As Foxtable.ControlEventArgs)
        ' Same completeness check as the other 机型 selection handlers.
        Dim cmbModel As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txtModelDesc As WinForm.TextBox = e.Form.Controls("机型描述")
        If cmbModel.Value Is Nothing OrElse txtListNo.Value Is Nothing OrElse txtModelDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''''' <summary>
    ''''' 鼠标按下时，如果机型、清单编号或机型描述为空，提示先输入完整清单信息
    ''''' </summary>
    ''''' <param name="e">WinForm 事件参数</param>
    ''''' <remarks></remarks>
    Public Sub MouseDown_81a16017(ByVal e As ControlMouseEventArgs)
        ' Mouse-press version of the same three-control check.
        Dim cmbModel As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txtModelDesc As WinForm.TextBox = e.Form.Controls("机型描述")
        If cmbModel.Value Is Nothing OrElse txtListNo.Value Is Nothing OrElse txtModelDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

End Module
