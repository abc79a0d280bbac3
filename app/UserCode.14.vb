' Builds a customer bill of materials for one chassis model and appends it to 客户清单. The scratch
' table 临时结果 is the only state the steps share, and each step reads what the steps before it left
' there. The order therefore decides which row a removal hits and which line an added part joins.
' Text comparisons written in Visual Basic in this module ignore case because of Option Compare
' Text.
Option Compare Text
Imports Foxtable
Imports Foxtable.Controls
Imports System.Windows.Forms
Imports System.Windows.Forms.Control
Imports Foxtable.WinForm
Imports Foxtable.PrintReport
Imports C1.C1Report

Partial Public Module UserCode

#Region "按钮[根据机芯料上架只连接线路图（标准化）无结果的],Click事件(Sub Click_596d780c(ByVal e As Foxtable.ControlEventArgs))"
	''' <summary>
	''' Builds the customer list for the model on the current 清单列表 row. It loads the base list,
	''' applies each ticked option in a fixed order (配管参数/客户要求 after the CRT socket is set),
	''' copies remarks, does the optional deletions, stamps the list number, and appends everything
	''' to 客户清单 and saves it.
	''' Each option runs in two passes: its negative rows strip positions and quantity from existing
	''' rows, then its positive rows are merged into 总清单.
	''' </summary>
	Public Sub Click_596d780c(ByVal e As Foxtable.ControlEventArgs)
		''处理内容:根据清单中的机芯型号到基础清单表格查找下级物料，利用下级物料填满临时结果表格，来达到生成客户清单之目的

		Dim descBox, listNoBox As WinForm.TextBox
		Dim modelBox As WinForm.ComboBox = e.Form.Controls("型号")
		listNoBox = e.Form.Controls("清单编号")
		descBox = e.Form.Controls("功能描述")
		' Only the presence of the three values is checked. The model used for loading and the
		' list number stamped later both come from the current 清单列表 row, so these boxes only act
		' as a guard.
		If modelBox.Value Is Nothing OrElse listNoBox.Value Is Nothing OrElse descBox.Value Is Nothing Then
			MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
			Return
		End If

		' Single quotes in the model are doubled so the value stays one string literal inside the
		' load filter, and only that model's base rows are brought in.
		GlobalProperties.DataTables("基础清单").LoadFilter = "[型号] = '" & Convert.ToString(GlobalProperties.Tables("清单列表").Current("机芯型号")).Replace("'", "''") & "'"
		GlobalProperties.DataTables("基础清单").Load(True)

		' The option table uses the same model filter, so every later Filler on 可选功能 sees only
		' this model's optional parts.
		GlobalProperties.DataTables("可选功能").LoadFilter = "[型号] = '" & Convert.ToString(GlobalProperties.Tables("清单列表").Current("机芯型号")).Replace("'", "''") & "'"
		GlobalProperties.DataTables("可选功能").Load(True)

		GlobalProperties.DataTables("客户清单").LoadFilter = "[_Identify] is null"
		GlobalProperties.DataTables("客户清单").Load(True)

		' 临时结果 is emptied first so that rows from an earlier click cannot join the swaps and
		' merges below.
		GlobalProperties.DataTables("临时结果").DataRows.Clear(True)

		' The base copy keeps each row's 功能 value. Only rows whose 功能 is 总清单 can later receive
		' merged parts. With ExcludeExistValue False, a repeated source row is copied as a row of
		' its own and not skipped.
		Dim f As New Filler
		f.SourceTable = GlobalProperties.DataTables("基础清单")
		f.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
		f.DataTable = GlobalProperties.DataTables("临时结果")
		f.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
		f.ExcludeExistValue = False
		f.Fill()

		' The option sections run one after another on the same rows. A later option can strip
		' positions from rows an earlier one added, and its parts can merge into rows an earlier
		' option retagged as 总清单.
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA1").checked = True Then
			'处理单声道单AV前三后六的可选物料
			Dim f0 As New Filler
			f0.SourceTable = GlobalProperties.DataTables("可选功能")
			f0.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f0.DataTable = GlobalProperties.DataTables("临时结果")
			f0.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f0.ExcludeExistValue = False
			' Pass one copies only this option's removal rows, the ones carrying a negative 单机量.
			f0.Filter = "单机量 < 0 and 功能 = '单声道单AV前三后六'"
			f0.Fill()

			' Select takes every negative row in 临时结果, not just this option's. In whichever option
			' runs first, any negative rows from the base list are also treated as swap rows.
			' After that, each section's delete clears them.
			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					' Splitting drops empty entries, so doubled spaces produce no empty position.
					' A swap row with no positions changes nothing and is simply deleted below.
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						' Matching takes the position as a whole word of the position text and
						' the first hit in table order, so R1 does not hit a row listing only
						' R10. Only rows with a positive quantity are searched, so swap rows
						' never target each other.
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						' If no positive row holds a position, that position is skipped and the
						' quantity waits for the next position that matches. If none match, no
						' quantity is taken.
						If target IsNot Nothing Then
							' Replace removes the position as a whole word from the target row.
							' Removing R2 from "R1 R2 R3" leaves "R1 R3".
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							' The flag makes a swap row's quantity count once, not once per
							' position. Example: a row with 单机量 -1 and positions "C5 C6" subtracts
							' 1 from the row found for C5 and only strips C6 from the row found
							' for it. The flag is set only once a row matched, so the quantity goes
							' to the first position that finds a row.
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			' This removes the swap rows themselves together with any row driven to zero or below.
			' Example: a base row with 单机量 2 hit by a swap of -2 falls to 0 and is deleted here,
			' while a swap of -1 leaves it at 1 with the position stripped.
			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f1 As New Filler
			f1.SourceTable = GlobalProperties.DataTables("可选功能")
			f1.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f1.DataTable = GlobalProperties.DataTables("临时结果")
			f1.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f1.ExcludeExistValue = False
			' Pass two copies this option's added parts as new rows. They still carry the option's
			' 功能 value, which is how the loop below finds them.
			f1.Filter = "单机量 > 0 and 功能 = '单声道单AV前三后六'"
			f1.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '单声道单AV前三后六'")
				' An added part joins an existing 总清单 row only when both 材料编码 and 分工 are equal.
				' The first such row in table order receives it.
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					' Example: a 总清单 row with 单机量 3 at R1 R2 R3, merged with an option row of 1 at
					' R9, becomes 4 at R1 R2 R3 R9.
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					' An unmatched part is retagged 总清单 so the delete below keeps it. It also
					' becomes a merge target, so a later row of the same part and 分工 in this loop
					' folds into it.
					optionRow("功能") = "总清单"
				End If
			Next

			' Rows still tagged with the option name are exactly the ones already merged into a
			' 总清单 row, so removing them leaves each part counted once.
			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '单声道单AV前三后六'")
		End If

		' Same remove-then-add procedure as the option above, using the 单声道双AV前三后六 rows on the
		' list as the earlier sections left it.
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA2").checked = True Then
			'处理单声道双AV前三后六的可选物料
			Dim f2 As New Filler
			f2.SourceTable = GlobalProperties.DataTables("可选功能")
			f2.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f2.DataTable = GlobalProperties.DataTables("临时结果")
			f2.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f2.ExcludeExistValue = False
			f2.Filter = "单机量 < 0 and 功能 = '单声道双AV前三后六'"
			f2.Fill()

			' When an earlier option has already run, the only negative rows left at this point
			' are this option's own, because that section deleted everything at or below zero.
			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						' Each position is searched on its own, so one swap row can strip
						' positions from several different rows while its quantity lands on only
						' one of them.
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			' After this delete, 临时结果 again holds only positive rows, which the next section
			' relies on when it selects its own negative rows.
			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f3 As New Filler
			f3.SourceTable = GlobalProperties.DataTables("可选功能")
			f3.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f3.DataTable = GlobalProperties.DataTables("临时结果")
			f3.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f3.ExcludeExistValue = False
			f3.Filter = "单机量 > 0 and 功能 = '单声道双AV前三后六'"
			f3.Fill()

			' Parts the first option added and retagged 总清单 can be the target here, so a part that
			' both options add ends up on one line with the summed quantity.
			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '单声道双AV前三后六'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '单声道双AV前三后六'")
		End If

		'处理双声道单AV的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA3").checked = True Then
			' 双声道单AV follows the same two passes, and its removal rows may target parts that
			' either of the mono options inserted.
			Dim f4 As New Filler
			f4.SourceTable = GlobalProperties.DataTables("可选功能")
			f4.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f4.DataTable = GlobalProperties.DataTables("临时结果")
			f4.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f4.ExcludeExistValue = False
			f4.Filter = "单机量 < 0 and 功能 = '双声道单AV'"
			f4.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			' A removal larger than the target's count pushes it below zero and it is dropped
			' here. Example: a swap of -3 on a row of 2 leaves -1, and the row is deleted rather
			' than kept negative.
			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f5 As New Filler
			f5.SourceTable = GlobalProperties.DataTables("可选功能")
			f5.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f5.DataTable = GlobalProperties.DataTables("临时结果")
			f5.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f5.ExcludeExistValue = False
			f5.Filter = "单机量 > 0 and 功能 = '双声道单AV'"
			f5.Fill()

			' The merge key is 材料编码 and 分工 only, so two option rows with the same code but
			' different 分工 stay on separate lines.
			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '双声道单AV'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '双声道单AV'")
		End If

		'处理带YUV的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA4").checked = True Then
			' The YUV option is processed with the identical removal and merge passes.
			Dim f6 As New Filler
			f6.SourceTable = GlobalProperties.DataTables("可选功能")
			f6.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f6.DataTable = GlobalProperties.DataTables("临时结果")
			f6.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f6.ExcludeExistValue = False
			f6.Filter = "单机量 < 0 and 功能 = '带YUV'"
			f6.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						' The target must have a positive 单机量. A row this loop has already brought
						' down to zero is not hit again by later positions, even though it is
						' deleted only after the loop.
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f7 As New Filler
			f7.SourceTable = GlobalProperties.DataTables("可选功能")
			f7.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f7.DataTable = GlobalProperties.DataTables("临时结果")
			f7.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f7.ExcludeExistValue = False
			f7.Filter = "单机量 > 0 and 功能 = '带YUV'"
			f7.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '带YUV'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '带YUV'")
		End If

		'处理宽电源的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA5").checked = True Then
			' 宽电源 uses the same steps. Its removal rows act on the list produced by every section
			' above.
			Dim f8 As New Filler
			f8.SourceTable = GlobalProperties.DataTables("可选功能")
			f8.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f8.DataTable = GlobalProperties.DataTables("临时结果")
			f8.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f8.ExcludeExistValue = False
			f8.Filter = "单机量 < 0 and 功能 = '宽电源'"
			f8.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f9 As New Filler
			f9.SourceTable = GlobalProperties.DataTables("可选功能")
			f9.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f9.DataTable = GlobalProperties.DataTables("临时结果")
			f9.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f9.ExcludeExistValue = False
			f9.Filter = "单机量 > 0 and 功能 = '宽电源'"
			f9.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '宽电源'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '宽电源'")
		End If

		'处理宽电源(CQ0765)的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA5A").checked = True Then
			' 宽电源 and 宽电源(CQ0765) are separate boxes. When both are ticked, both row sets are
			' applied in turn, the second working on the list the first produced.
			Dim f10 As New Filler
			f10.SourceTable = GlobalProperties.DataTables("可选功能")
			f10.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f10.DataTable = GlobalProperties.DataTables("临时结果")
			f10.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f10.ExcludeExistValue = False
			f10.Filter = "单机量 < 0 and 功能 = '宽电源(CQ0765)'"
			f10.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f11 As New Filler
			f11.SourceTable = GlobalProperties.DataTables("可选功能")
			f11.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f11.DataTable = GlobalProperties.DataTables("临时结果")
			f11.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f11.ExcludeExistValue = False
			f11.Filter = "单机量 > 0 and 功能 = '宽电源(CQ0765)'"
			f11.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '宽电源(CQ0765)'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '宽电源(CQ0765)'")
		End If

		'处理带枕校的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA6").checked = True Then
			' The 带枕校 option repeats the same two passes.
			Dim f12 As New Filler
			f12.SourceTable = GlobalProperties.DataTables("可选功能")
			f12.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f12.DataTable = GlobalProperties.DataTables("临时结果")
			f12.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f12.ExcludeExistValue = False
			f12.Filter = "单机量 < 0 and 功能 = '带枕校'"
			f12.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f13 As New Filler
			f13.SourceTable = GlobalProperties.DataTables("可选功能")
			f13.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f13.DataTable = GlobalProperties.DataTables("临时结果")
			f13.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f13.ExcludeExistValue = False
			f13.Filter = "单机量 > 0 and 功能 = '带枕校'"
			f13.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '带枕校'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '带枕校'")
		End If

		'处理待机线路(普通电源)的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA7A").checked = True Then
			' The two 待机线路 boxes pick different row sets, one for 普通电源 and one for 宽电源. If both
			' are ticked, both are applied in this order.
			Dim f14 As New Filler
			f14.SourceTable = GlobalProperties.DataTables("可选功能")
			f14.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f14.DataTable = GlobalProperties.DataTables("临时结果")
			f14.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f14.ExcludeExistValue = False
			f14.Filter = "单机量 < 0 and 功能 = '待机线路(普通电源)'"
			f14.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f15 As New Filler
			f15.SourceTable = GlobalProperties.DataTables("可选功能")
			f15.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f15.DataTable = GlobalProperties.DataTables("临时结果")
			f15.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f15.ExcludeExistValue = False
			f15.Filter = "单机量 > 0 and 功能 = '待机线路(普通电源)'"
			f15.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '待机线路(普通电源)'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '待机线路(普通电源)'")
		End If

		'处理待机线路(宽电源)的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA7B").checked = True Then
			Dim f16 As New Filler
			f16.SourceTable = GlobalProperties.DataTables("可选功能")
			f16.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f16.DataTable = GlobalProperties.DataTables("临时结果")
			f16.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f16.ExcludeExistValue = False
			f16.Filter = "单机量 < 0 and 功能 = '待机线路(宽电源)'"
			f16.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f17 As New Filler
			f17.SourceTable = GlobalProperties.DataTables("可选功能")
			f17.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f17.DataTable = GlobalProperties.DataTables("临时结果")
			f17.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f17.ExcludeExistValue = False
			f17.Filter = "单机量 > 0 and 功能 = '待机线路(宽电源)'"
			f17.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '待机线路(宽电源)'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '待机线路(宽电源)'")
		End If

		'处理NTSC制式的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA8").checked = True Then
			' The NTSC option uses the same removal and merge passes on the current list.
			Dim f18 As New Filler
			f18.SourceTable = GlobalProperties.DataTables("可选功能")
			f18.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f18.DataTable = GlobalProperties.DataTables("临时结果")
			f18.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f18.ExcludeExistValue = False
			f18.Filter = "单机量 < 0 and 功能 = 'NTSC制式'"
			f18.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f19 As New Filler
			f19.SourceTable = GlobalProperties.DataTables("可选功能")
			f19.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f19.DataTable = GlobalProperties.DataTables("临时结果")
			f19.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f19.ExcludeExistValue = False
			f19.Filter = "单机量 > 0 and 功能 = 'NTSC制式'"
			f19.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = 'NTSC制式'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = 'NTSC制式'")
		End If

		'处理带S端子的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA9").checked = True Then
			' The S-terminal option is the last section to use the standard merge by code and 分工.
			Dim f20 As New Filler
			f20.SourceTable = GlobalProperties.DataTables("可选功能")
			f20.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f20.DataTable = GlobalProperties.DataTables("临时结果")
			f20.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f20.ExcludeExistValue = False
			f20.Filter = "单机量 < 0 and 功能 = '带S端子'"
			f20.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f21 As New Filler
			f21.SourceTable = GlobalProperties.DataTables("可选功能")
			f21.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f21.DataTable = GlobalProperties.DataTables("临时结果")
			f21.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f21.ExcludeExistValue = False
			f21.Filter = "单机量 > 0 and 功能 = '带S端子'"
			f21.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '带S端子'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '带S端子'")
		End If

		'处理14寸3C（固定）的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA22A").checked = True Then
			Dim f22 As New Filler
			f22.SourceTable = GlobalProperties.DataTables("可选功能")
			' The 3C sections also copy 备注, so remarks stored in 可选功能 travel with their rows into
			' 临时结果.
			f22.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f22.DataTable = GlobalProperties.DataTables("临时结果")
			f22.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f22.ExcludeExistValue = False
			f22.Filter = "单机量 < 0 and 功能 = '14寸3C(固定)'"
			f22.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f23 As New Filler
			f23.SourceTable = GlobalProperties.DataTables("可选功能")
			f23.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f23.DataTable = GlobalProperties.DataTables("临时结果")
			f23.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f23.ExcludeExistValue = False
			f23.Filter = "单机量 > 0 and 功能 = '14寸3C(固定)'"
			f23.Fill()

			' Here added parts are not merged. Every positive row is retagged 总清单 and stays a
			' separate line, even when the same part is already listed.
			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '14寸3C(固定)'")
				optionRow("功能") = "总清单"
			Next
		End If

		'处理21寸3C（固定）的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA22B").checked = True Then
			' The 21寸 fixed set is handled the same way as the 14寸 set above: positions are
			' stripped first, then its parts are added as separate lines.
			Dim f24 As New Filler
			f24.SourceTable = GlobalProperties.DataTables("可选功能")
			f24.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f24.DataTable = GlobalProperties.DataTables("临时结果")
			f24.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f24.ExcludeExistValue = False
			f24.Filter = "单机量 < 0 and 功能 = '21寸3C(固定)'"
			f24.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			Dim f25 As New Filler
			f25.SourceTable = GlobalProperties.DataTables("可选功能")
			f25.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f25.DataTable = GlobalProperties.DataTables("临时结果")
			f25.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f25.ExcludeExistValue = False
			f25.Filter = "单机量 > 0 and 功能 = '21寸3C(固定)'"
			f25.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '21寸3C(固定)'")
				optionRow("功能") = "总清单"
			Next
		End If

		'处理CRT管座的可选物料
		Dim socketRow As Foxtable.DataRow = GlobalProperties.DataTables("临时结果").Find("[材料名称] = 'CRT管座'", "", 0)
		If socketRow IsNot Nothing Then
			' The writes below go through the table's Current row, so the cursor is moved onto the
			' socket row first. Without this, the code and spec would land on whatever row
			' happened to be current.
			GlobalProperties.Tables("临时结果").Position = GlobalProperties.Tables("临时结果").FindRow(socketRow)

			' If none of the four socket buttons is checked, the socket keeps the code and spec it
			' was loaded with. Each button writes its own fixed code and spec pair.
			If e.Form.Controls("单选粗颈").checked = True Then
				GlobalProperties.Tables("临时结果").Current("材料编码") = "1.P.7.A00005X01"
				GlobalProperties.Tables("临时结果").Current("型号规格") = "GZS10-2-4(粗颈管座)"
			ElseIf e.Form.Controls("单选细颈").checked = True Then
				GlobalProperties.Tables("临时结果").Current("材料编码") = "1.P.7.A00013X01"
				GlobalProperties.Tables("临时结果").Current("型号规格") = "GZS8-6-5(细颈管座)"
			ElseIf e.Form.Controls("单选低焦").checked = True Then
				GlobalProperties.Tables("临时结果").Current("材料编码") = "1.P.7.A00011X01"
				GlobalProperties.Tables("临时结果").Current("型号规格") = "GZS12-2-AC(低焦管座)"
			ElseIf e.Form.Controls("单选假双焦").checked = True Then
				GlobalProperties.Tables("临时结果").Current("材料编码") = "1.P.7.A00008X01"
				GlobalProperties.Tables("临时结果").Current("型号规格") = "GZS10-301-2D(双聚焦管座)"
			End If
		End If

		'处理配管参数/客户要求的可选物料
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA99").checked = True Then
			'.............小于0
			Dim f90 As New Filler
			' This section draws from 客户清单生成器_配管参数/客户要求 instead of 可选功能, and both of its fills
			' filter only on the sign of 单机量, not on 功能.
			f90.SourceTable = GlobalProperties.DataTables("客户清单生成器_配管参数/客户要求")
			f90.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f90.DataTable = GlobalProperties.DataTables("临时结果")
			f90.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f90.ExcludeExistValue = False
			f90.Filter = "单机量 < 0"
			f90.Fill()

			Dim swapRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("临时结果").Select("[单机量] < 0 ")

			If swapRows.Count > 0 Then
				For Each swapRow In swapRows
					Dim a As Integer = 0
					Dim positions As String() = Convert.ToString(swapRow("装入位号")).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To positions.length - 1
						Output.Show(positions(i))
						Dim target = GlobalProperties.DataTables("临时结果").Find("(' ' + 装入位号 like '* " & positions(i) & " *' or ' ' + 装入位号 like '* " & positions(i) & "') and 单机量 > 0 ", "", 0)

						If target IsNot Nothing Then
							target("装入位号") = (" " & target("装入位号") & " ").Replace(" " & positions(i) & " ", " ").trim
							If a = 0 Then
								target("单机量") += swapRow("单机量")
							End If
							a = 1
						End If
					Next
				Next
			End If

			GlobalProperties.DataTables("临时结果").DeleteFor("[单机量] <= 0 ")

			'...................大于0
			Dim f92 As New Filler
			f92.SourceTable = GlobalProperties.DataTables("客户清单生成器_配管参数/客户要求")
			f92.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f92.DataTable = GlobalProperties.DataTables("临时结果")
			f92.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能"
			f92.ExcludeExistValue = False
			f92.Filter = "单机量 > 0"
			f92.Fill()

			' Only rows tagged 配管参数/客户要求 are merged. Rows copied from that table with any other 功能
			' value are neither merged nor deleted, and stay in the list as added.
			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '配管参数/客户要求'")
				' Because the socket code was already set above, a part here whose code and 分工
				' match the chosen socket merges into the socket row.
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 材料编码 = '" & optionRow("材料编码") & "' And 分工 = '" & optionRow("分工") & "'", "", 0)
				If target IsNot Nothing Then
					target("单机量") += optionRow("单机量")
					target("装入位号") = target("装入位号") & " " & optionRow("装入位号")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("功能 = '配管参数/客户要求'")
		End If

		'处理选择的可选物料放入总清单备注范围内
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA22A").checked = True Then
			Dim f51 As New Filler
			f51.SourceTable = GlobalProperties.DataTables("可选功能")
			f51.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f51.DataTable = GlobalProperties.DataTables("临时结果")
			f51.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f51.ExcludeExistValue = False
			f51.Filter = "单机量 > 0 and 功能 = '14寸3C(变动)'"
			f51.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '14寸3C(变动)'")
				' Matching compares the whole 装入位号 text for equality, not single positions. Option
				' positions R1 R2 match only a 总清单 row whose positions read exactly R1 R2.
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 装入位号 = '" & optionRow("装入位号") & "'", "", 0)
				If target IsNot Nothing Then
					' Only the remark is copied. The matched row keeps its own quantity and
					' positions, and the remark row is removed below.
					target("备注") = optionRow("备注")
				ElseIf target Is Nothing Then
					' A remark row with no exact position match is kept as a 总清单 line of its own,
					' with its own quantity.
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("[功能] = '14寸3C(变动)'")
		End If

		'处理选择的可选物料放入总清单备注范围内
		If GlobalProperties.Forms("客户清单生成器").Controls("CBA22B").checked = True Then
			' The 21寸 remark rows are applied the same way, matched by exact 装入位号 text.
			Dim f511 As New Filler
			f511.SourceTable = GlobalProperties.DataTables("可选功能")
			f511.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f511.DataTable = GlobalProperties.DataTables("临时结果")
			f511.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注"
			f511.ExcludeExistValue = False
			f511.Filter = "单机量 > 0 and 功能 = '21寸3C(变动)'"
			f511.Fill()

			For Each optionRow In GlobalProperties.DataTables("临时结果").Select("功能 = '21寸3C(变动)'")
				Dim target = GlobalProperties.DataTables("临时结果").Find("功能 = '总清单' and 装入位号 = '" & optionRow("装入位号") & "'", "", 0)
				If target IsNot Nothing Then
					target("备注") = optionRow("备注")
				ElseIf target Is Nothing Then
					optionRow("功能") = "总清单"
				End If
			Next

			GlobalProperties.DataTables("临时结果").DeleteFor("[功能] = '21寸3C(变动)'")
		End If

		'处理图纸的可选删除，假如复选框为TRUE就把没有的删除，假如复选框为FALSE就什么都不做
		If GlobalProperties.Forms("客户清单生成器").Controls("复选图纸").checked = True Then
			' When ticked, every row named 线路图 is removed.
			GlobalProperties.DataTables("临时结果").DeleteFor("材料名称 = '线路图'")
		End If

		'处理机芯箱的可选删除，假如复选框为TRUE就把没有的删除，假如复选框为FALSE就什么都不做
		If GlobalProperties.Forms("客户清单生成器").Controls("复选机芯箱").checked = True Then
			' Both the inner and the outer chassis carton rows are removed together.
			GlobalProperties.DataTables("临时结果").DeleteFor("材料名称 = '机芯内箱'")
			GlobalProperties.DataTables("临时结果").DeleteFor("材料名称 = '机芯外箱'")
		End If

		'清单编号的赋值
		For Each dr In GlobalProperties.DataTables("临时结果").Select("物料编码" <> Nothing)
			' The value stamped is 前工序清单编号 from the current 清单列表 row, not the text typed into the
			' 清单编号 box.
			dr("清单编号") = GlobalProperties.Tables("清单列表").Current("前工序清单编号")
		Next

		' Every remaining 临时结果 row is appended to 客户清单, now including 备注 and 清单编号. 临时结果 keeps
		' these rows until the next click clears it.
		Dim f31 As New Filler
		f31.SourceTable = GlobalProperties.DataTables("临时结果")
		f31.SourceCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注,清单编号"
		f31.DataTable = GlobalProperties.DataTables("客户清单")
		f31.DataCols = "材料编码,材料名称,型号规格,单机量,装入位号,分工,功能,备注,清单编号"
		f31.ExcludeExistValue = False
		f31.Fill()

		' Saving happens before the builder form closes, so the appended rows are stored before
		' 清单查询修改 is shown.
		GlobalProperties.DataTables("客户清单").Save()
		GlobalProperties.Forms("客户清单生成器").Close()
		GlobalProperties.Forms("清单查询修改").Show(Integer.MaxValue, Integer.MaxValue)

	End Sub
#End Region

End Module
