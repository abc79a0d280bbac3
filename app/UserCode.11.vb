' Prices each order row in 订单成本计算临时表. For each row it copies the material lines of its
' front-process and back-process customer lists into the scratch table 清单成本计算临时表. It then looks up
' each material's highest purchase price in 物料 and writes the summed 金额 back to the order row. The
' scratch table is cleared at the end of every pass, so one row's lines never carry into the next.
' Finally, the order table gets a single 总计 row summing 金额.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
Public Sub Click_3b9dfcb5(ByVal e As Foxtable.ControlEventArgs)
	Dim Tb As Table
	Dim sg As SubtotalGroup	
	Dim r  As Row
	Dim rs1 As List(Of DataRow)
	Dim fill_1 As Filler
	Dim fill_2 As Filler
	Dim cmd As SQLCommand
	Dim UnitPrice As Double
	Dim dr As DataRow
	Dim Amount As Double
	For Each r In GlobalProperties.Tables("订单成本计算临时表").Rows		
			If r.Item("前工序清单编号") <> Nothing Then
				' Doubling single quotes keeps the list number inside the filter's string literal.
				GlobalProperties.DataTables("客户清单").LoadFilter = "[清单编号] = '" & Convert.ToString(r.Item("前工序清单编号")).Replace("'", "''") & "'"
				GlobalProperties.DataTables("客户清单").Load(True)
				GlobalProperties.DataTables("清单成本计算临时表").DataRows.Clear(TRUE)
				fill_1 = New Filler
				fill_1.SourceTable = GlobalProperties.DataTables("客户清单")
				fill_1.SourceCols = "材料编码,材料名称,型号规格,单机量"
				fill_1.DataTable = GlobalProperties.DataTables("清单成本计算临时表")
				fill_1.DataCols = "材料编码,材料名称,型号规格,单机量"
				fill_1.ExcludeExistValue = False
				fill_1.Distinct = False
				fill_1.Fill()
				GlobalProperties.DataTables("清单成本计算临时表").save()
			End If
			If r.Item("后工序清单编号") <> Nothing Then
				GlobalProperties.DataTables("客户后工序清单").LoadFilter = "[清单编号] = '" & Convert.ToString(r.Item("后工序清单编号")).Replace("'", "''") & "'"	
				GlobalProperties.DataTables("客户后工序清单").Load(TRUE)	
				fill_2 = New Filler
				fill_2.SourceTable = GlobalProperties.DataTables("客户后工序清单")
				fill_2.SourceCols = "材料编码,材料名称,型号规格,单机量"
				' Back-process lines are appended to the same scratch table after any
				' front-process lines, so both are priced together: 2 front plus 1 back material
				' give 3 priced lines.
				fill_2.DataTable = GlobalProperties.DataTables("清单成本计算临时表")
				fill_2.DataCols = "材料编码,材料名称,型号规格,单机量"
				fill_2.ExcludeExistValue = False
				fill_2.Distinct = False
				fill_2.Fill()	
				GlobalProperties.DataTables("清单成本计算临时表").save()						
			End If							
			' Lines with a zero 单机量 are neither priced nor added to the total.
			rs1 = GlobalProperties.DataTables("清单成本计算临时表").Select("[单机量] <> 0 ")
			
			If rs1.Count > 0 Then
				For Each dr In rs1
					cmd = New SQLCommand
					cmd.CommandText = "Select Max(采购单价) From {物料} Where 代码 = '" & Convert.ToString(dr.Item("材料编码")).Replace("'", "''") & "'"
					cmd.ConnectionName = "技术文件"
					UnitPrice = cmd.ExecuteScalar
					dr.Item("单价") = UnitPrice
					' 金额 is read only after this row's 单价 has been set, and it accumulates across
					' both lists.
					Amount = Amount + dr.Item("金额")
				Next
			End If			
			r.Item("金额") = Amount
			' Resets the total so the next order row starts its sum from zero.
			Amount = 0	
			GlobalProperties.DataTables("清单成本计算临时表").DataRows.Clear(TRUE)	
	Next	
	Tb = GlobalProperties.Tables("订单成本计算临时表")
	Tb.SubtotalGroups.Clear
	Tb.GroupAboveData = false
	Tb.TreeVisible = false
	Tb.SpillNode = true
	sg = New SubtotalGroup	
	sg.Aggregate = AggregateEnum.Sum
	' "*" groups over the whole table, giving one total row rather than one per group.
	sg.GroupOn = "*"
	sg.TotalOn = "金额"
	sg.Caption = "总计"
	Tb.SubtotalGroups.Add(sg)
	Tb.Subtotal(False)	
End Sub
End Module
