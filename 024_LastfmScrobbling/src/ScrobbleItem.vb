''' <summary>
''' Plain data record for one queued play: its kind (scrobble or now-playing update), artist, album,
''' title and play time. By default it is a scrobble with no text and the zero date.
''' </summary>
Public Class ScrobbleItem

    Public Type As ScrobbleItemTypeEnum = ScrobbleItemTypeEnum.ScrobbleTrack
    Public Artist As String = Nothing
    Public Album As String = Nothing
    Public Title As String = Nothing
    Public LastPlayed As DateTime = Nothing

    'Constructors
    Public Sub New()
    End Sub

    Public Sub New(ByVal Type As ScrobbleItemTypeEnum, ByVal Artist As String, ByVal Album As String, ByVal Title As String, ByVal LastPlayed As DateTime)
        With Me
            .Type = Type
            .Artist = Artist
            .Album = Album
            .Title = Title
            .LastPlayed = LastPlayed
        End With
    End Sub
End Class
