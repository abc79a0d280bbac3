' Opens the back-process list form only when the current list row has a back-process list number.
Option Compare Text
Imports Foxtable


Partial Public Module UserCode

Public Sub Click_3cbcbe9b(ByVal e As Foxtable.ControlEventArgs)
	If GlobalProperties.Tables("清单列表").Current?.Item("后工序清单编号") = Nothing Then
		MessageBox.Show("此订单无后工序清单", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)	
	Else	
		GlobalProperties.Forms("后工序清单查询修改").Show()
	End If
End Sub
End Module
