' Builds a printable technical-document change form from this form's controls and a grid, and
' previews it. Other handlers export a grid to an Excel file and open it, remove a list's
' controlled status for permitted users, and reload tables with an [_Identify]-is-null filter
' before adding new rows. The handlers share no state and can run in any order. The only link
' between them is the 受控标志 control: Click_4cf501db hides it, and the print handler adds the stamp
' image only while it is visible. With Option Compare Text, string comparisons with = ignore case,
' including the user-name checks.
Option Compare Text
Imports Foxtable
Imports Foxtable.WinForm
Imports C1.C1Preview

Partial Module UserCode
    ''' <summary>
    ''' Adds each element to doc.Body in order, so the order of the Add calls is the printed order
    ''' from top to bottom.
    ''' </summary>
    Public Sub Click_4c870695(ByVal e As Foxtable.ControlEventArgs)
        Dim doc As PrintDoc
        doc = New PrintDoc
        '设置页边距
        doc.PageSetting.LeftMargin = 5
        doc.PageSetting.RightMargin = 5
        doc.PageSetting.TopMargin = 10
        doc.PageSetting.BottomMargin = 5

        '公司名字

        Dim t1 As RenderText
        t1 = New RenderText
        t1.Text = "示范制造厂"
        t1.Style.Font = New Font("宋体", 24, FontStyle.Bold)
        '设置标题居中
        t1.Style.TextAlignHorz = AlignHorzEnum.Center
        '把文本添加到Body中
        doc.Body.Children.Add(t1)


        Dim t As RenderText
        t = New RenderText
        t.Text = "技术文件更改单"
        t.Style.Font = New Font("宋体", 24, FontStyle.Bold)

        '设置标题居中
        t.Style.TextAlignHorz = AlignHorzEnum.Center
        '把文本添加到Body中
        doc.Body.Children.Add(t)

        t = New RenderText

        Dim myreport As RenderTable
        myreport = New RenderTable()
        '打印日期
        Dim SQL As SQLCommand = New SQLCommand
        SQL.ConnectionName = "技术文件"
        ' The print date comes from the 技术文件 database server's clock through GetDate(), not from
        ' the local machine.
        SQL.CommandText = "Select GetDate()"

        Dim da As DateTime
        da = SQL.ExecuteScalar
        ' Dropping the time part makes the date-to-string conversion print only the date, because
        ' VB omits a midnight time (for example 2:15 PM becomes the date alone).
        da = da.Date
        myreport.Cells(0, 0).Text = "打印时间:" & da
        '编号
        myreport.Cells(0, 1).Text = "JH-QR-KG-016A          第[PageNo]页,共[PageCount]页"

        myreport.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Near
        myreport.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Far

        myreport.Style.FontSize = 8

        ' This two-cell table becomes the footer on every page: the print date is aligned left
        ' (Near) and the form number and page count right (Far).
        doc.PageFooter = myreport


        '单号/机型描述
        Dim area As RenderArea
        area = New RenderArea
        ' InlineLeftToRight puts the children side by side, so each area prints as one row of
        ' label and value pairs: 30+40+30+50 width units plus spacing.
        area.Stacking = StackingRulesEnum.InlineLeftToRight

        t = New RenderText
        t.Text = e.Form.Controls("Label1").TEXT
        t.Width = 30
        t.Style.Spacing.Top = 10
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 5
        t.Style.Spacing.Right = 1
        t.Style.TextAlignHorz = AlignHorzEnum.Far
        t.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(t)

        t = New RenderText
        ' Unbordered cells take a label control's TEXT, and bordered cells with TextIndent 2 take
        ' an input control's Value, so each value prints in a box after its caption.
        t.Text = e.Form.Controls("日期").Value
        t.Width = 40
        t.Style.Spacing.Top = 10
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 1
        t.Style.Spacing.Right = 2
        t.Style.TextIndent = 2
        t.Style.TextAlignHorz = AlignHorzEnum.Near
        t.Style.TextAlignVert = AlignVertEnum.Center
        t.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(t)


        t = New RenderText
        t.Text = e.Form.Controls("Label2").TEXT
        t.Width = 30
        t.Style.Spacing.Top = 10
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 2
        t.Style.Spacing.Right = 1
        t.Style.TextAlignHorz = AlignHorzEnum.Far
        t.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(t)


        t = New RenderText
        t.Text = e.Form.Controls("单号").Value
        t.Width = 50
        t.Style.Spacing.Top = 10
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 1
        t.Style.Spacing.Right = 10
        t.Style.TextIndent = 2
        t.Style.TextAlignHorz = AlignHorzEnum.Near
        t.Style.TextAlignVert = AlignVertEnum.Center
        t.Style.Borders.All = New LineDef(0.2, Color.Black)


        area.Children.Add(t)

        doc.Body.Children.Add(area)

        '制单人/审核人/日期
        area = New RenderArea
        area.Stacking = StackingRulesEnum.InlineLeftToRight

        t = New RenderText
        t.Text = e.Form.Controls("Label3").TEXT
        t.Width = 30
        t.Style.Spacing.Top = 2
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 5
        t.Style.Spacing.Right = 1
        t.Style.TextAlignHorz = AlignHorzEnum.Far
        t.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(t)

        t = New RenderText
        t.Text = e.Form.Controls("制单人").Value
        t.Width = 40
        t.Style.Spacing.Top = 2
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 1
        t.Style.Spacing.Right = 2
        t.Style.TextIndent = 2
        t.Style.TextAlignHorz = AlignHorzEnum.Near
        t.Style.TextAlignVert = AlignVertEnum.Center
        t.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(t)

        t = New RenderText
        t.Text = e.Form.Controls("Label4").TEXT
        t.Width = 30
        t.Style.Spacing.Top = 2
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 2
        t.Style.Spacing.Right = 1
        t.Style.TextAlignHorz = AlignHorzEnum.Far
        t.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(t)


        t = New RenderText
        t.Text = e.Form.Controls("审核人").Value
        t.Width = 50
        ' Only some value boxes get a fixed Height of 8.5; the others size to their content.
        t.Height = 8.5
        t.Style.Spacing.Top = 2
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 1
        t.Style.Spacing.Right = 10
        t.Style.TextIndent = 2
        t.Style.TextAlignHorz = AlignHorzEnum.Near
        t.Style.TextAlignVert = AlignVertEnum.Center
        t.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(t)

        doc.Body.Children.Add(area)

        '批准人
        area = New RenderArea
        area.Stacking = StackingRulesEnum.InlineLeftToRight

        t = New RenderText
        t.Text = e.Form.Controls("Label5").TEXT
        t.Width = 30
        t.Style.Spacing.Top = 2
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 5
        t.Style.Spacing.Right = 1
        t.Style.TextAlignHorz = AlignHorzEnum.Far
        t.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(t)

        t = New RenderText
        t.Text = e.Form.Controls("批准人").Value
        t.Width = 40
        t.Height = 8.5
        t.Style.Spacing.Top = 2
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 1
        t.Style.Spacing.Right = 2
        t.Style.TextIndent = 2
        t.Style.TextAlignHorz = AlignHorzEnum.Near
        t.Style.TextAlignVert = AlignVertEnum.Center
        t.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(t)

        doc.Body.Children.Add(area)

        area = New RenderArea
        area.Stacking = StackingRulesEnum.InlineLeftToRight

        t = New RenderText
        t.Text = e.Form.Controls("Label6").TEXT

        t.Width = 30
        t.Style.Spacing.Top = 5
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 5
        t.Style.Spacing.Right = 1
        t.Style.TextAlignHorz = AlignHorzEnum.Near
        t.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(t)


        doc.Body.Children.Add(area)
        '受控标志
        If e.Form.Controls("受控标志").Visible = True Then
            Dim stamp As RenderImage
            stamp = New RenderImage()
            stamp.Image = Foxtable.GlobalProperties.GetImage("受控标志2.JPG")
            ' The stamp gets explicit X and Y values instead of only following the inline flow, so
            ' it sits at a fixed spot near the header rows.
            stamp.X = 150
            stamp.Y = 35
            stamp.Width = 54
            stamp.Height = 23
            '添加到报表
            doc.Body.Children.Add(stamp)
        End If


        '清单明细表
        myreport = New RenderTable()


        ' The detail table prints rows from the 技术文件更改单查询窗口_Table1 grid, not from the database.
        Dim tb As Table = GlobalProperties.Tables("技术文件更改单查询窗口_Table1")

        Dim columns As List(Of String) = New List(Of String)


        ' Only visible grid columns are printed, in grid order, so hidden columns never reach the
        ' printout.
        For Each cl As Col In tb.Cols
            If cl.Visible Then
                columns.Add(cl.Name)
            End If
        Next


        ' Always lets a table wider than the page split horizontally across pages instead of being
        ' clipped.
        myreport.SplitHorzBehavior = SplitBehaviorEnum.Always
        myreport.Style.Font = tb.Font
        Dim i As Integer, r As Integer

        '设置标题


        For i = 1 To columns.Count
            ' Table column 0 is kept for the sequence number, so grid column i-1 goes to table
            ' column i; with visible columns A and B, A goes to column 1 and B to column 2.
            myreport.Cells(0, i).Text = columns(i - 1)
            myreport.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Center
            ' These fixed widths are set again on every pass; column 3 gets no fixed width, and
            ' columns 7 and up keep the default.
            myreport.Cols(0).Width = 10
            myreport.Cols(1).Width = 26
            myreport.Cols(2).Width = 28
            myreport.Cols(4).Width = 13
            myreport.Cols(5).Width = 50
            myreport.Cols(6).Width = 10
            ' Row 0 is the header, so grid row r goes to table row r+1, and the first data row
            ' shows sequence number 1.
            For r = 0 To tb.Rows.Count - 1
                myreport.Cells(0, 0).Text = "序号"

                myreport.Cells(r + 1, 0).Text = r + 1

                myreport.Cells(r + 1, i).Text = tb.Rows(r).Item(columns(i - 1))

            Next r
        Next i

        '设置表格里面所有线条效果
        myreport.Style.GridLines.All = New LineDef(Drawing.Color.Gray)

        '设置单元格与内容的距离
        myreport.CellStyle.Spacing.All = 0.5

        '让表格跟标题一起出现（标题居中）
        myreport.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center

        '标题设置重复，当表格跨页时每页都有标题
        myreport.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All

        '序号列居中
        myreport.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
        ' Columns 4 and 6 are centered like the sequence column; the other columns keep the
        ' default alignment.
        myreport.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
        myreport.Cols(6).Style.TextAlignHorz = AlignHorzEnum.Center

        doc.Body.Children.Add(myreport)


        area = New RenderArea
        area.Stacking = StackingRulesEnum.InlineLeftToRight

        t = New RenderText
        t.Text = e.Form.Controls("Label7").TEXT
        t.Width = 30
        t.Style.Spacing.Top = 5
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 5
        t.Style.Spacing.Right = 1
        t.Style.TextAlignHorz = AlignHorzEnum.Near
        t.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(t)


        doc.Body.Children.Add(area)

        area = New RenderArea
        area.Stacking = StackingRulesEnum.InlineLeftToRight

        t = New RenderText
        ' The free-text requirement is one wide 200-unit block under the 技术要求 caption.
        t.Text = e.Form.Controls("技术要求").TEXT
        t.Width = 200
        t.Style.TextAlignHorz = AlignHorzEnum.Near

        area.Children.Add(t)

        doc.Body.Children.Add(area)
        '预览
        doc.Preview()


    End Sub
    Public Sub Click_4cf501db(ByVal e As Foxtable.ControlEventArgs)
        ' Only the user stored as 后工序审核人 on the current 清单列表 row, or users named 开发者 or 管理员, may
        ' remove controlled status; anyone else gets a message and nothing changes.
        If GlobalProperties.User.Name = GlobalProperties.Tables("清单列表").Current("后工序审核人") OrElse GlobalProperties.User.Name = "开发者" OrElse GlobalProperties.User.Name = "管理员" Then

            ' The row is unlocked before it is changed, and the grid is opened for editing.
            GlobalProperties.Tables("清单列表").Current.Locked = False
            GlobalProperties.Tables("清单列表").Current("后工序是否受控") = False
            GlobalProperties.Tables("后工序清单查询修改_Table1").AllowEdit = True
            ' Hiding the stamp control also keeps the print handler from adding the stamp image.
            e.Form.Controls("受控标志").Visible = False
            ' The reviewer and approver are cleared, so the list must be reviewed again before it
            ' can be controlled again.
            GlobalProperties.Tables("清单列表").Current("后工序审核人") = Nothing
            GlobalProperties.Tables("清单列表").Current("后工序批准人") = Nothing
            e.Form.Controls("机型描述").Enabled = True
            '保存
            GlobalProperties.Tables("清单列表").Current.Save()
            GlobalProperties.DataTables("后工序清单查询修改_Table1").Save()

        Else
            MessageBox.Show("你无权取消清单受控!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub

    Public Sub Click_4e25e112(ByVal e As Foxtable.ControlEventArgs)
        Dim t As Table = GlobalProperties.Tables("清单查询修改_Table1")
        Dim book As XLS.Book = New XLS.Book
        Dim sht As XLS.Sheet = book.Sheets(0)
        Dim i, r As Integer
        '网格标头
        For i = 0 To t.Cols.Count - 1
            ' Sheet row 0 holds column names, so grid row r is written to sheet row r+1.
            sht(0, i).Value = t.Cols(i).Name
        Next i
        '网格数据
        For r = 0 To t.Rows.Count - 1
            For i = 0 To t.Cols.Count - 1
                ' Columns are read by index, so every grid column is exported, including hidden
                ' ones, unlike the print layout.
                sht(r + 1, i).Value = t.Rows(r).Item(i)
            Next
        Next
        '保存

        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName("c:\reports\前工序.xls"))
        book.Save("c:\reports\前工序.xls")
        Dim proc As New Process
        ' Starting a process on the .xls path opens it with the program associated with that file
        ' type.
        proc.File = "c:\reports\前工序.xls"
        proc.Start()

    End Sub
    Public Sub Click_4e957d7c(ByVal e As Foxtable.ControlEventArgs)

        ' A model must be chosen first; an empty combo box has a Value of Nothing and only shows a
        ' prompt.
        Dim 主板型号 As WinForm.ComboBox = e.Form.Controls("主板型号")

        '为空，
        If 主板型号.Value Is Nothing Then

            MessageBox.Show("请先输入主板型号", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else

            '不为空

            GlobalProperties.DataTables("可选功能").Save()
            ' Pending edits are saved before the filter changes and the table is reloaded. The
            ' filter loads only rows whose [_Identify] is null, then 100 new rows are added for
            ' entry.
            GlobalProperties.DataTables("可选功能").LoadFilter = "[_Identify] Is null"
            GlobalProperties.DataTables("可选功能").Load(True)
            GlobalProperties.Tables("可选功能").AddNew(100)
        End If
    End Sub
    Public Sub AfterLoad_4ee87c0f(ByVal e As Foxtable.FormEventArgs)

        ' On form load this option button starts checked, and 清单列表 is reloaded with the same
        ' [_Identify]-is-null filter.
        e.Form.Controls("单选订单号").checked = True

        GlobalProperties.DataTables("清单列表").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("清单列表").Load(True)
    End Sub
End Module
