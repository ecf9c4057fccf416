' Stand-in for COM's running-object lookup, which Mono lacks (Marshal.GetActiveObject throws
' NotImplementedException there). VB finds this Marshal, in the global namespace of a referenced
' assembly, before System.Runtime.InteropServices.Marshal, so the runner's call is unchanged.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Public NotInheritable Class Marshal
    ''' <summary>
    ''' The Application that this process has made; else one opened, with its window shown, on the
    ''' workbook named by /f in this process's arguments; else a COMException, as when Excel isn't
    ''' running.
    ''' </summary>
    Public Shared Function GetActiveObject(ByVal progID As String) As Object
        If Excel.Application.Current Is Nothing Then
            Dim args() As String = Environment.GetCommandLineArgs()
            Dim i As Integer = Array.IndexOf(args, "/f")
            If i < 0 OrElse i + 1 >= args.Length Then Throw New COMException("Operation unavailable", &H800401E3)
            Dim app As New Excel.Application(args(i + 1))
            app.SheetForm.Show()
        End If
        Return Excel.Application.Current
    End Function
End Class
