' Stand-in for the Last.fm web services client library, namespace Lastfm.Radio (radio stations
' and their tracks). A station is tuned (radio.tune) and its playlist fetched
' (radio.getPlaylist, XSPF) over HTTP at the base URL of the setting LastfmBaseURL.
Imports System.Xml

Namespace Lastfm.Radio

    Public Class StationURI
        Private ReadOnly _StationURL As String

        Friend Sub New(ByVal StationURL As String)
            _StationURL = StationURL
        End Sub

        ''' <summary>The station's lastfm:// address.</summary>
        Public ReadOnly Property StationURL() As String
            Get
                Return _StationURL
            End Get
        End Property
    End Class

    Public Class Station
        Private ReadOnly _URI As StationURI
        Private ReadOnly _Session As Session
        Private _Title As String
        Private _Tuned As Boolean = False

        Public Sub New(ByVal StationURL As String, ByVal Session As Session)
            _URI = New StationURI(StationURL)
            _Session = Session
        End Sub

        Friend Sub New(ByVal StationURL As String, ByVal Session As Session, ByVal Title As String)
            Me.New(StationURL, Session)
            _Title = Title
        End Sub

        Public ReadOnly Property URI() As StationURI
            Get
                Return _URI
            End Get
        End Property

        ''' <summary>The station's name, as the service named it when it was tuned.</summary>
        Public ReadOnly Property Title() As String
            Get
                Return _Title
            End Get
        End Property

        ''' <summary>
        ''' Tunes the station on first use, then fetches its next tracks (needs the user's
        ''' session).
        ''' </summary>
        Public Function FetchTracks(ByVal Discovery As Boolean, ByVal RTP As Boolean) As Track()
            If Not _Tuned Then
                Dim tp As New Services.RequestParameters
                tp("station") = _URI.StationURL
                Dim tdoc As XmlDocument = New Services.Request("radio.tune", _Session, tp).execute()
                _Title = tdoc.SelectSingleNode("/lfm/station/name").InnerText
                _Tuned = True
            End If
            Dim p As New Services.RequestParameters
            p("discovery") = If(Discovery, "1", "0")
            p("rtp") = If(RTP, "1", "0")
            Dim doc As XmlDocument = New Services.Request("radio.getPlaylist", _Session, p).execute()
            Dim Tracks As New List(Of Track)
            For Each n As XmlNode In doc.SelectNodes("/lfm/playlist/trackList/track")
                Tracks.Add(New Track(Text(n, "creator"), Text(n, "title"), Text(n, "album"), Text(n, "location"),
                                     Text(n, "identifier"), Text(n, "image"),
                                     TimeSpan.FromMilliseconds(CDbl(If(Text(n, "duration"), "0")))))
            Next
            Return Tracks.ToArray
        End Function

        Private Shared Function Text(ByVal Node As XmlNode, ByVal Name As String) As String
            Dim n As XmlNode = Node.SelectSingleNode(Name)
            If n Is Nothing OrElse n.InnerText = "" Then Return Nothing
            Return n.InnerText
        End Function
    End Class

    ''' <summary>One track of a station's playlist.</summary>
    Public Class Track
        Public ReadOnly Property Artist As String
        Public ReadOnly Property Title As String
        Public ReadOnly Property AlbumTitle As String
        Public ReadOnly Property StreamPath As String
        Public ReadOnly Property Identifier As String
        Public ReadOnly Property ImageLocation As String
        Public ReadOnly Property Duration As TimeSpan

        Friend Sub New(ByVal Artist As String, ByVal Title As String, ByVal AlbumTitle As String, ByVal StreamPath As String,
                       ByVal Identifier As String, ByVal ImageLocation As String, ByVal Duration As TimeSpan)
            Me.Artist = Artist
            Me.Title = Title
            Me.AlbumTitle = AlbumTitle
            Me.StreamPath = StreamPath
            Me.Identifier = Identifier
            Me.ImageLocation = ImageLocation
            Me.Duration = Duration
        End Sub
    End Class

End Namespace
