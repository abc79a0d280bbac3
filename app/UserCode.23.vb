' Three form event handlers live here, and Option Compare Text makes string comparisons in the
' module case-insensitive. The print handler builds a Foxtable PrintDoc from top to bottom and
' sends it to the printer. It adds two centred title lines, a footer stamped with the database
' server's date, and four inline rows that pair form captions with bordered value boxes. It then
' adds an optional stamp image and a table copied from the visible columns of 清单查询修改_Table1. The
' mouse-down handler only warns when any of three inputs holds Nothing, and the export handler
' writes every column and row of 订单成本计算临时表 to an Excel file at a fixed path and opens it.
Option Compare Text
Imports Foxtable
Imports C1.C1Preview
Imports Foxtable.XLS

Partial Public Module UserCode

#Region "按钮[打印清单]的Click事件,双击进入代码编辑"
    'Start Cut and fill area -20-08-07 19:01:22-  Do not type or edit lines below this one.
    Public Sub Click_b6af89f9(ByVal e As Foxtable.ControlEventArgs)
        'End Cut and fill area -20-08-07 19:01:22-  Do not type or edit lines above this one.
        '在此处输入事件代码，请勿修改或移除上面一行代码
        Dim doc As New Foxtable.PrintDoc
        ' Margins are set before any content is added, because they fix the printable width that
        ' the inline rows and table columns below must fit into.
        doc.PageSetting.LeftMargin = 5
        doc.PageSetting.RightMargin = 5
        doc.PageSetting.TopMargin = 10
        doc.PageSetting.BottomMargin = 5


        '标题段
        Dim h As New RenderText
        ' Body children stack top to bottom in the order they are added, so the titles print above
        ' the field rows and the table.
        h.Text = "示范工业集团"
        h.Style.Font = New Font("宋体", 24, FontStyle.Bold)
        h.Style.TextAlignHorz = AlignHorzEnum.Center
        doc.Body.Children.Add(h)

        ' A new object is created rather than editing h again, because the previous one is already
        ' in the body and changing it would change the printed title.
        h = New RenderText
        h.Text = "前工序工艺清单"
        h.Style.Font = New Font("宋体", 24, FontStyle.Bold)
        h.Style.TextAlignHorz = AlignHorzEnum.Center
        doc.Body.Children.Add(h)

        Dim tb As New RenderTable
        '页眉页脚
        Dim cmd As New SQLCommand
        ' The date comes from the server via GetDate() on the 技术文件 connection, not from the local
        ' clock; .Date then drops the time part, and the implicit Object-to-Date conversion throws
        ' if the query returns nothing usable.
        cmd.ConnectionName = "技术文件"
        cmd.CommandText = "Select GetDate()"
        Dim t As Date = cmd.ExecuteScalar
        t = t.Date
        tb.Cells(0, 0).Text = "打印时间:" & t
        ' [PageNo] and [PageCount] are placeholders that the print engine fills in for each page.
        tb.Cells(0, 1).Text = "SF-QR-KG-014A          第[PageNo]页,共[PageCount]页"
        tb.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
        tb.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
        tb.Style.FontSize = 8
        ' Assigning the table as PageFooter repeats it at the bottom of every page.
        doc.PageFooter = tb

        Dim area As New RenderArea
        ' InlineLeftToRight lays children side by side, so each area is one row: 5+30+1, then
        ' 1+40+2, then 2+30+1, then 1+50+10, which is 173 across for widths plus spacing.
        area.Stacking = StackingRulesEnum.InlineLeftToRight

        h = New RenderText
        ' Caption text is read from the form's labels, so the printed captions follow whatever the
        ' form shows.
        h.Text = e.Form.Controls("Label1").Text
        h.Width = 30
        h.Style.Spacing.Top = 10
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 5
        h.Style.Spacing.Right = 1

        h.Style.TextAlignHorz = AlignHorzEnum.Right
        h.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(h)

        h = New RenderText
        h.Text = e.Form.Controls("日期").Value
        h.Width = 40
        h.Style.Spacing.Top = 10
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 1
        h.Style.Spacing.Right = 2
        h.Style.TextIndent = 2
        h.Style.TextAlignHorz = AlignHorzEnum.Left
        h.Style.TextAlignVert = AlignVertEnum.Center
        ' Only value boxes get a border; captions stay borderless and are right-aligned against
        ' their box, and TextIndent keeps the value off the left border.
        h.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(h)

        h = New RenderText
        h.Text = e.Form.Controls("Label2").Text
        h.Width = 30
        h.Style.Spacing.Top = 10
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 2
        h.Style.Spacing.Right = 1
        h.Style.TextAlignHorz = AlignHorzEnum.Right
        h.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(h)

        h = New RenderText
        h.Text = e.Form.Controls("清单编号").Value
        h.Width = 50
        h.Style.Spacing.Top = 10
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 1
        h.Style.Spacing.Right = 10
        h.Style.TextIndent = 2
        h.Style.TextAlignHorz = AlignHorzEnum.Left
        h.Style.TextAlignVert = AlignVertEnum.Center
        h.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(h)

        ' Adding the finished area closes this row, and the next area starts below it.
        doc.Body.Children.Add(area)

        area = New RenderArea
        area.Stacking = StackingRulesEnum.InlineLeftToRight

        h = New RenderText
        h.Text = e.Form.Controls("Label3").Text
        h.Width = 30
        ' The top spacing here is 2 rather than the first row's 10; the extra space only separates
        ' the first row from the titles.
        h.Style.Spacing.Top = 2
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 5
        h.Style.Spacing.Right = 1
        h.Style.TextAlignHorz = AlignHorzEnum.Right
        h.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(h)

        h = New RenderText
        h.Text = e.Form.Controls("型号").Value
        h.Width = 40
        h.Style.Spacing.Top = 2
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 1
        h.Style.Spacing.Right = 2
        h.Style.TextIndent = 2
        h.Style.TextAlignHorz = AlignHorzEnum.Left
        h.Style.TextAlignVert = AlignVertEnum.Center
        h.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(h)

        h = New RenderText
        h.Text = e.Form.Controls("Label4").Text
        h.Width = 30
        h.Style.Spacing.Top = 2
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 2
        h.Style.Spacing.Right = 1
        h.Style.TextAlignHorz = AlignHorzEnum.Right
        h.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(h)

        h = New RenderText
        h.Text = e.Form.Controls("制单人").Value
        h.Width = 50
        h.Style.Spacing.Top = 2
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 1
        h.Style.Spacing.Right = 10
        h.Style.TextIndent = 2
        h.Style.TextAlignHorz = AlignHorzEnum.Left
        h.Style.TextAlignVert = AlignVertEnum.Center
        h.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(h)

        doc.Body.Children.Add(area)

        area = New RenderArea
        area.Stacking = StackingRulesEnum.InlineLeftToRight

        h = New RenderText
        h.Text = e.Form.Controls("Label5").Text
        h.Width = 30
        h.Style.Spacing.Top = 2
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 5
        h.Style.Spacing.Right = 1
        h.Style.TextAlignHorz = AlignHorzEnum.Right
        h.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(h)

        h = New RenderText
        h.Text = e.Form.Controls("审核人").Value
        h.Width = 40
        ' Only this row's two value boxes get a fixed height; every other box takes its height
        ' from its text.
        h.Height = 8.5
        h.Style.Spacing.Top = 2
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 1
        h.Style.Spacing.Right = 2
        h.Style.TextIndent = 2
        h.Style.TextAlignHorz = AlignHorzEnum.Left
        h.Style.TextAlignVert = AlignVertEnum.Center
        h.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(h)

        h = New RenderText
        h.Text = e.Form.Controls("Label6").Text
        h.Width = 30
        h.Style.Spacing.Top = 2
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 2
        h.Style.Spacing.Right = 1
        h.Style.TextAlignHorz = AlignHorzEnum.Right
        h.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(h)

        h = New RenderText
        h.Text = e.Form.Controls("批准人").Value
        h.Width = 50
        h.Height = 8.5
        h.Style.Spacing.Top = 2
        h.Style.Spacing.Bottom = 2
        h.Style.Spacing.Left = 1
        h.Style.Spacing.Right = 10
        h.Style.TextIndent = 2
        h.Style.TextAlignHorz = AlignHorzEnum.Left
        h.Style.TextAlignVert = AlignVertEnum.Center
        h.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(h)

        doc.Body.Children.Add(area)

        area = New RenderArea
        area.Stacking = StackingRulesEnum.InlineLeftToRight

        h = New RenderText
        h.Text = e.Form.Controls("Label7").Text
        h.Width = 30
        h.Style.Spacing.Top = 2
        ' A bottom spacing of 5 on this last row leaves a gap before the table.
        h.Style.Spacing.Bottom = 5
        h.Style.Spacing.Left = 5
        h.Style.Spacing.Right = 1
        h.Style.TextAlignHorz = AlignHorzEnum.Right
        h.Style.TextAlignVert = AlignVertEnum.Center
        area.Children.Add(h)

        h = New RenderText
        h.Text = e.Form.Controls("功能描述").Value
        ' The description box alone fills the rest of this row, so it is much wider than the other
        ' value boxes.
        h.Width = 112
        h.Style.Spacing.Top = 2
        h.Style.Spacing.Bottom = 5
        h.Style.Spacing.Left = 1
        h.Style.Spacing.Right = 2
        h.Style.TextIndent = 2
        h.Style.TextAlignHorz = AlignHorzEnum.Left
        h.Style.TextAlignVert = AlignVertEnum.Center
        h.Style.Borders.All = New LineDef(0.2, Color.Black)
        area.Children.Add(h)

        doc.Body.Children.Add(area)

        ' Whether the stamp prints depends only on the form control's visibility.
        If e.Form.Controls("受控标志").Visible = True Then
            '受控标志
            Dim r As New RenderImage
            r.Image = GlobalProperties.GetImage("受控标志2.JPG")
            ' Explicit X and Y place the image at fixed coordinates in the body instead of letting
            ' it follow the stacking order.
            r.X = 150
            r.Y = 40
            r.Width = 54
            r.Height = 23
            doc.Body.Children.Add(r)

        End If

        '表格,首先创建一个和表格结构相同的表格对象
        Dim t1 As New RenderTable
        '创建一个要添加的表对象
        Dim tb1 As Table
        '定义要选择的列,你也可以从窗体上的选择控件的选择项中加载


        Dim c As List(Of String)
        ' Column names go into c in tb1.Cols order, skipping hidden columns; each name is used
        ' both as header text and as the key for reading row values.
        tb1 = Tables("清单查询修改_Table1")
        c = New List(Of String)
        For Each tbCol As Col In tb1.Cols
            If tbCol.Visible Then
                c.Add(tbCol.Name)
            End If
        Next

        '设置自动分页行为
        t1.SplitHorzBehavior = SplitBehaviorEnum.SplitIfNeeded
        '设置字体
        t1.Style.Font = tb1.Font

        '给表格设置标题行，用列的标题
        '第0行我们作为标题行，所以从1列开始
        For i = 1 To c.Count
            '给标题行设置文字
            t1.Cells(0, i).Text = c(i - 1)
            '设置标题的对齐为居中
            t1.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Center


            '设置列宽
            t1.Cols(0).Width = 10
            ' Widths are fixed by position and reapplied on every pass, so they apply to whichever
            ' visible column lands at that index; column 3 and any beyond 7 keep automatic width,
            ' and if c is empty none are set.
            t1.Cols(1).Width = 26
            t1.Cols(2).Width = 28
            t1.Cols(4).Width = 13
            t1.Cols(5).Width = 50
            t1.Cols(6).Width = 10
            t1.Cols(7).Width = 15

            '从第一行开始，将列中的数据添加到表格中
            For j = 0 To tb1.Rows.Count - 1

                ' For each column i the inner loop fills that whole column and rewrites the 序号
                ' column; grid row j goes to table row j+1 because row 0 is the header, so grid
                ' row 0 prints as 序号 1.
                t1.Cells(0, 0).Text = "序号"
                t1.Cells(j + 1, 0).Text = j + 1
                t1.Cells(j + 1, i).Text = tb1.Rows(j)(c(i - 1))
            Next
        Next
        '设置网格线
        t1.Style.GridLines.All = New LineDef(Color.Gray)
        ' The same small padding applies to every cell, header included.
        t1.CellStyle.Spacing.All = 0.5

        '设置标题水平对齐方式为Center
        t1.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center
        '设置分组行，将标题行（0)拆分，并重复显示标题行
        t1.RowGroups(0, 1).Header = TableHeaderEnum.All
        ' Column 0 (serial numbers) and table columns 4 and 6 are centred by position, just like
        ' the widths above.
        t1.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
        t1.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
        t1.Cols(6).Style.TextAlignHorz = AlignHorzEnum.Center

        '将表格添加到文档中
        doc.Body.Children.Add(t1)

        ' Print sends the assembled document straight to the printer, so every element must be
        ' added before this call.
        doc.Print()

        'End Cut and fill area -20-08-07 19:01:22-  Do not type or edit lines below this one.
    End Sub
#End Region

#Region "文本框[功能描述]的MouseDown事件,双击进入代码编辑"
    'Start Cut and fill area -20-08-07 19:10:45-  Do not type or edit lines below this one.
    Public Sub MouseDown_b6fc086d(ByVal e As Foxtable.ControlMouseEventArgs)
        'End Cut and fill area -20-08-07 19:10:45-  Do not type or edit lines above this one.
        '在此处输入事件代码，请勿修改或移除上面一行代码
        Dim CmBxXh As Foxtable.WinForm.ComboBox = e.Form.Controls("型号")
        ' The casts expect these named controls to be a ComboBox and TextBoxes; a control of
        ' another type makes the assignment fail.
        Dim TxtQdBh As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim TxtGnMs As Foxtable.WinForm.TextBox = e.Form.Controls("功能描述")
        ' Only a Nothing value triggers the warning; OrElse stops at the first empty control, and
        ' when all three are set the handler does nothing.
        If CmBxXh.Value Is Nothing OrElse TxtQdBh.Value Is Nothing OrElse TxtGnMs.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        'End Cut and fill area -20-08-07 19:10:45-  Do not type or edit lines below this one.
    End Sub
#End Region

#Region "按钮[订单成本导出]的Click事件,双击进入代码编辑"
    'Start Cut and fill area -20-08-07 21:19:46-  Do not type or edit lines below this one.
    Public Sub Click_b88133bd(ByVal e As Foxtable.ControlEventArgs)
        'End Cut and fill area -20-08-07 21:19:46-  Do not type or edit lines above this one.
        '在此处输入事件代码，请勿修改或移除上面一行代码
        Dim tb As Table = GlobalProperties.Tables("订单成本计算临时表")

        '创建Excel文档对象
        Dim xlsBook As New Book
        '获取第一个工作表
        Dim xlsSheet As Sheet = xlsBook.Sheets(0)

        '将表的列标题写入Excel表的第0行
        For i As Integer = 0 To tb.Cols.Count - 1
            ' Row 0 of the sheet receives column Names, not captions, and hidden columns are
            ' included.
            xlsSheet(0, i).Value = tb.Cols(i).Name
        Next i

        '将表的数据写入到Excel表中
        For r As Integer = 0 To tb.Rows.Count - 1
            For c As Integer = 0 To tb.Cols.Count - 1
                ' Table row r goes to sheet row r+1 below the header; for example, row 0 column 2
                ' lands in cell (1,2).
                xlsSheet(r + 1, c).Value = tb.Rows(r)(c)
            Next c
        Next r

        '保存文件
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName("c:\reports\订单成本.xls"))
        ' CreateDirectory runs first because saving needs the folder to exist; if the folder is
        ' already there, the call does nothing.
        xlsBook.Save("c:\reports\订单成本.xls")

        '打开Excel文件
        Dim proc1 As New Foxtable.Process
        ' Starting a process on the file path opens it in whatever program handles .xls files.
        proc1.File = "c:\reports\订单成本.xls"
        proc1.Start()
        'End Cut and fill area -20-08-07 21:19:46-  Do not type or edit lines below this one.
    End Sub
#End Region


End Module
