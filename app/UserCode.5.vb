' On load, builds a tree of distinct full material names from the 技术文件 connection, splitting each
' name into levels at "_".
Imports Foxtable

Partial Public Module UserCode
Public Sub AfterLoad_3f63dbf5(ByVal e As Foxtable.FormEventArgs)
	Dim cmd As SQLCommand
	Dim tb As DataTable
	Dim tv As WinForm.TreeView
	
	cmd=New SQLCommand
	cmd.ConnectionName = "技术文件"
	Cmd.CommandText="SELECT DISTINCT 物料全名 From {物料}"
	tb = cmd.ExecuteReader()
	
	tv = e.Form.Controls("TreeView1")
	
	tv.CreateTree(tb, "物料全名", "_", "", "")
	
	' Uses the same filter that BeforeClose_3f63dbf5 applies when the form closes.
	GlobalProperties.DataTables("物料").LoadFilter = "[_Identify] is null"
	GlobalProperties.DataTables("物料").Load(true)
End Sub
End Module
