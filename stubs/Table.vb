' Stand-in for the host program's grid view of a DataTable (Table, Col, subtotals): the rows in
' grid order, the current row, the columns, and the cell-edit history behind Undo and Redo.
Imports System.Data

Namespace Foxtable

    Public Enum AggregateEnum
        Sum
    End Enum

    Public Enum BooleanEnum
        [Default]
        [True]
        [False]
    End Enum

    Public Class SubtotalGroup
        Public Aggregate As AggregateEnum
        Public GroupOn As String
        Public TotalOn As String
        Public Caption As String
    End Class

    Public Class Col
        Private ReadOnly owner As Table
        Public ReadOnly Name As String

        Public Sub New(owner As Table, name As String)
            Me.owner = owner
            Me.Name = name
        End Sub

        Public Property Visible As Boolean
            Get
                Return Not owner.Hidden.Contains(Name)
            End Get
            Set(value As Boolean)
                If value Then owner.Hidden.Remove(Name) Else owner.Hidden.Add(Name)
                owner.OnChanged()
            End Set
        End Property

        ''' <summary>
        ''' Only Integer, Double and Decimal columns count as numeric here. A Long, Single, Short or
        ''' Byte column gives False, although those are numeric types in .NET too.
        ''' </summary>
        Public Function IsNumeric() As Boolean
            Dim t = owner.DataTable.BaseTable.Columns(Name).DataType
            Return t Is GetType(Integer) OrElse t Is GetType(Double) OrElse t Is GetType(Decimal)
        End Function
    End Class

    Public Class Table
        Public ReadOnly Name As String
        Public ReadOnly DataTable As DataTable
        Public ReadOnly View As DataView
        Public ReadOnly Hidden As New HashSet(Of String)
        Public ReadOnly SubtotalGroups As New List(Of SubtotalGroup)
        Private ReadOnly totals As New List(Of System.Data.DataRow)
        Public GroupAboveData, TreeVisible, SpillNode As Boolean
        Public Font As New System.Drawing.Font("宋体", 9)
        Public TopRow, BottomRow, LeftCol, RightCol As Integer
        Private _position As Integer = -1
        Private _allowEdit As Boolean = True
        Private ReadOnly undoStack As New Stack(Of Object())
        Private ReadOnly redoStack As New Stack(Of Object())
        Private replaying As Boolean

        ''' <summary>Raised when the rows, the current row, the columns or a cell change.</summary>
        Public Event Changed()

        Public Sub New(table As DataTable)
            Name = table.Name
            DataTable = table
            ' A subtotal's caption row holds the total of an expression column in a hidden column,
            ' which the expression then shows.
            For Each c In table.BaseTable.Columns.Cast(Of DataColumn)().Where(Function(x) x.Expression <> "").ToList()
                table.BaseTable.Columns.Add("_" & c.ColumnName, c.DataType)
                c.Expression = "IsNull([_" & c.ColumnName & "], " & c.Expression & ")"
            Next
            View = New DataView(table.BaseTable)
            AddHandler table.Reloaded, Sub()
                                           undoStack.Clear() : redoStack.Clear()
                                           _position = If(View.Count > 0, 0, -1)
                                           OnChanged()
                                       End Sub
            AddHandler table.BaseTable.ColumnChanging, Sub(s, e)
                                                           If Not replaying AndAlso e.Row.RowState <> DataRowState.Detached AndAlso Not e.Column.ColumnName.StartsWith("_") Then
                                                               ' The args are kept: a later handler may still change the value that redo writes.
                                                               undoStack.Push({e.Row, e.Column.ColumnName, e.Row(e.Column), e})
                                                               redoStack.Clear()
                                                           End If
                                                       End Sub
            AddHandler table.BaseTable.ColumnChanged, Sub(s, e) OnChanged()
            AddHandler View.ListChanged, Sub(s, e)
                                             If _position >= View.Count Then _position = View.Count - 1
                                             OnChanged()
                                         End Sub
        End Sub

        Friend Sub OnChanged()
            RaiseEvent Changed()
        End Sub

        Public Property Position As Integer
            Get
                Return _position
            End Get
            Set(value As Integer)
                _position = Math.Min(value, View.Count - 1)
                OnChanged()
            End Set
        End Property

        Public ReadOnly Property Current As Row
            Get
                Return If(_position >= 0 AndAlso _position < View.Count, New Row(DataTable, View(_position).Row), Nothing)
            End Get
        End Property

        ''' <summary>The rows in grid order.</summary>
        Public ReadOnly Property Rows As List(Of Row)
            Get
                Return View.Cast(Of DataRowView)().Select(Function(v) New Row(DataTable, v.Row)).ToList()
            End Get
        End Property

        Public ReadOnly Property Cols As ColCollection
            Get
                Return New ColCollection(DataTable.BaseTable.Columns.Cast(Of DataColumn)().
                    Where(Function(c) Not c.ColumnName.StartsWith("_")).Select(Function(c) New Col(Me, c.ColumnName)))
            End Get
        End Property

        Public Property Sort As String
            Get
                Return View.Sort
            End Get
            Set(value As String)
                View.Sort = value
            End Set
        End Property

        Public Property AllowEdit As Boolean
            Get
                Return _allowEdit
            End Get
            Set(value As Boolean)
                _allowEdit = value
                OnChanged()
            End Set
        End Property

        ''' <summary>Adds blank rows; the last one becomes current.</summary>
        Public Function AddNew(Optional count As Integer = 1) As Row
            Dim r As DataRow = Nothing
            For i = 1 To count : r = DataTable.AddNew() : Next
            Position = FindRow(r)
            Return Current
        End Function

        Public Function FindRow(row As DataRow) As Integer
            If row Is Nothing Then Return -1
            For i = 0 To View.Count - 1
                If View(i).Row Is row.BaseRow Then Return i
            Next
            Return -1
        End Function

        ''' <summary>Fills this table from a stored table; Save then writes back to it.</summary>
        Public Sub Fill(sql As String, connection As String, Optional [readOnly] As Boolean = False)
            Dim m = SQLCommand.Parse(sql)
            DataTable.StoreName = m.Groups(3).Value
            Dim source = Store.Table(DataTable.StoreName)
            If DataTable.BaseTable.Columns.Count <> source.Columns.Count Then
                DataTable.BaseTable.Clear()
                DataTable.BaseTable.Columns.Clear()
                For Each c As DataColumn In source.Columns
                    DataTable.BaseTable.Columns.Add(c.ColumnName, c.DataType, c.Expression)
                Next
            End If
            DataTable.Load(Store.Select(source, m.Groups(4).Value))
            AllowEdit = Not [readOnly]
        End Sub

        ''' <summary>Replaces the caption rows below the data: one for each group, its TotalOn column
        ''' summed over the data rows. Caption rows are never saved.</summary>
        Public Sub Subtotal(Optional keep As Boolean = False)
            For Each r In totals
                If r.RowState <> DataRowState.Detached AndAlso r.RowState <> DataRowState.Deleted Then r.Delete() : r.AcceptChanges()
            Next
            totals.Clear()
            ' GroupOn is never read here. Each group gives one caption row holding its TotalOn sum
            ' over the whole table, not one row for each distinct GroupOn value.
            For Each g In SubtotalGroups
                Dim total = DataTable.BaseTable.Compute("Sum([" & g.TotalOn & "])", "")
                Dim first = Cols.Select(Function(c) c.Name).First(Function(c) DataTable.BaseTable.Columns(c).DataType Is GetType(String))
                Dim values(DataTable.BaseTable.Columns.Count - 1) As Object
                values(DataTable.BaseTable.Columns(first).Ordinal) = g.Caption
                Dim held = If(DataTable.BaseTable.Columns.Contains("_" & g.TotalOn), "_" & g.TotalOn, g.TotalOn)
                values(DataTable.BaseTable.Columns(held).Ordinal) = total
                totals.Add(DataTable.BaseTable.LoadDataRow(values, True))
            Next
        End Sub

        Public ReadOnly Property CanUndo As Boolean
            Get
                Return undoStack.Count > 0
            End Get
        End Property

        Public ReadOnly Property CanRedo As Boolean
            Get
                Return redoStack.Count > 0
            End Get
        End Property

        Friend Sub Replay(undo As Boolean)
            Dim from = If(undo, undoStack, redoStack)
            If from.Count = 0 Then Return
            Dim edit = from.Pop()
            Dim row = CType(edit(0), System.Data.DataRow)
            replaying = True
            If row.RowState <> DataRowState.Deleted AndAlso row.RowState <> DataRowState.Detached Then row(CStr(edit(1))) = If(undo, edit(2), CType(edit(3), DataColumnChangeEventArgs).ProposedValue)
            replaying = False
            Dim target = If(undo, redoStack, undoStack)
            target.Push(edit)
        End Sub

        ''' <summary>Swaps two rows' contents (so they trade places in the grid); their edit history goes with them.</summary>
        Friend Sub Swap(a As System.Data.DataRow, b As System.Data.DataRow)
            Dim values = Function(r As System.Data.DataRow) r.ItemArray.Select(Function(v, i) If(r.Table.Columns(i).Expression = "", v, Nothing)).ToArray()
            Dim first = values(a)
            replaying = True
            a.ItemArray = values(b)
            b.ItemArray = first
            replaying = False
            For Each edit In undoStack.Concat(redoStack)
                edit(0) = If(edit(0) Is a, b, If(edit(0) Is b, a, edit(0)))
            Next
        End Sub
    End Class

    Public Class ColCollection
        Inherits List(Of Col)

        Public Sub New(cols As IEnumerable(Of Col))
            MyBase.New(cols)
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As Col
            Get
                Return Me.First(Function(c) c.Name = name)
            End Get
        End Property
    End Class

End Namespace
