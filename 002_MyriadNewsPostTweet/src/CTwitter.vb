Imports Microsoft.Win32

''' <summary>
''' The Twitter client: the OAuth 1.0a sign-in with a PIN typed in frmBrowser, the access token
''' kept under frmMain.C_REG_ROOT (with the service's settings), and posting a status.
''' </summary>
Public Class CTwitter

    Private Const C_SETTINGS As String = "HKEY_CURRENT_USER\" & frmMain.C_REG_ROOT

    Public LastError As String = ""

    Private mOAuth As New COAuth(C_SETTINGS, "https://api.twitter.com")

    ''' <summary>
    ''' Uses the stored access token, unless bForce is set or there is none. Else signs in: a
    ''' request token, the service's page and the PIN in frmBrowser, then the access token, which
    ''' is stored. False, with LastError, when the user cancels or the service refuses.
    ''' </summary>
    Public Function Authorise(bForce As Boolean) As Boolean
        mOAuth.Token = CStr(If(Registry.GetValue(C_SETTINGS, "AccessToken", Nothing), ""))
        mOAuth.TokenSecret = CStr(If(Registry.GetValue(C_SETTINGS, "AccessTokenSecret", Nothing), ""))
        If Not bForce AndAlso mOAuth.Token <> "" AndAlso mOAuth.TokenSecret <> "" Then Return True
        Return COAuth.Attempt(
            Sub()
                mOAuth.GetRequestToken()
                Using Browser As New frmBrowser
                    Browser.NavigateTo(mOAuth.AuthoriseURL)
                    Browser.ShowDialog()
                    If Browser.Cancelled Then Throw New OperationCanceledException("The sign-in was cancelled.")
                    mOAuth.GetAccessToken(Browser.txtPIN.Text)
                End Using
                Registry.SetValue(C_SETTINGS, "AccessToken", mOAuth.Token)
                Registry.SetValue(C_SETTINGS, "AccessTokenSecret", mOAuth.TokenSecret)
            End Sub, LastError)
    End Function

    ''' <summary>
    ''' Posts the text as a status (POST statuses/update). False, with the service's message in
    ''' LastError, when it is refused.
    ''' </summary>
    Public Function PostTweet(Text As String) As Boolean
        Return COAuth.Attempt(Sub() mOAuth.Send("POST", "/1.1/statuses/update.json", New Dictionary(Of String, String) From {{"status", Text}}), LastError)
    End Function

End Class
