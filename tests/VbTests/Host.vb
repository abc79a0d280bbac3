' Test helper: opens the project as the start does, on a fresh data file, and answers the real
' Windows Forms message boxes, recording their text.
<Assembly: Apartment(Threading.ApartmentState.STA)>

Public Module Host
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private WithEvents Watcher As New Timer With {.Interval = 50}

    ''' <summary>Signs the user in and opens the project on an empty data file.</summary>
    Public Sub Open(name As String, Optional group As String = "")
        For Each f In Application.OpenForms.Cast(Of Form)().ToList() : f.Close() : Next
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "project-" & Guid.NewGuid().ToString("N"))
        Dim source = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../../project")
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "images"))
        For Each f In IO.Directory.GetFiles(source, "*", IO.SearchOption.AllDirectories).Where(Function(x) Not x.EndsWith("settings.txt"))
            IO.File.Copy(f, IO.Path.Combine(folder, f.Substring(source.Length + 1)))
        Next
        IO.File.WriteAllLines(IO.Path.Combine(folder, "settings.txt"), {"data=" & IO.Path.Combine(folder, "data.xml"), "output=" & IO.Path.Combine(folder, "output")})
        User.Name = name
        User.Group = group
        Messages.Clear()
        Answers.Clear()
        Project.Open(folder, Reflection.Assembly.Load("App"), Reflection.Assembly.Load("My"))
        Project.MainWindow.Show()
        Watcher.Start()
    End Sub

    ''' <summary>Reopens the project on the same data file, as a restart does.</summary>
    Public Sub Restart()
        For Each f In Application.OpenForms.Cast(Of Form)().ToList() : f.Close() : Next
        Project.Open(Project.Folder, Reflection.Assembly.Load("App"), Reflection.Assembly.Load("My"))
        Project.MainWindow.Show()
    End Sub

    Private Sub Answer() Handles Watcher.Tick
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
            Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
            f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
        Next
    End Sub

    ''' <summary>Stores rows made for a test: column names, then the values row by row.</summary>
    Public Sub Seed(table As String, columns As String, ParamArray values As Object())
        Dim names = columns.Split(","c)
        For i = 0 To values.Length - 1 Step names.Length
            Dim r = DataTables(table).AddNew()
            For j = 0 To names.Length - 1 : r(names(j)) = values(i + j) : Next
        Next
        DataTables(table).Save()
    End Sub

    ''' <summary>The stored rows of a table, each as its columns' values joined by commas.</summary>
    Public Function Stored(table As String, columns As String) As String()
        Return Foxtable.Store.Table(table).Select("", "[_Identify]").
            Select(Function(r) String.Join(",", columns.Split(","c).Select(Function(c) Convert.ToString(r(c))))).ToArray()
    End Function

    ''' <summary>A table's rows as shown, by one column.</summary>
    Public Function Shown(table As String, column As String) As String()
        Return Tables(table).Rows.Select(Function(r) Convert.ToString(r(column))).ToArray()
    End Function

    Public Sub Ribbon(caption As String)
        Project.MainWindow.Ribbon.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = caption).PerformClick()
    End Sub

    Public Function Control(form As String, name As String) As Object
        Return Forms(form).Controls(name)
    End Function

    ''' <summary>Clicks a button as a user does: it takes the focus first.</summary>
    Public Sub Click(form As String, name As String)
        Dim b = CType(Control(form, name).BaseControl, System.Windows.Forms.Button)
        b.Focus()
        b.PerformClick()
    End Sub
End Module

Public Module Typing
    ''' <summary>Types a value into a grid cell, as a user does, and leaves the row; a form's own grid,
    ''' once it has the focus, shows the blank line below its last row.</summary>
    Public Sub TypeCell(grid As Object, row As Integer, column As String, value As Object)
        Dim g = CType(grid.BaseControl, DataGridView)
        g.Focus()
        Application.DoEvents()
        g.CurrentCell = g.Rows(row).Cells(column)
        g.BeginEdit(True)
        g.EditingControl.Text = value
        g.EndEdit()
        g.BindingContext(g.DataSource).EndCurrentEdit()
    End Sub

    ''' <summary>As a user of the started program: clicks a grid's cell, then sends each xdotool command
    ''' (e.g. "type C03", "key Return") to the screen with the message loop running.</summary>
    Public Sub UserTypes(grid As Object, row As Integer, column As String, ParamArray commands As String())
        Dim g = CType(grid.BaseControl, DataGridView)
        g.Focus()
        Xdotool("sleep 0.1")
        Dim cell = g.GetCellDisplayRectangle(g.Columns(column).Index, row, False)
        UserClicks(grid, cell.X + 5, cell.Y + 5)
        For Each keys In commands : Xdotool(keys) : Next
    End Sub

    ''' <summary>As a user of the started program: clicks a control at a point of its own.</summary>
    Public Sub UserClicks(control As Object, x As Integer, y As Integer)
        Dim point = CType(control.BaseControl, Control).PointToScreen(New Drawing.Point(x, y))
        Xdotool($"mousemove {point.X} {point.Y} click 1")
    End Sub

    ''' <summary>Runs the message loop, as the started program does, until xdotool has sent its input and a
    ''' few idle ticks have passed.</summary>
    Private Sub Xdotool(command As String)
        Dim p = Diagnostics.Process.Start("xdotool", command)
        Dim context As New ApplicationContext
        Dim idle = 0
        Dim ticks As New Timer With {.Interval = 20}
        AddHandler ticks.Tick, Sub()
                                   If p.HasExited Then idle += 1
                                   If idle > 10 Then ticks.Stop() : context.ExitThread()
                               End Sub
        ticks.Start()
        Application.Run(context)
    End Sub

    ''' <summary>Raises a control's event through its protected On... method, as Windows Forms does.</summary>
    Public Sub Raise(control As Control, method As String, args As EventArgs)
        control.GetType().GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, New Object() {args})
    End Sub

    Public Sub Choose(form As String, combo As String, value As String)
        Dim c = CType(Control(form, combo).BaseControl, ComboBox)
        c.SelectedIndex = c.Items.IndexOf(value)
    End Sub
End Module
