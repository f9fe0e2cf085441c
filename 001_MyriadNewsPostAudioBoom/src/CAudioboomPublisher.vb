Imports System.IO
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports PrinoVikTextBase

''' <summary>
''' The Audioboom API client: the OAuth 1.0a sign-in with a PIN (through events that frmMain
''' answers), the category list and the clip upload. Its settings sit under frmMain.C_REGROOT.
''' </summary>
Public Class CAudioboomPublisher

    Public Event RequestTokenComplete(ByVal Status As Boolean)
    Public Event RequestUserAuthorisation(ByVal URL As String)
    Public Event AccessTokenComplete(ByVal Status As Boolean, ByVal AccessToken As String, ByVal AccessTokenSecret As String)

    Public msAccessToken As String = ""
    Public msAccessTokenSecret As String = ""
    Public LastHTTPCode As Integer = 0
    Public LastError As String = ""

    Private mOAuth As New COAuth(frmMain.C_REGROOT, "https://api.audioboom.com")

    ''' <summary>
    ''' Gets a request token, then raises RequestTokenComplete with the outcome.
    ''' </summary>
    Public Sub GetRequestToken()
        RaiseEvent RequestTokenComplete(COAuth.Attempt(Sub() mOAuth.GetRequestToken(), LastError))
    End Sub

    ''' <summary>
    ''' Raises RequestUserAuthorisation with the page where the user signs in for the request
    ''' token and is shown the PIN.
    ''' </summary>
    Public Sub Authorise()
        RaiseEvent RequestUserAuthorisation(mOAuth.AuthoriseURL)
    End Sub

    ''' <summary>
    ''' Swaps the request token and the PIN for the access token, keeps it, and raises
    ''' AccessTokenComplete with it.
    ''' </summary>
    Public Sub GetAccessToken(ByVal PIN As String)
        Dim Status As Boolean = COAuth.Attempt(Sub() mOAuth.GetAccessToken(PIN), LastError)
        If Status Then
            msAccessToken = mOAuth.Token
            msAccessTokenSecret = mOAuth.TokenSecret
        End If
        RaiseEvent AccessTokenComplete(Status, msAccessToken, msAccessTokenSecret)
    End Sub

    ''' <summary>
    ''' Fetches the categories on another thread and hands them to Complete, as items whose Name
    ''' is the title and whose Value is the id. On failure Complete gets False and LastError says
    ''' why.
    ''' </summary>
    Public Sub GetCategories(ByVal Complete As Action(Of Boolean, List(Of cComboItem)))
        Threading.ThreadPool.QueueUserWorkItem(
            Sub()
                Dim Items As New List(Of cComboItem)
                Dim Success As Boolean = COAuth.Attempt(
                    Sub()
                        For Each Category As JToken In JObject.Parse(SendSigned("GET", "/categories", Nothing))("body")("categories")
                            Items.Add(New cComboItem(CStr(Category("title")), CStr(Category("id"))))
                        Next
                    End Sub, LastError)
                Complete(Success, Items)
            End Sub)
    End Sub

    ''' <summary>
    ''' Uploads the clip as a multipart form: its fields as audio_clip[...], the audio file, and
    ''' the image when there is one. Returns False with LastHTTPCode and LastError on failure.
    ''' </summary>
    Public Function PostBoom(ByVal Boom As CAudioboom) As Boolean
        Return COAuth.Attempt(
            Sub()
                Dim Boundary As String = "----" & Guid.NewGuid.ToString("N")
                Dim Body As New MemoryStream
                Dim Write = Sub(Text As String)
                                Dim Bytes() As Byte = Encoding.UTF8.GetBytes(Text)
                                Body.Write(Bytes, 0, Bytes.Length)
                            End Sub
                Dim Fields As New Dictionary(Of String, String) From {
                    {"title", Boom.Title}, {"category_id", Boom.CategoryID}, {"recorded_at", Boom.RecordedAt},
                    {"tags", Boom.Tags}, {"public_location", Boom.HasPublicLocation.ToString.ToLower}}
                For Each Field In Fields
                    Write("--" & Boundary & vbCrLf & "Content-Disposition: form-data; name=""audio_clip[" & Field.Key & "]""" & vbCrLf & vbCrLf & Field.Value & vbCrLf)
                Next
                Dim Files As New Dictionary(Of String, String) From {{"uploaded_data", Boom.AudioFile}}
                If File.Exists(Boom.ImagePath) Then Files("image") = Boom.ImagePath
                For Each Item In Files
                    Write("--" & Boundary & vbCrLf & "Content-Disposition: form-data; name=""audio_clip[" & Item.Key & "]""; filename=""" & Path.GetFileName(Item.Value) & """" & vbCrLf &
                          "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
                    Dim Data() As Byte = File.ReadAllBytes(Item.Value)
                    Body.Write(Data, 0, Data.Length)
                    Write(vbCrLf)
                Next
                Write("--" & Boundary & "--" & vbCrLf)
                SendSigned("POST", "/account/audio_clips", Nothing, Body.ToArray, "multipart/form-data; boundary=" & Boundary)
            End Sub, LastError)
    End Function

    ''' <summary>
    ''' A request signed with the access token.
    ''' </summary>
    Private Function SendSigned(Method As String, Path As String, Params As IDictionary(Of String, String), Optional Body As Byte() = Nothing, Optional ContentType As String = Nothing) As String
        mOAuth.Token = msAccessToken
        mOAuth.TokenSecret = msAccessTokenSecret
        Try
            Return mOAuth.Send(Method, Path, Params, Nothing, Body, ContentType)
        Finally
            LastHTTPCode = mOAuth.LastHTTPCode
        End Try
    End Function

End Class
