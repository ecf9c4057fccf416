' A COM add-in for Excel that puts an "Excel Grid..." button on the Tools command bar and, when
' the button is clicked, starts a runner program on the active workbook. OnConnection keeps the
' host object and casts it to the Excel application. It then builds the button at once if the host
' has already started, or waits for the host to call OnStartupComplete. The click handler finds
' the runner executable beside this assembly and passes it the workbook path. Disconnecting or
' shutting down removes the button.
Imports Extensibility
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.IO
Imports Office = Microsoft.Office.Core

''' <summary>
''' The OnAction string set on the button below names this same ProgId.
''' </summary>
<GuidAttribute("A5FB3C72-21F9-4EF2-B56B-66E74AF583C9"), _
    ProgId("ExcelGridAddIn.Connect")> _
    Public Class Connect
    Implements Extensibility.IDTExtensibility2

    '    Declare global variables for application
    Private applicationObject As Object
    Private addInInstance As Object

    Dim xlApp As Microsoft.Office.Interop.Excel.Application
    ''' <summary>
    ''' WithEvents binds oCmd_Click to whichever button is currently assigned here, so the handler
    ''' follows each button that OnStartupComplete creates.
    ''' </summary>
    Dim WithEvents oCmd As Office.CommandBarButton


    'Fires when host application is shuting down
    Sub OnBeginShutdown(ByRef custom As System.Array) _
        Implements Extensibility.IDTExtensibility2.OnBeginShutdown

        oCmd.Delete()
    End Sub

    'Fires when AddIn collection updates
    Sub OnAddInsUpdate(ByRef custom As System.Array) _
        Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
        'Do Nothing

    End Sub

    'Fires when startup is done
    Sub OnStartupComplete(ByRef custom As System.Array) _
        Implements Extensibility.IDTExtensibility2.OnStartupComplete
        Dim ctlBar As Office.CommandBar
        Dim toolsBarControl As Office.CommandBarControl

        Dim toolsCmdBars As Office.CommandBars
        toolsCmdBars = applicationObject.CommandBars
        ctlBar = toolsCmdBars("Tools")
        For Each toolsBarControl In ctlBar.Controls
            'delete any previous button
            If toolsBarControl.Tag = "1" Then
                toolsBarControl.Delete()
            End If
        Next
        oCmd = CType(ctlBar.Controls.Add(Office.MsoControlType.msoControlButton), Office.CommandBarButton)
        With oCmd
            .Caption = "Excel Grid..."
            .Style = Office.MsoButtonStyle.msoButtonIconandCaption
            .Tag = "1"
            ' The "!<ProgId>" form ties the button to this COM add-in.
            .OnAction = "!<ExcelGridAddIn.Connect>"
            .Visible = True
        End With

    End Sub

    'Fires when add-in is disconnected
    Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) _
        Implements Extensibility.IDTExtensibility2.OnDisconnection
        ' Errors are ignored so a failure removing the button still lets the host reference be
        ' released.
        On Error Resume Next

        'Check for mode
        If RemoveMode <> Extensibility.ext_DisconnectMode.ext_dm_HostShutdown Then 'Not called by shutdown
            ' At host shutdown the host has already called OnBeginShutdown, so it is only called
            ' here for other disconnect modes.
            OnBeginShutdown(custom)
        End If

        'Throw away hosting application
        applicationObject = Nothing

    End Sub

    'Fires when add-in is connected
    Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) _
        Implements Extensibility.IDTExtensibility2.OnConnection

        'Properties of application and Add-In are being set for further use
        applicationObject = application
        addInInstance = addInInst

        ' Kept typed for the ActiveWorkbook lookup in the click handler.
        Me.xlApp = CType(applicationObject, Microsoft.Office.Interop.Excel.Application)
        ' Connected after the host has started: the host fires no OnStartupComplete then.
        If connectMode <> Extensibility.ext_ConnectMode.ext_cm_Startup Then OnStartupComplete(custom)
    End Sub


    Private Sub oCmd_Click(ByVal Ctrl As Office.CommandBarButton, _
       ByRef CancelDefault As Boolean) Handles oCmd.Click
        Try
            Dim location As String
            Dim thisAssembly As [Assembly]
            thisAssembly = System.Reflection.Assembly.GetExecutingAssembly()
            location = Path.Combine(Directory.GetParent(thisAssembly.Location).FullName, "ExcelGrid.ExcelGridRunner.exe")
            Dim proc As Process
            proc = New Process()

            With proc
                .StartInfo.FileName = location
                ' The quotes keep a path with spaces as one argument, e.g. /f "C:\My
                ' Files\a.xlsx"; with no open workbook this line throws and the message box
                ' reports it.
                .StartInfo.Arguments = "/f """ & xlApp.ActiveWorkbook.FullName & """"
                .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                .Start()
            End With
            ' Disposing releases only this Process object; the started program keeps running.
            proc.Dispose()

        Catch e As Exception
            MsgBox(e.ToString)
        End Try
    End Sub
End Class
