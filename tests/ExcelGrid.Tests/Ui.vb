Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives forms as a person would, all on one UI thread with its message loop, as in a program
''' (Mono's WinForms context sends to the first UI thread made); the loop starts again after a form
''' calls Application.Exit. Each message box that shows meanwhile is answered and its text kept, and
''' a file dialog is given FileToOpen.
''' </summary>
Friend Class Ui
    Private Shared ReadOnly pump As Control = StartPump()
    Friend ReadOnly Messages As New List(Of String)
    Friend Answer As DialogResult = DialogResult.OK
    Friend FileToOpen As String

    Private Shared Function StartPump() As Control
        Dim made As Control = Nothing
        Dim th As New Thread(Sub()
                                 made = New Control()
                                 made.CreateControl()
                                 Do
                                     Application.Run()
                                 Loop
                             End Sub)
        th.SetApartmentState(ApartmentState.STA)
        th.IsBackground = True
        th.Start()
        SpinWait.SpinUntil(Function() made IsNot Nothing AndAlso made.IsHandleCreated)
        Return made
    End Function

    ''' <summary>Makes make's form on the UI thread, shows it and waits until it has shown.</summary>
    Friend Function Start(Of T As Form)(ByVal make As Func(Of T)) As T
        Dim form As T = Nothing
        Dim shown As Boolean = False
        [Do](Sub()
                 form = make()
                 AddHandler form.Shown, Sub() shown = True
                 form.Show()
             End Sub)
        WaitFor(Function() shown OrElse form.IsDisposed)
        Return form
    End Function

    ''' <summary>Does action on the UI thread and waits until it is done.</summary>
    Friend Sub [Do](ByVal action As Action)
        Dim done As IAsyncResult = pump.BeginInvoke(action)
        WaitFor(Function() done.IsCompleted)
    End Sub

    Friend Sub Click(ByVal form As Form, ByVal name As String)
        [Do](Sub() Find(Of Button)(form, name).PerformClick())
    End Sub

    ''' <summary>The first control of type T in the form that fits.</summary>
    Friend Shared Function Find(Of T As Control)(ByVal form As Control, ByVal fits As Func(Of T, Boolean)) As T
        For Each c As Control In form.Controls
            If TypeOf c Is T AndAlso fits(CType(c, T)) Then Return CType(c, T)
            Dim inner As T = Find(c, fits)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Friend Shared Function Find(Of T As Control)(ByVal form As Control, ByVal name As String) As T
        Return Find(Of T)(form, Function(c) c.Name = name)
    End Function

    ''' <summary>Waits up to a minute for condition, answering message boxes and file dialogs meanwhile.</summary>
    Friend Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim timeout As Date = Now.AddSeconds(60)
        While Not condition()
            Assert.True(Now < timeout, "timed out; messages: " & String.Join(" | ", Messages))
            For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                If Not box.Visible Then Continue For
                If box.GetType().Name = "MessageBoxForm" Then
                    Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    pump.BeginInvoke(Sub() box.DialogResult = Answer)
                ElseIf box.GetType().Name = "DialogForm" Then
                    pump.BeginInvoke(Sub()
                                         Find(Of ComboBox)(box, Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileToOpen
                                         Find(Of Button)(box, Function(b) b.Text = "Open").PerformClick()
                                     End Sub)
                Else
                    Continue For
                End If
                Thread.Sleep(300)
            Next
            Thread.Sleep(50)
        End While
    End Sub
End Class
