' Stand-in for the host's Excel objects (Foxtable.XLS), handing on to the NPOI package, and for
' its Process, which opens a file with the program the machine has for it.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Foxtable.XLS

    Public Class Cell
        Private ReadOnly cell As ICell

        Public Sub New(cell As ICell)
            Me.cell = cell
        End Sub

        Public Property Value As Object
            Get
                Return If(cell.CellType = CellType.Numeric, CObj(cell.NumericCellValue), cell.StringCellValue)
            End Get
            Set(v As Object)
                If v Is Nothing Then
                    cell.SetBlank()
                ElseIf TypeOf v Is Double OrElse TypeOf v Is Integer OrElse TypeOf v Is Decimal OrElse TypeOf v Is Single Then
                    cell.SetCellValue(CDbl(v))
                Else
                    cell.SetCellValue(CStr(v)) ' as VB shows it: a date without its midnight time
                End If
            End Set
        End Property
    End Class

    Public Class Sheet
        Private ReadOnly sheet As ISheet

        Public Sub New(sheet As ISheet)
            Me.sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(row As Integer, col As Integer) As Cell
            Get
                Dim r = If(sheet.GetRow(row), sheet.CreateRow(row))
                Return New Cell(If(r.GetCell(col), r.CreateCell(col)))
            End Get
        End Property
    End Class

    Public Class Book
        Private ReadOnly workbook As New HSSFWorkbook()

        Public Sub New()
            workbook.CreateSheet("Sheet1")
        End Sub

        Public ReadOnly Property Sheets(index As Integer) As Sheet
            Get
                Return New Sheet(workbook.GetSheetAt(index))
            End Get
        End Property

        Public Sub Save(path As String)
            Using f = IO.File.Create(path)
                workbook.Write(f)
            End Using
        End Sub
    End Class

End Namespace

Namespace Foxtable

    Public Class Process
        Public File As String

        ''' <summary>Opens the file with the machine's program for it, else writes its path to the output.</summary>
        Public Sub Start()
            Dim opener = Environment.GetEnvironmentVariable("PATH").Split(IO.Path.PathSeparator).
                Select(Function(d) IO.Path.Combine(d, "xdg-open")).FirstOrDefault(Function(p) IO.File.Exists(p))
            ' The file as this machine names it ("c:\reports\x.xls" is ./c:/reports/x.xls under MONO_IOMAP=all).
            Dim path = IO.Path.GetFullPath(File.Replace("\"c, IO.Path.DirectorySeparatorChar))
            If opener Is Nothing Then
                Console.WriteLine(path)
            Else
                System.Diagnostics.Process.Start(opener, """" & path & """")
            End If
        End Sub
    End Class

End Namespace
