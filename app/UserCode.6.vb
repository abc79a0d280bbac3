' Saves pending 物料 edits, then reloads 物料 with the filter AfterLoad_3f63dbf5 uses.
Imports Foxtable


Partial Public Module UserCode
Public Sub BeforeClose_3f63dbf5(ByVal e As Foxtable.FormEventArgs)

	GlobalProperties.DataTables("物料").Save()
	GlobalProperties.DataTables("物料").LoadFilter = "[_Identify] is null"
	GlobalProperties.DataTables("物料").Load(true)

End Sub
End Module
