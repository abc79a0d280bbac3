' Builds a printed process list and sends it to the printer, plus handlers for loading and
' validating the form. The print handler assembles a PrintDoc from top to bottom: two title lines,
' a footer with the database server's date and page numbers, then four rows of caption and
' bordered value boxes read from the form's controls. After these come an optional stamp image, a
' table of the visible columns of the grid table "后工序清单查询修改_Table1", and a requirements text,
' after which the document is printed. The load handler loads "技术文件更改单列表" through a filter. The
' two remaining handlers warn when the model, list number or model description is empty.
Option Compare Text
Imports Foxtable
Imports C1.C1Preview

Partial Public Module UserCode
    Public Sub Click_aa7f0427(ByVal e As Foxtable.ControlEventArgs)
        ' Every element below is appended to doc.Body in order, so the order of the Add calls is
        ' the order of the blocks on the page.
        Dim doc As New PrintDoc()
        doc.PageSetting.LeftMargin = 5
        doc.PageSetting.RightMargin = 5
        doc.PageSetting.TopMargin = 10
        doc.PageSetting.BottomMargin = 5
        '第一行标题
        Dim text As New RenderText()
        text.Text = "星河精密制造厂"
        text.Style.Font = New Font("宋体", 24, FontStyle.Bold)
        text.Style.TextAlignHorz = AlignHorzEnum.Center
        doc.Body.Children.Add(text)

        text = New RenderText()
        text.Text = "后工序工艺清单"
        text.Style.Font = New Font("宋体", 24, FontStyle.Bold)
        text.Style.TextAlignHorz = AlignHorzEnum.Center
        doc.Body.Children.Add(text)

        '页脚
        Dim footer As New C1.C1Preview.RenderTable()

        Dim cmd As New Foxtable.SQLCommand()
        cmd.ConnectionName = "技术文件"
        ' The date comes from the database server on connection "技术文件" rather than from the local
        ' clock, and .Date then drops the time so the footer shows the day only.
        cmd.CommandText = "Select GetDate()"
        Dim toDay As Date = cmd.ExecuteScalar()
        toDay = toDay.Date
        footer.Cells(0, 0).Text = "打印时间:" & toDay
        ' [PageNo] and [PageCount] are C1 preview tags that are replaced with the current page and
        ' the total page count when the document is rendered.
        footer.Cells(0, 1).Text = "XH-QR-KG-015A          第[PageNo]页,共[PageCount]页"
        footer.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
        footer.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
        footer.Style.FontSize = 8

        doc.PageFooter = footer

        Dim reg1 As New RenderArea
        ' InlineLeftToRight lays the children side by side, so each RenderArea prints as one line
        ' of caption/value pairs. In this row the four boxes take 30+40+30+50 = 150 of width plus
        ' 23 of left and right spacing.
        reg1.Stacking = StackingRulesEnum.InlineLeftToRight
        '日期
        text = New RenderText
        ' Captions are read from the form's Label controls, so renaming a label on the form also
        ' changes the printed caption.
        text.Text = e.Form.Controls("Label1").Text
        text.Width = 30
        ' Top spacing of 10 on the first row leaves room below the titles. The later rows use 2,
        ' and the model-description row ends with a bottom spacing of 5 before the table.
        text.Style.Spacing.Top = 10
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 5
        text.Style.Spacing.Right = 1
        text.Style.TextAlignHorz = AlignHorzEnum.Right
        text.Style.TextAlignVert = AlignVertEnum.Center
        reg1.Children.Add(text)

        text = New RenderText
        ' Value boxes take .Value from the input controls and draw a 0.2 black border, so an empty
        ' control still prints as an empty framed box.
        text.Text = e.Form.Controls("日期").Value
        text.Width = 40
        text.Style.Spacing.Top = 10
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 1
        text.Style.Spacing.Right = 2
        text.Style.TextIndent = 2
        text.Style.TextAlignHorz = AlignHorzEnum.Left
        text.Style.TextAlignVert = AlignVertEnum.Center
        text.Style.Borders.All = New LineDef(0.2, Color.Black)
        reg1.Children.Add(text)

        '清单编号
        text = New RenderText
        text.Text = e.Form.Controls("Label2").Text
        text.Width = 30
        text.Style.Spacing.Top = 10
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 2
        text.Style.Spacing.Right = 1
        text.Style.TextAlignHorz = AlignHorzEnum.Right
        text.Style.TextAlignVert = AlignVertEnum.Center
        reg1.Children.Add(text)

        text = New RenderText
        text.Text = e.Form.Controls("清单编号").Value
        text.Width = 50
        text.Style.Spacing.Top = 10
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 1
        text.Style.Spacing.Right = 10
        text.Style.TextIndent = 2
        text.Style.TextAlignHorz = AlignHorzEnum.Left
        text.Style.TextAlignVert = AlignVertEnum.Center
        text.Style.Borders.All = New LineDef(0.2, Color.Black)
        reg1.Children.Add(text)

        doc.Body.Children.Add(reg1)

        '机型
        Dim reg4 As New RenderArea
        reg4.Stacking = StackingRulesEnum.InlineLeftToRight
        text = New RenderText
        text.Text = e.Form.Controls("Label3").Text
        text.Width = 30
        text.Style.Spacing.Top = 2
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 5
        text.Style.Spacing.Right = 1
        text.Style.TextAlignHorz = AlignHorzEnum.Right
        text.Style.TextAlignVert = AlignVertEnum.Center
        reg4.Children.Add(text)

        text = New RenderText
        text.Text = e.Form.Controls("机型").Value
        text.Width = 40
        text.Style.Spacing.Top = 2
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 1
        text.Style.Spacing.Right = 2
        text.Style.TextIndent = 2
        text.Style.TextAlignHorz = AlignHorzEnum.Left
        text.Style.TextAlignVert = AlignVertEnum.Center
        text.Style.Borders.All = New LineDef(0.2, Color.Black)
        reg4.Children.Add(text)

        '制单人
        text = New RenderText
        text.Text = e.Form.Controls("Label4").Text
        text.Width = 30
        text.Style.Spacing.Top = 2
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 2
        text.Style.Spacing.Right = 1
        text.Style.TextAlignHorz = AlignHorzEnum.Right
        text.Style.TextAlignVert = AlignVertEnum.Center
        reg4.Children.Add(text)

        text = New RenderText
        text.Text = e.Form.Controls("制单人").Value
        text.Width = 50
        text.Style.Spacing.Top = 2
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 1
        text.Style.Spacing.Right = 10
        text.Style.TextIndent = 2
        text.Style.TextAlignHorz = AlignHorzEnum.Left
        text.Style.TextAlignVert = AlignVertEnum.Center
        text.Style.Borders.All = New LineDef(0.2, Color.Black)
        reg4.Children.Add(text)

        doc.Body.Children.Add(reg4)

        '审核人
        Dim reg2 As New RenderArea
        reg2.Stacking = StackingRulesEnum.InlineLeftToRight
        text = New RenderText
        text.Text = e.Form.Controls("Label5").Text
        text.Width = 30
        text.Style.Spacing.Top = 2
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 5
        text.Style.Spacing.Right = 1
        text.Style.TextAlignHorz = AlignHorzEnum.Right
        text.Style.TextAlignVert = AlignVertEnum.Center
        reg2.Children.Add(text)

        text = New RenderText
        text.Text = e.Form.Controls("审核人").Value
        text.Width = 40
        ' A fixed height of 8.5 is given only to the two boxes in this row, so they keep that
        ' height whatever text they hold.
        text.Height = 8.5
        text.Style.Spacing.Top = 2
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 1
        text.Style.Spacing.Right = 2
        text.Style.TextIndent = 2
        text.Style.TextAlignHorz = AlignHorzEnum.Left
        text.Style.TextAlignVert = AlignVertEnum.Center
        text.Style.Borders.All = New LineDef(0.2, Color.Black)
        reg2.Children.Add(text)

        '批准人
        text = New RenderText
        text.Text = e.Form.Controls("Label6").Text
        text.Width = 30
        text.Style.Spacing.Top = 2
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 2
        text.Style.Spacing.Right = 1
        text.Style.TextAlignHorz = AlignHorzEnum.Right
        text.Style.TextAlignVert = AlignVertEnum.Center
        reg2.Children.Add(text)

        text = New RenderText
        text.Text = e.Form.Controls("批准人").Value
        text.Width = 50
        text.Height = 8.5
        text.Style.Spacing.Top = 2
        text.Style.Spacing.Bottom = 2
        text.Style.Spacing.Left = 1
        text.Style.Spacing.Right = 10
        text.Style.TextIndent = 2
        text.Style.TextAlignHorz = AlignHorzEnum.Left
        text.Style.TextAlignVert = AlignVertEnum.Center
        text.Style.Borders.All = New LineDef(0.2, Color.Black)
        reg2.Children.Add(text)

        doc.Body.Children.Add(reg2)

        '机型描述
        Dim reg3 As New RenderArea
        reg3.Stacking = StackingRulesEnum.InlineLeftToRight
        text = New RenderText
        text.Text = e.Form.Controls("Label7").Text
        text.Width = 30
        text.Style.Spacing.Top = 2
        text.Style.Spacing.Bottom = 5
        text.Style.Spacing.Left = 5
        text.Style.Spacing.Right = 1
        text.Style.TextAlignHorz = AlignHorzEnum.Right
        text.Style.TextAlignVert = AlignVertEnum.Center
        reg3.Children.Add(text)

        text = New RenderText
        text.Text = e.Form.Controls("机型描述").Value
        ' This single value box is 112 wide, spanning the width used by the value and
        ' second-caption boxes of the rows above.
        text.Width = 112
        text.Style.Spacing.Top = 2
        text.Style.Spacing.Bottom = 5
        text.Style.Spacing.Left = 1
        text.Style.Spacing.Right = 2
        text.Style.TextIndent = 2
        text.Style.TextAlignHorz = AlignHorzEnum.Left
        text.Style.TextAlignVert = AlignVertEnum.Center
        text.Style.Borders.All = New LineDef(0.2, Color.Black)
        reg3.Children.Add(text)

        doc.Body.Children.Add(reg3)

        ' The stamp prints only while the form's 受控标志 control is visible. Setting X and Y puts the
        ' image at a fixed position instead of below the previous block.
        If e.Form.Controls("受控标志").Visible = True Then
            Dim img As New RenderImage
            '受控标志
            img.Image = GlobalProperties.GetImage("受控标志2.JPG")
            img.X = 150
            img.Y = 40
            img.Width = 54
            img.Height = 23
            doc.Body.Children.Add(img)
        End If

        '表格部分
        Dim table As New RenderTable()
        ' Table data comes from the named grid table, not from this form's controls. Only columns
        ' whose Visible flag is set are collected, in the grid's column order.
        Dim dt As Foxtable.Table = GlobalProperties.Tables("后工序清单查询修改_Table1")
        '可见列
        Dim l As New List(Of String)
        For Each dc As Foxtable.Col In dt.Cols
            If dc.Visible Then
                l.Add(dc.Name)
            End If
        Next

        ' Always lets a table that is wider than the page be split horizontally across pages.
        table.SplitHorzBehavior = SplitBehaviorEnum.Always
        table.Style.Font = dt.Font
        ' Print column i holds grid column l(i - 1), and column 0 is kept for the row number. For
        ' example, visible columns A and B go to print columns 1 and 2.
        For i As Integer = 1 To l.Count
            table.Cells(0, i).Text = l(i - 1)
            table.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Center
            ' These widths are assigned again on every pass with the same values. Columns not
            ' listed here keep their automatic width.
            table.Cols(0).Width = 10
            table.Cols(1).Width = 26
            table.Cols(2).Width = 28
            table.Cols(4).Width = 13
            table.Cols(5).Width = 50
            table.Cols(6).Width = 21
            ' Row 0 is the header, so each data row is written one table row lower. With no data
            ' rows the header keeps its column names, but the 序号 heading is not written.
            For row As Integer = 0 To dt.Rows.Count - 1
                table.Cells(0, 0).Text = "序号"
                ' The row number is the one-based position of the row in dt.Rows. Assigning the
                ' Integer to Text converts it to a string.
                table.Cells(row + 1, 0).Text = row + 1
                ' Each cell is looked up by column name in the grid row, so the printed values
                ' follow the current row order of the grid table.
                table.Cells(row + 1, i).Text = dt.Rows(row)(l(i - 1))
            Next
        Next
        table.Style.GridLines.All = New LineDef(Color.Gray)
        table.CellStyle.Spacing.All = 0.5
        table.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center
        ' Marking row 0 as a header group with All repeats the column names at the top of every
        ' page the table spans.
        table.RowGroups(0, 1).Header = TableHeaderEnum.All
        table.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
        ' Columns 4 and 6, which have fixed widths of 13 and 21, are centered together with the
        ' number column 0.
        table.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
        table.Cols(6).Style.TextAlignHorz = AlignHorzEnum.Center

        doc.Body.Children.Add(table)

        '技术要求
        Dim reg As New RenderArea
        reg.Stacking = StackingRulesEnum.InlineLeftToRight
        text = New RenderText
        ' The requirements text is read from .Text of "后工序技术要求" and placed in a block 200 wide
        ' below the table.
        text.Text = e.Form.Controls("后工序技术要求").Text
        text.Width = 200
        text.Style.TextAlignHorz = AlignHorzEnum.Left
        reg.Children.Add(text)

        doc.Body.Children.Add(reg)

        ' Printing happens only after every block has been added. Anything appended after this
        ' call would not appear on paper.
        doc.Print()

    End Sub

    Public Sub AfterLoad_ad087c72(ByVal e As Foxtable.FormEventArgs)
        ' The filter limits loading to rows whose [_Identify] is null, and it is set before Load
        ' so that the load uses it.
        GlobalProperties.DataTables("技术文件更改单列表").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("技术文件更改单列表").Load(True)
    End Sub

    Public Sub SelectedIndexChanged_ad189cba(ByVal e As Foxtable.ControlEventArgs)
        Dim typeName As Foxtable.WinForm.ComboBox = e.Form.Controls("机型")
        Dim listNumber As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim typeDescribe As Foxtable.WinForm.TextBox = e.Form.Controls("机型描述")
        ' A control counts as missing only when its Value is Nothing. Showing the message does not
        ' cancel the selection change.
        If typeName.Value Is Nothing OrElse listNumber.Value Is Nothing OrElse typeDescribe.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    ''' <summary>
    ''' The same three-control check runs on mouse down, so the warning can appear before a
    ''' selection is made.
    ''' </summary>
    Public Sub MouseDown_ad189cba(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim typeName As Foxtable.WinForm.ComboBox = e.Form.Controls("机型")
        Dim listNumber As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim typeDescribe As Foxtable.WinForm.TextBox = e.Form.Controls("机型描述")
        If typeName.Value Is Nothing OrElse listNumber.Value Is Nothing OrElse typeDescribe.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

End Module
