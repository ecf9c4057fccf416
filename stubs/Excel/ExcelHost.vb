' Stand-in for Excel as the host of a COM add-in: opens the workbook named by /f, makes the add-in
' by its ProgId and calls it as Excel does at start and at shutdown, and shows the sheet window.
Imports Extensibility

Module ExcelHost
    Sub Main(ByVal args() As String)
        Dim i As Integer = Array.IndexOf(args, "/f")
        Dim app As New Microsoft.Office.Interop.Excel.Application(If(i >= 0 AndAlso i + 1 < args.Length, args(i + 1), Nothing))
        Dim custom As System.Array = New Object() {}
        Dim addIn As IDTExtensibility2 = CType(CreateObject("ExcelGridAddIn.Connect"), IDTExtensibility2)
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        addIn.OnStartupComplete(custom)
        System.Windows.Forms.Application.Run(app.SheetForm)
        addIn.OnBeginShutdown(custom)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
    End Sub
End Module
