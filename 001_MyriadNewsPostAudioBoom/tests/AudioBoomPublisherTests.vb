Imports System.IO
Imports Microsoft.Win32
Imports MyriadNewsPostAudioBoom

Public Class AudioBoomPublisherTests

    ''' <summary>
    ''' Builds the command line for one story. More is appended after the default switches, so a
    ''' test can add a switch or give one of them again with another value.
    ''' </summary>
    Private Shared Function StoryArgs(Story As Integer, ParamArray More() As String) As String()
        Return {"/PROFILE=" & C_PROFILE, "/DATABASE=News", "/STORYID=" & Story, "/AUDIO=" & Path.Combine(Data, "clip.wav")}.Concat(More).ToArray
    End Function

    ''' <summary>Starts the program as its Main does; a sign-in gets the stand-in's PIN.</summary>
    Private Shared Function Start(Args() As String, ParamArray Steps() As Func(Of Boolean)) As ProgramRun
        ' By default, each sign-in dialog is answered with Audioboom.LastPIN, read when the dialog
        ' opens.
        Dim Run As New ProgramRun With {.PIN = Function() Audioboom.LastPIN}
        Return Start(Run, Args, Steps)
    End Function

    Private Shared Function Start(Run As ProgramRun, Args() As String, ParamArray Steps() As Func(Of Boolean)) As ProgramRun
        ' Runs Main on ProgramRun's shared UI thread and returns only when the program has ended.
        ' It throws if Main threw or the steps passed their 60-second deadline.
        Run.Run(Sub() MyriadNewsPostAudioBoom.My.MyApplication.Main(Args), Steps)
        Return Run
    End Function

    ''' <summary>
    ''' This step never succeeds, so the run ends only when the program closes by itself, for
    ''' example after an error message box is answered, or at the deadline.
    ''' </summary>
    Private Shared ReadOnly UntilItEnds As Func(Of Boolean) = Function() False

    Private Shared Function MainForm() As frmMain
        ' Only a visible frmMain counts. Nothing is returned while the main form is not yet shown.
        Return Application.OpenForms.OfType(Of frmMain).FirstOrDefault(Function(f) f.Visible)
    End Function

    ''' <summary>A step that waits until the categories have loaded, then does Work.</summary>
    Private Shared Function AtReady(Work As Action(Of frmMain)) As Func(Of Boolean)
        Return Function()
                   ' An enabled Publish button is taken as the sign that the categories have
                   ' loaded. Returning False makes PlaySteps try again on its next 100 ms tick.
                   If MainForm() Is Nothing OrElse Not MainForm.btnPublish.Enabled Then Return False
                   Work(MainForm)
                   Return True
               End Function
    End Function

    Private Shared Sub SetTokens(Token As String, Secret As String)
        ' These are the values the program reads at start. Empty strings make the next start go
        ' through the sign-in dialog, as the sign-in test shows.
        Registry.SetValue(frmMain.C_REGROOT, "AccessToken", Token)
        Registry.SetValue(frmMain.C_REGROOT, "AccessTokenSecret", Secret)
    End Sub

    Private Shared Function StoredToken() As String
        ' The "" default applies when the value is missing, so an absent token and an emptied one
        ' compare the same.
        Return CStr(Registry.GetValue(frmMain.C_REGROOT, "AccessToken", ""))
    End Function

    <Fact>
    Public Sub ProfileWithoutRegistryKeySaysParametersAreMissingAndExits()
        SetTokens("", "")
        ' LastPIN is read before the run and compared after it. An unchanged value shows that the
        ' run stopped before any sign-in.
        Dim PIN As String = Audioboom.LastPIN
        Dim Run As ProgramRun = Start(StoryArgs(1001, "/PROFILE=Nobody"), UntilItEnds)
        Assert.Equal("There was an error initialising this application: command line parameters are missing.", Run.Messages.Single)
        ' Load stops there: no sign-in is started.
        Assert.Equal(PIN, Audioboom.LastPIN)
    End Sub

    <Fact>
    Public Sub StoryTitlePictureAndCategoriesAreShown()
        Dim Title As String = "", Thumb, Box As Size, Unsupported As Boolean, Category As String = "", CategoryID As Object = Nothing
        Start(StoryArgs(1001), AtReady(Sub(f)
                                           Title = f.txtTitle.Text
                                           Thumb = f.picImage.Image.Size
                                           Box = f.picImage.Size
                                           Unsupported = f.lblUnsupported.Visible
                                           Category = f.comboCategory.Text
                                           CategoryID = f.comboCategory.SelectedValue
                                       End Sub))
        Assert.Equal("Flood warning for the river valley", Title)
        ' The picture is compared with its box, so the image must be scaled to exactly the
        ' PictureBox's size.
        Assert.Equal(Box, Thumb)
        Assert.False(Unsupported)
        Assert.Equal("News", Category)
        ' SelectedValue gives the chosen item's Value, the category id as a string, not its title.
        Assert.Equal("4", CategoryID)
    End Sub

    <Fact>
    Public Sub BlankTitleBecomesUntitled()
        Dim Title As String = ""
        ' Story 1004 has a blank title in the test data, so the form falls back to the
        ' placeholder.
        Start(StoryArgs(1004), AtReady(Sub(f) Title = f.txtTitle.Text))
        Assert.Equal("<Untitled>", Title)
    End Sub

    <Fact>
    Public Sub UnknownDatabaseSaysSoAndExits()
        Dim Run As ProgramRun = Start(StoryArgs(1001, "/DATABASE=Archive"), UntilItEnds)
        ' Only the first message is checked. Other boxes may follow before the program exits.
        Assert.Equal("There was an error reading the Story information from the database.", Run.Messages(0))
    End Sub

    <Fact>
    Public Sub StoryWithoutPictureSaysImageNotFound()
        Dim Text As String = "", Shown As Boolean
        Start(StoryArgs(1003), AtReady(Sub(f)
                                           Text = f.lblUnsupported.Text
                                           Shown = f.lblUnsupported.Visible AndAlso f.picExclamation.Visible
                                       End Sub))
        ' Story 1003 has no picture, so the warning label and icon are shown instead of an image.
        Assert.Equal("Image file not found.", Text)
        Assert.True(Shown)
    End Sub

    <Fact>
    Public Sub SignInWithThePinStoresTheTokensForTheNextStart()
        SetTokens("", "")
        ' The first start signs in once and saves the tokens. The second start must reuse them and
        ' open no dialog.
        Assert.Equal(1, Start(StoryArgs(1001), AtReady(Sub(f)
                                                          End Sub)).SignInDialogs)
        Assert.NotEqual("", StoredToken)
        Assert.Equal(0, Start(StoryArgs(1001), AtReady(Sub(f)
                                                          End Sub)).SignInDialogs)
    End Sub

    <Fact>
    Public Sub CancelledOrRefusedSignInStoresNothing()
        SetTokens("", "")
        ' A PIN of Nothing makes ProgramRun press Cancel. The second run types "0", which the
        ' service refuses. Neither run may save a token.
        Dim Run As New ProgramRun With {.PIN = Function() Nothing}
        Assert.Equal(1, Start(Run, StoryArgs(1001), AtReady(Sub(f)
                                                               End Sub)).SignInDialogs)
        Assert.Equal("", StoredToken)
        Run = Start(New ProgramRun With {.PIN = Function() "0"}, StoryArgs(1001), AtReady(Sub(f)
                                                                                          End Sub))
        Assert.Equal("Authorisation failed.", Run.Messages.Single)
        Assert.Equal("", StoredToken)
    End Sub

    <Fact>
    Public Sub CategoryFailureShowsTheErrorAndCloses()
        Dim Args() As String = StoryArgs(1001)
        SetTokens("token", "secret")
        ' Nothing listens on port 1 of the loopback address, so the category request fails. COAuth
        ' reads ServiceURL when it is built, and Finally puts back the address the other tests
        ' use.
        Registry.SetValue(frmMain.C_REGROOT, "ServiceURL", "http://127.0.0.1:1")
        Try
            Dim Run As ProgramRun = Start(Args, UntilItEnds)
            Assert.EndsWith("The application will now close.", Run.Messages.Single)
            Finally
            Registry.SetValue(frmMain.C_REGROOT, "ServiceURL", "http://127.0.0.1:28080")
        End Try
    End Sub

    <Fact>
    Public Sub TagsSplitOnCommasOutsideQuotesAndRemoveSelectsTheNeighbour()
        Dim Added, AfterRemove As String(), Selected As New List(Of Integer)
        Start(StoryArgs(1001), AtReady(
            Sub(f)
                ' The quoted part keeps its comma, so this line gives three tags: a, "b, c" and d.
                ' "e" is then added with Enter. OnKeyDown is protected, so it is called through
                ' reflection.
                f.txtTag.Text = "a,""b, c"",d"
                f.btnAddTag.PerformClick()
                f.txtTag.Text = "e"
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.txtTag, {New KeyEventArgs(Keys.Enter)})
                Added = f.lstTags.Items.Cast(Of String).ToArray
                ' Trace: the list is e, d, "b, c", a. Removing index 1 (d) leaves the selection on
                ' index 1 ("b, c"). Removing index 2 (a, now the last item) moves the selection
                ' back to index 1. This gives {1, 1}.
                f.lstTags.SelectedIndex = 1
                f.btnRemoveTag.PerformClick()
                Selected.Add(f.lstTags.SelectedIndex)
                f.lstTags.SelectedIndex = 2
                f.btnRemoveTag.PerformClick()
                Selected.Add(f.lstTags.SelectedIndex)
                AfterRemove = f.lstTags.Items.Cast(Of String).ToArray
            End Sub))
        ' Each new tag goes to the top of the list, which is why the order is the reverse of
        ' entry.
        Assert.Equal({"e", "d", "b, c", "a"}, Added)
        Assert.Equal({"e", "b, c"}, AfterRemove)
        Assert.Equal({1, 1}, Selected)
    End Sub

    <Fact>
    Public Sub PublishPostsTheBoomWithItsFieldsAudioAndImage()
        SetTokens("", "")
        Dim Before As Integer = Audioboom.Clips.Count
        Dim Run As ProgramRun = Start(StoryArgs(1001), AtReady(Sub(f)
                                                                  ' The tags are entered as "rain, wind" then flood.
                                                                  ' They are posted top first, and the tag with a
                                                                  ' comma is quoted again.
                                                                  f.txtTag.Text = """rain, wind"",flood"
                                                                  f.btnAddTag.PerformClick()
                                                                  f.btnPublish.PerformClick()
                                                              End Sub))
        Assert.Equal("The file has been published.", Run.Messages.Single)
        Dim Clip = Audioboom.Clips(Before)
        Assert.Equal("Flood warning for the river valley", Clip.Fields("audio_clip[title]"))
        Assert.Equal("4", Clip.Fields("audio_clip[category_id]"))
        Assert.Equal("flood,""rain, wind""", Clip.Fields("audio_clip[tags]"))
        Assert.Equal("false", Clip.Fields("audio_clip[public_location]"))
        ' recorded_at must be sent as yyyy-MM-dd HH:mm:ss with a trailing Z.
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\dZ$", Clip.Fields("audio_clip[recorded_at]"))
        ' The uploaded parts must match the files byte for byte, so the multipart body must not
        ' re-encode the audio or the image.
        Assert.Equal(File.ReadAllBytes(Path.Combine(Data, "clip.wav")), Clip.Files("audio_clip[uploaded_data]").Value)
        Assert.Equal(File.ReadAllBytes(Path.Combine(Data, "News", "StoryFiles", "1001-flood.jpg")), Clip.Files("audio_clip[image]").Value)
    End Sub

    <Fact>
    Public Sub PublishErrorShowsLastError()
        ' The audio file does not exist, so reading it inside PostBoom throws. The exception's
        ' message, which names the path, becomes LastError and is shown.
        Dim Run As ProgramRun = Start(StoryArgs(1001, "/AUDIO=" & Path.Combine(Data, "missing.wav")), AtReady(Sub(f) f.btnPublish.PerformClick()))
        Assert.StartsWith("An error occurred while posting to Audioboom:", Run.Messages.Single)
        Assert.Contains("missing.wav", Run.Messages.Single)
    End Sub

    <Fact>
    Public Sub RefusedTokenOffersToReauthorise()
        ' Stale tokens make the service refuse the upload. Answering Yes must lead to exactly one
        ' sign-in and replace the stored token.
        SetTokens("stale", "stale")
        Dim Run As New ProgramRun With {.PIN = Function() Audioboom.LastPIN, .MessageAnswer = DialogResult.Yes}
        Start(Run, StoryArgs(1001), AtReady(Sub(f) f.btnPublish.PerformClick()))
        Assert.Contains("The access token is not valid.", Run.Messages.Single)
        Assert.EndsWith("Do you want to attempt to re-authorise?", Run.Messages.Single)
        Assert.Equal(1, Run.SignInDialogs)
        Assert.NotEqual("stale", StoredToken)
    End Sub

    <Fact>
    Public Sub DebugSwitchWritesTheIndentedLog()
        Dim Folder As String = Path.Combine(Output, "DebugFiles")
        ' The folder is removed first so that Single finds only this run's log file.
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Start(StoryArgs(1001, "/DEBUG"), AtReady(Sub(f)
                                                   End Sub))
        Dim Lines() As String = File.ReadAllLines(Directory.GetFiles(Folder).Single)
        ' Each line starts with the time to the millisecond and three numeric columns, then the
        ' text. The first line records the command line.
        Assert.Matches("^\d\d:\d\d:\d\d\.\d{3} +\d+ +\d+ +\d+ App started : /PROFILE=Test ", Lines(0))
        Assert.Contains(Lines, Function(l) l.EndsWith(" Start SetCategories"))
        ' This match needs extra leading spaces, so at least one "Start SetCategories" line must
        ' be written at a deeper indent.
        Assert.Contains(Lines, Function(l) l.EndsWith("     Start SetCategories"))
    End Sub

    <Fact>
    Public Sub LoadingFormShowsUntilTheMainFormAndBrowserEmulationIsSetForTheRun()
        SetTokens("", "")
        ' The emulation value is named after the running executable, so it is looked up by that
        ' file name.
        Dim ValueName As String = Path.GetFileName(Process.GetCurrentProcess.MainModule.FileName)
        Dim Emulation As String = "HKEY_CURRENT_USER\Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION"
        Dim LoadingAtSignIn, LoadingAtReady As Boolean, EmulationDuringRun As Object = Nothing
        Dim Run As New ProgramRun With {.PIN = Function()
                                                   ' The PIN callback runs while the sign-in dialog is
                                                   ' open, so these readings show the state at sign-in
                                                   ' time.
                                                   LoadingAtSignIn = Application.OpenForms.OfType(Of frmLoading).Any
                                                   EmulationDuringRun = Registry.GetValue(Emulation, ValueName, Nothing)
                                                   Return Audioboom.LastPIN
                                               End Function}
        Start(Run, StoryArgs(1001), AtReady(Sub(f) LoadingAtReady = Application.OpenForms.OfType(Of frmLoading).Any))
        Assert.True(LoadingAtSignIn)
        Assert.False(LoadingAtReady)
        ' The value must exist with this number during the run and be removed again once the
        ' program has ended.
        Assert.Equal(9999, EmulationDuringRun)
        Assert.Null(Registry.GetValue(Emulation, ValueName, Nothing))
    End Sub

    <Fact>
    Public Sub OAuthSignatureMatchesThePublishedExample()
        ' The registry key does not exist, so the constructor falls back to defaults. The secrets
        ' are set afterwards.
        Dim OAuth As New COAuth("HKEY_CURRENT_USER\Software\NoSuchKey", "") With {
            .ConsumerSecret = "kAzPIfP79Ty20p7aeg5IA8N2EOpkZ0VliBBeS8T7aCc", .TokenSecret = "LsukesMgRwP8rfpOu3erTl4C94tRXMEQjU6YOh0gV"}
        Dim OAuthParams As New Dictionary(Of String, String) From {
            {"oauth_consumer_key", "xvz1evFS4wEEPTGEFPHBog"}, {"oauth_nonce", "kYjzVBB8Y0ZFabxSWbWovY3uYSQ2pTgmZeNu2VS4cg"},
            {"oauth_signature_method", "HMAC-SHA1"}, {"oauth_timestamp", "1318622958"},
            {"oauth_token", "379629081-TrCcUDmFiGpMDrEGElAFRpVFFO2IwXVlP3tqZFKd"}, {"oauth_version", "1.0"}}
        Dim Params As New Dictionary(Of String, String) From {{"status", "Hello Ladies + Gentlemen, a signed OAuth request!"}}
        ' "post" is lowercase because Sign upper-cases the method. The URL's query string is
        ' folded into the sorted parameters and dropped from the base URL.
        Assert.Equal("hCtSmYh+iHYCEqBWrE7C7hYmtUk=", OAuth.Sign("post", "https://api.twitter.com/1.1/statuses/update.json?include_entities=true", OAuthParams, Params))
    End Sub

    <Fact>
    Public Sub BoomQuotesCommaTagsDropsBlankOnesAndKeepsTheLastGoodRecordedAt()
        Dim Boom As New CAudioboom
        ' "b,c" gets quoted because of its comma, the blank tag is dropped, and double quotes
        ' inside a tag become single quotes.
        For Each Tag As String In {"a", "b,c", "  ", "say ""hi"""}
            Boom.AddTag(Tag)
        Next
        Boom.RecordedAt = "2026-12-16 14:05:09"
        ' The invalid date is ignored, so the earlier value stays, with a Z added.
        Boom.RecordedAt = "not a date"
        Assert.Equal("a,""b,c"",say 'hi'", Boom.Tags)
        Assert.Equal("2026-12-16 14:05:09Z", Boom.RecordedAt)
    End Sub

End Class
