Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports forms = System.Windows.Forms
Imports System.IO
Imports System.Diagnostics
Imports System.Reflection

Friend Class mainClass

    ''' <summary>
    ''' Only one copy may run. When another is found, the user may stop it, and this copy exits
    ''' either way without opening the main form.
    ''' </summary>
    Public Shared Sub Main(ByVal args() As String)
        Dim proc As Process = RunningInstance()
        If proc IsNot Nothing Then
            Dim onExit As MsgBoxResult
            onExit = MsgBox("Another instance of ExcelGrid is already running. Would you like to stop that process? If you didnot start that process, or if you want to end the existing process, click Yes. Otherwise, click No.", MsgBoxStyle.YesNo Or MsgBoxStyle.Question)
            If onExit = MsgBoxResult.Yes Then
                proc.CloseMainWindow()
                ' CloseMainWindow only asks the other copy to close. It gets up to 3000 ms to
                ' finish, and is killed if it is still alive or has hung.
                proc.WaitForExit(3000)
                'wait for 3 sec for file write to finish
                If Not proc.Responding OrElse proc.HasExited = False Then proc.Kill()
            End If
            Exit Sub
        End If

        Application.Run(New frmGClient())
    End Sub

    Public Shared Function RunningInstance() As Process
        Dim current As Process = Process.GetCurrentProcess()
        ' The match is by process name, without the extension, and then by the file each runs from;
        ' this process is skipped by its Id.
        Dim processes() As Process = Process.GetProcessesByName(current.ProcessName)

        'Loop through the running processes in with the same name
        Dim otherProc As Process
        For Each otherProc In processes
            'Ignore the current process
            If otherProc.Id <> current.Id Then
                Dim pname As String = Assembly.GetExecutingAssembly().Location.Replace("/", "\")
                Dim cname As String = otherProc.MainModule.FileName

                'Make sure that the process is running from the exe file.
                If pname = cname Then
                    'Return the other process instance.
                    Return otherProc
                End If
            End If
        Next otherProc
        'No other instance was found, return null.
        Return Nothing

    End Function

End Class
