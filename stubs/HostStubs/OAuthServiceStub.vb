Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' STAND-IN for the sign-in side of an OAuth 1.0a web service (the Audioboom and Twitter
''' stand-ins build on it), on the loopback address. It hands out request tokens, each with a
''' PIN that it prints on its console (the embedded browser renders nothing under Mono) and shows
''' on its authorise page, and swaps a request token and its PIN for an access token. It does not
''' check signatures. Every other path goes to HandleApi, told whether the request carries a
''' known access token.
''' </summary>
Public MustInherit Class OAuthServiceStub

    Private ReadOnly mListener As New HttpListener
    Private ReadOnly mName As String
    Private ReadOnly mPINs As New Dictionary(Of String, String)
    Private ReadOnly mAccessTokens As New HashSet(Of String)
    Private ReadOnly mRandom As New Random
    Protected ReadOnly OutputFolder As String

    ''' <summary>The PIN of the newest request token.</summary>
    Public LastPIN As String = ""

    Protected Sub New(Name As String, Port As Integer, OutputFolder As String)
        mName = Name
        Me.OutputFolder = OutputFolder
        mListener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
    End Sub

    Public Sub Start()
        Directory.CreateDirectory(OutputFolder)
        mListener.Start()
        Dim Listening As New Thread(
            Sub()
                Do
                    Dim Context As HttpListenerContext
                    Try
                        Context = mListener.GetContext
                    Catch ex As Exception
                        Exit Do
                    End Try
                    ThreadPool.QueueUserWorkItem(Sub() Handle(Context))
                Loop
            End Sub) With {.IsBackground = True}
        Listening.Start()
    End Sub

    Public Sub [Stop]()
        mListener.Stop()
    End Sub

    Private Sub Handle(Context As HttpListenerContext)
        Try
            Dim OAuth As Dictionary(Of String, String) = HeaderParams(Context.Request)
            SyncLock Me
                Select Case Context.Request.Url.AbsolutePath
                    Case "/oauth/request_token"
                        Dim Token As String = NewToken()
                        LastPIN = mRandom.Next(1000000, 9999999).ToString
                        mPINs(Token) = LastPIN
                        Console.WriteLine(mName & ": the PIN for request token " & Token & " is " & LastPIN)
                        Answer(Context, 200, "oauth_token=" & Token & "&oauth_token_secret=" & NewToken() & "&oauth_callback_confirmed=true", "application/x-www-form-urlencoded")
                    Case "/oauth/authorize"
                        Dim PIN As String = Nothing
                        If mPINs.TryGetValue(If(Context.Request.QueryString("oauth_token"), ""), PIN) Then
                            Answer(Context, 200, "<html><body><h1>" & mName & "</h1><p>You are signed in. Enter this PIN in the application: <b>" & PIN & "</b></p></body></html>", "text/html")
                        Else
                            Answer(Context, 404, "<html><body><p>This request token is not known.</p></body></html>", "text/html")
                        End If
                    Case "/oauth/access_token"
                        Dim Token As String = If(OAuth.ContainsKey("oauth_token"), OAuth("oauth_token"), "")
                        If mPINs.ContainsKey(Token) AndAlso OAuth.ContainsKey("oauth_verifier") AndAlso mPINs(Token) = OAuth("oauth_verifier") Then
                            mPINs.Remove(Token)
                            Dim Access As String = NewToken()
                            mAccessTokens.Add(Access)
                            Answer(Context, 200, "oauth_token=" & Access & "&oauth_token_secret=" & NewToken(), "application/x-www-form-urlencoded")
                        Else
                            Answer(Context, 401, "{""error"":""The request token or the PIN is not valid.""}", "application/json")
                        End If
                    Case Else
                        HandleApi(Context, OAuth.ContainsKey("oauth_token") AndAlso mAccessTokens.Contains(OAuth("oauth_token")))
                End Select
            End SyncLock
        Catch ex As Exception
            Console.WriteLine(mName & ": " & ex.Message)
            Try
                Answer(Context, 500, "{""error"":""" & ex.Message.Replace("""", "'") & """}", "application/json")
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Answers one API request. Authorised is True when it is signed with a known access token.
    ''' </summary>
    Protected MustOverride Sub HandleApi(Context As HttpListenerContext, Authorised As Boolean)

    Protected Shared Sub Answer(Context As HttpListenerContext, Status As Integer, Text As String, ContentType As String)
        Dim Body() As Byte = Encoding.UTF8.GetBytes(Text)
        Context.Response.StatusCode = Status
        Context.Response.ContentType = ContentType & "; charset=utf-8"
        Context.Response.ContentLength64 = Body.Length
        Context.Response.OutputStream.Write(Body, 0, Body.Length)
        Context.Response.Close()
    End Sub

    Protected Shared Function ReadBody(Request As HttpListenerRequest) As Byte()
        Using Copy As New MemoryStream
            Request.InputStream.CopyTo(Copy)
            Return Copy.ToArray
        End Using
    End Function

    ''' <summary>
    ''' The fields of an application/x-www-form-urlencoded body.
    ''' </summary>
    Protected Shared Function ReadForm(Request As HttpListenerRequest) As Dictionary(Of String, String)
        Dim Form As New Dictionary(Of String, String)
        For Each Pair As String In Encoding.ASCII.GetString(ReadBody(Request)).Split("&"c)
            Dim Parts() As String = Pair.Split("="c)
            If Parts.Length = 2 Then Form(Uri.UnescapeDataString(Parts(0))) = Uri.UnescapeDataString(Parts(1).Replace("+", " "))
        Next
        Return Form
    End Function

    ''' <summary>
    ''' The parameters of the "Authorization: OAuth k="v", ..." header.
    ''' </summary>
    Private Shared Function HeaderParams(Request As HttpListenerRequest) As Dictionary(Of String, String)
        Dim Params As New Dictionary(Of String, String)
        For Each Param As Match In Regex.Matches(If(Request.Headers("Authorization"), ""), "(\w+)=""([^""]*)""")
            Params(Param.Groups(1).Value) = Uri.UnescapeDataString(Param.Groups(2).Value)
        Next
        Return Params
    End Function

    Private Shared Function NewToken() As String
        Return Guid.NewGuid.ToString("N")
    End Function

End Class
