' Keeps a shared registry of media libraries and routes lookups to them, plus playlist collections
' backed by iPod and iTunes data. MediaLibraryDefinition describes one library: its ID, name,
' type, enabled flag, the MediaLibraryBase object, and optional delegates that supply items for
' music services. MediaLibrary holds two shared stores. One is a list of locally built iTunes,
' Windows and iPod libraries, created by CreateMediaLibraryByType and reported through
' NotifyMediaLibraryChanged. The other is a dictionary of music-service definitions, keyed by
' LibraryID, that GetMediaItem, GetNextMediaItem and PrepareMediaItemForPlaying pass to the
' registered delegates. PlaylistCollectionBase keeps an ArrayList of playlist wrappers that each
' subclass rebuilds from its source in RefreshPlaylists.
Imports iTunesLib
Imports SharePodLib.Parsers.iTunesDB


Public Class MediaLibraryDefinition
    ''' <summary>
    ''' These delegate types let a music service supply its own item lookup, next-item and pre-play
    ''' steps; MediaLibrary invokes them by library ID.
    ''' </summary>
    Delegate Function GetMediaItem(ByVal LibraryID As String, ByVal ID As String, ByVal ForceRefresh As Boolean) As MediaItemBase
    Delegate Function GetNextMediaItem(ByVal LibraryID As String, ByVal ID As Object) As MediaItemBase
    Delegate Function PrepareMediaItemForPlay(ByVal mediaItem As MediaItemBase) As MediaItemBase

    Private _Name As String
    Private _ID As String
    Private _Type As Remote.MediaItemTypeEnum
    Private _Library As MediaLibraryBase
    Private _Enabled As Boolean
    Private _IsMusicService As Boolean
    ''' <summary>
    ''' Stays False unless a caller sets it; nothing in this class reads it.
    ''' </summary>
    Private _GetMetaDataFromStream As Boolean = False

    ''' <summary>
    ''' A delegate left as Nothing means the service does not offer that step, and MediaLibrary then
    ''' falls back to returning Nothing, False or the unchanged item.
    ''' </summary>
    Private _MediaItemDeleg As GetMediaItem = Nothing
    Private _GetNextMediaItemDeleg As GetNextMediaItem = Nothing
    Private _PrepareMediaItemForPlayDeleg As PrepareMediaItemForPlay = Nothing

    Private _GroupName As String

    Private _PlayerSettings As Remote.MusicServices.PlayerSettingsEnum


    ''' <summary>
    ''' Only the ID and player settings are set here; name, type, library, enabled flag and group
    ''' are filled in afterwards through the properties, as CreateMediaLibraryByType does.
    ''' </summary>
    Public Sub New(ByVal ID As String, ByVal Settings As Remote.MusicServices.PlayerSettingsEnum)
        _ID = ID
        _PlayerSettings = Settings
    End Sub

    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property

    Public Property GetMetaDataFromStream() As Boolean
        Get
            Return _GetMetaDataFromStream
        End Get
        Set(ByVal value As Boolean)
            _GetMetaDataFromStream = value
        End Set
    End Property

    Public Property GroupName() As String
        Get
            Return _GroupName
        End Get
        Set(ByVal value As String)
            _GroupName = value
        End Set
    End Property

    Public Property IsMusicService() As Boolean
        Get
            Return _IsMusicService
        End Get
        Set(ByVal value As Boolean)
            _IsMusicService = value
        End Set
    End Property

    ''' <summary>
    ''' Music-service definitions are stored under the ID they had when registered, so changing it
    ''' afterwards leaves the dictionary entry under the old key.
    ''' </summary>
    Public Property LibraryID() As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property

    Public Property LibraryName() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property LibraryType() As Remote.MediaItemTypeEnum
        Get
            Return _Type
        End Get
        Set(ByVal value As Remote.MediaItemTypeEnum)
            _Type = value
        End Set
    End Property

    Public Property Library() As MediaLibraryBase
        Get
            Return _Library
        End Get
        Set(ByVal value As MediaLibraryBase)
            _Library = value
        End Set
    End Property

    Public Property MediaItemDeleg() As GetMediaItem
        Get
            Return _MediaItemDeleg
        End Get
        Set(ByVal value As GetMediaItem)
            _MediaItemDeleg = value
        End Set
    End Property

    Public Property GetNextMediaItemDeleg() As GetNextMediaItem
        Get
            Return _GetNextMediaItemDeleg
        End Get
        Set(ByVal value As GetNextMediaItem)
            _GetNextMediaItemDeleg = value
        End Set
    End Property

    Public Property PlayerSettings() As Remote.MusicServices.PlayerSettingsEnum
        Get
            Return _PlayerSettings
        End Get
        Set(ByVal value As Remote.MusicServices.PlayerSettingsEnum)
            _PlayerSettings = value
        End Set
    End Property


    Public Property PrepareMediaItemForPlayDeleg() As PrepareMediaItemForPlay
        Get
            Return _PrepareMediaItemForPlayDeleg
        End Get
        Set(ByVal value As PrepareMediaItemForPlay)
            _PrepareMediaItemForPlayDeleg = value
        End Set
    End Property
End Class

''' <summary>
''' Shared, process-wide registry; every member is Shared, so all callers see the same library lists
''' and event.
''' </summary>
Public Class MediaLibrary
    ''' <summary>
    ''' Fixed IDs given to the aggregated iTunes library and the Windows library, so callers can
    ''' find them by ID without a lookup.
    ''' </summary>
    Public Const WindowsLibraryID As String = "C34072C3-2633-4538-A134-0C499793A8A7"
    Public Const iTunesLibraryID As String = "3694F371-0B6C-484b-9E8F-9E714E4E3834"


    ''' <summary>
    ''' Holds MediaLibraryDefinition entries for local libraries, including disabled ones; the list
    ''' getters filter on Enabled themselves.
    ''' </summary>
    Private Shared MediaLibraryList As New ArrayList
    ''' <summary>
    ''' Music-service definitions, separate from the local list; only GetMediaLibraryDefinitionByID
    ''' looks in both.
    ''' </summary>
    Private Shared _MusicServicesMediaLibraryList As New Dictionary(Of String, MediaLibraryDefinition)

    Private Shared _LanraLorSyncFolder As String

    Private Shared _Artwork As New AlbumCoverArt
    ''' <summary>
    ''' When True, all iTunes libraries are built as one entry under iTunesLibraryID; when False,
    ''' each library in the collection gets its own entry and ID.
    ''' </summary>
    Private Shared _LanraLorSyncAggregate As Boolean = True

    ''' <summary>
    ''' Raised with LibraryAdded when an entry is built or re-enabled, LibraryRemoved when it is
    ''' removed or disabled, and LibraryChanged after an in-place refresh.
    ''' </summary>
    Public Shared Event NotifyMediaLibraryChanged(ByVal MediaLib As MediaLibraryDefinition, ByVal Reason As MediaLibraryChangeReasonEnum)

    Public Shared Property LanraLorSyncAggregate() As Boolean
        Get
            Return _LanraLorSyncAggregate
        End Get
        Set(ByVal value As Boolean)
            _LanraLorSyncAggregate = value
        End Set
    End Property

    Public Shared Property LanraLorSyncFolder() As String
        Get
            Return _LanraLorSyncFolder
        End Get
        Set(ByVal value As String)
            _LanraLorSyncFolder = value
        End Set
    End Property

    Public Shared ReadOnly Property WinLibId() As String
        Get
            Return WindowsLibraryID
        End Get
    End Property

    Public Shared ReadOnly Property iTunesLibId() As String
        Get
            Return iTunesLibraryID
        End Get
    End Property

    Public Shared ReadOnly Property Artwork() As AlbumCoverArt
        Get
            Return _Artwork
        End Get
    End Property

    ''' <summary>
    ''' Returns a new ArrayList, so callers may change it without touching the registry; disabled
    ''' entries are left out.
    ''' </summary>
    Public Shared Function GetMediaLibrarylistByType(ByVal Type As Remote.MediaItemTypeEnum) As ArrayList
        Dim Temp As New ArrayList
        For Each ML As MediaLibraryDefinition In MediaLibraryList
            If ML.Enabled And Type = ML.LibraryType Then
                Temp.Add(ML)
            End If
        Next
        Return Temp
    End Function

    ''' <summary>
    ''' Deregistering first lets a definition replace an earlier one with the same ID; without it
    ''' Dictionary.Add would throw on the duplicate key.
    ''' </summary>
    Public Shared Sub RegisterMusicServicesLibrary(ByVal mlDef As MediaLibraryDefinition)
        DeregisterMusicServicesLibrary(mlDef.LibraryID)
        _MusicServicesMediaLibraryList.Add(mlDef.LibraryID, mlDef)
    End Sub

    Public Shared Sub DeregisterMusicServicesLibrary(ByVal LibID As String)
        If _MusicServicesMediaLibraryList.ContainsKey(LibID) Then _MusicServicesMediaLibraryList.Remove(LibID)
    End Sub

    ''' <summary>
    ''' Only music-service definitions are searched; an unknown ID or a definition without
    ''' MediaItemDeleg yields Nothing.
    ''' </summary>
    Public Shared Function GetMediaItem(ByVal LibID As String, ByVal ID As String, ByVal ForceRefresh As Boolean) As MediaItemBase
        If Not _MusicServicesMediaLibraryList.ContainsKey(LibID) Then Return Nothing
        Dim dfn As MediaLibraryDefinition = _MusicServicesMediaLibraryList(LibID)
        If dfn.MediaItemDeleg IsNot Nothing Then Return dfn.MediaItemDeleg(LibID, ID, ForceRefresh)
        Return Nothing
    End Function

    ''' <summary>
    ''' With no registered service or no pre-play delegate the item passes through unchanged, so
    ''' callers can always use the returned value.
    ''' </summary>
    Public Shared Function PrepareMediaItemForPlaying(ByVal LibID As String, ByVal MediaItem As MediaItemBase) As MediaItemBase
        If Not _MusicServicesMediaLibraryList.ContainsKey(LibID) Then Return MediaItem
        Dim dfn As MediaLibraryDefinition = _MusicServicesMediaLibraryList(LibID)
        If dfn.PrepareMediaItemForPlayDeleg IsNot Nothing Then Return dfn.PrepareMediaItemForPlayDeleg(MediaItem)
        Return MediaItem
    End Function

    ''' <summary>
    ''' The ID argument is not consulted; the answer depends only on whether the library has a
    ''' next-item delegate.
    ''' </summary>
    Public Shared Function IsGetNextMediaItemFunctionAvailable(ByVal LibID As String, ByVal ID As Object) As Boolean
        If Not _MusicServicesMediaLibraryList.ContainsKey(LibID) Then Return False
        Dim dfn As MediaLibraryDefinition = _MusicServicesMediaLibraryList(LibID)
        If dfn.GetNextMediaItemDeleg IsNot Nothing Then Return True
        Return False
    End Function

    Public Shared Function GetNextMediaItem(ByVal LibID As String, ByVal ID As Object) As MediaItemBase
        If Not _MusicServicesMediaLibraryList.ContainsKey(LibID) Then Return Nothing
        Dim dfn As MediaLibraryDefinition = _MusicServicesMediaLibraryList(LibID)
        If dfn.GetNextMediaItemDeleg IsNot Nothing Then Return dfn.GetNextMediaItemDeleg(LibID, ID)
        Return Nothing
    End Function

    ''' <summary>
    ''' Same filtering as GetMediaLibrarylistByType but across all types.
    ''' </summary>
    Public Shared Function GetMediaLibrarylist() As ArrayList
        Dim Temp As New ArrayList
        For Each ML As MediaLibraryDefinition In MediaLibraryList
            If ML.Enabled Then
                Temp.Add(ML)
            End If
        Next
        Return Temp
    End Function
    Public Shared Sub RemoveMediaLibrary(ByVal Type As Remote.MediaItemTypeEnum)
        RemoveMediaLibrary(Type, Nothing)
    End Sub

    ''' <summary>
    ''' Passing LibID as Nothing removes every entry of the type. The loop runs backwards so
    ''' removing an entry does not shift the indexes still to be visited. Each library is closed and
    ''' detached before the event, so handlers receive a definition whose Library is Nothing.
    ''' </summary>
    Public Shared Sub RemoveMediaLibrary(ByVal Type As Remote.MediaItemTypeEnum, ByVal LibID As String)
        Dim Found As Boolean = False
        For i As Integer = MediaLibraryList.Count - 1 To 0 Step -1
            Dim ML As MediaLibraryDefinition = MediaLibraryList.Item(i)
            If ML.LibraryType = Type And (LibID Is Nothing Or String.Equals(LibID, ML.LibraryID)) Then
                ML.Library.Close()
                ML.Library = Nothing
                MediaLibraryList.Remove(ML)
                RaiseEvent NotifyMediaLibraryChanged(ML, MediaLibraryChangeReasonEnum.LibraryRemoved)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Searches only the local list and returns the first match's library; music-service IDs give
    ''' Nothing here.
    ''' </summary>
    Public Shared ReadOnly Property GetMediaLibraryByID(ByVal ID As String) As MediaLibraryBase
        Get
            For Each ML As MediaLibraryDefinition In MediaLibraryList
                If ML.LibraryID = ID Then
                    Return ML.Library
                End If
            Next

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Local entries win over a music-service definition with the same ID because the list is
    ''' searched first.
    ''' </summary>
    Public Shared ReadOnly Property GetMediaLibraryDefinitionByID(ByVal ID As String) As MediaLibraryDefinition
        Get
            For Each ML As MediaLibraryDefinition In MediaLibraryList
                If ML.LibraryID = ID Then
                    Return ML
                End If
            Next
            If _MusicServicesMediaLibraryList.ContainsKey(ID) Then Return _MusicServicesMediaLibraryList(ID)
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' With no match, Nothing becomes the enum's default value, which cannot be told apart from a
    ''' real entry of that type.
    ''' </summary>
    Public Shared ReadOnly Property GetMediaLibraryType(ByVal ID As String) As Remote.MediaItemTypeEnum
        Get
            For Each ML As MediaLibraryDefinition In MediaLibraryList
                If ML.LibraryID = ID Then
                    Return ML.LibraryType
                End If
            Next

            Return Nothing
        End Get
    End Property

    Public Shared Sub RefreshMediaLibrary(ByVal Type As Remote.MediaItemTypeEnum, ByVal LibEnabled As Boolean)
        RefreshMediaLibrary(Type, Nothing, LibEnabled)
    End Sub

    ''' <summary>
    ''' iTunes is always rebuilt from scratch: every iTunes entry is closed and removed, then
    ''' recreated, and LibID is ignored. An iPod entry is replaced through CreateMediaLibraryByType,
    ''' which removes any entry with the same ID. Other types refresh the first matching entry in
    ''' place; if none matches, nothing happens and no event is raised.
    ''' </summary>
    Public Shared Sub RefreshMediaLibrary(ByVal Type As Remote.MediaItemTypeEnum, ByVal LibID As String, ByVal LibEnabled As Boolean)
        Select Case Type
            Case Remote.MediaItemTypeEnum.iTunes
                RemoveMediaLibrary(Remote.MediaItemTypeEnum.iTunes)
                CreateMediaLibraryByType(Remote.MediaItemTypeEnum.iTunes, LibEnabled)
            Case Remote.MediaItemTypeEnum.iPod
                CreateMediaLibraryByType(Type, LibID, LibEnabled)
            Case Else
                For Each ML As MediaLibraryDefinition In MediaLibraryList
                    If ML.LibraryType = Type And (LibID Is Nothing Or String.Equals(LibID, ML.LibraryID)) Then
                        ML.Library.RefreshMediaLibrary()
                        RaiseEvent NotifyMediaLibraryChanged(ML, MediaLibraryChangeReasonEnum.LibraryChanged)
                        Exit For
                    End If
                Next
        End Select
    End Sub


    ''' <summary>
    ''' Only iPod entries are closed and removed here; the iTunes and WM cases do nothing.
    ''' </summary>
    Public Shared Sub Close(ByVal type As Remote.MediaItemTypeEnum)
        Select Case type
            Case Remote.MediaItemTypeEnum.iPod
                RemoveMediaLibrary(Remote.MediaItemTypeEnum.iPod)
            Case Remote.MediaItemTypeEnum.iTunes
            Case Remote.MediaItemTypeEnum.WM

            End Select

    End Sub

    ''' <summary>
    ''' Closes the artwork store and each library but keeps their entries in the list, so lookups
    ''' still return these definitions afterwards.
    ''' </summary>
    Public Shared Sub Close()

        If Not _Artwork Is Nothing Then _Artwork.Close()
        For Each ML As MediaLibraryDefinition In MediaLibraryList
            ML.Library.Close()

        Next
    End Sub

    ''' <summary>
    ''' Applies to every entry of the type, as LibID is Nothing.
    ''' </summary>
    Public Shared Property EnableMediaLibrary(ByVal Type As Remote.MediaItemTypeEnum) As Boolean
        Get
            Return EnableMediaLibrary(Type, Nothing)
        End Get
        Set(ByVal value As Boolean)
            EnableMediaLibrary(Type, Nothing) = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reports the first matching entry and False when there is none. Setting True
    ''' enables matching disabled entries and raises LibraryAdded; only when no entry matches at all
    ''' is a new one built, already enabled. Setting False disables matching entries and raises
    ''' LibraryRemoved but keeps them listed, so enabling them again needs no rebuild.
    ''' </summary>
    Public Shared Property EnableMediaLibrary(ByVal Type As Remote.MediaItemTypeEnum, ByVal LibID As String) As Boolean
        Get
            For Each ML As MediaLibraryDefinition In MediaLibraryList
                If ML.LibraryType = Type And (LibID Is Nothing Or String.Equals(LibID, ML.LibraryID)) Then
                    Return ML.Enabled
                End If
            Next
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Dim Found As Boolean = False
                Dim oneFound As Boolean = False
                For Each ML As MediaLibraryDefinition In MediaLibraryList
                    If ML.LibraryType = Type And (LibID Is Nothing Or String.Equals(LibID, ML.LibraryID)) Then
                        oneFound = True
                        If ML.Enabled = False Then
                            Found = True
                            ML.Enabled = True
                            RaiseEvent NotifyMediaLibraryChanged(ML, MediaLibraryChangeReasonEnum.LibraryAdded)
                        End If
                    End If

                Next
                If Not oneFound Then
                    CreateMediaLibraryByType(Type, LibID, True)
                End If
            Else
                Dim Found As Boolean = False
                For Each ML As MediaLibraryDefinition In MediaLibraryList
                    If ML.LibraryType = Type And (LibID Is Nothing Or String.Equals(LibID, ML.LibraryID)) Then
                        If ML.Enabled Then
                            ML.Enabled = False
                            Found = True
                            RaiseEvent NotifyMediaLibraryChanged(ML, MediaLibraryChangeReasonEnum.LibraryRemoved)
                        End If
                    End If
                Next
            End If
        End Set
    End Property

    Private Shared Sub CreateMediaLibraryByType(ByVal Type As Remote.MediaItemTypeEnum, ByVal LibEnabled As Boolean)
        CreateMediaLibraryByType(Type, Nothing, LibEnabled)

    End Sub

    ''' <summary>
    ''' Each branch adds the definition to the list before building it, so lookups by ID find the
    ''' entry while it builds, and raises the event only after the build.
    ''' </summary>
    Private Shared Sub CreateMediaLibraryByType(ByVal Type As Remote.MediaItemTypeEnum, ByVal LibID As String, ByVal LibEnabled As Boolean)
        Select Case Type
            Case Remote.MediaItemTypeEnum.iTunes
                LanraLor.AppStatusNotification.NotifyAppStatus.Update("Building iTunes Media Library", 0)
                Dim L As MediaLibraryDefinition = Nothing
                ' An empty collection adds no entry, yet the completion status at 100 is still
                ' reported.
                Dim libCollection As ArrayList = LanraLorMediaLibrary.GetLibraryCollection("iTunes")
                If libCollection.Count > 0 Then
                    If _LanraLorSyncAggregate Then
                        ' Aggregated mode: one entry under the fixed iTunes ID, built from all
                        ' iTunes libraries by BuildMediaLibrary("iTunes").
                        L = New MediaLibraryDefinition(iTunesLibraryID, Remote.MusicServices.PlayerSettingsEnum.DiscBasedSettings)
                        With L
                            .Library = New LanraLorMediaLibrary
                            .LibraryName = "iTunes Music"
                            .LibraryType = Remote.MediaItemTypeEnum.iTunes
                            .Enabled = LibEnabled
                            .GroupName = "Disc Music"
                        End With
                        MediaLibraryList.Add(L)

                        L.Library.BuildMediaLibrary("iTunes")
                        RaiseEvent NotifyMediaLibraryChanged(L, MediaLibraryChangeReasonEnum.LibraryAdded)
                    Else
                        ' Per-library mode: each collection item becomes its own entry, keyed by
                        ' that library's ID and built from its path. Two items give two entries
                        ' and two LibraryAdded events.
                        For Each libInfo As LanraLorMediaLibraryInfo In libCollection
                            L = New MediaLibraryDefinition(libInfo.ID, Remote.MusicServices.PlayerSettingsEnum.DiscBasedSettings)
                            With L
                                .Library = New LanraLorMediaLibrary
                                .LibraryID = libInfo.ID
                                .LibraryName = libInfo.Name
                                .LibraryType = Remote.MediaItemTypeEnum.iTunes
                                .Enabled = LibEnabled
                                .GroupName = "Disc Music"
                            End With
                            MediaLibraryList.Add(L)

                            DirectCast(L.Library, Devices.WMPInterface.LanraLorMediaLibrary).BuildMediaLibraryByPath(libInfo.Path, "iTunes")
                            RaiseEvent NotifyMediaLibraryChanged(L, MediaLibraryChangeReasonEnum.LibraryAdded)
                        Next
                    End If
                End If
                LanraLor.AppStatusNotification.NotifyAppStatus.Update("Completed Building iTunes Media Library", 100)
            Case Remote.MediaItemTypeEnum.WM
                LanraLor.AppStatusNotification.NotifyAppStatus.Update("Building Windows Media Library", 0)
                ' The Windows library always uses the fixed WindowsLibraryID, and
                ' BuildMediaLibrary is passed Nothing.
                Dim L As MediaLibraryDefinition = New MediaLibraryDefinition(WindowsLibraryID, Remote.MusicServices.PlayerSettingsEnum.DiscBasedSettings)
                With L
                    .Library = New WMMediaLibrary
                    .LibraryName = "Windows Music"
                    .LibraryType = Remote.MediaItemTypeEnum.WM
                    .Enabled = LibEnabled
                    .GroupName = "Disc Music"
                End With
                MediaLibraryList.Add(L)
                L.Library.BuildMediaLibrary(Nothing)
                RaiseEvent NotifyMediaLibraryChanged(L, MediaLibraryChangeReasonEnum.LibraryAdded)
                LanraLor.AppStatusNotification.NotifyAppStatus.Update("Completed Building Windows Media Library", 100)
            Case Remote.MediaItemTypeEnum.iPod
                ' An iPod entry needs a device ID; with LibID Nothing this branch adds nothing and
                ' reports no status.
                If Not LibID Is Nothing Then
                    LanraLor.AppStatusNotification.NotifyAppStatus.Update("Building iPod Media Library", 0)
                    ' An entry already listed for this device is closed and replaced, not kept
                    ' beside the new one.
                    RemoveMediaLibrary(Type, LibID)
                    Dim L As MediaLibraryDefinition = New MediaLibraryDefinition(LibID, Remote.MusicServices.PlayerSettingsEnum.DiscBasedSettings)
                    With L
                        .Library = New iPodMediaLibrary(LibID)
                        .LibraryName = "iPod Music"
                        .LibraryType = Remote.MediaItemTypeEnum.iPod
                        .Enabled = LibEnabled
                        .GroupName = "iPod Music"
                    End With
                    MediaLibraryList.Add(L)

                    L.Library.BuildMediaLibrary(Nothing)
                    ' The generic name set above is replaced after the build with the name the
                    ' iPod library reports, so the event carries the device's name.
                    L.LibraryName = DirectCast(L.Library, iPodMediaLibrary).Name
                    RaiseEvent NotifyMediaLibraryChanged(L, MediaLibraryChangeReasonEnum.LibraryAdded)

                    LanraLor.AppStatusNotification.NotifyAppStatus.Update("Building iPod Media Library", 100)
                End If

        End Select
    End Sub


End Class

''' <summary>
''' Keeps the wrappers in myPlaylists; subclasses fill it in RefreshPlaylists and keep it current in
''' CreatePlaylist and RemovePlaylist.
''' </summary>
Public MustInherit Class PlaylistCollectionBase
    Protected myPlaylists As ArrayList

    Public MustOverride Sub RefreshPlaylists()
    Public MustOverride Function CreatePlaylist(ByVal name As String) As PlaylistBase
    Public MustOverride Sub RemovePlaylist(ByVal playlist As PlaylistBase)

    Public Sub New()
        myPlaylists = New ArrayList()
    End Sub

    ''' <summary>
    ''' Returns the live list itself, so changes made by a caller change the collection.
    ''' </summary>
    Public ReadOnly Property GetMyPlaylists() As ArrayList
        Get
            Return myPlaylists
        End Get
    End Property

    ''' <summary>
    ''' Matches names by case-insensitive prefix: filter "Ro" keeps "rock mix" and "Road Trip" but
    ''' not "Metro". A Nothing filter returns the live list rather than a copy.
    ''' </summary>
    Public ReadOnly Property GetMyPlaylists(ByVal filter As String) As ArrayList
        Get
            Dim Temp As New ArrayList()
            If filter Is Nothing Then
                Return myPlaylists
            Else
                filter = filter.ToLower
                For Each p As PlaylistBase In myPlaylists
                    If p.Name.ToLower.StartsWith(filter) Then
                        Temp.Add(p)
                    End If
                Next
                Return Temp
            End If
        End Get
    End Property

    ''' <summary>
    ''' Case-insensitive whole-name match; when names repeat, the first one in list order wins.
    ''' </summary>
    Public Overridable Function GetByName(ByVal name As String) As PlaylistBase
        For Each p As PlaylistBase In myPlaylists
            If String.Compare(p.Name, name, True) = 0 Then
                Return p
            End If
        Next
        Return Nothing
    End Function
End Class

Partial Public Class iPodPlaylistCollection
    Inherits PlaylistCollectionBase

    ''' <summary>
    ''' Set from the master playlist's name on each refresh and reset to Nothing first, so it stays
    ''' Nothing if the device lists no master playlist.
    ''' </summary>
    Public iPodName As String

    ''' <summary>
    ''' The library must be stored before RefreshPlaylists, which reads it to enumerate the device's
    ''' playlists.
    ''' </summary>
    Public Sub New(ByVal iPodLib As Devices.WMPInterface.iPodMediaLibrary)

        _iPodML = iPodLib
        RefreshPlaylists()
    End Sub

    ''' <summary>
    ''' The new wrapper is added to the local list right away, so it shows up without a refresh.
    ''' </summary>
    Public Overrides Function CreatePlaylist(ByVal name As String) As PlaylistBase
        Dim p As New iPodPlaylist(_iPodML, name)
        myPlaylists.Add(p)
        Return p
    End Function

    ''' <summary>
    ''' Rebuilds from the device on each call. Playlists with no tracks are skipped, including a
    ''' master playlist with none, so a newly created empty playlist disappears after the next
    ''' refresh.
    ''' </summary>
    Public Overrides Sub RefreshPlaylists()
        myPlaylists.Clear()
        iPodName = Nothing
        For Each pl As Playlist In _iPodML.iPod.Playlists
            If pl.IsMaster Then iPodName = pl.Name
            If pl.TrackCount > 0 Then
                myPlaylists.Add(New iPodPlaylist(_iPodML, pl.Name))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only the local wrapper is dropped. DirectCast throws InvalidCastException for any other
    ''' PlaylistBase type, and a playlist not in the list is ignored.
    ''' </summary>
    Public Overrides Sub RemovePlaylist(ByVal playlist As PlaylistBase)
        myPlaylists.Remove(DirectCast(playlist, iPodPlaylist))
    End Sub


End Class

''' <summary>
''' Every instance shares one iTunes COM object and one playlist collection, created by the first
''' constructor that runs.
''' </summary>
Public Class iTunesPlaylistCollection
    Inherits PlaylistCollectionBase

    Private Shared _iTunesApp As iTunesApp   'only one instance of iTunes
    Private Shared _iTunesPlaylists As IITPlaylistCollection
    Private Shared _UniquePlaylist As Integer
    ''' <summary>
    ''' The library source's playlist collection is kept only if it holds at least one user
    ''' playlist. If none does, _iTunesPlaylists stays Nothing and refreshes give an empty list. The
    ''' constructor does not fill myPlaylists, so callers must call RefreshPlaylists.
    ''' </summary>
    Public Sub New()
        Try
            If _iTunesApp Is Nothing Then
                _iTunesApp = New iTunesAppClass()
                With _iTunesApp.LibrarySource
                    For i As Integer = 1 To .Playlists.Count
                        If .Playlists(i).Kind = ITPlaylistKind.ITPlaylistKindUser Then
                            _iTunesPlaylists = .Playlists
                            Exit For
                        End If
                    Next
                End With
            End If



        Catch ex As Exception
            ' Errors are traced and swallowed, so construction always completes; a failure after
            ' the iTunes object is assigned is not retried by later instances.
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error in building iTunes Playlist Collection: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' COM collections are indexed from 1, so the loop runs 1 to Count. Only user-kind playlists
    ''' are wrapped, which skips the library and other built-in kinds.
    ''' </summary>
    Public Overrides Sub RefreshPlaylists()
        myPlaylists.Clear()
        If Not _iTunesPlaylists Is Nothing Then
            With _iTunesPlaylists
                For i As Integer = 1 To _iTunesPlaylists.Count
                    If .Item(i).Kind = ITPlaylistKind.ITPlaylistKindUser Then
                        myPlaylists.Add(New iTunesPlaylist(_iTunesApp, .Item(i)))
                    End If
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Expects the shared iTunes object to exist. Returns Nothing when iTunes creates no playlist;
    ''' otherwise the wrapper is added to the local list at once.
    ''' </summary>
    Public Overrides Function CreatePlaylist(ByVal name As String) As PlaylistBase
        Dim p As iTunesPlaylist = Nothing
        Dim iTunesP As IITPlaylist = _iTunesApp.CreatePlaylist(name)

        If Not iTunesP Is Nothing Then
            p = New iTunesPlaylist(_iTunesApp, iTunesP)
            myPlaylists.Add(p)
        End If

        Return p
    End Function

    ''' <summary>
    ''' The wrapper leaves the local list before the iTunes playlist is deleted; the argument must
    ''' be an iTunesPlaylist for the cast to succeed.
    ''' </summary>
    Public Overrides Sub RemovePlaylist(ByVal playlist As PlaylistBase)
        myPlaylists.Remove(playlist)
        DirectCast(playlist, iTunesPlaylist).GetIITPlaylist.delete()
    End Sub
End Class
