''' <summary>
''' Holds the details of one audio clip (title, category, location, file paths), a tag list and a
''' recording time. Tags are added one at a time and read back as a single comma-separated string.
''' RecordedAt accepts any date text that can be parsed and returns it in one fixed format ending in
''' Z.
''' </summary>
Public Class CAudioboom
    Protected Friend Title As String
    Protected Friend CategoryID As String
    Protected Friend UUID As String
    Private mRecordedAt As DateTime
    Private mTags As New List(Of String)
    Protected Friend HasPublicLocation As Boolean
    Protected Friend AudioFile As String
    Protected Friend Latitude As String
    Protected Friend Longitude As String
    Protected Friend LocationAccuracy As String
    Protected Friend ImagePath As String

    Public Sub AddTag(ByRef Tag As String)
        ' Blank or whitespace-only tags are dropped, and double quotes become single quotes so
        ' that Tags can wrap a tag in quotes safely.
        If Tag.Trim.Length > 0 Then
            mTags.Add(Tag.Replace("""", "'"))
        End If
    End Sub

    Public Property RecordedAt As String
        Get
            Return mRecordedAt.ToString("yyyy-MM-dd HH:mm:ssZ")
        End Get
        Set(value As String)
            Dim ThisDate As DateTime
            ' Text that cannot be parsed keeps the previous time; until a valid set, the time is
            ' DateTime.MinValue.
            If DateTime.TryParse(value, ThisDate) Then
                mRecordedAt = ThisDate
            End If
        End Set
    End Property

    Public ReadOnly Property Tags As String
        Get
            Dim S As String = ""
            For Each Item As String In mTags
                ' Tags containing commas are quoted: news and a,b give news,"a,b".
                If Item.Contains(",") Then
                    S = S & """" & Item & ""","
                Else
                    S = S & Item & ","
                End If
            Next
            ' Removes the trailing comma; with no tags the result stays empty.
            If S > "" Then S = Left(S, S.Length - 1)
            Return S
        End Get
    End Property
End Class
