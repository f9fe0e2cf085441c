Imports System.Threading

''' <summary>
''' Starts a program through its own entry point on the tests' UI thread, then plays the
''' user: one timer answers each message box (its text is kept in Messages) and sign-in dialog
''' (the PIN from PIN, or Cancel when PIN gives Nothing); another tries the next step until it
''' returns True. When the steps run out, the open forms are closed; a step that never
''' returns True waits for the program to end by itself.
''' </summary>
Public Class ProgramRun

    Public ReadOnly Messages As New List(Of String)
    Public MessageAnswer As DialogResult = DialogResult.OK
    Public PIN As Func(Of String) = Function() Nothing
    Public SignInDialogs As Integer = 0
    Private ReadOnly Steps As New Queue(Of Func(Of Boolean))
    Private mTimedOut As Boolean
    Private mLastAnswer As DateTime

    ''' <summary>
    ''' Every run uses this one UI thread, as a program has one: the windowing layer's quit message
    ''' goes to the first thread that used it.
    ''' </summary>
    Private Shared ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    Private Shared ReadOnly UI As Thread = StartUI()

    Private Shared Function StartUI() As Thread
        Dim Worker As New Thread(Sub()
                                   For Each Item As Action In Work.GetConsumingEnumerable
                                       Item()
                                   Next
                               End Sub) With {.IsBackground = True}
        Worker.SetApartmentState(ApartmentState.STA)
        Worker.Start()
        Return Worker
    End Function

    Public Sub Run(EntryPoint As Action, ParamArray PlayedSteps() As Func(Of Boolean))
        For Each [Step] In PlayedSteps
            Steps.Enqueue([Step])
        Next
        Dim Failure As Exception = Nothing
        Dim Done As New ManualResetEventSlim
        Work.Add(Sub()
                     ' A quit message left by the last run's ending would end this one at once.
                     Application.DoEvents()
                     Dim Deadline As DateTime = Now.AddSeconds(60)
                     ' Two timers, since a timer does not tick again while its handler waits in a dialog.
                     Dim Answerer As New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                     Dim Player As New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                     AddHandler Answerer.Tick, AddressOf AnswerDialogs
                     AddHandler Player.Tick, Sub() PlaySteps(Deadline)
                     Try
                         EntryPoint()
                     Catch ex As Exception
                         Failure = ex
                     End Try
                     Answerer.Dispose()
                     Player.Dispose()
                     Done.Set()
                 End Sub)
        Done.Wait()
        If Failure IsNot Nothing Then Throw New Exception("The program failed", Failure)
        Assert.False(mTimedOut, "The steps timed out; messages: " & String.Join(" | ", Messages) & "; sign-ins: " & SignInDialogs)
    End Sub

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each Open As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not Open.Visible OrElse Open.DialogResult <> DialogResult.None Then Continue For
            If Open.GetType.Name = "MessageBoxForm" Then
                mLastAnswer = Now
                Messages.Add(CStr(Open.GetType.GetProperty("UIAMessage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Open)))
                Open.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = MessageAnswer.ToString).PerformClick()
            ElseIf Open.GetType.Name = "frmBrowser" Then
                SignInDialogs += 1
                mLastAnswer = Now
                Dim Typed As String = PIN()
                If Typed IsNot Nothing Then Open.Controls.Find("txtPIN", True)(0).Text = Typed
                CType(Open.Controls.Find(If(Typed Is Nothing, "btnCancel", "btnOK"), True)(0), Button).PerformClick()
            End If
        Next
    End Sub

    Private Sub PlaySteps(Deadline As DateTime)
        If Now > Deadline Then
            mTimedOut = True
            Steps.Clear()
            Application.ExitThread()
        End If
        If Steps.Count > 0 AndAlso Steps.Peek()() Then Steps.Dequeue()
        ' Closing while a dialog's loop still unwinds would leave the program's own loop running.
        If Steps.Count = 0 AndAlso Now > mLastAnswer.AddMilliseconds(500) Then
            For Each Open As Form In Application.OpenForms.Cast(Of Form).ToList
                Open.Close()
            Next
        End If
    End Sub

End Class
