' Builds and previews a printed process list for a form, and keeps the form's data loaded. The
' click handler assembles a print document from the form's header fields, the database server's
' date and every visible column of a grid table, then opens a preview. The load handler reloads
' the production-plan table with a filter on [_Identify] and fills the order-number combo with the
' distinct order numbers from the list table. The close handler saves that table and reloads it
' with the same filter. The mouse-down handler warns when the model, list number or description is
' missing. Option Compare Text makes string comparisons in this module case-insensitive.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

#Region "UserCode"

#Region "清单"

    ''' <summary>
    ''' Objects go into pd.Body in the order they are added, and that order is the printed order:
    ''' the two title lines, three rows of label/value pairs, the description row, the optional
    ''' stamp image, then the detail table. The footer is set separately and repeats on every page.
    ''' </summary>
    Sub Click_9b266656(ByVal e As Foxtable.ControlEventArgs)

        Dim pd As New Foxtable.PrintDoc
        pd.PageSetting.LeftMargin = 5
        pd.PageSetting.RightMargin = 5
        pd.PageSetting.TopMargin = 10
        pd.PageSetting.BottomMargin = 5
        Dim rt As C1.C1Preview.RenderText

        rt = New C1.C1Preview.RenderText
        rt.Text = "示范工业集团"
        rt.Style.Font = New Font("宋体", 24, FontStyle.Bold)
        rt.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        pd.Body.Children.Add(rt)

        rt = New C1.C1Preview.RenderText
        rt.Text = "前工序工艺清单"
        rt.Style.Font = New Font("宋体", 24, FontStyle.Bold)
        rt.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        pd.Body.Children.Add(rt)

        Dim rt1 As New C1.C1Preview.RenderTable
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "技术文件"
        ' The print date comes from the server clock on the 技术文件 connection, not from the local
        ' machine, so every client prints the same date.
        cmd.CommandText = "Select GetDate()"
        Dim 时间 As Date
        时间 = cmd.ExecuteScalar
        时间 = 时间.Date
        rt1.Cells(0, 0).Text = "打印时间:" & 时间
        ' [PageNo] and [PageCount] are preview tags that the print engine fills in for each page.
        rt1.Cells(0, 1).Text = "JH-QR-KG-014A          第[PageNo]页,共[PageCount]页"
        rt1.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        rt1.Cols(1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        rt1.Style.FontSize = 8
        pd.PageFooter = rt1

        ' Each RenderArea set to InlineLeftToRight places its children side by side, so one area
        ' prints as one line of label, bordered value, label, bordered value.
        Dim ra As C1.C1Preview.RenderArea
        ra = New C1.C1Preview.RenderArea
        ra.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight

        Dim rt11 As C1.C1Preview.RenderText
        rt11 = New C1.C1Preview.RenderText
        ' Label controls supply their caption through Text, while the input controls on the value
        ' boxes supply their content through Value.
        rt11.Text = e.Form.Controls("Label1").Text
        rt11.Width = 30
        ' A top spacing of 10 on the first line separates it from the titles. The lines below use
        ' 2, and the last line uses a bottom spacing of 5.
        rt11.Style.Spacing.Top = 10
        rt11.Style.Spacing.Bottom = 2
        rt11.Style.Spacing.Left = 5
        rt11.Style.Spacing.Right = 1
        rt11.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        rt11.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        ra.Children.Add(rt11)

        Dim rt12 As C1.C1Preview.RenderText
        rt12 = New C1.C1Preview.RenderText
        rt12.Text = e.Form.Controls("日期").Value
        rt12.Width = 40
        rt12.Style.Spacing.Top = 10
        rt12.Style.Spacing.Bottom = 2
        rt12.Style.Spacing.Left = 1
        rt12.Style.Spacing.Right = 2
        ' Value boxes get a thin black border and a small indent so their text does not touch the
        ' border. Label boxes are right-aligned and have no border.
        rt12.Style.TextIndent = 2
        rt12.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        rt12.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        rt12.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        ra.Children.Add(rt12)


        Dim rt13 As C1.C1Preview.RenderText
        rt13 = New C1.C1Preview.RenderText
        rt13.Text = e.Form.Controls("Label2").Text
        rt13.Width = 30
        rt13.Style.Spacing.Top = 10
        rt13.Style.Spacing.Bottom = 2
        rt13.Style.Spacing.Left = 2
        rt13.Style.Spacing.Right = 1
        rt13.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        rt13.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        ra.Children.Add(rt13)

        Dim rt14 As C1.C1Preview.RenderText
        rt14 = New C1.C1Preview.RenderText
        rt14.Text = e.Form.Controls("清单编号").Value
        rt14.Width = 50
        rt14.Style.Spacing.Top = 10
        rt14.Style.Spacing.Bottom = 2
        rt14.Style.Spacing.Left = 1
        rt14.Style.Spacing.Right = 10
        rt14.Style.TextIndent = 2
        rt14.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        rt14.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        rt14.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        ra.Children.Add(rt14)

        pd.Body.Children.Add(ra)

        Dim ra1 As C1.C1Preview.RenderArea
        ra1 = New C1.C1Preview.RenderArea
        ra1.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight

        Dim rt15 As C1.C1Preview.RenderText
        rt15 = New C1.C1Preview.RenderText
        rt15.Text = e.Form.Controls("Label3").Text
        rt15.Width = 30
        rt15.Style.Spacing.Top = 2
        rt15.Style.Spacing.Bottom = 2
        rt15.Style.Spacing.Left = 5
        rt15.Style.Spacing.Right = 1
        rt15.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        rt15.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        ra1.Children.Add(rt15)


        Dim rt16 As C1.C1Preview.RenderText
        rt16 = New C1.C1Preview.RenderText
        rt16.Text = e.Form.Controls("型号").Value
        rt16.Width = 40
        rt16.Style.Spacing.Top = 2
        rt16.Style.Spacing.Bottom = 2
        rt16.Style.Spacing.Left = 1
        rt16.Style.Spacing.Right = 2
        rt16.Style.TextIndent = 2
        rt16.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        rt16.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        rt16.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        ra1.Children.Add(rt16)


        Dim rt17 As C1.C1Preview.RenderText
        rt17 = New C1.C1Preview.RenderText
        rt17.Text = e.Form.Controls("Label4").Text
        rt17.Width = 30
        rt17.Style.Spacing.Top = 2
        rt17.Style.Spacing.Bottom = 2
        rt17.Style.Spacing.Left = 2
        rt17.Style.Spacing.Right = 1
        rt17.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        rt17.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        ra1.Children.Add(rt17)

        Dim rt18 As C1.C1Preview.RenderText
        rt18 = New C1.C1Preview.RenderText
        rt18.Text = e.Form.Controls("制单人").Value
        rt18.Width = 50
        rt18.Style.Spacing.Top = 2
        rt18.Style.Spacing.Bottom = 2
        rt18.Style.Spacing.Left = 1
        rt18.Style.Spacing.Right = 10
        rt18.Style.TextIndent = 2
        rt18.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        rt18.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        rt18.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        ra1.Children.Add(rt18)
        pd.Body.Children.Add(ra1)


        Dim ra11 As C1.C1Preview.RenderArea
        ra11 = New C1.C1Preview.RenderArea
        ra11.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight

        Dim rt19 As C1.C1Preview.RenderText
        rt19 = New C1.C1Preview.RenderText
        rt19.Text = e.Form.Controls("Label5").Text
        rt19.Width = 30
        rt19.Style.Spacing.Top = 2
        rt19.Style.Spacing.Bottom = 2
        rt19.Style.Spacing.Left = 5
        rt19.Style.Spacing.Right = 1
        rt19.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        rt19.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        ra11.Children.Add(rt19)


        Dim rt110 As C1.C1Preview.RenderText
        rt110 = New C1.C1Preview.RenderText
        rt110.Text = e.Form.Controls("审核人").Value
        rt110.Width = 40
        ' Only the reviewer and approver boxes get a fixed height of 8.5. All other boxes take
        ' their height from their content.
        rt110.Height = 8.5
        rt110.Style.Spacing.Top = 2
        rt110.Style.Spacing.Bottom = 2
        rt110.Style.Spacing.Left = 1
        rt110.Style.Spacing.Right = 2
        rt110.Style.TextIndent = 2
        rt110.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        rt110.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        rt110.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        ra11.Children.Add(rt110)


        Dim rt111 As C1.C1Preview.RenderText
        rt111 = New C1.C1Preview.RenderText
        rt111.Text = e.Form.Controls("Label6").Text
        rt111.Width = 30
        rt111.Style.Spacing.Top = 2
        rt111.Style.Spacing.Bottom = 2
        rt111.Style.Spacing.Left = 2
        rt111.Style.Spacing.Right = 1
        rt111.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        rt111.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        ra11.Children.Add(rt111)

        Dim rt112 As C1.C1Preview.RenderText
        rt112 = New C1.C1Preview.RenderText
        rt112.Text = e.Form.Controls("批准人").Value
        rt112.Width = 50
        rt112.Height = 8.5
        rt112.Style.Spacing.Top = 2
        rt112.Style.Spacing.Bottom = 2
        rt112.Style.Spacing.Left = 1
        rt112.Style.Spacing.Right = 10
        rt112.Style.TextIndent = 2
        rt112.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        rt112.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        rt112.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        ra11.Children.Add(rt112)
        pd.Body.Children.Add(ra11)


        Dim ra12 As C1.C1Preview.RenderArea
        ra12 = New C1.C1Preview.RenderArea
        ra12.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight

        Dim rt113 As C1.C1Preview.RenderText
        rt113 = New C1.C1Preview.RenderText
        rt113.Text = e.Form.Controls("Label7").Text
        rt113.Width = 30
        rt113.Style.Spacing.Top = 2
        rt113.Style.Spacing.Bottom = 5
        rt113.Style.Spacing.Left = 5
        rt113.Style.Spacing.Right = 1
        rt113.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        rt113.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        ra12.Children.Add(rt113)

        Dim rt114 As C1.C1Preview.RenderText
        rt114 = New C1.C1Preview.RenderText
        rt114.Text = e.Form.Controls("功能描述").Value
        ' The description gets a single wide box, width 112, in place of the second label/value
        ' pair used on the other lines.
        rt114.Width = 112
        rt114.Style.Spacing.Top = 2
        rt114.Style.Spacing.Bottom = 5
        rt114.Style.Spacing.Left = 1
        rt114.Style.Spacing.Right = 2
        rt114.Style.TextIndent = 2
        rt114.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        rt114.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        rt114.Style.Borders.All = New C1.C1Preview.LineDef(0.2, Color.Black)
        ra12.Children.Add(rt114)
        pd.Body.Children.Add(ra12)


        ' The stamp image is added only while the form's 受控标志 control is visible. It is placed by
        ' explicit X and Y values with a size of 54 by 23, not by the line-by-line stacking used
        ' above.
        If e.Form.Controls("受控标志").Visible = True Then

            Dim ri1 As New C1.C1Preview.RenderImage
            ri1.Image = GlobalProperties.GetImage("受控标志2.JPG")
            ri1.X = 150
            ri1.Y = 40
            ri1.Width = 54
            ri1.Height = 23

            pd.Body.Children.Add(ri1)

        End If


        Dim detail As New C1.C1Preview.RenderTable
        ' The detail table prints only the grid columns that are visible, in their column order,
        ' so hiding a column on the form also removes it from the printout.
        Dim tb As Foxtable.Table = GlobalProperties.Tables("清单查询修改_Table1")
        Dim columns As New List(Of String)
        For Each col As Foxtable.Col In tb.Cols
            If col.Visible = True Then
                columns.Add(col.Name)
            End If
        Next
        ' SplitIfNeeded lets the table continue onto further pages across when its columns are
        ' wider than the page.
        detail.SplitHorzBehavior = C1.C1Preview.SplitBehaviorEnum.SplitIfNeeded
        detail.Style.Font = tb.Font

        ' Column 0 holds the serial number, so data column i reads columns(i - 1). With no visible
        ' columns nothing is written, and the table is left empty.
        For i As Integer = 1 To columns.Count
            detail.Cells(0, i).Text = columns(i - 1)
            detail.Cells(0, i).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
            ' These widths are set again on every pass of the loop, with the same values each
            ' time. Column 3 is given no width.
            detail.Cols(0).Width = 10
            detail.Cols(1).Width = 26
            detail.Cols(2).Width = 28
            detail.Cols(4).Width = 13
            detail.Cols(5).Width = 50
            detail.Cols(6).Width = 10
            detail.Cols(7).Width = 15

            For j As Integer = 0 To tb.Rows.Count - 1
                ' The serial-number header is written inside the row loop. When the grid has no
                ' rows this line never runs, and the header cell stays blank.
                detail.Cells(0, 0).Text = "序号"
                ' Row 0 is the header, so grid row j prints at table row j + 1, numbered from 1.
                detail.Cells(j + 1, 0).Text = j + 1
                ' Each cell is read from grid row j by column name. For example, with 3 visible
                ' columns and 2 grid rows, table rows 1 and 2 get 1 and 2 in column 0 and the grid
                ' values in columns 1 to 3.
                detail.Cells(j + 1, i).Text = tb.Rows(j)(columns(i - 1))
            Next
        Next

        detail.Style.GridLines.All = New C1.C1Preview.LineDef(Color.Gray)
        detail.CellStyle.Spacing.All = 0.5
        detail.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        ' Marking row 0 as a header group with TableHeaderEnum.All repeats the column titles on
        ' each page the table spans.
        detail.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All
        detail.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        ' Columns 4 and 6, like the serial-number column, are centred. All other data columns keep
        ' their default alignment.
        detail.Cols(4).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        detail.Cols(6).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        pd.Body.Children.Add(detail)


        ' The document opens in a preview window, and printing is left to the user from there.
        pd.Preview()


    End Sub

    Sub AfterLoad_9b5dc5fb(ByVal e As Foxtable.FormEventArgs)

        ' The filter is set before Load, so the reload fetches only rows where [_Identify] is
        ' null.
        GlobalProperties.DataTables("机芯生产计划表").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("机芯生产计划表").Load(True)

        Dim sqlcmd As New SQLCommand

        sqlcmd.ConnectionName = "技术文件"

        ' Braces around 清单列表 mark a table name in this SQL. DISTINCT gives one row per order
        ' number, however many list entries share it.
        sqlcmd.CommandText = "SELECT DISTINCT 订单号 From {清单列表}"

        Dim dt As Foxtable.DataTable = sqlcmd.ExecuteReader

        Dim cb As WinForm.ComboBox = e.Form.Controls("订单编号")

        ' The combo's item list is built from the 订单号 column of the query result, so its choices
        ' are the order numbers present when the form loaded.
        cb.ComboList = dt.GetComboListString("订单号", "", "")

    End Sub

    Sub AfterClose_9b5dc5fb(ByVal e As Foxtable.FormEventArgs)

        ' Save runs first so that changes made while the form was open are written before the
        ' table is reloaded with the filter.
        GlobalProperties.DataTables("机芯生产计划表").Save()
        GlobalProperties.DataTables("机芯生产计划表").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("机芯生产计划表").Load(True)

    End Sub

    ''' <summary>
    ''' This handler only shows a message. It does not cancel or block the mouse action that
    ''' follows.
    ''' </summary>
    Sub MouseDown_9c063a99(ByVal e As Foxtable.ControlMouseEventArgs)

        Dim txt1, txt2 As WinForm.TextBox
        Dim cb As WinForm.ComboBox = e.Form.Controls("型号")
        txt2 = e.Form.Controls("清单编号")
        txt1 = e.Form.Controls("功能描述")

        ' Only Nothing counts as missing here. OrElse stops at the first missing value, so one
        ' message is shown however many fields are missing.
        If cb.Value Is Nothing OrElse txt2.Value Is Nothing OrElse txt1.Value Is Nothing Then

            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

    End Sub

#End Region
#End Region

End Module
