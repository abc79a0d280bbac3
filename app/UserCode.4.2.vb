' Both handlers warn when 主板型号 is empty. When it has a value, the else branches do nothing, so
' either event passes silently.
Imports Foxtable

Partial Public Module UserCode
Public Sub SelectedIndexChanged_3e0aa5d3(ByVal e As Foxtable.ControlEventArgs)
	Dim cb_1 As Foxtable.WinForm.ComboBox
	cb_1 = e.Form.Controls("主板型号")
	If cb_1.Value Is Nothing Then
		MessageBox.Show("请先输入主板型号", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
	Else	

	End If
End Sub

Public Sub MouseDown_3e0aa5d3(ByVal e As Foxtable.ControlMouseEventArgs)
	Dim cb_1 As Foxtable.WinForm.ComboBox
	cb_1 = e.Form.Controls("主板型号")
	If cb_1.Value Is Nothing Then
		MessageBox.Show("请先输入主板型号", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
	Else	

	End If
End Sub
End Module
