' Stand-in for Excel's window on the sheet: a grid where cells can be selected, and a Tools menu
' that holds the Tools bar's buttons. Closing it closes the workbook. With no workbook open, it
' shows no cells.
Namespace Microsoft.Office.Interop.Excel
    Friend Class SheetWindow
        Inherits Form
        Private ReadOnly app As Application
        Private ReadOnly sheet As Worksheet
        Private ReadOnly grid As New DataGridView()
        Private ReadOnly tools As New ToolStripMenuItem("Tools")

        Friend Sub New(ByVal app As Application)
            Me.app = app
            sheet = CType(app.ActiveSheet, Worksheet)
            Text = If(sheet Is Nothing, "Excel", IO.Path.GetFileName(app.ActiveWorkbook.FullName))
            Size = New Drawing.Size(640, 400)
            grid.Dock = DockStyle.Fill
            grid.AllowUserToAddRows = False
            ' Cells can't be edited here, unlike in Excel's sheet, so values change only through
            ' Range.Value.
            grid.ReadOnly = True
            grid.SelectionMode = DataGridViewSelectionMode.CellSelect
            Dim menu As New MenuStrip()
            menu.Items.Add(tools)
            Controls.Add(grid)
            Controls.Add(menu)
            MainMenuStrip = menu
            AddHandler tools.DropDownOpening, AddressOf ShowTools
            AddHandler grid.MouseUp, AddressOf SelectCells
            AddHandler grid.KeyUp, AddressOf SelectCells
            If sheet IsNot Nothing Then
                AddHandler sheet.Changed, AddressOf SheetChanged
                ShowCells()
            End If
            ShowTools(Nothing, Nothing)
        End Sub

        ''' <summary>A menu item for each visible button of the Tools bar; choosing one executes it.</summary>
        Private Sub ShowTools(ByVal sender As Object, ByVal e As EventArgs)
            tools.DropDownItems.Clear()
            For Each ctl As Object In app.CommandBars("Tools").Controls
                Dim button As Microsoft.Office.Core.CommandBarButton = TryCast(ctl, Microsoft.Office.Core.CommandBarButton)
                If button IsNot Nothing AndAlso button.Visible Then
                    AddHandler tools.DropDownItems.Add(button.Caption).Click, Sub() button.Execute()
                End If
            Next
        End Sub

        Private Sub ShowCells()
            grid.ColumnCount = Math.Max(sheet.ColumnCount, 8)
            grid.RowCount = Math.Max(sheet.RowCount, 20)
            For c As Integer = 1 To grid.ColumnCount
                grid.Columns(c - 1).HeaderText = Range.ColumnName(c)
            Next
            For r As Integer = 1 To grid.RowCount
                grid.Rows(r - 1).HeaderCell.Value = CStr(r)
                For c As Integer = 1 To grid.ColumnCount
                    grid.Rows(r - 1).Cells(c - 1).Value = sheet.Cell(r, c)
                Next
            Next
        End Sub

        Private Sub SheetChanged()
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf ShowCells))
        End Sub

        ''' <summary>
        ''' Raises SelectionChange with the rectangle that holds the selected cells, once the user has
        ''' selected them with the mouse or the keys.
        ''' </summary>
        Private Sub SelectCells(ByVal sender As Object, ByVal e As EventArgs)
            ' Unlike Excel, SelectionChange comes only when a mouse button or key is released in
            ' the grid. It comes again even when the selection is unchanged, and selecting cells
            ' from code raises nothing.
            If grid.SelectedCells.Count = 0 Then Exit Sub
            Dim top As Integer = Integer.MaxValue, left As Integer = Integer.MaxValue, bottom As Integer = 0, right As Integer = 0
            For Each cell As DataGridViewCell In grid.SelectedCells
                top = Math.Min(top, cell.RowIndex + 1)
                left = Math.Min(left, cell.ColumnIndex + 1)
                bottom = Math.Max(bottom, cell.RowIndex + 1)
                right = Math.Max(right, cell.ColumnIndex + 1)
            Next
            sheet.[Select](New Range(sheet, top, left, bottom, right, 0))
        End Sub

        Protected Overrides Sub OnActivated(ByVal e As EventArgs)
            MyBase.OnActivated(e)
            app.RaiseWindowEvent(True)
        End Sub

        Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
            MyBase.OnDeactivate(e)
            app.RaiseWindowEvent(False)
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            e.Cancel = app.RaiseBeforeClose()
            MyBase.OnFormClosing(e)
        End Sub
    End Class
End Namespace
