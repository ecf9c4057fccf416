Imports System.Reflection
Imports Microsoft.Office.Interop
Imports ExcelGrid.ExcelGridRunner

Public Class RunnerTests
    Private ReadOnly ui As New Ui()
    Private ReadOnly book As String = IO.Path.Combine(IO.Path.GetTempPath(), "runner book.csv")
    ''' <summary>
    ''' The file sits beside the test executable. Start deletes it so that each test begins without
    ''' saved settings.
    ''' </summary>
    Private ReadOnly settings As String = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), "mappings.dat")
    Private app As Excel.Application
    Private runner As frmGClient
    Private sheet As DataGridView

    ''' <summary>Starts the runner, with no saved settings, on a workbook that Excel shows, as its Main does.</summary>
    Private Sub Start(ByVal cells As String)
        IO.File.Delete(settings)
        IO.File.WriteAllText(book, cells)
        ' The Application is made before the runner, so Excel.Application.Current is already set
        ' when frmGClient is constructed.
        app = New Excel.Application(book)
        runner = ui.Start(Function() New frmGClient())
        ' With the settings file just deleted, the only message expected is the settings error.
        ' Clearing it lets the later assertions start from an empty list.
        Assert.StartsWith("Error Getting Application Settings", ui.Messages.Single())
        ui.Messages.Clear()
        ui.Do(Sub() app.SheetForm.Show())
        sheet = Ui.Find(Of DataGridView)(app.SheetForm, Function(g) True)
    End Sub

    Private Function Text(ByVal name As String) As String
        Return Ui.Find(Of Control)(runner, name).Text
    End Function

    Private Sub SetText(ByVal name As String, ByVal value As String)
        ui.Do(Sub() Ui.Find(Of Control)(runner, name).Text = value)
    End Sub

    Private Sub SelectCells(ByVal ParamArray cells As Drawing.Point())
        ui.Do(Sub()
                          sheet.ClearSelection()
                          For Each cell As Drawing.Point In cells
                              ' The DataGridView indexer takes the column first, so a Point's X is
                              ' the 0-based column and Y is the row: Point(1, 1) is B2.
                              sheet(cell.X, cell.Y).Selected = True
                          Next
                          ' Setting Selected raises no MouseUp, and SheetWindow reports a
                          ' selection only from MouseUp or KeyUp, so the protected OnMouseUp is
                          ' invoked by reflection.
                          GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(sheet, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
                      End Sub)
    End Sub

    Private Function Items(ByVal name As String) As ListView.ListViewItemCollection
        Return Ui.Find(Of ListView)(runner, name).Items
    End Function

    <Fact> Public Sub SelectingCellsInTheSheetFillsTheChosenField()
        Start("1,2" & vbLf & "3,4" & vbLf)
        ui.Click(runner, "cmdSelExecutable")
        SelectCells(New Drawing.Point(1, 1))
        ' After cmdSelExecutable, one cell fills txtInputExec. A two-cell selection must then give
        ' the one-cell message and leave the field as it was.
        Assert.Equal("$B$2", Text("txtInputExec"))
        SelectCells(New Drawing.Point(0, 0), New Drawing.Point(1, 0))
        Assert.StartsWith("Please select ONE cell", ui.Messages.Single())
        Assert.Equal("$B$2", Text("txtInputExec"))
        ui.Click(runner, "cmdInputSel")
        SelectCells(New Drawing.Point(0, 0), New Drawing.Point(1, 1))
        ' Point(0, 0) to Point(1, 1) spans A1:B2, written with $ signs as Range.Address writes it.
        Assert.Equal("$A$1:$B$2", Text("txtInput"))
        ui.Click(runner, "cmdOutputSel")
        SelectCells(New Drawing.Point(2, 0), New Drawing.Point(2, 1))
        Assert.Equal("$C$1:$C$2", Text("txtOutput"))
        ' Choosing the output field must not change the input field that was already filled.
        Assert.Equal("$A$1:$B$2", Text("txtInput"))
    End Sub

    <Fact> Public Sub WithoutASheetTheRunnerSaysSoAndQuits()
        IO.File.Delete(settings)
        ' With no file named there is no ActiveSheet, so the runner must show the message and
        ' close itself.
        app = New Excel.Application(Nothing)
        runner = ui.Start(Function() New frmGClient())
        ui.WaitFor(Function() runner.IsDisposed)
        Assert.Contains(ui.Messages, Function(m) m.StartsWith("Connected to Excel : Couldnt get excel sheet!"))
    End Sub

    <Fact> Public Sub MappingsAreAddedEditedRenamedAndRemoved()
        Start("")
        ui.FileToOpen = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SumJob.exe")
        ui.Click(runner, "cmdEditMapping")
        ' Editing with nothing selected must only give the message.
        Assert.Equal("Please select an item to edit!", ui.Messages.Single())
        ui.Click(runner, "cmdAddMapping")
        Dim first As ListViewItem = Items("lv")(0)
        ' The new row holds the name without its extension, the file name and the full path.
        Assert.Equal({"SumJob", "SumJob.exe", ui.FileToOpen}, first.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
        ui.Click(runner, "cmdAddMapping")
        Assert.Equal(2, Items("lv").Count)
        ' A second mapping of the same file must get a different name that still starts with
        ' SumJob.
        Assert.NotEqual("SumJob", Items("lv")(1).Text)
        Assert.StartsWith("SumJob", Items("lv")(1).Text)
        ui.Do(Sub()
                          Dim lv As ListView = Ui.Find(Of ListView)(runner, "lv")
                          ' The rename is raised through the protected OnAfterLabelEdit, as a
                          ' user's rename would be, and the new name is then expected in the
                          ' item's Tag.
                          GetType(ListView).GetMethod("OnAfterLabelEdit", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {New LabelEditEventArgs(first.Index, "sum")})
                          first.Selected = True
                      End Sub)
        Assert.Equal("sum", first.Tag)
        ui.FileToOpen = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Excel.exe")
        ' With first selected, Edit must swap the mapped file for the one chosen next.
        ui.Click(runner, "cmdEditMapping")
        Assert.Equal("Excel.exe", first.SubItems(1).Text)
        ui.Click(runner, "cmdRemove")
        Assert.DoesNotContain(first, Items("lv").Cast(Of ListViewItem))
        Assert.Single(Items("lv"))
    End Sub

    <Fact> Public Sub OutputFilesAreAddedAndTheSelectedRemoved()
        Start("")
        For Each name As String In {"a.txt", "b.txt", "c.txt"}
            ui.Click(runner, "cmdAddOPF")
            ' Each add must leave exactly one item with empty text, which this line then names, so
            ' Single fails if an add makes none or two.
            ui.Do(Sub() Items("lvOP").Cast(Of ListViewItem).Single(Function(i) i.Text = "").Text = name)
        Next
        ui.Do(Sub()
                          For Each item As ListViewItem In Items("lvOP")
                              ' Both a.txt and c.txt are selected, so the removal must take every
                              ' selected item and keep only b.txt.
                              item.Selected = item.Text <> "b.txt"
                          Next
                      End Sub)
        ui.Click(runner, "cmdRemOPF")
        Assert.Equal("b.txt", Items("lvOP").Cast(Of ListViewItem).Single().Text)
    End Sub

    <Fact> Public Sub SettingsAreSavedOnExitAndRestoredAtTheNextStart()
        Start("")
        ui.FileToOpen = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SumJob.exe")
        ui.Click(runner, "cmdAddMapping")
        ui.Click(runner, "cmdAddOPF")
        ui.Do(Sub()
                          Items("lvOP")(0).Text = "out.txt"
                          Ui.Find(Of RadioButton)(runner, "radColumn").Checked = True
                          Ui.Find(Of RadioButton)(runner, "radGridbus").Checked = True
                      End Sub)
        Dim fields As New Dictionary(Of String, String) From {{"txtInputExec", "$C$1"}, {"txtInput", "$A$2:$B$3"}, {"txtOutput", "$C$2:$C$3"}, {"txtServer", "localhost"}, {"txtPORT", "9191"}, {"txtUsername", "me"}, {"txtPassword", "my pw"}}
        For Each field In fields
            SetText(field.Key, field.Value)
        Next
        ui.Click(runner, "cmdCancel")
        ui.WaitFor(Function() runner.IsDisposed)
        ' The password must not appear as plain text in the saved file.
        Assert.DoesNotContain(fields("txtPassword"), IO.File.ReadAllText(settings))
        ' Excel comes up after the runner's first try to attach has failed; a later try finds it.
        GetType(Excel.Application).GetField("Current", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        ' Resetting the private Current field by reflection hides the old Application.
        ' Task.Delay's continuation then makes the new one on a thread-pool thread.
        Task.Delay(900).ContinueWith(Sub(t) app = New Excel.Application(book))
        runner = ui.Start(Function() New frmGClient())
        ' The settings file now exists, so no settings error is expected.
        Assert.Empty(ui.Messages)
        For Each field In fields
            Assert.Equal(field.Value, Text(field.Key))
        Next
        Assert.Equal(ui.FileToOpen, Items("lv")(0).SubItems(2).Text)
        Assert.Equal("out.txt", Items("lvOP")(0).Text)
        Assert.True(Ui.Find(Of RadioButton)(runner, "radColumn").Checked)
        Assert.True(Ui.Find(Of RadioButton)(runner, "radGridbus").Checked)
        ui.Click(runner, "cmdCancel")
    End Sub

    Private Function Cell(ByVal address As String) As Object
        ' A one-cell address gives the cell's own value, not an array.
        Return CType(app.ActiveSheet, Excel.Worksheet).Range(address).Value
    End Function

    ''' <summary>
    ''' Runs the three rows of A2:B4 as jobs of the mapped SumJob.exe, into C2:C4, on Alchemi, or on
    ''' the broker at that port; the last fails.
    ''' </summary>
    Private Function Run(ByVal brokerPort As Integer) As frmProgress
        ' A1 names SumJob, the name that the mapping added below gets, and rows 2 to 4 are the
        ' jobs. In "3,x" the x stays a string, so that job is the one that fails, while 1+2 = 3
        ' and 5+6 = 11 are expected in C2 and C3.
        Start("SumJob" & vbLf & "1,2" & vbLf & "5,6" & vbLf & "3,x" & vbLf)
        ui.FileToOpen = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SumJob.exe")
        ui.Click(runner, "cmdAddMapping")
        ui.Click(runner, "cmdAddOPF")
        ui.Do(Sub()
                          Items("lvOP")(0).Text = "out.txt"
                          ' A broker port of 0 leaves GridBus unchecked, so the run goes to
                          ' Alchemi.
                          Ui.Find(Of RadioButton)(runner, "radGridbus").Checked = brokerPort <> 0
                      End Sub)
        SetText("txtServer", "localhost")
        SetText("txtPORT", CStr(brokerPort))
        SetText("txtInput", "$A$2:$B$4")
        SetText("txtOutput", "$C$2:$C$4")
        ui.Click(runner, "cmdRun")
        Dim progress As frmProgress = Application.OpenForms.OfType(Of frmProgress)().Single()
        ' The progress window's Cancel button reading Close is what marks the run as finished.
        ui.WaitFor(Function() Ui.Find(Of Button)(progress, "cmdCancel").Text = "Close")
        Assert.Equal({3.0, 11.0, "ERROR"}, {CDbl(Cell("C2")), CDbl(Cell("C3")), Cell("C4")})
        Assert.Contains("2 jobs completed, 1 jobs failed!", Ui.Find(Of TextBox)(progress, "txtStatus").Text)
        ' The bar counts the failed job too, so it reaches 3.
        Assert.Equal(3, Ui.Find(Of ProgressBar)(progress, "pbar").Value)
        Assert.Empty(ui.Messages)
        Return progress
    End Function

    <Fact> Public Sub RunOnAlchemiWritesEachRowsResultIntoItsRowAndCloseQuits()
        ui.Click(Run(0), "cmdCancel")
        ' Close on the progress window must close the runner as well.
        ui.WaitFor(Function() runner.IsDisposed)
    End Sub

    <Fact> Public Sub RunOnGridBusWritesEachRowsResultFromTheBroker()
        ' Port 0 lets the system pick a free port, which is read back and then freed so that the
        ' broker can bind it.
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory
        Dim broker As Process = Process.Start(IO.Path.Combine(here, "GridBusBroker.exe"), port & " " & IO.Path.Combine(here, "SumJob.exe"))
        Try
            Dim progress As frmProgress = Run(port)
            Assert.Contains("Waiting for results from monitor...", Ui.Find(Of TextBox)(progress, "txtStatus").Text)
            ui.Click(progress, "cmdCancel")
            ui.WaitFor(Function() runner.IsDisposed)
        Finally
            ' The broker is killed even when the run or an assertion fails.
            broker.Kill()
        End Try
    End Sub

    <Fact> Public Sub RunWithAMissingExecutableSaysSoAndTheProgressWindowFoldsAndCancels()
        ' A1 names a program that does not exist, so the run has no mapping for it.
        Start("/no/such/program.exe" & vbLf & "1,2" & vbLf)
        SetText("txtInput", "$A$2:$B$2")
        ui.Answer = DialogResult.Yes
        ui.Click(runner, "cmdRun")
        Dim progress As frmProgress = Application.OpenForms.OfType(Of frmProgress)().Single()
        Assert.StartsWith("No executable file mapping found for selected cell : A1!", ui.Messages.Single())
        ui.WaitFor(Function() Ui.Find(Of TextBox)(progress, "txtStatus").Text.Contains("Input Executable not found!"))
        ui.Click(progress, "cmdDetails")
        ' The first click folds the window to 104 pixels and the second unfolds it to 296, so the
        ' window opens unfolded.
        Assert.Equal({"More >>", "104"}, {Ui.Find(Of Button)(progress, "cmdDetails").Text, CStr(progress.Height)})
        ui.Click(progress, "cmdDetails")
        Assert.Equal({"<< Less", "296"}, {Ui.Find(Of Button)(progress, "cmdDetails").Text, CStr(progress.Height)})
        ui.Click(progress, "cmdCancel")
        ui.WaitFor(Function() runner.IsDisposed)
    End Sub

    <Fact> Public Sub ClosingTheWorkbookStopsTheRunner()
        Start("")
        ' Closing the sheet window raises WorkbookBeforeClose, and the runner must then close.
        ui.Do(Sub() app.SheetForm.Close())
        ui.WaitFor(Function() runner.IsDisposed)
    End Sub
End Class
