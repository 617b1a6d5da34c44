' Stand-in for the iTunes COM library (interop assembly Interop.iTunesLib), with only the members
' the media library part calls. iTunes is not installed here: the application object keeps an
' in-memory library (one library playlist, empty until tracks are added to it) and the user
' playlists made with CreatePlaylist. Collections are 1-based, as in iTunes.
Imports System.Runtime.InteropServices

Namespace Global.iTunesLib

    Public Enum ITPlaylistKind
        ITPlaylistKindUnknown = 0
        ITPlaylistKindLibrary = 1
        ITPlaylistKindUser = 2
    End Enum

    Public Enum ITPlaylistSearchField
        ITPlaylistSearchFieldAll = 0
        ITPlaylistSearchFieldArtists = 2
        ITPlaylistSearchFieldAlbums = 3
    End Enum

    Public Interface IITTrack
        ReadOnly Property sourceID As Integer
        ReadOnly Property playlistID As Integer
        ReadOnly Property trackID As Integer
        ReadOnly Property TrackDatabaseID As Integer
        Property Name As String
        Property Album As String
        Property Artist As String
        Property Composer As String
        Property Genre As String
        ReadOnly Property Duration As Integer
        Property Year As Integer
        Property TrackNumber As Integer
        Sub Delete()
    End Interface

    Public Interface IITFileOrCDTrack
        Inherits IITTrack
        ReadOnly Property Location As String
    End Interface

    Public Interface IITTrackCollection
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal index As Integer) As IITTrack
    End Interface

    Public Interface IITPlaylist
        ReadOnly Property Kind As ITPlaylistKind
        Property Name As String
        ReadOnly Property Time As String
        ReadOnly Property Tracks As IITTrackCollection
        Function Search(ByVal searchText As String, ByVal searchFields As ITPlaylistSearchField) As IITTrackCollection
        Sub Delete()
    End Interface

    Public Interface IITUserPlaylist
        Inherits IITPlaylist
        Function AddTrack(ByVal iTrackToAdd As Object) As IITTrack
    End Interface

    Public Interface IITPlaylistCollection
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal index As Integer) As IITPlaylist
    End Interface

    Public Interface IITSource
        ReadOnly Property Playlists As IITPlaylistCollection
    End Interface

    Public Interface IiTunes
        ReadOnly Property LibrarySource As IITSource
        Function CreatePlaylist(ByVal playlistName As String) As IITPlaylist
        Function GetITObjectByID(ByVal sourceID As Integer, ByVal playlistID As Integer, ByVal trackID As Integer, ByVal databaseID As Integer) As Object
    End Interface

    <ComImport(), Guid("5b3e7a02-86f1-4d0c-9d35-3c1f7b6a2e41"), CoClass(GetType(iTunesAppClass))>
    Public Interface iTunesApp
        Inherits IiTunes
    End Interface

    Friend Class Track
        Implements IITFileOrCDTrack

        Friend Owner As Playlist
        Friend Shared NextID As Integer
        Private ReadOnly _DatabaseID As Integer

        Public Sub New(ByVal location As String)
            NextID += 1
            _DatabaseID = NextID
            _Location = location
        End Sub

        Private ReadOnly _Location As String
        Public ReadOnly Property Location As String Implements IITFileOrCDTrack.Location
            Get
                Return _Location
            End Get
        End Property
        Public ReadOnly Property sourceID As Integer Implements IITTrack.sourceID
            Get
                Return 1
            End Get
        End Property
        Public ReadOnly Property playlistID As Integer Implements IITTrack.playlistID
            Get
                Return If(Owner Is Nothing, 0, Owner.ID)
            End Get
        End Property
        Public ReadOnly Property trackID As Integer Implements IITTrack.trackID
            Get
                Return _DatabaseID
            End Get
        End Property
        Public ReadOnly Property TrackDatabaseID As Integer Implements IITTrack.TrackDatabaseID
            Get
                Return _DatabaseID
            End Get
        End Property
        Public Property Name As String Implements IITTrack.Name
        Public Property Album As String Implements IITTrack.Album
        Public Property Artist As String Implements IITTrack.Artist
        Public Property Composer As String Implements IITTrack.Composer
        Public Property Genre As String Implements IITTrack.Genre
        Public Property DurationSeconds As Integer
        Public ReadOnly Property Duration As Integer Implements IITTrack.Duration
            Get
                Return DurationSeconds
            End Get
        End Property
        Public Property Year As Integer Implements IITTrack.Year
        Public Property TrackNumber As Integer Implements IITTrack.TrackNumber

        Public Sub Delete() Implements IITTrack.Delete
            If Owner IsNot Nothing Then Owner.Items.Remove(Me)
        End Sub
    End Class

    Friend Class TrackCollection
        Implements IITTrackCollection

        Private ReadOnly _Items As List(Of IITTrack)

        Public Sub New(ByVal items As List(Of IITTrack))
            _Items = items
        End Sub

        Public ReadOnly Property Count As Integer Implements IITTrackCollection.Count
            Get
                Return _Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As IITTrack Implements IITTrackCollection.Item
            Get
                Return _Items(index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _Items.GetEnumerator()
        End Function
    End Class

    Friend Class Playlist
        Implements IITUserPlaylist

        Friend ReadOnly Items As New List(Of IITTrack)
        Friend ReadOnly ID As Integer
        Private ReadOnly _App As iTunesAppClass
        Private ReadOnly _Kind As ITPlaylistKind

        Public Sub New(ByVal app As iTunesAppClass, ByVal id As Integer, ByVal kind As ITPlaylistKind, ByVal name As String)
            _App = app
            Me.ID = id
            _Kind = kind
            Me.Name = name
        End Sub

        Public ReadOnly Property Kind As ITPlaylistKind Implements IITPlaylist.Kind
            Get
                Return _Kind
            End Get
        End Property

        Public Property Name As String Implements IITPlaylist.Name

        ''' <summary>
        ''' Total playing time as iTunes shows it, m:ss.
        ''' </summary>
        Public ReadOnly Property Time As String Implements IITPlaylist.Time
            Get
                Dim secs As Integer = Items.Sum(Function(t) t.Duration)
                Return String.Format("{0}:{1:00}", secs \ 60, secs Mod 60)
            End Get
        End Property

        Public ReadOnly Property Tracks As IITTrackCollection Implements IITPlaylist.Tracks
            Get
                Return New TrackCollection(Items)
            End Get
        End Property

        Public Function Search(ByVal searchText As String, ByVal searchFields As ITPlaylistSearchField) As IITTrackCollection Implements IITPlaylist.Search
            Dim hit = Function(s As String) s IsNot Nothing AndAlso s.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) >= 0
            Dim found As New List(Of IITTrack)
            For Each t As IITTrack In Items
                Select Case searchFields
                    Case ITPlaylistSearchField.ITPlaylistSearchFieldAlbums
                        If hit(t.Album) Then found.Add(t)
                    Case ITPlaylistSearchField.ITPlaylistSearchFieldArtists
                        If hit(t.Artist) Then found.Add(t)
                    Case Else
                        If hit(t.Name) OrElse hit(t.Album) OrElse hit(t.Artist) OrElse hit(t.Composer) OrElse hit(t.Genre) Then found.Add(t)
                End Select
            Next
            ' iTunes answers Nothing when nothing matches
            If found.Count = 0 Then Return Nothing
            Return New TrackCollection(found)
        End Function

        Public Function AddTrack(ByVal iTrackToAdd As Object) As IITTrack Implements IITUserPlaylist.AddTrack
            Dim source As IITFileOrCDTrack = DirectCast(iTrackToAdd, IITFileOrCDTrack)
            ' The copy gets a new database ID here, while in iTunes a track added to a playlist
            ' keeps the TrackDatabaseID it has in every playlist.
            Dim copy As New Track(source.Location) With {.Owner = Me, .Name = source.Name, .Album = source.Album, .Artist = source.Artist,
                .Composer = source.Composer, .Genre = source.Genre, .DurationSeconds = source.Duration, .Year = source.Year, .TrackNumber = source.TrackNumber}
            Items.Add(copy)
            Return copy
        End Function

        Public Sub Delete() Implements IITPlaylist.Delete
            _App.Lists.Remove(Me)
        End Sub
    End Class

    Friend Class PlaylistCollection
        Implements IITPlaylistCollection, IITSource

        Private ReadOnly _App As iTunesAppClass

        Public Sub New(ByVal app As iTunesAppClass)
            _App = app
        End Sub

        Public ReadOnly Property Count As Integer Implements IITPlaylistCollection.Count
            Get
                Return _App.Lists.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As IITPlaylist Implements IITPlaylistCollection.Item
            Get
                Return _App.Lists(index - 1)
            End Get
        End Property

        Public ReadOnly Property Playlists As IITPlaylistCollection Implements IITSource.Playlists
            Get
                Return Me
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _App.Lists.GetEnumerator()
        End Function
    End Class

    Public Class iTunesAppClass
        Implements iTunesApp

        Friend ReadOnly Lists As New List(Of Playlist)
        Private _NextPlaylistID As Integer = 1

        Public Sub New()
            Lists.Add(New Playlist(Me, _NextPlaylistID, ITPlaylistKind.ITPlaylistKindLibrary, "Library"))
        End Sub

        Public ReadOnly Property LibrarySource As IITSource Implements IiTunes.LibrarySource
            Get
                Return New PlaylistCollection(Me)
            End Get
        End Property

        Public Function CreatePlaylist(ByVal playlistName As String) As IITPlaylist Implements IiTunes.CreatePlaylist
            _NextPlaylistID += 1
            Dim pl As New Playlist(Me, _NextPlaylistID, ITPlaylistKind.ITPlaylistKindUser, playlistName)
            Lists.Add(pl)
            Return pl
        End Function

        Public Function GetITObjectByID(ByVal sourceID As Integer, ByVal playlistID As Integer, ByVal trackID As Integer, ByVal databaseID As Integer) As Object Implements IiTunes.GetITObjectByID
            ' Only playlistID and databaseID pick the object here, and sourceID and trackID are
            ' ignored, while iTunes uses all four IDs.
            For Each pl As Playlist In Lists
                If pl.ID = playlistID Then
                    Return pl.Items.FirstOrDefault(Function(t) t.TrackDatabaseID = databaseID)
                End If
            Next
            Return Nothing
        End Function
    End Class

End Namespace
