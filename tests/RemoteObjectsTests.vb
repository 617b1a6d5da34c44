Imports System.IO
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Http
Imports LanraLor.RemoteObjects
Imports Remote
Imports Xunit

''' <summary>
''' The service's .NET Remoting objects, published as the service publishes them (one singleton per
''' URI on an HttpChannel, here bound to 127.0.0.1 on a free port) inside a server AppDomain whose
''' config points the data and media folders at a temp folder. Clients come from
''' Activator.GetObject over HTTP (SOAP), as in SetupHW and the web UI. The matrix is the LanraLor
''' Demo, created through RemoteSettings as SetupHW creates it.
''' </summary>
Public Class RemoteObjectsServer
    Implements IDisposable

    ' Talk and the DAB station have no setting, so no station of theirs is listed
    Private Const StationsXml As String =
        "<RadioStations><Internet>" &
        "<Station ID=""net-1"" Description=""Jazz One"" Category=""Jazz"" Setting=""1001"" RadioType=""256"" />" &
        "<Station ID=""net-2"" Description=""Rock One"" Category=""Rock"" Setting=""1002"" RadioType=""256"" />" &
        "<Station ID=""net-3"" Description=""Jazz Two"" Category=""Jazz"" Setting=""1003"" RadioType=""256"" />" &
        "<Station ID=""net-4"" Description=""Talk One"" Category=""Talk"" Setting="""" RadioType=""256"" />" &
        "<Station ID=""dab-1"" Description=""Pop One"" Category=""Pop"" Setting="""" RadioType=""32"" />" &
        "</Internet></RadioStations>"

    ''' <summary>
    ''' Folder holds the media, the config and the radio stations for the server domain. Port is the
    ''' HTTP port the server domain's Remoting channel listens on.
    ''' </summary>
    Public ReadOnly Folder As String
    Public ReadOnly Port As Integer
    Public ReadOnly Host As RemoteObjectsHost
    Private ReadOnly _Domain As AppDomain

    Public Sub New()
        Folder = MediaTestFiles.NewFolder("remoteobjects")
        Dim media As String = Path.Combine(Folder, "Media")
        ' A 4×4 PNG used as front-cover art for the two "Open Air" songs. b1 is written without
        ' art.
        Dim cover As Byte() = MediaTestFiles.PngBytes(4, 4)
        ' Three tagged songs: two on album "Open Air" by "The Clouds" and one on "Late Hours" by
        ' "Motor Club". The library tests below rely on these titles.
        Wav(Path.Combine(media, "a1.wav"), "Blue Sky", "Open Air", "The Clouds", cover)
        Wav(Path.Combine(media, "a2.wav"), "Grey Rain", "Open Air", "The Clouds", cover)
        Wav(Path.Combine(media, "b1.wav"), "Night Drive", "Late Hours", "Motor Club", Nothing)
        ' Two playlists of relative file names: Alpha has one song, and Mango has all three in the
        ' order a1, a2, b1.
        File.WriteAllLines(Path.Combine(media, "Alpha.m3u"), {"a1.wav"})
        File.WriteAllLines(Path.Combine(media, "Mango.m3u"), {"a1.wav", "a2.wav", "b1.wav"})
        Dim stations As String = Path.Combine(Folder, "RadioStations.xml")
        File.WriteAllText(stations, StationsXml)

        ' Binding to port 0 lets the OS pick a free port. The listener is stopped right away so
        ' the server domain's HttpChannel can bind that port.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()

        Dim config As String = Path.Combine(Folder, "server.config")
        File.WriteAllText(config,
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration>" &
            "<configSections><section name=""LanraLorDecoders"" type=""Devices.MediaPlayer.Configuration.DecoderSection, Devices"" /></configSections>" &
            "<LanraLorDecoders><add name=""WAV Files"" extension=""wav"" mediaPlayer=""BassPlayer"" /></LanraLorDecoders><appSettings>" &
            "<add key=""ApplicationDataPath"" value=""" & Folder & """ />" &
            "<add key=""WMPMediaFolder"" value=""" & media & """ />" &
            "<add key=""httpChannel"" value=""" & Port & """ />" &
            "</appSettings></configuration>")
        ' the artwork cache files can be open in one domain at a time (see MusicServicesTests)
        Devices.WMPInterface.AlbumArtworkCache.Close()
        ' The new domain loads assemblies from the test directory but reads its appSettings and
        ' decoder section from the config written above.
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config}
        _Domain = AppDomain.CreateDomain("RemoteObjectsServer", Nothing, setup)
        ' RemoteObjectsHost derives from MarshalByRefObject, so the call returns a proxy and Start
        ' runs inside the server domain.
        Host = CType(_Domain.CreateInstanceAndUnwrap(GetType(RemoteObjectsHost).Assembly.FullName, GetType(RemoteObjectsHost).FullName), RemoteObjectsHost)
        Host.Start(stations)

        ' SetupHW's first step: the controller settings create the matrix
        Client(Of iSettings)("RemoteSettingsObject.soap").Controller = New ControllerSettings With {.Type = ControllerTypeEnum.LanraLorDemo}
    End Sub

    ''' <summary>A 20 s silent PCM WAV file (2 kHz, 8 bit), tagged through TagLibSharp.</summary>
    Private Shared Sub Wav(ByVal file As String, ByVal title As String, ByVal album As String, ByVal artist As String, ByVal cover As Byte())
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        ' 40000 one-byte samples at 2000 samples/s give 20 seconds. The RIFF size is 36 + 40000 =
        ' 40036.
        Dim samples As Integer = 40000
        Using w As New BinaryWriter(IO.File.Create(file))
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + samples)
            w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : w.Write(16)
            ' PCM format 1, mono, 2000 Hz, byte rate 2000, block align 1, 8 bits per sample.
            w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(2000) : w.Write(2000) : w.Write(CShort(1)) : w.Write(CShort(8))
            w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(samples)
            w.Write(Enumerable.Repeat(CByte(128), samples).ToArray())
        End Using
        ' The tags are written after the audio, on an ID3v2 tag created if missing. Title, album,
        ' artist and optional front cover are the values the library reads back.
        Using f As TagLib.File = TagLib.File.Create(file)
            Dim tag As TagLib.Tag = f.GetTag(TagLib.TagTypes.Id3v2, True)
            tag.Title = title
            tag.Album = album
            tag.Performers = {artist}
            tag.AlbumArtists = {artist}
            If cover IsNot Nothing Then
                tag.Pictures = {New TagLib.Picture(New TagLib.ByteVector(cover)) With {.Type = TagLib.PictureType.FrontCover, .MimeType = "image/png"}}
            End If
            f.Save()
        End Using
    End Sub

    ''' <summary>A client of one published object, as SetupHW and the web UI get it.</summary>
    Public Function Client(Of T)(ByVal uri As String) As T
        Return ClientAt(Of T)("http://127.0.0.1:" & Port & "/" & uri)
    End Function

    ''' <summary>A Remoting client of the object at the URL, over the tests' one HTTP client channel.</summary>
    Public Shared Function ClientAt(Of T)(ByVal url As String) As T
        ' The lock makes checking for the named client channel and registering it one step.
        ' Without it, two callers could both find it missing, and the second registration under
        ' the same name would fail.
        SyncLock GetType(RemoteObjectsServer)
            If ChannelServices.GetChannel("RemoteObjectsTests client") Is Nothing Then
                ChannelServices.RegisterChannel(New HttpClientChannel(New Hashtable From {{"name", "RemoteObjectsTests client"}}, Nothing), False)
            End If
        End SyncLock
        ' Activator.GetObject only makes a proxy. The server is first contacted when a member of
        ' the proxy is called.
        Return CType(Activator.GetObject(GetType(T), url), T)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The media library is closed in the server domain before it is unloaded.
        Host.Close()
        AppDomain.Unload(_Domain)
        ' The artwork cache is created again in this domain only after the server domain has been
        ' unloaded. This pairs with the Close made before that domain was created.
        Dim reopened As New Devices.WMPInterface.AlbumArtworkCache
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

''' <summary>
''' Runs in the server AppDomain: the service's start as far as the Remoting objects need it (the
''' radio database, the music services, the application initialised), then 012 MainApp's
''' PublishObjects.
''' </summary>
Public Class RemoteObjectsHost
    Inherits MarshalByRefObject

    ''' <summary>
    ''' The order matters twice: index i pairs with uris(i) at registration, and index 5 must stay
    ''' the RemoteRadioPlayer that NextCategoryStation casts.
    ''' </summary>
    Private ReadOnly Published As New List(Of MarshalByRefObject)

    Public Sub Start(ByVal stationsFile As String)
        ' The station file is loaded into a database that is stored in the global the radio
        ' objects read. This must happen before any object is published.
        Dim db As New RadioLibrary.Radio.RadioDataBase
        db.Load(stationsFile, True)
        ApplicationGlobals.Globals.glbRadioDB = db
        Dim services As New Remote.MusicServices.MSManager
        services.LoadMusicServicesConfig()
        LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized = True

        Published.Add(New RemoteServer)
        Published.Add(New RemoteSettings)
        Published.Add(New RemoteMediaLibrary)
        Published.Add(New RemoteMusicQueue)
        Published.Add(New RemoteMusicPlayer)
        Published.Add(New RemoteRadioPlayer)
        Published.Add(New RemoteTuner)
        ' The port comes from the httpChannel key that RemoteObjectsServer wrote into this
        ' domain's config. bindTo keeps the channel on the loopback address.
        Dim props As New Hashtable From {{"name", "RemoteObjects"}, {"port", CInt(Configuration.ConfigurationManager.AppSettings("httpChannel"))}, {"bindTo", "127.0.0.1"}}
        ChannelServices.RegisterChannel(New HttpChannel(props, Nothing, Nothing), False)
        Dim uris As String() = {"RemoteMatrixObject.soap", "RemoteSettingsObject.soap", "RemoteMediaLibraryObject.soap", "RemoteMusicQueueObject.soap",
                                "RemoteMusicPlayerObject.soap", "RemoteRadioPlayerObject.soap", "RemoteTunerObject.soap"}
        For i As Integer = 0 To uris.Length - 1
            ' Only each object's type is registered as a Singleton. Remoting creates the instance
            ' that serves clients itself, so the objects in Published are separate from the ones
            ' clients reach.
            RemotingConfiguration.RegisterWellKnownServiceType(Published(i).GetType, uris(i), WellKnownObjectMode.Singleton)
        Next
    End Sub

    ''' <summary>
    ''' RemoteRadioPlayer.SelectNextPrevCategory, called in the server: Mono's SOAP formatter cannot
    ''' read back the Date field of the RadioLibraryItem it returns.
    ''' </summary>
    Public Function NextCategoryStation(ByVal type As MediaItemTypeEnum, ByVal category As String, ByVal [next] As Boolean) As String
        ' This calls the local RemoteRadioPlayer in this domain directly, so the result crosses
        ' back to the test domain only as a string ID, or Nothing when no station is found.
        Dim item As RadioLibraryItem = CType(Published(5), RemoteRadioPlayer).SelectNextPrevCategory(type, category, [next])
        Return If(item Is Nothing, Nothing, item.ID)
    End Function

    Public Sub Close()
        Devices.WMPInterface.MediaLibrary.Close()
    End Sub

    ''' <summary>
    ''' Returning Nothing gives the object an unlimited lease, so the proxy the test domain holds
    ''' stays valid for as long as the fixture lives.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

''' <summary>
''' The class fixture builds one server for all tests in the class, so they share its matrix, queues
''' and groups. That is why each test clears or creates what it checks.
''' </summary>
<Collection("Music services")>
Public Class RemoteObjectsTests
    Implements IClassFixture(Of RemoteObjectsServer)

    Private ReadOnly Server As RemoteObjectsServer

    Public Sub New(ByVal server As RemoteObjectsServer)
        Me.Server = server
    End Sub

    ''' <summary>The player works on its own thread: waits up to 5 s for the check to hold.</summary>
    Private Shared Function Eventually(ByVal check As Func(Of Boolean)) As Boolean
        ' Up to 50 checks 100 ms apart, about 5 s in total, then one last check so the result
        ' reflects the state at the deadline.
        For i As Integer = 1 To 50
            If check() Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return check()
    End Function

    <Fact>
    Public Sub ServerReportsSystemZonesGroupsAndStatus()
        Dim sys As iSysInfo = Server.Client(Of iSysInfo)("RemoteMatrixObject.soap")
        Dim info As SystemInfo = sys.GetSystemInfo()
        Assert.Equal(ControllerTypeEnum.LanraLorDemo, info.SystemType)
        ' The zone list must hold exactly as many entries as the system info reports zones.
        Assert.Equal(info.NumberZones, sys.GetZoneInfo().Count)
        Assert.Equal("Kitchen", CType(sys.GetZoneInfo()(0), ZoneInfo).Name)

        ' The False argument means 1 is a zone ID, not a group. The values are read back below
        ' through GetZoneInfo index 1.
        sys.Power(1, False, 0) = True
        sys.Volume(1, False) = 30
        sys.Source(1, False) = 2
        Dim zone As ZoneInfo = CType(sys.GetZoneInfo()(1), ZoneInfo)
        Assert.True(zone.Power)
        Assert.Equal(30, zone.Volume)
        Assert.Equal(2, zone.SourceID)

        Dim group As ZoneGroupInfo = sys.AddZoneGroup("Downstairs")
        sys.AddZoneToZoneGroup(group.ID, 0, 0, True)
        sys.AddZoneToZoneGroup(group.ID, 1, -5, False)
        Dim read As ZoneGroupInfo = sys.GetZoneGroupInfoByID(group.ID)
        Assert.Equal("Downstairs", read.Name)
        ' The group lists its zones in the order they were added: 0 and then 1.
        Assert.Equal({0, 1}, read.Zones.Cast(Of ZoneGroupItem).Select(Function(z) z.zoneID).ToArray())

        Dim status As AppStatus = sys.GetApplicationStatus()
        Assert.True(status.Initialized)
    End Sub

    <Fact>
    Public Sub SettingsReadAndWriteTheMatrixAndRefuseActivation()
        Dim settings As iSettings = Server.Client(Of iSettings)("RemoteSettingsObject.soap")
        Assert.False(settings.IsAppSetupRequired())
        Assert.Equal(ControllerTypeEnum.LanraLorDemo, settings.Controller.Type)
        Assert.Equal("Player 1", CType(settings.Source(0), SourceSettings).Name)
        Assert.Contains("Windows Music", settings.MusicServices.Cast(Of Remote.MusicServices.MSConfig).Select(Function(c) c.Name))

        ' The list comes back over SOAP. It is changed here and assigned back so the server sees
        ' the new name.
        Dim zones As ArrayList = settings.Zone
        CType(zones(2), ZoneSettings).Name = "Den"
        settings.Zone = zones
        ' the same controller type again keeps the matrix and its settings
        settings.Controller = New ControllerSettings With {.Type = ControllerTypeEnum.LanraLorDemo}
        Assert.Equal("Den", CType(settings.Zone(2), ZoneSettings).Name)

        ' the evaluation runs; no serial number is taken and the activation server refuses
        Dim status As AppStatus = Server.Client(Of iSysInfo)("RemoteMatrixObject.soap").GetApplicationStatus()
        Assert.False(status.LicenseExpired)
        Assert.Equal(LicenseTypeEnum.TimeLimited, status.LicenseType)
        ' Both activation and deactivation with this serial number return InvalidSerialNumber.
        Assert.Equal(ActivationErrorEnum.InvalidSerialNumber, settings.ActivateApplication("ABCDE-12345-FGHIJ-67890"))
        Assert.Equal(ActivationErrorEnum.InvalidSerialNumber, settings.DeActivateApplication("ABCDE-12345-FGHIJ-67890"))
    End Sub

    <Fact>
    Public Sub LibraryBrowsesAlbumsAndArtistsAndSearchesTitles()
        Dim library As iMediaLibrary = Server.Client(Of iMediaLibrary)("RemoteMediaLibraryObject.soap")
        Dim wm As MediaLibraryType = library.GetMediaLibraryTypes().Single(Function(t) t.Type = MediaItemTypeEnum.WM)
        Dim sel As New MediaLibrarySelection With {.MediaLibraryID = wm.ID, .MediaType = MediaItemTypeEnum.WM, .SelectionType = MediaLibrarySelectionEnum.ByAlbum}
        ' Albums come back sorted by name: "Late Hours" before "Open Air".
        Assert.Equal({"Late Hours", "Open Air"}, library.GetMediaLibraryItems(sel, 0, 10, Nothing).Cast(Of AlbumItem).Select(Function(a) a.Name).ToArray())
        sel.SelectionType = MediaLibrarySelectionEnum.ByArtist
        ' The artist "The Clouds" is listed as "Clouds, The", and sorting uses that form, so it
        ' comes before "Motor Club".
        Assert.Equal({"Clouds, The", "Motor Club"}, library.GetMediaLibraryItems(sel, 0, 10, Nothing).Cast(Of MediaLibraryContainer).Select(Function(c) c.Name).ToArray())

        sel.SelectionType = MediaLibrarySelectionEnum.ByItem
        ' The upper-case filter "GREY" still finds "Grey Rain", so the title search ignores case.
        sel.Filter = "GREY"
        Assert.Equal(1, library.GetMediaLibraryItemCount(sel))
        Dim found As MediaItem = CType(library.GetMediaLibraryItems(sel, 0, 10, Nothing).Cast(Of MediaItem).Single(), MediaItem)
        Assert.Equal("Grey Rain", found.SongOrTitle)
        Assert.Equal("Open Air", found.Album)

        ' a jump to a letter lands on the first playlist from that letter on
        Dim lists As New MediaLibrarySelection With {.MediaLibraryID = wm.ID, .MediaType = MediaItemTypeEnum.WM, .SelectionType = MediaLibrarySelectionEnum.ByPlaylist}
        ' A page of one starting at 0 with the jump letter "m" skips "Alpha" and returns "Mango".
        Assert.Equal({"Mango"}, library.GetMediaLibraryItems(lists, 0, 1, "m").Cast(Of MediaLibraryContainer).Select(Function(c) c.Name).ToArray())
        ' a filtered playlist is paged by its matching items: Blue Sky has no "i"
        Dim pl As New MediaLibrarySelection With {.MediaLibraryID = wm.ID, .MediaType = MediaItemTypeEnum.WM, .SelectionType = MediaLibrarySelectionEnum.ByItem, .Playlist = "Mango", .Filter = "i"}
        ' Mango holds Blue Sky, Grey Rain and Night Drive, and only the last two contain "i". Page
        ' 0 gives Grey Rain and page 1 gives Night Drive.
        Assert.Equal({"Grey Rain"}, library.GetMediaLibraryItems(pl, 0, 1, Nothing).Cast(Of MediaItem).Select(Function(m) m.SongOrTitle).ToArray())
        Assert.Equal({"Night Drive"}, library.GetMediaLibraryItems(pl, 1, 1, Nothing).Cast(Of MediaItem).Select(Function(m) m.SongOrTitle).ToArray())
    End Sub

    <Fact>
    Public Sub AGroupsWakeupIsReadAndWrittenByTheGroupsID()
        Dim sys As iSysInfo = Server.Client(Of iSysInfo)("RemoteMatrixObject.soap")
        Dim removed As ZoneGroupInfo = sys.AddZoneGroup("Attic")
        Dim group As ZoneGroupInfo = sys.AddZoneGroup("Cellar")
        ' with a group removed before it, the group's ID is past its position in the list
        sys.RemoveZoneGroup(removed.ID)
        ' True means the ID is a group's ID. The whole schedule array is read, changed and written
        ' back.
        Dim scheds As Schedule() = sys.Wakeup(group.ID, True)
        scheds(0).Enabled = True
        scheds(0).Hour = 6
        sys.Wakeup(group.ID, True) = scheds
        Assert.Equal(6, sys.Wakeup(group.ID, True)(0).Hour)
        ' a short array is refused, and nothing of it is written
        scheds(0).Hour = 7
        ' A one-element array is refused with an exception. The next line reads back 6, not 7, to
        ' show nothing was written.
        Assert.ThrowsAny(Of Exception)(Sub() sys.Wakeup(group.ID, True) = {scheds(0)})
        Assert.Equal(6, sys.Wakeup(group.ID, True)(0).Hour)
        ' and so is the removed group's ID
        Assert.ThrowsAny(Of Exception)(Sub() sys.Wakeup(removed.ID, True) = scheds)
    End Sub

    <Fact>
    Public Sub AGrandConcertoZonesExclusiveSourceAccessIsWrittenBack()
        ' This matrix is built in the test domain and used without Remoting. It becomes
        ' CurrentMatrix only for the test, and the Finally block puts the previous one back and
        ' disposes this one.
        Dim matrix As New Devices.AVMatrixSwitch.NUVO_Grand_Concerto(Devices.BaseObjects.BaseGlobals.RootObj)
        Dim before As Devices.AVMatrixSwitch.AVMatrixSwitchBase = Devices.AVMatrixSwitch.CurrentMatrix.Matrix
        matrix.Init()
        Devices.AVMatrixSwitch.CurrentMatrix.Matrix = matrix
        Try
            ' This RemoteSettings is a local instance, so its Zone setter writes to the Grand
            ' Concerto set just above.
            Dim settings As New RemoteSettings
            Dim zones As ArrayList = settings.Zone
            CType(zones(1), ZoneSettings).ExclusiveSource = False
            settings.Zone = zones
            Assert.False(CType(matrix.Zones(1), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).ExclusiveSourceAccess.Value)
        Finally
            Devices.AVMatrixSwitch.CurrentMatrix.Matrix = before
            matrix.Close()
            matrix.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AGroupedZonesMasterIsReadBackInItsZoneInfoAndSwitchedOff()
        Dim sys As iSysInfo = Server.Client(Of iSysInfo)("RemoteMatrixObject.soap")
        Dim group As ZoneGroupInfo = sys.AddZoneGroup("Porch")
        ' Zone 5 joins the group, and the group is powered on through its group ID before the
        ' zone's Master flag is set.
        sys.AddZoneToZoneGroup(group.ID, 5, 0, False)
        sys.Power(group.ID, True, 0) = True
        sys.Master(5) = True
        Assert.True(CType(sys.GetZoneInfo()(5), ZoneInfo).Master)
        sys.Master(5) = False
        Assert.False(CType(sys.GetZoneInfo()(5), ZoneInfo).Master)
    End Sub

    <Fact>
    Public Sub LibraryListsTheAlbumsOfAnArtist()
        Dim library As iMediaLibrary = Server.Client(Of iMediaLibrary)("RemoteMediaLibraryObject.soap")
        Dim wm As MediaLibraryType = library.GetMediaLibraryTypes().Single(Function(t) t.Type = MediaItemTypeEnum.WM)
        Dim sel As New MediaLibrarySelection With {.MediaLibraryID = wm.ID, .MediaType = MediaItemTypeEnum.WM, .SelectionType = MediaLibrarySelectionEnum.AlbumsByArtist, .Artist = "Motor Club"}
        Assert.Equal({"Late Hours"}, library.GetMediaLibraryItems(sel, 0, 10, Nothing).Cast(Of AlbumItem).Select(Function(a) a.Name).ToArray())
        Assert.Equal(1, library.GetMediaLibraryItemCount(sel))
    End Sub

    <Fact>
    Public Sub QueuePlaysPausesMovesOnAndGivesCoverArt()
        Dim library As iMediaLibrary = Server.Client(Of iMediaLibrary)("RemoteMediaLibraryObject.soap")
        Dim queue As iMusicQueue = Server.Client(Of iMusicQueue)("RemoteMusicQueueObject.soap")
        Dim player As iMusicPlayer = Server.Client(Of iMusicPlayer)("RemoteMusicPlayerObject.soap")
        Dim wm As MediaLibraryType = library.GetMediaLibraryTypes().Single(Function(t) t.Type = MediaItemTypeEnum.WM)

        ' The shared server may still hold songs from earlier tests in queue 1, so it is cleared
        ' first. The count is then exactly the three WAV songs.
        queue.MQClearItems(1)
        queue.MQAddItems(1, New MediaLibrarySelection With {.MediaLibraryID = wm.ID, .MediaType = MediaItemTypeEnum.WM, .SelectionType = MediaLibrarySelectionEnum.ByItem}, False)
        Assert.Equal(3, queue.MQTotalItems(1))
        Assert.Equal({"Blue Sky", "Grey Rain"}, queue.MQGetItems(1, 0, 2).Cast(Of MediaItem).Select(Function(m) m.SongOrTitle).ToArray())

        player.MPPlay(1)
        ' Playback starts on the player's thread, so the test waits until the status is Playing
        ' and the current item is index 0.
        Assert.True(Eventually(Function() player.MPGetStatus(1) = NowPlayingStatusEnum.Playing AndAlso queue.MQGetCurrentItemID(1) = 0))
        Assert.Equal("Blue Sky", player.MPGetCurrentSong(1).SongOrTitle)

        queue.MQMoveToNextItem(1)
        ' Moving to the next item is checked by index 1, and then by its title and its cover art,
        ' because a2 was tagged with a picture.
        Assert.True(Eventually(Function() queue.MQGetCurrentItemID(1) = 1))
        Assert.Equal("Grey Rain", player.MPGetCurrentSong(1).SongOrTitle)
        Assert.NotEmpty(player.MPGetCurrentSongCoverArt(1))

        player.MPPause(1)
        Assert.True(Eventually(Function() player.MPGetStatus(1) = NowPlayingStatusEnum.Paused))
        player.MPStop(1)
    End Sub

    <Fact>
    Public Sub RadioListsCategoriesAndATunerSourceReportsItsStation()
        Dim radio As iRadioPlayer = Server.Client(Of iRadioPlayer)("RemoteRadioPlayerObject.soap")
        ' a media player source lists the internet stations
        Assert.Equal({"Jazz", "Rock", "Talk"}, radio.GetCategories(2, 0, 10).Cast(Of String).ToArray())
        Assert.Equal({"Rock", "Talk"}, radio.GetCategories(2, 1, 10).Cast(Of String).ToArray())

        ' SetupHW turns an external source into a tuner
        Dim settings As iSettings = Server.Client(Of iSettings)("RemoteSettingsObject.soap")
        Dim sources As ArrayList = settings.Source
        ' Source 5 is made a tuner and the list is assigned back over SOAP, so the server applies
        ' the change.
        CType(sources(5), SourceSettings).Type = SourceTypeEnum.RussoundAMFMTuner
        settings.Source = sources
        Dim tuner As iTuner = Server.Client(Of iTuner)("RemoteTunerObject.soap")
        ' The tuner's type is the AM and FM flags combined.
        Assert.Equal(CInt(MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM), tuner.TunerGetInfo(5).Type)
        Dim station As MediaItem = tuner.TunerGetStationInfo(5)
        Assert.Equal(MediaItemTypeEnum.FM, station.Type)
        ' the player's now-playing call answers a tuner source with the same station
        Assert.Equal(station.StationSetting, Server.Client(Of iMusicPlayer)("RemoteMusicPlayerObject.soap").MPGetCurrentSong(5).StationSetting)
        ' Source 2 was not turned into a tuner, so asking it for tuner info returns Nothing.
        Assert.Null(tuner.TunerGetInfo(2))
    End Sub

    <Fact>
    Public Sub NextCategorySkipsCategoriesWithoutStationsAndStopsWhenNoneHasAny()
        ' Talk has no station with a setting: next from Rock wraps round to Jazz's first station
        Assert.Equal("net-1", Server.Host.NextCategoryStation(MediaItemTypeEnum.iNetRadio, "Rock", True))
        Assert.Equal("net-2", Server.Host.NextCategoryStation(MediaItemTypeEnum.iNetRadio, "Jazz", True))
        ' DAB's only category has none: the search goes round once and gives up
        Assert.Null(Server.Host.NextCategoryStation(MediaItemTypeEnum.DAB, "Pop", True))
    End Sub
End Class

''' <summary>Zone group and repeat changes through the service program's Remoting objects (see SavedConfig).</summary>
Public Class RemoteChangesSavedTests
    <Fact>
    Public Sub AGroupMadeThroughTheMatrixAndRenamedThroughTheSettingsIsInConfig()
        Dim folder As String = SavedConfig.DemoFolder()
        ' After runs the action against the demo folder and returns the saved config text, which
        ' must now hold the new group's name.
        Assert.Contains("<Name>Upstairs</Name>", SavedConfig.After(folder, Sub() SavedConfig.Client(Of iSysInfo)("RemoteMatrixObject.soap").AddZoneGroup("Upstairs")))
        ' The groups are read through the settings object, the first one is renamed, and the list
        ' is assigned back. The saved config must then show the new name.
        Dim config As String = SavedConfig.After(folder, Sub()
                                                             Dim settings As iSettings = SavedConfig.Client(Of iSettings)("RemoteSettingsObject.soap")
                                                             Dim groups As ArrayList = settings.ZoneGroups
                                                             CType(groups(0), ZoneGroupInfo).Name = "Landing"
                                                             settings.ZoneGroups = groups
                                                         End Sub)
        Assert.Contains("<Name>Landing</Name>", config)
        ' The folder from DemoFolder is removed once both checks are done.
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub ARepeatChangeIsThereAfterARestart()
        Dim folder As String = SavedConfig.DemoFolder()
        ' Each After call runs against the same folder. The first sets repeat for zone 0, and the
        ' second reads it back from what the first left.
        SavedConfig.After(folder, Sub() SavedConfig.Client(Of iSysInfo)("RemoteMatrixObject.soap").RepeatMode(0) = True)
        Dim repeat As Boolean
        SavedConfig.After(folder, Sub() repeat = SavedConfig.Client(Of iSysInfo)("RemoteMatrixObject.soap").RepeatMode(0))
        Assert.True(repeat)
        Directory.Delete(folder, True)
    End Sub
End Class
