' Builds and prints a material-issue sheet from a button click. It adds a title, then a row
' pairing a form label with the production-date control's value, then a heading and a table copied
' from the query window's table, then a second heading and a table copied from the issue table,
' and finally calls Print. Both tables are filled the same way: each visible source column becomes
' a printed column shifted one to the right, so printed column 0 holds a 1-based sequence number
' and row 0 holds the headers. Elements print top to bottom in the order they are added to d.Body.
Option Compare Text

Partial Public Module UserCode

    ''' <summary>
    ''' e.Form supplies the controls read below, so "Label1" and "生产日期" must exist on that form.
    ''' </summary>
    Public Sub Click_0e542d73(ByVal e As Foxtable.ControlEventArgs)
        Dim d As New Foxtable.PrintDoc
        d.PageSetting.LeftMargin = 5
        d.PageSetting.RightMargin = 5
        d.PageSetting.TopMargin = 10
        d.PageSetting.BottomMargin = 5


        '添加标题
        Dim t As C1.C1Preview.RenderText
        t = New C1.C1Preview.RenderText
        t.Text = "机芯车间发料表"
        t.Style.Font = New System.Drawing.Font("宋体", 24, System.Drawing.FontStyle.Bold)
        t.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        d.Body.Children.Add(t)

        '添加基本信息
        Dim a As New C1.C1Preview.RenderArea
        ' InlineLeftToRight places the children side by side, so the right-aligned caption in its
        ' 30-wide cell sits directly left of the bordered 40-wide date cell.
        a.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight
        t = New C1.C1Preview.RenderText
        t.Text = e.Form.Controls("Label1").TEXT
        t.Width = 30
        t.Style.Spacing.Top = 10
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 5
        t.Style.Spacing.Right = 1
        t.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        t.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        a.Children.Add(t)

        t = New C1.C1Preview.RenderText
        t.Text = e.Form.Controls("生产日期").Value
        t.Width = 40
        t.Style.Spacing.Top = 10
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 1
        t.Style.Spacing.Right = 2
        t.Style.TextIndent = 2
        t.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        t.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        ' Only the date value gets a border, so it reads as a filled-in field next to its caption.
        t.Style.Borders.All = New C1.C1Preview.LineDef(0.2, System.Drawing.Color.Black)
        a.Children.Add(t)
        d.Body.Children.Add(a)

        '添加标题
        a = New C1.C1Preview.RenderArea
        a.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight
        t = New C1.C1Preview.RenderText
        t.Text = "生产计划:"
        t.Width = 30
        t.Style.Spacing.Top = 2
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 5
        t.Style.Spacing.Right = 1
        t.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        t.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        a.Children.Add(t)
        d.Body.Children.Add(a)


        '创建表格
        Dim tb As C1.C1Preview.RenderTable
        tb = New C1.C1Preview.RenderTable


        '获取数据源表
        Dim sourcetable As Foxtable.Table = Foxtable.GlobalProperties.Tables("发料清单查询窗口_Table1")


        ' 获取列集合
        Dim colarray As New List(Of String)
        ' Visibility is read at print time, so hiding a column in the grid drops it from the
        ' printout and moves every later printed column left by one.
        For Each col As Foxtable.Col In sourcetable.Cols
            '只打印可见的列
            If col.Visible = True Then
                colarray.Add(col.Name)
            End If
        Next

        '设置表格按行分页
        tb.SplitHorzBehavior = C1.C1Preview.SplitBehaviorEnum.SplitIfNeeded
        '设置字体
        tb.Style.Font = sourcetable.Font

        '添加列标题和内容
        For colindex As Integer = 1 To colarray.Count
            ' Printed column colindex shows source column colarray(colindex - 1); with visible
            ' columns A, B, C the printed columns are 0 = 序号, 1 = A, 2 = B, 3 = C. The inner loop
            ' writes source row rowindex to printed row rowindex + 1, so source row 0 appears on
            ' printed row 1 with sequence number 1. The 序号 header and the sequence numbers are
            ' written only inside these loops, so they are not printed when there are no visible
            ' columns or no rows.
            tb.Cells(0, colindex).Text = colarray(colindex - 1)
            ' 设置标题居中对齐
            tb.Cells(0, colindex).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
            ' 设置列宽
            tb.Cols(0).Width = 10
            ' Widths are indexed by printed column, with the sequence column counted as 0, so
            ' Cols(2) = 50 sizes the second visible source column. The same values are reassigned
            ' on every pass of the outer loop.
            tb.Cols(1).Width = 20
            tb.Cols(2).Width = 50
            tb.Cols(3).Width = 35
            tb.Cols(4).Width = 35
            tb.Cols(5).Width = 20


            ' 添加数据行
            For rowindex As Integer = 0 To sourcetable.Rows.Count - 1
                ' 设置表头标题
                tb.Cells(0, 0).Text = "序号"
                '添加序号
                tb.Cells(rowindex + 1, 0).Text = rowindex + 1
                '添加行
                tb.Cells(rowindex + 1, colindex).Text = sourcetable.Rows(rowindex)(colarray(colindex - 1))
            Next

        Next
        '设置表格边框为灰色
        tb.Style.GridLines.All = New C1.C1Preview.LineDef(Color.Gray)
        '设置单元格边距
        tb.CellStyle.Spacing.All = 0.5

        '设置标题行居中
        tb.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        '设置标题行为重复出现
        tb.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All
        '设置序号列和单位列和数量列居中
        tb.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        ' These indices also count the sequence column, so Cols(3) centers the third visible
        ' source column. Row 0 is marked above as a header group, so it repeats on each page when
        ' the table splits.
        tb.Cols(3).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        tb.Cols(4).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        tb.Cols(5).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        tb.Cols(6).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        ' 添加表格到文档中
        d.Body.Children.Add(tb)


        '添加标题
        a = New C1.C1Preview.RenderArea
        ' This heading matches the first one, but its top spacing is 5 instead of 2, which
        ' separates it from the table above.
        a.Stacking = C1.C1Preview.StackingRulesEnum.InlineLeftToRight
        t = New C1.C1Preview.RenderText
        t.Text = "发料清单:"
        t.Width = 30
        t.Style.Spacing.Top = 5
        t.Style.Spacing.Bottom = 2
        t.Style.Spacing.Left = 5
        t.Style.Spacing.Right = 1
        t.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        t.Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
        a.Children.Add(t)
        d.Body.Children.Add(a)


        '打印第二个表格
        '创建表格
        tb = New C1.C1Preview.RenderTable


        '获取数据源表
        sourcetable = Foxtable.GlobalProperties.Tables("机芯车间发料表")


        ' 获取列集合
        Dim colarray1 As New List(Of String)
        ' tb and sourcetable are reused for the second table, while colarray1 is a fresh list, so
        ' the first table's columns do not carry over.
        For Each col As Foxtable.Col In sourcetable.Cols
            '只打印可见的列
            If col.Visible = True Then
                colarray1.Add(col.Name)
            End If
        Next

        '设置表格按行分页
        tb.SplitHorzBehavior = C1.C1Preview.SplitBehaviorEnum.SplitIfNeeded
        '设置字体
        tb.Style.Font = sourcetable.Font

        '添加列标题和内容
        For colindex As Integer = 1 To colarray1.Count
            ' The same shift applies here: printed column colindex shows colarray1(colindex - 1),
            ' row 0 holds the headers and column 0 the sequence number.
            tb.Cells(0, colindex).Text = colarray1(colindex - 1)
            ' 设置标题居中对齐
            tb.Cells(0, colindex).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
            ' 设置列宽
            tb.Cols(0).Width = 10
            ' Widths again use printed-column indices with the sequence column as 0; for example,
            ' Cols(5) = 30 sizes the fifth visible column of the issue table.
            tb.Cols(1).Width = 26
            tb.Cols(2).Width = 28
            tb.Cols(4).Width = 15
            tb.Cols(5).Width = 30
            tb.Cols(6).Width = 10
            tb.Cols(7).Width = 10
            tb.Cols(8).Width = 10


            ' 添加数据行
            For rowindex As Integer = 0 To sourcetable.Rows.Count - 1
                ' 设置表头标题
                tb.Cells(0, 0).Text = "序号"
                '添加序号
                tb.Cells(rowindex + 1, 0).Text = rowindex + 1
                '添加行
                tb.Cells(rowindex + 1, colindex).Text = sourcetable.Rows(rowindex)(colarray1(colindex - 1))
            Next

        Next
        '设置表格边框为灰色
        tb.Style.GridLines.All = New C1.C1Preview.LineDef(Color.Gray)
        '设置单元格边距
        tb.CellStyle.Spacing.All = 0.5

        '设置标题行居中
        tb.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        '设置标题行为重复出现
        tb.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All
        '设置序号列和单位列和数量列居中
        tb.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        tb.Cols(4).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        ' Apart from the sequence column, printed columns 4 and 6, which are the fourth and sixth
        ' visible source columns, are centered. After this table is added, the whole document is
        ' sent to Print.
        tb.Cols(6).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        ' 添加表格到文档中
        d.Body.Children.Add(tb)
        ' 打印
        d.Print()

    End Sub

End Module
