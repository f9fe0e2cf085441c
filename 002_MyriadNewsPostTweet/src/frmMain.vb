' Lets the user edit and post a tweet, prefilled from /HEAD=, /TWEET= and /TAIL= command-line
' arguments. Load parses the arguments, joins the three parts with single spaces, selects the body
' part, creates the CTwitter object and starts the authorisation timer. The timer tick authorises
' once, enables the Tweet button on success and, with /AUTOSEND, posts straight away. Posting
' checks the length and emptiness of the text before calling PostTweet, and the
' remaining-character label is refreshed on every text change.
Imports LinqToTwitter

Public Class frmMain

   Public Enum enAuthorisationStatus
      OK
      Failed
      UserCancelled
   End Enum

   Private Const C_OVERFLOW_BACK_COLOUR As Long = 16711680   'A suitable alert colour
   Private Const C_OVERFLOW_FORE_COLOUR As Long = &HFFFFFF   'A suitable contrast colour
   Private Const C_TWEET_LIMIT As Integer = 280              'Twitter's maximum tweet length
   Friend Const C_REG_ROOT As String = "SOFTWARE\PrinoVik\Myriad News v4\Edit"

   'Authentication
   Private mRequestToken As String = ""
   Private mPIN As String = ""
   Private mbAuthorised As Boolean = False
   Private mAccessToken As String = ""
   Private mAccessTokenSecret As String = ""
   Private msUsername As String
   ''' <summary>
   ''' Set by /AUTOSEND; after a successful authorisation it makes the timer tick post without
   ''' waiting for a click.
   ''' </summary>
   Private mbAutoSend As Boolean

   ''' <summary>
   ''' Head, body and tail from the command line, joined once in Load; they stay empty when the
   ''' argument is absent or has nothing after "=".
   ''' </summary>
   Private msTweet As String = ""
   Private msTweetHead As String = ""
   Private msTweetTail As String = ""

   Private mTwitter As CTwitter
   ''' <summary>
   ''' Set true at the end of Load so the first Enter keeps the body selection instead of selecting
   ''' all the text.
   ''' </summary>
   Private mbKeepBodySelection As Boolean = False


   Private Sub rtfTweetText_Enter(sender As Object, e As EventArgs) Handles rtfTweetText.Enter
      ' The first entry, as the form opens, keeps the body selection made in Load. Later ones are
      ' queued rather than run here, so the selection is made after the focus change finishes and
      ' is not undone by it.
      If mbKeepBodySelection Then
         mbKeepBodySelection = False
      Else
         BeginInvoke(New Action(Sub() rtfTweetText.SelectAll()))
      End If
   End Sub

   Private Sub rtfTweetText_MouseDown(sender As Object, e As MouseEventArgs) Handles rtfTweetText.MouseDown
      If (e.Button = Windows.Forms.MouseButtons.Right) Then
         'Enable/disable cut and copy
         mnuRTFCut.Enabled = Me.rtfTweetText.SelectionLength <> 0
         mnuRTFCopy.Enabled = Me.mnuRTFCut.Enabled
         'Enable/disable paste
         mnuRTFPaste.Enabled = Clipboard.ContainsText
         'Show!
         Dim p As Point = Me.PointToScreen(e.Location) + rtfTweetText.Location
         cmsRTF.Show(p)
      End If
   End Sub

   Private Sub rtfTweetText_TextChanged(sender As Object, e As EventArgs) Handles rtfTweetText.TextChanged
      ShowCharCount()
   End Sub

   Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      'Examine the command line
      Dim sCommandLine As String = "", sCommand As String
      Dim commands = My.Application.CommandLineArgs
      Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
      'Process each parameter
      For Each sCommand In commands
         sCommandLine &= sCommand & " "
         ' Prefixes are matched case-insensitively, and the length check skips an empty value. The
         ' value is everything after the first "=", so "/TWEET=a=b" gives "a=b". Literal double
         ' quotes are then removed and each {0x22} becomes a quote, so /TWEET={0x22}Hi{0x22}
         ' yields "Hi" with its quotes.
         If sCommand.ToUpper.StartsWith("/TWEET=") Then
            If sCommand.Length > 7 Then
               msTweet = sCommand.Substring(sCommand.IndexOf("=") + 1)
               msTweet = Replace(msTweet, """", "")
               msTweet = Replace(msTweet, "{0x22}", """")
            End If
         ElseIf sCommand.ToUpper.StartsWith("/HEAD=") Then
            If sCommand.Length > 6 Then
               msTweetHead = sCommand.Substring(sCommand.IndexOf("=") + 1)
               msTweetHead = Replace(msTweetHead, """", "")
               msTweetHead = Replace(msTweetHead, "{0x22}", """")
            End If
         ElseIf sCommand.ToUpper.StartsWith("/TAIL=") Then
            If sCommand.Length > 6 Then
               msTweetTail = sCommand.Substring(sCommand.IndexOf("=") + 1)
               msTweetTail = Replace(msTweetTail, """", "")
               msTweetTail = Replace(msTweetTail, "{0x22}", """")
            End If
         ElseIf sCommand.ToUpper = "/AUTOSEND" Then
            mbAutoSend = True
         End If
      Next

      ___BRDebug.InitDebug("", New List(Of String)(Environment.GetCommandLineArgs()))
      ___BRDebug.Append("Application started : " & sCommandLine, DebugMode.Normal, DebugIndent.None)

      ' A space is added only when neither neighbour already has one. Head "News:", body "Storm",
      ' tail "#wx" gives "News: Storm #wx". With an empty body, the head-side space is decided by
      ' the tail instead, giving "News: #wx".
      Dim sDefaultTweet As String = msTweetHead
      If Not sDefaultTweet.EndsWith(" ") Then
         'Need to add a space between the head and the text
         If msTweet.Length Then
            If Not msTweet.StartsWith(" ") Then sDefaultTweet &= " "
         Else
            If msTweetTail.Length AndAlso Not msTweetTail.StartsWith(" ") Then sDefaultTweet &= " "
         End If
      End If
      sDefaultTweet &= msTweet
      If Not sDefaultTweet.EndsWith(" ") Then
         'Need to add a space between the text and the tail
         If msTweetTail.Length AndAlso Not msTweetTail.StartsWith(" ") Then sDefaultTweet &= " "
      End If
      sDefaultTweet &= msTweetTail
      rtfTweetText.Text = sDefaultTweet
      ' The selection spans everything between head and tail, including added spaces. For "News:
      ' Storm #wx" (15 chars, head 5, tail 3) it starts at 5 with length 7, covering " Storm ".
      rtfTweetText.SelectionStart = msTweetHead.Length
      rtfTweetText.SelectionLength = rtfTweetText.Text.Length - msTweetHead.Length - msTweetTail.Length
      mbKeepBodySelection = True

      ShowCharCount()

      mTwitter = New CTwitter
      'Shows our Twitter login and authorisation, not
      '  an issue if the default browser isn't set.
      tmrAuthorise.Enabled = True

   End Sub

   Private Sub ShowCharCount()
      ' Counts characters as String.Length. At 275 chars the label shows "(5 characters
      ' remaining.)", at 280 "(No characters remaining.)", and at 281 "(1 character
      ' overflowing.)".
      If Me.rtfTweetText.Text.Length < C_TWEET_LIMIT Then
         Dim iCharsUnderLimit As Integer = C_TWEET_LIMIT - Me.rtfTweetText.Text.Length
         Me.lblCharCount.Text = "(" & IIf(iCharsUnderLimit = 1, "1 character", iCharsUnderLimit & " characters") & " remaining.)"
      ElseIf Me.rtfTweetText.Text.Length = C_TWEET_LIMIT Then
         Me.lblCharCount.Text = "(No characters remaining.)"
      ElseIf Me.rtfTweetText.Text.Length > C_TWEET_LIMIT Then
         Dim iOvershoot As Integer = Me.rtfTweetText.Text.Length - C_TWEET_LIMIT
         Me.lblCharCount.Text = "(" & IIf(iOvershoot = 1, "1 character", iOvershoot & " characters") & " overflowing.)"
      End If
   End Sub

   Private Sub tmrAuthorise_Tick(sender As Object, e As EventArgs) Handles tmrAuthorise.Tick
      ___BRDebug.EnterMethod()
      ' The timer is disabled first so authorisation runs only once per form load.
      tmrAuthorise.Enabled = False
      lblAuth.Text = "Authenticating..."
      Dim bResult As Boolean = Authorise()
      If bResult Then
         lblAuth.Text = "Authenticated."
         btnTweet.Enabled = True
         ' Calls the click handler directly, so an automatic send gets the same length and empty
         ' checks and message boxes as a manual click.
         If mbAutoSend Then btnTweet_Click(btnTweet, EventArgs.Empty)
      Else
         lblAuth.Text = "Authentication failure."
         ' Keeps posting impossible until authorisation has succeeded.
         btnTweet.Enabled = False
      End If
      ___BRDebug.ExitMethod()
   End Sub

   Private Sub mnuRTFCut_Click(sender As Object, e As EventArgs) Handles mnuRTFCut.Click
      rtfTweetText.Cut()
   End Sub

   Private Sub mnuRTFCopy_Click(sender As Object, e As EventArgs) Handles mnuRTFCopy.Click
      rtfTweetText.Copy()
   End Sub

   Private Sub mnuRTFPaste_Click(sender As Object, e As EventArgs) Handles mnuRTFPaste.Click
      rtfTweetText.Paste()
   End Sub

   Private Sub btnTweet_Click(sender As Object, e As EventArgs) Handles btnTweet.Click

      ' Text over 280 characters, or text that is only whitespace, is rejected and focus returns
      ' to the editor so the user can fix it.
      If rtfTweetText.TextLength > C_TWEET_LIMIT Then
         MsgBox("The Tweet text exceeds the Twitter text limit of " & C_TWEET_LIMIT & " characters.  Please edit the text to allow this Tweet to be sent.", MsgBoxStyle.Exclamation)
         rtfTweetText.Focus()
         Return
      ElseIf rtfTweetText.Text.Trim.Length = 0 Then
         MsgBox("You have not entered any text to send.  Please add some text to allow this Tweet to be sent.", MsgBoxStyle.Exclamation)
         rtfTweetText.Focus()
         Return
      End If

      Dim result As Boolean = mTwitter.PostTweet(rtfTweetText.Text)
      ' On failure the CTwitter object's LastError text is shown to the user.
      If Not result Then
         MsgBox("Error posting Tweet: " & mTwitter.LastError, MsgBoxStyle.Exclamation)
      Else
         MsgBox("The Tweet was successfully posted.", MsgBoxStyle.Information)
      End If

   End Sub

   Private Function Authorise() As Boolean
      Return mTwitter.Authorise(False)
   End Function

End Class
