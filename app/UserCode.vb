' Event handlers for several Foxtable forms that handle production lists, movement production
' plans, technical change orders and a printed issue sheet. Most handlers read form controls by
' name, then reload a DataTable through LoadFilter and Load(True), or add, lock and save rows in
' the shared Tables collection. Current rows carry state from one step to the next, so a handler
' may move Position or call AddNew before it reads Current. Option Compare Text makes the string
' comparisons in this module, such as the user name and group checks, ignore case.
Option Compare Text
Imports C1.C1Preview
Imports Foxtable

Partial Public Module UserCode
    '------------------此文件用于编写窗体本身的事件------------------

    Public Sub Click_0080941a(ByVal e As Foxtable.ControlEventArgs)
        ' The null-conditional returns Nothing when 清单列表 has no current row. Comparing with
        ' Nothing through late binding is also True for a null or empty value, so all three cases
        ' show the message and stop before the query form opens.
        If Tables("清单列表").Current?("前工序清单编号") = Nothing Then
            MessageBox.Show("此订单无前工序清单", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Forms("清单查询修改").Show(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_00acddec(ByVal e As Foxtable.ControlEventArgs)
        ' Nothing is created without a production date, because every generated plan row copies
        ' it.
        If e.Form.Controls("生产日期").value IsNot Nothing Then
            ' Single quotes in the order number are doubled so the value stays inside the filter
            ' literal, e.g. AB'1 becomes [订单号] = 'AB''1'.
            DataTables("清单列表").LoadFilter = "[订单号] = '" & Replace(e.Form.Controls("订单编号").value & "", "'", "''") & "'"
            DataTables("清单列表").Load(True)
            If Tables("清单列表").Rows.Count > 0 Then
                Dim Row As Foxtable.Row
                ' Each list row of the order yields one plan row, so an order with three list rows
                ' adds three plan rows that share the form's date and quantity.
                For Each Row In Tables("清单列表").Rows
                    ' AddNew makes the new row Current, which the following assignments rely on.
                    Tables("机芯生产计划表").AddNew()
                    Tables("机芯生产计划表").Current("生产日期") = e.Form.Controls("生产日期").value
                    Tables("机芯生产计划表").Current("订单号") = Row("订单号")
                    Tables("机芯生产计划表").Current("前工序清单编号") = Row("前工序清单编号")
                    Tables("机芯生产计划表").Current("前工序是否受控") = Row("前工序是否受控")
                    Tables("机芯生产计划表").Current("技术文件更改单号") = Row("技术文件更改单号")
                    Tables("机芯生产计划表").Current("生产数量") = e.Form.Controls("生产数量").value
                    ' Each row is locked and saved as soon as it is filled, so every generated
                    ' plan row is stored and read-only before the next AddNew moves Current.
                    Tables("机芯生产计划表").Current.Locked = True
                    Tables("机芯生产计划表").Current.Save()
                Next
            End If
            ' The reload keeps only rows whose [_Identify] is null, so any row carrying that
            ' column's value is dropped from 清单列表 after the plan rows are created.
            DataTables("清单列表").LoadFilter = "[_Identify] is null"
            DataTables("清单列表").Load(True)
        Else
            MessageBox.Show("请先输入生产日期", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Public Sub Click_01aa2634(ByVal e As Foxtable.ControlEventArgs)
        ' The row's creator is always refused. Anyone else needs the engineer group or one of the
        ' two named accounts, and the empty branches mark those as allowed.
        If User.Name <> Tables("技术文件更改单列表").Current("制单人") Then
            If User.Group = "技术部_工程师" OrElse User.Name = "开发者" Then
            ElseIf User.Name = "管理员" Then
            Else
                MessageBox.Show("你没有权限将技术文件更改单受控!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The row is unlocked first so the control flag and the approval fields below can be
            ' written, then it is locked again before saving.
            Tables("技术文件更改单列表").Current.Locked = False
            Tables("技术文件更改单列表").Current("是否受控") = True
            ' Detail rows with no material code are deleted. Of the rows left, those without a
            ' change number are tagged with this order's number and a fixed function text, so they
            ' are stored against it.
            DataTables("技术文件更改单查询窗口_Table1").DeleteFor("材料编码 Is null")
            Dim lst As List(Of Foxtable.DataRow) = DataTables("技术文件更改单查询窗口_Table1").Select("更改单号 Is null")
            Dim rw As Foxtable.DataRow
            For Each rw In lst
                rw("功能") = "配管参数/客户要求"
                rw("更改单号") = Tables("技术文件更改单列表").Current("技术文件更改单号")
            Next
            Tables("技术文件更改单列表").Current("审核人") = User.Name
            Tables("技术文件更改单列表").Current("批准人") = User.Name
            ' Editing the detail grid is turned off once the order is controlled.
            Tables("技术文件更改单查询窗口_Table1").AllowEdit = False
            Tables("技术文件更改单列表").Current.Locked = True
            e.Form.Controls("受控标志").Visible = True
            ' The header row is saved before its detail table.
            Tables("技术文件更改单列表").Current.Save()
            DataTables("技术文件更改单查询窗口_Table1").Save()
        Else
            MessageBox.Show("制单人不能将技术文件更改单受控!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
    End Sub

    ''' <summary>
    ''' Returns silently only when 机型, 清单编号 and 机型描述 all hold values. If 机型 and 清单编号 are filled but
    ''' 机型描述 is empty, the ElseIf branch falls through to the message.
    ''' </summary>
    Public Sub SelectedIndexChanged_054916cb(ByVal e As Foxtable.ControlEventArgs)
        Dim cmb As Foxtable.WinForm.ComboBox = e.Form.Controls("机型")
        Dim qd As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim jxms As Foxtable.WinForm.TextBox = e.Form.Controls("机型描述")

        If cmb.Value Is Nothing OrElse qd.Value Is Nothing Then
        ElseIf jxms.Value Is Nothing Then
        Else
            Return
        End If
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Makes the same three-control check as the selection handler, run on mouse down, so the
    ''' prompt appears before a choice is made.
    ''' </summary>
    Public Sub MouseDown_054916cb(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim cmb As Foxtable.WinForm.ComboBox = e.Form.Controls("机型")
        Dim qd As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim jxms As Foxtable.WinForm.TextBox = e.Form.Controls("机型描述")

        If cmb.Value Is Nothing OrElse qd.Value Is Nothing Then
        ElseIf jxms.Value Is Nothing Then
        Else
            Return
        End If
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Same completeness check as the other handlers, bound to a different control.
    ''' </summary>
    Public Sub SelectedIndexChanged_077d50ab(ByVal e As Foxtable.ControlEventArgs)
        Dim cmb As Foxtable.WinForm.ComboBox = e.Form.Controls("机型")
        Dim qd As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim jxms As Foxtable.WinForm.TextBox = e.Form.Controls("机型描述")

        If cmb.Value Is Nothing OrElse qd.Value Is Nothing Then
        ElseIf jxms.Value Is Nothing Then
        Else
            Return
        End If
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Same completeness check, run on mouse down for that control.
    ''' </summary>
    Public Sub MouseDown_077d50ab(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim cmb As Foxtable.WinForm.ComboBox = e.Form.Controls("机型")
        Dim qd As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim jxms As Foxtable.WinForm.TextBox = e.Form.Controls("机型描述")

        If cmb.Value Is Nothing OrElse qd.Value Is Nothing Then
        ElseIf jxms.Value Is Nothing Then
        Else
            Return
        End If
        MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Sub Click_085d4965(ByVal e As Foxtable.ControlEventArgs)
        ' Builds a print preview in layout order: a title, a date line, a plan table, then an
        ' issue table, each appended to the document body in turn.
        Dim Doc As New PrintDoc()
        Doc.PageSetting.LeftMargin = 5
        Doc.PageSetting.RightMargin = 5
        Doc.PageSetting.TopMargin = 10
        Doc.PageSetting.BottomMargin = 5

        Dim m_Text As New RenderText
        m_Text.Text = "机芯车间发料表"
        m_Text.Style.Font = New Font("宋体", 24, FontStyle.Bold)
        m_Text.Style.TextAlignHorz = AlignHorzEnum.Center
        Doc.Body.Children.Add(m_Text)

        Dim m_Area As New RenderArea
        m_Area.Stacking = StackingRulesEnum.InlineLeftToRight '横向排放

        m_Text = New RenderText
        m_Text.Text = e.Form.Controls("Label1").TEXT
        m_Text.Width = 30
        m_Text.Style.Spacing.Top = 10
        m_Text.Style.Spacing.Bottom = 2
        m_Text.Style.Spacing.Left = 5
        m_Text.Style.Spacing.Right = 1
        m_Text.Style.TextAlignHorz = AlignHorzEnum.Far
        m_Text.Style.TextAlignVert = AlignVertEnum.Center
        m_Area.Children.Add(m_Text)

        ' The date is shown in a bordered box beside the caption text taken from Label1.
        m_Text = New RenderText
        m_Text.Text = e.Form.Controls("生产日期").Value
        m_Text.Width = 40
        m_Text.Style.Spacing.Top = 10
        m_Text.Style.Spacing.Bottom = 2
        m_Text.Style.Spacing.Left = 1
        m_Text.Style.Spacing.Right = 2
        m_Text.Style.TextIndent = 2
        m_Text.Style.TextAlignHorz = AlignHorzEnum.Near
        m_Text.Style.TextAlignVert = AlignVertEnum.Center
        m_Text.Style.Borders.All = New LineDef(0.2, System.Drawing.Color.Black)
        m_Area.Children.Add(m_Text)

        Doc.Body.Children.Add(m_Area)

        m_Area = New RenderArea
        m_Area.Stacking = StackingRulesEnum.InlineLeftToRight '横向排放

        m_Text = New RenderText
        m_Text.Text = "生产计划:"
        m_Text.Width = 30
        m_Text.Style.Spacing.Top = 2
        m_Text.Style.Spacing.Bottom = 2
        m_Text.Style.Spacing.Left = 5
        m_Text.Style.Spacing.Right = 1
        m_Text.Style.TextAlignHorz = AlignHorzEnum.Near
        m_Text.Style.TextAlignVert = AlignVertEnum.Center
        m_Area.Children.Add(m_Text)

        Doc.Body.Children.Add(m_Area)

        ' Column 0 of each printed table is a running serial number, and the visible grid columns
        ' fill columns 1 onward in grid order. With three visible columns and two rows, cells
        ' (0,1) to (0,3) hold the column names, and column 0 holds 序号, 1 and 2.
        Dim m_Table As New RenderTable
        Dim tb As Foxtable.Table
        tb = Tables("发料清单查询窗口_Table1")
        ' Only visible columns are printed, so hiding a column in the grid removes it from the
        ' report.
        Dim collist As New List(Of String)
        For Each col As Foxtable.Col In tb.Cols
            If col.Visible = True Then
                collist.Add(col.Name)
            End If
        Next
        ' Splits the table horizontally across pages when it is too wide for one page.
        m_Table.SplitHorzBehavior = SplitBehaviorEnum.SplitIfNeeded
        m_Table.Style.Font = tb.Font

        Dim i As Integer
        For i = 1 To collist.Count
            m_Table.Cells(0, i).Text = collist(i - 1)
            m_Table.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Center
            m_Table.Cols(0).Width = 10
            m_Table.Cols(1).Width = 20
            m_Table.Cols(2).Width = 50
            m_Table.Cols(3).Width = 35
            m_Table.Cols(4).Width = 35
            m_Table.Cols(5).Width = 20
            Dim j As Integer
            For j = 0 To tb.Rows.Count - 1
                m_Table.Cells(0, 0).Text = "序号"
                m_Table.Cells(j + 1, 0).Text = j + 1
                ' Grid row j is written to table row j + 1, because row 0 holds the headers.
                m_Table.Cells(j + 1, i).Text = tb.Rows(j)(collist(i - 1))
            Next
        Next
        m_Table.Style.GridLines.All = New LineDef(Color.Gray)
        m_Table.CellStyle.Spacing.All = 0.5
        m_Table.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center
        ' Marks row 0 as a header group so it repeats at the top of every printed page.
        m_Table.RowGroups(0, 1).Header = TableHeaderEnum.All
        m_Table.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
        m_Table.Cols(3).Style.TextAlignHorz = AlignHorzEnum.Center
        m_Table.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
        m_Table.Cols(5).Style.TextAlignHorz = AlignHorzEnum.Center
        m_Table.Cols(6).Style.TextAlignHorz = AlignHorzEnum.Center
        Doc.Body.Children.Add(m_Table)

        m_Area = New RenderArea
        m_Area.Stacking = StackingRulesEnum.InlineLeftToRight '横向排放

        m_Text = New RenderText
        m_Text.Text = "发料清单:"
        m_Text.Width = 30
        m_Text.Style.Spacing.Top = 5
        m_Text.Style.Spacing.Bottom = 2
        m_Text.Style.Spacing.Left = 5
        m_Text.Style.Spacing.Right = 1
        m_Text.Style.TextAlignHorz = AlignHorzEnum.Near
        m_Text.Style.TextAlignVert = AlignVertEnum.Center
        m_Area.Children.Add(m_Text)

        Doc.Body.Children.Add(m_Area)

        ' The second table repeats the same layout, using the visible columns of 机芯车间发料表.
        m_Table = New RenderTable
        Dim tb1 As Foxtable.Table
        tb1 = Tables("机芯车间发料表")
        Dim collist1 As New List(Of String)
        For Each col As Foxtable.Col In tb1.Cols
            If col.Visible = True Then
                collist1.Add(col.Name)
            End If
        Next
        m_Table.SplitHorzBehavior = SplitBehaviorEnum.SplitIfNeeded
        m_Table.Style.Font = tb1.Font

        For i = 1 To collist1.Count
            m_Table.Cells(0, i).Text = collist1(i - 1)
            m_Table.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Center
            m_Table.Cols(0).Width = 10
            m_Table.Cols(1).Width = 26
            m_Table.Cols(2).Width = 28
            m_Table.Cols(4).Width = 15
            m_Table.Cols(5).Width = 30
            m_Table.Cols(6).Width = 10
            m_Table.Cols(7).Width = 10
            m_Table.Cols(8).Width = 10
            Dim j As Integer
            For j = 0 To tb1.Rows.Count - 1
                m_Table.Cells(0, 0).Text = "序号"
                m_Table.Cells(j + 1, 0).Text = j + 1
                m_Table.Cells(j + 1, i).Text = tb1.Rows(j)(collist1(i - 1))
            Next
        Next

        m_Table.Style.GridLines.All = New LineDef(Color.Gray)
        m_Table.CellStyle.Spacing.All = 0.5
        m_Table.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center
        m_Table.RowGroups(0, 1).Header = TableHeaderEnum.All
        m_Table.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
        m_Table.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
        m_Table.Cols(6).Style.TextAlignHorz = AlignHorzEnum.Center
        Doc.Body.Children.Add(m_Table)

        Doc.Preview()
    End Sub

    Public Sub SelectedIndexChanged_09368a96(ByVal e As Foxtable.ControlEventArgs)
        ' Looks up the first mapping row whose front-housing model equals the current list row's
        ' 机壳型号. If there is no match, the combo lists stay unchanged.
        Dim Row As Foxtable.DataRow = DataTables("机壳结构清单对应表").Find("[前壳型号] = '" & Replace(Tables("清单列表").Current("机壳型号") & "", "'", "''") & "'", "", 0)
        If Row Is Nothing Then
        Else
            ' Position is moved to the match so that Current in the reads below refers to that
            ' mapping row.
            Tables("机壳结构清单对应表").Position = Tables("机壳结构清单对应表").FindRow(Row)
            ' The structure list must be loaded before the combo lists are built, since
            ' GetComboListString reads only the loaded rows.
            DataTables("结构清单").LoadFilter = "[结构清单编号] = '" & Replace(Tables("机壳结构清单对应表").Current("结构清单编号") & "", "'", "''") & "'"
            DataTables("结构清单").Load(True)

            Dim cmbhkxh As Foxtable.WinForm.ComboBox = e.Form.Controls("后壳型号")
            Dim cmbpjxh As Foxtable.WinForm.ComboBox = e.Form.Controls("排键型号")
            Dim cmban As Foxtable.WinForm.ComboBox = e.Form.Controls("按钮型号")
            Dim cmbavxh As Foxtable.WinForm.ComboBox = e.Form.Controls("AV板型号")
            Dim cmblbxh As Foxtable.WinForm.ComboBox = e.Form.Controls("喇叭型号")
            Dim cmbpzxxh As Foxtable.WinForm.ComboBox = e.Form.Controls("偏转线型号")
            Dim cmbzcjxh As Foxtable.WinForm.ComboBox = e.Form.Controls("显像管支撑架型号")
            Dim cmbzjjxh As Foxtable.WinForm.ComboBox = e.Form.Controls("CRT支架型号")
            Dim cmbpmxh As Foxtable.WinForm.ComboBox = e.Form.Controls("泡沫型号")

            '机壳支座
            cmbhkxh.ComboList = DataTables("机壳结构清单对应表").GetComboListString("后壳型号", "[结构清单编号] = '" & Replace(Tables("机壳结构清单对应表").Current("结构清单编号") & "", "'", "''") & "'", "")

            '排键组件
            cmbpjxh.ComboList = DataTables("结构清单").GetComboListString("型号规格", "[材料名称] = '排键'", "")
            '按键组件
            cmban.ComboList = DataTables("结构清单").GetComboListString("型号规格", "[材料名称] = '电源开关按钮'", "")
            'AV组件
            cmbavxh.ComboList = DataTables("结构清单").GetComboListString("型号规格", "[材料名称] = 'AV板'", "")

            'TV组件
            cmblbxh.ComboList = DataTables("结构清单").GetComboListString("型号规格", "[材料名称] = '喇叭'", "")

            ' Each component combo lists the 型号规格 values of structure rows whose 材料名称 equals one
            ' fixed material name.
            cmbpzxxh.ComboList = DataTables("结构清单").GetComboListString("型号规格", "[材料名称] = '偏转线'", "")
            cmbzcjxh.ComboList = DataTables("结构清单").GetComboListString("型号规格", "[材料名称] = '显像管支撑架'", "")
            cmbzjjxh.ComboList = DataTables("结构清单").GetComboListString("型号规格", "[材料名称] = 'CRT支架'", "")
            '泡沫组件
            cmbpmxh.ComboList = DataTables("结构清单").GetComboListString("型号规格", "[材料名称] = '泡沫'", "")

        End If
    End Sub

    Public Sub ValueChanged_0a339f1d(ByVal e As Foxtable.ControlEventArgs)
        ' Reloads the plan table with only the rows for the selected date. Quotes in the date text
        ' are doubled the same way as the order number filter.
        DataTables("机芯生产计划表").LoadFilter = "[生产日期] = '" & Replace(e.Form.Controls("生产日期").value & "", "'", "''") & "'"
        DataTables("机芯生产计划表").Load(True)
    End Sub

    ''' <summary>
    ''' A blank row is added as soon as the form loads, so Current on 清单列表 is a new entry the
    ''' controls can fill.
    ''' </summary>
    Public Sub AfterLoad_0b171359(ByVal e As Foxtable.FormEventArgs)
        '新增生产条目
        Tables("清单列表").AddNew()
    End Sub

End Module
