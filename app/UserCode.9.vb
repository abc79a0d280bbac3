' Selecting the back-process option enables its number box and clears and disables the
' front-process number. Unchecking changes nothing here.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
Public Sub CheckedChanged_46e68ac2(ByVal e As Foxtable.ControlEventArgs)
	If e.Form.Controls("单选后工序清单").checked =True Then
		e.Form.Controls("后工序清单编号").Enabled = True
		e.Form.Controls("前工序清单编号").value =nothing
		e.Form.Controls("前工序清单编号").Enabled = False
	End If
End Sub
End Module
