' The start: takes the user's name and group from the arguments (sign-in is not rebuilt), opens
' the project on the host with both UserCode modules and runs the main window.
Module Start
    <STAThread>
    Sub Main(args As String())
        User.Name = args(Array.IndexOf(args, "--user") + 1)
        If args.Contains("--group") Then User.Group = args(Array.IndexOf(args, "--group") + 1)
        Project.Open("project", Reflection.Assembly.Load("App"), Reflection.Assembly.Load("My"))
        Application.Run(Project.MainWindow)
    End Sub
End Module
