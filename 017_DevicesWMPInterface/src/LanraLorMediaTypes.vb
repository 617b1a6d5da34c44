Imports Remote

''' <summary>
''' One song of a sync-folder library file, as read from its Song element.
''' </summary>
Public Class LanraLorTrack
    Public Album As String
    Public AlbumID As String
    Public Artists As String
    Public Composers As String
    Public Conductors As String
    Public DRMProtected As Boolean
    ''' <summary>
    ''' In seconds.
    ''' </summary>
    Public Duration As Double
    Public Genre As String
    Public ID As String
    Public Location As String
    Public Released As String
    Public Title As String
    Public Track As String
End Class

''' <summary>
''' What the root element of a sync-folder library file says about the library, and the file's path.
''' </summary>
Public Class LanraLorMediaLibraryInfo
    Public ID As String
    Public Name As String
    Public Type As String
    Public Version As String
    Public Path As String
End Class

''' <summary>
''' The playlists read from the sync-folder library files. The list is the library's own, which
''' a rebuild refills, so refreshing has nothing further to read.
''' </summary>
Public Class LanraLorPlaylistCollection
    Inherits PlaylistCollectionBase

    Public Sub New(ByVal Playlists As ArrayList)
        myPlaylists = Playlists
    End Sub

    Public Overrides Sub RefreshPlaylists()
    End Sub

    Public Overrides Function CreatePlaylist(ByVal name As String) As PlaylistBase
        Dim p As New LanraLorPlaylist(name)
        myPlaylists.Add(p)
        Return p
    End Function

    Public Overrides Sub RemovePlaylist(ByVal playlist As PlaylistBase)
        myPlaylists.Remove(playlist)
    End Sub
End Class

''' <summary>
''' Read-only track view over one sync-folder library song (a LanraLorTrack). Setters ignore their
''' value.
''' </summary>
Public Class LanraLorMediaItem
    Inherits MediaItemTrack

    Private _Item As LanraLorTrack

    Public Sub New(ByVal LibID As String, ByVal MediaObj As Object)
        MyBase.New(LibID)
        _Item = DirectCast(MediaObj, LanraLorTrack)
        ServiceType = "iTunes"
    End Sub

    Public Overrides Property Album() As String
        Get
            Return _Item.Album
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property Artists() As String
        Get
            Return _Item.Artists
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property Artwork() As String
        Get
            ' the key the library caches the album's art under
            Return ApplicationGlobals.Globals.MapNameToUniqueID(_Item.AlbumID)
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property Composers() As String
        Get
            Return _Item.Composers
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property Conductors() As String
        Get
            Return _Item.Conductors
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property DRMProtected() As Boolean
        Get
            Return _Item.DRMProtected
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Overrides Property Duration() As Double
        Get
            Return _Item.Duration
        End Get
        Set(ByVal value As Double)
        End Set
    End Property

    Public Overrides Property FileOrStreamURL() As String
        Get
            Return MediaLibraryBase.ConvertMappedDriveToUNCpath(_Item.Location)
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property Genres() As String
        Get
            Return _Item.Genre
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property GetItem() As Object
        Get
            Return _Item
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    Public Overrides Property ID() As Object
        Get
            Return _Item.ID
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    Public Overrides Property Released() As String
        Get
            Return _Item.Released
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property Title() As String
        Get
            Return _Item.Title
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property Track() As String
        Get
            Return _Item.Track
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property Type() As MediaItemTypeEnum
        Get
            ' the same type NowPlaying.GetNowPlayingItem builds this class for
            Return MediaItemTypeEnum.iTunes
        End Get
        Set(ByVal value As MediaItemTypeEnum)
        End Set
    End Property
End Class
