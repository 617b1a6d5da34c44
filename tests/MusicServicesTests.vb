Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Devices.WMPInterface
Imports Remote
Imports Remote.MusicServices
Imports Xunit

''' <summary>
''' Starts a music services test AppDomain whose config file points the services' base URLs at
''' the music web services stand-in, which runs inside that domain on a free port (its log is
''' that domain's console).
''' </summary>
Friend Module MusicServicesDomain
    Public Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    ''' <summary>
    ''' The artwork cache files can be open in one domain at a time: this domain's cache is closed
    ''' while the test domain runs (Unload opens it again).
    ''' </summary>
    Public Function Create(Of T As MarshalByRefObject)(ByVal folder As String, ByVal port As Integer) As AppDomain
        AlbumArtworkCache.Close()
        Dim base As String = "http://127.0.0.1:" & port & "/"
        Dim config As String = Path.Combine(folder, "services.config")
        Call <configuration><appSettings>
                 <add key="LastfmBaseURL" value=<%= base & "2.0/" %>/>
                 <add key="MP3tunesBaseURL" value=<%= base %>/>
                 <add key="SHOUTcastBaseURL" value=<%= base %>/>
                 <add key="SHOUTcastTuneBaseURL" value=<%= base %>/>
                 <add key="RadioTimeBaseURL" value=<%= base %>/>
                 <add key="RadioTimeSecureBaseURL" value=<%= base %>/>
                 <add key="RadioStationsURL" value=<%= base & "other/radio/radiostations.xml" %>/>
                 <add key="WMPMediaFolder" value=<%= Path.Combine(folder, "WMPMedia") %>/>
                 <add key="ApplicationDataPath" value=<%= folder %>/>
                 <add key="MusicServicesTimeoutInSecs" value="5"/>
             </appSettings></configuration>.Save(config)
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config}
        Return AppDomain.CreateDomain(GetType(T).Name & port, Nothing, setup)
    End Function

    Public Sub Unload(ByVal domain As AppDomain)
        AppDomain.Unload(domain)
        Dim reopened As New AlbumArtworkCache
    End Sub

    Public Function Make(Of T As MarshalByRefObject)(ByVal domain As AppDomain) As T
        Return CType(domain.CreateInstanceAndUnwrap(GetType(T).Assembly.FullName, GetType(T).FullName), T)
    End Function
End Module

''' <summary>
''' The music services test domains open the artwork cache files of the media libraries, which
''' only one domain at a time can hold, so they run on their own.
''' </summary>
<CollectionDefinition("Music services", DisableParallelization:=True)>
Public Class MusicServicesCollection
End Class

''' <summary>
''' MSManager with every service, as the service program runs it: the configuration file, the
''' radio services against the stand-in, the local libraries and the MP3tunes locker.
''' </summary>
<Collection("Music services")>
Public Class MusicServicesTests
    Implements IClassFixture(Of MusicServicesFixture)

    Private ReadOnly _Services As ServicesInDomain

    Public Sub New(ByVal Fixture As MusicServicesFixture)
        _Services = Fixture.Services
    End Sub

    <Fact>
    Public Sub TheManagerLoadsTheConfigurationStartsTheEnabledServicesAndSavesItBack()
        ' iTunes and iPod add no entry here; iPod is off in the file
        Assert.Equal({"Windows Music", "last.fm", "MP3tunes", "SHOUTcast", "RadioTime", "My Stations"}, _Services.Libraries())
        Assert.Equal("Shout", _Services.ConfigName(MusicServiceTypeEnum.SHOUTcast))

        Dim saved As XElement = XElement.Parse(_Services.SaveConfig())
        Assert.Equal(8, saved.Elements("MusicService").Count)
        Dim shout As XElement = saved.Elements("MusicService").Single(Function(e) e.@Type = "SHOUTcast")
        Assert.Equal({"Shout", "40"}, {shout.<Name>.Value, shout.<MinListenerCount>.Value})
        Assert.Equal("false", saved.Elements("MusicService").Single(Function(e) e.@Type = "iPod").<Enabled>.Value)
        Assert.Equal("-0.12", saved.Elements("MusicService").Single(Function(e) e.@Type = "RadioTime").<Longitude>.Value)
    End Sub

    <Fact>
    Public Sub TheRadioServicesBrowseSearchAndPlayAStream()
        Dim base As String = _Services.BaseURL
        ' SHOUTcast: top entries and primary genres; Rock's stations keep those with 40 listeners or more
        Assert.Equal({"Favorites", "Top Stations", "Random Stations", "Rock", "Jazz"}, _Services.Browse(MSShoutcast.MusicServiceID))
        Dim rock As String = _Services.ChildID(MSShoutcast.MusicServiceID, "Rock")
        Assert.Equal({"Classic Rock", "Punk", "Classic Rock Forever", "Rock And Pop Hits"}, _Services.Browse(rock))
        Assert.Equal({"Late Night Jazz"}, _Services.Search(MSShoutcast.MusicServiceID, "jazz"))
        Assert.Equal("Late Night Jazz|" & base & "sbin/tunein-station.pls?k=YOUR_SHOUTCAST_DEV_ID&id=5003|Solo - Midnight", _Services.Play("[SCID]:Late Night Jazz"))
        ' a full page of 50 "Ambient Static NN" stations, and More Stations, hold no station "Static"
        Assert.Null(_Services.Play("[SCID]:Static"))

        ' RadioTime: the guide's links, a category, a search and the described station
        Assert.Equal({"Music", "Talk"}, _Services.Browse(MSRadioTime.MusicServiceID).Take(2).ToArray())
        Assert.Equal({"Rock", "Jazz"}, _Services.Browse(_Services.ChildID(MSRadioTime.MusicServiceID, "Music")))
        Assert.Equal({"Rock 101"}, _Services.Search(MSRadioTime.MusicServiceID, "rock"))
        Assert.Equal("Rock 101|" & base & "Tune.ashx?partnerId=YOUR_PARTNER_ID&id=s20001|Morning", _Services.Play("[RTID]s20001"))

        ' Last.fm radio: the user's and the tag stations; playing one fetches its next track
        Assert.Equal({"My Library", "Recommended By last.fm", "Neighbours Music", "Rock Tag Radio"}, _Services.Browse(MSLastFm.MusicServiceID).Take(4).ToArray())
        Assert.Equal({"The Band", "The Bandits"}, _Services.Search(MSLastFm.MusicServiceID, "band"))
        Dim track As String = _Services.Play("[LFID]lastfm://globaltags/jazz")
        Assert.Equal("Jazz Tag Radio|" & base & "stream/lastfm/1004.mp3|Midnight", track)

        ' My Stations: the internet stations of the radio database downloaded at start
        Assert.Equal({"Favorites", "By Genre", "All Stations"}, _Services.Browse(MSiNetCustom.MusicServiceID))
        Dim all As String = _Services.ChildID(MSiNetCustom.MusicServiceID, "All Stations")
        Assert.Contains("Jazz Online", _Services.Browse(all))
        Assert.Equal("Jazz Online|20003|", _Services.Play(_Services.ChildID(all, "Jazz Online")))
        ' rating a listed station makes it a favourite, and 0 takes that back
        Assert.NotEqual(0, _Services.Rate(_Services.ChildID(all, "Jazz Online"), 1))
        Assert.Contains("Jazz Online", _Services.Browse(_Services.ChildID(MSiNetCustom.MusicServiceID, "Favorites")))
        Assert.Equal(0, _Services.Rate(_Services.ChildID(all, "Jazz Online"), 0))
    End Sub

    <Fact>
    Public Sub TheWindowsMediaAndSyncFolderServicesBrowseTheirLibraries()
        Assert.Equal({"Blue Sky"}, _Services.Albums(MediaLibrary.WindowsLibraryID))
        Assert.Equal({"First", "Second"}, _Services.Albums(MediaLibrary.iTunesLibraryID))
        ' the sync folder is published as a network share
        Assert.True(_Services.SyncFolderShared())
    End Sub

    <Fact>
    Public Sub ArtistImagesUseTheLastfmKeyOfTheLoadedConfiguration()
        Assert.True(_Services.LoadArtistImages("The Band"))
    End Sub

    <Fact>
    Public Sub MP3tunesListsAndSearchesTheLockerAndCredentialsAreVerified()
        Dim root As String = MSMP3Tunes.MusicServiceID
        Assert.Equal({"Albums", "Artists", "Playlists"}, _Services.Browse(root))
        Assert.Equal({"Blue Sky", "Night"}, _Services.Browse("[MPID]album/0"))
        Assert.Equal({"Solo", "The Band"}, _Services.Browse("[MPID]artist/0"))
        Assert.Equal({"Morning", "Noon"}, _Services.Browse(_Services.ChildID("[MPID]album/0", "Blue Sky")))
        Assert.Equal({"Night", "Midnight"}, _Services.Search(root, "night"))
        ' playing the album list queues each album's own tracks once
        Assert.Equal(3, _Services.Queued("[MPID]album/0"))

        Assert.True(_Services.Verify(MusicServiceTypeEnum.MP3tunes, "locker", "secret"))
        Assert.False(_Services.Verify(MusicServiceTypeEnum.MP3tunes, "locker", "wrong"))
        Assert.True(_Services.Verify(MusicServiceTypeEnum.RadioTime, "radiofan", "tuner"))
        Assert.False(_Services.Verify(MusicServiceTypeEnum.RadioTime, "radiofan", "wrong"))
        Assert.False(_Services.Verify(MusicServiceTypeEnum.LastFm, "listener", "wrong"))
        Assert.True(_Services.Verify(MusicServiceTypeEnum.LastFm, "listener", "listen"))
    End Sub

    <Fact>
    Public Sub AZonesPlayerListsSearchesAndPlaysTheInternetMusicServices()
        Assert.Equal({"iTunes Music", "Windows Music", "last.fm", "MP3tunes", "My Stations", "RadioTime", "SHOUTcast", "LanraLor Playlists"}, _Services.ZoneBrowse(Nothing))
        Assert.Contains("Late Night Jazz", _Services.ZoneSearch("jazz"))
        Dim jazz As String = _Services.ZoneChildID(_Services.ZoneChildID(Nothing, "SHOUTcast"), "Jazz")
        Assert.Equal("Playing|Solo - Midnight", _Services.ZonePlay(_Services.ZoneChildID(jazz, "Late Night Jazz")))
    End Sub

    <Fact>
    Public Sub ALastFmSubscriberHasThePaidLevelAndOthersTheFreeOne()
        Assert.Equal(2, _Services.SubscriptionLevel(MusicServiceTypeEnum.LastFm, "listener", "listen"))
        Assert.Equal(1, _Services.SubscriptionLevel(MusicServiceTypeEnum.LastFm, "guest", "guest"))
    End Sub
End Class

''' <summary>
''' SHOUTcast on its own, in a domain whose base URLs name a closed port, so its directory is
''' unreachable.
''' </summary>
<Collection("Music services")>
Public Class MusicServicesOfflineTests
    <Fact>
    Public Sub ASHOUTcastServiceWhoseDirectoryIsUnreachable()
        Dim folder As String = NewFolder("MusicServicesOfflineTests")
        Call <MusicServices><MusicService Type="SHOUTcast"><Enabled>true</Enabled></MusicService></MusicServices>.Save(Path.Combine(folder, "ServicesConfig.xml"))
        Dim domain As AppDomain = Create(Of ServicesInDomain)(folder, FreePort())
        Dim services As ServicesInDomain = Make(Of ServicesInDomain)(domain)
        services.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MusicWebServices.xml"), FreePort(), Path.Combine(folder, "ServicesConfig.xml"))
        Try
            Assert.Equal({"Favorites", "Top Stations", "Random Stations"}, services.Browse(MSShoutcast.MusicServiceID))
            Assert.Empty(services.Browse(services.ChildID(MSShoutcast.MusicServiceID, "Top Stations")))
            ' settings migrated from an old configuration that did not sort by popularity sort by name
            Assert.Equal(SHOUTcastSortByEnum.Name, services.MigratedSHOUTcastSortBy(False))
        Finally
            services.Close()
            Unload(domain)
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class

Public Class MusicServicesFixture
    Implements IDisposable

    Private ReadOnly _Folder As String = NewFolder("MusicServicesTests")
    Private ReadOnly _Domain As AppDomain
    Public ReadOnly Services As ServicesInDomain

    Public Sub New()
        Dim sync As String = Path.Combine(_Folder, "Sync")
        Directory.CreateDirectory(Path.Combine(sync, "Library"))
        File.WriteAllText(Path.Combine(sync, "Library", "Home.xml"),
            "<Library ID=""lib-1"" Name=""Home"" Type=""iTunes"" Version=""1""><Songs>" &
            "<Song ID=""1"" Title=""Love Song"" Album=""First"" AlbumID=""alb-1"" Artists=""The Band"" Genres=""Rock"" Location=""C:\Music\1.mp3"" />" &
            "<Song ID=""2"" Title=""Lovely Day"" Album=""Second"" AlbumID=""alb-2"" Artists=""Solo"" Genres=""Soul"" Location=""C:\Music\2.mp3"" />" &
            "</Songs></Library>")
        MakeWav(Path.Combine(_Folder, "WMPMedia", "1.wav"), "Morning", "Blue Sky", "The Band", "Rock", 1)
        Call <MusicServices>
                 <MusicService Type="WindowsMedia"><Enabled>true</Enabled></MusicService>
                 <MusicService Type="iTunes"><Enabled>true</Enabled><SyncFolder><%= sync %></SyncFolder></MusicService>
                 <MusicService Type="iPod"><Enabled>false</Enabled></MusicService>
                 <MusicService Type="LastFm"><Enabled>true</Enabled><Username>listener</Username><Password>listen</Password>
                     <APIKey>standinkey</APIKey><APISecret>standinsecret</APISecret></MusicService>
                 <MusicService Type="MP3tunes"><Enabled>true</Enabled><Username>locker</Username><Password>secret</Password></MusicService>
                 <MusicService Type="SHOUTcast"><Enabled>true</Enabled><Name>Shout</Name><MinListenerCount>40</MinListenerCount></MusicService>
                 <MusicService Type="RadioTime"><Enabled>true</Enabled><Longitude>-0.12</Longitude></MusicService>
                 <MusicService Type="iNetCustom"><Enabled>true</Enabled></MusicService>
             </MusicServices>.Save(Path.Combine(_Folder, "ServicesConfig.xml"))
        Dim port As Integer = FreePort()
        _Domain = Create(Of ServicesInDomain)(_Folder, port)
        Services = Make(Of ServicesInDomain)(_Domain)
        Services.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MusicWebServices.xml"), port, Path.Combine(_Folder, "ServicesConfig.xml"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Services.Close()
        Unload(_Domain)
        Directory.Delete(_Folder, True)
    End Sub
End Class

''' <summary>Runs the music services, with the Demo matrix and the system service, inside the test's own AppDomain.</summary>
Public Class ServicesInDomain
    Inherits MarshalByRefObject

    Private _Server As MusicWebServices.StandInServer
    Private _Manager As MSManager
    Private _Svc As BelnoVio.SystemSvc
    Private _ConfigFile As String

    Public Sub Start(ByVal DataFile As String, ByVal Port As Integer, ByVal ConfigFile As String)
        Console.SetOut(TextWriter.Null)
        _Server = New MusicWebServices.StandInServer(DataFile, Port)
        _Server.Start()
        ' the manager reads and writes ServicesConfig.xml in the all-users data folder
        _ConfigFile = FileIO.SpecialDirectories.AllUsersApplicationData & "\ServicesConfig.xml"
        File.Copy(ConfigFile, _ConfigFile, True)
        ' as the service program starts: the matrix (the Demo), the system service, the music services
        Dim demo As New Global.Devices.AVMatrixSwitch.LanraLorDemo(Global.Devices.BaseObjects.BaseGlobals.RootObj)
        demo.Init()
        Global.Devices.AVMatrixSwitch.CurrentMatrix.Matrix = demo
        _Svc = New BelnoVio.SystemSvc
        _Manager = New MSManager
        _Manager.LoadMusicServicesConfig()
        LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized = True
        ' zone 1 listens to the Demo matrix's first player
        _Svc.SetZonePower(1, True)
        _Svc.SetZoneSource(1, 0)
    End Sub

    Public Sub Close()
        _Svc.Close()
        MSManager.Close()
        MediaLibrary.Close()
        _Server.Stop()
        File.Delete(_ConfigFile)
    End Sub

    Public Function BaseURL() As String
        Return _Server.BaseURL
    End Function

    Public Function Libraries() As String()
        Return _Manager.GetMusicServicesLibraries().Select(Function(l) l.LibraryName).ToArray()
    End Function

    Public Function ConfigName(ByVal Type As MusicServiceTypeEnum) As String
        Return MSManager.GetMusicServiceByType(Type).Config.Name
    End Function

    Public Function SaveConfig() As String
        MSManager.SaveMusicServicesConfig()
        Return File.ReadAllText(_ConfigFile)
    End Function

    Private Shared Function Name(ByVal Item As MediaItemBase) As String
        If TypeOf Item Is MusicServiceStreamItem AndAlso DirectCast(Item, MusicServiceStreamItem).StationName IsNot Nothing Then
            Return DirectCast(Item, MusicServiceStreamItem).StationName
        End If
        Return Item.Title
    End Function

    Public Function Browse(ByVal ID As String) As String()
        Return MSManager.GetMediaCollection(ID, 0, 100, Nothing).MediaItems.Select(AddressOf Name).ToArray()
    End Function

    Public Function ChildID(ByVal ID As String, ByVal Child As String) As String
        Return CStr(MSManager.GetMediaCollection(ID, 0, 100, Nothing).MediaItems.First(Function(i) Name(i) = Child).ID)
    End Function

    Public Function Search(ByVal ID As String, ByVal Text As String) As String()
        Return MSManager.SearchMediaCollection(ID, 0, 100, Text).MediaItems.Select(AddressOf Name).ToArray()
    End Function

    ''' <summary>The stream item the player gets for the selection of ID: name|URL|title, or Nothing when there is none.</summary>
    Public Function Play(ByVal ID As String) As String
        Dim selection As MediaLibrarySelection = MSManager.PlayMediaCollectionOrItem(ID, Nothing).Single()
        Dim item As MusicServiceStreamItem = CType(MSManager.GetMusicServiceMediaItem(selection.StationID, False), MusicServiceStreamItem)
        If item Is Nothing Then Return Nothing
        Return item.StationName & "|" & item.FileOrStreamURL & "|" & item.Title
    End Function

    ''' <summary>The SHOUTcast sorting taken from settings migrated from an old configuration.</summary>
    Public Function MigratedSHOUTcastSortBy(ByVal SortByPopularity As Boolean) As SHOUTcastSortByEnum
        ApplicationGlobals.Globals.glbMigratedConfigSettings = New ApplicationGlobals.MigratedConfigSettings With {.SHOUTcastSortByPopularity = SortByPopularity}
        _Manager.ProcessMigratedConfigSettings()
        Return CType(MSManager.GetMusicServiceByType(MusicServiceTypeEnum.SHOUTcast).Config, SHOUTcastConfig).SortBy
    End Function

    ''' <summary>Rates the item ID of My Stations and reads its rating back.</summary>
    Public Function Rate(ByVal ID As String, ByVal Rating As Integer) As Integer
        MSManager.GetMusicServiceByType(MusicServiceTypeEnum.iNetCustom).RateTrackOrStreamOrStation(ID) = Rating
        Return MSManager.GetMusicServiceByType(MusicServiceTypeEnum.iNetCustom).RateTrackOrStreamOrStation(ID)
    End Function

    Public Function Queued(ByVal ID As String) As Integer
        Return MSManager.PlayMediaCollectionOrItem(ID, Nothing).Count
    End Function

    Public Function Albums(ByVal LibraryID As String) As String()
        Return MediaLibrary.GetMediaLibraryByID(LibraryID).GetMediaLibraryObjects(MediaViews.ByAlbum, Nothing, Nothing, Nothing, Nothing) _
            .Cast(Of Object).Select(Function(o) If(TypeOf o Is AlbumInfo, DirectCast(o, AlbumInfo).Name, CStr(o))).ToArray()
    End Function

    Public Function SyncFolderShared() As Boolean
        Dim sync As String = CType(MSManager.GetMusicServiceByType(MusicServiceTypeEnum.iTunes).Config, iTunesConfig).SyncFolder
        Return Global.Devices.NetShare.ShareExist(Nothing, "CynenixMusic") = sync
    End Function

    Public Function LoadArtistImages(ByVal Artist As String) As Boolean
        Return LanraLor.MusicServices.MusicInfo.MusicInfo.GetArtistImages(Artist)
    End Function

    ''' <summary>Zone 1's music list (ID Nothing) or a collection of it.</summary>
    Private Function Zone(ByVal ID As String) As BelnoVio.MediaItem2
        Return If(ID Is Nothing, _Svc.GetMusicServicesForZone2(1), _Svc.GetMediaCollection2(ID, 0, 50, Nothing))
    End Function

    Public Function ZoneBrowse(ByVal ID As String) As String()
        Return Zone(ID).MediaItems.Select(Function(i) i.Name).ToArray()
    End Function

    Public Function ZoneChildID(ByVal ID As String, ByVal Child As String) As String
        Return Zone(ID).MediaItems.First(Function(i) i.Name = Child).ID
    End Function

    Public Function ZoneSearch(ByVal Text As String) As String()
        Return _Svc.SearchMediaCollectionByZone(1, False, 0, 50, Text).MediaItems.Select(Function(i) i.Name).ToArray()
    End Function

    ''' <summary>Plays ID in zone 1 in place of its queue: the player's status|the queue's items.</summary>
    Public Function ZonePlay(ByVal ID As String) As String
        _Svc.PlayMediaCollectionOrItem2(1, ID, Nothing, AddToQueueEnum.ReplaceAndPlayNow)
        Dim deadline As Date = Now.AddSeconds(10)
        While _Svc.GetCurrentSong2(1).Status <> BelnoVio.NowPlayingStatusEnum.Playing AndAlso Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Dim status As String = CType(_Svc.GetCurrentSong2(1).Status, BelnoVio.NowPlayingStatusEnum).ToString()
        _Svc.StopSong(1)
        Return status & "|" & String.Join(",", _Svc.GetCurrentQueue2(1, 0, 10).MediaItems.Select(Function(i) i.Name))
    End Function

    Public Function SubscriptionLevel(ByVal Type As MusicServiceTypeEnum, ByVal User As String, ByVal Password As String) As Integer
        Return MSManager.GetMusicServiceSubscriptionLevel(Type, User, Password)
    End Function

    Public Function Verify(ByVal Type As MusicServiceTypeEnum, ByVal User As String, ByVal Password As String) As Boolean
        Return MSManager.VerifyMusicServiceCredentials(Type, User, Password, "standinkey", "standinsecret")
    End Function
End Class
