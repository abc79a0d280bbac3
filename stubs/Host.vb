' Stand-in for the host program: it opens the project (stored tables, forms, menus, settings),
' holds the global properties the event code reads, and calls the event procedures by name.
Imports System.Reflection
Imports WF = System.Windows.Forms

Namespace Foxtable

    Public Class UserInfo
        Public Name As String = ""
        Public Group As String = ""
    End Class

    Public Class VarCollection
        Private ReadOnly values As New Dictionary(Of String, Object)

        Public Property Var(name As String) As Object
            Get
                Return If(values.ContainsKey(name), values(name), Nothing)
            End Get
            Set(value As Object)
                values(name) = value
            End Set
        End Property
    End Class

    Public Module GlobalProperties
        Public ReadOnly Property Tables As New Dictionary(Of String, Table)
        Public ReadOnly Property DataTables As New Dictionary(Of String, DataTable)
        Public ReadOnly Property Forms As New Dictionary(Of String, WinForm.Form)
        Public ReadOnly Property User As New UserInfo
        Public ReadOnly Property Vars As New VarCollection
        Public Property QAT As RibbonMenu.ItemContainer
        Public Property ApplicationMenu As RibbonMenu.ItemContainer

        Public ReadOnly Property CurrentTable As Table
            Get
                Return If(Project.MainWindow Is Nothing, Nothing, Project.MainWindow.CurrentTable)
            End Get
        End Property

        Public Function GetImage(name As String) As System.Drawing.Image
            Dim image = System.Drawing.Image.FromFile(IO.Path.Combine(Project.Folder, "images", name))
            image.Tag = name
            Return image
        End Function
    End Module

    Public Module Output
        Public Sub Show(text As Object)
            ' In this stub the text goes to the console, not to the host program's output window.
            Console.WriteLine(text)
        End Sub
    End Module

    ''' <summary>The opened project: settings, forms, menus and the event procedures.</summary>
    Public Class Project
        Public Shared Folder As String
        Public Shared Settings As New Dictionary(Of String, String)
        Public Shared FormDefinitions As New Dictionary(Of String, List(Of String()))
        Public Shared Menu As New List(Of String())
        Public Shared MainWindow As MainWindow
        Private Shared ReadOnly procedures As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Opens the project folder and loads every stored table; the code modules are handed in.</summary>
        Public Shared Sub Open(folder As String, ParamArray code As Assembly())
            Project.Folder = IO.Path.GetFullPath(folder)
            Settings.Clear() : FormDefinitions.Clear() : Menu.Clear() : procedures.Clear()
            Tables.Clear() : DataTables.Clear() : Forms.Clear()
            For Each line In IO.File.ReadAllLines(IO.Path.Combine(folder, "settings.txt"))
                If line.Contains("=") Then Settings(line.Split("="c)(0).Trim()) = line.Substring(line.IndexOf("=") + 1).Trim()
            Next
            For Each a In code
                For Each m In a.GetType("UserCode").GetMethods(BindingFlags.Public Or BindingFlags.Static)
                    procedures(m.Name) = m
                Next
            Next
            Store.Open(IO.Path.Combine(folder, "tables.txt"), Settings("data"))
            For Each t As System.Data.DataTable In Store.Data.Tables
                AddTable(New DataTable(t.TableName, t.TableName)).DataTable.Load()
            Next
            Dim current As List(Of String()) = Nothing
            For Each line In IO.File.ReadAllLines(IO.Path.Combine(folder, "forms.txt"))
                Dim words = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                If words.Length = 0 OrElse words(0).StartsWith("#") Then Continue For
                If words(0) = "form" Then
                    current = New List(Of String()) From {words}
                    FormDefinitions(words(1)) = current
                    Forms.Add(words(1), New WinForm.Form(words(1)))
                Else
                    current.Add(words)
                End If
            Next
            For Each line In IO.File.ReadAllLines(IO.Path.Combine(folder, "menu.txt"))
                Dim words = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                If words.Length > 0 AndAlso Not words(0).StartsWith("#") Then Menu.Add(words)
            Next
            MainWindow = New MainWindow()
        End Sub

        Friend Shared Function AddTable(table As DataTable) As Table
            DataTables(table.Name) = table
            Tables(table.Name) = New Table(table)
            Return Tables(table.Name)
        End Function

        ''' <summary>The procedures whose names end in _suffix, by their event names; a full name gives that procedure.</summary>
        Public Shared Function ProceduresOf(suffix As String) As Dictionary(Of String, MethodInfo)
            If procedures.ContainsKey(suffix) Then Return New Dictionary(Of String, MethodInfo) From {{suffix, procedures(suffix)}}
            Return procedures.Values.Where(Function(m) m.Name.EndsWith("_" & suffix, StringComparison.OrdinalIgnoreCase)).
                ToDictionary(Function(m) m.Name.Substring(0, m.Name.Length - suffix.Length - 1), StringComparer.OrdinalIgnoreCase)
        End Function

        ''' <summary>Calls an event procedure; its error reaches the caller as it was thrown.</summary>
        Public Shared Sub [Call](procedure As MethodInfo, ParamArray args As Object())
            Try
                procedure.Invoke(Nothing, If(procedure.GetParameters().Length = 0, New Object() {}, args))
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
        End Sub

        Public Shared Sub Save()
            For Each t In DataTables.Values
                If t.StoreName IsNot Nothing Then t.Save()
            Next
        End Sub
    End Class

    Public Class FormEventArgs
        Inherits EventArgs
        Public ReadOnly Form As WinForm.Form

        Public Sub New(form As WinForm.Form)
            Me.Form = form
        End Sub
    End Class

    Public Class ControlEventArgs
        Inherits FormEventArgs
        Public ReadOnly Sender As Object

        Public Sub New(form As WinForm.Form, sender As Object)
            MyBase.New(form)
            Me.Sender = sender
        End Sub
    End Class

    Public Class ControlMouseEventArgs
        Inherits ControlEventArgs
        Public ReadOnly Button As WF.MouseButtons

        Public Sub New(form As WinForm.Form, sender As Object, button As WF.MouseButtons)
            MyBase.New(form, sender)
            Me.Button = button
        End Sub
    End Class

    Public Class TreeViewEventArgs
        Inherits ControlEventArgs
        Public ReadOnly Node As WF.TreeNode

        Public Sub New(form As WinForm.Form, sender As Object, node As WF.TreeNode)
            MyBase.New(form, sender)
            Me.Node = node
        End Sub
    End Class

    Public Class RowColEventArgs
        Inherits ControlEventArgs
        Public ReadOnly Table As Table

        Public Sub New(form As WinForm.Form, sender As Object, table As Table)
            MyBase.New(form, sender)
            Me.Table = table
        End Sub
    End Class

    Public Class TableEventArgs
        Inherits EventArgs
        Public ReadOnly Table As Table

        Public Sub New(table As Table)
            Me.Table = table
        End Sub
    End Class

End Namespace
