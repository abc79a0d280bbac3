' When the change-order number changes, loads that order, moves the change-order list to it, and
' refills the parameter table with its changes. An unknown number only shows a message.
Imports Foxtable

Partial Public Module UserCode

Public Sub ValueChanged_44d3d9e0(ByVal e As Foxtable.ControlEventArgs)
	Dim dr As DataRow
	
	GlobalProperties.DataTables("技术文件更改单列表").LoadFilter = "[技术文件更改单号] = '" & Convert.ToString(e.Form.Controls("更改单号").value).Replace("'", "''") & "'"
	GlobalProperties.DataTables("技术文件更改单列表").Load(true)
	
	' Find searches only the rows just loaded by the filter above.
	dr = GlobalProperties.DataTables("技术文件更改单列表").Find("[技术文件更改单号] = '" & Convert.ToString(e.Form.Controls("更改单号").value).Replace("'", "''") & "'")
	
	If dr IsNot Nothing Then
		' Selects the matching row in the visible list.
		GlobalProperties.Tables("技术文件更改单列表").Position = GlobalProperties.Tables("技术文件更改单列表").FindRow(dr)
		GlobalProperties.DataTables("客户清单生成器_配管参数/客户要求").DataRows.Clear(TRUE)
		' Clearing first means the table shows only this order's change lines, read from 技术文件更改
		' through the 技术文件 connection.
		GlobalProperties.Tables("客户清单生成器_配管参数/客户要求").Fill("Select * From {技术文件更改} where [更改单号] = '" & Convert.ToString(e.Form.Controls("更改单号").value).Replace("'", "''") & "'", "技术文件", TRUE)
		GlobalProperties.Tables("客户清单生成器_配管参数/客户要求").Cols("功能").Visible = false
		GlobalProperties.Tables("客户清单生成器_配管参数/客户要求").Cols("更改单号").Visible = false
	Else
		MessageBox.Show("无法查找到相应的技术文件更改单!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
	End If
End Sub
End Module
