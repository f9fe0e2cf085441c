Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

''' <summary>
''' STAND-IN for the Audioboom web service, on the loopback address: the OAuth sign-in (from
''' OAuthServiceStub), GET /categories, and POST /account/audio_clips, the multipart clip upload.
''' An upload needs a known access token (else 401) and a title and audio file (else 422); what
''' it receives is kept in Clips and written to OutputFolder\clip-n (fields.txt and the files).
''' </summary>
Public Class AudioboomStub
    Inherits OAuthServiceStub

    Public Class ReceivedClip
        Public ReadOnly Fields As New Dictionary(Of String, String)
        ''' <summary>By field name: the uploaded file's name and its bytes.</summary>
        Public ReadOnly Files As New Dictionary(Of String, KeyValuePair(Of String, Byte()))
    End Class

    Public ReadOnly Clips As New List(Of ReceivedClip)

    Private Shared ReadOnly Categories() As String = {"Arts", "Business", "Education", "News", "Sport", "Technology"}

    Public Sub New(Port As Integer, OutputFolder As String)
        MyBase.New("Audioboom stand-in", Port, OutputFolder)
    End Sub

    Protected Overrides Sub HandleApi(Context As HttpListenerContext, Authorised As Boolean)
        Dim Request As HttpListenerRequest = Context.Request
        If Request.Url.AbsolutePath = "/categories" AndAlso Request.HttpMethod = "GET" Then
            Dim List As New JArray
            For n As Integer = 0 To Categories.Length - 1
                List.Add(New JObject From {{"id", n + 1}, {"title", Categories(n)}})
            Next
            Answer(Context, 200, New JObject From {{"body", New JObject From {{"categories", List}}}}.ToString, "application/json")
        ElseIf Request.Url.AbsolutePath = "/account/audio_clips" AndAlso Request.HttpMethod = "POST" Then
            If Not Authorised Then
                Answer(Context, 401, "{""error"":""The access token is not valid.""}", "application/json")
                Return
            End If
            Dim Clip As ReceivedClip = ReadMultipart(Request)
            If Not Clip.Fields.ContainsKey("audio_clip[title]") OrElse Not Clip.Files.ContainsKey("audio_clip[uploaded_data]") Then
                Answer(Context, 422, "{""error"":""A clip needs a title and an audio file.""}", "application/json")
                Return
            End If
            Clips.Add(Clip)
            Dim Folder As String = Path.Combine(OutputFolder, "clip-" & Clips.Count)
            Directory.CreateDirectory(Folder)
            File.WriteAllLines(Path.Combine(Folder, "fields.txt"), Clip.Fields.Select(Function(f) f.Key & "=" & f.Value))
            For Each Item In Clip.Files
                File.WriteAllBytes(Path.Combine(Folder, Path.GetFileName(Item.Value.Key)), Item.Value.Value)
            Next
            Console.WriteLine("Audioboom stand-in: clip " & Clips.Count & " """ & Clip.Fields("audio_clip[title]") & """ stored in " & Folder)
            Answer(Context, 201, New JObject From {{"body", New JObject From {{"audio_clip", New JObject From {
                {"id", Clips.Count}, {"title", Clip.Fields("audio_clip[title]")}}}}}}.ToString, "application/json")
        Else
            Answer(Context, 404, "{""error"":""Not found.""}", "application/json")
        End If
    End Sub

    ''' <summary>
    ''' Splits a multipart/form-data body into fields and files. The body is read as Latin-1, one
    ''' character a byte, so that files come back byte for byte; field values are UTF-8.
    ''' </summary>
    Private Shared Function ReadMultipart(Request As HttpListenerRequest) As ReceivedClip
        Dim Latin1 As Encoding = Encoding.GetEncoding(28591)
        Dim Boundary As String = "--" & Regex.Match(Request.ContentType, "boundary=""?([^"";]+)").Groups(1).Value
        Dim Clip As New ReceivedClip
        For Each Part As String In Latin1.GetString(ReadBody(Request)).Split({Boundary}, StringSplitOptions.None).Skip(1)
            Dim HeaderEnd As Integer = Part.IndexOf(vbCrLf & vbCrLf)
            If Part.StartsWith("--") OrElse HeaderEnd < 0 Then Exit For
            Dim Headers As String = Part.Substring(0, HeaderEnd)
            Dim Content As String = Part.Substring(HeaderEnd + 4, Math.Max(0, Part.Length - HeaderEnd - 6))
            Dim Name As String = Regex.Match(Headers, " name=""([^""]*)""").Groups(1).Value
            Dim FileName As Match = Regex.Match(Headers, "filename=""([^""]*)""")
            If FileName.Success Then
                Clip.Files(Name) = New KeyValuePair(Of String, Byte())(FileName.Groups(1).Value, Latin1.GetBytes(Content))
            Else
                Clip.Fields(Name) = Encoding.UTF8.GetString(Latin1.GetBytes(Content))
            End If
        Next
        Return Clip
    End Function

End Class
