' Warns on mouse-down unless the list-entry form's model, list number and function description all
' hold values.
Imports Foxtable

Partial Public Module UserCode
Public Sub MouseDown_3bf84748(ByVal e As Foxtable.ControlMouseEventArgs)
    Dim txb_2 As Foxtable.WinForm.TextBox
    Dim txb_3 As Foxtable.WinForm.TextBox
    Dim cb_1 As Foxtable.WinForm.ComboBox
    cb_1 = e.Form.Controls("型号")
    txb_2 = e.Form.Controls("清单编号")
    txb_3 = e.Form.Controls("功能描述")
    ' Any one empty control falls through to the message, and only all three filled exits
    ' silently.
    If cb_1.Value Is Nothing Then
    Else
        If txb_2.Value Is Nothing Then
		Else
			If txb_3.Value Is Nothing Then
			Else
				Exit Sub
			End If
		End If
	End If
	MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
End Sub
End Module
