' Builds and serves a browsable tree over the music libraries, radio bands, internet music
' services and global playlists that the matrix's audio sources can play, and turns a chosen entry
' into tuner commands or now-playing entries. The constructor makes a fixed root with its service
' children. NotifyMediaLibraryChanged adds or drops libraries reported by the music-service layer.
' RefreshFolders fills deeper folders on demand, whenever FoldersNeedRefreshing finds them empty,
' stale or flagged. Every node is registered by ID in NavigateGlobals.LookupNavigationItem, and
' every search result is parked in NavigateGlobals.SearchResults under a fresh GUID, which is how
' later browse, search and play calls find their starting point. Playable tracks and stations
' carry IDs of the form position-hyphen-media ID, which the play methods decode back into a
' library and an item.
Imports System.IO
Imports System.Linq
Imports System.Configuration
Imports Devices
Imports Devices.AVMatrixSwitch
Imports Devices.WMPInterface
Imports LanraLorUtilities
Imports Remote.MusicServices.MSBase
Imports Remote
Imports Remote.MusicServices
Imports RadioLibrary

''' <summary>
''' The tree itself lives in the shared NavigateGlobals tables. Each instance keeps its own caches
''' beside it: the per-source Favorites nodes, the list of library positions used in encoded IDs,
''' and the global playlist change flag.
''' </summary>
Public Class MediaServicesNavigation
    Private Items As New Dictionary(Of Guid, NavigateListItem)
    ''' <summary>
    ''' Filled once in the constructor, with one entry for each media type listed there. The keys
    ''' are the enum values widened to Integer.
    ''' </summary>
    Private DefaultCoverArt As New Dictionary(Of Integer, Artwork)       ' key = media item type
    ''' <summary>
    ''' Caches the one Favorites node made for each tuner source. Repeated browses of the same
    ''' source then reuse a single navigation ID instead of registering a new node each time.
    ''' </summary>
    Private SourceFavorites As New Dictionary(Of String, NavigateListItem)   ' key = source GUID

    ''' <summary>
    ''' Source of the global playlists. RefreshFolders lists them from here,
    ''' BuildMediaItemListForLanraLorPlaylist expands their stored selections, and
    ''' CreateSelectionListFromCollection plays one by its ID.
    ''' </summary>
    Private globalPlaylists As New CTPlaylists
    ''' <summary>
    ''' Starts True, so the first browse of the global playlist node builds its children.
    ''' CTPlaylistsChangedEventHandler sets it again on every change notice, and
    ''' FoldersNeedRefreshing clears it when it reports the change.
    ''' </summary>
    Private globalPlaylistsChanged As Boolean = True

    ''' <summary>
    ''' Positions line up with the parallel arrays below. Index 0 is the root node, 1 the global
    ''' playlist node, and 2 to 6 the five radio band nodes in the order of MediaServiceType. The
    ''' band IDs also serve as the library IDs of their stations, so a station's encoded ID points
    ''' back to its band node.
    ''' </summary>
    Public Shared WellKnownGUIDs() As String = New String() {"00000000-0000-0000-0000-000000000000", "92D1282D-3D88-4ef9-99EC-5C063A12E53B", _
                                                      "27F7C382-45AB-47e0-8622-11E4837FC25B", "556DDA69-6898-4deb-8A1B-7DE6C6FC2040", _
                                                      "CE6E19FC-4DDC-4487-B09F-D3A7441DFAE6", "5EF72201-5BFB-4449-A29C-4E199540ADE8", "28E5D2C4-7549-4655-A78B-E480135693A6", _
                                                      "35A7C340-AEF0-438b-9F71-6296E836DC62"}
    ''' <summary>
    ''' Holds library IDs in the order in which CreateMediaServiceRootItem first registered them. An
    ''' ID's position here is the number that EncodeLibraryAndMediaItemID puts before the hyphen.
    ''' Entries are only ever appended, so a position stays valid for the life of the instance, even
    ''' after its library has been removed from the tree.
    ''' </summary>
    Private MediaItemLibID As New List(Of String)

    ''' <summary>
    ''' A configuration key of the same name can replace this default, which the constructor reads.
    ''' </summary>
    Private MaxSearchItemsForSingleService As Integer = 50
    ''' <summary>
    ''' Per-library cap that SearchLibsForMediaItems uses instead of the caller's MaxItems whenever
    ''' more than one library is searched. A configuration key of the same name overrides it.
    ''' </summary>
    Private MaxSearchItemsPerService As Integer = 10

    ' lists to build the initial nodes if the tree
    Public MediaServicesNames() As String = New String() {"All Music", "LanraLor Playlists", "AM Radio", "DAB Radio", "FM Radio", "Sirius Radio", "XM Radio"}
    ''' <summary>
    ''' The four arrays are read by the same index together with WellKnownGUIDs. Entry i gives the
    ''' display name, media type, Type attribute and group name of the node built for
    ''' WellKnownGUIDs(i). Index 0 is the root, and its Other type is what makes
    ''' CreateMediaServiceRootItem build it as the root.
    ''' </summary>
    Public MediaServiceType() As MediaItemTypeEnum = New MediaItemTypeEnum() {MediaItemTypeEnum.Other, MediaItemTypeEnum.globalPlaylists, MediaItemTypeEnum.AM, MediaItemTypeEnum.DAB, MediaItemTypeEnum.FM, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.XM}
    Public MediaServiceTypeAttributes() As String = New String() {"Root", "LanraLorPlaylists", "Service", "Service", "Service", "Service", "Service"}
    Public MediaServiceGroupName() As String = New String() {"Root", "Other", "Tuner", "Tuner", "Tuner", "Tuner", "Tuner"}

    ''' <summary>
    ''' Shared event carrying a library ID. Refresh and RefreshByMediaType raise it so that the
    ''' application can reload that library.
    ''' </summary>
    Public Shared Event refreshLibraryEvent(ByVal MediaLibraryID As String)

    ''' <summary>
    ''' Builds the fixed part of the tree before hooking any event. Library and source notifications
    ''' handled later therefore find NavigateGlobals.Root already in place.
    ''' </summary>
    Public Sub New()
        Dim i As Integer

        ' The root must be created and stored first. CreateMediaServiceRootItem reads
        ' NavigateGlobals.Root as the parent of every non-root node, so only the children built in
        ' the loop below get it as ParentItem.
        NavigateGlobals.Root = CreateMediaServiceRootItem(0, MediaServiceType(0))
        NavigateGlobals.LookupNavigationItem.Add(WellKnownGUIDs(0), NavigateGlobals.Root)

        ' build 2nd level items under the root item
        Dim mNavItem As NavigateListItem = Nothing
        ' Starts at 1, because index 0 is the root itself. With seven names this adds six
        ' children, and each ID lands at the same position in MediaItemLibID as in WellKnownGUIDs.
        ' The FM band, for example, is position 4 in both, so its stations encode as
        ' 4-hyphen-station ID.
        For i = 1 To MediaServicesNames.Length - 1
            mNavItem = CreateMediaServiceRootItem(i, MediaServiceType(i))
            NavigateGlobals.Root.ContainedItems.Add(mNavItem)
            NavigateGlobals.LookupNavigationItem.Add(mNavItem.ID, mNavItem)
        Next

        ' The four handlers keep the tree current. Music-service start-up and library changes add,
        ' refresh or remove service nodes, a replaced source device loses its cached node, and a
        ' global playlist change marks that node for rebuilding.
        AddHandler Remote.MusicServices.MSManager.MusicServicesInitCompleteEvent, AddressOf MusicServicesInitCompleteEventHandler
        AddHandler Remote.MusicServices.MSBase.MediaLibraryChangeEvent, AddressOf MediaLibraryChangeEventHandler
        AddHandler AVSource.NotifySourceDeviceChanged, AddressOf SourceDeviceChangedEventHandler
        AddHandler CTPlaylists.NotifyCTPlaylistChanged, AddressOf CTPlaylistsChangedEventHandler

        ' A key present in the application settings replaces the default. CInt throws on a
        ' non-numeric value, which would stop construction at this point.
        If ConfigurationManager.AppSettings.Item("MaxSearchItemsPerService") IsNot Nothing Then MaxSearchItemsPerService = CInt(ConfigurationManager.AppSettings.Item("MaxSearchItemsPerService"))
        If ConfigurationManager.AppSettings.Item("MaxSearchItemsForSingleService") IsNot Nothing Then MaxSearchItemsForSingleService = CInt(ConfigurationManager.AppSettings.Item("MaxSearchItemsForSingleService"))

        ' Default artwork is prepared once for each of these media types. The Other and global
        ' playlist types get no entry.
        DefaultCoverArt.Add(MediaItemTypeEnum.Unknown, getDefaultArtworkByType(MediaItemTypeEnum.Unknown))
        DefaultCoverArt.Add(MediaItemTypeEnum.AM, getDefaultArtworkByType(MediaItemTypeEnum.AM))
        DefaultCoverArt.Add(MediaItemTypeEnum.DAB, getDefaultArtworkByType(MediaItemTypeEnum.DAB))
        DefaultCoverArt.Add(MediaItemTypeEnum.FM, getDefaultArtworkByType(MediaItemTypeEnum.FM))
        DefaultCoverArt.Add(MediaItemTypeEnum.iNetRadio, getDefaultArtworkByType(MediaItemTypeEnum.iNetRadio))
        DefaultCoverArt.Add(MediaItemTypeEnum.iPod, getDefaultArtworkByType(MediaItemTypeEnum.iPod))
        DefaultCoverArt.Add(MediaItemTypeEnum.iTunes, getDefaultArtworkByType(MediaItemTypeEnum.iTunes))
        DefaultCoverArt.Add(MediaItemTypeEnum.Sirius, getDefaultArtworkByType(MediaItemTypeEnum.Sirius))
        DefaultCoverArt.Add(MediaItemTypeEnum.WindowsMedia, getDefaultArtworkByType(MediaItemTypeEnum.WindowsMedia))
        DefaultCoverArt.Add(MediaItemTypeEnum.XM, getDefaultArtworkByType(MediaItemTypeEnum.XM))
    End Sub

    ''' <summary>
    ''' Answers a browse of the root with one entry per service node currently under it, including
    ''' libraries added later by NotifyMediaLibraryChanged. The entries are the nodes' own
    ''' collection objects, not copies. No paging is applied, so TotalItemsAvailable equals the
    ''' entry count.
    ''' </summary>
    Private Function GetMediaCollectionForAllServices() As MediaCollection
        Dim mc As New MediaCollection
        Dim rootItem As NavigateListItem

        With mc
            .AllowAddToQueue = False
            .AllowSelect = False
            .ID = NavigateGlobals.Root.ID
            .Name = NavigateGlobals.Root.CollectionItem.Name
        End With

        mc.MediaCollections = New List(Of MediaCollection)
        For Each rootItem In NavigateGlobals.Root.ContainedItems
            mc.MediaCollections.Add(rootItem.CollectionItem)
        Next

        ' MusicServiceItemComparer decides the display order, so the order of the root's child
        ' list does not matter here.
        mc.MediaCollections.Sort(New MusicServiceItemComparer)
        mc.TotalItemsAvailable = mc.MediaCollections.Count
        Return mc
    End Function

    ''' <summary>
    ''' Scans the current matrix's sources in order and hands the first one whose GUID string
    ''' compares equal to GetMediaCollectionForSource. It returns Nothing when no matrix is loaded
    ''' or no source matches. CompareTo is case-sensitive, so the caller must pass the GUID in the
    ''' same form that Guid.ToString produces.
    ''' </summary>
    Public Function GetMediaCollectionForSourceByGUID(ByVal SourceGUID As String) As MediaCollection
        If CurrentMatrix.Matrix IsNot Nothing Then
            For i = 0 To CurrentMatrix.Matrix.NumberOfSources.Value - 1
                If SourceGUID.CompareTo(CurrentMatrix.Matrix.Sources(i).GUID.ToString) = 0 Then
                    Return GetMediaCollectionForSource(CurrentMatrix.Matrix.Sources(i))
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' MediaItem2 form of the source menu, built by GetMediaCollectionForSource. A Nothing source
    ''' returns Nothing.
    ''' </summary>
    Public Function GetMediaCollectionForSource2(ByVal Source As AVSource) As MediaItem2
        Dim MediaItemCollection As MediaCollection = GetMediaCollectionForSource(Source)
        Return ConvertMediaCollectionToMediaItem2(MediaItemCollection, Nothing)
    End Function

    ''' <summary>
    ''' Builds the top-level menu for one audio source: a Favorites entry for tuners, then one entry
    ''' per service node whose media type fits the source. The fitting types are collected as a bit
    ''' mask in mType. A node is listed when its MediaItemType shares a bit with that mask and, if a
    ''' music service owns it, that service reports itself available for this source. A source type
    ''' not named in the Select leaves mType at zero, so no service node passes and only a tuner's
    ''' Favorites entry remains.
    ''' </summary>
    Public Function GetMediaCollectionForSource(ByVal Source As AVSource) As MediaCollection
        Dim mc As MediaCollection
        Dim mType As MediaItemTypeEnum
        Dim nItem As NavigateListItem

        If Source IsNot Nothing Then
            ' determin the MediaViewType for the selected source/device
            Select Case Source.SourceType.Value
                ' Player and streamer source types accept the track libraries and the global
                ' playlists. Only the player type additionally accepts internet radio.
                Case SourceTypeDef.BarixExstreamer
                    mType = MediaItemTypeEnum.WindowsMedia Or MediaItemTypeEnum.iTunes Or MediaItemTypeEnum.iPod Or MediaItemTypeEnum.globalPlaylists
                Case SourceTypeDef.RussoundAMFMTuner, SourceTypeDef.NuvoAMFMTuner, SourceTypeDef.XantechAMFMTuner
                    mType = MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM
                Case SourceTypeDef.RussoundXMTuner, SourceTypeDef.NuvoXMTuner
                    mType = MediaItemTypeEnum.XM
                Case SourceTypeDef.NuvoAMFM_T2SR
                    mType = MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM
                    ' These tuner types widen the mask with optional bands. The cast to
                    ' AVSource_Tuner needs the source object to be of that class. Example: a
                    ' DAB-capable tuner with EnableDAB set gets AM Or FM Or DAB, and with it
                    ' cleared gets only AM Or FM.
                    If CType(Source, AVSource_Tuner).EnableSirius.Value Then
                        mType = mType Or MediaItemTypeEnum.Sirius
                    End If
                Case SourceTypeDef.RussoundSIRIUSTuner, SourceTypeDef.NuvoSirius_T2SR
                    mType = MediaItemTypeEnum.Sirius
                Case SourceTypeDef.NuvoDABTuner
                    mType = MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM
                    If CType(Source, AVSource_Tuner).EnableDAB.Value Then
                        mType = mType Or MediaItemTypeEnum.DAB
                    End If
                Case SourceTypeDef.Onkyo_T4555, SourceTypeDef.ArcamT32, SourceTypeDef.Cambridge650T
                    mType = MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM
                    If CType(Source, AVSource_Tuner).EnableXM.Value Then
                        mType = mType Or MediaItemTypeEnum.XM
                    End If
                    If CType(Source, AVSource_Tuner).EnableSirius.Value Then
                        mType = mType Or MediaItemTypeEnum.Sirius
                    End If
                    If CType(Source, AVSource_Tuner).EnableDAB.Value Then
                        mType = mType Or MediaItemTypeEnum.DAB
                    End If
                Case SourceTypeDef.WMPDevice
                    mType = MediaItemTypeEnum.WindowsMedia Or MediaItemTypeEnum.iTunes Or MediaItemTypeEnum.iPod Or MediaItemTypeEnum.globalPlaylists Or MediaItemTypeEnum.iNetRadio
            End Select

            ' lookup the ListNavigationItem for the source
            nItem = NavigateGlobals.LookupNavigationItem(Source.GUID.ToString)
            ' The first browse of a source creates a navigation node keyed by its GUID. Its
            ' SourceLevel view type is what sends later requests for this ID back through
            ' GetMediaCollectionForSourceByGUID.
            If nItem Is Nothing Then
                ' there is no list navigation item for this source, create it
                nItem = New NavigateListItem
                With nItem
                    .ID = Source.GUID.ToString
                    .MediaItemType = MediaItemTypeEnum.Other
                    .MediaViewType = MediaViewTypeEnum.SourceLevel
                    .ContainsFolders = True
                End With

                ' add the new source navigation item to the lookup table
                NavigateGlobals.LookupNavigationItem.Add(Source.GUID.ToString, nItem)
            End If

            ' build a new mediaCollection for the AVSource ID
            mc = New MediaCollection
            ' The menu collection is rebuilt on every call, so feature flags and service
            ' availability are always read fresh.
            With mc
                .AllowAddToQueue = False
                .AllowSelect = False
                .ID = Source.GUID.ToString
                .MediaCollections = New List(Of MediaCollection)
                'create a fake Media Collection Object for the Root Item
                .Name = Source.DisplayName.Value
                .Attributes = New List(Of KeyValueElem)
                .Attributes.Add(CreateKeyValueElem("Type", "Source"))
            End With

            ' Only tuner sources get a Favorites entry, and it is placed ahead of the service
            ' entries before sorting.
            If Source.IsTunerDevice Then
                ' create radio favorites item for the source, some extra code to create the 1st radio favorites in the list
                Dim rfav As NavigateListItem = Nothing
                ' Only the first browse of a given tuner creates its Favorites node. The node gets
                ' a fresh GUID as its ID, the AM band's well-known ID as its library and the AM
                ' media type. AddCollectionItemToNavigationList registers it in the lookup table.
                If Not SourceFavorites.TryGetValue(Source.GUID.ToString, rfav) Then
                    rfav = AddCollectionItemToNavigationList(Nothing, WellKnownGUIDs(2), "Favorites", MediaItemTypeEnum.AM, MediaViewTypeEnum.ViewByFavorites, False, False, True)
                    SourceFavorites.Add(Source.GUID.ToString, rfav)
                End If
                ' Tag is overwritten on every call with the current mask, so it reflects the
                ' source's band flags as of the latest browse.
                rfav.Tag = mType
                mc.MediaCollections.Add(rfav.CollectionItem)
            End If

            Dim mediaServiceRoot As NavigateListItem
            For Each mediaServiceRoot In NavigateGlobals.Root.ContainedItems
                If (mediaServiceRoot.MediaItemType And mType) <> 0 Then
                    Dim musicServiceAvailable As Boolean = True
                    ' When no music service owns the node's library, musicServiceAvailable stays
                    ' True and the node is listed on the mask test alone.
                    Dim ms As MSBase = MSManager.GetMusicServiceByItemID(mediaServiceRoot.LibID)
                    If ms IsNot Nothing Then
                        musicServiceAvailable = ms.IsMusicServiceAvailableForSourceID(Source.SourceID.Value)
                    End If
                    If musicServiceAvailable = True Then
                        ' A fresh collection holding five copied fields is listed instead of the
                        ' service node's own object. The per-source menu therefore carries no
                        ' attributes, and changes made to it do not reach the shared tree.
                        Dim collectionItem As New MediaCollection
                        With collectionItem
                            Dim old As MediaCollection = mediaServiceRoot.CollectionItem
                            .AllowAddToQueue = old.AllowAddToQueue
                            .AllowSelect = old.AllowSelect
                            .ID = old.ID
                            .Name = old.Name
                            .GroupName = old.GroupName
                        End With
                        mc.MediaCollections.Add(collectionItem)
                    End If
                End If
            Next
            ' Sorting is applied after the Favorites entry was added, so its position follows the
            ' comparer rather than insertion order.
            mc.MediaCollections.Sort(New MusicServiceItemComparer)
            mc.TotalItemsAvailable = mc.MediaCollections.Count
            Return mc
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' When a source object is replaced, its old GUID entry is dropped from the lookup table. The
    ''' next GetMediaCollectionForSource call for the new object then creates a fresh SourceLevel
    ''' node. SourceFavorites is keyed separately and is left as it is.
    ''' </summary>
    Public Sub SourceDeviceChangedEventHandler(ByVal sender As Devices.BaseObjects.BaseObject, ByVal e As SourceDeviceChangedEvent)
        Dim item As NavigateListItem = NavigateGlobals.LookupNavigationItem(CType(e.OldObject, BaseObjects.BaseObject).GUID.ToString)
        If item IsNot Nothing Then
            ' the source has changed, remove the old source from the navigation table
            NavigateGlobals.LookupNavigationItem.Remove(CType(e.OldObject, BaseObjects.BaseObject).GUID.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Replays every library the music-service manager knows as a LibraryAdded notice.
    ''' NotifyMediaLibraryChanged skips IDs already in the lookup table, so running this more than
    ''' once adds no duplicates.
    ''' </summary>
    Public Sub MusicServicesInitCompleteEventHandler(ByVal sender As Remote.MusicServices.MSManager, ByVal e As System.EventArgs)
        For Each d As Devices.WMPInterface.MediaLibraryDefinition In sender.GetMusicServicesLibraries()
            NotifyMediaLibraryChanged(d, Devices.WMPInterface.MediaLibraryChangeReasonEnum.LibraryAdded)
        Next
    End Sub

    ''' <summary>
    ''' Forwards a single library change from any music service to the shared handler.
    ''' </summary>
    Public Sub MediaLibraryChangeEventHandler(ByVal Sender As Remote.MusicServices.MSBase, ByVal e As Remote.MusicServices.MediaLibraryChangeEventArgs)
        NotifyMediaLibraryChanged(e.MediaLib, e.Reason)
    End Sub

    ''' <summary>
    ''' Keeps the second tree level in step with the music-service layer. An added library becomes a
    ''' new service node under the root, and an existing ID is never built twice. A changed library
    ''' gets a new LastUpdated and is refreshed at once. A removed library loses its whole subtree
    ''' from the lookup table and its node from the root. Change or removal notices for unknown IDs
    ''' are ignored.
    ''' </summary>
    Public Sub NotifyMediaLibraryChanged(ByVal mlDef As Devices.WMPInterface.MediaLibraryDefinition, ByVal Reason As Devices.WMPInterface.MediaLibraryChangeReasonEnum)
        Dim foundItem As NavigateListItem
        Select Case Reason
            Case MediaLibraryChangeReasonEnum.LibraryAdded
                ' new media library detected
                foundItem = NavigateGlobals.LookupNavigationItem(mlDef.LibraryID)
                If foundItem Is Nothing Then
                    ' the item doest already exist, add it
                    foundItem = CreateMediaServiceRootItem(mlDef.LibraryID, mlDef.LibraryName, "Service", mlDef.LibraryType, mlDef.GroupName)
                    NavigateGlobals.Root.ContainedItems.Add(foundItem)
                    NavigateGlobals.LookupNavigationItem.Add(mlDef.LibraryID, foundItem)
                End If
            Case MediaLibraryChangeReasonEnum.LibraryChanged
                ' an existing music library has been updated
                foundItem = NavigateGlobals.LookupNavigationItem(mlDef.LibraryID)
                If foundItem IsNot Nothing Then
                    ' The timestamp is set before the refresh. RefreshFolders on a service node
                    ' only rebuilds radio band categories, so for other library types it is the
                    ' newer timestamp that later makes each older folder refresh itself on its
                    ' next visit.
                    foundItem.LastUpdated = Now
                    RefreshFolders(foundItem)
                End If
            Case MediaLibraryChangeReasonEnum.LibraryRemoved
                ' an existing music library has been removed
                foundItem = NavigateGlobals.LookupNavigationItem(mlDef.LibraryID)
                If foundItem IsNot Nothing Then
                    ' Children are unregistered before the node itself, and
                    ' RemoveContainedMediaCollection empties each child list. Every node still in
                    ' this library's subtree is therefore unregistered along with it.
                    RemoveContainedMediaCollection(foundItem)
                    NavigateGlobals.LookupNavigationItem.Remove(foundItem.ID)
                    NavigateGlobals.Root.ContainedItems.Remove(foundItem)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Works depth-first: each child is unregistered, then its own children, and each list is
    ''' cleared only after its loop has ended. Removing inside For Each would invalidate the
    ''' enumerator. A node whose ContainedItems is Nothing ends the recursion.
    ''' </summary>
    Private Sub RemoveContainedMediaCollection(ByVal item As NavigateListItem)
        If item.ContainedItems IsNot Nothing Then
            For Each ni In item.ContainedItems
                NavigateGlobals.LookupNavigationItem.Remove(ni.ID)
                RemoveContainedMediaCollection(ni)
            Next
            item.ContainedItems.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Creates a service-level node, or the root when Type is Other. Its collection item cannot be
    ''' queued, selected, deleted or sorted, and LibraryID is recorded in MediaItemLibID if it is
    ''' new there. The node is returned unregistered, so callers add it to the lookup table and to
    ''' the root's child list. Track libraries and internet radio get fixed child views at once,
    ''' while band and global playlist nodes start empty and are filled by RefreshFolders.
    ''' </summary>
    Public Function CreateMediaServiceRootItem(ByVal LibraryID As String, ByVal Name As String, ByVal TypeAttribute As String, ByVal Type As MediaItemTypeEnum, ByVal GroupName As String) As NavigateListItem
        Dim oMediaServiceRoot As New NavigateListItem
        Dim collectionItem = New MediaCollection
        With collectionItem
            .AllowAddToQueue = False
            .AllowSelect = False
            .AllowDeleteItems = False
            .AllowSortAndIndex = False
            Select Case Type
                ' Only the band, internet radio and track library types offer a library refresh.
                ' ConvertMediaCollectionToMediaItem2 turns this into the AllowRefresh flag.
                Case MediaItemTypeEnum.AM, MediaItemTypeEnum.DAB, MediaItemTypeEnum.FM, MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.iPod, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.WindowsMedia, MediaItemTypeEnum.WX, MediaItemTypeEnum.XM
                    .AllowLibraryRefresh = True
            End Select
            .ID = LibraryID
            .Name = Name
            .GroupName = GroupName
            .Attributes = New List(Of KeyValueElem)
            .Attributes.Add(CreateKeyValueElem("Type", TypeAttribute))
            .Attributes.Add(CreateKeyValueElem("GroupName", GroupName))
            ' Keeps each ID at its first position, so re-adding a removed library reuses the old
            ' position and old encoded IDs still decode.
            If Not MediaItemLibID.Contains(LibraryID) Then
                MediaItemLibID.Add(LibraryID)
            End If
        End With
        With oMediaServiceRoot
            .ID = LibraryID
            .LibID = LibraryID
            .LastUpdated = Now
            .CollectionItem = collectionItem
            .ContainedItems = New List(Of NavigateListItem)
            .ContainsFolders = True
            .MediaItemType = Type
            ' Type Other is the only test that marks the root. Every other node hangs under
            ' NavigateGlobals.Root, which must already be set when this runs.
            If Type = MediaItemTypeEnum.Other Then
                .ParentItem = Nothing
                .MediaViewType = MediaViewTypeEnum.RootLevel
            Else
                .ParentItem = NavigateGlobals.Root
                .MediaViewType = MediaViewTypeEnum.ServiceLevel
            End If
        End With
        ' IsStatic True stops FoldersNeedRefreshing for the node itself. Band nodes and the global
        ' playlist node stay non-static, so their children are rebuilt while empty or when
        ' flagged.
        Select Case Type
            Case MediaItemTypeEnum.AM, MediaItemTypeEnum.DAB, MediaItemTypeEnum.FM, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.XM
                oMediaServiceRoot.IsStatic = False
            Case MediaItemTypeEnum.iPod, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.WindowsMedia
                ' add the media service content browser navigate items
                Dim names() As String = New String() {"Albums", "Artists", "Genres", "Playlists"}
                Dim attribs() As String = New String() {"Albums", "Artists", "Genres", "Playlists"}
                Dim views() As MediaViewTypeEnum = New MediaViewTypeEnum() {MediaViewTypeEnum.ViewByAlbum, MediaViewTypeEnum.ViewByArtist, MediaViewTypeEnum.ViewByGenre, MediaViewTypeEnum.ViewByPlaylist}
                ' The four views are created in the order listed, so ContainedItems(0) is the
                ' Albums view. It is the only one made addable, selectable and recommended for
                ' browsing by image.
                CreateSecondLevelItems(oMediaServiceRoot, Type, names, attribs, views, False, False)
                oMediaServiceRoot.IsStatic = True
                oMediaServiceRoot.ContainedItems(0).CollectionItem.AllowAddToQueue = True
                oMediaServiceRoot.ContainedItems(0).CollectionItem.AllowSelect = True
                oMediaServiceRoot.ContainedItems(0).CollectionItem.SelectByImageRecommended = True
                If Type = MediaItemTypeEnum.iPod Then
                    ' Only this one library type advertises eject, which
                    ' ConvertMediaCollectionToMediaItem2 turns into the AllowEject flag and
                    ' EjectDevice serves.
                    oMediaServiceRoot.CollectionItem.AllowEject = True
                End If
            Case MediaItemTypeEnum.iNetRadio
                ' add iNetRadio navigate items
                Dim names() As String = New String() {"Favorites", "Select Categories", "All Categories"}
                Dim attribs() As String = New String() {"Favorites", "SelectCategories", "AllCategories"}
                Dim views() As MediaViewTypeEnum = New MediaViewTypeEnum() {MediaViewTypeEnum.ViewByFavorites, MediaViewTypeEnum.ViewSelectCategories, MediaViewTypeEnum.ViewAllCategories}
                CreateSecondLevelItems(oMediaServiceRoot, Type, names, attribs, views, False, False)
                oMediaServiceRoot.IsStatic = True
            ' The global playlist node allows deleting entries. Its ViewByGlobalPlaylist type
            ' sends FoldersNeedRefreshing to the change flag and RefreshFolders to the playlist
            ' branch.
            Case MediaItemTypeEnum.globalPlaylists
                oMediaServiceRoot.IsStatic = False
                oMediaServiceRoot.CollectionItem.AllowDeleteItems = True
                oMediaServiceRoot.MediaItemType = MediaItemTypeEnum.globalPlaylists
                oMediaServiceRoot.MediaViewType = MediaViewTypeEnum.ViewByGlobalPlaylist
        End Select
        Return oMediaServiceRoot
    End Function

    ''' <summary>
    ''' Adds one child for each entry of the parallel Names, Attributes and Views arrays, so the
    ''' last two need at least as many entries as Names. Each child gets a fresh GUID for both its
    ''' node and collection IDs, inherits the container's LibID, is registered in the lookup table
    ''' and starts with an empty child list. All the children are sortable; queueing and selection
    ''' come from the two flags.
    ''' </summary>
    Private Sub CreateSecondLevelItems(ByVal ContainerItem As NavigateListItem, ByVal Type As MediaItemTypeEnum, ByVal Names() As String, ByVal Attributes() As String, _
                               ByVal Views() As MediaViewTypeEnum, ByVal AllowAddToQueue As Boolean, ByVal CanSelect As Boolean)
        For i = 0 To Names.Length - 1
            Dim ID As String = Guid.NewGuid.ToString
            Dim mNavItem As New NavigateListItem
            mNavItem.CollectionItem = New MediaCollection
            With mNavItem.CollectionItem
                .AllowAddToQueue = AllowAddToQueue
                .AllowSelect = CanSelect
                .AllowSortAndIndex = True
                .ID = ID
                .Name = Names(i)
                .Attributes = New List(Of KeyValueElem)
                .Attributes.Add(CreateKeyValueElem("Type", Attributes(i)))
            End With
            With mNavItem
                .ID = ID
                .ParentItem = ContainerItem
                .LibID = ContainerItem.LibID
                .ContainedItems = New List(Of NavigateListItem)
                ' GetMediaServiceItems pages marked nodes with BuildMediaCollectionList and
                ' unmarked ones with BuildMediaItemList. Only the non-Favorites views are marked
                ' here.
                If Views(i) <> MediaViewTypeEnum.ViewByFavorites Then
                    .ContainsFolders = True
                End If
                .MediaItemType = Type
                .MediaViewType = Views(i)
            End With
            ContainerItem.ContainedItems.Add(mNavItem)
            NavigateGlobals.LookupNavigationItem.Add(ID, mNavItem)
        Next
    End Sub

    ''' <summary>
    ''' Looks up the name, Type attribute and group at position MediaServiceIndex in the parallel
    ''' arrays, and Tag becomes the node's media type. Example: index 4 with the FM type yields the
    ''' FM band node with ID WellKnownGUIDs(4), Type attribute Service and group Tuner.
    ''' </summary>
    Public Function CreateMediaServiceRootItem(ByVal MediaServiceIndex As Integer, ByVal Tag As Integer) As NavigateListItem
        Return CreateMediaServiceRootItem(WellKnownGUIDs(MediaServiceIndex), MediaServicesNames(MediaServiceIndex), MediaServiceTypeAttributes(MediaServiceIndex), Tag, MediaServiceGroupName(MediaServiceIndex))
    End Function

    ''' <summary>
    ''' Returns True only for the root's ID written in exactly the letter case stored in
    ''' WellKnownGUIDs. String.Compare without the ignore-case argument is case-sensitive.
    ''' </summary>
    Public Function IsRootItem(ByVal mID As String)
        If String.Compare(WellKnownGUIDs(0), mID) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Example: a library at position 3 with media ID AB gives 3-AB. Only IDs registered through
    ''' CreateMediaServiceRootItem have a position. The media ID may contain hyphens of its own,
    ''' because decoding splits at the first one.
    ''' </summary>
    Private Function EncodeLibraryAndMediaItemID(ByVal LibID As String, ByVal MediaItemID As String) As String
        Return CStr(MediaItemLibID.IndexOf(LibID)) & "-" & MediaItemID
    End Function

    ''' <summary>
    ''' Reads the digits before the first hyphen as a position in MediaItemLibID. A string without a
    ''' hyphen, or a position outside the list, gives Nothing. With 7 registered IDs, 6-x resolves
    ''' and 7-x does not.
    ''' </summary>
    Private Function DecodeLibraryID(ByVal EncodedLibraryAndMediaItemID As String) As String
        Dim pos As Integer = EncodedLibraryAndMediaItemID.IndexOf("-")
        If pos <> -1 Then
            Dim id As Integer = CInt(EncodedLibraryAndMediaItemID.Substring(0, pos))
            If id >= 0 And id < MediaItemLibID.Count Then
                Return MediaItemLibID.Item(id)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Everything after the first hyphen is returned, so 3-A-B gives A-B.
    ''' </summary>
    Private Function DecodeMediaItemID(ByVal EncodedLibraryAndMediaItemID As String) As String
        Dim pos As Integer = EncodedLibraryAndMediaItemID.IndexOf("-")
        If pos <> -1 Then
            ' Needs at least one character after the first hyphen. "3-AB" gives "AB" and "3-A"
            ' gives "A", while "3-" gives Nothing.
            If EncodedLibraryAndMediaItemID.Length > pos + 1 Then
                Return EncodedLibraryAndMediaItemID.Substring(pos + 1)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Entry point for browsing any node by ID, returning a MediaItem2 tree. Music-service IDs are
    ''' answered by the service itself and never touch the navigation tree. Other IDs dispatch on
    ''' the node's view: the root lists all services, a source node lists that source's menu, and
    ''' any deeper node is refreshed if needed and then paged either as folders or as playable
    ''' items. Unknown IDs return Nothing.
    ''' </summary>
    Public Function GetMediaServiceItems2(ByVal mID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As MediaItem2
        Dim MediaCollection As MediaCollection = Nothing
        If Remote.MusicServices.MSManager.IsMusicServiceID(mID) Then
            Return GetMediaItemsFromMusicService(mID, StartIndex, MaxItems, Filter)
        End If

        Dim foundItem As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(mID), NavigateListItem)
        If foundItem IsNot Nothing Then
            Select Case foundItem.MediaViewType
                Case MediaViewTypeEnum.RootLevel
                    MediaCollection = GetMediaCollectionForAllServices()
                Case MediaViewTypeEnum.SourceLevel
                    MediaCollection = GetMediaCollectionForSourceByGUID(mID)
                Case Else
                    ' The refresh must come before building the list; otherwise an empty or
                    ' outdated container would be listed with missing or removed children.
                    If FoldersNeedRefreshing(foundItem) Then
                        RefreshFolders(foundItem)
                    End If
                    If foundItem.ContainsFolders Then
                        ' This path passes Nothing for IncludeAttributes, which IsAttributeInList
                        ' reads as including every attribute, and which BuildMediaCollectionList
                        ' reads as returning children untrimmed.
                        MediaCollection = BuildMediaCollectionList(foundItem, StartIndex, MaxItems, Filter, Nothing)
                    Else
                        MediaCollection = BuildMediaItemList(foundItem, StartIndex, MaxItems, Filter, Nothing)
                    End If
            End Select

            Return ConvertMediaCollectionToMediaItem2(MediaCollection, Nothing)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Converts a MediaCollection, with its child folders and items, into the MediaItem2 form sent
    ''' to clients. A Nothing collection gives Nothing, so callers can pass a failed lookup straight
    ''' through.
    ''' </summary>
    Private Function ConvertMediaCollectionToMediaItem2(ByVal mc As MediaCollection, ByVal GroupName As String) As MediaItem2
        If mc IsNot Nothing Then
            Dim mi As New MediaItem2

            With mc
                mi.ID = .ID
                mi.Name = .Name
                ' Each Allow flag maps to the MediaItem2 flag of the same meaning. The
                ' MediaCollection flag is always added, and it is this flag that
                ' PlaySelectionList2 and PlaySelection2 test to treat an entry as a folder.
                If .AllowAddToQueue Then
                    mi.Flags = mi.Flags Or MediaItem2FlagsEnum.AllowAddToQueue
                End If
                If .AllowDeleteItems Then
                    mi.Flags = mi.Flags Or MediaItem2FlagsEnum.AllowDelete
                End If
                If .AllowLibraryRefresh Then
                    mi.Flags = mi.Flags Or MediaItem2FlagsEnum.AllowRefresh
                End If
                If .AllowSelect Then
                    mi.Flags = mi.Flags Or MediaItem2FlagsEnum.AllowSelect
                End If
                If .AllowEject Then
                    mi.Flags = mi.Flags Or MediaItem2FlagsEnum.AllowEject
                End If
                If .AllowSortAndIndex Then
                    mi.Flags = mi.Flags Or MediaItem2FlagsEnum.AllowSortAndIndex
                End If
                If .GroupedCollection Then
                    mi.Flags = mi.Flags Or MediaItem2FlagsEnum.GroupedCollection
                End If
                If .SelectByImageRecommended = True Then
                    mi.Flags = mi.Flags Or MediaItem2FlagsEnum.SelectItemsByImageRecommended
                End If
                mi.Flags = mi.Flags Or MediaItem2FlagsEnum.MediaCollection
                mi.Attributes = New List(Of KeyValueElem)
                ' The collection's total is passed on as it stands, including -1 when a paged list
                ' stopped at MaxItems.
                mi.Attributes.Add(CreateKeyValueElem("TotalItemsAvailable", CStr(.TotalItemsAvailable)))
                If .ArtworkID IsNot Nothing Then
                    mi.Attributes.Add(CreateKeyValueElem("Artwork", .ArtworkID))
                End If
                ' A group name of the collection's own wins. Otherwise the caller's label is used
                ' and also sets GroupedCollection. Example: SearchLibsForMediaItems converts
                ' matched albums with the label Albums, so an album folder without a group of its
                ' own comes out with GroupName Albums and the grouped flag set.
                If .GroupName IsNot Nothing Then
                    mi.Attributes.Add(CreateKeyValueElem("GroupName", .GroupName))
                ElseIf GroupName IsNot Nothing Then
                    mi.Flags = mi.Flags Or MediaItem2FlagsEnum.GroupedCollection
                    mi.Attributes.Add(CreateKeyValueElem("GroupName", GroupName))
                End If
                ' Folders come before items in the output. Each child receives this call's
                ' GroupName argument, not the parent's own GroupName.
                If .MediaCollections IsNot Nothing Or .MediaItems IsNot Nothing Then
                    mi.MediaItems = New List(Of MediaItem2)

                    If .MediaCollections IsNot Nothing Then
                        For Each c As MediaCollection In .MediaCollections
                            ' Recursion converts nested folders as deep as they are filled in, so
                            ' a search result carries its whole subtree.
                            mi.MediaItems.Add(ConvertMediaCollectionToMediaItem2(c, GroupName))
                        Next
                    End If
                    If .MediaItems IsNot Nothing Then
                        For Each i As MediaItem In .MediaItems
                            mi.MediaItems.Add(ConvertMediaItemToMediaItem2(i, GroupName))
                        Next
                    End If
                End If
            End With
            Return mi
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps a media type to the kind flag of a single playable entry: broadcast bands are stations,
    ''' track libraries are tracks and internet radio is a stream. Any other type falls through the
    ''' Select and returns the enum's zero value.
    ''' </summary>
    Private Function ConvertMediaItemTypeToMediaItem2Flags(ByVal type As MediaItemTypeEnum) As MediaItem2FlagsEnum
        Select Case type
            Case MediaItemTypeEnum.AM, MediaItemTypeEnum.DAB, MediaItemTypeEnum.FM, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.WX, MediaItemTypeEnum.XM
                Return MediaItem2FlagsEnum.MediaItemStation
            Case MediaItemTypeEnum.iPod, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.WindowsMedia
                Return MediaItem2FlagsEnum.MediaItemTrack
            Case MediaItemTypeEnum.iNetRadio
                Return MediaItem2FlagsEnum.MediaItemStream
        End Select
    End Function

    ''' <summary>
    ''' Copies a MediaItem into a MediaItem2, keeping its flags and display XML. The original
    ''' attribute objects are added to a new list, followed by GroupName when given and Artwork when
    ''' set. Two more entries follow, MediaType and ServiceType, which both hold the enum name of
    ''' the item's Type. [Enum].GetName yields Nothing for a value that is not a defined member.
    ''' </summary>
    Private Function ConvertMediaItemToMediaItem2(ByVal mi As MediaItem, ByVal GroupName As String) As MediaItem2
        If mi IsNot Nothing Then
            Dim mItem As New MediaItem2
            Dim ms As New MSManager

            With mi
                mItem.ID = .MediaID
                mItem.Name = .Name
                mItem.Flags = mi.Flags
                mItem.DisplayXML = .DisplayXML
                mItem.Attributes = New List(Of KeyValueElem)
                If .Attributes IsNot Nothing Then
                    For Each kv As KeyValueElem In .Attributes
                        mItem.Attributes.Add(kv)
                    Next
                End If
                If GroupName IsNot Nothing Then
                    mItem.Attributes.Add(CreateKeyValueElem("GroupName", GroupName))
                End If
                If .ArtworkID IsNot Nothing Then
                    mItem.Attributes.Add(CreateKeyValueElem("Artwork", .ArtworkID))
                End If
                mItem.Attributes.Add(CreateKeyValueElem("MediaType", [Enum].GetName(GetType(MediaItemTypeEnum), .Type)))
                mItem.Attributes.Add(CreateKeyValueElem("ServiceType", [Enum].GetName(GetType(MediaItemTypeEnum), .Type)))
            End With
            Return mItem
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same dispatch as GetMediaServiceItems2, but it returns the MediaCollection directly and
    ''' passes IncludeAttributes down to control which attributes the listed entries carry.
    ''' Music-service IDs are not special-cased here, so they resolve only if they are registered in
    ''' the lookup table.
    ''' </summary>
    Public Function GetMediaServiceItems(ByVal mID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection
        Dim MediaCollection As MediaCollection = Nothing
        Dim foundItem As NavigateListItem

        foundItem = CType(NavigateGlobals.LookupNavigationItem(mID), NavigateListItem)
        If foundItem IsNot Nothing Then
            Select Case foundItem.MediaViewType
                Case MediaViewTypeEnum.RootLevel
                    MediaCollection = GetMediaCollectionForAllServices()
                Case MediaViewTypeEnum.SourceLevel
                    MediaCollection = GetMediaCollectionForSourceByGUID(mID)
                Case Else
                    If FoldersNeedRefreshing(foundItem) Then
                        RefreshFolders(foundItem)
                    End If
                    If foundItem.ContainsFolders Then
                        MediaCollection = BuildMediaCollectionList(foundItem, StartIndex, MaxItems, Filter, IncludeAttributes)
                    Else
                        MediaCollection = BuildMediaItemList(foundItem, StartIndex, MaxItems, Filter, IncludeAttributes)
                    End If
            End Select
        End If
        Return MediaCollection
    End Function

    ''' <summary>
    ''' Asks the music-service manager for one page of the collection with this ID. The result,
    ''' including nested collections, streams and tracks, is converted through
    ''' CreateMediaCollection2FromCollectionItem.
    ''' </summary>
    Public Function GetMediaItemsFromMusicService(ByVal mID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As MediaItem2
        Dim msItem As Devices.WMPInterface.MusicServiceCollectionItem = MusicServices.MSManager.GetMediaCollection(mID, StartIndex, MaxItems, Filter)
        Return CreateMediaCollection2FromCollectionItem(msItem)
    End Function

    ''' <summary>
    ''' Decides whether RefreshFolders must run before a container is listed. The checks run in
    ''' order: static nodes never refresh, and a missing or empty child list always does. The global
    ''' playlist node refreshes once per change notice, and track-library playlist views always
    ''' refresh. Anything else is compared by time against its nearest ServiceLevel or
    ''' ViewByGlobalPlaylist ancestor, which may be the container itself.
    ''' </summary>
    Private Function FoldersNeedRefreshing(ByVal container As NavigateListItem) As Boolean
        If container.IsStatic Then
            'no need to refresh static lists
            Return False
        ElseIf container.ContainedItems Is Nothing Then
            ' An empty container is re-queried on every request, before the playlist flag is
            ' looked at, so a global playlist node with no playlists does not wait for a change
            ' notice.
            Return True
        ElseIf container.ContainedItems.Count = 0 Then
            Return True
        ElseIf container.MediaViewType = MediaViewTypeEnum.ViewByGlobalPlaylist Then
            ' refresh the global playlists if any have been changed
            If globalPlaylistsChanged Then
                ' Clearing the flag here means only the first request after a change sees True. A
                ' second caller before the next notice gets False.
                globalPlaylistsChanged = False
                Return True
            Else
                Return False
            End If
        ElseIf container.MediaViewType = MediaViewTypeEnum.ViewByPlaylist Then
            ' always update playlists
            Return True
        End If

        ' check to see if folders need refreshing based on the parental last updated time
        Dim p As NavigateListItem = container
        ' Example: an Albums view refreshed at 10:00, whose service node was stamped 10:05 by a
        ' LibraryChanged notice, compares 10:05 with 10:00 and returns True. Once RefreshFolders
        ' stamps the view with the current time, the same check returns False. A ServiceLevel node
        ' compares with itself and so returns False here.
        Do While (p.MediaViewType <> MediaViewTypeEnum.ServiceLevel) And p.MediaViewType <> MediaViewTypeEnum.ViewByGlobalPlaylist
            p = p.ParentItem
        Loop
        If p.LastUpdated <= container.LastUpdated Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' MediaItem2 form of SearchForPlaylistItems; a Nothing search gives Nothing.
    ''' </summary>
    Public Function SearchForPlaylistItems2(ByVal CollectionID As String, ByVal SearchPlaylist As String) As MediaItem2
        Dim coll As MediaCollection = SearchForPlaylistItems(CollectionID, SearchPlaylist)
        Return ConvertMediaCollectionToMediaItem2(coll, Nothing)
    End Function

    ''' <summary>
    ''' Finds playlists whose names match SearchPlaylist across the libraries under the given node
    ''' and gathers them into one result folder. The node's view picks the libraries: every service
    ''' under the root, every entry in a source's menu, or the single service node; other views
    ''' search nothing. Track libraries are searched in their Playlists view after a forced refresh,
    ''' the global playlist node directly, and other library types add nothing. A Nothing
    ''' SearchPlaylist returns Nothing and stores nothing.
    ''' </summary>
    Public Function SearchForPlaylistItems(ByVal CollectionID As String, ByVal SearchPlaylist As String) As MediaCollection
        Dim libIDList As New List(Of String)
        Dim SearchResultsCollection As MediaCollection = Nothing
        Dim startIndex As Integer
        Dim mType As MediaItemTypeEnum = Nothing
        Dim item As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(CollectionID), NavigateListItem)

        ' Build a list of library ID's that need to be searched
        Select Case item.MediaViewType
            Case MediaViewTypeEnum.RootLevel
                For Each i As NavigateListItem In item.ContainedItems
                    libIDList.Add(i.LibID)
                Next
            Case MediaViewTypeEnum.SourceLevel
                ' add all libraries which are associated with this source
                Dim coll As MediaCollection = GetMediaCollectionForSourceByGUID(CollectionID)
                ' For a source node the menu entry IDs are used as library IDs. Service entries
                ' carry their nodes' IDs, which equal their LibIDs, so these are the libraries the
                ' source's menu shows.
                For Each i As MediaCollection In coll.MediaCollections
                    libIDList.Add(i.ID)
                Next
            Case MediaViewTypeEnum.ServiceLevel
                ' add only the library associated with the ID being searched
                libIDList.Add(item.LibID)
        End Select

        If SearchPlaylist IsNot Nothing Then
            SearchResultsCollection = New MediaCollection
            With SearchResultsCollection
                .AllowAddToQueue = True
                .AllowDeleteItems = False
                .AllowSelect = True
                .Attributes = New List(Of KeyValueElem)
                .Attributes.Add(CreateKeyValueElem("Type", "SearchResults"))
                .ID = Guid.NewGuid.ToString
                .Name = "Search Results"
                .MediaCollections = New List(Of MediaCollection)
                SearchResultsCollection.TotalItemsAvailable = 0
            End With

            ' build a list of media items that match the playlist and search criteria
            Dim LibID As String
            ' startIndex is reset for every library, so each library's matches are read from its
            ' first playlist.
            For Each LibID In libIDList
                startIndex = 0

                ' add the PlaylistMediaItems we found to the media collection
                Dim playlists As MediaCollection = Nothing

                ' DiscoverLibraryType, not the node's stored type, decides which branch handles
                ' the library.
                mType = DiscoverLibraryType(LibID)
                Select Case mType
                    Case MediaItemTypeEnum.iPod, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.WindowsMedia
                        Dim mlItem As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(LibID), NavigateListItem)
                        For Each pl As NavigateListItem In mlItem.ContainedItems
                            If pl.MediaViewType = MediaViewTypeEnum.ViewByPlaylist Then
                                ' found the Playlists container item
                                RefreshFolders(pl)
                                ' SearchPlaylist is the filter here, so the filter syntax applies.
                                ' Jazz matches names containing jazz in any case, =Jazz only that
                                ' exact name, and Jazz* names that start with it. Each library
                                ' adds at most 1000 playlists.
                                playlists = BuildMediaCollectionList(pl, startIndex, 1000, SearchPlaylist, Nothing)
                                Exit For
                            End If
                        Next
                    Case MediaItemTypeEnum.globalPlaylists
                        ' The global playlist node's ID is its library ID, so the lookup by LibID
                        ' reaches it directly. Its current children are matched without a refresh.
                        Dim pl As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(LibID), NavigateListItem)
                        playlists = BuildMediaCollectionList(pl, startIndex, 1000, SearchPlaylist, Nothing)

                End Select

                If playlists IsNot Nothing Then
                    If playlists.MediaCollections IsNot Nothing Then
                        ' Only playlist folders are gathered; they are the tree's own collection
                        ' objects, so their IDs resolve in the lookup table when played.
                        SearchResultsCollection.MediaCollections.AddRange(playlists.MediaCollections)
                    End If
                End If
            Next

            ' TotalItemsAvailable counts every match; no paging is applied. The stored entry is a
            ' MediaCollection, so its ID is played through PlaySelection, which casts search
            ' results to MediaCollection. PlaySelection2 hands such results to PlaySelection, and
            ' PlaySelectionList2 casts them to MediaItem2.
            SearchResultsCollection.TotalItemsAvailable = SearchResultsCollection.MediaCollections.Count

            ' save the results for later lookup use
            NavigateGlobals.SearchResults.Add(SearchResultsCollection.ID, SearchResultsCollection)
        End If
        Return SearchResultsCollection
    End Function

    ''' <summary>
    ''' Passes the search to the music-service manager for one library and converts the result like
    ''' a browse page.
    ''' </summary>
    Public Function SearchForMediaItemsFromMusicService(ByVal mID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As MediaItem2
        Dim msItem As MusicServiceCollectionItem = MusicServices.MSManager.SearchMediaCollection(mID, StartIndex, MaxItems, SearchText)
        Return CreateMediaCollection2FromCollectionItem(msItem)
    End Function

    ''' <summary>
    ''' Chooses the libraries to search from the node's view and hands them to
    ''' SearchLibsForMediaItems: all services, a source's menu entries, or the node's own library
    ''' for any deeper node. IDs not in the navigation tree are first tried as a music-service item,
    ''' which searches that item's library. Next they are tried as an earlier search result, which
    ''' searches the same libraries again, so a follow-up search from a result list covers what the
    ''' first one did.
    ''' </summary>
    Public Function SearchForMediaServiceItems2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As MediaItem2
        Dim libIDList As New List(Of String)

        ' Build a list of library ID's that need to be searched
        Dim Item As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(CollectionID), NavigateListItem)
        If Item IsNot Nothing Then
            Select Case Item.MediaViewType
                Case MediaViewTypeEnum.RootLevel
                    For Each i As NavigateListItem In Item.ContainedItems
                        libIDList.Add(i.LibID)
                    Next
                Case MediaViewTypeEnum.SourceLevel
                    ' add all libraries which are associated with this source
                    Dim coll As MediaCollection = GetMediaCollectionForSourceByGUID(CollectionID)
                    For Each i As MediaCollection In coll.MediaCollections
                        libIDList.Add(i.ID)
                    Next
                Case MediaViewTypeEnum.ServiceLevel
                    ' add only the library associated with the ID being searched
                    libIDList.Add(Item.LibID)
                Case Else
                    libIDList.Add(Item.LibID)
            End Select
        Else
            If MusicServices.MSManager.IsMusicServiceID(CollectionID) Then
                libIDList.Add(MusicServices.MSManager.GetMediaLibraryIDForMediaItemID(CollectionID))
            ElseIf NavigateGlobals.SearchResults.Contains(CollectionID) Then
                ' Reuses the SearchListLibID list that SearchLibsForMediaItems stored on the
                ' earlier result.
                Dim l As List(Of String) = CType(NavigateGlobals.SearchResults(CollectionID), MediaItem2).SearchListLibID
                For Each id As String In l
                    libIDList.Add(id)
                Next
            End If
        End If

        Return SearchLibsForMediaItems(libIDList, StartIndex, MaxItems, SearchText)
    End Function

    ''' <summary>
    ''' Turns matched album or artist names from a library search into the matching folder nodes of
    ''' that library's Albums or Artists view, so the results can be browsed and played like
    ''' ordinary folders. Names are matched with ArrayList.Contains, an exact case-sensitive
    ''' equality test. An unknown LibID, or a library without that view, yields an empty grouped
    ''' collection rather than Nothing.
    ''' </summary>
    Public Function SearchAlbumAndArtistItems(ByVal LibID As String, ByVal MediaView As MediaViewTypeEnum, ByVal MatchedItems As ArrayList) As MediaCollection
        Dim LibFound As Boolean
        Dim libItem As NavigateListItem = Nothing
        Dim c As New MediaCollection

        With c
            .AllowAddToQueue = True
            .AllowSelect = True
            .GroupedCollection = True
            .ID = Guid.NewGuid.ToString
            .MediaCollections = New List(Of MediaCollection)
        End With

        ' find the lib id by iterating through the root item
        For Each libItem In NavigateGlobals.Root.ContainedItems
            If libItem.LibID = LibID Then
                LibFound = True
                Exit For
            End If
        Next

        If LibFound Then
            ' found the top level object for the matching lib id, get the container for the requested view type
            For Each viewItem As NavigateListItem In libItem.ContainedItems
                If viewItem.MediaViewType = MediaView Then
                    ' found the container item, iterate through its objects
                    If FoldersNeedRefreshing(viewItem) Then
                        RefreshFolders(viewItem)
                    End If
                    For Each relatedItem As NavigateListItem In viewItem.ContainedItems
                        ' check to see if the related item (in this case the object my be an album or artist) matches the search results
                        If MatchedItems.Contains(relatedItem.CollectionItem.Name) Then
                            ' found a match, add this item to the collection list
                            c.MediaCollections.Add(relatedItem.CollectionItem)
                        End If
                    Next
                End If
            Next
        End If
        Return c
    End Function

    ''' <summary>
    ''' Runs one keyword search over several libraries and merges everything into a single
    ''' MediaItem2 list grouped by kind. A track library adds its matched Albums and Artists folders
    ''' and a page of Tracks, a band adds a page of Stations, and an internet radio service adds its
    ''' own results. Albums and artists are not paged. Tracks and stations are paged from StartIndex
    ''' with iMaxItems each, and internet radio from 0 with the same cap. Nothing SearchText returns
    ''' Nothing.
    ''' </summary>
    Public Function SearchLibsForMediaItems(ByVal LibsToSearch As List(Of String), ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As MediaItem2
        Dim mType As MediaItemTypeEnum
        Dim coll As MediaItem2 = Nothing
        Dim iMaxItems As Integer = MaxItems

        If SearchText IsNot Nothing Then

            ' With more than one library, the caller's MaxItems is replaced by
            ' MaxSearchItemsPerService. With the default setting, a root search over seven
            ' services and MaxItems 50 keeps at most 10 tracks or 10 stations per library.
            If LibsToSearch.Count > 1 Then
                iMaxItems = MaxSearchItemsPerService
            End If

            ' break up the search string
            Dim Keywords() As String = Nothing
            ' The text is lowercased and split on single spaces. Example: Blue Moon becomes the
            ' keywords blue and moon, while two spaces in a row leave an empty keyword between
            ' them.
            Keywords = SearchText.ToLower.Split(New Char() {" "c})
            If Keywords IsNot Nothing Then
                coll = New MediaItem2
                With coll
                    .Flags = 24
                    .ID = Guid.NewGuid.ToString
                    .Name = "Search: " & SearchText
                    .MediaItems = New List(Of MediaItem2)
                    .Attributes = New List(Of KeyValueElem)
                    .SearchListLibID = New List(Of String)
                End With

                For Each LibID As String In LibsToSearch
                    ' Every searched library is recorded, even one that finds nothing, so a later
                    ' search from this result covers the same set.
                    coll.SearchListLibID.Add(LibID)
                    mType = DiscoverLibraryType(LibID)
                    Select Case mType
                        Case MediaItemTypeEnum.iPod, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.WindowsMedia
                            Dim MatchedTracks As New List(Of MediaItemBase)
                            ' SearchAll asks the library to match the keywords against every
                            ' searchable field, and the result carries separate album, artist and
                            ' track lists.
                            Dim searchResults = MediaLibrary.GetMediaLibraryByID(LibID).Search(SearchByAttributeEnum.SearchAll, Keywords)
                            If searchResults IsNot Nothing Then
                                Dim MatchedAlbums As MediaCollection = SearchAlbumAndArtistItems(LibID, MediaViewTypeEnum.ViewByAlbum, searchResults.AlbumList)
                                If MatchedAlbums IsNot Nothing AndAlso MatchedAlbums.MediaCollections.Count > 0 Then
                                    coll.MediaItems.AddRange(ConvertMediaCollectionToMediaItem2(MatchedAlbums, "Albums").MediaItems)
                                    ' Queueing and selection are switched on only once some track
                                    ' library has produced a match.
                                    coll.Flags = coll.Flags Or MediaItem2FlagsEnum.AllowAddToQueue Or MediaItem2FlagsEnum.AllowSelect
                                End If
                                Dim MatchedArtists As MediaCollection = SearchAlbumAndArtistItems(LibID, MediaViewTypeEnum.ViewByArtist, searchResults.ArtistList)
                                If MatchedArtists IsNot Nothing AndAlso MatchedArtists.MediaCollections.Count > 0 Then
                                    coll.MediaItems.AddRange(ConvertMediaCollectionToMediaItem2(MatchedArtists, "Artists").MediaItems)
                                    coll.Flags = coll.Flags Or MediaItem2FlagsEnum.AllowAddToQueue Or MediaItem2FlagsEnum.AllowSelect
                                End If
                                If searchResults.TrackList IsNot Nothing AndAlso searchResults.TrackList.Count > 0 Then
                                    Dim matchedTracksCollection As New MediaCollection
                                    ' The tracks go through a throwaway collection, because
                                    ' BuildListFromMediaItemBaseObjectList writes its running
                                    ' total into the collection it is given. Only the items are
                                    ' kept here.
                                    matchedTracksCollection.MediaItems = BuildListFromMediaItemBaseObjectList(matchedTracksCollection, LibID, searchResults.TrackList, StartIndex, iMaxItems, Nothing, Nothing)
                                    If matchedTracksCollection.MediaItems IsNot Nothing Then
                                        coll.MediaItems.AddRange(ConvertMediaCollectionToMediaItem2(matchedTracksCollection, "Tracks").MediaItems)
                                        coll.Flags = coll.Flags Or MediaItem2FlagsEnum.AllowAddToQueue Or MediaItem2FlagsEnum.AllowSelect
                                    End If
                                End If
                            End If
                        Case MediaItemTypeEnum.AM, MediaItemTypeEnum.DAB, MediaItemTypeEnum.FM, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.WX, MediaItemTypeEnum.XM
                            Dim radiodb = CType(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)
                            ' The radio database is searched by the band's media type, so each
                            ' band library returns only its own stations.
                            Dim MatchedStations As ArrayList = radiodb.SearchStations(mType, Keywords)
                            If MatchedStations IsNot Nothing Then
                                If MatchedStations.Count > 0 Then
                                    Dim matchedStationsCollection As New MediaCollection
                                    matchedStationsCollection.MediaItems = BuildListFromRadioStationList(matchedStationsCollection, LibID, MatchedStations, StartIndex, iMaxItems, Nothing, Nothing)
                                    If matchedStationsCollection.MediaItems IsNot Nothing Then
                                        coll.MediaItems.AddRange(ConvertMediaCollectionToMediaItem2(matchedStationsCollection, "Stations").MediaItems)
                                    End If
                                End If
                            End If
                        Case MediaItemTypeEnum.iNetRadio
                            ' Internet radio results come back already in MediaItem2 form and are
                            ' appended without grouping by this method.
                            Dim c = SearchForMediaItemsFromMusicService(LibID, 0, iMaxItems, SearchText)
                            If c IsNot Nothing Then
                                If c.MediaItems IsNot Nothing Then
                                    coll.MediaItems.AddRange(c.MediaItems)
                                End If
                            End If
                    End Select
                Next


                ' save the results for later lookup use
                NavigateGlobals.SearchResults.Add(coll.ID, coll)
                ' The total counts every merged entry across all libraries and kinds, not only one
                ' page of them.
                coll.Attributes.Add(CreateKeyValueElem("TotalItemsAvailable", CStr(coll.MediaItems.Count)))
            End If
        End If
        Return coll
    End Function

    ''' <summary>
    ''' MediaCollection counterpart of the track and station search, with the kinds chosen by
    ''' SearchType bits. ByDisc searches track libraries on the SearchBy field, and ByRadio searches
    ''' the radio database for bands and internet radio alike. Every match becomes a flat MediaItem,
    ''' paged per library from StartIndex with the caller's MaxItems, and the result is stored in
    ''' NavigateGlobals.SearchResults. Queueing and selection are switched on only when some track
    ''' library returns tracks.
    ''' </summary>
    Public Function SearchForMediaServiceItems(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchType As SearchTypeEnum, ByVal SearchBy As SearchByAttributeEnum, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection
        Dim libIDList As New List(Of String)
        Dim coll As MediaCollection = Nothing
        Dim mType As MediaItemTypeEnum

        ' Build a list of library ID's that need to be searched
        Dim ItemToSearch As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(CollectionID), NavigateListItem)

        ' Unlike the playlist search, views deeper than ServiceLevel still search their own
        ' library.
        Select Case ItemToSearch.MediaViewType
            Case MediaViewTypeEnum.RootLevel
                For Each i As NavigateListItem In ItemToSearch.ContainedItems
                    libIDList.Add(i.LibID)
                Next
            Case MediaViewTypeEnum.SourceLevel
                ' add all libraries which are associated with this source
                Dim c As MediaCollection = GetMediaCollectionForSourceByGUID(CollectionID)
                For Each i As MediaCollection In c.MediaCollections
                    libIDList.Add(i.ID)
                Next
            Case MediaViewTypeEnum.ServiceLevel
                ' add only the library associated with the ID being searched
                libIDList.Add(ItemToSearch.LibID)
            Case Else
                libIDList.Add(ItemToSearch.LibID)
        End Select

        If SearchText IsNot Nothing Then
            ' break up the search string
            Dim Keywords() As String = Nothing
            Keywords = SearchText.ToLower.Split(New Char() {" "c})
            If Keywords IsNot Nothing Then
                coll = New MediaCollection
                With coll
                    .AllowAddToQueue = False
                    .AllowDeleteItems = False
                    .AllowSelect = False
                    .Attributes = New List(Of KeyValueElem)
                    .Attributes.Add(CreateKeyValueElem("Type", "SearchResults"))
                    .ID = Guid.NewGuid.ToString
                    .Name = "Search Results"
                    .MediaItems = New List(Of MediaItem)
                End With

                For Each LibID As String In libIDList
                    mType = DiscoverLibraryType(LibID)
                    Select Case mType
                        Case MediaItemTypeEnum.iPod, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.WindowsMedia
                            ' Example: a SearchType with both ByDisc and ByRadio set searches both
                            ' kinds, and with only ByRadio set, track libraries are skipped.
                            If (SearchType And SearchTypeEnum.ByDisc) = SearchTypeEnum.ByDisc Then
                                Dim searchResults = MediaLibrary.GetMediaLibraryByID(LibID).Search(SearchBy, Keywords)
                                If searchResults IsNot Nothing AndAlso searchResults.TrackList IsNot Nothing Then
                                    If searchResults.TrackList IsNot Nothing Then
                                        If searchResults.TrackList.Count > 0 Then
                                            ' IncludeAttributes reaches CreateMediaItem here, so a
                                            ' caller can trim each track's attributes.
                                            coll.MediaItems.AddRange(BuildListFromMediaItemBaseObjectList(coll, LibID, searchResults.TrackList, StartIndex, MaxItems, Nothing, IncludeAttributes))
                                            coll.AllowAddToQueue = True
                                            coll.AllowSelect = True
                                        End If
                                    End If
                                End If
                            End If
                        Case MediaItemTypeEnum.AM, MediaItemTypeEnum.DAB, MediaItemTypeEnum.FM, MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.WX, MediaItemTypeEnum.XM
                            ' (mType And SearchType) is always true, so we'll check to see if the flag for Tuner or iNet is set in SearchType
                            If (SearchType And SearchTypeEnum.ByRadio) = SearchTypeEnum.ByRadio Then
                                Dim radiodb = CType(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)
                                Dim SearchResults As ArrayList = radiodb.SearchStations(mType, Keywords)
                                If SearchResults IsNot Nothing Then
                                    If SearchResults.Count > 0 Then
                                        coll.MediaItems.AddRange(BuildListFromRadioStationList(coll, LibID, SearchResults, StartIndex, MaxItems, Nothing, IncludeAttributes))
                                    End If
                                End If
                            End If
                    End Select
                Next

                ' save the results for later lookup use
                NavigateGlobals.SearchResults.Add(coll.ID, coll)
                ' The total counts all items collected from every library, each of which was
                ' already paged on its own.
                coll.TotalItemsAvailable = coll.MediaItems.Count
            End If
        End If
        Return coll
    End Function

    ''' <summary>
    ''' Routes a folder search by attribute. SearchPlaylists goes to the playlist search, which
    ''' ignores StartIndex and MaxItems. Any other value is cast to SearchByAttributeEnum for the
    ''' album, artist or genre folder search.
    ''' </summary>
    Public Function SearchMediaCollectionByAttribute2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchAttribute As Integer) As MediaItem2
        Dim coll As MediaCollection
        If SearchAttribute = SearchByAttributeEnum.SearchPlaylists Then
            coll = SearchForPlaylistItems(CollectionID, SearchText)
        Else
            coll = SearchForMediaServiceCollections(CollectionID, StartIndex, MaxItems, SearchText, CType(SearchAttribute, Devices.WMPInterface.SearchByAttributeEnum), Nothing)
        End If
        Return ConvertMediaCollectionToMediaItem2(coll, Nothing)
    End Function

    ''' <summary>
    ''' Finds album, artist or genre folders by name in the track libraries under a node, merges
    ''' them and returns one page. In each library, the child view matching SearchBy is refreshed
    ''' and filtered with SearchText through BuildMediaCollectionList, so the filter syntax applies.
    ''' Each library adds at most MaxItems matches, counted from its first one. Libraries of other
    ''' types, and SearchBy values other than these three, add nothing.
    ''' </summary>
    Public Function SearchForMediaServiceCollections(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer,
                                                     ByVal SearchText As String, ByVal SearchBy As SearchByAttributeEnum, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection
        Dim libIDList As New List(Of String)
        Dim coll As MediaCollection = Nothing

        ' Build a list of library ID's that need to be searched
        Dim ItemToSearch As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(CollectionID), NavigateListItem)

        Select Case ItemToSearch.MediaViewType
            Case MediaViewTypeEnum.RootLevel
                For Each i As NavigateListItem In ItemToSearch.ContainedItems
                    libIDList.Add(i.LibID)
                Next
            Case MediaViewTypeEnum.SourceLevel
                ' add all libraries which are associated with this source
                Dim c As MediaCollection = GetMediaCollectionForSourceByGUID(CollectionID)
                For Each i As MediaCollection In c.MediaCollections
                    libIDList.Add(i.ID)
                Next
            Case MediaViewTypeEnum.ServiceLevel
                ' add only the library associated with the ID being searched
                libIDList.Add(ItemToSearch.LibID)
            Case Else
                libIDList.Add(ItemToSearch.LibID)
        End Select

        If SearchText IsNot Nothing Then
            coll = New MediaCollection
            With coll
                .AllowAddToQueue = True
                .AllowDeleteItems = False
                .AllowSelect = True
                .Attributes = New List(Of KeyValueElem)
                .Attributes.Add(CreateKeyValueElem("Type", "SearchResults"))
                .ID = Guid.NewGuid.ToString
                .Name = "Search Results"
                .MediaCollections = New List(Of MediaCollection)
                coll.TotalItemsAvailable = 0
            End With

            For Each LibID As String In libIDList
                'get the target item to be searched
                Dim itemToSearchForMatch As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(LibID), NavigateListItem)
                Dim mType As MediaItemTypeEnum = itemToSearchForMatch.MediaItemType
                'determin the type of library and process the search results
                Select Case mType
                    Case MediaItemTypeEnum.iPod, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.WindowsMedia
                        For Each childNode As NavigateListItem In itemToSearchForMatch.ContainedItems
                            Dim addItems As Boolean = False

                            'set the AddFlag
                            Select Case SearchBy
                                Case SearchByAttributeEnum.SearchAlbums
                                    If childNode.MediaViewType = MediaViewTypeEnum.ViewByAlbum Then
                                        addItems = True
                                    End If
                                Case SearchByAttributeEnum.SearchArtists
                                    If childNode.MediaViewType = MediaViewTypeEnum.ViewByArtist Then
                                        addItems = True
                                    End If
                                Case SearchByAttributeEnum.SearchGenres
                                    If childNode.MediaViewType = MediaViewTypeEnum.ViewByGenre Then
                                        addItems = True
                                    End If
                            End Select
                            'does this node have matching items to add?
                            If addItems Then
                                RefreshFolders(childNode)
                                ' Every library is read from position 0; paging over the merged
                                ' list happens after the loop.
                                Dim matchedItems As List(Of MediaCollection) = BuildMediaCollectionList(childNode, 0, MaxItems, SearchText, IncludeAttributes).MediaCollections
                                'have items been found?
                                If matchedItems IsNot Nothing Then
                                    coll.MediaCollections.AddRange(matchedItems)
                                End If
                            End If
                        Next
                End Select
            Next

            ' The total is taken before paging, so it counts all merged matches.
            coll.TotalItemsAvailable = coll.MediaCollections.Count

            'build the start and end index for the search results
            If StartIndex > 0 Then
                If coll.MediaCollections.Count > StartIndex Then
                    coll.MediaCollections.RemoveRange(0, StartIndex)
                Else
                    coll.MediaCollections.Clear()
                End If
            End If
            If coll.MediaCollections.Count > MaxItems Then
                coll.MediaCollections.RemoveRange(MaxItems, coll.MediaCollections.Count - MaxItems)
            End If

            ' save the results for later lookup use
            NavigateGlobals.SearchResults.Add(coll.ID, coll)
        End If
        Return coll
    End Function

    ''' <summary>
    ''' Classifies a library ID by asking, in order, the device media libraries, the music-service
    ''' manager and the well-known ID list; the first that recognises it wins. Example:
    ''' WellKnownGUIDs(4), when not claimed by the first two, maps through MediaServiceType(4) to
    ''' FM. Matching against the well-known list is an exact string comparison, so letter case must
    ''' match the stored strings.
    ''' </summary>
    Private Function DiscoverLibraryType(ByVal LibID As String) As MediaItemTypeEnum
        Dim l As MediaLibraryBase

        ' is this library id an audio device or a media service?
        l = MediaLibrary.GetMediaLibraryByID(LibID)
        If l IsNot Nothing Then
            ' this library corresponds to an audio device like iPod, etc, return its type
            Return l.Type
        ElseIf MSManager.IsMusicServiceID(LibID) Then
            ' this library is an iNet device
            Return MediaItemTypeEnum.iNetRadio
        ElseIf WellKnownGUIDs.Contains(LibID) Then
            ' determine the type of media service that matches the well known id
            Return MediaServiceType(Array.IndexOf(WellKnownGUIDs, LibID))
        Else
            Return MediaItemTypeEnum.Unknown
        End If
    End Function

    ''' <summary>
    ''' Lets the music-service manager turn an item or collection ID into library selections and
    ''' appends them to the source's player. Source must be an audio-player source for the cast to
    ''' succeed. The return value is the insert point the player reports.
    ''' </summary>
    Public Function PlayMediaItemsWithMusicService(ByVal Source As AVMatrixSwitch.AVSource, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As AddToQueueEnum) As Integer
        Dim mls As List(Of MediaLibrarySelection)
        Dim NowPlayingInsertPoint As Integer

        mls = MSManager.PlayMediaCollectionOrItem(ItemID, Filter)
        NowPlayingInsertPoint = CType(Source, AVSource_AudioPlayer).Player.AddToNowPlayingList(mls, AddToQueue, True)
        Return NowPlayingInsertPoint
    End Function

    ''' <summary>
    ''' Plays a chosen subset of a folder's entries on an audio-player source. The folder is
    ''' resolved as a music-service collection, as a navigation node (its first 10000 entries) or as
    ''' an earlier search result. Folder entries become selections through their navigation nodes
    ''' and tracks through their encoded IDs. Entries with neither flag, such as stations and
    ''' streams, are skipped. Returns 0 when the folder cannot be resolved.
    ''' </summary>
    Public Function PlaySelectionList2(ByVal Source As AVMatrixSwitch.AVSource, ByVal CollectionID As String, ByVal ItemIDs As List(Of String), ByVal IncludeItems As Boolean, ByVal AddToQueue As Integer) As Integer
        Dim m As MediaItem2 = Nothing, NowPlayingInsertPoint As Integer = 0
        If MSManager.IsMusicServiceID(CollectionID) Then
            m = GetMediaItemsFromMusicService(CollectionID, 0, 10000, Nothing)
        Else
            Dim l As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(CollectionID), NavigateListItem)
            If l IsNot Nothing Then
                m = GetMediaServiceItems2(CollectionID, 0, 10000, Nothing)
            ElseIf NavigateGlobals.SearchResults.Contains(CollectionID) Then
                m = CType(NavigateGlobals.SearchResults(CollectionID), MediaItem2)
            End If
        End If

        If m IsNot Nothing Then
            Dim plist As New List(Of MediaLibrarySelection)
            For Each l As MediaItem2 In m.MediaItems
                Dim AddItem As Boolean = False
                ' Example: for entries a, b and c with ItemIDs holding b, IncludeItems True plays
                ' b, and False plays a and c.
                If IncludeItems Then
                    'to be played, the item must be a member of the ItemIDs list
                    AddItem = ItemIDs.Contains(l.ID)
                Else
                    'to be played, the item must not be a member of the ItemIDs list
                    AddItem = Not (ItemIDs.Contains(l.ID))
                End If
                If AddItem Then
                    ' The folder flag is tested first, so an entry with both the folder and track
                    ' flags is played as a folder.
                    If (l.Flags And MediaItem2FlagsEnum.MediaCollection) = MediaItem2FlagsEnum.MediaCollection Then
                        Dim n As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(l.ID), NavigateListItem)
                        If n IsNot Nothing Then
                            ' A folder that is not registered in the navigation table, such as a
                            ' music-service folder, adds nothing.
                            plist.AddRange(CreateSelectionListFromCollection(l.ID, l.Name, n.LibID, n.MediaItemType, n.MediaViewType, Nothing))
                        End If
                    ElseIf (l.Flags And MediaItem2FlagsEnum.MediaItemTrack) = MediaItem2FlagsEnum.MediaItemTrack Then
                        ' Track IDs here are the encoded position-hyphen-media form made by
                        ' CreateMediaItem.
                        Dim s As MediaLibrarySelection = CreateSelectionFromMediaItem(Source, DecodeMediaItemID(l.ID), DecodeLibraryID(l.ID), Nothing)
                        If s IsNot Nothing Then
                            plist.Add(s)
                        End If
                    End If
                End If
            Next
            ' All chosen entries are handed over in one call, so they are inserted together at one
            ' point in the now-playing list.
            NowPlayingInsertPoint = CType(Source, AVSource_AudioPlayer).Player.AddToNowPlayingList(plist, AddToQueue, True)
        End If
        Return NowPlayingInsertPoint
    End Function

    ''' <summary>
    ''' Plays one ID on a source. A music-service item is tried first, then a navigation node. An ID
    ''' that is not a node is looked up among search results and otherwise decoded as an encoded
    ''' track or station ID. For a node, a playable item is queued directly, while a folder becomes
    ''' a selection list only on media-player sources. On other sources a folder plays nothing and 0
    ''' is returned.
    ''' </summary>
    Public Function PlaySelection2(ByVal Source As AVMatrixSwitch.AVSource, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As AddToQueueEnum) As Integer
        If MSManager.IsMusicServiceID(ItemID) Then
            Return PlayMediaItemsWithMusicService(Source, ItemID, Filter, AddToQueue)
        End If

        Dim NowPlayingInsertPoint As Integer

        Dim item As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(ItemID), NavigateListItem)
        If item Is Nothing Then
            ' did not find the selection in the Navigation table, look in the search results table
            If NavigateGlobals.SearchResults.Contains(ItemID) Then
                ' MediaCollection search results are played through PlaySelection; the rest are
                ' MediaItem2 results.
                If TypeOf NavigateGlobals.SearchResults(ItemID) Is MediaCollection Then
                    Return PlaySelection(Source, ItemID, Filter, AddToQueue)
                End If
                ' A MediaItem2 result is played only on media-player sources; on a tuner, for one,
                ' nothing is queued and 0 is returned.
                Dim m As MediaItem2 = CType(NavigateGlobals.SearchResults(ItemID), MediaItem2)
                If m IsNot Nothing Then
                    If Source.IsMediaPlayerDevice Then
                        Dim plist As New List(Of MediaLibrarySelection)
                        For Each l As MediaItem2 In m.MediaItems
                            ' Same folder-before-track test and conversions as PlaySelectionList2,
                            ' but applied to every entry of the result.
                            If (l.Flags And MediaItem2FlagsEnum.MediaCollection) = MediaItem2FlagsEnum.MediaCollection Then
                                Dim n As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(l.ID), NavigateListItem)
                                If n IsNot Nothing Then
                                    plist.AddRange(CreateSelectionListFromCollection(l.ID, l.Name, n.LibID, n.MediaItemType, n.MediaViewType, Nothing))
                                End If
                            ElseIf (l.Flags And MediaItem2FlagsEnum.MediaItemTrack) = MediaItem2FlagsEnum.MediaItemTrack Then
                                Dim s As MediaLibrarySelection = CreateSelectionFromMediaItem(Source, DecodeMediaItemID(l.ID), DecodeLibraryID(l.ID), Nothing)
                                If s IsNot Nothing Then
                                    plist.Add(s)
                                End If
                            End If
                        Next
                        NowPlayingInsertPoint = CType(Source, AVSource_AudioPlayer).Player.AddToNowPlayingList(plist, AddToQueue, True)
                    End If
                End If
            Else
                ' the selected item must be part of the search results, (no ID mapping exists in Navigation table for it)
                Dim mediaID As String = DecodeMediaItemID(ItemID)
                Dim libID As String = DecodeLibraryID(ItemID)
                ' Example: 4-S1 decodes to the FM band's well-known ID and station S1, and
                ' AddMediaItemToQueue then tunes a tuner source to it. Both parts must decode, so
                ' an ID without a hyphen or with an unregistered position plays nothing.
                If mediaID IsNot Nothing And libID IsNot Nothing Then
                    NowPlayingInsertPoint = AddMediaItemToQueue(Source, mediaID, libID, Nothing, AddToQueue)
                End If
            End If
        Else
            ' A playable node is queued under its own ID and library, and the Filter is passed
            ' along.
            If item.isMediaItem Then
                ' found a matching Navigation table entry and the selection item is a playable track
                NowPlayingInsertPoint = AddMediaItemToQueue(Source, item.ID, item.LibID, Filter, AddToQueue)
            ElseIf Source.IsMediaPlayerDevice Then
                ' found the selected item in the navigation view and the source is a media player
                Dim plist As List(Of MediaLibrarySelection) = CreateSelectionListFromCollection(item.CollectionItem.ID, item.CollectionItem.Name, item.LibID, item.MediaItemType, item.MediaViewType, Filter)
                NowPlayingInsertPoint = CType(Source, AVSource_AudioPlayer).Player.AddToNowPlayingList(plist, AddToQueue, True)
            End If
        End If
        Return NowPlayingInsertPoint
    End Function

    ''' <summary>
    ''' MediaCollection-based twin of PlaySelection2 without the music-service branch. Search
    ''' results here are cast to MediaCollection. Their folder entries are resolved through the
    ''' navigation table, and their MediaItems are decoded from their encoded MediaIDs.
    ''' </summary>
    Public Function PlaySelection(ByVal Source As AVMatrixSwitch.AVSource, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As AddToQueueEnum) As Integer
        Dim NowPlayingInsertPoint As Integer

        Dim item As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(ItemID), NavigateListItem)

        If item Is Nothing Then
            'processing SearchResults?
            If NavigateGlobals.SearchResults.Contains(ItemID) Then
                Dim m As MediaCollection = CType(NavigateGlobals.SearchResults(ItemID), MediaCollection)
                If m IsNot Nothing Then
                    If Source.IsMediaPlayerDevice Then
                        Dim plist As New List(Of MediaLibrarySelection)
                        If m.MediaCollections IsNot Nothing Then
                            For Each i As MediaCollection In m.MediaCollections
                                Dim l As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(i.ID), NavigateListItem)
                                If l IsNot Nothing Then
                                    plist.AddRange(CreateSelectionListFromCollection(i.ID, i.Name, l.LibID, l.MediaItemType, l.MediaViewType, Nothing))
                                End If
                            Next
                        End If
                        If m.MediaItems IsNot Nothing Then
                            For Each i As MediaItem In m.MediaItems
                                ' MediaID carries the encoded position-hyphen-media form, which is
                                ' split here into the two parts CreateSelectionFromMediaItem
                                ' needs.
                                Dim s As MediaLibrarySelection = CreateSelectionFromMediaItem(Source, DecodeMediaItemID(i.MediaID), DecodeLibraryID(i.MediaID), Nothing)
                                If s IsNot Nothing Then
                                    plist.Add(s)
                                End If
                            Next
                        End If
                        ' The whole result goes to the player as one list, so all its folders and
                        ' tracks share one insert point.
                        NowPlayingInsertPoint = CType(Source, AVSource_AudioPlayer).Player.AddToNowPlayingList(plist, AddToQueue, True)
                    End If
                End If
            Else
                Dim mediaID As String = DecodeMediaItemID(ItemID)
                Dim libID As String = DecodeLibraryID(ItemID)
                If mediaID IsNot Nothing And libID IsNot Nothing Then
                    NowPlayingInsertPoint = AddMediaItemToQueue(Source, mediaID, libID, Nothing, AddToQueue)
                End If
            End If
        Else
            If item.isMediaItem Then
                NowPlayingInsertPoint = AddMediaItemToQueue(Source, item.ID, item.LibID, Filter, AddToQueue)
            ElseIf Source.IsMediaPlayerDevice Then
                Dim plist As List(Of MediaLibrarySelection) = CreateSelectionListFromCollection(item.CollectionItem.ID, item.CollectionItem.Name, item.LibID, item.MediaItemType, item.MediaViewType, Filter)
                NowPlayingInsertPoint = CType(Source, AVSource_AudioPlayer).Player.AddToNowPlayingList(plist, AddToQueue, True)
            End If
        End If
        Return NowPlayingInsertPoint
    End Function

    ''' <summary>
    ''' Plays one item from a library on a source. It returns 1 after a successful tune, the
    ''' player's insert point after queueing, or 0 when nothing happened. The library node
    ''' registered under LibID decides the path: band types look the station up in the radio
    ''' database and tune a tuner source. Any other type is queued on a player or streamer source as
    ''' a single selection. Any exception is swallowed and leaves the result at the value it had
    ''' reached.
    ''' </summary>
    Private Function AddMediaItemToQueue(ByVal Source As AVMatrixSwitch.AVSource, ByVal ItemID As String, ByVal LibID As String, ByVal Filter As String, ByVal AddToQueue As AddToQueueEnum) As Integer
        Dim NowPlayingInsertPoint As Integer
        Dim library As MediaItemTypeEnum = MediaItemTypeEnum.Unknown

        Try
            ' verify that the media type is stored in the library list, otherwise it has been changed by the user, do not play!
            Dim item As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(LibID), NavigateListItem)
            If item IsNot Nothing Then
                library = item.MediaItemType
                Select Case library
                    Case MediaItemTypeEnum.AM, MediaItemTypeEnum.DAB, MediaItemTypeEnum.FM,
                         MediaItemTypeEnum.Sirius, MediaItemTypeEnum.WX, MediaItemTypeEnum.XM
                        'ensure that the radio database is available
                        Dim radiodb = CType(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)
                        If radiodb IsNot Nothing Then
                            'ensure that the requested station is actually in the Radio DataBase
                            Dim ItemIDStation As RadioLibrary.Radio.RadioStation = radiodb.GetStationByStationID(library, ItemID)
                            If ItemIDStation IsNot Nothing Then
                                If Source.IsTunerDevice Then
                                    Dim tuner As AVSource_Tuner = CType(Source, AVSource_Tuner)
                                    ' A station's Setting wins. Only when it is empty are the
                                    ' preset bank and preset used, and both must differ from -1. A
                                    ' station with neither leaves the result at 0.
                                    If StringNotNullEmptyOrBlank(ItemIDStation.Setting) Then
                                        tuner.TuneToStation(ItemIDStation.Setting)
                                        NowPlayingInsertPoint = 1
                                    ElseIf (Not (ItemIDStation.PresetID = -1)) And (Not (ItemIDStation.PresetBankID = -1)) Then
                                        tuner.TuneToPreset(ItemIDStation.PresetBankID, ItemIDStation.PresetID)
                                        NowPlayingInsertPoint = 1
                                    End If
                                End If
                            End If
                        End If
                    Case Else
                        ' Sources that are neither players nor streamers fall through and return
                        ' 0.
                        If Source.IsWMPDevice Or Source.IsExstreamerDevice Then
                            ' add the selected item to the wmp/exstreamer now playing list
                            Dim player As AVSource_AudioPlayer = CType(Source, AVSource_AudioPlayer)
                            Dim ml As New MediaLibrarySelection
                            Dim mList As New List(Of MediaLibrarySelection)
                            With ml
                                .MediaLibraryID = LibID
                                .MediaType = library
                                ' The item ID is stored as both StationID and ItemID, with
                                ' ItemIndex -1 and the ByItem selection type.
                                .ItemIndex = -1
                                .StationID = ItemID
                                .ItemID = ItemID
                                .SelectionType = MediaLibrarySelectionEnum.ByItem
                            End With
                            mList.Add(ml)
                            NowPlayingInsertPoint = player.Player.AddToNowPlayingList(mList, AddToQueue, True)
                        End If
                End Select
            End If
        Catch ex As System.Exception
            'ignore
        End Try
        Return NowPlayingInsertPoint
    End Function

    ''' <summary>
    ''' Builds the same single-item selection as AddMediaItemToQueue's player path, but returns it
    ''' instead of queueing it. Callers can then collect several tracks into one AddToNowPlayingList
    ''' call. Only track-library items on media-player sources qualify. Everything else, including
    ''' an unknown LibID or an exception, gives Nothing, which the callers skip.
    ''' </summary>
    Private Function CreateSelectionFromMediaItem(ByVal Source As AVMatrixSwitch.AVSource, ByVal ItemID As String, ByVal LibID As String, ByVal Filter As String) As MediaLibrarySelection
        Try
            ' verify that the media type is stored in the library list, otherwise it has been changed by the user, do not play!
            Dim item As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(LibID), NavigateListItem)
            If item IsNot Nothing Then
                Select Case item.MediaItemType
                    Case MediaItemTypeEnum.iPod, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.WindowsMedia
                        If Source.IsMediaPlayerDevice Then
                            ' add the item to the wmp now playing list
                            Dim player As AVSource_AudioPlayer = CType(Source, AVSource_AudioPlayer)
                            Dim ml As New MediaLibrarySelection
                            With ml
                                .MediaLibraryID = LibID
                                .MediaType = item.MediaItemType
                                .ItemIndex = -1
                                .StationID = ItemID
                                .ItemID = ItemID
                                .SelectionType = MediaLibrarySelectionEnum.ByItem
                            End With
                            Return ml
                        End If
                End Select
            End If
        Catch ex As System.Exception
            'ignore
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Translates a folder into the player's selection form. The folder's view type picks the
    ''' selection type and whether the name fills the Artist, Genre, Album or Playlist field.
    ''' Example: a ViewAlbumsByArtist node named Blue gives a ByArtist selection with Artist Blue. A
    ''' global playlist folder instead returns that playlist's own selection list for its ID. Views
    ''' not listed keep the selection's default type, and every non-playlist view returns a
    ''' one-entry list.
    ''' </summary>
    Private Function CreateSelectionListFromCollection(ByVal ID As String, ByVal Name As String, ByVal LibID As String, ByVal MediaType As MediaItemTypeEnum, ByVal ViewType As MediaViewTypeEnum, ByVal Filter As String) As List(Of MediaLibrarySelection)
        Dim ml As New MediaLibrarySelection
        ml.Filter = Filter
        ml.MediaLibraryID = LibID
        ml.MediaType = MediaType
        With ml
            Select Case ViewType
                Case MediaViewTypeEnum.ViewAlbumsByArtist
                    .Artist = Name
                    .SelectionType = MediaLibrarySelectionEnum.ByArtist
                Case MediaViewTypeEnum.ViewAlbumsByGenre
                    .Genre = Name
                    .SelectionType = MediaLibrarySelectionEnum.ByGenre
                Case MediaViewTypeEnum.ViewByAlbum
                    .SelectionType = MediaLibrarySelectionEnum.ByAlbum
                Case MediaViewTypeEnum.ViewByArtist
                    .SelectionType = MediaLibrarySelectionEnum.ArtistTracks
                Case MediaViewTypeEnum.ViewByGenre
                    .Genre = Name
                    .SelectionType = MediaLibrarySelectionEnum.ByAllGenres
                Case MediaViewTypeEnum.ViewByPlaylist
                    .Playlist = Name
                    .SelectionType = MediaLibrarySelectionEnum.ByPlaylist
                Case MediaViewTypeEnum.ViewBySong
                    .SelectionType = MediaLibrarySelectionEnum.ByItem
                Case MediaViewTypeEnum.ViewMediaItems
                    .Album = Name
                    .SelectionType = MediaLibrarySelectionEnum.ByItem
                Case MediaViewTypeEnum.ViewPlaylistMediaItems
                    .Playlist = Name
                    .SelectionType = MediaLibrarySelectionEnum.ByPlaylist
                Case MediaViewTypeEnum.ViewGlobalPlaylistMediaItems
                    Return globalPlaylists.PlayLanraLorPlaylist(ID)
            End Select
        End With
        Dim l As New List(Of MediaLibrarySelection)
        l.Add(ml)
        Return l
    End Function

    ''' <summary>
    ''' Returns the first media-player source in matrix order, or Nothing when there is none. It
    ''' assumes a matrix is loaded.
    ''' </summary>
    Private Function FindAudioPlayerSource() As AVSource_AudioPlayer
        For i As Integer = 0 To CurrentMatrix.Matrix.NumberOfSources.Value - 1
            Dim s As AVSource = CurrentMatrix.Matrix.Sources(i)
            If s.IsMediaPlayerDevice Then
                Return CType(s, AVSource_AudioPlayer)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists the tracks of one global playlist, page by page. Each of the playlist's stored
    ''' selections is expanded into concrete items by the player of the first media-player source.
    ''' Items are filtered by title when their library is known, and pass unfiltered otherwise. They
    ''' are then skipped up to StartIndex and collected up to MaxItems. A media-player source must
    ''' exist in the current matrix, because its player does the expansion.
    ''' </summary>
    Public Function BuildMediaItemListForLanraLorPlaylist(ByVal mc As MediaCollection, ByVal PlaylistID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String, ByVal IncludeAttributes As List(Of KeyValueElem)) As List(Of MediaItem)
        Dim mList As List(Of MediaItem) = Nothing
        Dim plInfo As New CTPlaylistInfo
        plInfo.PlaylistID = PlaylistID
        Dim cts As List(Of MediaLibrarySelection) = globalPlaylists.GetPlaylistSelections(plInfo)
        Dim audioPlayerSource As AVSource_AudioPlayer = FindAudioPlayerSource()

        If cts IsNot Nothing Then
            mList = New List(Of MediaItem)
            Dim mFilterType As FilterTypeEnum
            Dim mItemCount As Integer = 0
            Dim matchCount As Integer = 0
            ' Filter syntax is resolved once and applied to every expanded item.
            Dim mFilterString As String = CalculateFilterTypeAndFormatSearchString(Filter, mFilterType)

            For Each ml As MediaLibrarySelection In cts
                Dim library As MediaLibraryBase = MediaLibrary.GetMediaLibraryByID(ml.MediaLibraryID)
                Dim mItems As ArrayList = audioPlayerSource.Player.BuildSelectionList(ml)
                If mItems IsNot Nothing Then
                    With mc
                        ' The running total grows by every expanded item before filtering, so with
                        ' a filter it counts more items than can be listed.
                        .TotalItemsAvailable += mItems.Count
                    End With
                    For Each o As Object In mItems
                        ' Example: StartIndex 5 and MaxItems 10 skip the first five matching items
                        ' and stop after ten more have been added. A match that cannot be
                        ' converted still uses up its position, but not one of the ten slots.
                        If library Is Nothing OrElse TextMatchesFilter(library.Title(o), mFilterString, mFilterType) Then
                            If mItemCount >= StartIndex Then
                                Dim m As MediaItem = Nothing
                                ' Internet radio selections are resolved through the music-service
                                ' manager rather than CreateMediaItem, and only when their
                                ' StationID is a music-service ID.
                                If ml.MediaType = MediaItemTypeEnum.iNetRadio Then
                                    ' this is a music service, we need to get the stream info for the stream id
                                    If MSManager.IsMusicServiceID(ml.StationID) Then
                                        Dim i As MusicServiceStreamItem = CType(MSManager.GetMusicServiceMediaItem(ml.StationID, True), MusicServiceStreamItem)
                                        If i IsNot Nothing Then
                                            m = ConvertMusicServiceStreamItemToMediaItem(i)
                                        End If
                                    End If
                                Else
                                    ' create a media item from the unknown object
                                    m = CreateMediaItem(o, ml.MediaLibraryID, IncludeAttributes)
                                End If
                                If m IsNot Nothing Then
                                    mList.Add(m)
                                    matchCount += 1
                                End If
                                If matchCount >= MaxItems Then
                                    Exit For
                                End If
                            End If
                            mItemCount += 1
                        End If
                    Next
                End If
                ' The outer loop must also stop once the page is full, because the Exit For inside
                ' leaves only the inner loop.
                If matchCount >= MaxItems Then
                    Exit For
                End If
            Next
        End If
        Return mList
    End Function

    ''' <summary>
    ''' Lists the playable entries of a leaf folder. The result copies the folder's display flags
    ''' and shares its attribute list. The folder's media type then picks the source: the radio
    ''' database for bands and internet radio, the device library for track folders, or the global
    ''' playlist store. Each path pages with StartIndex, MaxItems and Filter and adds to the
    ''' collection's TotalItemsAvailable.
    ''' </summary>
    Private Function BuildMediaItemList(ByVal item As NavigateListItem, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection
        Dim coll As New MediaCollection

        With coll
            .AllowAddToQueue = item.CollectionItem.AllowAddToQueue
            .AllowDeleteItems = item.CollectionItem.AllowDeleteItems
            .AllowSelect = item.CollectionItem.AllowSelect
            .AllowSortAndIndex = item.CollectionItem.AllowSortAndIndex
            .ArtworkID = item.CollectionItem.ArtworkID
            .ID = item.ID
            .Name = item.CollectionItem.Name
            .Attributes = item.CollectionItem.Attributes
        End With

        Select Case item.MediaItemType
            Case MediaItemTypeEnum.AM, MediaItemTypeEnum.DAB, MediaItemTypeEnum.FM, MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.WX, MediaItemTypeEnum.XM
                Dim List As ArrayList
                Dim radiodb = CType(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)

                ' Favorites and All Stations views have their own queries. Any other radio folder
                ' is a category whose name selects the stations.
                Select Case item.MediaViewType
                    Case MediaViewTypeEnum.ViewByFavorites
                        List = radiodb.GetStationFavorites(item.MediaItemType, True)
                    Case MediaViewTypeEnum.ViewAllStations
                        List = radiodb.GetStationsByCategory(item.MediaItemType, Nothing)
                    Case Else
                        List = radiodb.GetStationsByCategory(item.MediaItemType, item.CollectionItem.Name)
                End Select

                coll.MediaItems = BuildListFromRadioStationList(coll, item.LibID, List, StartIndex, MaxItems, Filter, IncludeAttributes)
            Case MediaItemTypeEnum.iPod, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.WindowsMedia

                Dim List As ArrayList = Nothing
                Dim Sort As Boolean = False
                Dim library As MediaLibraryBase = MediaLibrary.GetMediaLibraryByID(item.LibID)

                ' An album folder fetches its tracks by its name, and a playlist folder copies the
                ' named playlist's entries one by one into an ArrayList.
                Select Case item.MediaViewType
                    Case MediaViewTypeEnum.ViewMediaItems 'album
                        List = library.GetMediaLibraryObjects(MediaViews.All, item.CollectionItem.Name, Nothing, Nothing, Nothing)
                    Case MediaViewTypeEnum.ViewPlaylistMediaItems
                        List = New ArrayList
                        Dim pl As PlaylistBase = library.PlaylistCollection.GetByName(item.CollectionItem.Name)
                        For Each sItem In pl
                            List.Add(sItem)
                        Next
                        Sort = True
                End Select

                ' Track lists are sent without sort-and-index, whatever the folder allows.
                coll.AllowSortAndIndex = False
                coll.MediaItems = BuildListFromMediaItemBaseObjectList(coll, item.LibID, List, StartIndex, MaxItems, Filter, IncludeAttributes)
            Case MediaItemTypeEnum.globalPlaylists
                ' The folder's own ID is the playlist ID here.
                coll.MediaItems = BuildMediaItemListForLanraLorPlaylist(coll, item.ID, StartIndex, MaxItems, Filter, IncludeAttributes)
        End Select
        Return coll
    End Function

    ''' <summary>
    ''' Pages a station list into MediaItems after filtering on station descriptions. Matches before
    ''' StartIndex are counted but skipped, and at most MaxItems are returned. The list stays
    ''' Nothing when the page is empty. Example: 30 stations, no filter, StartIndex 10 and MaxItems
    ''' 10 return stations 10 to 19.
    ''' </summary>
    Private Function BuildListFromRadioStationList(ByVal mc As MediaCollection, ByVal LibID As String, ByVal List As ArrayList, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String, ByVal IncludeAttributes As List(Of KeyValueElem)) As List(Of MediaItem)
        Dim mItems As List(Of MediaItem) = Nothing
        Dim mFilterType As FilterTypeEnum
        Dim mFilterString As String = CalculateFilterTypeAndFormatSearchString(Filter, mFilterType)
        Dim mItemCount As Integer = 0
        Dim matchCount As Integer = 0

        For Each o As RadioLibrary.Radio.RadioStation In List
            If TextMatchesFilter(o.Description, mFilterString, mFilterType) Then
                If matchCount >= StartIndex Then
                    mItemCount += 1
                    If mItems Is Nothing Then
                        mItems = New List(Of MediaItem)
                    End If
                    ' build a media item from the unknown object 
                    Dim itemType As String = Nothing
                    ' A station's library ID is its band's well-known ID, or the given LibID for
                    ' internet radio. An FM station therefore encodes as 4-hyphen-station ID,
                    ' which later lets AddMediaItemToQueue find the FM band node. Other radio
                    ' types get no library ID.
                    Select Case o.RadioType
                        Case MediaItemTypeEnum.AM
                            itemType = WellKnownGUIDs(2)
                        Case MediaItemTypeEnum.DAB
                            itemType = WellKnownGUIDs(3)
                        Case MediaItemTypeEnum.FM
                            itemType = WellKnownGUIDs(4)
                        Case MediaItemTypeEnum.Sirius
                            itemType = WellKnownGUIDs(5)
                        Case MediaItemTypeEnum.XM
                            itemType = WellKnownGUIDs(6)
                        Case MediaItemTypeEnum.iNetRadio
                            itemType = LibID
                    End Select
                    mItems.Add(CreateRadioStationMediaItem(o, itemType, IncludeAttributes))
                    If mItemCount >= MaxItems Then
                        ' Reaching MaxItems marks the total with -1 and stops scanning, so
                        ' stations after this one are never tested against the filter.
                        mc.TotalItemsAvailable = -1
                        Exit For
                    End If
                End If
                matchCount += 1
            End If
        Next

        ' Without a filter, the whole list length is added to the running total. With a filter, a
        ' page that stopped at MaxItems keeps the -1 mark, and otherwise the number of items on
        ' the page is added.
        If Filter Is Nothing Then
            mc.TotalItemsAvailable += List.Count
        ElseIf mc.TotalItemsAvailable <> -1 Then
            If mItems IsNot Nothing Then
                mc.TotalItemsAvailable += mItems.Count
            End If
        End If
        Return mItems
    End Function

    ''' <summary>
    ''' Same paging and total logic as BuildListFromRadioStationList, for library objects filtered
    ''' on their titles. The library is resolved once from LibID, and CreateMediaItem resolves it
    ''' again for each object. Here the no-filter test is made on the formatted filter string, so a
    ''' filter of a single * counts as no filter.
    ''' </summary>
    Private Function BuildListFromMediaItemBaseObjectList(ByVal mc As MediaCollection, ByVal LibID As String, ByVal List As ArrayList, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String, ByVal IncludeAttributes As List(Of KeyValueElem)) As List(Of MediaItem)
        Dim library As MediaLibraryBase = MediaLibrary.GetMediaLibraryByID(LibID)
        Dim mItems As List(Of MediaItem) = Nothing
        Dim mFilterType As FilterTypeEnum
        Dim mFilterString As String = CalculateFilterTypeAndFormatSearchString(Filter, mFilterType)
        Dim mItemCount As Integer = 0
        Dim matchCount As Integer = 0

        For Each o As Object In List
            If TextMatchesFilter(library.Title(o), mFilterString, mFilterType) Then
                If matchCount >= StartIndex Then
                    mItemCount += 1
                    If mItems Is Nothing Then
                        mItems = New List(Of MediaItem)
                    End If
                    ' build a media item from the unknown object 
                    mItems.Add(CreateMediaItem(o, LibID, IncludeAttributes))
                    If mItemCount >= MaxItems Then
                        mc.TotalItemsAvailable = -1
                        Exit For
                    End If
                End If
                matchCount += 1
            End If
        Next

        If mFilterString Is Nothing Then
            mc.TotalItemsAvailable += List.Count
        ElseIf mc.TotalItemsAvailable <> -1 Then
            If mItems IsNot Nothing Then
                mc.TotalItemsAvailable += mItems.Count
            End If
        End If
        Return mItems
    End Function

    ''' <summary>
    ''' Lists a folder's child folders one page at a time, filtered on child names. The result
    ''' copies the folder's flags and shares its attributes. Children go in as their own collection
    ''' objects, or as trimmed copies when IncludeAttributes is given and the child has attributes.
    ''' TotalItemsAvailable is the count of all children, filtered or not, and MediaCollections
    ''' stays Nothing for an empty page.
    ''' </summary>
    Private Function BuildMediaCollectionList(ByVal item As NavigateListItem, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection
        Dim mFilterType As FilterTypeEnum
        Dim mItemCount As Integer = 0
        Dim matchCount As Integer = 0
        Dim mCollections As New MediaCollection

        With item.CollectionItem
            mCollections.AllowAddToQueue = .AllowAddToQueue
            mCollections.AllowSelect = .AllowSelect
            mCollections.AllowDeleteItems = .AllowDeleteItems
            mCollections.AllowLibraryRefresh = .AllowLibraryRefresh
            mCollections.AllowEject = .AllowEject
            mCollections.AllowSortAndIndex = .AllowSortAndIndex
            mCollections.SelectByImageRecommended = .SelectByImageRecommended
            mCollections.ID = .ID
            mCollections.Name = .Name
            mCollections.Attributes = .Attributes
        End With
        Dim mFilterString As String = CalculateFilterTypeAndFormatSearchString(Filter, mFilterType)

        For Each mNavItem As NavigateListItem In item.ContainedItems
            If TextMatchesFilter(mNavItem.CollectionItem.Name, mFilterString, mFilterType) Then
                If matchCount >= StartIndex Then
                    mItemCount += 1
                    If mCollections.MediaCollections Is Nothing Then
                        mCollections.MediaCollections = New List(Of MediaCollection)
                    End If
                    ' And evaluates both operands. A child with no attributes is added as it is,
                    ' even when IncludeAttributes is given.
                    If IncludeAttributes IsNot Nothing And mNavItem.CollectionItem.Attributes IsNot Nothing Then
                        mCollections.MediaCollections.Add(CopyMediaCollectionAndFilterAttributes(mNavItem.CollectionItem, IncludeAttributes))
                    Else
                        mCollections.MediaCollections.Add(mNavItem.CollectionItem)
                    End If
                    ' Example: with 40 children, no filter, StartIndex 20 and MaxItems 10,
                    ' children 20 to 29 are listed and the total reads 40.
                    If mItemCount >= MaxItems Then
                        Exit For
                    End If
                End If
                matchCount += 1
            End If
        Next
        mCollections.TotalItemsAvailable = item.ContainedItems.Count

        Return mCollections
    End Function

    ''' <summary>
    ''' Turns the client's filter syntax into a match mode and a lowercase search string. =Rock
    ''' gives Equals rock, *rock* gives Contains rock, *rock gives EndsSwith rock, Rock* gives
    ''' StartsWith rock and a plain Rock gives Contains rock. A lone * and a Nothing filter both
    ''' return Nothing with mode None, which matches everything. An empty filter becomes Contains
    ''' with an empty string, which also matches every name.
    ''' </summary>
    Private Function CalculateFilterTypeAndFormatSearchString(ByVal Filter As String, ByRef FilterType As FilterTypeEnum) As String
        FilterType = FilterTypeEnum.None
        If Filter IsNot Nothing Then
            If Filter.StartsWith("=") Then
                FilterType = FilterTypeEnum.Equals
                Filter = Filter.Substring(1)
            ElseIf Filter.StartsWith("*") Then
                If Filter.Length > 1 Then
                    If Filter.EndsWith("*") Then
                        FilterType = FilterTypeEnum.Contains
                        Filter = Filter.Substring(1)
                        If Filter.Length > 0 Then
                            Filter = Filter.Substring(0, Filter.Length - 1)
                        End If
                    Else
                        FilterType = FilterTypeEnum.EndsSwith
                        Filter = Filter.Substring(1)
                    End If
                Else
                    ' no search item specified
                    FilterType = FilterTypeEnum.None
                    Return Nothing
                End If
            Else
                If Filter.EndsWith("*") Then
                    FilterType = FilterTypeEnum.StartsWith
                    Filter = Filter.Substring(0, Filter.Length - 1)
                Else
                    FilterType = FilterTypeEnum.Contains
                End If
            End If
            Return Filter.ToLower
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares the lowercased text with the already lowercased filter, so matching ignores letter
    ''' case. Mode None accepts every text.
    ''' </summary>
    Private Function TextMatchesFilter(ByVal Text As String, ByVal Filter As String, ByVal FilterType As FilterTypeEnum) As Boolean
        Select Case FilterType
            Case FilterTypeEnum.Contains
                Return Text.ToLower.Contains(Filter)
            Case FilterTypeEnum.EndsSwith
                Return Text.ToLower.EndsWith(Filter)
            Case FilterTypeEnum.Equals
                If Text.ToLower.CompareTo(Filter) = 0 Then
                    Return True
                End If
                Return False
            Case FilterTypeEnum.StartsWith
                Return Text.ToLower.StartsWith(Filter)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Copies the core fields of a MediaItem and keeps only the attributes named in
    ''' FilterAttributes. Flags and display XML are not copied.
    ''' </summary>
    Private Function CopyMediaItemAndFilterAttributes(ByVal mItem As MediaItem, ByVal FilterAttributes As List(Of KeyValueElem)) As MediaItem
        Dim m As New MediaItem

        With m
            .ArtworkID = mItem.ArtworkID
            .MediaID = mItem.MediaID
            .Name = mItem.Name
            .Type = mItem.Type
            .Attributes = CopyFilteredAttributes(mItem.Attributes, FilterAttributes)
        End With
        Return m
    End Function

    ''' <summary>
    ''' Copies a folder's flags, artwork, ID and name together with trimmed attributes, leaving the
    ''' tree node itself untouched. The group name, child lists, totals and the select-by-image flag
    ''' are not copied.
    ''' </summary>
    Private Function CopyMediaCollectionAndFilterAttributes(ByVal collection As MediaCollection, ByVal FilterAttributes As List(Of KeyValueElem)) As MediaCollection
        Dim m As New MediaCollection

        With m
            .AllowAddToQueue = collection.AllowAddToQueue
            .AllowDeleteItems = collection.AllowDeleteItems
            .AllowSelect = collection.AllowSelect
            .AllowSortAndIndex = collection.AllowSortAndIndex
            .AllowLibraryRefresh = collection.AllowLibraryRefresh
            .AllowEject = collection.AllowEject
            .ArtworkID = collection.ArtworkID
            .ID = collection.ID
            .Name = collection.Name
            .Attributes = CopyFilteredAttributes(collection.Attributes, FilterAttributes)
        End With
        Return m
    End Function

    ''' <summary>
    ''' The output follows the order of FilterAttributes, taking for each key the first attribute
    ''' whose key matches ignoring case. Example: attributes Type, Artists and Tracks with the
    ''' filter tracks and Genres give just Tracks. Returns Nothing when nothing matches or
    ''' Attributes is Nothing.
    ''' </summary>
    Private Function CopyFilteredAttributes(ByVal Attributes As List(Of KeyValueElem), ByVal FilterAttributes As List(Of KeyValueElem)) As List(Of KeyValueElem)
        Dim l As List(Of KeyValueElem) = Nothing
        If Attributes IsNot Nothing Then
            For Each mElem As KeyValueElem In FilterAttributes
                For Each aElem As KeyValueElem In Attributes
                    If String.Compare(aElem.Key, mElem.Key, True) = 0 Then
                        If l Is Nothing Then
                            l = New List(Of KeyValueElem)
                        End If
                        l.Add(aElem)
                        Exit For
                    End If
                Next
            Next
        End If
        Return l
    End Function

    ''' <summary>
    ''' Brings a container's children in line with their data source without rebuilding unchanged
    ''' entries. It collects source entries not yet present and children no longer in the source,
    ''' removes the latter, adds the former, sorts and stamps LastUpdated. The view type decides the
    ''' source and the key: artwork ID for album views, name for artist, genre, category and
    ''' playlist views, playlist ID for global playlists, and category name for radio band service
    ''' nodes. Other views are left unchanged.
    ''' </summary>
    Public Sub RefreshFolders(ByVal Collection As NavigateListItem)
        Dim newFolders As New List(Of NavigateListItem)
        'first time querry for folders
        If Collection.MediaViewType = MediaViewTypeEnum.ViewAlbumsByGenre Or Collection.MediaViewType = MediaViewTypeEnum.ViewAlbumsByArtist Or Collection.MediaViewType = MediaViewTypeEnum.ViewByAlbum Then
            Dim FolderList As ArrayList = Nothing
            Dim Library As MediaLibraryBase = MediaLibrary.GetMediaLibraryByID(Collection.LibID)
            Select Case Collection.MediaViewType
                Case MediaViewTypeEnum.ViewAlbumsByGenre
                    FolderList = Library.GetMediaLibraryObjects(MediaViews.ByAlbum, Nothing, Nothing, Collection.CollectionItem.Name, Nothing)
                Case MediaViewTypeEnum.ViewAlbumsByArtist
                    FolderList = Library.GetMediaLibraryObjects(MediaViews.ByAlbum, Nothing, Collection.CollectionItem.Name, Nothing, Nothing)
                Case MediaViewTypeEnum.ViewByAlbum
                    FolderList = Library.GetMediaLibraryObjects(MediaViews.ByAlbum, Nothing, Nothing, Nothing, Nothing)
            End Select

            ' only add new items, update of exiting folders is taken care of by the event handler
            Dim NewFolders2 As New ArrayList
            For Each mai As AlbumInfo In FolderList

                ' If the album does not already exist, add it to the new album list
                Dim AlbumFound As Boolean = True
                If Collection.ContainedItems IsNot Nothing Then
                    For Each c As NavigateListItem In Collection.ContainedItems
                        ' AlbumFound stays True when no child carries the album's artwork ID,
                        ' which is what marks the album as new.
                        If c.CollectionItem.ArtworkID.CompareTo(mai.ArtworkID) = 0 Then
                            AlbumFound = False
                            Exit For
                        End If
                    Next
                End If
                If AlbumFound Then
                    NewFolders2.Add(mai)
                End If
            Next
            ' only need to try if there are items in the collection
            If Collection.ContainedItems IsNot Nothing Then
                ' prune out any albums that are no longer in the list
                For Each c As NavigateListItem In Collection.ContainedItems
                    ' Stale children are gathered in newFolders first and removed after the loop,
                    ' because removing from ContainedItems inside its own For Each would make the
                    ' enumerator throw.
                    Dim DeleteItem As Boolean = True
                    For Each a As AlbumInfo In FolderList
                        If c.CollectionItem.ArtworkID.CompareTo(a.ArtworkID) = 0 Then
                            DeleteItem = False
                            Exit For
                        End If
                    Next
                    If DeleteItem Then
                        newFolders.Add(c)
                    End If
                Next
            End If

            ' finally add any new albums
            For Each navItem As NavigateListItem In newFolders
                Collection.ContainedItems.Remove(navItem)
            Next

            ' New albums are added before the sort, so they take their sorted place among the kept
            ' ones.
            AddAlbumsToNavigationList(Collection, NewFolders2)
            Collection.ContainedItems.Sort(New NavigateListItemComparer)
            Collection.LastUpdated = Now
            Collection.CollectionItem.SelectByImageRecommended = True

        ElseIf Collection.MediaViewType = MediaViewTypeEnum.ViewByArtist Or Collection.MediaViewType = MediaViewTypeEnum.ViewByGenre Or Collection.MediaViewType = MediaViewTypeEnum.ViewSelectCategories Or Collection.MediaViewType = MediaViewTypeEnum.ViewAllCategories Then
            ' Artist and genre views read their folder names from the device library, and category
            ' views from the radio database. With the flags chosen here, artist and genre children
            ' become album folders (ViewAlbumsByArtist or ViewAlbumsByGenre) that can be queued.
            ' Category children become station lists (ViewCategoryStations) that cannot be queued.
            Dim FolderList As ArrayList = Nothing
            Dim RadioDB = CType(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)
            Dim iNetMedia As Boolean = False
            Dim libItems As Boolean = False
            Dim Library As MediaLibraryBase = MediaLibrary.GetMediaLibraryByID(Collection.LibID)
            Dim MediaValue As MediaViewTypeEnum

            Select Case Collection.MediaViewType
                Case MediaViewTypeEnum.ViewByArtist
                    FolderList = Library.GetMediaLibraryObjects(MediaViews.ByArtist, Nothing, Nothing, Nothing, Nothing)
                    iNetMedia = True
                    MediaValue = MediaViewTypeEnum.ViewAlbumsByArtist
                    libItems = True
                Case MediaViewTypeEnum.ViewByGenre
                    FolderList = Library.GetMediaLibraryObjects(MediaViews.ByGenre, Nothing, Nothing, Nothing, Nothing)
                    iNetMedia = True
                    MediaValue = MediaViewTypeEnum.ViewAlbumsByGenre
                    libItems = True
                Case MediaViewTypeEnum.ViewAllCategories
                    Dim count As Integer = 0
                    ' All categories of the band are fetched, up to 10000.
                    FolderList = RadioDB.GetAllCategories(Collection.MediaItemType, count, 10000, Nothing)
                    MediaValue = MediaViewTypeEnum.ViewCategoryStations
                Case MediaViewTypeEnum.ViewSelectCategories
                    FolderList = RadioDB.GetCategories(Collection.MediaItemType)
                    MediaValue = MediaViewTypeEnum.ViewCategoryStations
            End Select

            'first time querry for folders
            Dim newFolders2 As New ArrayList
            ' A Nothing folder list skips the whole update, but LastUpdated is still stamped
            ' below.
            If FolderList IsNot Nothing Then
                For Each folder As String In FolderList

                    ' If the album does not already exist, add it to the new album list
                    Dim AlbumFound As Boolean = True
                    If Collection.ContainedItems IsNot Nothing Then
                        For Each c As NavigateListItem In Collection.ContainedItems
                            ' Folders are matched by exact, case-sensitive name, so a renamed
                            ' artist appears as one removal and one addition.
                            If c.CollectionItem.Name.CompareTo(folder) = 0 Then
                                AlbumFound = False
                                Exit For
                            End If
                        Next
                    End If
                    If AlbumFound Then
                        newFolders2.Add(folder)
                    End If
                Next

                ' only need to try if there are items in the collection
                If Collection.ContainedItems IsNot Nothing Then
                    ' prune out any albums that are no longer in the list
                    For Each c As NavigateListItem In Collection.ContainedItems
                        Dim DeleteItem As Boolean = True
                        For Each albumName As String In FolderList
                            If c.CollectionItem.Name.CompareTo(albumName) = 0 Then
                                DeleteItem = False
                                Exit For
                            End If
                        Next
                        If DeleteItem Then
                            newFolders.Add(c)
                        End If
                    Next
                End If

                ' finally add any new albums
                For Each navItem As NavigateListItem In newFolders
                    Collection.ContainedItems.Remove(navItem)
                Next

                AddFoldersToNavigtationList(Collection, newFolders2, MediaValue, iNetMedia, libItems, True, True)
                Collection.ContainedItems.Sort(New NavigateListItemComparer)
            End If
            Collection.LastUpdated = Now

        ElseIf Collection.MediaViewType = MediaViewTypeEnum.ViewByPlaylist Then
            Dim FolderList As ArrayList = Nothing
            Dim Library As MediaLibraryBase = MediaLibrary.GetMediaLibraryByID(Collection.LibID)
            ' Playlists are matched by name, so every refresh creates new GUIDs only for playlists
            ' it has not seen before.
            FolderList = Library.PlaylistCollection.GetMyPlaylists

            'first time querry for folders
            Dim newFolders2 As New ArrayList
            For Each p As PlaylistBase In FolderList

                ' If the album does not already exist, add it to the new album list
                Dim AlbumFound As Boolean = True
                If Collection.ContainedItems IsNot Nothing Then
                    For Each c As NavigateListItem In Collection.ContainedItems
                        If c.CollectionItem.Name.CompareTo(p.Name) = 0 Then
                            AlbumFound = False
                            Exit For
                        End If
                    Next
                End If
                If AlbumFound Then
                    newFolders2.Add(p)
                End If
            Next

            ' only need to try if there are items in the collection
            If Collection.ContainedItems IsNot Nothing Then
                ' prune out any albums that are no longer in the list
                For Each c As NavigateListItem In Collection.ContainedItems
                    Dim DeleteItem As Boolean = True
                    For Each p As PlaylistBase In FolderList
                        If c.CollectionItem.Name.CompareTo(p.Name) = 0 Then
                            DeleteItem = False
                            Exit For
                        End If
                    Next
                    If DeleteItem Then
                        newFolders.Add(c)
                    End If
                Next
            End If

            ' finally add any new albums
            For Each navItem As NavigateListItem In newFolders
                Collection.ContainedItems.Remove(navItem)
            Next

            AddPlaylists(Collection, newFolders2)
            Collection.ContainedItems.Sort(New NavigateListItemComparer)
            Collection.LastUpdated = Now

        ElseIf Collection.MediaViewType = MediaViewTypeEnum.ViewByGlobalPlaylist Then
            ' Global playlists are matched by playlist ID rather than name, so a renamed playlist
            ' keeps its node.
            Dim newFolders2 As New List(Of CTPlaylistInfo)

            ' A count of zero skips both the add and the keep checks, so every existing child is
            ' then marked for removal.
            If globalPlaylists.LanraLorPlaylistCount > 0 Then
                For Each ctp As CTPlaylistInfo In globalPlaylists.GetLanraLorPlaylists()
                    Dim AlbumFound As Boolean = True
                    If Collection.ContainedItems IsNot Nothing Then
                        For Each c As NavigateListItem In Collection.ContainedItems
                            If c.CollectionItem.ID.CompareTo(ctp.PlaylistID) = 0 Then
                                AlbumFound = False
                                Exit For
                            End If
                        Next
                    End If
                    If AlbumFound Then
                        newFolders2.Add(ctp)
                    End If
                Next
            End If


            ' only need to try if there are items in the collection
            If Collection.ContainedItems IsNot Nothing Then
                ' prune out any albums that are no longer in the list
                For Each navItem As NavigateListItem In Collection.ContainedItems
                    Dim deleteItem As Boolean = True
                    If globalPlaylists.LanraLorPlaylistCount > 0 Then
                        For Each ctp As CTPlaylistInfo In globalPlaylists.GetLanraLorPlaylists()
                            If navItem.CollectionItem.ID.CompareTo(ctp.PlaylistID) = 0 Then
                                deleteItem = False
                                Exit For
                            End If
                        Next
                    End If
                    If deleteItem Then
                        newFolders.Add(navItem)
                    End If
                Next
            End If

            ' finally add any new albums
            For Each navItem As NavigateListItem In newFolders
                Collection.ContainedItems.Remove(navItem)
            Next

            AddGlobalPlaylists(Collection, newFolders2)
            Collection.ContainedItems.Sort(New NavigateListItemComparer)
            Collection.LastUpdated = Now
        ElseIf Collection.MediaViewType = MediaViewTypeEnum.ServiceLevel Then
            ' this item only applies to radio libraries
            If ((Collection.MediaItemType = MediaItemTypeEnum.AM) Or (Collection.MediaItemType = MediaItemTypeEnum.DAB) Or (Collection.MediaItemType = MediaItemTypeEnum.FM) Or (Collection.MediaItemType = MediaItemTypeEnum.Sirius) Or (Collection.MediaItemType = MediaItemTypeEnum.WX) Or (Collection.MediaItemType = MediaItemTypeEnum.XM)) Then
                Dim Categories As New ArrayList
                Dim radioDB = CType(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)

                ' All Stations is put in the wanted list so that it survives the pruning step like
                ' a real category.
                Categories.Add("All Stations")
                Categories.AddRange(radioDB.GetCategories(Collection.MediaItemType))

                Dim NewCategories As New ArrayList
                For Each cat As String In Categories
                    ' If the album does not already exist, add it to the new album list
                    Dim CatFound As Boolean = True
                    If Collection.ContainedItems IsNot Nothing Then
                        For Each nav As NavigateListItem In Collection.ContainedItems
                            If nav.CollectionItem.Name.CompareTo(cat) = 0 Then
                                CatFound = False
                                Exit For
                            End If
                        Next
                    End If

                    ' keep track of new items added
                    If CatFound Then
                        NewCategories.Add(cat)
                    End If
                Next

                ' only need to try if there are items in the collection
                If Collection.ContainedItems IsNot Nothing Then
                    ' prune out any catagories that are no longer in the list
                    For Each nav As NavigateListItem In Collection.ContainedItems
                        Dim CatFound As Boolean = False
                        For Each cat As String In Categories
                            If nav.CollectionItem.Name.CompareTo(cat) = 0 Then
                                CatFound = True
                                Exit For
                            End If
                        Next
                        If CatFound = False Then
                            newFolders.Add(nav)
                        End If
                    Next
                End If

                ' finally add any new catagories
                For Each navItem As NavigateListItem In newFolders
                    Collection.ContainedItems.Remove(navItem)
                Next

                AddFoldersToNavigtationList(Collection, NewCategories, MediaViewTypeEnum.ViewByCategory, False, False, True, True)
                Collection.ContainedItems.Sort(New NavigateListItemComparer)

                ' set the view that displays all stations
                Dim n As NavigateListItem = Nothing
                If Collection.ContainedItems IsNot Nothing Then
                    For Each item As NavigateListItem In Collection.ContainedItems
                        If item.CollectionItem.Name.CompareTo("All Stations") = 0 Then
                            n = item
                            Exit For
                        End If
                    Next
                End If
                ' Moving the entry after the sort keeps it first, whatever its name would sort as.
                If Not (n Is Nothing) Then
                    n.MediaViewType = MediaViewTypeEnum.ViewAllStations
                    Collection.ContainedItems.Remove(n)
                    Collection.ContainedItems.Insert(0, n)
                End If
                Collection.LastUpdated = Now
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every change notice only sets the flag, whatever its reason. The global playlist node is
    ''' rebuilt on the next browse that passes through FoldersNeedRefreshing.
    ''' </summary>
    Private Sub CTPlaylistsChangedEventHandler(ByVal Reason As CTPlaylistChangedEnum)
        globalPlaylistsChanged = True
    End Sub

    ''' <summary>
    ''' Adds one addable, selectable, unsortable folder per global playlist and describes it with
    ''' Type, RepeatMode and PlaylistKind attributes, plus ShuffleMode when shuffle is on. A repeat
    ''' mode other than the three listed adds no RepeatMode entry.
    ''' </summary>
    Private Sub AddGlobalPlaylists(ByVal ContainerItem As NavigateListItem, ByVal Playlists As List(Of CTPlaylistInfo))
        If ContainerItem.ContainedItems Is Nothing Then
            ContainerItem.ContainedItems = New List(Of NavigateListItem)
        End If
        For Each ctp As CTPlaylistInfo In Playlists
            ' The navigation ID is the playlist ID. BuildMediaItemList passes item.ID as the
            ' PlaylistID, and CreateSelectionListFromCollection passes it to PlayLanraLorPlaylist,
            ' so the two IDs must stay equal.
            Dim SubItem As NavigateListItem = AddCollectionItemToNavigationList(ctp.PlaylistID, ContainerItem.LibID, ctp.Name, ContainerItem.MediaItemType, MediaViewTypeEnum.ViewGlobalPlaylistMediaItems, True, True, False)
            With SubItem
                .ParentItem = ContainerItem
                If .CollectionItem.Attributes Is Nothing Then
                    .CollectionItem.Attributes = New List(Of KeyValueElem)
                End If
                .CollectionItem.Attributes.Add(CreateKeyValueElem("Type", "LanraLorPlaylist"))
                Select Case ctp.RepeatMode
                    Case RepeatModeEnum.RepeatOff
                        .CollectionItem.Attributes.Add(CreateKeyValueElem("RepeatMode", "Off"))
                    Case RepeatModeEnum.RepeatOn
                        .CollectionItem.Attributes.Add(CreateKeyValueElem("RepeatMode", "On"))
                    Case RepeatModeEnum.RepeatOnceOnly
                        .CollectionItem.Attributes.Add(CreateKeyValueElem("RepeatMode", "OnceOnly"))
                End Select
                If ctp.ShuffleMode Then
                    .CollectionItem.Attributes.Add(CreateKeyValueElem("ShuffleMode", "On"))
                End If
                If ctp.Dynamic Then
                    .CollectionItem.Attributes.Add(CreateKeyValueElem("PlaylistKind", "Dynamic"))
                Else
                    .CollectionItem.Attributes.Add(CreateKeyValueElem("PlaylistKind", "Static"))
                End If
            End With
            ContainerItem.ContainedItems.Add(SubItem)
        Next
    End Sub

    ''' <summary>
    ''' Adds one folder per device playlist, with a fresh GUID, view ViewPlaylistMediaItems and a
    ''' Tracks attribute taken from the playlist's Count. BuildMediaItemList later finds the
    ''' playlist again by the folder's name.
    ''' </summary>
    Private Sub AddPlaylists(ByVal ContainerItem As NavigateListItem, ByVal Playlists As ArrayList)
        If ContainerItem.ContainedItems Is Nothing Then
            ContainerItem.ContainedItems = New List(Of NavigateListItem)
        End If
        For Each plist As PlaylistBase In Playlists
            Dim SubItem As NavigateListItem = AddCollectionItemToNavigationList(Guid.NewGuid.ToString, ContainerItem.LibID, plist.Name, ContainerItem.MediaItemType, MediaViewTypeEnum.ViewPlaylistMediaItems, True, True, False)
            With SubItem
                .ParentItem = ContainerItem
                If .CollectionItem.Attributes Is Nothing Then
                    .CollectionItem.Attributes = New List(Of KeyValueElem)
                End If
                .CollectionItem.Attributes.Add(CreateKeyValueElem("Type", "Playlist"))
                .CollectionItem.Attributes.Add(CreateKeyValueElem("Tracks", CStr(plist.Count)))
            End With
            ContainerItem.ContainedItems.Add(SubItem)
        Next
    End Sub

    ''' <summary>
    ''' Adds one child per name in List, with a fresh GUID, the container's library and media type,
    ''' and the given view and flags. Its Type attribute is set from the view, and views without a
    ''' case here get no Type attribute.
    ''' </summary>
    Private Sub AddFoldersToNavigtationList(ByVal ContainerItem As NavigateListItem, ByVal List As ArrayList, ByVal View As MediaViewTypeEnum, ByVal ContainsFolders As Boolean, ByVal AllowAddToQueue As Boolean, ByVal CanSelect As Boolean, ByVal CanSortAndIndex As Boolean)
        If ContainerItem.ContainedItems Is Nothing Then
            ContainerItem.ContainedItems = New List(Of NavigateListItem)
        End If
        For Each cName As String In List
            Dim SubItem As NavigateListItem = AddCollectionItemToNavigationList(Guid.NewGuid.ToString, ContainerItem.LibID, cName, ContainerItem.MediaItemType, View, AllowAddToQueue, CanSelect, CanSortAndIndex)
            With SubItem
                .ParentItem = ContainerItem
                .ContainsFolders = ContainsFolders
                If .CollectionItem.Attributes Is Nothing Then
                    .CollectionItem.Attributes = New List(Of KeyValueElem)
                End If
                Select Case View
                    Case MediaViewTypeEnum.ViewAlbumsByArtist
                        .CollectionItem.Attributes.Add(CreateKeyValueElem("Type", "Artist"))
                    Case MediaViewTypeEnum.ViewAlbumsByGenre
                        .CollectionItem.Attributes.Add(CreateKeyValueElem("Type", "Genre"))
                    Case MediaViewTypeEnum.ViewByCategory, MediaViewTypeEnum.ViewCategoryStations
                        .CollectionItem.Attributes.Add(CreateKeyValueElem("Type", "Category"))
                    Case MediaViewTypeEnum.ViewByPlaylist
                        .CollectionItem.Attributes.Add(CreateKeyValueElem("Type", "Playlist"))
                End Select
            End With
            ContainerItem.ContainedItems.Add(SubItem)
        Next
    End Sub

    ''' <summary>
    ''' Adds one ViewMediaItems folder per album, with the album's details as attributes. The
    ''' album's artwork ID is stored on the folder, and RefreshFolders later uses it to tell
    ''' existing albums from new ones. The folder's name is what BuildMediaItemList uses to fetch
    ''' the tracks.
    ''' </summary>
    Private Sub AddAlbumsToNavigationList(ByVal ContainerItem As NavigateListItem, ByVal Albums As ArrayList)

        If ContainerItem.ContainedItems Is Nothing Then
            ContainerItem.ContainedItems = New List(Of NavigateListItem)
        End If
        For Each album As AlbumInfo In Albums
            Dim SubItem As NavigateListItem = AddCollectionItemToNavigationList(Guid.NewGuid.ToString, ContainerItem.LibID, album.Name, ContainerItem.MediaItemType, MediaViewTypeEnum.ViewMediaItems, True, True, True)
            With SubItem
                If .CollectionItem.Attributes Is Nothing Then
                    .CollectionItem.Attributes = New List(Of KeyValueElem)
                End If
                .CollectionItem.Attributes.Add(CreateKeyValueElem("Type", "Album"))
                ' Artists and genres are joined with a comma and a space, so A and B become A, B.
                .CollectionItem.Attributes.Add(CreateKeyValueElem("Artists", ConvertArraylistToString(album.Artists)))
                .CollectionItem.Attributes.Add(CreateKeyValueElem("Genres", ConvertArraylistToString(album.Genres)))
                .CollectionItem.Attributes.Add(CreateKeyValueElem("Tracks", CStr(album.Tracks)))
                If Not (String.IsNullOrEmpty(album.Released)) Then
                    .CollectionItem.Attributes.Add(CreateKeyValueElem("Released", album.Released))
                End If
                .CollectionItem.ArtworkID = album.ArtworkID
            End With
            SubItem.ParentItem = ContainerItem
            ContainerItem.ContainedItems.Add(SubItem)
        Next
    End Sub

    Public Shared Function CreateKeyValueElem(ByVal Key As String, ByVal Value As String) As KeyValueElem
        Dim kve As New KeyValueElem
        kve.Key = Key
        kve.Value = Value
        Return kve
    End Function

    ''' <summary>
    ''' The first attribute whose key equals Key exactly, with case-sensitive comparison, wins.
    ''' Returns Nothing when none matches. The list must not be Nothing.
    ''' </summary>
    Public Shared Function GetValueForKey(ByVal Attributes As List(Of KeyValueElem), ByVal Key As String) As String
        For Each kv As KeyValueElem In Attributes
            If kv.Key.CompareTo(Key) = 0 Then
                Return kv.Value
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A Nothing list means no restriction, so every attribute is included. Otherwise the key must
    ''' be present, ignoring case. Example: with a list holding album, Album is included and Genres
    ''' is not.
    ''' </summary>
    Public Shared Function IsAttributeInList(ByVal Attribute As String, ByVal AttributeList As List(Of KeyValueElem)) As Boolean
        If AttributeList Is Nothing Then
            Return True
        End If
        For Each kv As KeyValueElem In AttributeList
            If kv.Key.ToLower.CompareTo(Attribute.ToLower) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Converts a music-service collection page into a MediaItem2 tree, merging its collection and
    ''' item flags and adding descriptive attributes when present. Each child is dispatched on the
    ''' low four bits of its flags, the value masked with 15, to the collection, stream or track
    ''' converter. Children of any other kind are dropped. The result is flagged as grouped when any
    ''' collection or stream child carries a GroupName.
    ''' </summary>
    Private Function CreateMediaCollection2FromCollectionItem(ByVal mItem As MusicServiceCollectionItem) As MediaItem2
        Dim m As New MediaItem2
        Dim itemIsGroupedCollection As Boolean = False

        With m
            .ID = mItem.ID
            .Flags = mItem.CollectionFlags Or mItem.Flags
            .Name = mItem.Title
            .Attributes = New List(Of KeyValueElem)
            If StringNotNullEmptyOrBlank(mItem.Description) Then
                .Attributes.Add(CreateKeyValueElem("Description", mItem.Description))
            End If
            If StringNotNullEmptyOrBlank(mItem.ImageURL) Then
                .Attributes.Add(CreateKeyValueElem("Artwork", mItem.ImageURL))
            End If
            .Attributes.Add(CreateKeyValueElem("MediaType", [Enum].GetName(GetType(MediaItemTypeEnum), mItem.Type)))
            ' A total of -1 is left out, so clients see no TotalItemsAvailable rather than a
            ' negative count.
            If mItem.TotalItemsAvailable <> -1 Then
                .Attributes.Add(CreateKeyValueElem("TotalItemsAvailable", CStr(mItem.TotalItemsAvailable)))
            End If
            If StringNotNullEmptyOrBlank(mItem.GroupName) Then
                .Attributes.Add(CreateKeyValueElem("GroupName", mItem.GroupName))
            End If
            If mItem.MediaItems IsNot Nothing Then
                For Each MSItem As MediaItemBase In mItem.MediaItems
                    If .MediaItems Is Nothing Then
                        .MediaItems = New List(Of MediaItem2)
                    End If
                    Select Case (MSItem.Flags And 15)
                        Case MediaItem2FlagsEnum.MediaCollection
                            If Not (CType(MSItem, MusicServiceCollectionItem).GroupName Is Nothing) Then
                                itemIsGroupedCollection = True
                            End If
                            ' Nested collections are converted by recursion, each with its own
                            ' grouped flag.
                            .MediaItems.Add(CreateMediaCollection2FromCollectionItem(CType(MSItem, MusicServiceCollectionItem)))
                        Case MediaItem2FlagsEnum.MediaItemStream
                            If Not (CType(MSItem, MusicServiceStreamItem).GroupName Is Nothing) Then
                                itemIsGroupedCollection = True
                            End If
                            .MediaItems.Add(CreateStreamMediaItemFromStreamItem(CType(MSItem, MusicServiceStreamItem)))
                        Case MediaItem2FlagsEnum.MediaItemTrack
                            .MediaItems.Add(CreateTrackMediaItemFromStreamItem(CType(MSItem, MediaItemTrackOrStream)))
                    End Select
                Next
            End If
            If itemIsGroupedCollection Then
                .Flags = .Flags Or MediaItem2FlagsEnum.GroupedCollection
            End If
        End With
        Return m
    End Function

    ''' <summary>
    ''' Builds a track entry with display XML from the music-service manager and adds attributes
    ''' only for fields that are filled. Duration is converted to a whole number, so 245.6 becomes
    ''' 246. An exception after the item is created returns it with the fields set up to that point.
    ''' Nothing input returns Nothing.
    ''' </summary>
    Private Function CreateTrackMediaItemFromStreamItem(ByVal mItem As MediaItemTrackOrStream) As MediaItem2
        Dim m As MediaItem2 = Nothing
        Try
            If mItem IsNot Nothing Then
                m = New MediaItem2
                With m
                    .Name = mItem.Title
                    .ID = mItem.ID
                    .Flags = mItem.Flags
                    Dim ms As MSManager = New MSManager
                    .DisplayXML = ms.GetBrowseContent(mItem)
                    .Attributes = New List(Of KeyValueElem)
                    .Attributes.Add(CreateKeyValueElem("MediaType", [Enum].GetName(GetType(MediaItemTypeEnum), mItem.Type)))
                    If StringNotNullEmptyOrBlank(mItem.Artwork) Then
                        .Attributes.Add(CreateKeyValueElem("Artwork", mItem.Artwork))
                    End If
                    .Attributes.Add(CreateKeyValueElem("ServiceType", mItem.ServiceType))
                    If StringNotNullEmptyOrBlank(mItem.Album) Then
                        .Attributes.Add(CreateKeyValueElem("Album", mItem.Album))
                    End If
                    If StringNotNullEmptyOrBlank(mItem.Artists) Then
                        .Attributes.Add(CreateKeyValueElem("Artists", mItem.Artists))
                    End If
                    If StringNotNullEmptyOrBlank(mItem.Composers) Then
                        .Attributes.Add(CreateKeyValueElem("Composers", mItem.Composers))
                    End If
                    If StringNotNullEmptyOrBlank(mItem.Conductors) Then
                        .Attributes.Add(CreateKeyValueElem("Conductor", mItem.Conductors))
                    End If
                    If StringNotNullEmptyOrBlank(mItem.Duration) Then
                        .Attributes.Add(CreateKeyValueElem("Duration", CStr(CInt(mItem.Duration))))
                    End If
                    If StringNotNullEmptyOrBlank(mItem.Genres) Then
                        .Attributes.Add(CreateKeyValueElem("Genres", mItem.Genres))
                    End If
                    If StringNotNullEmptyOrBlank(mItem.Track) Then
                        .Attributes.Add(CreateKeyValueElem("TrackNumber", mItem.Track))
                    End If
                    If StringNotNullEmptyOrBlank(mItem.Released) Then
                        .Attributes.Add(CreateKeyValueElem("Released", mItem.Released))
                    End If
                End With
            End If
        Catch ex As Exception
        End Try
        Return m
    End Function

    ''' <summary>
    ''' Works like the track converter, but the name prefers StationName over Title. Rating appears
    ''' only when it is non-zero, and Reliability only when it is positive.
    ''' </summary>
    Private Function CreateStreamMediaItemFromStreamItem(ByVal mItem As MusicServiceStreamItem) As MediaItem2
        Dim m As MediaItem2 = Nothing
        Try
            If mItem IsNot Nothing Then
                m = New MediaItem2
                With m
                    If mItem.StationName IsNot Nothing Then
                        .Name = mItem.StationName
                    Else
                        .Name = mItem.Title
                    End If
                    .ID = mItem.ID
                    .Flags = mItem.Flags
                    Dim ms As MSManager = New MSManager
                    .DisplayXML = ms.GetBrowseContent(mItem)
                    .Attributes = New List(Of KeyValueElem)
                    .Attributes.Add(CreateKeyValueElem("MediaType", [Enum].GetName(GetType(MediaItemTypeEnum), mItem.Type)))
                    If StringNotNullEmptyOrBlank(mItem.Artwork) Then
                        .Attributes.Add(CreateKeyValueElem("Artwork", mItem.Artwork))
                    End If
                    .Attributes.Add(CreateKeyValueElem("ServiceType", mItem.ServiceType))
                    If Not (mItem.Rating = 0) Then
                        .Attributes.Add(CreateKeyValueElem("Rating", CStr(mItem.Rating)))
                    End If
                    If StringNotNullEmptyOrBlank(mItem.GroupName) Then
                        .Attributes.Add(CreateKeyValueElem("GroupName", mItem.GroupName))
                    End If
                    If mItem.Reliability > 0 Then
                        .Attributes.Add(CreateKeyValueElem("Reliability", CStr(mItem.Reliability)))
                    End If
                End With
            End If
        Catch ex As Exception
        End Try
        Return m
    End Function

    ''' <summary>
    ''' Builds a station entry whose MediaID encodes the band's library ID with the station ID, for
    ''' example 4-S1 for FM station S1, so that PlaySelection can decode it later. Optional
    ''' attributes follow IncludeAttributes. Broadcast bands are named band colon setting, so FM
    ''' with setting 98.5 becomes FM:98.5. Internet radio stations use their description, and other
    ''' types get no name or display XML.
    ''' </summary>
    Private Function CreateRadioStationMediaItem(ByVal Station As RadioLibrary.Radio.RadioStation, ByVal LibraryID As String, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaItem
        Dim mi As MediaItem = Nothing

        Try
            If Station IsNot Nothing Then
                mi = New MediaItem
                With mi
                    .MediaID = EncodeLibraryAndMediaItemID(LibraryID, Station.StationID)
                    .ArtworkID = Station.LogoURL
                    .Type = CInt(Station.RadioType)
                    .Attributes = New List(Of KeyValueElem)
                    If IsAttributeInList("Type", IncludeAttributes) Then
                        .Attributes.Add(CreateKeyValueElem("Type", "Station"))
                    End If
                    Dim t As String
                    If IsAttributeInList("Band", IncludeAttributes) Then
                        Select Case Station.RadioType
                            Case MediaItemTypeEnum.AM
                                t = "AM"
                            Case MediaItemTypeEnum.DAB
                                t = "DAB"
                            Case MediaItemTypeEnum.FM
                                t = "FM"
                            Case MediaItemTypeEnum.Sirius
                                t = "Sirius"
                            Case MediaItemTypeEnum.WX
                                t = "WX"
                            Case MediaItemTypeEnum.XM
                                t = "XM"
                            Case MediaItemTypeEnum.iNetRadio
                                t = "Internet Radio"
                            Case Else
                                t = "Unknown"
                        End Select
                        .Attributes.Add(CreateKeyValueElem("Band", t))
                    End If
                    If IsAttributeInList("Genres", IncludeAttributes) Then
                        .Attributes.Add(CreateKeyValueElem("Genres", Station.Category))
                    End If
                    If IsAttributeInList("Rating", IncludeAttributes) Then
                        ' A favourite station is reported with Rating 1; other stations get no
                        ' Rating entry.
                        If Station.Favorite Then
                            .Attributes.Add(CreateKeyValueElem("Rating", "1"))
                        End If
                    End If
                    If IsAttributeInList("BitRate", IncludeAttributes) Then
                        If Station.BitRate > 0 Then
                            .Attributes.Add(CreateKeyValueElem("BitRate", CStr(Station.BitRate)))
                        End If
                    End If
                    Select Case Station.RadioType
                        Case MediaItemTypeEnum.AM, MediaItemTypeEnum.DAB, MediaItemTypeEnum.FM, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.XM
                            .Name = [Enum].GetName(GetType(MediaItemTypeEnum), Station.RadioType) & ":" & Station.Setting
                            .DisplayXML = Remote.MusicServices.MSBase.GetTunerBrowseContent(.Name, Station.Description)
                            If IsAttributeInList("Description", IncludeAttributes) Then
                                If StringNotNullEmptyOrBlank(Station.Description) Then
                                    .Attributes.Add(CreateKeyValueElem("Description", Station.Description))
                                End If
                            End If
                        Case MediaItemTypeEnum.iNetRadio
                            .Name = Station.Description
                            .DisplayXML = Remote.MusicServices.MSBase.GetInternetStreamBrowseContent(.Name, Nothing, Station.Category, Station.BitRate, Station.ListenerPopularity, Nothing)
                            If IsAttributeInList("ListenerCount", IncludeAttributes) Then
                                ' ListenerCount is reported only from 1 to 9999.
                                If (Station.ListenerPopularity > 0) And (Station.ListenerPopularity < 10000) Then
                                    .Attributes.Add(CreateKeyValueElem("ListenerCount", CStr(Station.ListenerPopularity)))
                                End If
                            End If
                    End Select
                End With
            End If
        Catch ex As System.Exception
            'ignore
        End Try
        Return mi
    End Function

    ''' <summary>
    ''' Converts a resolved music-service stream into a flat station MediaItem. Its MediaID is the
    ''' stream's own ID, not an encoded library-and-item ID. Type and Genres attributes are always
    ''' added, Rating and BitRate only when positive, and ListenerCount only from 1 to 9999.
    ''' </summary>
    Private Function ConvertMusicServiceStreamItemToMediaItem(ByVal Stream As MusicServiceStreamItem) As MediaItem
        Dim mi As MediaItem = Nothing

        Try
            If Stream IsNot Nothing Then
                mi = New MediaItem
                With mi
                    .MediaID = CStr(Stream.ID)
                    .ArtworkID = Stream.Artwork
                    .Type = CInt(Stream.Type)
                    .Attributes = New List(Of KeyValueElem)
                    .Attributes.Add(CreateKeyValueElem("Type", "Station"))
                    .Attributes.Add(CreateKeyValueElem("Genres", Stream.Genres))
                    If Stream.Rating > 0 Then
                        .Attributes.Add(CreateKeyValueElem("Rating", CStr(Stream.Rating)))
                    End If
                    If Stream.BitRate > 0 Then
                        .Attributes.Add(CreateKeyValueElem("BitRate", CStr(Stream.BitRate)))
                    End If
                    If (Stream.ListenerCount > 0) And (Stream.ListenerCount < 10000) Then
                        .Attributes.Add(CreateKeyValueElem("ListenerCount", CStr(Stream.ListenerCount)))
                    End If
                    .Name = Stream.StationName
                    .DisplayXML = Remote.MusicServices.MSBase.GetInternetStreamBrowseContent(.Name, Stream.Description, Stream.Genres, Stream.BitRate, Stream.ListenerCount, Stream.Title)
                End With
            End If
        Catch ex As Exception
            'ignore
        End Try
        Return mi
    End Function

    ''' <summary>
    ''' Builds a track entry from an opaque library object by asking the library for each field.
    ''' MediaID is the encoded form, for example 3-hyphen-object ID for the library at position 3,
    ''' which the play methods decode back. Attributes follow IncludeAttributes and are added only
    ''' when the library returns a non-empty value. Any exception returns the item as far as it had
    ''' been filled.
    ''' </summary>
    Private Function CreateMediaItem(ByVal mediaItem As Object, ByVal LibID As String, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaItem
        Dim mi As MediaItem = Nothing
        Dim library As MediaLibraryBase

        Try
            If mediaItem IsNot Nothing Then
                mi = New MediaItem

                library = MediaLibrary.GetMediaLibraryByID(LibID)

                With mi
                    .Flags = 4097
                    .ArtworkID = library.ArtworkID(mediaItem)
                    ' Encoding needs LibID to be registered in MediaItemLibID, or the position
                    ' part will not decode back to it.
                    .MediaID = EncodeLibraryAndMediaItemID(LibID, CStr(library.ID(mediaItem)))
                    .Type = CInt(library.Type)
                    .Name = library.Title(mediaItem)
                    .DisplayXML = Remote.MusicServices.MSBase.GetTrackBrowseContent(library.Title(mediaItem), library.Artists(mediaItem), library.Album(mediaItem))
                    .Attributes = New List(Of KeyValueElem)
                    If IsAttributeInList("Type", IncludeAttributes) Then
                        .Attributes.Add(CreateKeyValueElem("Type", "Track"))
                    End If
                    Dim t As String
                    If IsAttributeInList("Album", IncludeAttributes) Then
                        t = library.Album(mediaItem)
                        If StringNotNullEmptyOrBlank(t) Then
                            .Attributes.Add(CreateKeyValueElem("Album", t))
                        End If
                    End If
                    If IsAttributeInList("Artists", IncludeAttributes) Then
                        t = library.Artists(mediaItem)
                        If StringNotNullEmptyOrBlank(t) Then
                            .Attributes.Add(CreateKeyValueElem("Artists", t))
                        End If
                    End If
                    If IsAttributeInList("Composers", IncludeAttributes) Then
                        t = library.Composers(mediaItem)
                        If StringNotNullEmptyOrBlank(t) Then
                            .Attributes.Add(CreateKeyValueElem("Composers", t))
                        End If
                    End If
                    If IsAttributeInList("Conductor", IncludeAttributes) Then
                        t = library.Conductors(mediaItem)
                        If StringNotNullEmptyOrBlank(t) Then
                            .Attributes.Add(CreateKeyValueElem("Conductor", t))
                        End If
                    End If
                    If IsAttributeInList("Duration", IncludeAttributes) Then
                        ' Duration is added only when positive and is rounded to whole units.
                        If library.Duration(mediaItem) > 0 Then
                            .Attributes.Add(CreateKeyValueElem("Duration", CStr(CInt(library.Duration(mediaItem)))))
                        End If
                    End If
                    If IsAttributeInList("Genres", IncludeAttributes) Then
                        t = library.Genre(mediaItem)
                        If StringNotNullEmptyOrBlank(t) Then
                            .Attributes.Add(CreateKeyValueElem("Genres", t))
                        End If
                    End If
                    If IsAttributeInList("TrackNumber", IncludeAttributes) Then
                        t = library.Track(mediaItem)
                        If StringNotNullEmptyOrBlank(t) Then
                            .Attributes.Add(CreateKeyValueElem("TrackNumber", t))
                        End If
                    End If
                    If IsAttributeInList("Released", IncludeAttributes) Then
                        t = library.Released(mediaItem)
                        If StringNotNullEmptyOrBlank(t) Then
                            .Attributes.Add(CreateKeyValueElem("Released", t))
                        End If
                    End If
                End With
            End If
        Catch ex As System.Exception
            'ignore
        End Try
        Return mi
    End Function

    ''' <summary>
    ''' Creates a navigation node and its collection item sharing one ID, generating a GUID when
    ''' ItemID is Nothing. The node is registered in the lookup table before it is returned. Parent,
    ''' child list and attributes are left for the caller to set.
    ''' </summary>
    Public Function AddCollectionItemToNavigationList(ByVal ItemID As String, ByVal LibID As String, ByVal Name As String, ByVal Type As MediaItemTypeEnum, ByVal View As MediaViewTypeEnum, ByVal AllowAddToQueue As Boolean, ByVal CanSelect As Boolean, ByVal CanSortAndIndex As Boolean) As NavigateListItem
        Dim mChild As New NavigateListItem
        Dim collectionItem = New MediaCollection

        If ItemID Is Nothing Then
            ItemID = Guid.NewGuid.ToString
        End If

        With mChild
            .ID = ItemID
            .LibID = LibID
            .CollectionItem = CType(collectionItem, MediaCollection)
            .MediaItemType = Type
            .MediaViewType = View
        End With

        With collectionItem
            .AllowAddToQueue = AllowAddToQueue
            .AllowSelect = CanSelect
            .AllowSortAndIndex = CanSortAndIndex
            'get the media item id for MediaServices
            .ID = ItemID
            .Name = Name
        End With

        NavigateGlobals.LookupNavigationItem.Add(ItemID, mChild)
        Return mChild
    End Function

    ''' <summary>
    ''' Raises refreshLibraryEvent for the first music-service library of the given type and then
    ''' stops. Nothing is raised when no library has that type.
    ''' </summary>
    Public Sub RefreshByMediaType(ByVal MediaType As MediaItemTypeEnum)
        Dim m As New MSManager
        For Each ml As MediaLibraryDefinition In m.GetMusicServicesLibraries
            If CInt(ml.LibraryType) = CInt(MediaType) Then
                ' post the message to the application
                RaiseEvent refreshLibraryEvent(ml.LibraryID)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resolves the node's library ID and asks the music service registered for the eject-capable
    ''' device type to eject it. An unknown or Nothing ID passes Nothing on as the library ID, and
    ''' no call is made when that service is absent.
    ''' </summary>
    Public Sub EjectDevice(ByVal CollectionID As String)
        Dim LibID As String = Nothing
        If CollectionID IsNot Nothing Then
            Dim item As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(CollectionID), NavigateListItem)
            If item IsNot Nothing Then
                LibID = item.LibID
            End If
        End If
        Dim m As MSiPod = CType(MSManager.GetMusicServiceByType(MusicServiceTypeEnum.iPod), Remote.MusicServices.MSiPod)
        If m IsNot Nothing Then
            m.EjectDevice(LibID)
        End If
    End Sub

    ''' <summary>
    ''' Raises refreshLibraryEvent with the library of the given node, so refreshing any folder
    ''' reloads its whole library. An unknown ID does nothing.
    ''' </summary>
    Public Sub Refresh(ByVal CollectionID As String)
        Dim foundItem As NavigateListItem = CType(NavigateGlobals.LookupNavigationItem(CollectionID), NavigateListItem)
        If foundItem IsNot Nothing Then
            ' post the message to the application
            RaiseEvent refreshLibraryEvent(foundItem.LibID)
        End If
    End Sub

    ''' <summary>
    ''' Joins the strings with a comma and a space. An empty list gives an empty string.
    ''' </summary>
    Private Function ConvertArraylistToString(ByVal al As ArrayList) As String
        Dim sb As New Text.StringBuilder
        For Each s As String In al
            If sb.Length > 0 Then
                sb.Append(", ")
            End If
            sb.Append(s)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Fills an Artwork from the cache entry for the ID. On a cache miss an empty Artwork is
    ''' returned, not Nothing.
    ''' </summary>
    Public Function GetCoverArtByID(ByVal ArtworkID As String) As Artwork
        Dim ac As New Artwork
        Dim libArtwork As ArtworkInfo = Devices.WMPInterface.MediaLibrary.Artwork.Cache.GetArtworkInfoFromCache(ArtworkID)
        If libArtwork IsNot Nothing Then
            With libArtwork
                ac.ArtworkID = ArtworkID
                ac.Data = .ImageData
                ac.Type = .Type
                ac.Height = .Height
                ac.Width = .Width
            End With
        End If
        Return ac
    End Function

    ''' <summary>
    ''' Sets the default artwork's size and type code for each media type: 372 high by 320 wide for
    ''' the broadcast bands and 200 by 200 for everything else. It also picks the image file name
    ''' for that type under the program files images folder.
    ''' </summary>
    Private Function getDefaultArtworkByType(ByVal Type As MediaItemTypeEnum) As Artwork
        Dim a As New Artwork
        ' default to "Program Files" but getting 'my computer properties' is more costly
        Dim fpath As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\DordaLix\LanraLor2\Images"
        a.Height = 200
        a.Width = 200
        Select Case Type
            Case MediaItemTypeEnum.AM, MediaItemTypeEnum.FM
                a.Height = 372
                a.Width = 320
                a.Type = 0
                fpath = fpath & "\AMFM.png"
            Case MediaItemTypeEnum.iNetRadio
                a.Type = 1
                fpath = fpath & "\iNetRadio.jpg"
            Case MediaItemTypeEnum.DAB
                a.Height = 372
                a.Width = 320
                a.Type = 0
                fpath = fpath & "\DAB.png"
            Case MediaItemTypeEnum.XM
                a.Height = 372
                a.Width = 320
                a.Type = 0
                fpath = fpath & "\XM.png"
            Case MediaItemTypeEnum.Sirius
                a.Height = 372
                a.Width = 320
                a.Type = 0
                fpath = fpath & "\Sirius.png"
            Case Else
                a.Type = 1
                fpath = fpath & "\DefaultAlbumCover.jpg"
        End Select
        Return a
    End Function

    ''' <summary>
    ''' Reads a whole file into a byte array sized from the stream length. Any failure is written to
    ''' the debug output and returns Nothing.
    ''' </summary>
    Private Function GetImageFile(ByVal path As String) As Byte()
        Try
            Dim fs As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
            '  if the file opened successfully, read the contents into a byte array
            If fs IsNot Nothing Then
                Dim b(fs.Length - 1) As Byte
                fs.Read(b, 0, fs.Length)
                fs.Close()
                Return b
            End If
        Catch ex As System.Exception
            Debug.WriteLine("GetAlbumCoverArt: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' True for any string with at least one character; False for Nothing or an empty string.
    ''' </summary>
    Private Function StringNotNullEmptyOrBlank(ByVal str As String) As Boolean
        If String.IsNullOrEmpty(str) Then Return False
        If str.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
