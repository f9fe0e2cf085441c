' Lets a user publish a story's audio file to Audioboom, filling the title and image from a SQL
' Server news database. Load runs in a fixed order, and each step needs the fields the one before
' it set: CheckCommandLine reads the switches and the profile registry key, then the network is
' checked, then ReadStory runs, then Initialise creates the publisher. A timer then fetches
' categories asynchronously, and SetCategories enables publishing. Authorisation runs through
' publisher events: RequestTokenComplete calls Authorise, RequestUserAuthorisation shows a browser
' for a PIN, and AccessTokenComplete stores the tokens under C_REGROOT.
Imports System.Data.SqlClient
Imports PrinoVikTextBase
Imports Microsoft.Win32


Public Class frmMain

    ''' <summary>
    ''' Registry location of the saved access token and secret. Initialise reads them here and
    ''' mOAuth_AccessTokenComplete writes them, so later runs skip authorisation.
    ''' </summary>
    Friend Const C_REGROOT As String = "HKEY_CURRENT_USER\Software\PrinoVik\Myriad News v4\Capture\Audioboo"

    ''' <summary>
    ''' These fields are filled by CheckCommandLine from the command-line switches, and the database
    ''' queries and the publish step read them afterwards.
    ''' </summary>
    Private mstrProfile As String = ""
    Private mstrDatabase As String = ""
    ''' <summary>
    ''' Zero means no valid /STORYID= was given, and CheckCommandLine treats that as a missing
    ''' parameter.
    ''' </summary>
    Private mStoryID As Integer = 0
    Private mstrAudioFile As String = ""
    ''' <summary>
    ''' Built only through the ConnectionString setter and used after an "Initial Catalog=" part
    ''' naming mstrDatabase.
    ''' </summary>
    Private mstrConnection As String = ""
    Private mstrAudioWall As String = ""
    Private mstrTitle As String = ""

    ''' <summary>
    ''' Set by GetImagePath. It may hold only the StoryFiles folder when the story has no image
    ''' attachment.
    ''' </summary>
    Private mstrImagePath As String = ""

    ''' <summary>
    ''' Splash form shown during Load. It is closed in frmMain_Shown, or earlier when the
    ''' authorisation browser returns.
    ''' </summary>
    Private mfrmLoading As frmLoading

    ''' <summary>
    ''' Declared WithEvents so the mOAuth_ handlers below bind through Handles. It is created in
    ''' Initialise, before any event can fire.
    ''' </summary>
    Private WithEvents mAudioBoom As CAudioboomPublisher

    Public Sub New()

        InitializeComponent()

        ' The timer handler is attached here rather than with Handles. Load enables the timer only
        ' after every startup check has passed.
        AddHandler tmrGetCategories.Tick, AddressOf tmrGetCategories_Tick

    End Sub

    ''' <summary>
    ''' Builds a CAudioboom from the form and the command-line fields and posts it synchronously on
    ''' the UI thread, with all inputs disabled meanwhile. On a 401 the user may restart
    ''' authorisation. The inputs are re-enabled whatever the outcome.
    ''' </summary>
    Private Sub btnPublish_Click(sender As System.Object, e As System.EventArgs) Handles btnPublish.Click
        Dim newBoo As New CAudioboom

        newBoo.Title = txtTitle.Text
        newBoo.AudioFile = mstrAudioFile
        newBoo.HasPublicLocation = False
        ' SelectedValue is the Value member of the cComboItem bound in SetCategories.
        newBoo.CategoryID = comboCategory.SelectedValue
        newBoo.RecordedAt = Now
        newBoo.ImagePath = mstrImagePath
        ' Tags are passed in list order, and the list is newest first because AddTag inserts at
        ' the top.
        For t As Integer = 0 To (lstTags.Items.Count - 1)
            newBoo.AddTag(lstTags.Items(t))
        Next

        btnAddTag.Enabled = False
        btnRemoveTag.Enabled = False
        btnPublish.Enabled = False
        txtTitle.Enabled = False
        comboCategory.Enabled = False

        lblStatus.Text = "Publishing..."
        lblStatus.Visible = True
        ' Refresh paints the status label before PostBoom blocks the UI thread.
        Me.Refresh()

        If mAudioBoom.PostBoom(newBoo) = False Then
            If mAudioBoom.LastHTTPCode = 401 Then
                If MsgBox("An error occurred while posting to Audioboom:" & vbLf & vbLf & mAudioBoom.LastError & vbLf & vbLf & "Do you want to attempt to re-authorise?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical) = MsgBoxResult.Yes Then
                    lblStatus.Text = "Authorising..."
                    ' This only starts the token flow; the events finish it. The post is not
                    ' retried, so the user must press Publish again.
                    mAudioBoom.GetRequestToken()
                End If
            Else
                lblStatus.Visible = False
                Me.Refresh()
                MsgBox("An error occurred while posting to Audioboom:" & vbLf & vbLf & mAudioBoom.LastError, MsgBoxStyle.Exclamation)
            End If
        Else
            lblStatus.Visible = False
            Me.Refresh()
            MsgBox("The file has been published.", MsgBoxStyle.Information)
        End If

        btnAddTag.Enabled = True
        btnRemoveTag.Enabled = True
        btnPublish.Enabled = True
        txtTitle.Enabled = True
        comboCategory.Enabled = True
    End Sub

    ''' <summary>
    ''' Each failed step shows a message and calls Application.Exit. Exit Sub is still needed so the
    ''' later steps do not run on missing data.
    ''' </summary>
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        mfrmLoading = New frmLoading
        mfrmLoading.Show(Me)
        mfrmLoading.Update()

        lblAudioFile.Text = ""

        ' This must come first, because ReadStory and Initialise depend on the database, story ID
        ' and connection that it sets.
        If CheckCommandLine() = False Then
            MsgBox("There was an error initialising this application: command line parameters are missing.", MsgBoxStyle.Exclamation)
            Application.Exit()
            Exit Sub
        End If

        If My.Computer.Network.IsAvailable = False Then
            MsgBox("A network connection is not available, so this application cannot run.", MsgBoxStyle.Exclamation)
            Application.Exit()
            Exit Sub
        End If

        ' Runs before Initialise, so a bad story reference exits before any authorisation starts.
        If ReadStory() = False Then
            MsgBox("There was an error reading the Story information from the database.", MsgBoxStyle.Exclamation)
            Application.Exit()
            Exit Sub
        End If

        If Initialise() = False Then
            Application.Exit()
            Exit Sub
        End If

        ' Starting a timer instead of loading categories here lets Load return so the form can
        ' show first.
        tmrGetCategories.Enabled = True

    End Sub

    ''' <summary>
    ''' Reads the story's title by its reference into mstrTitle and txtTitle. Any exception, such as
    ''' a failed connection, returns False and Load exits.
    ''' </summary>
    Private Function ReadStory() As Boolean

        Dim cConn As SqlConnection
        Dim cComm As SqlCommand
        Dim cRead As SqlDataReader
        Dim strConn As String
        Dim strSQL As String

        mstrTitle = ""
        strConn = "Initial Catalog=" & mstrDatabase & ";" & mstrConnection

        Try

            cConn = New SqlConnection(strConn)
            Using cConn

                cConn.Open()
                ' mStoryID is an Integer, so only a number is concatenated into the query.
                strSQL = "SELECT [title] FROM [stories] WHERE [reference]=" & mStoryID
                cComm = New SqlCommand(strSQL, cConn)
                cRead = cComm.ExecuteReader()
                ' Only the first matching row is read. If no row matches, the title stays empty
                ' and the form shows "<Untitled>".
                If cRead.Read Then
                    ' Concatenating with "" turns a null column into an empty string, so the Trim
                    ' check below cannot fail on it.
                    mstrTitle = cRead.Item("title") & ""
                End If
                cRead.Close()

            End Using

            If mstrTitle.Trim.Length > 0 Then
                txtTitle.Text = mstrTitle
            Else
                txtTitle.Text = "<Untitled>"
            End If

            Return True

        Catch ex1 As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' CheckCommandLine sets this once from the profile's SQLServerConnection value. The getter
    ''' returns the filtered text the setter built up.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return mstrConnection
        End Get
        Set(value As String)
            ' Provider and DataTypeCompatibility parts are dropped and the rest kept, because
            ' SqlConnection rejects the Provider keyword. Example: "Provider=SQLOLEDB;Data
            ' Source=srv;Integrated Security=SSPI" gives "Data Source=srv;Integrated
            ' Security=SSPI;". Blank parts are dropped, so a missing value leaves it empty. Parts are
            ' appended to the current value, so each set adds to it rather than replacing it.
            Dim strBits() As String
            Dim strBit As String

            strBits = Split(value, ";")
            For Each strBit In strBits

                If strBit.ToLower.StartsWith("datatypecompatibility=") Then
                    Continue For
                ElseIf strBit.ToLower.StartsWith("provider=") Then
                    Continue For
                ElseIf strBit.Trim.Length > 0 Then
                    mstrConnection = mstrConnection & strBit & ";"
                End If

            Next
        End Set
    End Property

    ''' <summary>
    ''' Creates the publisher and loads the saved tokens. If either token is missing, it starts
    ''' authorisation, whose result arrives later through events. It currently always returns True.
    ''' </summary>
    Private Function Initialise() As Boolean

        Const C_APP As String = "Initialise"

        PSDebug.Append("Start " & C_APP, DebugMode.Normal, DebugIndent.Indent)

        mAudioBoom = New CAudioboomPublisher

        ' Registry.GetValue returns Nothing when the key itself is missing, and in VB Nothing
        ' compares equal to "" below, so that case also starts authorisation.
        mAudioBoom.msAccessToken = Registry.GetValue(C_REGROOT, "AccessToken", "")
        mAudioBoom.msAccessTokenSecret = Registry.GetValue(C_REGROOT, "AccessTokenSecret", "")

        If mAudioBoom.msAccessToken = "" Or mAudioBoom.msAccessTokenSecret = "" Then
            mAudioBoom.GetRequestToken()
        End If

        PSDebug.Append("Finish " & C_APP, DebugMode.Normal, DebugIndent.Outdent)

        Return True

    End Function

    ''' <summary>
    ''' Recognises /DEBUG, /PROFILE=, /DATABASE=, /STORYID= and /AUDIO=, matching case-insensitively
    ''' and taking the text after the first "=". If a switch repeats, the last one wins. A
    ''' non-numeric story ID leaves mStoryID at 0, so the check fails. For example, "/storyid=42"
    ''' gives 42.
    ''' </summary>
    Private Function CheckCommandLine() As Boolean

        ' Checks the command line used to launch this app

        Dim bDebug As Boolean
        Dim regKey As RegistryKey
        Dim strCommandLine As String
        Dim strArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
        Dim strKey As String
        Dim x As Integer
        Dim imgThumb As Image
        Dim bmpImage As Bitmap

        strCommandLine = ""
        bDebug = False

        For x = 0 To strArgs.Count - 1
            strCommandLine &= strArgs(x) & " "
            If strArgs(x).ToUpper = "/DEBUG" Then
                bDebug = True
            ElseIf strArgs(x).ToUpper.StartsWith("/PROFILE=") Then
                mstrProfile = strArgs(x).Substring(strArgs(x).IndexOf("=") + 1)
            ElseIf strArgs(x).ToUpper.StartsWith("/DATABASE=") Then
                mstrDatabase = strArgs(x).Substring(strArgs(x).IndexOf("=") + 1)
            ElseIf strArgs(x).ToUpper.StartsWith("/STORYID=") Then
                Integer.TryParse(strArgs(x).Substring(strArgs(x).IndexOf("=") + 1), mStoryID)
            ElseIf strArgs(x).ToUpper.StartsWith("/AUDIO=") Then
                ' Quote marks are stripped so that a quoted path containing spaces becomes a plain
                ' path.
                mstrAudioFile = strArgs(x).Substring(strArgs(x).IndexOf("=") + 1).Replace("""", "")
            End If
        Next

        ' Debugging is set up after the loop, so /DEBUG takes effect wherever it appears among the
        ' arguments.
        PSDebug.InitDebug("", bDebug)
        PSDebug.Append("App started : " & strCommandLine, DebugMode.Normal, DebugIndent.None)

        txtCommandLine.Text = strCommandLine
        txtCommandLine.Visible = False

        If mstrProfile = "" Or mstrDatabase = "" Or mStoryID = 0 Or mstrAudioFile = "" Then
            PSDebug.Append("CheckCommandLine - invalid command line.", DebugMode.Normal, DebugIndent.None)
            Return False
        End If

        ' The profile's FileLocations key under HKLM supplies the SQL connection and the Data
        ' folder.
        strKey = "SOFTWARE\PrinoVik\Myriad v3\Profiles\" & mstrProfile & "\FileLocations"
        regKey = Registry.LocalMachine.OpenSubKey(strKey)
        If regKey Is Nothing Then
            PSDebug.Append("CheckCommandLine - " & strKey & " could not be opened.", DebugMode.Normal, DebugIndent.None)
            Return False
        End If

        ' Name gives the file name without its folder, so "C:\a\clip.mp3" shows as "clip.mp3".
        lblAudioFile.Text = My.Computer.FileSystem.GetFileInfo(mstrAudioFile).Name
        lblAudioFile.Refresh()

        ConnectionString = CStr(regKey.GetValue("SQLServerConnection"))
        If mstrConnection = "" Then
            PSDebug.Append("CheckCommandLine - no SQL Server Connection", DebugMode.Normal, DebugIndent.None)
            Return False
        End If

        ' The regKey is still needed until here for the Data value, and it is closed just after.
        mstrImagePath = GetImagePath(CStr(regKey.GetValue("Data")))
        PSDebug.Append("Image path : " & mstrImagePath, DebugMode.Normal, DebugIndent.None)
        regKey.Close()

        ' Image problems only show a warning and never fail startup. A path that is only the
        ' folder, because no attachment was found, is not a file and gives "Image file not
        ' found.".
        If My.Computer.FileSystem.FileExists(mstrImagePath) Then
            If mstrImagePath.ToLower.EndsWith(".jpeg") Or mstrImagePath.ToLower.EndsWith(".jpg") Or mstrImagePath.ToLower.EndsWith(".png") Then
                bmpImage = New Bitmap(mstrImagePath)
                ' The thumbnail is scaled to exactly the picture box size, so the image's aspect
                ' ratio is not kept.
                imgThumb = bmpImage.GetThumbnailImage(picImage.Width, picImage.Height, New Image.GetThumbnailImageAbort(AddressOf ImageAbort), IntPtr.Zero)
                ' The thumbnail is a copy, so the source bitmap and its hold on the file are released.
                bmpImage.Dispose()
                picImage.Image = imgThumb
            Else
                lblUnsupported.Visible = True
                picExclamation.Visible = True
                Me.Refresh()
            End If
        Else
            lblUnsupported.Visible = True
            lblUnsupported.Text = "Image file not found."
            picExclamation.Visible = True
            Me.Refresh()
        End If

        PSDebug.Append("CheckCommandLine OK", DebugMode.Normal, DebugIndent.None)

        Return True

    End Function

    ''' <summary>
    ''' Builds "&lt;Data&gt;\News\StoryFiles\&lt;storyID&gt;-&lt;ImageFilename&gt;" from the
    ''' attachment with the lowest Position whose name ends in .jpg, .jpeg or .png. For example,
    ''' Data "D:\M", story 42 and "pic.jpg" give "D:\M\News\StoryFiles\42-pic.jpg". An empty Data
    ''' value or a query error returns "".
    ''' </summary>
    Private Function GetImagePath(ByVal strDataLocation As String) As String

        Dim seComm As System.Data.SqlClient.SqlCommand
        Dim seRead As System.Data.SqlClient.SqlDataReader

        Dim strConn As String
        Dim strSQL As String

        'Build the full path
        If String.IsNullOrEmpty(strDataLocation) Then Return ""

        If Not strDataLocation.EndsWith(IO.Path.DirectorySeparatorChar) Then _
          strDataLocation &= IO.Path.DirectorySeparatorChar
        ' The separators are swapped for the platform's own, so the folder part joins correctly.
        strDataLocation &= "News\StoryFiles\".Replace("\"c, IO.Path.DirectorySeparatorChar)

        Try

            strConn = "Initial Catalog=" & mstrDatabase & ";" & mstrConnection

            Using snrConn As New System.Data.SqlClient.SqlConnection(strConn)

                snrConn.Open()
                strSQL = "SELECT TOP 1 [ImageFilename] FROM [StoryAttachments] WHERE StoryReference = " & mStoryID & " AND (ImageFilename like '%.jpg' or ImageFilename like '%.jpeg' or ImageFilename like '%.png')  ORDER BY Position"
                seComm = New SqlCommand(strSQL, snrConn)
                seRead = seComm.ExecuteReader()
                If seRead.Read Then
                    strDataLocation &= mStoryID & "-" & seRead.Item("ImageFilename")
                End If
                seRead.Close()

            End Using

        Catch ex As Exception
            strDataLocation = ""
        End Try

        Return strDataLocation

    End Function

    Private Delegate Function ImageAbortDelegate() As Boolean
    ''' <summary>
    ''' Given to GetThumbnailImage as its abort callback, and it always returns False.
    ''' </summary>
    Private Function ImageAbort() As Boolean
        ' Used in thumbnail code in the form load
        Return False
    End Function

    ''' <summary>
    ''' The last authorisation step. On success the tokens are saved under C_REGROOT for later runs.
    ''' On failure the stored values are left unchanged.
    ''' </summary>
    Private Sub mOAuth_AccessTokenComplete(ByVal Status As Boolean, ByVal AccessToken As String, ByVal AccessTokenSecret As String) Handles mAudioBoom.AccessTokenComplete

        Const C_APP As String = "mOAuth_AccessTokenComplete"

        PSDebug.Append("Start " & C_APP, DebugMode.Normal, DebugIndent.Indent)

        If Status = False Then
            MsgBox("Authorisation failed.", MsgBoxStyle.Exclamation)
            PSDebug.Append("Finish " & C_APP, DebugMode.Normal, DebugIndent.Outdent)
            Exit Sub
        End If

        Registry.SetValue(C_REGROOT, "AccessToken", AccessToken)
        Registry.SetValue(C_REGROOT, "AccessTokenSecret", AccessTokenSecret)

        lblStatus.Text = "Authorised."

        PSDebug.Append("Finish " & C_APP, DebugMode.Normal, DebugIndent.Outdent)

    End Sub

    ''' <summary>
    ''' The second authorisation step. Authorise is expected to raise RequestUserAuthorisation with
    ''' the URL the user must visit.
    ''' </summary>
    Private Sub mOAuth_RequestTokenComplete(ByVal Status As Boolean) Handles mAudioBoom.RequestTokenComplete

        Const C_APP As String = "mOAuth_RequestTokenComplete"

        PSDebug.Append("Start " & C_APP, DebugMode.Normal, DebugIndent.Indent)

        If Status = False Then
            MsgBox("Authorisation failed.", MsgBoxStyle.Exclamation)
            PSDebug.Append("Finish " & C_APP, DebugMode.Normal, DebugIndent.Outdent)
            Exit Sub
        End If

        mAudioBoom.Authorise()

        PSDebug.Append("Finish " & C_APP, DebugMode.Normal, DebugIndent.Outdent)

    End Sub

    ''' <summary>
    ''' Shows the authorisation URL in a modal browser where the user enters a PIN. Cancelling skips
    ''' GetAccessToken and leaves no new tokens.
    ''' </summary>
    Private Sub mOAuth_RequestUserAuthorisation(ByVal URL As String) Handles mAudioBoom.RequestUserAuthorisation

        Const C_APP As String = "mOAuth_RequestUserAuthorisation"

        PSDebug.Append("Start " & C_APP, DebugMode.Normal, DebugIndent.Indent)

        Dim frmBrowser As New frmBrowser

        frmBrowser.NavigateTo(URL)

        frmBrowser.ShowDialog(Me)

        ' Authorisation can start from Initialise during Load, while the splash form is still open
        ' above the dialog, so it is closed here.
        If mfrmLoading IsNot Nothing Then
            mfrmLoading.Close()
        End If

        If frmBrowser.Cancelled = False Then
            mAudioBoom.GetAccessToken(frmBrowser.txtPIN.Text)
        End If
        frmBrowser.Dispose()

        PSDebug.Append("Finish " & C_APP, DebugMode.Normal, DebugIndent.Outdent)

    End Sub

    ''' <summary>
    ''' Selects the whole title on entry, so typing replaces the text.
    ''' </summary>
    Private Sub txtTitle_Enter(sender As Object, e As System.EventArgs) Handles txtTitle.Enter

        txtTitle.SelectionStart = 0
        txtTitle.SelectionLength = txtTitle.Text.Length

    End Sub

    ''' <summary>
    ''' Callback passed to GetCategories. It forwards to SetCategories, which moves the work onto
    ''' the UI thread when needed.
    ''' </summary>
    Protected Sub GetCategoriesComplete(Success As Boolean, items As List(Of cComboItem))
        SetCategories(Success, items)
    End Sub

    Private Delegate Sub SetCategoriesDelegate(ByRef Success As Boolean, ByRef items As List(Of cComboItem))
    ''' <summary>
    ''' When called off the UI thread, it re-invokes itself through Invoke and does the work there,
    ''' so "Start" is logged twice on that path. The IsDisposed checks cover a result that arrives
    ''' after the form has closed.
    ''' </summary>
    Private Sub SetCategories(ByRef Success As Boolean, ByRef items As List(Of cComboItem))

        Const C_APP As String = "SetCategories"
        Dim lp As Integer

        If Me.IsDisposed = True Then Exit Sub

        PSDebug.Append("Start " & C_APP, DebugMode.Normal, DebugIndent.Indent)

        If Me.InvokeRequired = True Then
            Me.Invoke(New SetCategoriesDelegate(AddressOf SetCategories), New Object() {Success, items})
        Else

            If Success = True Then

                comboCategory.DataSource = items
                comboCategory.DisplayMember = "Name"
                comboCategory.ValueMember = "Value"

                ' Preselects the first category named "NEWS", ignoring case. If none exists, the
                ' combo keeps its default selection.
                For lp = 0 To items.Count - 1
                    If StrComp(items(lp).Name, "NEWS", CompareMethod.Text) = 0 Then
                        comboCategory.SelectedIndex = lp
                        Exit For
                    End If
                Next

                lblStatus.Visible = False
                btnPublish.Enabled = True
                comboCategory.Enabled = True

            Else
                lblStatus.Text = "Error retrieving categories."
                If Me.IsDisposed = False Then
                    ' LastError holds the failure reason, and the application closes because
                    ' publishing needs a category.
                    MsgBox(mAudioBoom.LastError & vbLf & vbLf & "The application will now close.", MsgBoxStyle.Exclamation)
                End If
                Application.Exit()
            End If

        End If

        PSDebug.Append("Finish " & C_APP, DebugMode.Normal, DebugIndent.Outdent)

    End Sub

    Private Sub txtTag_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtTag.KeyDown
        ' Pressing Enter in the tag box splits and adds its text just as the Add button does.
        If e.KeyCode = Keys.Enter Then
            btnAddTag_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Inserts a non-blank tag at the top and selects it. Duplicates are not checked.
    ''' </summary>
    Private Sub AddTag(ByRef str As String)

        Const C_APP As String = "AddTag"

        PSDebug.Append("Start " & C_APP, DebugMode.Normal, DebugIndent.Indent)

        If str.Trim.Length > 0 Then

            lstTags.Items.Insert(0, str)

            txtTag.Text = ""
            lstTags.SelectedIndex = 0
            btnRemoveTag.Enabled = (lstTags.Items.Count <> 0)

        End If

        PSDebug.Append("Finish " & C_APP, DebugMode.Normal, DebugIndent.Outdent)

    End Sub

    Private Sub btnRemoveTag_Click(sender As System.Object, e As System.EventArgs) Handles btnRemoveTag.Click

        Const C_APP As String = "btnRemoveTag_Click"
        Dim x As Integer

        PSDebug.Append("Start " & C_APP, DebugMode.Normal, DebugIndent.Indent)

        ' After removal the same index stays selected, or the new last item if the removed one was
        ' last. With three items, removing index 2 selects index 1. Removing the only item sets
        ' the index to -1.
        If lstTags.SelectedItem IsNot Nothing Then
            x = lstTags.SelectedIndex
            lstTags.Items.RemoveAt(lstTags.SelectedIndex)
            If x + 1 > lstTags.Items.Count Then
                lstTags.SelectedIndex = lstTags.Items.Count - 1
            ElseIf x = 0 And lstTags.Items.Count = 0 Then
                ' Do nothing as there are no items in the list
            Else
                lstTags.SelectedIndex = x
            End If

            btnRemoveTag.Enabled = (lstTags.Items.Count <> 0)
        End If

        PSDebug.Append("Finish " & C_APP, DebugMode.Normal, DebugIndent.Outdent)

    End Sub

    ''' <summary>
    ''' Splits the tag text on commas outside double quotes and drops the quote marks. For example,
    ''' news, "London, UK",sport gives "news", "London, UK" and "sport". Empty pieces from doubled
    ''' or trailing commas are ignored by AddTag or never added.
    ''' </summary>
    Private Sub btnAddTag_Click(sender As System.Object, e As System.EventArgs) Handles btnAddTag.Click

        Dim strItem, str, strLetter As String
        Dim strList As List(Of String)
        Dim bInString As Boolean
        Dim x As Integer

        str = ""
        strList = New List(Of String)
        strItem = txtTag.Text

        bInString = False

        For x = 0 To strItem.Length - 1
            strLetter = strItem.Substring(x, 1)
            Select Case strLetter
                Case """"
                    bInString = Not bInString
                Case ","
                    If bInString = False Then
                        strList.Add(str)
                        str = ""
                    Else
                        str &= strLetter
                    End If
                Case Else
                    str &= strLetter
            End Select

            If str.Length = 0 Then Continue For

            ' At the last character, the remaining text is added as one tag, since any comma in it
            ' was inside quotes.
            If x = strItem.Length - 1 Then
                strList.Add(str)
            End If
        Next

        ' Each tag is trimmed before AddTag. Because AddTag inserts at the top, the last tag typed
        ' ends up first in the list.
        For x = 0 To strList.Count - 1
            AddTag(strList(x).Trim)
        Next

        txtTag.Focus()

    End Sub

    ''' <summary>
    ''' Disables itself on its first tick, so categories are requested only once.
    ''' </summary>
    Private Sub tmrGetCategories_Tick(sender As Object, e As EventArgs)
        tmrGetCategories.Enabled = False
        lblStatus.Text = "Loading categories please wait..."
        lblStatus.Visible = True
        mAudioBoom.GetCategories(AddressOf GetCategoriesComplete)
    End Sub

    ''' <summary>
    ''' Closes the splash form once the main form is first shown. If authorisation already closed
    ''' it, no frmLoading is found and nothing happens.
    ''' </summary>
    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        Dim frm As Form

        For Each frm In My.Application.OpenForms
            If TypeOf frm Is frmLoading Then
                frm.Close()
                Exit For
            End If
        Next

    End Sub

End Class
