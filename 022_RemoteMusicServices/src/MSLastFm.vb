' Presents last.fm radio to the media library as a browsable music service. The constructor builds
' one shared library definition whose delegates resolve item IDs into playable stream items. Init
' and the config-changed handler then create and authenticate a shared Session, which is announced
' through LastFMSessionChanged. Browse and search return station entries whose IDs are a station
' URL prefixed with "[LFID]". Playback turns such an ID into a stream item by fetching the
' station's first track and caching it for an hour, keyed by the track's own prefixed ID. The
' constructor must run before GetMediaLibraryDefinitions, and Init or a credentials check must run
' before any call that talks to last.fm, because they share _Me, _LastFmSession and
' _LastFmLibDefinition.
Imports System.IO
Imports System.Xml.Linq

Imports Remote
Imports Devices.WMPInterface
Imports Devices
Imports ApplicationGlobals
Imports Globals = ApplicationGlobals.Globals

Imports Lastfm
Imports Lastfm.Services

Public Class MSLastFm
    Inherits MSBase

    ''' <summary>
    ''' Serves as both the media library ID and the root collection ID. GetMediaCollection returns
    ''' the top-level station menu only when it is given exactly this value.
    ''' </summary>
    Private Const LastFmLibraryID As String = "C0A49E52-D204-4ef5-A897-19D1E335CDDD"
    ''' <summary>
    ''' Prefix that marks an ID as belonging to this service. IsMusicServiceItemID tests for it, and
    ''' GetNextLastFmMediaItem strips it before building a radio station.
    ''' </summary>
    Private Const LastFmIdentifier As String = "[LFID]"
    Public Const ServiceType As String = "last.fm"

    ''' <summary>
    ''' Shared by all instances and built once, by the first instance constructed. Registration,
    ''' deregistration and change notifications all pass this same object.
    ''' </summary>
    Private Shared _LastFmLibDefinition As MediaLibraryDefinition

    ''' <summary>
    ''' Raised after Init and after every credentials check, even when the session is Nothing, so
    ''' listeners always hold the current session.
    ''' </summary>
    Public Shared Event LastFMSessionChanged(ByVal newSessionInfo As Session)

    Private Shared _CollectionList As New SortedDictionary(Of String, String)
    ''' <summary>
    ''' Marks that the shared definition has been built. GetMediaLibraryDefinitions reads Enable
    ''' through it, so it needs an instance to have been constructed first.
    ''' </summary>
    Private Shared _Me As MSLastFm = Nothing
    Private _Enable As Boolean = False

    ''' <summary>
    ''' The one last.fm session used by browsing, search, rating and track fetching.
    ''' VerifyMusicServiceCredentials replaces it before authenticating, so it can be set but not
    ''' authenticated.
    ''' </summary>
    Private Shared _LastFmSession As LastFm.Session = Nothing

    Private RadioStationNames() As String = New String() {"My Library", "Recommended By last.fm", "Neighbours Music"}
    Private RadioStationDescriptions() As String = New String() {"Play your library", "Play your recommended radio", "Play users music who share your taste"}
    Private TopMenuItemURLs() As String = New String() {"lastfm://user/{0}/library", "lastfm://user/{0}/recommended", "lastfm://user/{0}/neighbours"}

    Private TagNames() As String = {"Acoustic", "Ambient", "Blues", "Classical", "Country", "Electronic", "Emo", "Folk", "Hardcore", "Hip Hop", "Indie", "Jazz", "Latin", "Metal", _
                                    "Pop", "Pop Punk", "Punk", "Reggae", "Rythm and Blues", "Rock", "Soul", "World", "60s", "70s", "80s", "90s"}


    Sub New()
        ' Only the first instance sets Type and Config, builds the definition and becomes _Me. Any
        ' later instance skips this whole block.
        If (_Me Is Nothing) Then
            Me.Type = MusicServiceTypeEnum.LastFm
            Me.Config = New LastFmConfig

            ' MediaItemDeleg is bound to this first instance's GetLastFmMediaItem, so lookups
            ' through the definition go to _Me. GetNextMediaItemDeleg points at a shared function.
            _LastFmLibDefinition = New MediaLibraryDefinition(LastFmLibraryID, Config.PlayerSettings)
            With _LastFmLibDefinition
                .Enabled = Config.Enabled
                .IsMusicService = True
                .GetMetaDataFromStream = False      ' Root LAstFM Service item...
                .LibraryName = ServiceType
                .LibraryType = MediaItemTypeEnum.MusicService
                .MediaItemDeleg = AddressOf GetLastFmMediaItem
                .GetNextMediaItemDeleg = AddressOf GetNextLastFmMediaItem
                .GroupName = "Internet Music"
            End With
            _Me = Me
        End If
    End Sub

    ''' <summary>
    ''' Specifies whether this Music Service should be enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property Enable() As Boolean
        Get
            Return _Enable
        End Get
        Set(ByVal value As Boolean)
            ' Registration or deregistration runs on every set, even when the value is unchanged.
            ' The change notification below fires only when the value actually changes.
            Config.Enabled = value
            If value Then
                MediaLibrary.RegisterMusicServicesLibrary(_LastFmLibDefinition)
            Else
                MediaLibrary.DeregisterMusicServicesLibrary(_LastFmLibDefinition.LibraryID)
            End If

            ' If not setting to the current value..
            If value <> _Enable Then

                ' Notify MediaLibrary of new library...
                _LastFmLibDefinition.Enabled = value
                ' Example: the first set to True registers the definition and sends LibraryAdded.
                ' A second set to True registers again but sends no notification.
                _Enable = value
                If value Then
                    NotifyLibraryChanged(_LastFmLibDefinition, MediaLibraryChangeReasonEnum.LibraryAdded)
                Else
                    NotifyLibraryChanged(_LastFmLibDefinition, MediaLibraryChangeReasonEnum.LibraryRemoved)
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Initializes the MusicService once the configuration has been loaded. This should be 
    ''' used to create the basic connection to the music service, primarily setting up credentials
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Init()
        ' Attaches the handler so that later config changes re-check credentials and reapply
        ' Enable.
        AddHandler ConfigChangedEvent, AddressOf ConfigChangedHandler

        Try
            With CType(Config, LastFmConfig)
                ' A session is created unless both the key and the secret are empty. If the
                ' Session constructor throws, the exception is logged and _LastFmSession keeps its
                ' earlier value.
                If Not (IsNullOrEmpty(.APIKey) AndAlso IsNullOrEmpty(.APISecret)) Then
                    _LastFmSession = New Session(.APIKey, .APISecret)
                Else
                    _LastFmSession = Nothing
                End If

            End With
        Catch ex As Exception
            Globals.Log("Unable to create last.fm session: " & ex.ToString)
        End Try


        ' Credentials are checked only when a session exists and both username and password are
        ' non-empty. VerifyMusicServiceCredentials builds a fresh session from the stored key and
        ' secret.
        If (_LastFmSession IsNot Nothing) And StringIsNotNullOrEmpty(CType(Config, LastFmConfig).Username) And StringIsNotNullOrEmpty(CType(Config, LastFmConfig).Password) Then
            Try
                VerifyMusicServiceCredentials(CType(Config, LastFmConfig).Username, CType(Config, LastFmConfig).Password, CType(Config, LastFmConfig).APIKey, CType(Config, LastFmConfig).APISecret)
            Catch ex As Exception
                Globals.Log("Unable to authenticate last.fm session: " & ex.ToString)
            End Try
        End If

        RaiseEvent LastFMSessionChanged(_LastFmSession)

        ' Runs the Enable setter so the definition is registered or deregistered to match the
        ' loaded configuration.
        Me.Enable = Me.Config.Enabled
    End Sub

    ''' <summary>
    ''' True only for a non-Nothing string of length one or more.
    ''' </summary>
    Private Function StringIsNotNullOrEmpty(ByVal Text As String) As Boolean
        If Text IsNot Nothing AndAlso Text.Length > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Closes the MusicService (once the configuration has been loaded.)
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Close()
    End Sub

    ''' <summary>
    ''' Triggers a Refresh (like a re-scan) of the current MusicService
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Refresh(ByVal LibID As String)
    End Sub

    ''' <summary>
    ''' Returns a one-element list holding the shared definition when the service is enabled, and
    ''' Nothing when it is disabled.
    ''' </summary>
    Public Shared Function GetMediaLibraryDefinitions() As List(Of MediaLibraryDefinition)
        If _Me.Enable Then
            Dim libDefs As New List(Of MediaLibraryDefinition)
            libDefs.Add(_LastFmLibDefinition)
            Return libDefs
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Any ID that IsMusicServiceItemID accepts maps to this library. Every other ID gives Nothing.
    ''' </summary>
    Public Overrides Function GetMediaLibraryIDforMediaItem(ByVal ID As String) As String
        If Me.IsMusicServiceItemID(ID) Then
            Return LastFmLibraryID
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Child elements are read in document order, so a repeated name takes the last value. Unknown
    ''' names are ignored, and CBool or CInt throw on text they cannot convert.
    ''' </summary>
    Public Overrides Sub LoadConfigFromXML(ByVal ConfigElem As System.Xml.Linq.XElement)
        MyBase.LoadConfigFromXML(ConfigElem)

        With CType(Config, LastFmConfig)
            For Each elem As XElement In ConfigElem.Nodes.OfType(Of XElement)()
                Select Case elem.Name
                    Case "EnableScrobblingService"
                        .EnableScrobblingService = CBool(elem.Value)
                    Case "EnableRadio"
                        .EnableRadio = CBool(elem.Value)
                    Case "Password"
                        .Password = elem.Value
                    Case "Username"
                        .Username = elem.Value
                    Case "AssignToSource"
                        .AssignToSource = CBool(elem.Value)
                    Case "AssignedSourceID"
                        .AssignedSourceID = CInt(elem.Value)
                    Case "APIKey"
                        .APIKey = elem.Value
                    Case "APISecret"
                        .APISecret = elem.Value
                End Select
            Next
        End With
    End Sub

    ''' <summary>
    ''' Writes the same element names that LoadConfigFromXML reads, so a save followed by a load
    ''' restores these settings.
    ''' </summary>
    Public Overrides Sub SaveConfigAsXml(ByVal ConfigElem As System.Xml.Linq.XElement)
        MyBase.SaveConfigAsXml(ConfigElem)

        With CType(Config, LastFmConfig)
            ConfigElem.Add(New XElement("EnableScrobblingService", .EnableScrobblingService))
            ConfigElem.Add(New XElement("EnableRadio", .EnableRadio))
            ConfigElem.Add(New XElement("Password", .Password))
            ConfigElem.Add(New XElement("Username", .Username))
            ConfigElem.Add(New XElement("AssignToSource", .AssignToSource))
            ConfigElem.Add(New XElement("AssignedSourceID", .AssignedSourceID))
            ConfigElem.Add(New XElement("APIKey", .APIKey))
            ConfigElem.Add(New XElement("APISecret", .APISecret))
        End With
    End Sub

    ''' <summary>
    ''' Example: with AssignToSource True and AssignedSourceID 3, only source 3 gets True. With
    ''' AssignToSource False, every source gets True.
    ''' </summary>
    Public Overrides Function IsMusicServiceAvailableForSourceID(ByVal SourceID As Integer) As Boolean
        With CType(Config, LastFmConfig)
            If .AssignToSource Then
                If .AssignedSourceID = SourceID Then
                    Return True
                End If
            Else
                Return True
            End If
        End With

        Return False

    End Function


    ''' <summary>
    ''' Re-authenticates only when both username and password are present, then reapplies Enable.
    ''' VerifyMusicServiceCredentials handles its own exceptions.
    ''' </summary>
    Public Sub ConfigChangedHandler(ByVal sender As MSBase, ByVal e As EventArgs)
        If StringIsNotNullOrEmpty(CType(Config, LastFmConfig).Username) And StringIsNotNullOrEmpty(CType(Config, LastFmConfig).Password) Then
            VerifyMusicServiceCredentials(CType(Config, LastFmConfig).Username, CType(Config, LastFmConfig).Password, CType(Config, LastFmConfig).APIKey, CType(Config, LastFmConfig).APISecret)
        End If
        Me.Enable = Me.Config.Enabled
    End Sub


    ''' <summary>
    ''' Returns an integer that defines the subscription level of the music service user 
    ''' </summary>
    ''' <param name="UserName"></param>
    ''' <param name="Password"></param>
    ''' <returns></returns>
    ''' <remarks>Return Values are:
    ''' 0 - the level could not be read
    ''' 1 - indicates that they are on the free tier
    ''' 2 - indicates some sort of paid account.
    ''' </remarks>
    Public Overrides Function GetMusicServiceSubscriptionLevel(ByVal UserName As String, ByVal Password As String) As Integer
        Try
            ' Any missing input, missing session or failed lookup ends in 0.
            If (_LastFmSession IsNot Nothing) And (UserName IsNot Nothing) And (Password IsNot Nothing) Then
                ' The lookup uses the shared session, not the password passed in, which is only
                ' tested for Nothing.
                Dim User As New User(UserName, _LastFmSession)
                Dim UsersInfo As UserInfo = User.GetInfo()
                If UsersInfo IsNot Nothing Then
                    ' Example: a subscriber account gives 2 and a non-subscriber gives 1. If
                    ' GetInfo returns Nothing, the method falls through to 0.
                    Return If(UsersInfo.Subscriber, 2, 1)
                End If
            End If
        Catch ex As Exception
            Globals.Log("Failed to GetMusicServiceSubscriptionLevel(): " & ex.ToString)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Indicates whether this Music Service should be natively sobbled or not. If not, the Remote Media Client
    ''' should be used to scrobble tracks...
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function IsMusicServiceNativelyScrobbled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Check if the Username/Password credentials are OK
    ''' </summary>
    ''' <param name="UserName"></param>
    ''' <param name="Password"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function VerifyMusicServiceCredentials(ByVal UserName As String, ByVal Password As String, ByVal APIKey As String, ByVal Secret As String) As Boolean
        ' A new session replaces the old one whenever both key and secret are present, before any
        ' authentication is attempted. So after a failed login, the shared session is left
        ' unauthenticated.
        Try
            With CType(Config, LastFmConfig)
                If Not IsNullOrEmpty(APIKey) AndAlso (Not IsNullOrEmpty(Secret)) Then
                    _LastFmSession = New Session(APIKey, Secret)
                    .APIKey = APIKey
                    .APISecret = Secret
                    ' Username and password are saved to config only after authentication
                    ' succeeds. Key and secret are saved as soon as both are non-empty.
                    If (Not IsNullOrEmpty(UserName)) AndAlso (Not IsNullOrEmpty(Password)) Then
                        ' The password is passed through Utilities.MD5 before it goes to
                        ' Authenticate. The plain password is what gets stored in config.
                        _LastFmSession.Authenticate(UserName, Utilities.MD5(Password))
                        If _LastFmSession.Authenticated Then
                            .Username = UserName
                            .Password = Password
                        End If
                    End If
                Else
                    _LastFmSession = Nothing
                End If
            End With

        Catch ex As Exception
            Globals.Log("Failed to authenticate last.fm credentials: " & ex.ToString)
        Finally
            ' Raised in Finally so listeners hear about the session even when authentication
            ' throws.
            RaiseEvent LastFMSessionChanged(_LastFmSession)
        End Try

        ' The result reflects the shared session's authenticated state after the steps above, or
        ' False when no session exists.
        If (_LastFmSession IsNot Nothing) Then
            Return _LastFmSession.Authenticated
        Else
            Return False
        End If

    End Function

    Public Shared ReadOnly Property LastFmSession() As LastFm.Session
        Get
            Return _LastFmSession
        End Get
    End Property

    ''' <summary>
    ''' The getter always returns 0. The setter only acts on items still in MediaItemCache, which
    ''' means tracks fetched within the last hour.
    ''' </summary>
    Default Public Overrides Property RateTrackOrStreamOrStation(ByVal ID As String) As Integer
        Get
            Return 0
        End Get
        Set(ByVal RatingValue As Integer)
            Dim si As MusicServiceStreamItem = MediaItemCache.Lookup(ID)
            If (si IsNot Nothing) And (_LastFmSession IsNot Nothing) Then
                ' last.fm identifies the track by artist and title, so both must be present.
                If IsNullOrEmpty(si.Artists) Or IsNullOrEmpty(si.Title) Then
                    Globals.Log("Either the Artist or Title on track is not available for Ban/Love request")
                Else
                    Try

                        Dim Track As New Lastfm.Services.Track(si.Artists, si.Title, _LastFmSession)
                        If Track IsNot Nothing Then
                            ' Any positive rating loves the track; zero or a negative value bans
                            ' it.
                            If RatingValue > 0 Then
                                Track.Love()
                            Else
                                Track.Ban()
                            End If
                        End If
                    Catch ex As Exception
                        Globals.Log("Exception during Ban/Love request: " & ex.ToString)
                    End Try
                End If
            End If
        End Set
    End Property

    Public Shared ReadOnly Property MusicServiceID() As String
        Get
            Return LastFmLibraryID
        End Get
    End Property

    ''' <summary>
    ''' Shared function behind GetNextMediaItemDeleg. It turns a station ID into a stream item for
    ''' the station's first fetched track, or returns Nothing.
    ''' </summary>
    Private Shared Function GetNextLastFmMediaItem(ByVal LibraryID As String, ByVal ID As String) As MusicServiceStreamItem
        Dim mi As MusicServiceStreamItem = Nothing
        Dim StationName As String
        If ID.StartsWith(LastFmIdentifier) Then
            StationName = ID.Substring(LastFmIdentifier.Length)
        Else
            StationName = ID
        End If
        ' Built outside the Try, so an exception from the Station constructor reaches the caller
        ' instead of being logged.
        Dim Station As New Lastfm.Radio.Station(StationName, LastFmSession)
        Try
            Dim TrackList As Lastfm.Radio.Track() = Station.FetchTracks(True, True)
            ' Only the first returned track is used. An empty list leaves mi as Nothing.
            If TrackList.Length > 0 Then
                mi = New MusicServiceStreamItem(LastFmLibraryID)
                With mi
                    .Album = TrackList(0).AlbumTitle
                    .Artists = TrackList(0).Artist
                    .Artwork = TrackList(0).ImageLocation
                    .Duration = TrackList(0).Duration.TotalSeconds
                    .FileOrStreamURL = TrackList(0).StreamPath
                    .Genres = ""
                    ' The item gets the track's own prefixed ID, not the station's. So a later
                    ' lookup by the station ID misses the cache and fetches a fresh track.
                    .ID = LastFmIdentifier & TrackList(0).Identifier
                    .Title = TrackList(0).Title
                    .Type = MediaItemTypeEnum.MusicService
                    .ServiceType = ServiceType

                    ' Store Additonal Stream Info...
                    .StationName = StrConv(Station.Title, vbProperCase)
                End With
                ' Removing the entry first lets AddToCache store a fresh entry even if the same
                ' track ID is already cached. It then lives for 60 * 60 = 3600 seconds.
                MediaItemCache.RemoveFromCache(mi.ID)
                MediaItemCache.AddToCache(mi.ID, mi, 60 * 60) ' Want to store this stream for 1 hour...
            End If
        Catch ex As Exception
            Globals.Log("Failed to fetch last.fm tracks: " & ex.ToString)
        End Try
        If mi Is Nothing Then
            Globals.Log("Mitem is nothing")
        End If
        Return mi
    End Function

    ''' <summary>
    ''' Instance adapter for MediaItemDeleg. LibraryID is ignored because this service has only one
    ''' library.
    ''' </summary>
    Private Function GetLastFmMediaItem(ByVal LibraryID As String, ByVal ID As String, ByVal ForceRefresh As Boolean) As MusicServiceStreamItem
        Return Me.GetMediaItem(ID, ForceRefresh)
    End Function

    ''' <summary>
    ''' Next is always allowed and previous never is, since a station can only be advanced by
    ''' fetching another track.
    ''' </summary>
    Public Overrides Function IsNextOrPrevTrackEnabled(ByVal ID As String, ByVal NextTrack As Boolean) As Boolean
        Return NextTrack
    End Function

    ''' <summary>
    ''' Casts to MusicServiceStreamItem, so any other MediaItemBase type throws
    ''' InvalidCastException. The result is always a two-line display of station and description.
    ''' </summary>
    Public Overrides Function GetBrowseContent(ByVal MediaItem As MediaItemBase) As String
        If MediaItem IsNot Nothing Then
            Dim Stream As MusicServiceStreamItem = CType(MediaItem, MusicServiceStreamItem)

            Dim DisplayElem As XElement = New XElement("display")

            ' <display lines="2">
            '   <line>
            '       <station>..</station>
            '   </line>
            '   <line>
            '       <description>..</description>
            '   </line>
            ' </display>

            DisplayElem.Add(New XElement("line", New XElement("station", Stream.StationName)))
            DisplayElem.Add(New XElement("line", New XElement("description", Stream.Description)))
            DisplayElem.Add(New XAttribute("lines", 2))

            Return DisplayElem.ToString
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Title, artists and album are added only when set, and the station line is always added.
    ''' Example: title and artist but no album gives lines="3".
    ''' </summary>
    Public Overrides Function GetNowPlayingContent(ByVal MediaItem As MediaItemBase) As String
        If MediaItem IsNot Nothing Then
            Dim Stream As MusicServiceStreamItem = CType(MediaItem, MusicServiceStreamItem)

            Dim DisplayElem As XElement = New XElement("display")

            Dim lines As Integer = 0

            If Stream.Title IsNot Nothing Then
                DisplayElem.Add(New XElement("line", New XElement("title", Stream.Title)))
                lines += 1
            End If

            If Stream.Artists IsNot Nothing Then
                DisplayElem.Add(New XElement("line", New XElement("artists", Stream.Artists)))
                lines += 1
            End If

            If Stream.Album IsNot Nothing Then
                DisplayElem.Add(New XElement("line", New XElement("album", Stream.Album)))
                lines += 1
            End If

            DisplayElem.Add(New XElement("line", New XElement("station", Stream.StationName)))
            lines += 1

            DisplayElem.Add(New XAttribute("lines", lines))

            Return DisplayElem.ToString
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' A cache hit returns the stored track. On a miss, the ID is treated as a station and its next
    ''' track is fetched, which may give Nothing.
    ''' </summary>
    Public Overrides Function GetMediaItem(ByVal ID As String, ByVal ForceRefresh As Boolean) As MusicServiceStreamItem
        Dim stream As MusicServiceStreamItem = MediaItemCache.Lookup(ID)
        If stream Is Nothing Then
            Return GetNextLastFmMediaItem(LastFmLibraryID, ID)
        Else
            Return stream
        End If
    End Function

    ''' <summary>
    ''' Gets information about the MediaCollection e.g. the list of Playlists, Artists, Genres etc...
    ''' i.e. Items that can be browsed, and return List of MediaCollections, rather than MediaItems.
    ''' </summary>
    ''' <param name="ID"> ID, or null to return Top level items...</param>
    ''' <param name="StartIndex">First Item to return (numbering starts at 0)</param>
    ''' <param name="MaxItems">Maximum number of items to return...</param>
    ''' <returns>The collection of stations for the given ID, or Nothing if no ID is given</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetMediaCollection(ByVal ID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As MusicServiceCollectionItem
        ' A Nothing ID returns Nothing. Any non-root ID returns an empty collection with
        ' TotalItemsAvailable 0.
        If (ID IsNot Nothing) Then
            Dim mc As New MusicServiceCollectionItem(LastFmLibraryID)

            Dim Items As New List(Of MediaItemBase)
            mc.CollectionFlags = MusicServiceCollectionFlagsEnum.None
            mc.Type = MediaItemTypeEnum.MusicService
            mc.ServiceType = ServiceType
            mc.ID = ID

            mc.MediaItems = New List(Of MediaItemBase)

            If ID = LastFmLibraryID Then
                mc.Title = ServiceType
                mc.Description = "Music Recommendation Service"

                For ItemIdx As Integer = 0 To RadioStationNames.Length - 1
                    Dim siRadio As New MusicServiceStreamItem(LastFmLibraryID)
                    With siRadio
                        ' Builds the three personal stations from the parallel arrays and the
                        ' configured Username.
                        .ID = LastFmIdentifier & String.Format(TopMenuItemURLs(ItemIdx), CType(Me.Config, LastFmConfig).Username)
                        .StationName = RadioStationNames(ItemIdx)
                        .Description = RadioStationDescriptions(ItemIdx)
                        .GroupName = "My Stations"
                    End With
                    Items.Add(siRadio)
                Next

                ' Recent stations are fetched only when MaxRecentStations is positive. Any failure
                ' here is silently dropped, so the menu still lists the personal and tag stations.
                Try
                    If CType(Me.Config, LastFmConfig).MaxRecentStations > 0 Then
                        Dim RecentUser As New Lastfm.Services.User(CType(Me.Config, LastFmConfig).Username, _LastFmSession)
                        Dim RecentStations As List(Of Lastfm.Radio.Station) = RecentUser.GetRecentStations(CType(Me.Config, LastFmConfig).MaxRecentStations)

                        For Each stn As Lastfm.Radio.Station In RecentStations
                            Dim siRadio As New MusicServiceStreamItem(LastFmLibraryID)
                            With siRadio
                                .ID = LastFmIdentifier & stn.URI.StationURL
                                .StationName = stn.Title
                                .GroupName = "My Recent Stations"
                            End With
                            Items.Add(siRadio)
                        Next
                    End If
                Catch ex As Exception

                End Try


                For ItemIdx As Integer = 0 To TagNames.Length - 1
                    Dim siRadio As New MusicServiceStreamItem(LastFmLibraryID)
                    With siRadio
                        ' Uses the same "[LFID]" prefix as LastFmIdentifier, written out as a
                        ' literal.
                        .ID = "[LFID]" & "lastfm://globaltags/" & TagNames(ItemIdx)
                        .StationName = TagNames(ItemIdx)
                        .GroupName = "Stations By Tag"
                    End With
                    Items.Add(siRadio)
                Next



            End If

            ' The total counts every built item before paging. Example: 3 personal, 2 recent and
            ' 26 tag stations give 31; StartIndex 5 with MaxItems 10 returns items 5 to 14.
            mc.TotalItemsAvailable = Items.Count

            For ItemIdx As Integer = 0 To Items.Count - 1
                If ItemIdx >= StartIndex And mc.MediaItems.Count < MaxItems Then
                    mc.MediaItems.Add(Items(ItemIdx))
                End If
            Next
            Return mc
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Always returns a collection. A Nothing SearchText leaves it empty, with TotalItemsAvailable
    ''' never set here.
    ''' </summary>
    Public Overrides Function SearchMediaCollection(ByVal ID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As MusicServiceCollectionItem
        Dim mc As New MusicServiceCollectionItem(LastFmLibraryID)
        Dim Items As New List(Of MediaItemBase)
        With mc
            .CollectionFlags = MusicServiceCollectionFlagsEnum.None
            .Type = MediaItemTypeEnum.MusicService
            .Title = "Search Results"
            .ID = ID
            .MediaItems = New List(Of MediaItemBase)
        End With


        If SearchText IsNot Nothing Then
            ' The page size is at least 10. A configured value of 5 gives 10 per search, so up to
            ' 20 results come from the two searches combined.
            Dim MaxSearchResults As Integer = Math.Max(CType(Me.Config, LastFmConfig).MaxSearchResults, 10)
            ' If either search throws, the items gathered before it are still returned.
            Try
                Dim SearchResults As Artist()
                Dim Artists As New ArtistSearch(SearchText, _LastFmSession)
                Artists.SpecifyItemsPerPage(MaxSearchResults)
                SearchResults = Artists.GetPage(1)
                For Each Artist As Lastfm.Services.Artist In SearchResults
                    Dim siRadio As New MusicServiceStreamItem(LastFmLibraryID)
                    With siRadio
                        .StationName = Artist.Name
                        ' An artist result becomes that artist's similar-artists station.
                        .ID = LastFmIdentifier & String.Format("lastfm://artist/{0}/similarartists", Artist.Name)
                        .GroupName = "last.fm Artists"
                    End With
                    Items.Add(siRadio)
                Next

                Dim Tag As Lastfm.Services.Tag()
                Dim Tags As New Lastfm.Services.TagSearch(SearchText, _LastFmSession)
                Tags.SpecifyItemsPerPage(MaxSearchResults)
                Tag = Tags.GetPage(1)
                For Each Item As Lastfm.Services.Tag In Tag
                    Dim siRadio As New MusicServiceStreamItem(LastFmLibraryID)
                    With siRadio
                        .StationName = Item.Name
                        .ID = LastFmIdentifier & String.Format("lastfm://globaltags/{0}", Item.Name)
                        .GroupName = "last.fm Tags"
                    End With
                    Items.Add(siRadio)
                Next

            Catch ex As Exception
                Globals.Log("Failed to search last.fm: " & ex.ToString)
            End Try

            mc.TotalItemsAvailable = Items.Count
            For ItemIdx As Integer = 0 To Items.Count - 1
                If ItemIdx >= StartIndex And mc.MediaItems.Count < MaxItems Then
                    mc.MediaItems.Add(Items(ItemIdx))
                End If
            Next
        End If
        Return mc
    End Function


    ''' <summary>
    ''' Always returns a single by-item selection for this library, with the ID copied into both
    ''' ItemID and StationID.
    ''' </summary>
    Public Overrides Function PlayMediaCollectionOrItem(ByVal ID As String, ByVal Filter As String) As List(Of Remote.MediaLibrarySelection)
        Dim PlayList As New List(Of MediaLibrarySelection)
        Dim MediaSel As MediaLibrarySelection

        MediaSel = New MediaLibrarySelection(MediaItemTypeEnum.MusicService)
        With MediaSel
            .MediaLibraryID = LastFmLibraryID
            .SelectionType = MediaLibrarySelectionEnum.ByItem
            .ItemID = ID

            ' When playing an LFM Station from a MSC, the Item ID will be a valid Station URL...
            ' But when selecting from DJ Playlist, the ID will be DJPL.. and the ItemID is the StationURL
            .StationID = .ItemID

        End With
        PlayList.Add(MediaSel)
        Return PlayList
    End Function

    ''' <summary>
    ''' Checks if this Music Service Item ID is a Item or Collection. 
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function IsMusicServiceItemID(ByVal ID As String) As Boolean
        ' True for the root library ID or any ID starting with "[LFID]". Because Or is not
        ' short-circuiting, StartsWith runs even when the first test already matched.
        If ID = LastFmLibraryID Or ID.StartsWith(LastFmIdentifier) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
