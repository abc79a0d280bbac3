' Builds a print preview of a process list from the current form's controls and a grid table, and
' handles the form's input warnings and cancel action. Click_1122bfc4 fills one PrintDoc in the
' order it should print: two centred titles, a footer, four rows of label and value boxes, an
' optional stamp image, a table copied from the grid, and a free-text block, then opens the
' preview. Two handlers run the same check for empty model, list-number and model-description
' fields. The cancel handler deletes the current list record, saves, and closes the form. The
' handlers share no variables; they reach the same controls and tables only by name.
Option Compare Text

Partial Public Module UserCode

    Public Sub Click_1122bfc4(ByVal e As Foxtable.ControlEventArgs)
        ' The margins are set before any content is added, and each block added to Doc.Body prints
        ' in the order it is added.
        Dim Doc As New Foxtable.PrintDoc
        Doc.PageSetting.LeftMargin = 5
        Doc.PageSetting.RightMargin = 5
        Doc.PageSetting.TopMargin = 10
        Doc.PageSetting.BottomMargin = 5

        ' The same Text variable is reused: after each block is added, it is pointed at a new
        ' RenderText so that later style changes do not alter blocks already added.
        Dim Text As New C1.C1Preview.RenderText
        Text.Text = "示例工业股份公司"
        '将标题水平居中

        Text.Style.Font = New Font("宋体", 24, FontStyle.Bold)
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        Doc.Body.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        Text.Text = "后工序工艺清单"
        '将标题水平居中

        Text.Style.Font = New Font("宋体", 24, FontStyle.Bold)
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        Doc.Body.Children.Add(Text)

        ''打印表格的输出日期

        Dim Table As New C1.C1Preview.RenderTable()
        ' The print date comes from the database server through the connection named here, not
        ' from the local clock, so every workstation prints the same day.
        Dim command As New Foxtable.SQLCommand()
        command.ConnectionName = "技术文件"
        command.CommandText = "Select GetDate()"
        Dim CD As Date = command.ExecuteScalar
        ' Truncating to the date drops the time of day, so the footer shows only the day and no
        ' clock time.
        CD = CD.Date
        Table.Cells(0, 0).Text = "打印时间:" & CD
        ' [PageNo] and [PageCount] are C1Preview tags that are replaced with the page number and
        ' total pages on each page. The code text before them is printed unchanged.
        Table.Cells(0, 1).Text = "ZALRERIX-QR-KG-015A          第[PageNo]页,共[PageCount]页"
        Table.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left

        Table.Cols(1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        Table.Style.FontSize = 8

        ' Because the table is assigned as the page footer instead of being added to the body, it
        ' repeats at the bottom of every page.
        Doc.PageFooter = Table
        ''打印表格的输出日期
        Dim Area As New C1.C1Preview.RenderArea
        Area.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("Label1").TEXT
        ' In the first row the widths plus left and right spacing add up to 36 + 43 + 33 + 61 =
        ' 173. Changing one width shifts every box after it in the row.
        Text.Width = 30
        Text.Style.Spacing.Top = 10
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 5
        Text.Style.Spacing.Right = 1
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Area.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        ' Value fields are read with .Value, while captions use .TEXT. Each value is assigned to a
        ' String property, so a date or number is printed as its string form.
        Text.Text = e.Form.Controls("日期").Value
        Text.Width = 40
        Text.Style.Spacing.Top = 10
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 1
        Text.Style.Spacing.Right = 2
        Text.Style.TextIndent = 2
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Text.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        Area.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("Label2").TEXT
        Text.Width = 30
        Text.Style.Spacing.Top = 10
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 2
        Text.Style.Spacing.Right = 1
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Area.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("清单编号").Value
        Text.Width = 50
        Text.Style.Spacing.Top = 10
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 1
        Text.Style.Spacing.Right = 10
        Text.Style.TextIndent = 2
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Text.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        Area.Children.Add(Text)
        Doc.Body.Children.Add(Area)
        '''''第二行内容
        Area = New C1.C1Preview.RenderArea
        Area.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("Label3").TEXT
        Text.Width = 30
        Text.Style.Spacing.Top = 2
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 5
        Text.Style.Spacing.Right = 1
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Area.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("机型").Value
        Text.Width = 40
        Text.Style.Spacing.Top = 2
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 1
        Text.Style.Spacing.Right = 2
        Text.Style.TextIndent = 2
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Text.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        Area.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("Label4").TEXT
        Text.Width = 30
        Text.Style.Spacing.Top = 2
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 2
        Text.Style.Spacing.Right = 1
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Area.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("制单人").Value
        Text.Width = 50
        Text.Style.Spacing.Top = 2
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 1
        Text.Style.Spacing.Right = 10
        Text.Style.TextIndent = 2
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Text.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        Area.Children.Add(Text)
        Doc.Body.Children.Add(Area)
        '''''第三行内容
        Area = New C1.C1Preview.RenderArea
        Area.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("Label5").TEXT
        Text.Width = 30
        Text.Style.Spacing.Top = 2
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 5
        Text.Style.Spacing.Right = 1
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Area.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("审核人").Value
        Text.Width = 40
        ' Only the reviewer and approver boxes get a fixed height of 8.5, so those two boxes keep
        ' that height whatever their text.
        Text.Height = 8.5
        Text.Style.Spacing.Top = 2
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 1
        Text.Style.Spacing.Right = 2
        Text.Style.TextIndent = 2
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Text.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        Area.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("Label6").TEXT
        Text.Width = 30
        Text.Style.Spacing.Top = 2
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 2
        Text.Style.Spacing.Right = 1
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Area.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("批准人").Value
        Text.Width = 50
        Text.Height = 8.5
        Text.Style.Spacing.Top = 2
        Text.Style.Spacing.Bottom = 2
        Text.Style.Spacing.Left = 1
        Text.Style.Spacing.Right = 10
        Text.Style.TextIndent = 2
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Text.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        Area.Children.Add(Text)
        Doc.Body.Children.Add(Area)
        ''第四行内容
        Area = New C1.C1Preview.RenderArea
        Area.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight
        Text = New C1.C1Preview.RenderText
        Text.Text = e.Form.Controls("Label7").TEXT
        Text.Width = 30
        Text.Style.Spacing.Top = 2
        Text.Style.Spacing.Bottom = 5
        Text.Style.Spacing.Left = 5
        Text.Style.Spacing.Right = 1
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Area.Children.Add(Text)
        Text = New C1.C1Preview.RenderText
        ' The model description takes one wide box of width 112 in place of the usual two pairs,
        ' so long text has room on a single row.
        Text.Text = e.Form.Controls("机型描述").Value
        Text.Width = 112
        Text.Style.Spacing.Top = 2
        Text.Style.Spacing.Bottom = 5
        Text.Style.Spacing.Left = 1
        Text.Style.Spacing.Right = 2
        Text.Style.TextIndent = 2
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        Text.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        Text.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        Area.Children.Add(Text)
        Doc.Body.Children.Add(Area)
        ' The stamp image is printed only while the form's marker control is visible, so hiding
        ' that control on the form removes the image from the printout.
        If e.Form.Controls("受控标志").Visible = True Then

            Dim Image As New C1.C1Preview.RenderImage
            Image.Image = Foxtable.GlobalProperties.GetImage("受控标志2.JPG")
            ' The image is given fixed X and Y coordinates, so it is placed at that spot on the
            ' page rather than after the row above it.
            Image.X = 150
            Image.Y = 40
            Image.Width = 54
            Image.Height = 23
            Doc.Body.Children.Add(Image)
        End If

        '读控件后，新建表格段
        Dim Tb As New C1.C1Preview.RenderTable()
        ' The printed table mirrors the named grid table. Only its visible columns are copied, in
        ' the grid's column order, so hiding a column on screen removes it from the print.
        Dim Tb1 As Foxtable.Table = Foxtable.GlobalProperties.Tables("后工序清单查询修改_Table1")
        Dim Tb1Cols As New List(Of String)
        For Each f As Foxtable.Col In Tb1.Cols
            If f.Visible = True Then
                Tb1Cols.Add(f.Name)
            End If
        Next
        ' SplitIfNeeded lets a table wider than the page continue on a following page instead of
        ' being clipped.
        Tb.SplitHorzBehavior = C1.C1Preview.SplitBehaviorEnum.SplitIfNeeded
        Tb.Style.Font = Tb1.Font
        '设置段落格式
        For i As Integer = 1 To Tb1Cols.Count
            Tb.Cells(0, i).Text = Tb1Cols.Item(i - 1)
            Tb.Cells(0, i).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
            ' These fixed widths target print column indexes directly, so they assume the grid's
            ' visible column layout. They are reassigned on every pass of the outer loop, with the
            ' same values each time.
            Tb.Cols(0).Width = 10
            Tb.Cols(1).Width = 26
            Tb.Cols(2).Width = 28
            Tb.Cols(4).Width = 13
            Tb.Cols(5).Width = 50
            Tb.Cols(6).Width = 21
            For j As Integer = 0 To Tb1.Rows.Count - 1
                Tb.Cells(0, 0).Text = "序号"
                Tb.Cells(j + 1, 0).Text = j + 1
                ' Cell values are read by column name from the grid's rows in index order. Row j
                ' of the grid goes to print row j+1 because row 0 is the header.
                Tb.Cells(j + 1, i).Text = Tb1.Rows(j)(Tb1Cols(i - 1))
            Next
        Next
        ' 设置分隔线
        Tb.Style.GridLines.All = New C1.C1Preview.LineDef(Color.Gray)
        ' 设置单元格边距
        Tb.CellStyle.Spacing.All = 0.5

        ' 设置文字样式
        Tb.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        ' Marking row group (0, 1) as a header makes the column-name row repeat at the top of each
        ' page the table spans.
        Tb.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All
        Tb.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        Tb.Cols(4).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        Tb.Cols(6).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center

        Doc.Body.Children.Add(Tb)
        ''''第五行内容
        Area = New C1.C1Preview.RenderArea
        Area.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight
        Text = New C1.C1Preview.RenderText
        ' The technical-requirements text is added last, so it prints after the table ends,
        ' whatever page that falls on.
        Text.Text = e.Form.Controls("后工序技术要求").TEXT
        Text.Width = 200

        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left

        Area.Children.Add(Text)
        Doc.Body.Children.Add(Area)
        ' Preview only shows the finished document on screen; nothing is sent to a printer from
        ' this method.
        Doc.Preview()


    End Sub

    Public Sub SelectedIndexChanged_18a7088b(ByVal e As Foxtable.ControlEventArgs)
        Dim TypeNamecombobox As Foxtable.WinForm.ComboBox = e.Form.Controls("机型")
        Dim BachNo As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim TypeDes As Foxtable.WinForm.TextBox = e.Form.Controls("机型描述")
        ' Each field counts as missing only when its Value is Nothing. The check only shows a
        ' message and does not cancel the selection.
        If TypeNamecombobox.Value Is Nothing OrElse BachNo.Value Is Nothing OrElse TypeDes.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

    End Sub

    Public Sub MouseDown_18a7088b(ByVal e As Foxtable.ControlMouseEventArgs)
        Dim TypeNamecombobox As Foxtable.WinForm.ComboBox = e.Form.Controls("机型")
        Dim BachNo As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim TypeDes As Foxtable.WinForm.TextBox = e.Form.Controls("机型描述")
        ' This is the same check as the selection handler, run on mouse down, so the warning can
        ' appear before the user picks an item.
        If TypeNamecombobox.Value Is Nothing OrElse BachNo.Value Is Nothing OrElse TypeDes.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub

    Public Sub Click_1dce59e4(ByVal e As Foxtable.ControlEventArgs)
        '取消按钮
        Foxtable.GlobalProperties.Tables("清单列表").Current.Delete()
        Foxtable.GlobalProperties.DataTables("清单列表").Save()
        Foxtable.GlobalProperties.Forms("清单生成").Close()

    End Sub

End Module
