' Stand-in for the MP3tunes locker client library (namespace LanraLor.MusicServices.MP3TunesLib),
' which can't be had here. Only the members the MP3tunes music service calls are written; they
' call the locker web API (api/v1/login, lockerData, lockerSearch, lastUpdate) over HTTP at the
' base URL of the appSettings key MP3tunesBaseURL (default: the local stand-in server
' stubs/MusicWebServices).
Imports System.Configuration
Imports System.Net
Imports System.Text

Namespace LanraLor.MusicServices.MP3TunesLib

    ''' <summary>
    ''' Every locker call goes through CallLocker. It builds a GET query under api/v1 with
    ''' output=xml, appends each parameter that is not Nothing after escaping it, and parses the
    ''' reply as XML. GetItems adds the session ID, type, page number and page size. For example,
    ''' GetAlbums(login, 0, 50, filters holding artist_id 7) asks lockerData for sid, type=album,
    ''' set=0, count=50 and artist_id=7, then returns the item elements under albumList. A status
    ''' other than 1 throws in GetItems and in MP3TunesLastUpdate. MP3TunesLogin only records the
    ''' status and leaves it to VerifyLoginStatus to retry. Each record class copies item child
    ''' elements straight into its properties.
    ''' </summary>
    Friend Module LockerWeb
        Private ReadOnly Property BaseURL() As String
            Get
                Dim url As String = ConfigurationManager.AppSettings("MP3tunesBaseURL")
                If String.IsNullOrEmpty(url) Then url = "http://127.0.0.1:8989/"
                If Not url.EndsWith("/") Then url &= "/"
                Return url
            End Get
        End Property

        ''' <summary>GET api/v1/&lt;call&gt; with the parameters; Nothing values are left out.</summary>
        Friend Function CallLocker(ByVal Name As String, ByVal Params As Dictionary(Of String, String)) As XElement
            Dim url As New StringBuilder(BaseURL & "api/v1/" & Name & "?output=xml")
            For Each kv As KeyValuePair(Of String, String) In Params
                If kv.Value IsNot Nothing Then url.Append("&").Append(kv.Key).Append("=").Append(Uri.EscapeDataString(kv.Value))
            Next
            Using wc As New WebClient
                wc.Encoding = Encoding.UTF8
                Return XElement.Parse(wc.DownloadString(url.ToString))
            End Using
        End Function

        ''' <summary>
        ''' The items of one page (set) of count items of the locker data of a type; count 0 asks
        ''' for all of them.
        ''' </summary>
        Friend Function GetItems(ByVal Login As MP3TunesLogin, ByVal Call1 As String, ByVal Type As String, ByVal ResultSet As Integer,
                                 ByVal Count As Integer, ByVal Filters As Dictionary(Of String, String), ByVal SearchText As String) As IEnumerable(Of XElement)
            Dim p As New Dictionary(Of String, String)
            p("sid") = Login.SessionID
            p("type") = Type
            p("set") = CStr(ResultSet)
            p("count") = CStr(Count)
            If Filters IsNot Nothing Then
                For Each kv As KeyValuePair(Of String, String) In Filters
                    p(kv.Key) = kv.Value
                Next
            End If
            If SearchText IsNot Nothing Then p("s") = SearchText
            Dim doc As XElement = CallLocker(Call1, p)
            If doc.<status>.Value <> "1" Then Throw New Exception("MP3tunes: " & doc.<errorMessage>.Value)
            Return doc.Elements(Type & "List").Elements("item")
        End Function
    End Module

    ''' <summary>A login to the locker; Status 1 and a SessionID when it succeeded.</summary>
    Public Class MP3TunesLogin
        Public ReadOnly Property Username As String
        Private ReadOnly _Password As String
        Public Property SessionID As String
        Public Property Status As Integer
        Public Property ErrorMessage As String

        Public Sub New(ByVal Username As String, ByVal Password As String)
            Me.Username = Username
            _Password = Password
            Login()
        End Sub

        Private Sub Login()
            Dim p As New Dictionary(Of String, String)
            p("username") = Username
            p("password") = _Password
            Dim doc As XElement = CallLocker("login", p)
            Status = CInt(doc.<status>.Value)
            SessionID = doc.<session_id>.Value
            ErrorMessage = doc.<errorMessage>.Value
        End Sub

        ''' <summary>True when logged in; a login that had failed is tried once more.</summary>
        Public Function VerifyLoginStatus() As Boolean
            If Status <= 0 Then Login()
            Return Status > 0
        End Function
    End Class

    ''' <summary>When the locker last changed (seconds since 1970).</summary>
    Public Class MP3TunesLastUpdate
        Public ReadOnly Property LockerTimestamp As Double

        Public Sub New(ByVal Login As MP3TunesLogin)
            Dim p As New Dictionary(Of String, String)
            p("sid") = Login.SessionID
            p("type") = "locker"
            Dim doc As XElement = CallLocker("lastUpdate", p)
            If doc.<status>.Value <> "1" Then Throw New Exception("MP3tunes: " & doc.<errorMessage>.Value)
            LockerTimestamp = CDbl(doc.<timestamp>.Value)
        End Sub
    End Class

    Public Class MP3Album
        Public Property ID As String
        Public Property Title As String
        Public Property ArtistID As String
        Public Property ArtistName As String
        Public Property ArtworkURL As String

        Private Shared Function Read(ByVal items As IEnumerable(Of XElement)) As List(Of MP3Album)
            Return (From i In items Select New MP3Album With {.ID = i.<albumId>.Value, .Title = i.<albumTitle>.Value,
                    .ArtistID = i.<artistId>.Value, .ArtistName = i.<artistName>.Value, .ArtworkURL = i.<albumArtURL>.Value}).ToList
        End Function

        ''' <summary>One page of albums; Filters e.g. artist_id.</summary>
        Public Shared Function GetAlbums(ByVal Login As MP3TunesLogin, ByVal ResultSet As Integer, ByVal Count As Integer, ByVal Filters As Dictionary(Of String, String)) As List(Of MP3Album)
            Return Read(GetItems(Login, "lockerData", "album", ResultSet, Count, Filters, Nothing))
        End Function

        Public Shared Function SearchAlbums(ByVal Login As MP3TunesLogin, ByVal ResultSet As Integer, ByVal Count As Integer, ByVal SearchText As String) As List(Of MP3Album)
            Return Read(GetItems(Login, "lockerSearch", "album", ResultSet, Count, Nothing, SearchText))
        End Function
    End Class

    Public Class MP3Artist
        Public Property ID As String
        Public Property Name As String

        Private Shared Function Read(ByVal items As IEnumerable(Of XElement)) As List(Of MP3Artist)
            Return (From i In items Select New MP3Artist With {.ID = i.<artistId>.Value, .Name = i.<artistName>.Value}).ToList
        End Function

        Public Shared Function GetArtists(ByVal Login As MP3TunesLogin, ByVal ResultSet As Integer, ByVal Count As Integer, ByVal Filters As Dictionary(Of String, String)) As List(Of MP3Artist)
            Return Read(GetItems(Login, "lockerData", "artist", ResultSet, Count, Filters, Nothing))
        End Function

        Public Shared Function SearchArtists(ByVal Login As MP3TunesLogin, ByVal ResultSet As Integer, ByVal Count As Integer, ByVal SearchText As String) As List(Of MP3Artist)
            Return Read(GetItems(Login, "lockerSearch", "artist", ResultSet, Count, Nothing, SearchText))
        End Function
    End Class

    Public Class MP3Playlist
        Public Property ID As String
        Public Property Title As String
        Public Property PlaylistTitle As String
        Public Property Count As Integer
        Public Property Filename As String

        Public Shared Function GetPlaylists(ByVal Login As MP3TunesLogin, ByVal ResultSet As Integer, ByVal Count As Integer, ByVal Filters As Dictionary(Of String, String)) As List(Of MP3Playlist)
            Return (From i In GetItems(Login, "lockerData", "playlist", ResultSet, Count, Filters, Nothing)
                    Select New MP3Playlist With {.ID = i.<playlistId>.Value, .Title = i.<playlistTitle>.Value, .PlaylistTitle = i.<playlistTitle>.Value,
                                                 .Count = CInt(i.<fileCount>.Value), .Filename = i.<fileName>.Value}).ToList
        End Function
    End Class

    Public Class MP3Track
        Public Property ID As String
        Public Property Title As String
        Public Property Number As Integer
        Public Property AlbumID As String
        Public Property AlbumTitle As String
        Public Property AlbumYear As String
        Public Property AlbumArtworkURL As String
        Public Property ArtistID As String
        Public Property ArtistName As String
        Public Property FileName As String
        Public Property FileSize As Long
        Public Property PlayURL As String
        Public Property DownloadURL As String

        Private Shared Function Read(ByVal items As IEnumerable(Of XElement)) As List(Of MP3Track)
            Return (From i In items Select New MP3Track With {.ID = i.<trackId>.Value, .Title = i.<trackTitle>.Value,
                    .Number = CInt(i.<trackNumber>.Value), .AlbumID = i.<albumId>.Value, .AlbumTitle = i.<albumTitle>.Value,
                    .AlbumYear = i.<albumYear>.Value, .AlbumArtworkURL = i.<albumArtURL>.Value, .ArtistID = i.<artistId>.Value,
                    .ArtistName = i.<artistName>.Value, .FileName = i.<trackFileName>.Value, .FileSize = CLng(i.<trackFileSize>.Value),
                    .PlayURL = i.<playURL>.Value, .DownloadURL = i.<downloadURL>.Value}).ToList
        End Function

        ''' <summary>One page of tracks; Filters album_id, artist_id or playlist_id.</summary>
        Public Shared Function GetTracks(ByVal Login As MP3TunesLogin, ByVal ResultSet As Integer, ByVal Count As Integer, ByVal Filters As Dictionary(Of String, String)) As List(Of MP3Track)
            Return Read(GetItems(Login, "lockerData", "track", ResultSet, Count, Filters, Nothing))
        End Function

        Public Shared Function SearchTracks(ByVal Login As MP3TunesLogin, ByVal ResultSet As Integer, ByVal Count As Integer, ByVal SearchText As String) As List(Of MP3Track)
            Return Read(GetItems(Login, "lockerSearch", "track", ResultSet, Count, Nothing, SearchText))
        End Function
    End Class

End Namespace
