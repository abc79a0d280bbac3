' Stand-in for the host program's forms (Foxtable.WinForm): each form is built as a real Windows
' Forms window from its definition in the project, with its controls, their bindings to a
' table's current row, and their events wired to the procedures of the names they give.
Imports WF = System.Windows.Forms

Namespace Foxtable.WinForm

    ''' <summary>
    ''' Wraps Windows Forms controls in control objects that Form.Show builds, each time the form
    ''' opens, from the word lists of a project form definition. In each word list, the first word
    ''' picks the control kind, the second gives its name, and later "key=value" words set its text,
    ''' enabled state, list, table binding and the procedures wired to its events. Bind and Grid
    ''' subscribe to a table's Changed event to pull in the current row or position, and they write
    ''' user edits back to the table. A refreshing or syncing flag stops a write caused by the table
    ''' from echoing back into it. Bind and Grid also put undo actions for their table handlers into
    ''' Releases, which the FormClosed handler runs after clearing BaseForm and calling AfterClose.
    ''' Form-level BeforeClose, AfterClose and AfterLoad procedures come from the suffixes on the
    ''' definition's first line, and Show on a form that is already open only activates it.
    ''' </summary>
    Public Class Control
        Public ReadOnly Name As String
        Public ReadOnly BaseControl As WF.Control
        Protected refreshing As Boolean
        ''' <summary>Undoes this control's ties to its table when its form closes.</summary>
        Friend ReadOnly Releases As New List(Of Action)
        ''' <summary>Raised when the value changes, by the user or from the data.</summary>
        Public Event ValueChanged()

        Public Sub New(name As String, control As WF.Control)
            Me.Name = name
            BaseControl = control
            control.Name = name
        End Sub

        Protected Sub OnValueChanged()
            RaiseEvent ValueChanged()
        End Sub

        Public Overridable Property Value As Object
            Get
                Return If(BaseControl.Text = "", Nothing, BaseControl.Text)
            End Get
            Set(v As Object)
                BaseControl.Text = If(v Is Nothing, "", CStr(v))
            End Set
        End Property

        Public Property Text As String
            Get
                Return BaseControl.Text
            End Get
            Set(v As String)
                BaseControl.Text = v
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return BaseControl.Enabled
            End Get
            Set(v As Boolean)
                BaseControl.Enabled = v
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return visibleState
            End Get
            Set(v As Boolean)
                visibleState = v
                BaseControl.Visible = v
            End Set
        End Property
        Private visibleState As Boolean = True

        ''' <summary>Shows the table's current value of the column and writes edits back to it.</summary>
        Public Sub Bind(table As Table, column As String)
            Dim show = Sub()
                           Dim v = If(table.Current Is Nothing, Nothing, table.Current(column))
                           If Not Equals(Convert.ToString(v), Convert.ToString(Value)) Then
                               refreshing = True
                               Value = v
                               refreshing = False
                           End If
                       End Sub
            AddHandler table.Changed, show
            Releases.Add(Sub() RemoveHandler table.Changed, show)
            AddHandler ValueChanged, Sub()
                                         If Not refreshing AndAlso table.Current IsNot Nothing AndAlso
                                            Not Equals(Convert.ToString(table.Current(column)), Convert.ToString(Value)) Then table.Current(column) = Value
                                     End Sub
            show()
        End Sub
    End Class

    Public Class TextBox
        Inherits Control

        Public Sub New(name As String)
            MyBase.New(name, New WF.TextBox With {.Width = 160})
            AddHandler BaseControl.TextChanged, Sub() OnValueChanged()
        End Sub
    End Class

    Public Class Label
        Inherits Control

        Public Sub New(name As String)
            MyBase.New(name, New WF.Label With {.AutoSize = True})
        End Sub
    End Class

    Public Class Button
        Inherits Control

        Public Sub New(name As String)
            MyBase.New(name, New WF.Button With {.AutoSize = True})
        End Sub
    End Class

    Public Class ComboBox
        Inherits Control

        Public Sub New(name As String)
            MyBase.New(name, New WF.ComboBox With {.Width = 160})
            AddHandler BaseControl.TextChanged, Sub() OnValueChanged()
        End Sub

        Public Property ComboList As String
            Get
                Return String.Join("|", CType(BaseControl, WF.ComboBox).Items.Cast(Of Object)())
            End Get
            Set(v As String)
                Dim items = CType(BaseControl, WF.ComboBox).Items
                items.Clear()
                If v <> "" Then items.AddRange(v.Split("|"c))
            End Set
        End Property

        ''' <summary>Cleared by the code, the combo drops its choice too, so any item can be chosen again.</summary>
        Public Overrides Property Value As Object
            Get
                Return MyBase.Value
            End Get
            Set(v As Object)
                If v Is Nothing Then CType(BaseControl, WF.ComboBox).SelectedIndex = -1
                MyBase.Value = v
            End Set
        End Property
    End Class

    Public Class DateTimePicker
        Inherits Control

        Public Sub New(name As String)
            MyBase.New(name, New WF.DateTimePicker With {.ShowCheckBox = True, .Checked = False, .Format = WF.DateTimePickerFormat.Short})
            Dim p = CType(BaseControl, WF.DateTimePicker)
            AddHandler p.ValueChanged, Sub()
                                           wasChecked = p.Checked
                                           OnValueChanged()
                                       End Sub
            ' Mono raises nothing when the user ticks or unticks the box.
            AddHandler p.MouseUp, Sub()
                                      If p.Checked = wasChecked Then Return
                                      wasChecked = p.Checked
                                      OnValueChanged()
                                  End Sub
        End Sub
        Private wasChecked As Boolean

        ''' <summary>The date without time, or Nothing while the box is unticked.</summary>
        Public Overrides Property Value As Object
            Get
                Dim p = CType(BaseControl, WF.DateTimePicker)
                Return If(p.Checked, CObj(p.Value.Date), Nothing)
            End Get
            Set(v As Object)
                Dim p = CType(BaseControl, WF.DateTimePicker)
                If v Is Nothing Then
                    p.Checked = False
                    OnValueChanged()
                Else
                    p.Checked = True
                    p.Value = CDate(v)
                End If
                wasChecked = p.Checked
            End Set
        End Property
    End Class

    Public Class CheckBox
        Inherits Control

        Public Sub New(name As String, Optional control As WF.ButtonBase = Nothing)
            MyBase.New(name, If(control, New WF.CheckBox With {.AutoSize = True}))
        End Sub

        Public Overridable Property Checked As Boolean
            Get
                Return CType(BaseControl, WF.CheckBox).Checked
            End Get
            Set(v As Boolean)
                CType(BaseControl, WF.CheckBox).Checked = v
            End Set
        End Property

        Public Overrides Property Value As Object
            Get
                Return Checked
            End Get
            Set(v As Object)
                Checked = CBool(If(v, False))
            End Set
        End Property
    End Class

    Public Class RadioButton
        Inherits CheckBox

        Public Sub New(name As String)
            MyBase.New(name, New WF.RadioButton With {.AutoSize = True})
        End Sub

        Public Overrides Property Checked As Boolean
            Get
                Return CType(BaseControl, WF.RadioButton).Checked
            End Get
            Set(v As Boolean)
                CType(BaseControl, WF.RadioButton).Checked = v
            End Set
        End Property
    End Class

    Public Class PictureBox
        Inherits Control

        Public Sub New(name As String)
            MyBase.New(name, New WF.PictureBox With {.SizeMode = WF.PictureBoxSizeMode.Zoom, .Width = 108, .Height = 46})
        End Sub
    End Class

    Public Class TreeView
        Inherits Control

        Public Sub New(name As String)
            MyBase.New(name, New WF.TreeView With {.Width = 220, .Height = 300})
        End Sub

        ''' <summary>One level of nodes for each part of the column's values split at the separator.</summary>
        Public Sub CreateTree(table As DataTable, column As String, separator As String, Optional filter As String = "", Optional sort As String = "")
            Dim tv = CType(BaseControl, WF.TreeView)
            tv.Nodes.Clear()
            For Each r In table.BaseTable.Select(filter, If(sort = "", "[" & column & "]", sort))
                Dim nodes = tv.Nodes
                For Each part In Convert.ToString(r(column)).Split(New String() {separator}, StringSplitOptions.None)
                    Dim node = nodes.Cast(Of WF.TreeNode)().FirstOrDefault(Function(n) n.Text = part)
                    If node Is Nothing Then node = nodes.Add(part)
                    nodes = node.Nodes
                Next
            Next
        End Sub
    End Class

    ''' <summary>A grid showing a Table.</summary>
    Public Class Grid
        Inherits Control
        Public ReadOnly Table As Table
        Private readOnlyState As BooleanEnum

        ''' <summary>True keeps the grid read-only whatever its table allows.</summary>
        Public Property [ReadOnly] As BooleanEnum
            Get
                Return readOnlyState
            End Get
            Set(value As BooleanEnum)
                readOnlyState = value
                Table.OnChanged()
            End Set
        End Property

        ''' <param name="addRows">True for a form's own table: while it is editable and the grid has the focus, a blank
        ''' line stands below the last row, and what is typed into it is a new row of the table.</param>
        Public Sub New(name As String, table As Table, Optional addRows As Boolean = False)
            MyBase.New(name, New WF.DataGridView With {.Width = 760, .Height = 260, .AllowUserToAddRows = False})
            Me.Table = table
            Dim g = CType(BaseControl, WF.DataGridView)
            Dim syncing = False
            g.DataSource = table.View
            Dim show = Sub()
                           If syncing Then Return
                           syncing = True
                           g.ReadOnly = Not table.AllowEdit OrElse readOnlyState = BooleanEnum.True
                           For Each c As WF.DataGridViewColumn In g.Columns
                               c.Visible = Not c.Name.StartsWith("_") AndAlso Not table.Hidden.Contains(c.Name)
                           Next
                           Dim col = g.Columns.Cast(Of WF.DataGridViewColumn)().FirstOrDefault(Function(c) c.Visible)
                           ' While the grid has not yet taken in a row added or deleted, its row numbers are stale.
                           If table.Position >= 0 AndAlso table.Position < g.Rows.Count AndAlso g.Rows.Count = table.View.Count AndAlso col IsNot Nothing AndAlso
                              (g.CurrentCell Is Nothing OrElse g.CurrentCell.RowIndex <> table.Position OrElse Not g.CurrentCell.Visible) Then
                               Try
                                   g.CurrentCell = g.Rows(table.Position).Cells(If(g.CurrentCell IsNot Nothing AndAlso g.CurrentCell.Visible, g.CurrentCell.ColumnIndex, col.Index))
                               Catch ex As InvalidOperationException
                               End Try
                           End If
                           syncing = False
                       End Sub
            AddHandler table.Changed, show
            Releases.Add(Sub()
                             RemoveHandler table.Changed, show
                             g.DataSource = Nothing
                         End Sub)
            AddHandler g.DataBindingComplete, Sub() show()
            AddHandler g.CurrentCellChanged, Sub()
                                                 If Not syncing AndAlso g.CurrentCell IsNot Nothing AndAlso g.CurrentCell.RowIndex <> table.Position Then
                                                     syncing = True
                                                     table.Position = g.CurrentCell.RowIndex
                                                     syncing = False
                                                 End If
                                             End Sub
            AddHandler g.CellBeginEdit, Sub(s, e)
                                            e.Cancel = e.RowIndex < table.View.Count AndAlso True.Equals(table.View(e.RowIndex)("_Locked"))
                                        End Sub
            AddHandler g.DataError, Sub(s, e) e.Cancel = True
            ' As in the host, a cell the user empties is null (Mono's grid writes "").
            Dim emptied As System.Data.DataColumnChangeEventHandler = Sub(s, e)
                                                                           If g.IsCurrentCellInEditMode AndAlso "".Equals(e.ProposedValue) Then e.ProposedValue = DBNull.Value
                                                                       End Sub
            AddHandler table.DataTable.BaseTable.ColumnChanging, emptied
            Releases.Add(Sub() RemoveHandler table.DataTable.BaseTable.ColumnChanging, emptied)
            ' The blank line is a real row (Mono's own new-row line loses what is typed into it), added
            ' when the grid takes the focus and removed, while still blank, when it loses it.
            If Not addRows Then Return
            Dim blank As System.Data.DataRow = Nothing
            Dim isBlank = Function() blank IsNot Nothing AndAlso blank.RowState = System.Data.DataRowState.Added AndAlso
                              blank.Table.Columns.Cast(Of System.Data.DataColumn)().All(Function(c) c.Expression <> "" OrElse c.ColumnName.StartsWith("_") OrElse IsDBNull(blank(c)))
            Dim line = Sub(focused As Boolean)
                           If focused AndAlso Not g.ReadOnly Then
                               If Not isBlank() Then blank = table.DataTable.AddNew().BaseRow
                           ElseIf isBlank() Then
                               blank.Table.Rows.Remove(blank)
                           End If
                       End Sub
            Dim later = Sub() If g.IsHandleCreated Then g.BeginInvoke(Sub() line(g.ContainsFocus))
            AddHandler g.Enter, Sub() later()
            AddHandler g.Leave, Sub()
                                    If g.IsCurrentCellInEditMode Then g.EndEdit()
                                    line(False)
                                End Sub
            AddHandler table.DataTable.BaseTable.ColumnChanged, Sub(s, e) If e.Row Is blank Then later()
        End Sub
    End Class

    ''' <summary>A form of the project, built from its definition each time it is shown.</summary>
    Public Class Form
        Public ReadOnly Name As String
        Public BaseForm As WF.Form
        Private ReadOnly items As New Dictionary(Of String, Control)

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Controls(name As String) As Object
            Get
                Return items(name)
            End Get
        End Property

        Public ReadOnly Property Opened As Boolean
            Get
                Return BaseForm IsNot Nothing
            End Get
        End Property

        Public Sub Show(Optional x As Integer = Integer.MaxValue, Optional y As Integer = Integer.MaxValue)
            If Opened Then
                BaseForm.Activate()
                Return
            End If
            Dim definition = Project.FormDefinitions(Name)
            BaseForm = New WF.Form With {.Text = Name, .Width = 820, .Height = 640, .StartPosition = WF.FormStartPosition.CenterScreen}
            Dim panel As New WF.FlowLayoutPanel With {.Dock = WF.DockStyle.Fill, .AutoScroll = True}
            BaseForm.Controls.Add(panel)
            items.Clear()
            For Each words In definition.Skip(1)
                Dim o = words.Skip(2).Where(Function(w) w.Contains("=")).ToDictionary(Function(w) w.Split("="c)(0), Function(w) w.Substring(w.IndexOf("=") + 1))
                Dim c = Create(words(0), words(1), o)
                items(words(1)) = c
                ' An input control stands beside a caption of its name.
                Dim place As WF.Control = c.BaseControl
                If TypeOf c Is TextBox OrElse TypeOf c Is ComboBox OrElse TypeOf c Is DateTimePicker OrElse TypeOf c Is Grid Then
                    place = New WF.FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
                    place.Controls.Add(New WF.Label With {.Text = words(1), .AutoSize = True})
                    place.Controls.Add(c.BaseControl)
                End If
                panel.Controls.Add(place)
                If TypeOf c Is Grid Then panel.SetFlowBreak(place, True)
                If o.ContainsKey("text") OrElse TypeOf c Is Button Then c.Text = If(o.ContainsKey("text"), o("text"), words(1))
                If o.ContainsKey("enabled") Then c.Enabled = CBool(o("enabled"))
                If o.ContainsKey("list") Then CType(c, ComboBox).ComboList = o("list")
                If o.ContainsKey("bind") Then c.Bind(Tables(o("bind").Split("."c)(0)), o("bind").Split("."c)(1))
                If o.ContainsKey("on") Then
                    For Each suffix In o("on").Split(","c)
                        For Each p In Project.ProceduresOf(suffix)
                            Wire(c, p.Key, p.Value)
                        Next
                    Next
                End If
            Next
            Dim events As New Dictionary(Of String, Reflection.MethodInfo)(StringComparer.OrdinalIgnoreCase)
            For Each suffix In definition(0).Skip(2)
                For Each p In Project.ProceduresOf(suffix) : events(p.Key) = p.Value : Next
            Next
            If events.ContainsKey("BeforeClose") Then AddHandler BaseForm.FormClosing, Sub() Project.Call(events("BeforeClose"), New FormEventArgs(Me))
            AddHandler BaseForm.FormClosed, Sub()
                                                BaseForm = Nothing
                                                If events.ContainsKey("AfterClose") Then Project.Call(events("AfterClose"), New FormEventArgs(Me))
                                                ' A closed form's controls let go of their tables.
                                                For Each c In items.Values
                                                    For Each release In c.Releases : release() : Next
                                                Next
                                            End Sub
            BaseForm.Show()
            If events.ContainsKey("AfterLoad") Then Project.Call(events("AfterLoad"), New FormEventArgs(Me))
        End Sub

        Private Function Create(kind As String, name As String, o As Dictionary(Of String, String)) As Control
            Select Case kind
                Case "TextBox" : Return New TextBox(name)
                Case "Label" : Return New Label(name)
                Case "Button" : Return New Button(name)
                Case "ComboBox" : Return New ComboBox(name)
                Case "DateTimePicker" : Return New DateTimePicker(name)
                Case "CheckBox" : Return New CheckBox(name)
                Case "RadioButton" : Return New RadioButton(name)
                Case "PictureBox"
                    Dim p = New PictureBox(name)
                    If o.ContainsKey("image") Then CType(p.BaseControl, WF.PictureBox).Image = GetImage(o("image"))
                    Return p
                Case "TreeView" : Return New TreeView(name)
                Case "Grid"
                    Dim tableName = If(o.ContainsKey("src"), Me.Name & "_" & name, If(o.ContainsKey("table"), o("table"), name))
                    ' A form's own table starts empty each time the form opens.
                    If o.ContainsKey("src") OrElse Not Tables.ContainsKey(tableName) Then Project.AddTable(New DataTable(tableName, o("src")))
                    Return New Grid(name, Tables(tableName), o.ContainsKey("src"))
            End Select
            Throw New NotSupportedException("control kind " & kind)
        End Function

        Private Sub Wire(c As Control, eventName As String, p As Reflection.MethodInfo)
            Dim b = c.BaseControl
            Dim args = Function() New ControlEventArgs(Me, c)
            Select Case eventName.ToLowerInvariant()
                Case "click" : AddHandler b.Click, Sub() Project.Call(p, args())
                Case "enter" : AddHandler b.Enter, Sub() Project.Call(p, args())
                Case "leave" : AddHandler b.Leave, Sub() Project.Call(p, args())
                Case "mousedown" : AddHandler b.MouseDown, Sub(s, e) Project.Call(p, New ControlMouseEventArgs(Me, c, e.Button))
                Case "valuechanged" : AddHandler c.ValueChanged, Sub() Project.Call(p, args())
                Case "selectedindexchanged" : AddHandler CType(b, WF.ComboBox).SelectedIndexChanged, Sub() Project.Call(p, args())
                Case "checkedchanged"
                    If TypeOf b Is WF.RadioButton Then
                        AddHandler CType(b, WF.RadioButton).CheckedChanged, Sub() Project.Call(p, args())
                    Else
                        AddHandler CType(b, WF.CheckBox).CheckedChanged, Sub() Project.Call(p, args())
                    End If
                Case "nodemousedoubleclick"
                    AddHandler CType(b, WF.TreeView).NodeMouseDoubleClick, Sub(s, e) Project.Call(p, New TreeViewEventArgs(Me, c, e.Node))
                Case "doubleclick"
                    If TypeOf c Is Grid Then
                        AddHandler CType(b, WF.DataGridView).CellDoubleClick, Sub() Project.Call(p, New RowColEventArgs(Me, c, CType(c, Grid).Table))
                    Else
                        AddHandler b.DoubleClick, Sub() Project.Call(p, args())
                    End If
                Case Else
                    Throw New NotSupportedException("event " & eventName & " on " & c.Name)
            End Select
        End Sub

        Public Sub Close()
            If Opened Then BaseForm.Close()
        End Sub
    End Class

End Namespace
