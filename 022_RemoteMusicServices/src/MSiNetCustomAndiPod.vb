' Two music services plug into the MSBase framework. MSiNetCustom publishes the internet radio
' stations held in glbRadioDB as one browsable library. Its constructor builds a shared library
' definition, and Init plus config-change events drive Enable, which registers or deregisters that
' library. Browsing starts at a three-entry menu (favorites, genres, all stations), and genre IDs
' are minted on demand and kept in shared maps so later calls can resolve them. Station items
' carry a prefixed ID that lookup and rating strip again. MSiPod wraps the global glbiPod device
' and the iPod media library, and builds its display XML through MSBase helpers.
Imports Remote.MusicServices
Imports Devices.WMPInterface
Imports Remote
Imports System.Xml.Linq
Imports ApplicationGlobals.Globals
Imports Devices.iPod.Globals
Imports LanraLor.AppStatusNotification

Public Class MSiNetCustom
    Inherits MSBase

    ''' <summary>
    ''' Written onto every item and collection this service creates as its ServiceType.
    ''' </summary>
    Public Const ServiceType As String = "iNetCustom"
    ''' <summary>
    ''' Prefix that marks item IDs owned by this service. IsMusicServiceItemID claims any ID
    ''' that starts with it, and GetMediaItem, GetMediaCollection and RateTrackOrStreamOrStation
    ''' strip it before looking up a station or menu.
    ''' </summary>
    Private Const iNetCustomID As String = "[ICID]:"
    ''' <summary>
    ''' Serves as the library ID, as the ID of the root collection in GetMediaCollection, and as an
    ''' ID that IsMusicServiceItemID accepts by exact match.
    ''' </summary>
    Private Const iNetCustomLibID As String = "FE2C00A8-8EC3-4bab-B6DC-E614F6516820"
    ''' <summary>
    ''' The library definition and _Me are shared, so each new instance replaces them, and
    ''' GetMediaLibraryDefinitions reports on whichever instance was built last.
    ''' </summary>
    Public Sub New()
        Type = MusicServiceTypeEnum.iNetCustom
        Config = New iNetCustomConfig()
        _iNetCustomLibDefinition = New Devices.WMPInterface.MediaLibraryDefinition(iNetCustomLibID, Config.PlayerSettings)
        With _iNetCustomLibDefinition
            .Enabled = Config.Enabled
            .IsMusicService = True
            .GetMetaDataFromStream = True
            .LibraryName = "My Stations"
            .LibraryType = Remote.MediaItemTypeEnum.iNetRadio
            ' The media library calls back through this delegate to resolve item IDs into stream
            ' items for this service.
            .MediaItemDeleg = AddressOf GetiNetCustomMediaItem
            .GroupName = "Internet Music"
        End With
        _Me = Me
    End Sub

#Region " Private Members "

    ''' <summary>
    ''' Lets the shared GetMediaLibraryDefinitions reach instance state; it stays Nothing until the
    ''' constructor has run once.
    ''' </summary>
    Private Shared _Me As MSiNetCustom
    Private Shared _iNetCustomLibDefinition As Devices.WMPInterface.MediaLibraryDefinition = Nothing
    Private _Enabled As Boolean = False
    ''' <summary>
    ''' Parallel to TopMenuItemID: the title at index i belongs to the ID at index i, and
    ''' GetMediaCollection relies on the order 0 favorites, 1 by genre, 2 all stations.
    ''' </summary>
    Private TopMenuItems() As String = {"Favorites", "By Genre", "All Stations"}
    Private TopMenuItemID() As String = {"5BB97796-14C1-40be-B16B-6864B3A471DA", "83C1086D-41B5-4fe4-8AC8-8C9C356F10FC", "A2E8F1DA-E406-4055-A8B0-317CB9026586"}
    ''' <summary>
    ''' Two-way maps between a genre name and its generated collection ID, filled by
    ''' CreateItemsFromCateogryList; they are shared, grow for the life of the process and are never
    ''' cleared here.
    ''' </summary>
    Private Shared _SearchByGenre As New SortedList
    Private Shared _SearchByGenreID As New SortedList

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Each set stores the value in Config, the field and the definition, then registers or
    ''' deregisters the library and raises the matching notification, even when the value has not
    ''' changed.
    ''' </summary>
    Public Overrides Property Enable() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Value As Boolean)
            Config.Enabled = Value
            _Enabled = Value
            _iNetCustomLibDefinition.Enabled = Value
            If Value Then
                ' Add Library
                Devices.WMPInterface.MediaLibrary.RegisterMusicServicesLibrary(_iNetCustomLibDefinition)
                NotifyLibraryChanged(_iNetCustomLibDefinition, MediaLibraryChangeReasonEnum.LibraryAdded)
            Else
                ' Remove Library
                Devices.WMPInterface.MediaLibrary.DeregisterMusicServicesLibrary(_iNetCustomLibDefinition.LibraryID)
                NotifyLibraryChanged(_iNetCustomLibDefinition, MediaLibraryChangeReasonEnum.LibraryRemoved)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Subscribes before applying Config.Enabled, so the library's registration follows both the
    ''' startup setting and later config changes.
    ''' </summary>
    Public Overrides Sub Init()
        AddHandler ConfigChangedEvent, AddressOf ConfigChangedHandler
        Enable = Config.Enabled
    End Sub
    Public Sub ConfigChangedHandler(ByVal sender As MSBase, ByVal e As System.EventArgs)
        Enable = Config.Enabled
    End Sub
    Public Overrides Sub Close()
    End Sub
    ''' <summary>
    ''' Accepts the station ID with or without the prefix. The getter converts the Favorite flag
    ''' with CInt, which in VB gives -1 for True and 0 for False, and unknown stations yield 0. The
    ''' setter marks any nonzero value as favorite and ignores unknown IDs.
    ''' </summary>
    Default Public Overrides Property RateTrackOrStreamOrStation(ByVal ID As String) As Integer
        Get
            Dim stn As RadioLibrary.Radio.RadioStation = glbRadioDB.GetStationByStationID(MediaItemTypeEnum.iNetRadio, If(ID.StartsWith(iNetCustomID), ID.Substring(iNetCustomID.Length), ID))
            If Not stn Is Nothing Then
                Return CInt(stn.Favorite)
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            Dim stn As RadioLibrary.Radio.RadioStation = glbRadioDB.GetStationByStationID(MediaItemTypeEnum.iNetRadio, If(ID.StartsWith(iNetCustomID), ID.Substring(iNetCustomID.Length), ID))
            If Not stn Is Nothing Then
                stn.Favorite = CBool(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' LibID is not used; the whole radio database is reloaded, and only when it exists.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal LibID As String)
        If Not glbRadioDB Is Nothing Then
            NotifyAppStatus.Update("Refreshing Custom Internet Stations", 0)
            glbRadioDB.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty list, while the service is disabled; needs an instance to have
    ''' been constructed first because it reads _Me.
    ''' </summary>
    Public Shared Function GetMediaLibraryDefinitions() As List(Of Devices.WMPInterface.MediaLibraryDefinition)
        If _Me.Enable Then
            Dim Libs As New List(Of Devices.WMPInterface.MediaLibraryDefinition)
            Libs.Add(_iNetCustomLibDefinition)
            Return Libs
        End If
        Return Nothing
    End Function

    Public Overrides Function GetMediaLibraryIDforMediaItem(ByVal ID As String) As String
        If IsMusicServiceItemID(ID) Then Return iNetCustomLibID
        Return Nothing
    End Function

    ''' <summary>
    ''' Claims the library ID itself and any prefixed station, menu or genre ID.
    ''' </summary>
    Public Overrides Function IsMusicServiceItemID(ByVal ID As String) As Boolean
        If ID = iNetCustomLibID Or ID.StartsWith(iNetCustomID) Then Return True
        Return False
    End Function

    Public Shared ReadOnly Property MusicServiceID() As String
        Get
            Return iNetCustomLibID
        End Get
    End Property

    ''' <summary>
    ''' Matches the MediaItemDeleg signature; LibraryID and ForceRefresh are ignored.
    ''' </summary>
    Private Function GetiNetCustomMediaItem(ByVal LibraryID As String, ByVal ID As String, ByVal ForceRefresh As Boolean) As Devices.WMPInterface.MusicServiceStreamItem
        Return GetMediaItem(ID, False)
    End Function

    ''' <summary>
    ''' Strips the prefix if present, so "[ICID]:" followed by a station ID resolves the same as the
    ''' bare station ID. Deleted or hidden stations yield Nothing, as do unknown ones. ForceRefresh
    ''' is not used.
    ''' </summary>
    Public Overrides Function GetMediaItem(ByVal ID As String, ByVal ForceRefresh As Boolean) As Devices.WMPInterface.MusicServiceStreamItem
        Dim ms As Devices.WMPInterface.MusicServiceStreamItem = Nothing
        Dim s As String

        If ID.StartsWith(iNetCustomID) Then
            s = ID.Substring(iNetCustomID.Length)
        Else
            s = ID
        End If
        Dim stn As RadioLibrary.Radio.RadioStation = glbRadioDB.GetStationByStationID(MediaItemTypeEnum.iNetRadio, s)
        If Not stn Is Nothing Then
            If Not (stn.Deleted Or stn.Hidden) Then
                Return CreateMediaItemFromStation(stn, Nothing)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Re-adds the prefix to the station ID so the item's ID routes back to this service and
    ''' GetMediaItem can strip it again. The station's Setting becomes the stream URL, and Favorite
    ''' maps to Rating 1 or 0.
    ''' </summary>
    Private Shared Function CreateMediaItemFromStation(ByVal stn As RadioLibrary.Radio.RadioStation, ByVal GroupName As String) As Devices.WMPInterface.MusicServiceStreamItem
        Dim mt As New Devices.WMPInterface.MusicServiceStreamItem(iNetCustomLibID)
        With mt
            .ServiceType = ServiceType
            .Type = MediaItemTypeEnum.iNetRadio
            .FileOrStreamURL = stn.Setting
            .Genres = stn.Category
            If stn.Favorite Then
                .Rating = 1
            Else
                .Rating = 0
            End If
            .Artwork = stn.LogoURL
            .ID = iNetCustomID + stn.StationID
            .StationName = stn.Description
            If Not GroupName Is Nothing Then
                .GroupName = GroupName
            End If
        End With
        Return mt
    End Function

    ''' <summary>
    ''' A Nothing ID returns Nothing. The root ID yields the three menu entries, and prefixed menu
    ''' IDs yield station or genre lists. An unrecognised ID leaves MediaItems Nothing, so an empty
    ''' collection comes back without its total being set. Paging: TotalItemsAvailable is the full
    ''' count, then items from StartIndex onward are copied until MaxItems is reached. With 25
    ''' stations, StartIndex 10 and MaxItems 10, the result holds items 10 to 19 and reports 25.
    ''' </summary>
    Public Overrides Function GetMediaCollection(ByVal ID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As Devices.WMPInterface.MusicServiceCollectionItem
        Dim mcItem As Devices.WMPInterface.MusicServiceCollectionItem
        Dim mcSubItem As Devices.WMPInterface.MusicServiceCollectionItem
        Dim idx As Integer
        Dim list As ArrayList
        Dim tmp As String
        Dim MediaItems As List(Of Devices.WMPInterface.MediaItemBase) = Nothing

        If Not ID Is Nothing Then
            mcItem = New Devices.WMPInterface.MusicServiceCollectionItem(iNetCustomLibID)
            With mcItem
                .CollectionFlags = 0
                .Type = MediaItemTypeEnum.iNetRadio
                .ServiceType = ServiceType
                .MediaItems = New List(Of Devices.WMPInterface.MediaItemBase)
                .ID = ID
                If ID = iNetCustomLibID Then
                    .Title = "My Stations"
                    .Description = "Custom Internet Radio"

                    MediaItems = New List(Of Devices.WMPInterface.MediaItemBase)

                    For idx = 0 To TopMenuItems.Length - 1
                        ' Create callection items for each group of stations
                        mcSubItem = New Devices.WMPInterface.MusicServiceCollectionItem(iNetCustomLibID)
                        With mcSubItem
                            .CollectionFlags = 0
                            ' Menu IDs get the prefix so that IsMusicServiceItemID claims them and
                            ' a later call lands in the Else branch below.
                            .ID = iNetCustomID + TopMenuItemID(idx)
                            .Title = TopMenuItems(idx)
                            .TotalItemsAvailable = -1
                        End With
                        MediaItems.Add(mcSubItem)
                    Next
                Else
                    If ID.StartsWith(iNetCustomID) Then
                        tmp = ID.Substring(iNetCustomID.Length)
                    Else
                        tmp = ID
                    End If
                    ' Matched against the bare menu IDs after the prefix is stripped.
                    Select Case tmp
                        Case TopMenuItemID(0)
                            If Not glbRadioDB Is Nothing Then
                                list = glbRadioDB.GetStationFavorites(MediaItemTypeEnum.iNetRadio, True)
                                MediaItems = CreateItemsFromRadioStationList(list, Nothing)
                            End If
                        Case TopMenuItemID(1)
                            list = glbRadioDB.GetCategories(MediaItemTypeEnum.iNetRadio)
                            MediaItems = CreateItemsFromCateogryList(list)
                        Case TopMenuItemID(2)
                            list = glbRadioDB.GetStationsByCategory(MediaItemTypeEnum.iNetRadio, Nothing)
                            MediaItems = CreateItemsFromRadioStationList(list, Nothing)
                        Case Else
                            ' Genre IDs are stored with their prefix, so this lookup uses the full
                            ' ID, not tmp.
                            If _SearchByGenreID.Contains(ID) Then
                                Dim genre As String
                                genre = CStr(_SearchByGenreID(ID))
                                ' Passing the genre name filters stations by category; the
                                ' all-stations case above passes Nothing instead.
                                list = glbRadioDB.GetStationsByCategory(MediaItemTypeEnum.iNetRadio, genre)
                                MediaItems = CreateItemsFromRadioStationList(list, Nothing)
                            End If
                    End Select
                End If
                If Not MediaItems Is Nothing Then
                    .TotalItemsAvailable = MediaItems.Count
                    For idx = 0 To MediaItems.Count - 1
                        If idx >= StartIndex And .MediaItems.Count < MaxItems Then
                            .MediaItems.Add(MediaItems(idx))
                        End If
                    Next
                End If
            End With
            Return mcItem
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Skips deleted or hidden stations, so the returned list can be shorter than the input;
    ''' GroupName is passed through to each item.
    ''' </summary>
    Private Function CreateItemsFromRadioStationList(ByVal list As ArrayList, ByVal GroupName As String) As List(Of Devices.WMPInterface.MediaItemBase)
        Dim MediaItems As New List(Of Devices.WMPInterface.MediaItemBase)
        Dim stn As RadioLibrary.Radio.RadioStation
        For Each stn In list
            If Not (stn.Deleted Or stn.Hidden) Then
                MediaItems.Add(CreateMediaItemFromStation(stn, GroupName))
            End If
        Next
        Return MediaItems
    End Function

    ''' <summary>
    ''' Gives each genre a stable collection ID. A genre seen before reuses its stored ID. A new
    ''' one, for example "Jazz", gets "[ICID]:" plus a fresh GUID, recorded in both maps so
    ''' GetMediaCollection can later turn that ID back into "Jazz". Sub-items report
    ''' TotalItemsAvailable -1 because their size is not computed here.
    ''' </summary>
    Private Function CreateItemsFromCateogryList(ByVal list As ArrayList) As List(Of Devices.WMPInterface.MediaItemBase)
        Dim tmp As String
        Dim MediaItems As New List(Of Devices.WMPInterface.MediaItemBase)
        Dim mcSubItem As Devices.WMPInterface.MusicServiceCollectionItem
        For Each tmp In list
            mcSubItem = New Devices.WMPInterface.MusicServiceCollectionItem(iNetCustomLibID)
            With mcSubItem
                .ServiceType = ServiceType
                .Title = tmp
                .TotalItemsAvailable = -1
                .Type = MediaItemTypeEnum.iNetRadio
            End With
            If _SearchByGenre.Contains(tmp) Then
                mcSubItem.ID = _SearchByGenre(tmp)
            Else
                mcSubItem.ID = iNetCustomID + Guid.NewGuid.ToString
                _SearchByGenre.Add(tmp, mcSubItem.ID)
                _SearchByGenreID.Add(mcSubItem.ID, tmp)
            End If
            MediaItems.Add(mcSubItem)
        Next
        Return MediaItems
    End Function

    ''' <summary>
    ''' Returns one by-item selection whose ItemID and StationID are both the ID as given, prefix
    ''' included; Filter is ignored.
    ''' </summary>
    Public Overrides Function PlayMediaCollectionOrItem(ByVal ID As String, ByVal Filter As String) As List(Of MediaLibrarySelection)
        Dim mls As New MediaLibrarySelection(MediaItemTypeEnum.iNetRadio)
        With mls
            .ItemID = ID
            .MediaLibraryID = iNetCustomLibID
            .SelectionType = MediaLibrarySelectionEnum.ByItem
            .StationID = ID
        End With
        Dim mlsList As New List(Of MediaLibrarySelection)
        mlsList.Add(mls)
        Return mlsList
    End Function

    ''' <summary>
    ''' A Nothing SearchText returns Nothing; otherwise the text is split on spaces into separate
    ''' terms for the database search. StartIndex is compared with positions in the raw result list,
    ''' deleted or hidden stations included, while MaxItems counts only the items actually added.
    ''' TotalItemsAvailable is not set.
    ''' </summary>
    Public Overrides Function SearchMediaCollection(ByVal ID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As Devices.WMPInterface.MusicServiceCollectionItem
        If Not SearchText Is Nothing Then
            Dim mc As Devices.WMPInterface.MusicServiceCollectionItem = New Devices.WMPInterface.MusicServiceCollectionItem(iNetCustomLibID)
            With mc
                .CollectionFlags = 0
                .Type = MediaItemTypeEnum.iNetRadio
                .Title = "Search Results"
                .ID = ID
                .MediaItems = New List(Of Devices.WMPInterface.MediaItemBase)
            End With
            Dim list As ArrayList = glbRadioDB.SearchStations(MediaItemTypeEnum.iNetRadio, SearchText.Split(" "c))
            If Not list Is Nothing Then
                For idx As Integer = 0 To list.Count - 1
                    If idx >= StartIndex And mc.MediaItems.Count < MaxItems Then
                        Dim stn As RadioLibrary.Radio.RadioStation = list(idx)
                        If Not (stn.Deleted Or stn.Hidden) Then
                            mc.MediaItems.Add(CreateMediaItemFromStation(CType(list(idx), RadioLibrary.Radio.RadioStation), "Internet Stations"))
                        End If
                    End If
                Next
            End If
            Return mc
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Expects a MusicServiceStreamItem; another item type makes the CType cast throw. The result
    ''' has an optional station line and an always-present genre line, falling back to "Other", so
    ''' lines is 1 or 2. An example is a display element with lines="2" and both lines.
    ''' </summary>
    Public Overrides Function GetBrowseContent(ByVal MediaItem As Devices.WMPInterface.MediaItemBase) As String
        If Not MediaItem Is Nothing Then
            Dim ms As Devices.WMPInterface.MusicServiceStreamItem = CType(MediaItem, Devices.WMPInterface.MusicServiceStreamItem)
            Dim lines As Integer = 0
            Dim root As XElement
            root = New XElement("display")
            If Not ms.StationName Is Nothing Then
                Dim node As New XElement("line")
                node.Add(New XElement("station", ms.StationName))
                root.Add(node)
                lines += 1
            End If
            ' Station Type[Genre] / Genre
            Dim line As New XElement("line")
            If Not ms.Genres Is Nothing Then
                line.Add(New XElement("genres", ms.Genres))
            Else
                line.Add(New XElement("genres", "Other"))
            End If
            root.Add(line)
            lines += 1
            ' The count attribute is added after the child lines because lines is only final here;
            ' XElement still writes it in the start tag.
            root.Add(New XAttribute("lines", lines))
            Return root.ToString
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Emits one line each for title, artists, album and station when present, then a combined line
    ''' that always carries genres and optionally bitrate and listener count. With only a title and
    ''' a station name the result has lines="3".
    ''' </summary>
    Public Overrides Function GetNowPlayingContent(ByVal MediaItem As Devices.WMPInterface.MediaItemBase) As String
        If Not MediaItem Is Nothing Then
            Dim ms As Devices.WMPInterface.MusicServiceStreamItem = CType(MediaItem, Devices.WMPInterface.MusicServiceStreamItem)

            Dim root As New XElement("display")
            Dim lines As Integer = 0

            If Not ms.Title Is Nothing Then
                root.Add(New XElement("line", New XElement("title", ms.Title)))
                lines += 1
            End If

            If Not ms.Artists Is Nothing Then
                root.Add(New XElement("line", New XElement("artists", ms.Artists)))
                lines += 1
            End If

            If Not ms.Album Is Nothing Then
                root.Add(New XElement("line", New XElement("album", ms.Album)))
                lines += 1
            End If

            If Not ms.StationName Is Nothing Then
                root.Add(New XElement("line", New XElement("station", ms.StationName)))
                lines += 1
            End If

            ' Station Type[Genre] / Genre
            Dim line As New XElement("line")
            If Not ms.Genres Is Nothing Then
                line.Add(New XElement("genres", ms.Genres))
            Else
                line.Add(New XElement("genres", "Other"))
            End If

            ' Bit Rate
            If Not ms.BitRate = 0 Then
                ' A bitrate of 128 is written as "128K"; 0 is treated as unknown and omitted.
                line.Add(New XElement("bitrate", CStr(ms.BitRate) & "K"))
            End If

            ' Listener Count
            If Not ms.ListenerCount = -1 Then
                line.Add(New XElement("listenercount", ms.ListenerCount))
            End If

            root.Add(line)
            lines += 1

            root.Add(New XAttribute("lines", lines))

            Return root.ToString
        Else
            Return Nothing
        End If
    End Function

#End Region

End Class

Public Class MSiPod
    Inherits MSBase

    Public Const ServiceType As String = "iPod"
    Public Sub New()
        Type = MusicServiceTypeEnum.iPod
        Config = New iPodConfig()
        ' Subscribes to a shared device event in the constructor, so each instance adds its own
        ' handler.
        AddHandler Devices.iPod.iPodDevice.iPodDockedStatusChanged, AddressOf UpdateIPodConfigHandler
    End Sub

    ''' <summary>
    ''' Only a docked standard-type device turns on the Enabled player-setting flag; undocking and
    ''' other device types leave the settings unchanged.
    ''' </summary>
    Private Sub UpdateIPodConfigHandler(ByVal e As Devices.iPod.iPodEventArgs)

        If e.Docked Then
            If e.DeviceType = Devices.iPod.iPodDeviceTypeEnum.Standard Then
                Config.PlayerSettings = Config.PlayerSettings Or PlayerSettingsEnum.Enabled
            End If
        End If

    End Sub

    ''' <summary>
    ''' The getter reports the iPod media library's own enable state, not a stored field.
    ''' </summary>
    Public Overrides Property Enable() As Boolean
        Get
            Return Devices.WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.iPod)
        End Get
        Set(ByVal Value As Boolean)
            Devices.iPod.iPodDevice.Enabled = Value
            ' The device is created and opened only while glbiPod is Nothing, so later enables
            ' reuse it; disabling only turns the library off and does not close the device.
            If Value Then
                If glbiPod Is Nothing Then
                    glbiPod = New Devices.iPod.iPodDevice
                    If Not glbiPod Is Nothing Then
                        glbiPod.Open()
                    End If
                End If
                Devices.WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.iPod) = True
            Else
                Devices.WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.iPod) = False
            End If
        End Set
    End Property

    Public Overrides Sub Init()
        ' Hardware based music service
        AddHandler ConfigChangedEvent, AddressOf ConfigChangedHandler
        Enable = Config.Enabled
    End Sub

    Public Sub ConfigChangedHandler(ByVal sender As MSBase, ByVal e As System.EventArgs)
        ' Hardware based music service
        Enable = Config.Enabled
    End Sub

    ''' <summary>
    ''' Closes the device, if one was created, and then the iPod media library.
    ''' </summary>
    Public Overrides Sub Close()
        If Not glbiPod Is Nothing Then
            glbiPod.Close()
        End If
        Devices.WMPInterface.MediaLibrary.Close(MediaItemTypeEnum.iPod)
    End Sub

    ''' <summary>
    ''' Does nothing when no device has been created.
    ''' </summary>
    Public Overrides Sub EjectDevice(ByVal LibID As String)
        If Not glbiPod Is Nothing Then
            glbiPod.Eject(LibID)
        End If
    End Sub

    ''' <summary>
    ''' Passes the current enable state so the library refresh follows it.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal LibID As String)
        Devices.WMPInterface.MediaLibrary.RefreshMediaLibrary(MediaItemTypeEnum.iPod, LibID, Enable)
    End Sub

    ''' <summary>
    ''' Always False, so this service claims no item IDs.
    ''' </summary>
    Public Overrides Function IsMusicServiceItemID(ByVal ID As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Expects a MediaItemTrack, and the cast throws for other item types; the XML layout comes
    ''' from the shared MSBase helper.
    ''' </summary>
    Public Overrides Function GetBrowseContent(ByVal MediaItem As Devices.WMPInterface.MediaItemBase) As String
        If Not MediaItem Is Nothing Then

            Dim mt As Devices.WMPInterface.MediaItemTrack = CType(MediaItem, Devices.WMPInterface.MediaItemTrack)
            Return MSBase.GetTrackBrowseContent(mt.Title, mt.Artists, mt.Album)

        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same cast as browsing; genres and release data are added to the now-playing display via
    ''' MSBase.
    ''' </summary>
    Public Overrides Function GetNowPlayingContent(ByVal MediaItem As Devices.WMPInterface.MediaItemBase) As String
        If Not MediaItem Is Nothing Then

            Dim mt As Devices.WMPInterface.MediaItemTrack = CType(MediaItem, Devices.WMPInterface.MediaItemTrack)
            Return MSBase.GetTrackNowPlayingContent(mt.Title, mt.Artists, mt.Album, mt.Genres, mt.Released)

        Else
            Return Nothing
        End If
    End Function

End Class
