' Both handlers warn that the list is incomplete unless the model, list number and model
' description controls all hold values. One runs when the selection changes, the other on
' mouse-down.
Imports Foxtable

Partial Public Module UserCode
Public Sub SelectedIndexChanged_450bdb1d(ByVal e As Foxtable.ControlEventArgs)
    Dim txb_1 As Foxtable.WinForm.TextBox
    Dim txb_2 As Foxtable.WinForm.TextBox
    Dim cb_1 As Foxtable.WinForm.ComboBox
    cb_1 = e.Form.Controls("机型")
    txb_2 = e.Form.Controls("清单编号")
    txb_1 = e.Form.Controls("机型描述")
    ' The nesting exits silently only when all three values are present, and any single empty
    ' control shows the message.
    If cb_1.Value Is Nothing Then
    Else
        If txb_2.Value Is Nothing Then
		Else
			If txb_1.Value Is Nothing Then
			Else
				Exit Sub
			End If
		End If
	End If	
    MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
End Sub

Public Sub MouseDown_450bdb1d(ByVal e As Foxtable.ControlMouseEventArgs)
    Dim txb_1 As Foxtable.WinForm.TextBox
    Dim txb_2 As Foxtable.WinForm.TextBox
    Dim cb_1 As Foxtable.WinForm.ComboBox	
    cb_1 = e.Form.Controls("机型")
    txb_2 = e.Form.Controls("清单编号")
    txb_1 = e.Form.Controls("机型描述")
    ' Same check as above, repeated so that clicking the combo box also warns.
    If cb_1.Value Is Nothing Then
    Else
        If txb_2.Value Is Nothing Then
		Else
			If txb_1.Value Is Nothing Then
			Else
				Exit Sub
			End If
		End If
	End If
	MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
End Sub
End Module
