Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports ExcelGrid.ExcelGridAddIn

Public Class AddInTests
    Private custom As Array = New Object() {}

    ''' <summary>
    ''' Calls OnConnection at startup and then OnStartupComplete, the same order that ExcelHost
    ''' uses.
    ''' </summary>
    Private Function Loaded(ByVal app As Excel.Application) As Connect
        Dim addIn As New Connect()
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        addIn.OnStartupComplete(custom)
        Return addIn
    End Function

    Private Shared Function Buttons(ByVal app As Excel.Application) As CommandBarButton()
        Return app.CommandBars("Tools").Controls.Cast(Of CommandBarButton)().ToArray()
    End Function

    <Fact> Public Sub StartupPutsOneButtonOnTheToolsBar()
        Dim app As New Excel.Application(Nothing)
        Loaded(app)
        ' A second load on the same application must still leave exactly one button.
        Loaded(app)
        Dim button As CommandBarButton = Buttons(app).Single()
        Assert.Equal("Excel Grid...", button.Caption)
        Assert.Equal("1", button.Tag)
        Assert.True(button.Visible)
        Dim late As New Excel.Application(Nothing)
        ' Connecting after startup, without OnStartupComplete, must add the button too.
        Call New Connect().OnConnection(late, ext_ConnectMode.ext_cm_AfterStartup, Nothing, custom)
        Assert.Equal("Excel Grid...", Buttons(late).Single().Caption)
    End Sub

    <Fact> Public Sub TheButtonStartsTheRunnerOnTheActiveWorkbook()
        Dim book As String = IO.Path.Combine(IO.Path.GetTempPath(), "add in book.csv")
        IO.File.WriteAllText(book, "1,2" & vbLf)
        Dim app As New Excel.Application(book)
        Loaded(app)
        Buttons(app)(0).Execute()
        Dim started As String = Nothing
        Call New Ui().WaitFor(Function()
                             ' Each /proc/<pid>/cmdline holds that process's arguments separated
                             ' by NUL characters, so the file that contains the book's path
                             ' belongs to the started runner.
                             started = IO.Directory.GetDirectories("/proc").Select(Function(d) d & "/cmdline").FirstOrDefault(Function(f) IO.File.Exists(f) AndAlso IO.File.ReadAllText(f).Contains(book))
                             Return started IsNot Nothing
                         End Function)
        Dim commandLine As String = IO.File.ReadAllText(started)
        ' From "/proc/123/cmdline", Split gives {"", "proc", "123", "cmdline"}, so element 2 is
        ' the process id. The runner is killed before the assertion so that it does not outlive
        ' the test.
        Process.GetProcessById(CInt(started.Split("/"c)(2))).Kill()
        Assert.EndsWith("ExcelGrid.ExcelGridRunner.exe" & vbNullChar & "/f" & vbNullChar & book & vbNullChar, commandLine)
    End Sub

    <Fact> Public Sub TheButtonShowsTheErrorWithNoWorkbookOpen()
        Dim app As New Excel.Application(Nothing)
        Loaded(app)
        Dim ui As New Ui()
        ui.Do(Sub() Buttons(app)(0).Execute())
        ' With no workbook open, the one message expected must name NullReferenceException.
        Assert.Contains("NullReferenceException", ui.Messages.Single())
    End Sub

    <Fact> Public Sub UnloadRemovesTheButtonOutsideHostShutdown()
        Dim app As New Excel.Application(Nothing)
        Loaded(app).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        ' Host shutdown keeps the button, while a user's unload and OnBeginShutdown each remove
        ' it.
        Assert.Single(Buttons(app))
        Dim addIn As Connect = Loaded(app)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, custom)
        Assert.Empty(Buttons(app))
        Loaded(app).OnBeginShutdown(custom)
        Assert.Empty(Buttons(app))
    End Sub
End Class
