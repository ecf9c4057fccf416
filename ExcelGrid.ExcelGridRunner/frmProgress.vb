Public Class frmProgress

    'event triggered if the user wants to cancel or close the GC
    Event CloseApp(ByVal cancelRequest As Boolean)

    ''' <summary>
    ''' The button's text decides its meaning. "Cancel" raises CloseApp(True), any other text raises
    ''' CloseApp(False), and the form closes in both cases.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If cmdCancel.Text = "Cancel" Then
            'cancel current execution
            RaiseEvent CloseApp(True)
        Else
            'close the client
            RaiseEvent CloseApp(False)
        End If
        Me.Close()
    End Sub

    Private Sub cmdDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDetails.Click
        'shrink/expand the form to hide more infromation from the user
        If cmdDetails.Text = "<< Less" Then
            cmdDetails.Text = "More >>"
            ' A height of 104 cuts the form just below the buttons, which hides the Job Status
            ' label at y 82 and the log. A height of 296 shows them again.
            Me.Height = 104
        Else
            cmdDetails.Text = "<< Less"
            Me.Height = 296
        End If
    End Sub
End Class
