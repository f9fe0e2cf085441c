Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32
Imports Newtonsoft.Json.Linq

''' <summary>
''' OAuth 1.0a (HMAC-SHA1) for a web service: signs requests, sends them, and runs the PIN
''' ("oob") token steps. CAudioboomPublisher and CTwitter both talk through it.
''' </summary>
Public Class COAuth

    Public BaseURL As String
    Public ConsumerKey As String
    Public ConsumerSecret As String
    Public Token As String = ""
    Public TokenSecret As String = ""
    Public LastHTTPCode As Integer = 0

    ''' <summary>
    ''' The service's address and the consumer key and secret come from the values ServiceURL,
    ''' ConsumerKey and ConsumerSecret under SettingsKey (a full registry key name), so that a run
    ''' can point the client at another server. The address defaults to DefaultURL.
    ''' </summary>
    Public Sub New(SettingsKey As String, DefaultURL As String)
        BaseURL = CStr(If(Registry.GetValue(SettingsKey, "ServiceURL", Nothing), DefaultURL)).TrimEnd("/"c)
        ConsumerKey = CStr(If(Registry.GetValue(SettingsKey, "ConsumerKey", Nothing), ""))
        ConsumerSecret = CStr(If(Registry.GetValue(SettingsKey, "ConsumerSecret", Nothing), ""))
    End Sub

    ''' <summary>
    ''' Percent-encodes as RFC 3986 asks: only letters, digits and -._~ stay as they are.
    ''' </summary>
    Public Shared Function Encode(Value As String) As String
        Dim sb As New StringBuilder
        For Each b As Byte In Encoding.UTF8.GetBytes(Value)
            If Char.IsLetterOrDigit(ChrW(b)) AndAlso b < 128 OrElse "-._~".Contains(ChrW(b)) Then
                sb.Append(ChrW(b))
            Else
                sb.Append("%").Append(b.ToString("X2"))
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The oauth_signature for a request: HMAC-SHA1, keyed by the consumer and token secrets, of
    ''' the method, the URL without its query, and every oauth_ and request parameter (the URL's
    ''' query included), encoded and sorted.
    ''' </summary>
    Public Function Sign(Method As String, URL As String, OAuthParams As IDictionary(Of String, String), Params As IDictionary(Of String, String)) As String
        Dim Target As New Uri(URL)
        Dim All As New List(Of String)
        For Each Source In {OAuthParams, Params}
            If Source IsNot Nothing Then All.AddRange(Source.Select(Function(kv) Encode(kv.Key) & "=" & Encode(kv.Value)))
        Next
        If Target.Query.Length > 1 Then All.AddRange(Target.Query.Substring(1).Split("&"c))
        All.Sort(StringComparer.Ordinal)

        Dim BaseString As String = Method.ToUpper & "&" & Encode(Target.GetLeftPart(UriPartial.Path)) & "&" & Encode(String.Join("&", All))
        Using Hash As New HMACSHA1(Encoding.ASCII.GetBytes(Encode(ConsumerSecret) & "&" & Encode(TokenSecret)))
            Return Convert.ToBase64String(Hash.ComputeHash(Encoding.ASCII.GetBytes(BaseString)))
        End Using
    End Function

    ''' <summary>
    ''' Sends a signed request to BaseURL and Path, and returns the answer's text. Params are signed
    ''' and go in the query (GET) or as a form (POST); a Body given instead, such as a multipart
    ''' upload, is sent as it is and is not signed. Extra holds oauth_ parameters for the header,
    ''' such as oauth_callback. An answer other than 2xx throws, with the service's message.
    ''' </summary>
    Public Function Send(Method As String, Path As String, Params As IDictionary(Of String, String), Optional Extra As IDictionary(Of String, String) = Nothing, Optional Body As Byte() = Nothing, Optional ContentType As String = Nothing) As String
        Dim URL As String = BaseURL & Path
        Dim OAuthParams As New Dictionary(Of String, String) From {
            {"oauth_consumer_key", ConsumerKey},
            {"oauth_nonce", Guid.NewGuid.ToString("N")},
            {"oauth_signature_method", "HMAC-SHA1"},
            {"oauth_timestamp", CLng((DateTime.UtcNow - New DateTime(1970, 1, 1)).TotalSeconds).ToString},
            {"oauth_version", "1.0"}}
        If Token <> "" Then OAuthParams("oauth_token") = Token
        If Extra IsNot Nothing Then
            For Each kv In Extra
                OAuthParams(kv.Key) = kv.Value
            Next
        End If
        OAuthParams("oauth_signature") = Sign(Method, URL, OAuthParams, Params)

        Dim Form As String = ""
        If Params IsNot Nothing Then Form = String.Join("&", Params.Select(Function(kv) Encode(kv.Key) & "=" & Encode(kv.Value)))
        Dim Request As HttpWebRequest = CType(WebRequest.Create(If(Method = "GET" AndAlso Form <> "", URL & "?" & Form, URL)), HttpWebRequest)
        Request.Method = Method
        Request.Headers(HttpRequestHeader.Authorization) = "OAuth " & String.Join(", ", OAuthParams.Select(Function(kv) Encode(kv.Key) & "=""" & Encode(kv.Value) & """"))
        If Method = "POST" Then
            If Body Is Nothing Then
                Body = Encoding.ASCII.GetBytes(Form)
                ContentType = "application/x-www-form-urlencoded"
            End If
            Request.ContentType = ContentType
            Using Stream = Request.GetRequestStream
                Stream.Write(Body, 0, Body.Length)
            End Using
        End If

        Dim Response As HttpWebResponse
        LastHTTPCode = 0
        Try
            Response = CType(Request.GetResponse, HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            Response = CType(ex.Response, HttpWebResponse)
        End Try
        Using Response
            LastHTTPCode = Response.StatusCode
            Dim Text As String = New StreamReader(Response.GetResponseStream).ReadToEnd
            If LastHTTPCode < 200 OrElse LastHTTPCode > 299 Then
                Throw New WebException("HTTP " & LastHTTPCode & ": " & ServiceMessage(Text, Response.StatusDescription))
            End If
            Return Text
        End Using
    End Function

    ''' <summary>
    ''' The first "message" or "error" that a JSON answer holds; else its text, or the status.
    ''' </summary>
    Private Shared Function ServiceMessage(Text As String, Status As String) As String
        Try
            Dim Found As JProperty = CType(JToken.Parse(Text), JContainer).Descendants.OfType(Of JProperty).FirstOrDefault(
                Function(p) (p.Name = "message" OrElse p.Name = "error") AndAlso p.Value.Type = JTokenType.String)
            If Found IsNot Nothing Then Return Found.Value.ToString
        Catch ex As Exception
        End Try
        Return If(Text.Trim <> "", Text.Trim, Status)
    End Function

    ''' <summary>
    ''' The first token step: a request token for the PIN ("oob") sign-in.
    ''' </summary>
    Public Sub GetRequestToken()
        Token = ""
        TokenSecret = ""
        FetchToken("/oauth/request_token", "oauth_callback", "oob")
    End Sub

    ''' <summary>
    ''' The last token step: the request token and the user's PIN give the access token.
    ''' </summary>
    Public Sub GetAccessToken(PIN As String)
        FetchToken("/oauth/access_token", "oauth_verifier", PIN.Trim)
    End Sub

    ''' <summary>
    ''' POSTs to Path with the one oauth_ parameter given, and keeps the oauth_token and
    ''' oauth_token_secret of the answer as Token and TokenSecret.
    ''' </summary>
    Private Sub FetchToken(Path As String, Name As String, Value As String)
        Dim Answer As New Dictionary(Of String, String)
        For Each Pair As String In Send("POST", Path, Nothing, New Dictionary(Of String, String) From {{Name, Value}}).Split("&"c)
            Dim Parts() As String = Pair.Split("="c)
            If Parts.Length = 2 Then Answer(Parts(0)) = Uri.UnescapeDataString(Parts(1))
        Next
        If Not Answer.ContainsKey("oauth_token") OrElse Not Answer.ContainsKey("oauth_token_secret") Then
            Throw New WebException("The service did not return a token.")
        End If
        Token = Answer("oauth_token")
        TokenSecret = Answer("oauth_token_secret")
    End Sub

    ''' <summary>
    ''' Runs one call to the service: True when it succeeds, else False with the error's message
    ''' in LastError.
    ''' </summary>
    Public Shared Function Attempt(ByVal Work As Action, ByRef LastError As String) As Boolean
        Try
            Work()
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The service's page where the user signs in and is shown the PIN for the request token.
    ''' </summary>
    Public Function AuthoriseURL() As String
        Return BaseURL & "/oauth/authorize?oauth_token=" & Encode(Token)
    End Function

End Class
