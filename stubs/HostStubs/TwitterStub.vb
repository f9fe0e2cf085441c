Imports System.IO
Imports System.Net
Imports Newtonsoft.Json.Linq

''' <summary>
''' STAND-IN for the Twitter web service, on the loopback address: the OAuth sign-in (from
''' OAuthServiceStub) and POST /1.1/statuses/update.json. A status needs a known access token
''' (else 401); one over 280 characters, or one already posted, is refused with the service's
''' JSON error. Each posted status is kept in Tweets and added to OutputFolder\tweets.txt.
''' </summary>
Public Class TwitterStub
    Inherits OAuthServiceStub

    Public Const C_TWEET_LIMIT As Integer = 280

    Public ReadOnly Tweets As New List(Of String)

    Public Sub New(Port As Integer, OutputFolder As String)
        MyBase.New("Twitter stand-in", Port, OutputFolder)
    End Sub

    Protected Overrides Sub HandleApi(Context As HttpListenerContext, Authorised As Boolean)
        If Context.Request.Url.AbsolutePath <> "/1.1/statuses/update.json" OrElse Context.Request.HttpMethod <> "POST" Then
            Refuse(Context, 404, 34, "Sorry, that page does not exist.")
            Return
        End If
        If Not Authorised Then
            Refuse(Context, 401, 89, "Invalid or expired token.")
            Return
        End If
        Dim Status As String = Nothing
        If Not ReadForm(Context.Request).TryGetValue("status", Status) OrElse Status.Trim = "" Then
            Refuse(Context, 400, 170, "Missing required parameter: status.")
        ElseIf Status.Length > C_TWEET_LIMIT Then
            Refuse(Context, 403, 186, "Tweet needs to be a bit shorter.")
        ElseIf Tweets.Contains(Status) Then
            Refuse(Context, 403, 187, "Status is a duplicate.")
        Else
            Tweets.Add(Status)
            File.AppendAllText(Path.Combine(OutputFolder, "tweets.txt"), Status & vbLf)
            Console.WriteLine("Twitter stand-in: tweet " & Tweets.Count & " posted: " & Status)
            Answer(Context, 200, New JObject From {{"id", Tweets.Count}, {"id_str", Tweets.Count.ToString}, {"text", Status}}.ToString, "application/json")
        End If
    End Sub

    Private Shared Sub Refuse(Context As HttpListenerContext, Status As Integer, Code As Integer, Message As String)
        Dim Errors As New JArray From {New JObject From {{"code", Code}, {"message", Message}}}
        Answer(Context, Status, New JObject From {{"errors", Errors}}.ToString, "application/json")
    End Sub

End Class
