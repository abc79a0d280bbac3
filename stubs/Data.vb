' Stand-in for the host program's data layer (DataTable, Table, Row, Filler, SQLCommand) and for
' the SQL server behind the 技术文件 connection: every stored table lives in one data file on this
' machine, a DataSet written with its schema; filters are ADO.NET expressions.
Imports System.Data
Imports System.Text.RegularExpressions

Namespace Foxtable

    ''' <summary>The 技术文件 connection: the stored tables, read from and written to one file.</summary>
    Public Class Store
        Public Shared Data As DataSet
        Public Shared FilePath As String
        Public Shared Aliases As New Dictionary(Of String, String)

        ''' <summary>Builds the tables of the schema file; reads the data file, or creates it empty.</summary>
        Public Shared Sub Open(schemaFile As String, dataFile As String)
            Data = New DataSet("技术文件")
            Aliases.Clear()
            For Each line In IO.File.ReadAllLines(schemaFile)
                If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
                If line.Contains("=") AndAlso Not line.Contains(":") Then
                    Dim p = line.Split("="c)
                    Aliases(p(0).Trim()) = p(1).Trim()
                    Continue For
                End If
                Dim t = Data.Tables.Add(line.Substring(0, line.IndexOf(":")).Trim())
                t.Columns.Add("_Identify", GetType(Integer))
                t.Columns.Add("_Locked", GetType(Boolean)).DefaultValue = False
                For Each c In line.Substring(line.IndexOf(":") + 1).Split(","c)
                    Dim w = c.Trim().Split(New Char() {" "c}, 3, StringSplitOptions.RemoveEmptyEntries)
                    Dim kind = If(w.Length > 1, w(1), "")
                    Dim col = t.Columns.Add(w(0), If(kind = "Date", GetType(Date), If(kind = "Int", GetType(Integer),
                        If(kind = "Bool", GetType(Boolean), If(kind = "Double", GetType(Double), GetType(String))))))
                    If w.Length > 2 Then col.Expression = w(2)
                Next
            Next
            FilePath = dataFile
            If IO.File.Exists(dataFile) Then
                Data.ReadXml(dataFile, XmlReadMode.IgnoreSchema)
                Data.AcceptChanges()
            Else
                Write()
            End If
        End Sub

        Public Shared Sub Write()
            Dim dir = IO.Path.GetDirectoryName(IO.Path.GetFullPath(FilePath))
            IO.Directory.CreateDirectory(dir)
            Data.WriteXml(FilePath, XmlWriteMode.WriteSchema)
        End Sub

        ''' <summary>The stored table of a name, or of the name it is known by.</summary>
        Public Shared Function Table(name As String) As System.Data.DataTable
            If Aliases.ContainsKey(name) Then name = Aliases(name)
            Return Data.Tables(name)
        End Function

        ''' <summary>The rows a WHERE selects; as on the SQL server, '' compared with a date is 1900-01-01.</summary>
        Public Shared Function [Select](t As System.Data.DataTable, filter As String) As System.Data.DataRow()
            ' Filters here are ADO.NET DataTable expressions, not T-SQL, so a WHERE that uses
            ' server-only functions or syntax fails in this stub where the SQL server would run
            ' it; only the '' compared with a date case is rewritten.
            Return t.Select(Regex.Replace(If(filter, ""), "(\[([^\]]+)\]\s*(?:=|<>|<=|>=|<|>)\s*)''",
                Function(m) If(t.Columns.Contains(m.Groups(2).Value) AndAlso t.Columns(m.Groups(2).Value).DataType Is GetType(Date), m.Groups(1).Value & "'1900-01-01'", m.Value)))
        End Function

        Public Shared Function Compute(name As String, expr As String, filter As String) As Object
            Dim v = Table(name).Compute(expr, filter)
            Return If(IsDBNull(v), Nothing, v)
        End Function
    End Class

    ''' <summary>A cell collection over one ADO.NET row; a null reads as Nothing.</summary>
    Public Class DataRow
        Public ReadOnly BaseRow As System.Data.DataRow
        Public ReadOnly DataTable As DataTable

        Public Sub New(table As DataTable, row As System.Data.DataRow)
            DataTable = table
            BaseRow = row
        End Sub

        ''' <summary>A cell by column name, or by position among the columns Cols lists (the "_" ones left out).</summary>
        Default Public Property Item(name As Object) As Object
            Get
                Dim v = BaseRow(Column(name))
                Return If(IsDBNull(v), Nothing, v)
            End Get
            Set(value As Object)
                If Locked Then Return
                Dim col = Column(name)
                If value Is Nothing OrElse (TypeOf value Is String AndAlso value = "" AndAlso col.DataType IsNot GetType(String)) Then
                    BaseRow(col) = DBNull.Value
                Else
                    BaseRow(col) = value
                End If
            End Set
        End Property

        Private Function Column(name As Object) As DataColumn
            If TypeOf name IsNot Integer Then Return BaseRow.Table.Columns(CStr(name))
            Return BaseRow.Table.Columns.Cast(Of DataColumn)().Where(Function(c) Not c.ColumnName.StartsWith("_")).ElementAt(CInt(name))
        End Function

        Public Property Locked As Boolean
            Get
                Return BaseRow.RowState <> DataRowState.Detached AndAlso BaseRow.RowState <> DataRowState.Deleted AndAlso
                    BaseRow.Table.Columns.Contains("_Locked") AndAlso True.Equals(BaseRow("_Locked"))
            End Get
            Set(value As Boolean)
                If BaseRow.Table.Columns.Contains("_Locked") Then BaseRow("_Locked") = value
            End Set
        End Property

        Public Function IsNull(name As String) As Boolean
            Return IsDBNull(BaseRow(name))
        End Function

        Public Sub Delete()
            If Not Locked Then BaseRow.Delete()
        End Sub

        Public Sub Save()
            DataTable.SaveRows(New System.Data.DataRow() {BaseRow})
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is DataRow AndAlso CType(obj, DataRow).BaseRow Is BaseRow
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return BaseRow.GetHashCode()
        End Function
    End Class

    ''' <summary>A row as the grid shows it.</summary>
    Public Class Row
        Inherits DataRow

        Public Sub New(table As DataTable, row As System.Data.DataRow)
            MyBase.New(table, row)
        End Sub
    End Class

    Public Class DataRowCollection
        Inherits List(Of DataRow)
        Private ReadOnly owner As DataTable

        Public Sub New(owner As DataTable, rows As IEnumerable(Of DataRow))
            MyBase.New(rows)
            Me.owner = owner
        End Sub

        ''' <summary>Deletes the loaded rows; the store drops them on the next Save.</summary>
        Public Overloads Sub Clear(Optional delete As Boolean = False)
            For Each r In owner.BaseTable.Select()
                If delete Then r.Delete() Else owner.BaseTable.Rows.Remove(r)
            Next
            If Not delete Then owner.BaseTable.AcceptChanges()
        End Sub
    End Class

    ''' <summary>The loaded rows of one stored table (or of a form's table filled from one).</summary>
    Public Class DataTable
        Public ReadOnly Name As String
        ''' <summary>The stored table that Load reads and Save writes.</summary>
        Public StoreName As String
        Public ReadOnly BaseTable As System.Data.DataTable
        Public LoadFilter As String = ""

        Public Sub New(name As String, storeName As String)
            Me.Name = name
            Me.StoreName = storeName
            BaseTable = If(storeName Is Nothing, New System.Data.DataTable(name), Store.Table(storeName).Clone())
            BaseTable.TableName = name
        End Sub

        Public Sub New(name As String, table As System.Data.DataTable)
            Me.Name = name
            BaseTable = table
        End Sub

        Private Function Wrap(r As System.Data.DataRow) As DataRow
            Return If(r Is Nothing, Nothing, New DataRow(Me, r))
        End Function

        ''' <summary>Reloads the stored rows that LoadFilter selects; unsaved edits are dropped.</summary>
        Public Sub Load(Optional async As Boolean = False)
            ' The async argument is ignored: rows are always read at once from the local file
            ' before Load returns.
            Load(Store.Select(Store.Table(StoreName), LoadFilter))
        End Sub

        Friend Sub Load(rows As IEnumerable(Of System.Data.DataRow))
            BaseTable.BeginLoadData()
            BaseTable.Clear()
            For Each r In rows
                BaseTable.ImportRow(r)
            Next
            BaseTable.EndLoadData()
            BaseTable.AcceptChanges()
            RaiseEvent Reloaded()
        End Sub

        Public Event Reloaded()

        Public Sub Save()
            SaveRows(BaseTable.Select("", "", DataViewRowState.Added Or DataViewRowState.ModifiedCurrent Or DataViewRowState.Deleted))
        End Sub

        ''' <summary>Writes adds, edits and deletes of these rows to the stored table.</summary>
        Friend Sub SaveRows(rows As IEnumerable(Of System.Data.DataRow))
            Dim target = Store.Table(StoreName)
            For Each r In rows.ToList()
                Select Case r.RowState
                    Case DataRowState.Deleted
                        Dim id = r("_Identify", DataRowVersion.Original)
                        If Not IsDBNull(id) Then
                            For Each s In target.Select("[_Identify] = " & id) : s.Delete() : Next
                        End If
                    Case DataRowState.Added, DataRowState.Modified
                        Dim s As System.Data.DataRow = Nothing
                        If Not IsDBNull(r("_Identify")) Then s = target.Select("[_Identify] = " & r("_Identify")).FirstOrDefault()
                        If s Is Nothing Then
                            s = target.NewRow()
                            ' The new key is one more than the largest key still stored, so once
                            ' the last row is deleted its key is given out again, unlike a SQL
                            ' Server identity column, which does not reuse values.
                            Dim m = target.Compute("Max(_Identify)", "")
                            r("_Identify") = If(IsDBNull(m), 0, CInt(m)) + 1
                            target.Rows.Add(s)
                        End If
                        For Each c As DataColumn In target.Columns
                            If c.Expression = "" AndAlso r.Table.Columns.Contains(c.ColumnName) Then s(c) = r(c.ColumnName)
                        Next
                    Case Else
                        Continue For
                End Select
                r.AcceptChanges()
            Next
            target.AcceptChanges()
            ' Every save rewrites the whole data file with all tables and the schema, where the
            ' server writes only the changed rows.
            Store.Write()
        End Sub

        Public Function Find(filter As String, Optional sort As String = "", Optional index As Integer = 0) As DataRow
            Dim rows = BaseTable.Select(filter, sort)
            Return If(index < rows.Length, Wrap(rows(index)), Nothing)
        End Function

        Public Function [Select](filter As String, Optional sort As String = "") As List(Of DataRow)
            Return BaseTable.Select(filter, sort).Select(Function(r) Wrap(r)).ToList()
        End Function

        Public Function DeleteFor(filter As String) As Integer
            Dim rows = [Select](filter)
            For Each r In rows : r.Delete() : Next
            Return rows.Count
        End Function

        Public ReadOnly Property DataRows As DataRowCollection
            Get
                Return New DataRowCollection(Me, BaseTable.Select().Select(Function(r) Wrap(r)))
            End Get
        End Property

        Public Function AddNew() As DataRow
            Dim r = BaseTable.NewRow()
            BaseTable.Rows.Add(r)
            Return Wrap(r)
        End Function

        ''' <summary>The distinct values of a column, "a|b|c", for a combo box.</summary>
        Public Function GetComboListString(col As String, Optional filter As String = "", Optional sort As String = "") As String
            Return String.Join("|", BaseTable.Select(filter, If(sort = "", "[" & col & "]", sort)).
                Where(Function(r) Not IsDBNull(r(col))).Select(Function(r) CStr(r(col))).Distinct())
        End Function

        Public Function Compute(expr As String, Optional filter As String = "") As Object
            Dim v = BaseTable.Compute(expr, filter)
            Return If(IsDBNull(v), Nothing, v)
        End Function
    End Class

    Public Class SQLCommand
        Public ConnectionName As String
        Public CommandText As String
        Private Shared ReadOnly Shape As New Regex("^\s*select\s+(distinct\s+)?(.+?)\s+from\s+\{(.+?)\}(?:\s+where\s+(.+))?\s*$",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Friend Shared Function Parse(sql As String) As Match
            Dim m = Shape.Match(sql)
            ' Only a single SELECT of the shape select [distinct] columns from {table} [where ...]
            ' is understood; any other statement, which a SQL server would run, throws
            ' NotSupportedException here.
            If Not m.Success Then Throw New NotSupportedException("SQL not understood: " & sql)
            Return m
        End Function

        ''' <summary>The rows a SELECT gives, as a detached table.</summary>
        Public Function ExecuteReader(Optional withIdentify As Boolean = False) As DataTable
            ' withIdentify is ignored: with * the _Identify and _Locked columns come back anyway,
            ' and with a column list only the listed ones come back.
            Dim m = Parse(CommandText)
            ' ConnectionName is never read, so every command runs against the one local store.
            Dim src = Store.Table(m.Groups(3).Value)
            Dim rows = src.Select(m.Groups(4).Value)
            Dim cols = m.Groups(2).Value.Trim()
            Dim result As System.Data.DataTable
            If cols = "*" Then
                result = src.Clone()
                For Each r In rows : result.ImportRow(r) : Next
            Else
                Dim v = New DataView(src.Clone())
                For Each r In rows : v.Table.ImportRow(r) : Next
                result = v.ToTable(m.Groups(1).Success, cols.Split(","c).Select(Function(c) c.Trim(" "c, "["c, "]"c)).ToArray())
            End If
            result.AcceptChanges()
            Return New DataTable(m.Groups(3).Value, result)
        End Function

        ''' <summary>The first value a SELECT gives; Nothing for NULL. Max(c) is computed over the store.</summary>
        Public Function ExecuteScalar() As Object
            ' GETDATE() gives this machine's clock here, not the server's.
            If Regex.IsMatch(CommandText, "^\s*select\s+getdate\(\)\s*$", RegexOptions.IgnoreCase) Then Return Date.Now
            Dim m = Parse(CommandText)
            If Regex.IsMatch(m.Groups(2).Value, "^\s*(max|min|sum|count)\(", RegexOptions.IgnoreCase) Then
                Return Store.Compute(m.Groups(3).Value, m.Groups(2).Value, m.Groups(4).Value)
            End If
            Dim t = ExecuteReader().BaseTable
            Return If(t.Rows.Count = 0 OrElse IsDBNull(t.Rows(0)(0)), Nothing, t.Rows(0)(0))
        End Function
    End Class

    ''' <summary>Copies columns of the source table's rows into another table.</summary>
    Public Class Filler
        Public SourceTable As DataTable
        Public SourceCols As String
        Public DataTable As DataTable
        Public DataCols As String
        Public Filter As String = ""
        Public ExcludeExistValue As Boolean
        Public Distinct As Boolean

        Public Sub Fill()
            Dim src = SourceCols.Split(","c).Select(Function(c) c.Trim()).ToArray()
            Dim dst = If(DataCols, SourceCols).Split(","c).Select(Function(c) c.Trim()).ToArray()
            Dim seen As New HashSet(Of String)
            Dim key = Function(values As IEnumerable(Of Object)) String.Join(ChrW(1), values.Select(Function(v) Convert.ToString(v)))
            If ExcludeExistValue Then
                For Each r In DataTable.BaseTable.Select() : seen.Add(key(dst.Select(Function(c) r(c)))) : Next
            End If
            For Each r In SourceTable.BaseTable.Select(Filter)
                Dim values = src.Select(Function(c) r(c)).ToArray()
                Dim k = key(values)
                If (Distinct OrElse ExcludeExistValue) AndAlso seen.Contains(k) Then Continue For
                If Distinct Then seen.Add(k)
                Dim n = DataTable.BaseTable.NewRow()
                For i = 0 To dst.Length - 1 : n(dst(i)) = values(i) : Next
                DataTable.BaseTable.Rows.Add(n)
            Next
        End Sub
    End Class

End Namespace
