' Lets a media player browse, search and play SHOUTcast internet radio through the music-service
' framework. Browse nodes are small query objects kept in a shared table under generated IDs; a
' later GetMediaCollection call looks the ID up and runs that query again. QuerySHOUTcast builds a
' directory request, downloads the XML and hands genre lists to ParseGenreList and station lists
' to ParseStations, which apply the configured bit-rate and listener filters. Favorites are
' station IDs held in a shared list, loaded from an XML file in the first constructor and written
' back on Close when changed. The constructor must run before the shared members, because they
' reach the configuration through the shared _Me instance.
Imports System.Net
Imports System.Xml
Imports System.Xml.Linq
Imports System.IO
Imports RadioLibrary.Radio
Imports Devices
Imports Devices.WMPInterface
Imports ApplicationGlobals
Imports Globals = ApplicationGlobals.Globals

Public Class MSShoutcast
    Inherits MSBase

#Region "Private Types"
    ''' <summary>
    ''' Kinds of directory request a browse node can stand for; QuerySHOUTcast picks its URL and its
    ''' parser from this value, and GetMediaCollection serves Favorites locally instead.
    ''' </summary>
    Private Enum SHOUTcastQueryTypeEnum
        Favorites
        Top500
        Random
        PrimaryGenres
        StationsByPrimaryGenre
        SecondaryGenres
        StationsBySecondaryGenre
        SearchStations
    End Enum

    ''' <summary>
    ''' Remembers the parameters of one browse node so that a client can later ask for it by ID
    ''' alone. Each instance registers itself in a shared table on construction, and the ID it
    ''' exposes is that table's key. Reading Type, StartIndex, GenreOrSearchText or GenreID
    ''' refreshes the last-access time, which keeps the entry from being purged; reading ID or
    ''' LastAccessed does not.
    ''' </summary>
    Private Class SHOUTcastQuery
        ''' <summary>
        ''' Table size past which the constructor runs a purge; if every entry is still recent the
        ''' purge removes nothing and the table keeps growing.
        ''' </summary>
        Private Const MAX_QUERIES As Integer = 1000
        ''' <summary>
        ''' Entries idle for more than this many minutes (3 hours) are dropped when a purge runs.
        ''' </summary>
        Private Const MAX_CACHED_MINUTES = 60 * 3
        Private _Type As SHOUTcastQueryTypeEnum
        Private _StartIndex As Integer
        Private _GenreOrSearchText As String
        Private _GenreID As Integer
        Private _LastAccessed As DateTime
        Private _ID As String

        ''' <summary>
        ''' Shared by every query object and every browse request; keys are the generated IDs and
        ''' values are the query objects.
        ''' </summary>
        Private Shared _ShoutCastQueryList As New Hashtable(MAX_QUERIES)

        Public Sub New(ByVal Type As SHOUTcastQueryTypeEnum, ByVal StartIndex As Integer, ByVal GenreOrSearch As String, _
                       ByVal GenreID As Integer)
            _Type = Type : _StartIndex = StartIndex : _GenreOrSearchText = GenreOrSearch : _GenreID = GenreID
            ' The service prefix makes IsMusicServiceItemID accept query IDs too, and the new GUID
            ' gives each node a distinct key, so browsing the same menu twice yields different
            ' IDs.
            _ID = ShoutCastID & Guid.NewGuid.ToString
            _LastAccessed = Now()
            _ShoutCastQueryList.Add(_ID, Me)
            ' A purge runs only after a new entry pushes the count past the limit, so the table
            ' may briefly hold one entry more than MAX_QUERIES.
            If _ShoutCastQueryList.Count > MAX_QUERIES Then PurgeQueries()
        End Sub
        ''' <summary>
        ''' IDs are gathered first and removed in a second loop because a Hashtable cannot be
        ''' changed while its Values are being enumerated.
        ''' </summary>
        Private Shared Sub PurgeQueries()
            Dim IDsToRemove As New List(Of String)()
            For Each Qry As SHOUTcastQuery In _ShoutCastQueryList.Values
                If (Now() - Qry.LastAccessed).TotalMinutes > MAX_CACHED_MINUTES Then
                    IDsToRemove.Add(Qry.ID)
                End If
            Next
            For Each Id As String In IDsToRemove
                _ShoutCastQueryList.Remove(Id)
            Next
        End Sub
        ''' <summary>
        ''' Returns Nothing for an unknown or purged ID; GetMediaCollection then returns an empty
        ''' collection for it.
        ''' </summary>
        Public Shared Function Lookup(ByVal QueryID As String) As Object
            If _ShoutCastQueryList IsNot Nothing Then
                If _ShoutCastQueryList.ContainsKey(QueryID) Then
                    Return _ShoutCastQueryList.Item(QueryID)
                End If
            End If
            Return Nothing
        End Function

        Public ReadOnly Property GenreID As Integer
            Get
                _LastAccessed = Now()
                Return _GenreID
            End Get
        End Property

        Public ReadOnly Property GenreOrSearchText As String
            Get
                _LastAccessed = Now()
                Return _GenreOrSearchText
            End Get
        End Property

        Public ReadOnly Property ID As String
            Get
                Return _ID.ToString
            End Get
        End Property

        Public ReadOnly Property LastAccessed As Date
            Get
                Return _LastAccessed
            End Get
        End Property

        Public ReadOnly Property StartIndex As Integer
            Get
                _LastAccessed = Now()
                Return _StartIndex
            End Get
        End Property

        Public ReadOnly Property Type As SHOUTcastQueryTypeEnum
            Get
                _LastAccessed = Now()
                Return _Type
            End Get
        End Property

    End Class
#End Region

#Region "Constants"
    ''' <summary>
    ''' Used as the library name, the item ServiceType, and the root element name of the favorites
    ''' file.
    ''' </summary>
    Public Const ServiceType As String = "SHOUTcast"
    ''' <summary>
    ''' Page size for directory queries; ParseStations also compares the raw station count with it
    ''' to decide whether to append a More Stations item.
    ''' </summary>
    Private Const MAX_ITEMS_TO_QUERY = 50
    ''' <summary>
    ''' Prefix on every station ID and query ID this service produces; station IDs are this prefix
    ''' plus the station name.
    ''' </summary>
    Private Const ShoutCastID As String = "[SCID]:"
    Private Const SHOUTcastLibID As String = "E699D409-DA6A-4cc2-ACFE-5ACE24DDE129"
    Private Const SHOUTcastDevID As String = "YOUR_SHOUTCAST_DEV_ID"
    ''' <summary>
    ''' The application setting overrides the built-in default directory address.
    ''' </summary>
    Private Shared ReadOnly SHOUTcastBaseURL As String = If(System.Configuration.ConfigurationManager.AppSettings("SHOUTcastBaseURL"), "http://api.shoutcast.com/")
    ''' <summary>
    ''' Ends with the station-id parameter so that ParseStations can append a station's directory id
    ''' to form its play URL.
    ''' </summary>
    Private Shared ReadOnly SHOUTcastTuneURL As String = If(System.Configuration.ConfigurationManager.AppSettings("SHOUTcastTuneBaseURL"), "http://yp.shoutcast.com/") & "sbin/tunein-station.pls?k=YOUR_SHOUTCAST_DEV_ID" & _
                                                "&id="
#End Region

#Region "Local Variables"
    ''' <summary>
    ''' The most recently constructed instance; shared methods read Enable and Config through it.
    ''' </summary>
    Private Shared _Me As MSShoutcast
    ''' <summary>
    ''' Created once per constructor call and registered with or removed from the player library by
    ''' the Enable setter.
    ''' </summary>
    Private Shared _SCLibDefinition As WMPInterface.MediaLibraryDefinition = Nothing
    Private Shared _FavoritesChanged As Boolean = False
    ''' <summary>
    ''' Station IDs marked as favorites, shared by all instances; ratings are derived from
    ''' membership in this list.
    ''' </summary>
    Private Shared _Favorites As List(Of String)
    Private Shared _FavoritesPath As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\" & _
                                                      "MSSHOUTcast.xml"
    ''' <summary>
    ''' These shared copies of the filter settings are refreshed only when Enable changes to True;
    ''' ParseStations reads the configuration object directly.
    ''' </summary>
    Private Shared _MinListenerCount As Integer = 10
    Private Shared _MinBitRate As Integer = 32
    Private Shared _MaxBitRate As Integer = 10000
    Private Shared _SortByPopular As Boolean = True
    Private _Enabled As Boolean = False
    ''' <summary>
    ''' Parallel to TopMenuItemTypes: the entry at each index is the title of the root-menu node
    ''' whose query type is at the same index.
    ''' </summary>
    Private TopMenuItems() As String = {"Favorites", "Top Stations", "Random Stations"}
    Private TopMenuItemTypes() As SHOUTcastQueryTypeEnum = {SHOUTcastQueryTypeEnum.Favorites, SHOUTcastQueryTypeEnum.Top500, _
                                                            SHOUTcastQueryTypeEnum.Random}
#End Region

#Region "Constructors / Destructors / Initialization"
    Public Sub New()
        Type = MusicServiceTypeEnum.SHOUTcast
        Config = New SHOUTcastConfig
        ' The media-item delegate lets the player fetch stream items for this library through
        ' GetSHOUTcastMediaItem.
        _SCLibDefinition = New WMPInterface.MediaLibraryDefinition(SHOUTcastLibID, _
                                                               Config.PlayerSettings)
        With _SCLibDefinition
            .Enabled = Config.Enabled
            .IsMusicService = True
            .GetMetaDataFromStream = True
            .LibraryName = ServiceType
            .LibraryType = MediaItemTypeEnum.MusicService
            .MediaItemDeleg = AddressOf GetSHOUTcastMediaItem
            .GroupName = "Internet Music"
        End With
        ' The favorites list is shared, so the file is read only for the first instance; later
        ' instances reuse the list already in memory.
        If _Favorites Is Nothing Then
            _Favorites = New List(Of String)
            LoadFavorites()
        End If
        _Me = Me
    End Sub

    ''' <summary>
    ''' Copies the minimum bit rate, minimum listener count and sort order from migrated settings
    ''' into this service's configuration and saves all music-service configurations. A True
    ''' popularity flag maps to sorting by listener count and False to sorting by name. The shared
    ''' filter copies are not touched here.
    ''' </summary>
    Public Overrides Sub ProcessMigratedConfigSettings()
        MyBase.ProcessMigratedConfigSettings()

        If Globals.glbMigratedConfigSettings IsNot Nothing Then
            With DirectCast(Config, SHOUTcastConfig)
                .MinBitRate = Globals.glbMigratedConfigSettings.SHOUTcastMinBitRate
                .MinListenerCount = Globals.glbMigratedConfigSettings.SHOUTcastMinListenerCount
                If Globals.glbMigratedConfigSettings.SHOUTcastSortByPopularity Then
                    .SortBy = SHOUTcastSortByEnum.ListenerCount
                Else
                    .SortBy = SHOUTcastSortByEnum.Name
                End If
            End With
            MSManager.SaveMusicServicesConfig()
        End If

    End Sub
    ''' <summary>
    ''' The setter always registers or deregisters the library, even when the value does not change.
    ''' Only a real change copies the filter settings into the shared fields and raises a
    ''' library-changed or library-removed notification.
    ''' </summary>
    Public Overrides Property Enable() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            Config.Enabled = value
            If value Then
                WMPInterface.MediaLibrary.RegisterMusicServicesLibrary(_SCLibDefinition)
            Else
                WMPInterface.MediaLibrary.DeregisterMusicServicesLibrary(_SCLibDefinition.LibraryID)
            End If
            If value <> _Enabled Then
                _Enabled = value
                _SCLibDefinition.Enabled = value
                If value Then
                    With DirectCast(Config, SHOUTcastConfig)
                        _MinBitRate = .MinBitRate
                        _MaxBitRate = .MaxBitRate
                        _MinListenerCount = .MinListenerCount
                        If .SortBy = SHOUTcastSortByEnum.ListenerCount Then
                            _SortByPopular = True
                        Else
                            _SortByPopular = False
                        End If
                    End With
                    NotifyLibraryChanged(_SCLibDefinition, MediaLibraryChangeReasonEnum.LibraryChanged)
                Else
                    NotifyLibraryChanged(_SCLibDefinition, MediaLibraryChangeReasonEnum.LibraryRemoved)
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Applies the configured enabled state now and re-applies it whenever the configuration raises
    ''' its changed event.
    ''' </summary>
    Public Overrides Sub Init()
        AddHandler ConfigChangedEvent, AddressOf ConfigChangedHandler
        Enable = Config.Enabled
    End Sub

    Public Sub ConfigChangedHandler(ByVal sender As MSBase, ByVal e As System.EventArgs)
        Enable = Config.Enabled
    End Sub

    ''' <summary>
    ''' Favorites are written only if they changed since the last successful save.
    ''' </summary>
    Public Overrides Sub Close()
        If Globals.glbRadioDB IsNot Nothing Then RadioDataBase.Close()
        If _FavoritesChanged Then SaveFavorites()
    End Sub

    Public Shared ReadOnly Property MusicServiceID() As String
        Get
            Return SHOUTcastLibID
        End Get
    End Property

    ''' <summary>
    ''' The getter converts a Boolean with CInt, so a favorite reads as -1 and any other station as
    ''' 0. In the setter, any nonzero value adds the ID to favorites and zero removes it; the cached
    ''' stream item, if found, takes the raw value as its rating. The changed flag is set on every
    ''' write, even one that leaves the list as it was.
    ''' </summary>
    Default Public Overrides Property RateTrackOrStreamOrStation(ByVal ID As String) As Integer
        Get
            Return CInt(_Favorites.Contains(ID))
        End Get
        Set(ByVal value As Integer)
            Dim Item As WMPInterface.MusicServiceStreamItem = GetMediaItem(ID, False)
            If Item IsNot Nothing Then Item.Rating = value
            If value <> 0 Then
                If Not _Favorites.Contains(ID) Then _Favorites.Add(ID)
            Else
                If _Favorites.Contains(ID) Then _Favorites.Remove(ID)
            End If
            _FavoritesChanged = True
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns a one-element list holding this service's library definition, or Nothing while the
    ''' service is disabled.
    ''' </summary>
    Public Shared Function GetMediaLibraryDefinitions() As List(Of MediaLibraryDefinition)
        If _Me.Enable Then
            Dim Libs As New List(Of MediaLibraryDefinition)
            Libs.Add(_SCLibDefinition)
            Return Libs
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function GetMediaLibraryIDforMediaItem(ByVal ID As String) As String
        If IsMusicServiceItemID(ID) Then
            Return SHOUTcastLibID
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Accepts the library's own ID and any station or query ID that carries the service prefix.
    ''' </summary>
    Public Overrides Function IsMusicServiceItemID(ByVal ID As String) As Boolean
        If ID = SHOUTcastLibID Or ID.StartsWith(ShoutCastID) Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "Local Functions"

    ''' <summary>
    ''' Each Favorite element anywhere in the file adds its text as one ID. A missing file leaves
    ''' the list empty; a file that fails to load is ignored, and any IDs added before the failure
    ''' stay in the list.
    ''' </summary>
    Private Sub LoadFavorites()
        If IO.File.Exists(_FavoritesPath) Then
            Try
                Dim xml As XElement = XElement.Load(_FavoritesPath)
                Dim FavList As List(Of XElement) = xml.Descendants("Favorite").ToList
                For Each F As XElement In FavList
                    _Favorites.Add(F.Value)
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Writes a SHOUTcast root holding a Favorites element with one Favorite element per ID,
    ''' replacing the file. The changed flag is cleared only when the save succeeds, so a failed
    ''' save is tried again on the next Close.
    ''' </summary>
    Private Sub SaveFavorites()
        Try
            Dim ServiceRoot As XElement = New XElement(ServiceType)
            Dim FavElem As XElement = New XElement("Favorites")
            ServiceRoot.Add(FavElem)
            For Each FavID As String In _Favorites
                FavElem.Add(New XElement("Favorite", FavID))
            Next
            ServiceRoot.Save(_FavoritesPath)
            _FavoritesChanged = False
        Catch ex As Exception
            Globals.Log(TraceEventType.Error, Globals.AppEventEnum.MusicService, "Exception in MSSHOUTcast.SaveFavorites(): " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The library ID is ignored; the status update reports progress 0 before the radio database
    ''' refresh starts.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal LibID As String)
        If Globals.glbRadioDB IsNot Nothing Then
            LanraLor.AppStatusNotification.NotifyAppStatus.Update("Refreshing SHOUTcast Library", 0)
            Globals.glbRadioDB.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Reads the bit-rate limits, listener minimum and sort order from child elements named like
    ''' the properties. Unknown names are skipped. Non-numeric values make CInt throw, and SortBy
    ''' must match an enum member name.
    ''' </summary>
    Public Overrides Sub LoadConfigFromXML(ByVal ConfigElem As System.Xml.Linq.XElement)
        MyBase.LoadConfigFromXML(ConfigElem)
        With DirectCast(Config, SHOUTcastConfig)
            For Each E As XElement In ConfigElem.Nodes
                Select Case E.Name
                    Case "MaxBitRate"
                        .MaxBitRate = CInt(E.Value)
                    Case "MinBitRate"
                        .MinBitRate = CInt(E.Value)
                    Case "MinListenerCount"
                        .MinListenerCount = CInt(E.Value)
                    Case "SortBy"
                        .SortBy = CType([Enum].Parse(GetType(SHOUTcastSortByEnum), E.Value), SHOUTcastSortByEnum)
                End Select
            Next
        End With
    End Sub
    ''' <summary>
    ''' Writes the same element names that LoadConfigFromXML reads; SortBy is written as its enum
    ''' member name, so the two round-trip.
    ''' </summary>
    Public Overrides Sub SaveConfigAsXml(ByVal ConfigElem As System.Xml.Linq.XElement)
        MyBase.SaveConfigAsXml(ConfigElem)
        With DirectCast(Config, SHOUTcastConfig)
            ConfigElem.Add(New XElement("MaxBitRate", .MaxBitRate)) : ConfigElem.Add(New XElement("MinBitRate", .MinBitRate))
            ConfigElem.Add(New XElement("MinListenerCount", .MinListenerCount)) : ConfigElem.Add(New XElement("SortBy", .SortBy))
        End With
    End Sub

    ''' <summary>
    ''' Delegate target for the player library; a forced refresh evicts the cached item first so
    ''' that GetMediaItem has to query the directory again.
    ''' </summary>
    Private Function GetSHOUTcastMediaItem(ByVal LibraryID As String, ByVal ID As String, ByVal ForceRefresh As Boolean) As WMPInterface.MusicServiceStreamItem
        If ForceRefresh Then
            MediaItemCache.RemoveFromCache(ID)
        End If
        Return GetMediaItem(ID, ForceRefresh)
    End Function
    ''' <summary>
    ''' Resolves a station ID to a stream item. A cached item is returned directly. Otherwise the
    ''' station name after the prefix is used as search text, and the first matching result is
    ''' cached and returned. When nothing matches or the query fails, the result is Nothing.
    ''' </summary>
    Public Overrides Function GetMediaItem(ByVal ID As String, ByVal ForceRefresh As Boolean) As WMPInterface.MusicServiceStreamItem
        Dim Item As WMPInterface.MusicServiceStreamItem = Nothing
        Item = MediaItemCache.Lookup(ID)
        If Item Is Nothing Then
            Dim Str As String
            If ID.StartsWith(ShoutCastID) Then
                Str = ID.Substring(ShoutCastID.Length)
            Else
                Str = ID
            End If
            Dim Items As List(Of WMPInterface.MediaItemBase) = QuerySHOUTcast(SHOUTcastQueryTypeEnum.SearchStations, 0, _
                                                                              Str, 0, Nothing)
            If Items IsNot Nothing Then
                For Each I As WMPInterface.MusicServiceStreamItem In Items.OfType(Of WMPInterface.MusicServiceStreamItem)()
                    ' The directory matches search text against parts of station names, so one
                    ' search can return several stations. The first result whose ID begins with
                    ' the requested ID is taken. For example, "[SCID]:Jazz FM" accepts
                    ' "[SCID]:Jazz FM London" if that result comes first. The More Stations item
                    ' that follows a full page is not a station and is skipped.
                    If CStr(I.ID).StartsWith(ID) Then
                        ' I could be imprecise as SHOUTcast matches on portions of the string.
                        If _Favorites.Contains(ID) Then I.Rating = 1
                        ' The cache entry is stored under the requested ID, not the matched item's
                        ' ID, so later lookups of the same request hit it.
                        MediaItemCache.AddToCache(ID, I, 900)
                        Return I
                    End If
                Next
            End If
        End If
        Return Item
    End Function

    ''' <summary>
    ''' Builds one page of a browse node. The library ID yields the root menu; any other ID is
    ''' looked up as a stored query and run again. The full result list is built first, then paged.
    ''' For example, 51 items (50 stations plus More Stations) with StartIndex 40 and MaxItems 20
    ''' give TotalItemsAvailable 51 and copy items 40 to 50, eleven in all. An ID that is not found
    ''' yields a collection with no items.
    ''' </summary>
    Public Overrides Function GetMediaCollection(ByVal ID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As WMPInterface.MusicServiceCollectionItem
        Dim I As Integer
        If ID IsNot Nothing Then
            Dim Items As New List(Of WMPInterface.MediaItemBase)
            Dim MusicCollection As New WMPInterface.MusicServiceCollectionItem(SHOUTcastLibID)
            With MusicCollection
                .CollectionFlags = MusicServiceCollectionFlagsEnum.None : .Type = MediaItemTypeEnum.MusicService
                .ServiceType = ServiceType : .MediaItems = New List(Of WMPInterface.MediaItemBase): .ID = ID
            End With
            If ID = SHOUTcastLibID Then
                ' Top Level Client Query Request
                ' Create entries for each of the Top Level:
                MusicCollection.Title = ServiceType : MusicCollection.Description = "Free Internet Radio"
                ' New query objects are registered on every root request, so root-menu IDs change
                ' from one browse to the next.
                For I = 0 To TopMenuItems.Length - 1
                    Dim TopChild As New WMPInterface.MusicServiceCollectionItem(SHOUTcastLibID)
                    With TopChild
                        .CollectionFlags = WMPInterface.MusicServiceCollectionFlagsEnum.None : .ID = New SHOUTcastQuery(TopMenuItemTypes(I), _
                                                                                                                        0, TopMenuItems(I), 0).ID
                        .Title = TopMenuItems(I) : .TotalItemsAvailable = -1
                    End With
                    Items.Add(TopChild)
                Next
                ' Now query the primary genres; when the directory fails only the top entries are listed:
                Dim Genres As List(Of WMPInterface.MediaItemBase) = QuerySHOUTcast(SHOUTcastQueryTypeEnum.PrimaryGenres, 0, Nothing, 0, Nothing)
                If Genres IsNot Nothing Then Items.AddRange(Genres)
            Else

                Dim QueryDescriptor As SHOUTcastQuery = SHOUTcastQuery.Lookup(ID)

                If QueryDescriptor IsNot Nothing Then
                    MusicCollection.ID = ID
                    MusicCollection.TotalItemsAvailable = -1
                    ' Genre and search nodes show their text as the title; the top-level queries
                    ' created with no text fall back to "Stations".
                    MusicCollection.Title = QueryDescriptor.GenreOrSearchText
                    If MusicCollection.Title Is Nothing Then
                        MusicCollection.Title = "Stations"
                    End If
                    Dim GenreName As String = QueryDescriptor.GenreOrSearchText
                    If GenreName Is Nothing Then
                        GenreName = "Other"
                    End If
                    If QueryDescriptor.Type = SHOUTcastQueryTypeEnum.Favorites Then
                        Items = GetFavorites()
                    Else
                        Items = QuerySHOUTcast(QueryDescriptor.Type, QueryDescriptor.StartIndex, QueryDescriptor.GenreOrSearchText, _
                                               QueryDescriptor.GenreID, "More " & GenreName)
                        ' A primary genre opens as its secondary genres followed by the primary
                        ' genre's own stations, since stations are not listed directly under a
                        ' primary genre. If the secondary-genre query fails, the primary genre
                        ' list is shown instead, and ParseGenreList leaves out the genre being
                        ' opened.
                        If QueryDescriptor.Type = SHOUTcastQueryTypeEnum.SecondaryGenres Then
                            If Items IsNot Nothing Then
                                Dim StationsItem As List(Of WMPInterface.MediaItemBase) = QuerySHOUTcast(SHOUTcastQueryTypeEnum.StationsByPrimaryGenre, 0, _
                                                                       QueryDescriptor.GenreOrSearchText, QueryDescriptor.GenreID, GenreName & " stations")
                                If StationsItem IsNot Nothing Then
                                    Items.AddRange(StationsItem)
                                End If
                            Else
                                Items = QuerySHOUTcast(SHOUTcastQueryTypeEnum.PrimaryGenres, 0, _
                                                       QueryDescriptor.GenreOrSearchText, QueryDescriptor.GenreID, GenreName & " stations")
                            End If
                        End If
                        ' A failed directory query gives Nothing; the collection is then returned empty.
                        If Items Is Nothing Then Items = New List(Of WMPInterface.MediaItemBase)
                    End If
                End If
            End If
            MusicCollection.TotalItemsAvailable = Items.Count
            For I = 0 To Items.Count - 1
                If I >= StartIndex And MusicCollection.MediaItems.Count < MaxItems Then
                    MusicCollection.MediaItems.Add(Items.Item(I))
                End If
            Next
            Return MusicCollection
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Each favorite is resolved through GetMediaItem, which can mean one directory search per
    ''' uncached favorite; favorites that no longer resolve are left out.
    ''' </summary>
    Private Function GetFavorites() As List(Of WMPInterface.MediaItemBase)
        Dim Favs As New List(Of WMPInterface.MediaItemBase)
        For Each F As String In _Favorites
            Dim Item As WMPInterface.MusicServiceStreamItem = GetMediaItem(F, False)
            If Item IsNot Nothing Then
                Favs.Add(Item)
            End If
        Next
        Return Favs
    End Function

    ''' <summary>
    ''' Playback is a single by-item selection; the ID serves as both item ID and station ID, and
    ''' the filter is not used.
    ''' </summary>
    Public Overrides Function PlayMediaCollectionOrItem(ByVal ID As String, ByVal Filter As String) As List(Of MediaLibrarySelection)
        Dim Selection As New MediaLibrarySelection(MediaItemTypeEnum.MusicService)
        Dim Selections As List(Of MediaLibrarySelection)
        With Selection
            .ItemID = ID
            .MediaLibraryID = SHOUTcastLibID
            .SelectionType = MediaLibrarySelectionEnum.ByItem
            .StationID = ID
        End With
        Selections = New List(Of MediaLibrarySelection)
        Selections.Add(Selection)
        Return Selections
    End Function

    ''' <summary>
    ''' Runs one station search and pages the results as GetMediaCollection does. Nothing search
    ''' text gives Nothing. A failed query gives a "Search Results" collection with no items and
    ''' TotalItemsAvailable left unset.
    ''' </summary>
    Public Overrides Function SearchMediaCollection(ByVal ID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As WMPInterface.MusicServiceCollectionItem
        Dim I As Integer
        Dim MusicCollection As WMPInterface.MusicServiceCollectionItem
        If SearchText IsNot Nothing Then
            MusicCollection = New WMPInterface.MusicServiceCollectionItem(SHOUTcastLibID)
            With MusicCollection
                .CollectionFlags = MusicServiceCollectionFlagsEnum.None : .Type = MediaItemTypeEnum.MusicService
                .Title = "Search Results" : .ID = ID : .MediaItems = New List(Of WMPInterface.MediaItemBase)
            End With

            Dim CollectionItems As New List(Of WMPInterface.MediaItemBase)

            ' Query Stations:
            CollectionItems = QuerySHOUTcast(SHOUTcastQueryTypeEnum.SearchStations, 0, SearchText, 0, "Internet Stations")
            If CollectionItems IsNot Nothing Then
                MusicCollection.TotalItemsAvailable = CollectionItems.Count
                For I = 0 To CollectionItems.Count - 1
                    If I >= StartIndex And MusicCollection.MediaItems.Count < MaxItems Then
                        MusicCollection.MediaItems.Add(CollectionItems.Item(I))
                    End If
                Next
            End If
            Return MusicCollection
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Sends one directory request and returns parsed items, or Nothing on any failure, which is
    ''' logged. Only the ampersand is escaped in text parameters. Top500 and genre searches page
    ''' with a limit of start index and page size, such as 50,50 for the second page; Random always
    ''' asks for 50 stations.
    ''' </summary>
    Private Shared Function QuerySHOUTcast(ByVal QueryType As SHOUTcastQueryTypeEnum, ByVal StartIndex As Integer, _
                                           ByVal GenreOrSearch As String, ByVal GenreID As Integer, ByVal GroupName As String) As List(Of WMPInterface.MediaItemBase)
        Dim Request As Net.HttpWebRequest
        Dim Result As Net.HttpWebResponse = Nothing
        Dim QueryURL As String
        Dim GenreOrSearchParsed As String
        Dim ReplacementStr As String
        Dim ResponseStream As Stream
        Dim Reader As StreamReader
        Dim Encoding As Text.Encoding
        Dim QueryResponse As String
        Dim xml As XDocument
        Select Case QueryType
            Case SHOUTcastQueryTypeEnum.SearchStations
                QueryURL = SHOUTcastBaseURL & "legacy/stationsearch?k=" & SHOUTcastDevID & "&search=" & _
                            GenreOrSearch.Replace("&", "%26")
            Case SHOUTcastQueryTypeEnum.Top500
                QueryURL = SHOUTcastBaseURL & "legacy/Top500?k=" & SHOUTcastDevID & "&limit=" & CStr(StartIndex) & _
                            "," & CStr(MAX_ITEMS_TO_QUERY)
            Case SHOUTcastQueryTypeEnum.Random
                QueryURL = SHOUTcastBaseURL & "station/randomstations?f=xml&limit=50&k=" & SHOUTcastDevID
            Case SHOUTcastQueryTypeEnum.PrimaryGenres
                QueryURL = SHOUTcastBaseURL & "genre/primary?f=xml&k=" & SHOUTcastDevID
            Case SHOUTcastQueryTypeEnum.SecondaryGenres
                QueryURL = SHOUTcastBaseURL & "genre/secondary?f=xml&k=" & SHOUTcastDevID & "&parentid=" & CStr(GenreID)
            ' Both stations-by-genre types land here and search by genre name, with slashes in the
            ' name turned into spaces in the request.
            Case Else
                 ReplacementStr = GenreOrSearch.IndexOf("&")
                If ReplacementStr <> -1 And ReplacementStr > 1 Then
                    ' If there is an & in the search/genres, just take the first part leading up to the &.
                    ' Matches against SHOUTcast seem to start from the beginning of the string and as SHOUTcast
                    ' uses a search char of space, we seem to get better quality results with the substring
                    ' instead of just replacing the & with a space.
                    GenreOrSearchParsed = GenreOrSearch.Substring(0, ReplacementStr)
                Else
                    GenreOrSearchParsed = GenreOrSearch.Replace("&", "%26")
                End If
                QueryURL = SHOUTcastBaseURL & "legacy/genresearch?k=" & SHOUTcastDevID & "&genre=" & GenreOrSearch.Replace("&", "%26").Replace("/", " ") & "&limit=" & _
                            CStr(StartIndex) & "," & CStr(MAX_ITEMS_TO_QUERY)
        End Select

        Try
            Request = WebRequest.Create(QueryURL)
            ' The timeout comes from the shared music-services setting in the base class; a
            ' timeout raises an exception and ends in the logged Nothing result.
            Request.Timeout = _MusicServicesTimeout
            Result = Request.GetResponse()
            ResponseStream = Result.GetResponseStream()
            ' The text is decoded with the character set the response header declares.
            Encoding = System.Text.Encoding.GetEncoding(Result.CharacterSet)
            Reader = New StreamReader(ResponseStream, Encoding)

            QueryResponse = Reader.ReadToEnd()
            xml = XDocument.Parse(QueryResponse)
            Select Case QueryType
                Case SHOUTcastQueryTypeEnum.PrimaryGenres, SHOUTcastQueryTypeEnum.SecondaryGenres
                    ' The result will be either a primary or secondary genre list. They are in the same format
                    ' essentially but as you can't have stations directly under primary genres, the next query
                    ' (if secondary genres are chosen) is to list the genre stations then the secondary genres.
                    ' In this case we create a stations item in the genre menu and use the secondary query type
                    ' to list all stations.
                    Dim GenreItems As List(Of WMPInterface.MediaItemBase) = ParseGenreList(QueryType, GenreID, _
                        xml.Descendants("genre").ToList, GroupName)
                    If GenreItems IsNot Nothing Then
                        Return GenreItems
                    End If
                Case SHOUTcastQueryTypeEnum.Top500, SHOUTcastQueryTypeEnum.Random, _
                        SHOUTcastQueryTypeEnum.StationsByPrimaryGenre, SHOUTcastQueryTypeEnum.StationsBySecondaryGenre, _
                        SHOUTcastQueryTypeEnum.SearchStations
                    ' The continuation query is registered before parsing and points one page
                    ' further on; it is used only if ParseStations appends a More Stations item.
                    Dim MoreStationsQuery As String = New SHOUTcastQuery(QueryType, StartIndex + MAX_ITEMS_TO_QUERY, GenreOrSearch, _
                        GenreID).ID
                    Dim Stations As List(Of WMPInterface.MediaItemBase) = ParseStations(xml.Descendants("station").ToList, _
                                                                                        GroupName, MoreStationsQuery)
                    Return Stations
            End Select
        Catch ex As Exception
            Globals.Log(TraceEventType.Error, Globals.AppEventEnum.MusicService, "Error in QuerySHOUTcastGenres(): " & ex.ToString)
        Finally
            ' The response is closed on success and on failure; when the request itself fails,
            ' Result is still Nothing.
            If Result IsNot Nothing Then Result.Close()
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns genre elements into browse nodes one level deeper. Entries from a primary list open as
    ''' secondary-genre queries, and entries from a secondary list open as
    ''' stations-by-secondary-genre queries. Each node keeps the genre name and id for its later
    ''' request. The genre whose id equals GenreID is skipped, which keeps the parent genre out of
    ''' its own list.
    ''' </summary>
    Private Shared Function ParseGenreList(ByVal QueryType As SHOUTcastQueryTypeEnum, ByVal GenreID As Integer, _
                                           ByVal Genres As List(Of XElement), ByVal GroupName As String) As List(Of WMPInterface.MediaItemBase)

        Dim GenreEntryType As SHOUTcastQueryTypeEnum
        Dim GenreItems As New List(Of WMPInterface.MediaItemBase)

        Select Case QueryType
            Case SHOUTcastQueryTypeEnum.PrimaryGenres
                GenreEntryType = SHOUTcastQueryTypeEnum.SecondaryGenres
            Case SHOUTcastQueryTypeEnum.SecondaryGenres
                GenreEntryType = SHOUTcastQueryTypeEnum.StationsBySecondaryGenre
        End Select

        For Each Genre As XElement In Genres
            If CDbl(Genre.Attribute("id")) <> GenreID Then
                Dim Item As New WMPInterface.MusicServiceCollectionItem(SHOUTcastLibID)
                With Item
                    .CollectionFlags = WMPInterface.MusicServiceCollectionFlagsEnum.None : .Title = Genre.Attribute("name")
                    .ID = (New SHOUTcastQuery(GenreEntryType, 0, Genre.Attribute("name"), Genre.Attribute("id"))).ID
                    .GroupName = GroupName
                End With
                GenreItems.Add(Item)
            End If
        Next
        Return GenreItems
    End Function

    ''' <summary>
    ''' Builds a stream item from each station element's attributes, then keeps only stations within
    ''' the configured bit-rate range and at or above the minimum listener count. A Nothing element
    ''' list gives Nothing.
    ''' </summary>
    Private Shared Function ParseStations(ByVal stations As List(Of XElement), ByVal GroupName As String, _
                                          ByVal MoreStationsQuery As String) As List(Of WMPInterface.MediaItemBase)
        Dim SC_Stations As List(Of WMPInterface.MediaItemBase) = Nothing
        If stations IsNot Nothing Then
            SC_Stations = New List(Of WMPInterface.MediaItemBase)
            For Each Station As XElement In stations
                Dim SC_Station As New WMPInterface.MusicServiceStreamItem(SHOUTcastLibID)
                With SC_Station
                    .Type = MediaItemTypeEnum.MusicService
                    .ServiceType = ServiceType
                    For Each Att As XAttribute In Station.Attributes
                        Select Case Att.Name
                            Case "name"
                                .StationName = Att.Value
                                ' Cuts the directory's " - a SHOUTcast" suffix and everything
                                ' after it from the station name.
                                Dim I As Integer = .StationName.IndexOf(" - a SHOUTcast")
                                If I <> -1 Then
                                    .StationName = .StationName.Substring(0, I)
                                End If

                            Case "mt"
                            ' The directory's station id is stored as the station frequency and
                            ' becomes the last part of the play URL.
                            Case "id"
                                .StationFrequency = Att.Value
                            Case "br"
                                .BitRate = CInt(Att.Value)
                            Case "ct"
                                ' CurrentTrack
                                .Title = Att.Value
                            Case "lc"
                                .ListenerCount = CInt(Att.Value)

                            Case "genre"
                                .Genres = Att.Value
                        End Select
                    Next
                    ' Station IDs are built from the name, not the directory id, so GetMediaItem
                    ' can find a station again by searching for its name; stations with the same
                    ' name share one ID.
                    .ID = ShoutCastID & .StationName
                    .GroupName = GroupName
                    .FileOrStreamURL = SHOUTcastTuneURL & .StationFrequency
                    If _Favorites.Contains(CStr(.ID)) Then
                        .Rating = 1
                    End If
                    With DirectCast(_Me.Config, SHOUTcastConfig)
                        If SC_Station.BitRate >= .MinBitRate And SC_Station.BitRate <= .MaxBitRate _
                        And SC_Station.ListenerCount >= .MinListenerCount Then
                            SC_Stations.Add(SC_Station)
                        End If
                    End With
                End With
            Next
            ' The check uses the raw station count before filtering. For example, 50 stations
            ' returned with 12 below the minimum bit rate give 38 stations plus a More Stations
            ' item.
            If stations.Count >= MAX_ITEMS_TO_QUERY Then ' We cant add more than 50 to each query.
                ' We add one more- this query parameter to a special continuation type.
                Dim CI As WMPInterface.MediaItemBase = CreateMoreStationsItem(MoreStationsQuery, GroupName)
                SC_Stations.Add(CI)
            End If
        End If
        Return SC_Stations
    End Function
    ''' <summary>
    ''' Builds the continuation node; its ID is the already registered query for the next page, so
    ''' opening it goes through GetMediaCollection like any other stored query.
    ''' </summary>
    Private Shared Function CreateMoreStationsItem(ByVal Qry As String, ByVal GroupName As String) As WMPInterface.MediaItemBase
        Dim CollectionItem As New WMPInterface.MusicServiceCollectionItem(SHOUTcastLibID)
        With CollectionItem
            .CollectionFlags = WMPInterface.MusicServiceCollectionFlagsEnum.None : .Title = "More Stations" : .ID = Qry
            .ServiceType = ServiceType : .Type = MediaItemTypeEnum.MusicService : .TotalItemsAvailable = -1
            .GroupName = GroupName
        End With
        Return CollectionItem
    End Function

    ''' <summary>
    ''' Delegates to the shared browse-content builder with the station's name, description, genres,
    ''' bit rate, listener count and current track.
    ''' </summary>
    Public Overrides Function GetBrowseContent(ByVal MediaItem As WMPInterface.MediaItemBase) As String
        If MediaItem IsNot Nothing Then
            With CType(MediaItem, WMPInterface.MusicServiceStreamItem)
                Return GetInternetStreamBrowseContent(.StationName, .Description, .Genres, .BitRate, .ListenerCount, .Title)
            End With
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds a display element with one line each for title, artists and station name when
    ''' present, then a details line that is always added. The details line shows the genres or
    ''' "Other", the bit rate such as "128K" when nonzero, and the listener count unless it is -1.
    ''' The lines attribute counts the lines; with a title and a station but no artists it is 3.
    ''' </summary>
    Public Overrides Function GetNowPlayingContent(ByVal MediaItem As WMPInterface.MediaItemBase) As String
        If MediaItem IsNot Nothing Then
            With CType(MediaItem, WMPInterface.MusicServiceStreamItem)
                Dim Display As New XElement("display")
                Dim LineCounter As Integer = 0
                If .Title IsNot Nothing Then
                    Display.Add(New XElement("line", New XElement("title", .Title)))
                    LineCounter += 1
                End If
                If .Artists IsNot Nothing Then
                    Display.Add(New XElement("line", New XElement("artists", .Artists)))
                    LineCounter += 1
                End If
                If .StationName IsNot Nothing Then
                    Display.Add(New XElement("line", New XElement("station", .StationName)))
                    LineCounter += 1
                End If
                Dim SC_Details As New XElement("line")
                If Not IsNullOrEmpty(.Genres) Then
                    SC_Details.Add(New XElement("genres", .Genres))
                Else
                    SC_Details.Add(New XElement("genres", "Other"))
                End If
                If .BitRate <> 0 Then
                    SC_Details.Add(New XElement("bitrate", CStr(.BitRate) & "K"))
                End If
                If .ListenerCount <> -1 Then
                    SC_Details.Add(New XElement("listenercount", .ListenerCount))
                End If
                Display.Add(SC_Details)
                LineCounter += 1
                Display.Add(New XAttribute("lines", LineCounter))
                Return Display.ToString
            End With
        Else
            Return Nothing
        End If
    End Function
#End Region

End Class
