Imports Foxtable

Partial Public Module UserCode
''' <summary>
''' Exports every row and column of the 后工序清单查询修改_Table1 grid to an .xls sheet, then opens it.
''' </summary>
Public Sub Click_47486b49(ByVal e As Foxtable.ControlEventArgs)
	Dim Tb As Table
	Dim Book As XLS.Book
	Dim Sheet As XLS.Sheet
	Dim I As Integer
	Dim J As Integer
	Dim Process As Process
	Tb = GlobalProperties.Tables("后工序清单查询修改_Table1")	
	Book = new XLS.Book
	Sheet = book.Sheets(0)	
	For I = 0 To Tb.Cols.Count - 1
		Sheet(0, I).Value = Tb.Cols(I).Name
	Next
	For I = 0 To Tb.Rows.Count - 1
		For J = 0 To Tb.Cols.Count - 1
			' Sheet row I+1 leaves row 0 for the headings, and index J keeps each value under its
			' column name.
			Sheet(I+1, J).Value = Tb.Rows(I)(J)
		Next
	Next
	' Writes to a fixed path; the folder c:\reports is created when missing.
	IO.Directory.CreateDirectory(IO.Path.GetDirectoryName("c:\reports\后工序.xls"))
	book.Save("c:\reports\后工序.xls")
	Process = new Process
	Process.File = "c:\reports\后工序.xls"
	' Opens the saved file with the program Windows has for .xls.
	Process.Start()
End Sub
End Module
