Imports Microsoft.Office.Interop.Excel
Imports ExcelGrid.GridClient
Imports System.Threading
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ComponentModel

''' <summary>
''' Windows form that links to a running Excel instance, turns a worksheet input range into grid
''' jobs, and writes each job's result back into an output range. It also keeps the file mappings
''' and connection settings in a binary file next to the executable between runs.
''' </summary>
Public Class frmGClient

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Member Variables"
    ''' <summary>
    ''' Becomes an AlchemiClient or a GridBusClient in StartExec. Its events feed progress and
    ''' results back into the sheet.
    ''' </summary>
    Private WithEvents cgc As CGridClient
    Public WithEvents xlApp As Microsoft.Office.Interop.Excel.Application
    Private WithEvents xlSheet As Worksheet
    ''' <summary>
    ''' Created only by cmdRun_Click. showStatus and the job event handlers write into it, so they
    ''' rely on a run having started.
    ''' </summary>
    Private WithEvents frmProg As frmProgress
    ''' <summary>
    ''' Full path of the executable sent to the grid. PrepareJobs resolves it from the mapped file
    ''' list or from the cell value.
    ''' </summary>
    Private inputExec As String
    ''' <summary>
    ''' Tells xlSheet_SelectionChange which text box receives the next address selected in Excel.
    ''' None makes selections in the sheet have no effect on the form.
    ''' </summary>
    Private selMode As selectionModes
    ''' <summary>
    ''' Counts finished jobs, failed and completed alike, starting at 1. It is used only in the
    ''' progress messages.
    ''' </summary>
    Private curJob As Integer = 1
    ''' <summary>
    ''' Set when Run is pressed. All elapsed-second figures in the status text are measured from it.
    ''' </summary>
    Private appStart As Date
#End Region

#Region "Enumns"
    ''' <summary>
    ''' Picked from the radAlchemi and radGridbus buttons in cmdRun_Click. It decides which client
    ''' class StartExec creates.
    ''' </summary>
    Private Enum GridMiddleWare
        Alchemi
        GridBus_Broker
    End Enum

    'Enumn for selectionModes
    Private Enum selectionModes
        None
        Input
        InputExec
        Output
    End Enum

    'Mode of Application, Execution status
    Private Enum AppMode
        NotStarted
        Started
        Completed
    End Enum
#End Region

#Region "Excel Application related methods"
    Private Sub xlApp_WindowActivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Wn As Microsoft.Office.Interop.Excel.Window) Handles xlApp.WindowActivate

    End Sub

    Private Sub xlApp_WindowDeactivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Wn As Microsoft.Office.Interop.Excel.Window) Handles xlApp.WindowDeactivate

    End Sub

    ''' <summary>
    ''' Closing any workbook ends this form's session as well. Cancel is left alone, so Excel still
    ''' closes the workbook.
    ''' </summary>
    Private Sub xlApp_WorkbookBeforeClose(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean) Handles xlApp.WorkbookBeforeClose
        stopApplication()
    End Sub

    ''' <summary>
    ''' Puts the address of the newly selected Excel range into the text box chosen by selMode. The
    ''' mode stays in place until another selection button is pressed or Run resets it.
    ''' </summary>
    Private Sub xlSheet_SelectionChange(ByVal Target As Microsoft.Office.Interop.Excel.Range) Handles xlSheet.SelectionChange
        Try
            Select Case selMode
                Case selectionModes.Input
                    txtInput.Text = Target.Address
                Case selectionModes.InputExec
                    ' The executable must be named by a single cell. Selecting more than one cell
                    ' only shows the message and keeps the previous address.
                    If Target.Count <> 1 Then
                        MsgBox("Please select ONE cell which points to the executable to be run on the grid!", MsgBoxStyle.Information, "Select Input Executable")
                        Exit Sub
                    End If
                    txtInputExec.Text = Target.Address()
                Case selectionModes.Output
                    txtOutput.Text = Target.Address
            End Select
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
#End Region

#Region "Form Related Events"
    ''' <summary>
    ''' Tries to attach to Excel up to three times, waiting 500, 800 and then 1000 ms. Each later
    ''' attempt runs only if the previous one threw a COMException.
    ''' </summary>
    Private Sub frmGClient_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Activate()
            ' Read before attaching to Excel, so that they are there after a retry below too, and a
            ' quit saves them back as they were.
            getMappings()
            activateExcel(500)
            ' Reached only when the first attempt succeeds. The retry paths leave Me.Tag unset.
            Me.Tag = AppMode.NotStarted
        Catch exCom As COMException
            Try
                activateExcel(800)
            Catch exc As COMException
                Try
                    activateExcel(1000)
                Catch ex As COMException
                    MsgBox("Couldnot Connect to Excel! Quitting...", MsgBoxStyle.Critical)
                    ' After three failed attempts the form saves its settings and exits.
                    stopApplication()
                End Try
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub cmdSelExecutable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelExecutable.Click
        selMode = selectionModes.InputExec
        txtInputExec.SelectAll()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        stopApplication()
    End Sub

    Private Sub cmdInputSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInputSel.Click
        selMode = selectionModes.Input
        txtInput.SelectAll()
    End Sub

    Private Sub cmdOutputSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOutputSel.Click
        selMode = selectionModes.Output
        txtOutput.SelectAll()
    End Sub

    Private Sub cmdAddMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddMapping.Click
        doMapping(Nothing)
    End Sub

    ''' <summary>
    ''' The progress form states whether it wants running jobs cancelled. Its flag is passed on so a
    ''' finished run can close without calling StopJobs.
    ''' </summary>
    Private Sub frmProg_Close(ByVal cancelRequest As Boolean) Handles frmProg.CloseApp
        stopApplication(cancelRequest)
    End Sub

    Private Sub cmdEditMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditMapping.Click
        ' Only the first selected item is edited, even when several are selected.
        If Not lv.SelectedItems Is Nothing AndAlso lv.SelectedItems.Count <> 0 Then
            doMapping(lv.SelectedItems(0))
        Else
            MsgBox("Please select an item to edit!", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        For Each li As ListViewItem In lv.SelectedItems
            If Not li Is Nothing Then
                li.Remove()
            End If
        Next
        ' Moves focus to the first remaining item so the list keeps a focused row after removal.
        If Not lv.Items.Count <= 0 Then lv.Items(0).Focused = True
    End Sub

    Private Sub frmGClient_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        stopApplication()
    End Sub

    ''' <summary>
    ''' Keeps the tag equal to the edited label so that findLvTag checks duplicates against the
    ''' current names.
    ''' </summary>
    Private Sub lv_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lv.AfterLabelEdit
        Dim li As ListViewItem = lv.Items(e.Item)
        li.Tag = e.Label
    End Sub

    ''' <summary>
    ''' The order matters here. Selection mode is cleared so later clicks in the sheet do not change
    ''' the ranges. Settings are saved before the run, and the progress form must exist before
    ''' PrepareJobs and StartExec write status into it.
    ''' </summary>
    Private Sub cmdRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRun.Click
        Try
            selMode = selectionModes.None
            saveMappings()
            appStart = Now()
            Me.Hide()
            frmProg = New frmProgress
            frmProg.Show()
            Dim jobs As JobCollection = PrepareJobs()
            ' One progress bar step is taken for each failed or completed job, so the maximum
            ' equals the number of jobs.
            If Not jobs Is Nothing Then frmProg.pbar.Maximum = jobs.Count
            frmProg.txtStatus.Text &= vbCrLf & "Prepared Jobs..."
            If Not jobs Is Nothing Then
                If (radAlchemi.Checked) Then
                    StartExec(jobs, GridMiddleWare.Alchemi)
                ElseIf radGridbus.Checked Then
                    StartExec(jobs, GridMiddleWare.GridBus_Broker)
                End If
                ' If neither middleware button is checked, no client starts, but the mode is still
                ' set to Started.
                Me.Tag = AppMode.Started
            Else
                MsgBox("Error creating parameters, please check the inputs again.", MsgBoxStyle.Critical)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub cmdRemOPF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemOPF.Click
        ' A copy is walked, since under Mono the items' own enumerator skips one after a removal.
        For Each li As ListViewItem In New ArrayList(lvOP.Items)
            If li.Selected Then
                lvOP.Items.Remove(li)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds a blank output-file entry and opens its label for editing. The typed text later becomes
    ''' the value of an output file parameter in PrepareJobs.
    ''' </summary>
    Private Sub cmdAddOPF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddOPF.Click
        Dim tmpLi As New ListViewItem
        lvOP.Items.Add(tmpLi)
        tmpLi.EnsureVisible()
        tmpLi.BeginEdit()
    End Sub
#End Region

#Region "misc functions"
    ''' <summary>
    ''' Sleeps first so Excel has time to register itself before GetActiveObject looks for it. A
    ''' missing instance throws a COMException, which frmGClient_Load uses to retry.
    ''' </summary>
    Private Sub activateExcel(ByVal wait As Long)
        Threading.Thread.Sleep(wait)
        xlApp = DirectCast(Marshal.GetActiveObject("Excel.Application"), Microsoft.Office.Interop.Excel.Application)
        If Not xlApp Is Nothing Then
            ' Selection events come only from the sheet that is active at connection time. Later
            ' changes of the active sheet do not reach xlSheet_SelectionChange.
            xlSheet = DirectCast(xlApp.ActiveSheet, Worksheet)
            If xlSheet Is Nothing Then
                MsgBox("Connected to Excel : Couldnt get excel sheet! An existing Excel instance could be running in memory.Quitting...")
                stopApplication()
            End If
        Else
            MsgBox("Couldnt connect to Excel! Trying again...")
        End If
    End Sub

    ''' <summary>
    ''' Passing Nothing adds a new mapping row; passing a row replaces only its file name and full
    ''' path. Cancelling the file dialog changes nothing.
    ''' </summary>
    Private Function doMapping(ByVal li As ListViewItem)
        Dim dRes As DialogResult = openfilDlg.ShowDialog
        If dRes <> DialogResult.OK Then
            Exit Function
        End If
        Dim fName As String = openfilDlg.FileName()
        If li Is Nothing Then
            Dim itemTag As String = IO.Path.GetFileNameWithoutExtension(fName)
            ' Tags stay distinct by appending the current millisecond. For example, a second
            ' "model.exe" can become "model347"; a clash can still happen if that suffixed name is
            ' already used.
            If findLvTag(itemTag) Then
                itemTag &= Now.Millisecond
            End If
            li = New ListViewItem
            li.Tag = itemTag
            li.Text = itemTag
            ' Column 1 holds the file name and column 2 the full path. PrepareJobs and
            ' saveMappings both read these columns by index.
            li.SubItems.Add(System.IO.Path.GetFileName(fName))
            li.SubItems.Add(System.IO.Path.GetFullPath(fName))
            lv.Items.Add(li)
        Else
            li.SubItems.Item(1).Text = System.IO.Path.GetFileName(fName)
            li.SubItems.Item(2).Text = System.IO.Path.GetFullPath(fName)
        End If
    End Function

    ''' <summary>
    ''' Serializes every row of both lists, followed by one GSetting, into mappings.dat. getMappings
    ''' reads the same layout back.
    ''' </summary>
    Private Function saveMappings()
        Dim st As IO.FileStream
        Try
            Dim maps As New Mappings
            Dim formatter As New BinaryFormatter
            For Each li As ListViewItem In lv.Items
                Dim mli As New MapListItem
                ' The owning ListView's name is stored so getMappings can tell output-file rows
                ' ("lvOP") from executable mappings.
                mli.owner = li.ListView.Name
                mli.tag = CStr(li.Tag)
                mli.text = li.Text
                If Not li.SubItems Is Nothing AndAlso Not li.SubItems.Item(1) Is Nothing Then
                    mli.sub1 = li.SubItems.Item(1).Text
                End If
                If Not li.SubItems Is Nothing AndAlso Not li.SubItems.Item(2) Is Nothing Then
                    mli.sub2 = li.SubItems.Item(2).Text
                End If
                maps.Add(mli)
            Next

            For Each li As ListViewItem In lvOP.Items
                Dim mli As New MapListItem
                mli.owner = li.ListView.Name
                mli.tag = CStr(li.Tag)
                mli.text = li.Text
                maps.Add(mli)
            Next

            Dim gs As New GSetting
            gs.InputCellRange = txtInput.Text
            gs.OutputCellRange = txtOutput.Text
            gs.InputExecutable = txtInputExec.Text
            gs.FileParameterType = radFile.Checked
            gs.JobsPerColumns = radColumn.Checked
            gs.GlobalServers = radGridbus.Checked
            gs.Server = txtServer.Text
            ' A port that is not numeric throws here, before the file is opened. The message box
            ' appears and the existing mappings.dat is left untouched.
            gs.PortNumber = CType(txtPORT.Text, Int32)
            gs.Username = txtUsername.Text
            ' Encrypted with DPAPI for the current Windows user. Only the same user account can
            ' decrypt it in getMappings.
            gs.Password = Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(txtPassword.Text), Nothing, DataProtectionScope.CurrentUser))
            maps.Add(gs)

            Dim savePath As String = IO.Path.Combine(IO.Directory.GetParent(System.Windows.Forms.Application.ExecutablePath).ToString, "mappings.dat")
            ' FileMode.Create replaces any earlier file entirely.
            st = New IO.FileStream(savePath, IO.FileMode.Create)
            formatter.Serialize(st, maps)
            st.Flush()
            st.Close()
            st = Nothing
            formatter = Nothing
            maps = Nothing
        Catch ex As Exception
            MsgBox("Error Saving Application Settings: " & ex.ToString)
        Finally
            Try
                If st IsNot Nothing Then
                    st.Close()
                End If
                st = Nothing
            Catch ex As Exception
                'ignore this..
            End Try
        End Try

    End Function

    Private Function findLvTag(ByVal tagText As String) As Boolean
        For Each li As ListViewItem In lv.Items
            If CStr(li.Tag) = tagText Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds both lists and the form settings from mappings.dat. A missing or unreadable file is
    ''' reported in a message box and leaves the form at its defaults.
    ''' </summary>
    Private Sub getMappings()
        Dim formatter As New BinaryFormatter
        Dim st As IO.FileStream
        Try
            Dim savePath As String = IO.Path.Combine(IO.Directory.GetParent(System.Windows.Forms.Application.ExecutablePath).ToString, "mappings.dat")
            st = New IO.FileStream(savePath, IO.FileMode.Open)
            Dim maps As Mappings = DirectCast(formatter.Deserialize(st), Mappings)
            For Each o As Object In maps
                If TypeOf o Is MapListItem Then
                    Dim mli As MapListItem = DirectCast(o, MapListItem)
                    Dim li As New ListViewItem
                    li.Tag = mli.tag
                    li.Text = mli.text
                    Dim lvb As ListView
                    ' Every owner other than "lvOP" goes to the executable list, which is the only
                    ' list whose rows get the two file columns.
                    If mli.owner = "lvOP" Then
                        lvb = lvOP
                    Else
                        lvb = lv
                        li.SubItems.Add(mli.sub1)
                        li.SubItems.Add(mli.sub2)
                    End If
                    lvb.Items.Add(li)
                ElseIf TypeOf o Is GSetting Then
                    Dim gs As GSetting = DirectCast(o, GSetting)
                    txtInput.Text = gs.InputCellRange
                    txtOutput.Text = gs.OutputCellRange
                    txtInputExec.Text = gs.InputExecutable
                    ' Each stored Boolean picks one button of a pair. True selects the first
                    ' button named in the line, False the second.
                    If gs.FileParameterType Then radFile.Checked = True Else radParam.Checked = True
                    If gs.JobsPerColumns Then radColumn.Checked = True Else radRow.Checked = True
                    If gs.GlobalServers Then radGridbus.Checked = True Else radAlchemi.Checked = True
                    txtServer.Text = gs.Server
                    txtPORT.Text = CType(gs.PortNumber, String)
                    txtUsername.Text = gs.Username
                    txtPassword.Text = Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(gs.Password), Nothing, DataProtectionScope.CurrentUser))
                End If
            Next
            formatter = Nothing
            maps = Nothing
        Catch ex As Exception
            MsgBox("Error Getting Application Settings: " & ex.ToString)
        Finally
            Try
                If st IsNot Nothing Then
                    st.Close()
                End If
            Catch ex As Exception
                'ignore this..
            End Try
            st = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Called from every exit path. On Error Resume Next allows it to run even before any client
    ''' exists, when cgc is still Nothing.
    ''' </summary>
    Private Sub stopApplication(Optional ByVal cancel As Boolean = True)
        On Error Resume Next
        If cancel Then cgc.StopJobs()
        cleanAndExit()
        Me.Tag = AppMode.Completed
    End Sub

    Private Sub cleanAndExit()
        Try
            ' Saving again at exit keeps any edits made after the last run.
            saveMappings()
        Catch ex As Exception

        End Try
        cgc = Nothing
        xlSheet = Nothing
        xlApp = Nothing
        If Not frmProg Is Nothing Then
            frmProg.Close()
        End If
        frmProg = Nothing
        ' Application.Exit raises Closing, which comes back here; under Mono a nested Exit would
        ' recurse without end, so only the first call exits, as .NET does.
        Static exiting As Boolean
        If exiting Then Exit Sub
        exiting = True
        System.Windows.Forms.Application.Exit()
    End Sub

    ''' <summary>
    ''' Returns Nothing if the user declines the cell-value prompt or if any step throws.
    ''' cmdRun_Click treats Nothing as bad input.
    ''' </summary>
    Private Function PrepareJobs() As JobCollection
        Dim jobs As New JobCollection
        Dim inExe As String
        Try
            ' The cell's value, not its address, is compared with the Text of each mapping row. A
            ' match supplies that row's full path.
            inExe = CStr(xlSheet.Range(txtInputExec.Text).Value)
            For Each li As ListViewItem In lv.Items
                If li.Text = inExe Then
                    Me.inputExec = li.SubItems.Item(2).Text
                    Exit For
                End If
            Next

            ' Only Alchemi requires an executable. With GridBus an unmatched cell leaves inputExec
            ' as it was.
            If inputExec = "" And radAlchemi.Checked Then
                If MsgBox("No executable file mapping found for selected cell : " & Me.txtInputExec.Text & "! Do you want to use the value in that cell as the executable path?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Me.inputExec = inExe
                Else
                    If radAlchemi.Checked Then Exit Function
                End If
            End If

            Dim rng As Microsoft.Office.Interop.Excel.Range = xlSheet.Range(txtInput.Text)
            ' Excel returns a one-based two-dimensional array only when the range has more than
            ' one cell.
            Dim inputs(,) As Object = rng.Value
            'Declare variable to hold the number of rows
            Dim rows As Integer
            ' Row mode makes one job per sheet row and column mode one per column. For example,
            ' A1:C4 gives 4 jobs of 3 parameters in row mode, or 3 jobs of 4 parameters in column
            ' mode.
            If radRow.Checked Then
                rows = rng.Rows.Count
            ElseIf radColumn.Checked Then
                rows = rng.Columns.Count 'for convenience, columns are counted as rows
            End If
            'For each row in the excel range, create a job
            For i As Integer = 1 To rows
                Dim n As Integer 'index variable

                ' Job names are "j1", "j2" and so on, in the order of rows or columns.
                Dim j As Job = New Job("j" & i)
                Dim parameters As GParameterCollection = New GParameterCollection

                'get number of columns, if radRow is checked, this is for each row!
                If radRow.Checked Then
                    For n = inputs.GetLowerBound(1) To inputs.GetUpperBound(1)
                        Dim inParam As GParameter = New GParameter
                        ' Parameter names follow the array index, so they start at P1 and match
                        ' the position within the row or column.
                        inParam.ParamName = "P" & n
                        inParam.ParameterDirection = GParamDirection.Input
                        If radFile.Checked Then
                            inParam.ParameterType = GParamType.File
                        Else
                            inParam.ParameterType = GParamType.ValueParameter
                        End If
                        inParam.Value = CStr(inputs(i, n))
                        parameters.Add(inParam)
                    Next
                ElseIf radColumn.Checked Then
                    For n = inputs.GetLowerBound(0) To inputs.GetUpperBound(0)
                        Dim inParam As GParameter = New GParameter
                        inParam.ParamName = "P" & n
                        inParam.ParameterDirection = GParamDirection.Input
                        If radFile.Checked Then
                            inParam.ParameterType = GParamType.File
                        Else
                            inParam.ParameterType = GParamType.ValueParameter
                        End If
                        inParam.Value = CStr(inputs(n, i))
                        parameters.Add(inParam)
                    Next
                End If

                'add output mapping params if available..
                If radAlchemi.Checked Then
                    ' Every job receives the same list of output files. Those parameters have no
                    ' name.
                    For Each li As ListViewItem In lvOP.Items
                        Dim outParam As GParameter = New GParameter
                        outParam.ParameterDirection = GParamDirection.Output
                        outParam.ParameterType = GParamType.File
                        outParam.Value = li.Text
                        parameters.Add(outParam)
                    Next
                End If
                j.Parameters = parameters
                jobs.Add(j)
            Next
            Return jobs
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function

    ''' <summary>
    ''' Copies the connection fields from the text boxes, the resolved executable and the jobs onto
    ''' the chosen client, then starts it. Any exception is written to the status box rather than
    ''' shown in a dialog.
    ''' </summary>
    Private Sub StartExec(ByVal jobs As JobCollection, ByVal middleware As GridMiddleWare)
        Try
            Select Case middleware
                Case GridMiddleWare.Alchemi
                    cgc = New AlchemiClient
                    showStatus("Connecting to Alchemi Manager...")
                Case GridMiddleWare.GridBus_Broker
                    cgc = New GridBusClient
                    showStatus("Connecting to GridBus Broker...")
            End Select
            'Exec application
            cgc.InExecutable = Me.inputExec
            cgc.Server = txtServer.Text
            cgc.Port = CType(txtPORT.Text, Int32)
            cgc.UserName = txtUsername.Text
            cgc.Password = txtPassword.Text
            cgc.Jobs = jobs
            cgc.ExecJobs()
        Catch ex As Exception
            showStatus(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the failed job's row or column in the output range with "ERROR" and advances the
    ''' progress counters in the same way a completion does.
    ''' </summary>
    Private Sub Grid_ThreadFailed(ByVal id As String, ByVal e As System.Exception) Handles cgc.JobFailed
        Try
            Dim rng As Microsoft.Office.Interop.Excel.Range = xlSheet.Range(txtOutput.Text)
            Dim rows As Integer
            If radRow.Checked Then
                rows = rng.Rows.Count
                ' The id is added to 1 as a number because Excel's Rows and Columns are one-based;
                ' id "0" selects row 1. The other row count is used only in the progress label.
                rng = rng.Rows(CDbl(id + 1))
            ElseIf radColumn.Checked Then
                rows = rng.Columns.Count
                rng = rng.Columns(CDbl(id + 1))
            End If

            rng.Value = "ERROR"
            frmProg.lblProgress.Text = "Job " & curJob & " Of " & rows & " completed..."
            frmProg.pbar.PerformStep()
            showStatus("Job " & id & " failed.")
            showStatus(vbCrLf & "Total time taken so far = " & DateDiff(DateInterval.Second, appStart, Now) & " seconds.")
            curJob += 1
            If e IsNot Nothing Then showStatus("Error:" & e.ToString() & vbCrLf)
        Catch ex As Exception
            showStatus("Job Failed event error: " & ex.ToString() & vbCrLf)
        End Try
    End Sub

    'write back data
    Private Sub Grid_ThreadComplete(ByVal id As String, ByVal result() As Object) Handles cgc.JobComplete
        Try
            Dim rng As Microsoft.Office.Interop.Excel.Range = xlSheet.Range(txtOutput.Text)
            Dim rows As Integer
            If radRow.Checked Then
                rows = rng.Rows.Count
                rng = rng.Rows(CDbl(id + 1))
            ElseIf radColumn.Checked Then
                rows = rng.Columns.Count
                rng = rng.Columns(CDbl(id + 1))
            End If
            'write to excel file.
            rng.Value = result(0)
            frmProg.lblProgress.Text = "Job " & curJob & " Of " & rows & " completed..."
            frmProg.pbar.PerformStep()
            showStatus("Job " & curJob & " Of " & rows & " completed...")
            showStatus("Total time taken so far = " & DateDiff(DateInterval.Second, appStart, Now) & " seconds." & vbCrLf)
            curJob += 1
        Catch ex As Exception
            showStatus("Job completed event error: " & ex.ToString() & vbCrLf)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the final totals. The Cancel button's caption becomes "Close", which the progress
    ''' form reports as a request that does not need cancelling. On Error Resume Next allows for the
    ''' progress form already being gone.
    ''' </summary>
    Private Sub Grid_AppComplete(ByVal success As Int32, ByVal fail As Int32) Handles cgc.AppComplete
        On Error Resume Next
        Dim finalStat As String
        finalStat = vbCrLf & success & " jobs completed, " & fail & " jobs failed!"
        finalStat &= vbCrLf & "Total time taken = " & DateDiff(DateInterval.Second, appStart, Now) & " seconds."
        showStatus(finalStat)
        frmProg.cmdCancel.Text = "Close"
    End Sub

    Private Sub GBGrid_JobStatus(ByVal status As Job.JobStatusType, ByVal id As String) Handles cgc.JobStatus
        Dim mSt As String
        ' Statuses other than Executing and Ready leave mSt as Nothing. VB treats Nothing as equal
        ' to "", so no message is shown for them.
        Select Case status
            Case Job.JobStatusType.Executing
                mSt = " is executing..."
            Case Job.JobStatusType.Ready
                mSt = " is waiting for submission..."
        End Select
        If mSt <> "" Then
            showStatus("Job " & id & mSt)
        End If
    End Sub

    Private Sub GBGrid_JobErrorEvent(ByVal e As System.Exception) Handles cgc.JobError
        showStatus(e.ToString)
    End Sub

    ''' <summary>
    ''' Appends each message on its own line. It needs frmProg to exist, which is the case only
    ''' after cmdRun_Click has started.
    ''' </summary>
    Private Sub showStatus(ByVal msg As String)
        With frmProg.txtStatus
            .AppendText(msg)
            .AppendText(vbCrLf)
        End With
    End Sub

    ''' <summary>
    ''' The message type is not used; every status is shown the same way.
    ''' </summary>
    Private Sub cgc_AppStatus(ByVal status As String, ByVal messageType As ExcelGrid.GridClient.AppStatusType) Handles cgc.AppStatus
        showStatus(status)
    End Sub
#End Region
End Class
