' Stand-in for the host program's main window: the ribbon, quick-access bar and application menu
' of the project's menu definition, one editable grid tab per stored table with the grid context
' menu, the status bar, and the system commands (Syscmd) those menus run.
Imports WF = System.Windows.Forms

Namespace Foxtable.RibbonMenu

    Public Class Button
        Public ReadOnly Name As String
        Public ReadOnly Item As WF.ToolStripItem

        Public Sub New(name As String, item As WF.ToolStripItem)
            Me.Name = name
            Me.Item = item
        End Sub

        Public Property Enabled As Boolean
            Get
                Return Item.Enabled
            End Get
            Set(value As Boolean)
                Item.Enabled = value
            End Set
        End Property

        Public Sub PerformClick()
            Item.PerformClick()
        End Sub
    End Class

    Public Class ItemContainer
        Public ReadOnly Items As New Dictionary(Of String, Button)

        Public ReadOnly Property LeftItems As Dictionary(Of String, Button)
            Get
                Return Items
            End Get
        End Property
    End Class

    Public Class RibbonButtonEventArgs
        Inherits EventArgs
        Public ReadOnly Button As Button

        Public Sub New(button As Button)
            Me.Button = button
        End Sub
    End Class

    Public Class StatusBar
        Public Shared Property Message3 As String
            Get
                Return Project.MainWindow.Status(0).Text
            End Get
            Set(value As String)
                Project.MainWindow.Status(0).Text = value
            End Set
        End Property
    End Class

End Namespace

Namespace Foxtable

    Public Class ContextCommandEventArgs
        Inherits EventArgs
    End Class

    Public Class MainWindow
        Inherits WF.Form
        Public ReadOnly Tabs As New WF.TabControl With {.Dock = WF.DockStyle.Fill}
        Public ReadOnly Grids As New Dictionary(Of Table, WF.DataGridView)
        Public ReadOnly Status As WF.ToolStripStatusLabel() = {New WF.ToolStripStatusLabel(), New WF.ToolStripStatusLabel(), New WF.ToolStripStatusLabel()}
        Public ReadOnly Ribbon As New WF.ToolStrip With {.LayoutStyle = WF.ToolStripLayoutStyle.Flow}
        Private ReadOnly timer As New WF.Timer With {.Interval = 1000}

        Public Sub New()
            Text = "技术文件 - " & User.Name
            Width = 1000 : Height = 700
            Dim bar As New WF.StatusStrip
            bar.Items.AddRange(Status)
            Dim menu As New WF.ContextMenuStrip
            Dim quick As New WF.ToolStrip, appMenu As New WF.MenuStrip, file As New WF.ToolStripMenuItem("文件")
            appMenu.Items.Add(file)
            QAT = New RibbonMenu.ItemContainer
            ApplicationMenu = New RibbonMenu.ItemContainer
            Controls.Add(Tabs) : Controls.Add(Ribbon) : Controls.Add(quick) : Controls.Add(appMenu) : Controls.Add(bar)
            For Each line In Project.Menu
                Dim procedures = Project.ProceduresOf(line(2))
                Select Case line(0)
                    Case "project"
                        AddHandler Tabs.SelectedIndexChanged, Sub() ChangeTable(procedures)
                        AddHandler timer.Tick, Sub() If procedures.ContainsKey("SystemIdle") Then Project.Call(procedures("SystemIdle"))
                        If procedures.ContainsKey("AfterSelRangeChange") Then selRange = procedures("AfterSelRangeChange")
                        tableChanged = procedures
                    Case "context"
                        Dim item = menu.Items.Add(line(1))
                        AddHandler item.Click, Sub() Project.Call(procedures("Click"), New ContextCommandEventArgs())
                    Case Else
                        Dim item As WF.ToolStripItem = If(line(0) = "app", New WF.ToolStripMenuItem(line(1)), New WF.ToolStripButton(line(1)))
                        Dim button As New RibbonMenu.Button(line(1), item)
                        Select Case line(0)
                            Case "app" : file.DropDownItems.Add(item) : ApplicationMenu.Items(line(1)) = button
                            Case "qat" : quick.Items.Add(item) : QAT.Items(line(1)) = button
                            Case Else : Ribbon.Items.Add(item)
                        End Select
                        If procedures.ContainsKey("Click") Then AddHandler item.Click, Sub() Project.Call(procedures("Click"), New RibbonMenu.RibbonButtonEventArgs(button))
                        If procedures.ContainsKey("DoubleClick") Then AddHandler item.DoubleClick, Sub() Project.Call(procedures("DoubleClick"), New RibbonMenu.RibbonButtonEventArgs(button))
                        item.DoubleClickEnabled = procedures.ContainsKey("DoubleClick")
                End Select
            Next
            For Each t In Tables.Values.ToList()
                Dim page As New WF.TabPage(t.Name)
                Dim grid = New WinForm.Grid(t.Name, t)
                Dim g = CType(grid.BaseControl, WF.DataGridView)
                g.Dock = WF.DockStyle.Fill
                g.ContextMenuStrip = menu
                Grids(t) = g
                page.Controls.Add(g)
                Tabs.TabPages.Add(page)
                AddHandler g.SelectionChanged, Sub() SelectionChanged(t, g)
            Next
            AddHandler Load, Sub()
                                 ChangeTable(tableChanged)
                                 timer.Start()
                             End Sub
            AddHandler FormClosed, Sub() timer.Stop()
        End Sub

        Private selRange As Reflection.MethodInfo
        Private tableChanged As Dictionary(Of String, Reflection.MethodInfo)

        Public ReadOnly Property CurrentTable As Table
            Get
                Return If(Tabs.SelectedTab Is Nothing, Nothing, Tables(Tabs.SelectedTab.Text))
            End Get
        End Property

        Public ReadOnly Property CurrentGrid As WF.DataGridView
            Get
                Return Grids(CurrentTable)
            End Get
        End Property

        Private Sub ChangeTable(procedures As Dictionary(Of String, Reflection.MethodInfo))
            If procedures IsNot Nothing AndAlso procedures.ContainsKey("CurrentTableChanged") Then Project.Call(procedures("CurrentTableChanged"))
            If True.Equals(Vars.Var("SysUpdatePrintInfo")) AndAlso CurrentTable IsNot Nothing Then
                Status(2).Text = CurrentTable.Name & ": " & CurrentTable.View.Count & " 行"
                Vars.Var("SysUpdatePrintInfo") = False
            End If
            ' The sum follows the new table's selection.
            If CurrentTable IsNot Nothing Then SelectionChanged(CurrentTable, CurrentGrid)
        End Sub

        ''' <summary>Gives the table its selected range, raises AfterSelRangeChange, shows the sum it asks for.</summary>
        Private Sub SelectionChanged(t As Table, g As WF.DataGridView)
            Dim cells = g.SelectedCells.Cast(Of WF.DataGridViewCell)().ToList()
            If cells.Count = 0 Then
                If t Is CurrentTable Then Status(1).Text = ""
                Return
            End If
            Dim index = Function(c As WF.DataGridViewCell) t.Cols.FindIndex(Function(col) col.Name = g.Columns(c.ColumnIndex).Name)
            t.TopRow = cells.Min(Function(c) c.RowIndex) : t.BottomRow = cells.Max(Function(c) c.RowIndex)
            t.LeftCol = cells.Min(index) : t.RightCol = cells.Max(index)
            If selRange Is Nothing Then Return
            Project.Call(selRange, New TableEventArgs(t))
            Status(1).Text = If(True.Equals(Vars.Var("SysUpdateAggregate")),
                "合计: " & cells.Sum(Function(c) If(IsNumeric(c.Value), CDbl(c.Value), 0)), "")
        End Sub
    End Class

    ''' <summary>The system commands of the menus, each on the current table of the main window.</summary>
    Public Class Syscmd
        Private Shared ReadOnly Property Grid As WF.DataGridView
            Get
                Return Foxtable.Project.MainWindow.CurrentGrid
            End Get
        End Property

        ''' <summary>False on a table with no current cell (an empty one): a command with nothing to act on does nothing.</summary>
        Private Shared ReadOnly Property HasCell As Boolean
            Get
                Return Grid.CurrentCell IsNot Nothing AndAlso CurrentTable.Current IsNot Nothing
            End Get
        End Property

        Private Shared ReadOnly Property ColumnName As String
            Get
                Return Grid.Columns(Grid.CurrentCell.ColumnIndex).Name
            End Get
        End Property

        Public Class Row
            Public Shared Sub AddNew()
                CurrentTable.AddNew()
            End Sub

            Public Shared Sub Insert()
                If Not HasCell Then Return
                Dim t = CurrentTable
                Dim r = t.DataTable.BaseTable.NewRow()
                t.DataTable.BaseTable.Rows.InsertAt(r, Math.Max(0, t.DataTable.BaseTable.Rows.IndexOf(t.Current.BaseRow)))
                t.Position = t.FindRow(New DataRow(t.DataTable, r))
            End Sub

            Public Shared Sub Delete()
                If Not HasCell Then Return
                Dim t = CurrentTable, position = t.Position
                t.Current.Delete()
                t.Position = position ' the next row becomes current (Mono's grid moves one row too far)
            End Sub

            Public Shared Sub MoveUp()
                Move(-1)
            End Sub

            Public Shared Sub MoveDown()
                Move(1)
            End Sub

            Private Shared Sub Move(offset As Integer)
                Dim t = CurrentTable
                Dim other = t.Position + offset
                If other < 0 OrElse other >= t.View.Count Then Return
                t.Swap(t.View(t.Position).Row, t.View(other).Row)
                t.Position = other
            End Sub

            Public Shared Sub Height()
                Dim h = Interaction.InputBox("行高:", "行高", Grid.RowTemplate.Height.ToString())
                If IsNumeric(h) Then
                    For Each r As WF.DataGridViewRow In Grid.Rows : r.Height = CInt(h) : Next
                End If
            End Sub
        End Class

        Public Class Column
            Public Shared Sub MoveLeft()
                Move(-1)
            End Sub

            Public Shared Sub MoveRight()
                Move(1)
            End Sub

            Private Shared Sub Move(offset As Integer)
                If Not HasCell Then Return
                Dim c = Grid.Columns(ColumnName)
                Dim visible = Grid.Columns.Cast(Of WF.DataGridViewColumn)().Where(Function(x) x.Visible).OrderBy(Function(x) x.DisplayIndex).ToList()
                Dim i = visible.IndexOf(c) + offset
                If i < 0 OrElse i >= visible.Count Then Return
                Dim ordinal = CurrentTable.DataTable.BaseTable.Columns(visible(i).Name).Ordinal
                CurrentTable.DataTable.BaseTable.Columns(c.Name).SetOrdinal(ordinal)
                ' The grid's columns follow the table's new order when it is bound again (Mono's
                ' DisplayIndex does not shift the other columns); widths, frozen state and the cell stay.
                Dim kept = Grid.Columns.Cast(Of WF.DataGridViewColumn)().ToDictionary(Function(x) x.Name, Function(x) {x.Width, If(x.Frozen, 1, 0)})
                Dim row = Grid.CurrentCell.RowIndex
                Grid.DataSource = Nothing
                Grid.DataSource = CurrentTable.View
                For Each x As WF.DataGridViewColumn In Grid.Columns
                    x.Width = kept(x.Name)(0) : x.Frozen = kept(x.Name)(1) = 1
                Next
                Grid.CurrentCell = Grid.Rows(row).Cells(c.Name)
            End Sub

            Public Shared Sub Hide()
                If Not HasCell Then Return
                CurrentTable.Cols(ColumnName).Visible = False
            End Sub

            Public Shared Sub UnHide()
                CurrentTable.Hidden.Clear()
                CurrentTable.OnChanged()
            End Sub

            Public Shared Sub Freeze()
                If Not HasCell Then Return
                Grid.Columns(ColumnName).Frozen = True
            End Sub

            Public Shared Sub UnFreeze()
                For Each c As WF.DataGridViewColumn In Grid.Columns : c.Frozen = False : Next
            End Sub

            Public Shared Sub Width()
                If Not HasCell Then Return
                Dim w = Interaction.InputBox("列宽:", "列宽", Grid.Columns(ColumnName).Width.ToString())
                If IsNumeric(w) Then Grid.Columns(ColumnName).Width = CInt(w)
            End Sub
        End Class

        Public Class Edit
            Public Shared Sub Undo()
                CurrentTable.Replay(True)
            End Sub

            Public Shared Sub Redo()
                CurrentTable.Replay(False)
            End Sub

            Public Shared Sub Copy()
                If Not HasCell Then Return
                Dim text = Convert.ToString(CurrentTable.Current(ColumnName))
                If text = "" Then WF.Clipboard.Clear() Else WF.Clipboard.SetText(text)
            End Sub

            Public Shared Sub Cut()
                If Not HasCell Then Return
                Copy()
                CurrentTable.Current(ColumnName) = Nothing
            End Sub

            ''' <summary>A cell that cannot take the text refuses it, without an error and without an undo step.</summary>
            Public Shared Sub Paste()
                If Not HasCell Then Return
                Dim text = WF.Clipboard.GetText()
                Try
                    If text <> "" Then Convert.ChangeType(text, CurrentTable.DataTable.BaseTable.Columns(ColumnName).DataType)
                Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                    Return
                End Try
                CurrentTable.Current(ColumnName) = text
            End Sub
        End Class

        Public Class Sort
            Public Shared Sub Ascending()
                By(" ASC")
            End Sub

            Public Shared Sub Descending()
                By(" DESC")
            End Sub

            Public Shared Sub UnSort()
                By("")
            End Sub

            ''' <summary>Sorts on the current column, or unsorts; the cell stays in that column.</summary>
            Private Shared Sub By(order As String)
                If Not HasCell Then Return
                Dim name = ColumnName
                CurrentTable.Sort = If(order = "", "", "[" & name & "]" & order)
                If CurrentTable.Position >= 0 Then Grid.CurrentCell = Grid.Rows(CurrentTable.Position).Cells(name)
            End Sub
        End Class

        Public Class Table
            ''' <summary>Docks the grid to fill its tab, or undocks it to its own size.</summary>
            Public Shared Sub DockSetting()
                Grid.Dock = If(Grid.Dock = WF.DockStyle.Fill, WF.DockStyle.None, WF.DockStyle.Fill)
            End Sub
        End Class

        Public Class Project
            Public Shared Sub Save()
                Foxtable.Project.Save()
            End Sub

            ''' <summary>Reloads every stored table from the data file.</summary>
            Public Shared Sub Update()
                For Each t In DataTables.Values.Where(Function(x) Tables(x.Name) IsNot Nothing AndAlso x.Name = x.StoreName)
                    t.Load()
                Next
            End Sub

            Public Shared Sub [Exit]()
                Foxtable.Project.MainWindow.Close()
            End Sub
        End Class
    End Class

End Namespace
