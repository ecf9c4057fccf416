Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives forms as a person would: each form runs on a thread of its own with its message loop, as
''' a program's Main runs it, and each message box that shows meanwhile is answered and its text kept.
''' </summary>
Friend Class Ui
    Friend ReadOnly Messages As New List(Of String)
    Friend Answer As DialogResult = DialogResult.OK

    ''' <summary>Runs make's form on a new UI thread and waits until it has shown.</summary>
    Friend Function Start(Of T As Form)(ByVal make As Func(Of T)) As T
        Dim form As T = Nothing
        Dim shown As Boolean = False
        Dim th As New Thread(Sub()
                                 form = make()
                                 AddHandler form.Shown, Sub() shown = True
                                 Application.Run(form)
                             End Sub)
        th.SetApartmentState(ApartmentState.STA)
        th.IsBackground = True
        th.Start()
        WaitFor(Function() shown)
        Return form
    End Function

    ''' <summary>Does action on the form's thread and waits until it is done.</summary>
    Friend Sub [Do](ByVal form As Control, ByVal action As Action)
        Dim done As IAsyncResult = form.BeginInvoke(action)
        WaitFor(Function() done.IsCompleted)
    End Sub

    ''' <summary>Clicks the named button of the form.</summary>
    Friend Sub Click(ByVal form As Form, ByVal name As String)
        [Do](form, Sub() CType(form.Controls.Find(name, True)(0), Button).PerformClick())
    End Sub

    ''' <summary>Waits up to a minute for condition, answering message boxes meanwhile.</summary>
    Friend Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim timeout As Date = Now.AddSeconds(60)
        While Not condition()
            Assert.True(Now < timeout, "timed out; messages: " & String.Join(" | ", Messages))
            For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                If box.GetType().Name = "MessageBoxForm" AndAlso box.Visible Then
                    Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    box.BeginInvoke(Sub() box.DialogResult = Answer)
                    Thread.Sleep(200)
                End If
            Next
            Thread.Sleep(50)
        End While
    End Sub
End Class
