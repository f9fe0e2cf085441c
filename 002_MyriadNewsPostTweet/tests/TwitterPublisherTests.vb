' Tests the tweet program end to end: its Main runs on ProgramRun's UI thread against the
' TwitterStub from TestHosts, and ProgramRun answers message boxes and sign-in dialogs. Each test
' passes command-line arguments and steps. A step from AtSignedIn returns False until the main
' form shows a finished sign-in outcome, then reads or drives the form. Values are collected into
' locals during the run and asserted after Run returns. Tests that need a fresh sign-in clear the
' stored token first, since CTwitter.Authorise reuses one.
Imports System.IO
Imports Microsoft.Win32
Imports MyriadNewsPostTweet

Public Class TwitterPublisherTests

    ''' <summary>
    ''' The same full registry key that CTwitter reads as C_SETTINGS, so writing here changes what
    ''' the program's next Authorise finds.
    ''' </summary>
    Private Const C_KEY As String = "HKEY_CURRENT_USER\" & frmMain.C_REG_ROOT

    ''' <summary>Starts the program as its Main does, signed in with the stand-in's PIN.</summary>
    Private Shared Function Start(Args() As String, ParamArray Steps() As Func(Of Boolean)) As ProgramRun
        ' The PIN function is only called when the sign-in dialog is answered, which CTwitter
        ' opens after its request-token call.
        Return Start(New ProgramRun With {.PIN = Function() Twitter.LastPIN}, Args, Steps)
    End Function

    Private Shared Function Start(Run As ProgramRun, Args() As String, ParamArray Steps() As Func(Of Boolean)) As ProgramRun
        Directory.CreateDirectory(Output)
        ' Run blocks until Main returns and the forms are closed, so every local a step sets is
        ' filled by the time Start returns.
        Run.Run(Sub() MyriadNewsPostTweet.My.MyApplication.Main(Args), Steps)
        Return Run
    End Function

    Private Shared Function MainForm() As frmMain
        ' Only a visible frmMain counts, so this gives Nothing before the form is shown and after
        ' it closes.
        Return Application.OpenForms.OfType(Of frmMain).FirstOrDefault(Function(f) f.Visible)
    End Function

    ''' <summary>A step that waits for the sign-in's outcome, then does Work.</summary>
    Private Shared Function AtSignedIn(Work As Action(Of frmMain)) As Func(Of Boolean)
        Return Function()
                   ' Matches finished texts such as "Authenticated." and "Authentication failure."
                   ' (both asserted below), but not a text ending in "...", which is still in
                   ' progress.
                   If MainForm() Is Nothing OrElse Not MainForm.lblAuth.Text.StartsWith("Authentica") OrElse MainForm.lblAuth.Text.EndsWith("...") Then Return False
                   Work(MainForm)
                   Return True
               End Function
    End Function

    Private Shared Sub ForgetToken()
        ' Only the token is blanked; Authorise treats an empty token as none, so the next start
        ' signs in through frmBrowser even though the secret remains.
        Registry.SetValue(C_KEY, "AccessToken", "")
    End Sub

    Private Shared Function Unique(Text As String) As String
        ' Adds eight hex digits from a new GUID so that repeated runs post different text, since a
        ' repeated status is refused (see RefusalShowsTheServiceError).
        Return Text & " " & Guid.NewGuid.ToString("N").Substring(0, 8)
    End Function

    <Fact>
    Public Sub DefaultTweetJoinsHeadBodyAndTailWithQuotesMended()
        Dim Joined, WithoutBody As String
        ' The expected text shows {0x22} becoming a quote, the inner quotes dropped, and head,
        ' body and tail joined by single spaces.
        Start({"/HEAD=News:", "/TWEET=Fire at {0x22}the ""old"" mill{0x22}", "/TAIL=#local"}, AtSignedIn(Sub(f) Joined = f.rtfTweetText.Text))
        ' With no /TWEET the body is empty, and head and tail are still separated by exactly one
        ' space.
        Start({"/HEAD=News:", "/TAIL=#local"}, AtSignedIn(Sub(f) WithoutBody = f.rtfTweetText.Text))
        Assert.Equal("News: Fire at ""the old mill"" #local", Joined)
        Assert.Equal("News: #local", WithoutBody)
    End Sub

    <Fact>
    Public Sub CounterShowsRemainingNoneAndOverflowing()
        Dim Counts As New List(Of String)
        Start({"/TWEET=x"}, AtSignedIn(Sub(f)
                                           ' Around the 280 limit: 279 leaves 1 (singular
                                           ' wording), 280 leaves none, 282 overflows by 2.
                                           For Each Length As Integer In {279, 280, 282}
                                               f.rtfTweetText.Text = New String("a"c, Length)
                                               Counts.Add(f.lblCharCount.Text)
                                           Next
                                       End Sub))
        Assert.Equal({"(1 character remaining.)", "(No characters remaining.)", "(2 characters overflowing.)"}, Counts)
    End Sub

    <Fact>
    Public Sub SignInWithThePinAuthenticatesAndTheTokenIsKept()
        ForgetToken()
        Dim Status As String = "", Enabled As Boolean
        Dim Run As ProgramRun = Start({"/TWEET=x"}, AtSignedIn(Sub(f)
                                                                  Status = f.lblAuth.Text
                                                                  Enabled = f.btnTweet.Enabled
                                                              End Sub))
        ' One dialog proves the token was missing; the second Start finds the token the first one
        ' stored, so it shows none.
        Assert.Equal(1, Run.SignInDialogs)
        Assert.Equal("Authenticated.", Status)
        Assert.True(Enabled)
        Assert.Equal(0, Start({"/TWEET=x"}, AtSignedIn(Sub(f) Status = f.lblAuth.Text)).SignInDialogs)
        Assert.Equal("Authenticated.", Status)
    End Sub

    <Fact>
    Public Sub CancelledSignInIsAFailure()
        ForgetToken()
        Dim Status As String = "", Enabled As Boolean = True
        ' A plain ProgramRun has a PIN function that gives Nothing, so the dialog is cancelled,
        ' Authorise throws OperationCanceledException and returns False.
        Start(New ProgramRun, {"/TWEET=x"}, AtSignedIn(Sub(f)
                                                           Status = f.lblAuth.Text
                                                           Enabled = f.btnTweet.Enabled
                                                       End Sub))
        Assert.Equal("Authentication failure.", Status)
        Assert.False(Enabled)
    End Sub

    <Fact>
    Public Sub TweetPostsTheText()
        ForgetToken()
        Dim Text As String = Unique("Council budget approved")
        Dim Run As ProgramRun = Start({"/HEAD=News:", "/TWEET=" & Text}, AtSignedIn(Sub(f) f.btnTweet.PerformClick()))
        Assert.Equal("The Tweet was successfully posted.", Run.Messages.Single)
        Assert.Equal("News: " & Text, Twitter.Tweets.Last)
    End Sub

    <Fact>
    Public Sub OverLongOrEmptyTextIsRefusedBeforeSending()
        Dim Before As Integer = Twitter.Tweets.Count
        Dim Run As ProgramRun = Start({"/TWEET=x"}, AtSignedIn(Sub(f)
                                                                  ' The button is forced on so the clicks reach the
                                                                  ' program's own checks: 281 is one over the limit,
                                                                  ' and a text of spaces counts as empty.
                                                                  f.btnTweet.Enabled = True
                                                                  f.rtfTweetText.Text = New String("a"c, 281)
                                                                  f.btnTweet.PerformClick()
                                                                  f.rtfTweetText.Text = "   "
                                                                  f.btnTweet.PerformClick()
                                                              End Sub))
        Assert.StartsWith("The Tweet text exceeds the Twitter text limit of 280 characters.", Run.Messages(0))
        Assert.StartsWith("You have not entered any text to send.", Run.Messages(1))
        ' An unchanged count shows that neither click sent anything.
        Assert.Equal(Before, Twitter.Tweets.Count)
    End Sub

    <Fact>
    Public Sub RefusalShowsTheServiceError()
        ForgetToken()
        Dim Run As ProgramRun = Start({"/TWEET=" & Unique("Road closures")}, AtSignedIn(Sub(f)
                                                                                           ' The second click posts the same text again; the
                                                                                           ' refusal appears as "HTTP 403: " from COAuth.Send's
                                                                                           ' exception, behind the program's prefix, in the
                                                                                           ' second message box.
                                                                                           f.btnTweet.PerformClick()
                                                                                           f.btnTweet.PerformClick()
                                                                                       End Sub))
        Assert.Equal("Error posting Tweet: HTTP 403: Status is a duplicate.", Run.Messages(1))
    End Sub

    <Fact>
    Public Sub ContextMenuEnablesAndRunsCutCopyPaste()
        Dim Enabled As New List(Of Boolean), Texts As New List(Of String)
        Dim RightClick = Sub(f As frmMain)
                             ' OnMouseDown is protected, so it is invoked by reflection to
                             ' simulate a right-click at (5, 5), which should open cmsRTF.
                             GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.rtfTweetText, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
                             Enabled.AddRange({f.cmsRTF.Visible, f.mnuRTFCut.Enabled, f.mnuRTFCopy.Enabled, f.mnuRTFPaste.Enabled})
                             f.cmsRTF.Close()
                         End Sub
        Start({"/TWEET=x"}, AtSignedIn(Sub(f)
                                           Clipboard.Clear()
                                           f.rtfTweetText.Text = "abc def"
                                           f.rtfTweetText.Select(0, 3)
                                           RightClick(f)
                                           f.mnuRTFCopy.PerformClick()
                                           f.mnuRTFCut.PerformClick()
                                           Texts.Add(f.rtfTweetText.Text)
                                           RightClick(f)
                                           f.mnuRTFPaste.PerformClick()
                                           Texts.Add(f.rtfTweetText.Text)
                                       End Sub))
        ' First click, with "abc" selected and an empty clipboard: menu shown, cut and copy on,
        ' paste off; second, after the cut, with nothing selected: cut and copy off, paste on.
        Assert.Equal({True, True, True, False, True, False, False, True}, Enabled)
        ' Mono's RichTextBox ends pasted text with a paragraph mark.
        Assert.Equal({" def", "abc def"}, Texts.Select(Function(t) t.TrimEnd(ChrW(10))))
    End Sub

    <Fact>
    Public Sub AutoSendPostsOnceAuthorised()
        ForgetToken()
        Dim Text As String = Unique("Flood warning")
        Dim Run As New ProgramRun With {.PIN = Function() Twitter.LastPIN}
        ' No AtSignedIn here: /AUTOSEND posts by itself, so the step only waits for the first
        ' message box.
        Start(Run, {"/HEAD=News:", "/TWEET=" & Text, "/AUTOSEND"}, Function() Run.Messages.Count > 0)
        Assert.Equal("The Tweet was successfully posted.", Run.Messages.Single)
        Assert.Equal("News: " & Text, Twitter.Tweets.Last)
    End Sub

    <Fact>
    Public Sub DebugSwitchWritesTheLog()
        ' The program reads this switch from the process's own command line, so it runs as a process.
        Dim Folder As String = Path.Combine(Output, "DebugFiles")
        ' The folder is cleared first so the one file found below belongs to this run.
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Dim Lines() As String = {}
        Using Program As Process = Process.Start("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MyriadNewsPostTweet.exe") & """ /TWEET=x /DEBUG")
            ' Polls every 200 ms, up to 100 times (20 seconds), until the log holds an " Enter "
            ' line; the process is then killed, as it would otherwise wait for the user.
            For Wait As Integer = 1 To 100
                Threading.Thread.Sleep(200)
                If Directory.Exists(Folder) AndAlso Directory.GetFiles(Folder).Any Then
                    Lines = File.ReadAllLines(Directory.GetFiles(Folder).Single)
                    If Lines.Any(Function(l) l.Contains(" Enter ")) Then Exit For
                End If
            Next
            Program.Kill()
        End Using
        ' The first line holds a time with milliseconds, three numbers, then the startup text with
        ' the arguments.
        Assert.Matches("^\d\d:\d\d:\d\d\.\d{3} +\d+ +\d+ +\d+ Application started : /TWEET=x /DEBUG", Lines(0))
        Assert.Contains(Lines, Function(l) l.EndsWith(".tmrAuthorise_Tick") AndAlso l.Contains(" Enter "))
    End Sub

    <Fact>
    Public Sub TheBodyIsSelectedAtOpenAndEnteringAgainSelectsAll()
        Dim Selected As Integer = -1, Length As Integer, AtOpen As String = ""
        ' The first step reads the selection at open (the body with its surrounding spaces), moves
        ' focus away, clears the selection and refocuses; the second step runs only after it and
        ' checks that re-entering selected the whole text.
        Start({"/HEAD=News:", "/TWEET=Fire", "/TAIL=#x"}, AtSignedIn(Sub(f)
                                                                        AtOpen = f.rtfTweetText.SelectedText
                                                                        f.btnTweet.Focus()
                                                            f.rtfTweetText.Select(0, 0)
                                                            f.rtfTweetText.Focus()
                                                        End Sub),
              AtSignedIn(Sub(f)
                             Selected = f.rtfTweetText.SelectionLength
                             Length = f.rtfTweetText.TextLength
                         End Sub))
        Assert.Equal(" Fire ", AtOpen)
        Assert.Equal(Length, Selected)
    End Sub

End Class
