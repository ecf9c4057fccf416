' Stand-in for the Office command bars (Microsoft.Office.Core) and the add-in interface
' (Extensibility) of a COM add-in's host, with only the members that the add-in calls. The sheet
' window shows the "Tools" bar's buttons as its Tools menu.
Namespace Microsoft.Office.Core
    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Enum MsoButtonStyle
        msoButtonIconAndCaption = 3
    End Enum

    Public Class CommandBars
        Private ReadOnly bars As New Dictionary(Of String, CommandBar)

        ''' <summary>The bar of that name; Excel's built-in bars always exist, so one is made when first asked for.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                SyncLock bars
                    If Not bars.ContainsKey(CStr(Index)) Then bars(CStr(Index)) = New CommandBar()
                    Return bars(CStr(Index))
                End SyncLock
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public ReadOnly Controls As New CommandBarControls()
    End Class

    Public Class CommandBarControls
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of CommandBarControl)

        Public Function Add(ByVal Type As Object) As CommandBarControl
            Dim ctl As New CommandBarButton(Me)
            Items.Add(ctl)
            Return ctl
        End Function

        ''' <summary>Walks a copy, so a control may be deleted while the bar is walked.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class CommandBarControl
        Private ReadOnly owner As CommandBarControls
        Public Caption As String = ""
        Public Tag As String = ""

        Friend Sub New(ByVal owner As CommandBarControls)
            Me.owner = owner
        End Sub

        Public Sub Delete()
            owner.Items.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Style As MsoButtonStyle
        Public OnAction As String = ""
        Public Visible As Boolean
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(ByVal owner As CommandBarControls)
            MyBase.New(owner)
        End Sub

        ''' <summary>Does what a user's click does.</summary>
        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class
End Namespace

Namespace Extensibility
    Public Enum ext_ConnectMode
        ext_cm_AfterStartup = 0
        ext_cm_Startup = 1
    End Enum

    Public Enum ext_DisconnectMode
        ext_dm_HostShutdown = 0
        ext_dm_UserClosed = 1
    End Enum

    Public Interface IDTExtensibility2
        Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array)
        Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array)
        Sub OnAddInsUpdate(ByRef custom As System.Array)
        Sub OnStartupComplete(ByRef custom As System.Array)
        Sub OnBeginShutdown(ByRef custom As System.Array)
    End Interface
End Namespace
