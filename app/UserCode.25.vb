' Builds and prints a technical-document change order from the open form, and sets control state
' and edit access for form controls. The click handler assembles a PrintDoc from top to bottom and
' then prints it. The order is two centered titles, a footer with the server date and page
' counters, and rows of caption/value pairs read from form controls. After those come an optional
' stamp image, a table copied from the grid's visible columns, and a closing block of free text.
' Enter and Leave work as a pair: Enter may unlock the list table's current row, and Leave always
' locks it again.
Option Compare Text

Imports Foxtable
Imports Foxtable.Command
Imports System
Imports C1.C1Preview
Imports C1.C1Preview.Export
Imports Foxtable.SMS
Imports System.Collections.Generic

Partial Public Module UserCode
	''' <summary>
	''' Children of doc.Body are laid out vertically in the order they are added, so the order of
	''' the Add calls below is the printed layout order.
	''' </summary>
	Public Sub Click_d440066a(ByVal e As Foxtable.ControlEventArgs)
		Dim doc As New PrintDoc
		doc.PageSetting.LeftMargin = 5
		doc.PageSetting.RightMargin = 5
		doc.PageSetting.TopMargin = 10
		doc.PageSetting.BottomMargin = 5

		Dim render As RenderText
		render = New RenderText
		render.Text = "示范工业集团"
		render.Style.Font = New Font("宋体", 24, FontStyle.Bold)
		render.Style.TextAlignHorz = AlignHorzEnum.Center
		doc.Body.Children.Add(render)

		render = New RenderText
		render.Text = "技术文件更改单"
		render.Style.Font = New Font("宋体", 24, FontStyle.Bold)
		render.Style.TextAlignHorz = AlignHorzEnum.Center
		doc.Body.Children.Add(render)

		' The print date comes from the database server through GetDate() on the named connection,
		' not from the local clock. Taking .Date drops the time, so only the day is printed.
		Dim footer As New RenderTable()
		Dim cmd As SQLCommand
		cmd = New SQLCommand
		cmd.ConnectionName = "技术文件"
		cmd.CommandText = "Select GetDate()"
		Dim cmdRes As Date = cmd.ExecuteScalar
		cmdRes = cmdRes.Date
		footer.Cells(0, 0).Text = "打印时间:" & cmdRes
		' [PageNo] and [PageCount] are tags that the print engine replaces on each page, so every
		' page footer shows its own page number out of the total.
		footer.Cells(0, 1).Text = "JH-QR-KG-016A          第[PageNo]页,共[PageCount]页"
		footer.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Near
		footer.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Far
		footer.Style.FontSize = 8.0

		doc.PageFooter = footer

		' Each RenderArea with horizontal stacking forms one printed line of side-by-side cells. A
		' new area is created for each line and added to the body before the next line starts.
		Dim pnlMain As New RenderArea()
		pnlMain.Stacking = StackingRulesEnum.Horizontal

		' Captions are right-aligned and have no border, while values are left-aligned inside a
		' thin box, so each pair reads as a caption followed by a field. This first line uses top
		' spacing 10 to leave a gap under the titles, and the later lines use 2.
		render = New RenderText
		render.Text = e.Form.Controls("Label1").Text
		render.Width = 30
		render.Style.Spacing.Top = 10
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 5
		render.Style.Spacing.Right = 1
		render.Style.TextAlignHorz = AlignHorzEnum.Far
		render.Style.TextAlignVert = AlignVertEnum.Center
		pnlMain.Children.Add(render)

		render = New RenderText
		render.Text = e.Form.Controls("日期").Value
		render.Width = 40
		render.Style.Spacing.Top = 10
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 1
		render.Style.Spacing.Right = 2
		render.Style.TextIndent = 2
		render.Style.TextAlignHorz = AlignHorzEnum.Near
		render.Style.TextAlignVert = AlignVertEnum.Center
		render.Style.Borders.All = New LineDef(0.2, Color.Black)
		pnlMain.Children.Add(render)

		render = New RenderText
		render.Text = e.Form.Controls("Label2").Text
		render.Width = 30
		render.Style.Spacing.Top = 10
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 2
		render.Style.Spacing.Right = 1
		render.Style.TextAlignHorz = AlignHorzEnum.Far
		render.Style.TextAlignVert = AlignVertEnum.Center
		pnlMain.Children.Add(render)

		render = New RenderText
		render.Text = e.Form.Controls("单号").Value
		render.Width = 50
		render.Style.Spacing.Top = 10
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 1
		render.Style.Spacing.Right = 10
		render.Style.TextIndent = 2
		render.Style.TextAlignHorz = AlignHorzEnum.Near
		render.Style.TextAlignVert = AlignVertEnum.Center
		render.Style.Borders.All = New LineDef(0.2, Color.Black)
		pnlMain.Children.Add(render)

		doc.Body.Children.Add(pnlMain)

		pnlMain = New RenderArea()
		pnlMain.Stacking = StackingRulesEnum.Horizontal

		render = New RenderText
		render.Text = e.Form.Controls("Label3").Text
		render.Width = 30
		render.Style.Spacing.Top = 2
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 5
		render.Style.Spacing.Right = 1
		render.Style.TextAlignHorz = AlignHorzEnum.Far
		render.Style.TextAlignVert = AlignVertEnum.Center
		pnlMain.Children.Add(render)

		render = New RenderText
		render.Text = e.Form.Controls("制单人").Value
		render.Width = 40
		render.Style.Spacing.Top = 2
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 1
		render.Style.Spacing.Right = 2
		render.Style.TextIndent = 2
		render.Style.TextAlignHorz = AlignHorzEnum.Near
		render.Style.TextAlignVert = AlignVertEnum.Center
		render.Style.Borders.All = New LineDef(0.2, Color.Black)
		pnlMain.Children.Add(render)

		render = New RenderText
		render.Text = e.Form.Controls("Label4").Text
		render.Width = 30
		render.Style.Spacing.Top = 2
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 2
		render.Style.Spacing.Right = 1
		render.Style.TextAlignHorz = AlignHorzEnum.Far
		render.Style.TextAlignVert = AlignVertEnum.Center
		pnlMain.Children.Add(render)

		render = New RenderText
		render.Text = e.Form.Controls("审核人").Value
		render.Width = 50
		' A fixed height of 8.5 is set on this box and on the 批准人 box, while the other value boxes
		' size to their text.
		render.Height = 8.5
		render.Style.Spacing.Top = 2
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 1
		render.Style.Spacing.Right = 10
		render.Style.TextIndent = 2
		render.Style.TextAlignHorz = AlignHorzEnum.Near
		render.Style.TextAlignVert = AlignVertEnum.Center
		render.Style.Borders.All = New LineDef(0.2, Color.Black)
		pnlMain.Children.Add(render)

		doc.Body.Children.Add(pnlMain)

		pnlMain = New RenderArea()
		pnlMain.Stacking = StackingRulesEnum.Horizontal

		render = New RenderText
		render.Text = e.Form.Controls("Label5").Text
		render.Width = 30
		render.Style.Spacing.Top = 2
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 5
		render.Style.Spacing.Right = 1
		render.Style.TextAlignHorz = AlignHorzEnum.Far
		render.Style.TextAlignVert = AlignVertEnum.Center
		pnlMain.Children.Add(render)

		render = New RenderText
		render.Text = e.Form.Controls("批准人").Value
		render.Width = 40
		render.Height = 8.5
		render.Style.Spacing.Top = 2
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 1
		render.Style.Spacing.Right = 2
		render.Style.TextIndent = 2
		render.Style.TextAlignHorz = AlignHorzEnum.Near
		render.Style.TextAlignVert = AlignVertEnum.Center
		render.Style.Borders.All = New LineDef(0.2, Color.Black)
		pnlMain.Children.Add(render)


		doc.Body.Children.Add(pnlMain)

		pnlMain = New RenderArea()
		pnlMain.Stacking = StackingRulesEnum.Horizontal

		' This single left-aligned caption introduces the table that follows.
		render = New RenderText
		render.Text = e.Form.Controls("Label6").Text
		render.Width = 30
		render.Style.Spacing.Top = 5
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 5
		render.Style.Spacing.Right = 1
		render.Style.TextAlignHorz = AlignHorzEnum.Near
		render.Style.TextAlignVert = AlignVertEnum.Center
		pnlMain.Children.Add(render)

		doc.Body.Children.Add(pnlMain)

		' The stamp is printed only while the form shows the 受控标志 control. It is placed by
		' explicit X, Y, Width and Height values.
		If e.Form.Controls("受控标志").Visible = True Then

			Dim ri As New RenderImage()
			ri.Image = GlobalProperties.GetImage("受控标志2.JPG")
			ri.X = 150
			ri.Y = 35
			ri.Width = 54
			ri.Height = 23
			doc.Body.Children.Add(ri)
		End If
		' Only columns visible in the grid are printed, in grid column order, so hiding a column
		' on screen also drops it from the printout.
		Dim rtl As New RenderTable()
		Dim dtl As Table = GlobalProperties.Tables("技术文件更改单查询窗口_Table1")

		Dim colNames As New List(Of String)

		For Each dataCol As Col In dtl.Cols
			If dataCol.Visible = True Then
				colNames.Add(dataCol.Name)
			End If
		Next

		rtl.SplitHorzBehavior = SplitBehaviorEnum.SplitIfNeeded
		rtl.Style.Font = dtl.Font

		' Printed column i holds grid column colNames(i - 1), and column 0 is kept for the row number.
		' With three visible columns, printed columns 1 to 3 hold them. With none visible, this
		' loop never runs, so no header or rows are written.
		For i As Integer = 1 To colNames.Count
			rtl.Cells(0, i).Text = colNames(i - 1)
			rtl.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Center
			' Widths are set by printed column position, not by column name, so each width applies
			' to whichever grid column lands in that slot.
			rtl.Cols(0).Width = 10
			rtl.Cols(1).Width = 26
			rtl.Cols(2).Width = 28
			rtl.Cols(4).Width = 13
			rtl.Cols(5).Width = 50
			rtl.Cols(6).Width = 10
			' Data row j goes to printed row j + 1 because row 0 is the header. Column 0 gets the
			' 1-based serial number, so data row 0 prints on row 1 numbered 1.
			For j As Integer = 0 To dtl.Rows.Count - 1
				rtl.Cells(0, 0).Text = "序号"
				rtl.Cells(j + 1, 0).Text = j + 1
				rtl.Cells(j + 1, i).Text = dtl.Rows(j)(colNames(i - 1))
			Next
		Next

		' Grid lines, spacing and alignment are applied after the cells are filled and cover the
		' whole table.
		rtl.Style.GridLines.All = New LineDef(Color.Gray)
		rtl.CellStyle.Spacing.All = 0.5
		'标题行水平居中
		rtl.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center
		'重复标题行
		rtl.RowGroups(0, 1).Header = TableHeaderEnum.All
		'行号水平居中
		rtl.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
		' Printed columns 4 and 6 are centered like the serial-number column, whatever grid
		' columns they hold.
		rtl.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
		rtl.Cols(6).Style.TextAlignHorz = AlignHorzEnum.Center

		doc.Body.Children.Add(rtl)

		pnlMain = New RenderArea()
		pnlMain.Stacking = StackingRulesEnum.Horizontal

		render = New RenderText
		render.Text = e.Form.Controls("Label7").Text
		render.Width = 30
		render.Style.Spacing.Top = 5
		render.Style.Spacing.Bottom = 2
		render.Style.Spacing.Left = 5
		render.Style.Spacing.Right = 1
		render.Style.TextAlignHorz = AlignHorzEnum.Near
		render.Style.TextAlignVert = AlignVertEnum.Center
		pnlMain.Children.Add(render)

		doc.Body.Children.Add(pnlMain)

		' The requirements text is printed last, in its own row, 200 units wide and left-aligned.
		pnlMain = New RenderArea()
		pnlMain.Stacking = StackingRulesEnum.Horizontal

		render = New RenderText
		render.Text = e.Form.Controls("技术要求").Text
		render.Width = 200
		render.Style.TextAlignHorz = AlignHorzEnum.Near
		pnlMain.Children.Add(render)

		doc.Body.Children.Add(pnlMain)

		' The document is built entirely in memory and is only output here. Any element added
		' after this call would not be printed.
		doc.Print()
	End Sub
	Public Sub CheckedChanged_db703ae1(ByVal e As Foxtable.ControlEventArgs)
		' Only the checked state is handled; unchecking leaves the other controls as they are.
		' Each value is cleared to Nothing before its control is disabled, so an old entry cannot
		' linger as a hidden criterion.
		If e.Form.Controls("单选计划单号").checked = True Then
			e.Form.Controls("计划单号").Enabled = True
			e.Form.Controls("订单号").value = Nothing
			e.Form.Controls("订单号").Enabled = False
			e.Form.Controls("前工序清单编号").value = Nothing
			e.Form.Controls("前工序清单编号").Enabled = False
			e.Form.Controls("后工序清单编号").value = Nothing
			e.Form.Controls("后工序清单编号").Enabled = False
			e.Form.Controls("技术文件更改单号").value = Nothing
			e.Form.Controls("技术文件更改单号").Enabled = False

		End If

	End Sub


	'技术部的权限控制
	Public Sub Enter_dfc3a164(ByVal e As Foxtable.ControlEventArgs)
		' Edit access is granted to members of the engineer group or to the two named accounts.
		' Everyone else gets a read-only control, and the row lock is not touched for them.
		If GlobalProperties.User.Group = "技术部_工程师" OrElse GlobalProperties.User.Name = "管理员" OrElse GlobalProperties.User.Name = "开发者" Then
			e.Sender.ReadOnly = BooleanEnum.False
			' The current row of 清单列表 is unlocked only for the allowed users. This stays in effect
			' until Leave locks it again.
			GlobalProperties.Tables("清单列表").Current.Locked = False
		Else
			e.Sender.ReadOnly = BooleanEnum.True
		End If
	End Sub
	Public Sub Leave_dfc3a164(ByVal e As Foxtable.ControlEventArgs)
		' This runs for every user and locks whatever row is current when focus leaves. It undoes
		' the unlock from Enter even if the current row has changed in the meantime.
		GlobalProperties.Tables("清单列表").Current.Locked = True
	End Sub



End Module
