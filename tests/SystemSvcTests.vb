Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceModel
Imports BelnoVio
Imports Xunit

''' <summary>
''' One system service (BelnoVio.SystemSvc) for the test class, reached over a basicHttpBinding
''' endpoint on 127.0.0.1 through a WCF client. The service runs in its own AppDomain, whose config
''' file points ApplicationDataPath (License.xml) at a temp folder and the event notifications at a
''' UDP port of this machine; its current matrix is the LanraLor Demo matrix (no device).
''' </summary>
Public Class SystemSvcFixture
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "SystemSvcTests-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Svc As ISystemSvc
    Public ReadOnly Events As UdpClient
    ''' <summary>What the tuner device received, one command a line.</summary>
    Public ReadOnly TunerReceived As New List(Of String)
    Private ReadOnly _Socat As Process
    Private ReadOnly _TunerLine As FileStream
    Private ReadOnly _Domain As AppDomain
    Public ReadOnly Host As SystemSvcInDomain
    Private ReadOnly _Factory As ChannelFactory(Of ISystemSvc)

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Events = New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Events.Client.ReceiveTimeout = 10000
        Dim eventPort As Integer = CType(Events.Client.LocalEndPoint, IPEndPoint).Port

        ' the serial line of a Cambridge Audio 650T tuner: a pty pair, the test holds the device's end
        _Socat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & Path.Combine(Folder, "tuner") & " pty,raw,echo=0,link=" & Path.Combine(Folder, "ttyT7")) With {.UseShellExecute = False})
        Try
            For i As Integer = 1 To 100
                If File.Exists(Path.Combine(Folder, "tuner")) AndAlso File.Exists(Path.Combine(Folder, "ttyT7")) Then Exit For
                Threading.Thread.Sleep(50)
            Next
            _TunerLine = New FileStream(Path.Combine(Folder, "tuner"), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
            Dim device As New Threading.Thread(AddressOf TunerDevice) With {.IsBackground = True}
            device.Start()

            ' the image shown for media without cover art: red, twice as wide as high
            Using bmp As New Bitmap(40, 20)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.Red)
                End Using
                bmp.Save(Path.Combine(Folder, "NoCoverArt.png"), Imaging.ImageFormat.Png)
            End Using

            ' the media collection of the Demo matrix's players: two albums
            Dim music As String = Path.Combine(Folder, "Music")
            MakeWav(Path.Combine(music, "Blue", "01.wav"), "Morning", "Blue", "The Band", 1)
            MakeWav(Path.Combine(music, "Blue", "02.wav"), "Noon", "Blue", "The Band", 2)
            MakeWav(Path.Combine(music, "Green", "01.wav"), "Evening", "Green", "Solo", 1)

            Dim config As String = Path.Combine(Folder, "service.config")
            Call <configuration>
                     <configSections>
                         <section name="LanraLorDecoders" type="Devices.MediaPlayer.Configuration.DecoderSection, Devices"/>
                     </configSections>
                     <LanraLorDecoders>
                         <add name="WAV Files" extension="wav" mediaPlayer="BassPlayer"/>
                     </LanraLorDecoders>
                     <appSettings>
                         <add key="ApplicationDataPath" value=<%= Folder %>/>
                         <add key="MulticastGroupIPAddress" value="127.0.0.1"/>
                         <add key="MulticastGroupPortNumber" value=<%= CStr(eventPort) %>/>
                         <add key="MaxEventPacketLength" value="80"/>
                         <add key="RampDownTime" value="3"/>
                         <add key="NoCoverArtPath" value=<%= Path.Combine(Folder, "NoCoverArt.png") %>/>
                         <add key="MaxWaitForImageDownloadInSecs" value="5"/>
                         <add key="WMPMediaFolder" value=<%= music %>/>
                         <add key="UseDotNetSerialPort" value="false"/>
                         <add key="SerialPortNameFormat" value=<%= Path.Combine(Folder, "ttyT{0}") %>/>
                     </appSettings>
                 </configuration>.Save(config)
            ' the service's media libraries open the artwork cache files for themselves alone: tests of
            ' this process that used them before have to let them go
            Devices.WMPInterface.AlbumArtworkCache.Close()
            Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config}
            _Domain = AppDomain.CreateDomain("SystemSvcTests", Nothing, setup)
            Host = CType(_Domain.CreateInstanceAndUnwrap(GetType(SystemSvcInDomain).Assembly.FullName, GetType(SystemSvcInDomain).FullName), SystemSvcInDomain)
            Dim address As String = "http://127.0.0.1:" & port & "/LanraLor/"
            Host.Open(address)

            _Factory = New ChannelFactory(Of ISystemSvc)(New BasicHttpBinding() With {.MaxReceivedMessageSize = 1000000}, New EndpointAddress(address & "Basic"))
            Svc = _Factory.CreateChannel()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The tuner's side of the line: logs each command ("#group,number,data" ended by CR) and
    ''' reports a band change back as the device does ("#4,04,band").
    ''' </summary>
    Private Sub TunerDevice()
        Dim line As New System.Text.StringBuilder
        Try
            Do
                Dim b As Integer = _TunerLine.ReadByte()
                If b < 0 Then Exit Do
                If b <> 13 Then
                    line.Append(ChrW(b))
                    Continue Do
                End If
                Dim command As String = line.ToString()
                line.Clear()
                SyncLock TunerReceived
                    TunerReceived.Add(command)
                End SyncLock
                If command.StartsWith("#1,04,") Then
                    Dim reply As Byte() = System.Text.Encoding.ASCII.GetBytes("#4,04," & command.Substring(6) & vbCr)
                    _TunerLine.Write(reply, 0, reply.Length)
                    _TunerLine.Flush()
                End If
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>A minute of silence (8 kHz, 8 bit, mono), tagged.</summary>
    Private Shared Sub MakeWav(ByVal file As String, ByVal title As String, ByVal album As String, ByVal artist As String, ByVal track As Integer)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Dim samples As Integer = 8000 * 60
        Using w As New BinaryWriter(IO.File.Create(file))
            w.Write(System.Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + samples)
            w.Write(System.Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : w.Write(16)
            w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(8000) : w.Write(8000) : w.Write(CShort(1)) : w.Write(CShort(8))
            w.Write(System.Text.Encoding.ASCII.GetBytes("data")) : w.Write(samples)
            w.Write(Enumerable.Repeat(CByte(128), samples).ToArray())
        End Using
        Using f As TagLib.File = TagLib.File.Create(file)
            Dim tag As TagLib.Tag = f.GetTag(TagLib.TagTypes.Id3v2, True)
            tag.Title = title
            tag.Album = album
            tag.Performers = {artist}
            tag.Track = CUInt(track)
            f.Save()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' (also called when the start failed half way)
        If _Factory IsNot Nothing Then _Factory.Abort()
        If Host IsNot Nothing Then Host.Close()
        If _Domain IsNot Nothing Then AppDomain.Unload(_Domain)
        Events.Close()
        If _TunerLine IsNot Nothing Then _TunerLine.Close()
        _Socat.Kill()
        _Socat.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class

''' <summary>Hosts the system service inside the test's own AppDomain, as the service program does.</summary>
Public Class SystemSvcInDomain
    Inherits MarshalByRefObject

    Private _Host As ServiceHost
    Private _Svc As SystemSvc

    Public Sub Open(ByVal address As String)
        Dim demo As New Devices.AVMatrixSwitch.LanraLorDemo(Devices.BaseObjects.BaseGlobals.RootObj)
        demo.Init()
        ' its first external source is a Cambridge Audio 650T tuner on serial port 7
        demo.Sources(5).SourceType.Value = Devices.AVMatrixSwitch.SourceTypeDef.Cambridge650T
        CType(demo.Sources(5), Devices.AVMatrixSwitch.AVSource_CAMBRIDGE_AUDIO_650T).Port.Value = 7
        Devices.AVMatrixSwitch.CurrentMatrix.Matrix = demo
        ApplicationGlobals.Globals.glbRadioDB = New RadioLibrary.Radio.RadioDataBase
        _Svc = New SystemSvc
        _Host = New ServiceHost(_Svc, New Uri(address))
        _Host.AddServiceEndpoint(GetType(ISystemSvc), New BasicHttpBinding() With {.MaxReceivedMessageSize = 1000000}, "Basic")
        _Host.Open()
        ' then, as the program's start does, the music services and their libraries
        Dim services As New Remote.MusicServices.MSManager
        services.LoadMusicServicesConfig()
        ' the service program reports itself initialized once it has started
        LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized = True
    End Sub

    ''' <summary>The day masks of a zone's wakeup items as the matrix's scheduler holds them.</summary>
    Public Function SchedulerDays(ByVal zoneID As Integer) As Integer()
        Return Devices.AVMatrixSwitch.CurrentMatrix.Matrix.Zones(zoneID).WakeupSchedule2.Select(Function(si) si.DaysOfTheWeek.Value).ToArray()
    End Function

    ''' <summary>Raises the matrix's wakeup event for a zone's first wakeup item, as its timer does at the start time.</summary>
    Public Sub Wake(ByVal zoneID As Integer)
        Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = Devices.AVMatrixSwitch.CurrentMatrix.Matrix
        Dim handlers As [Delegate] = CType(GetType(Devices.AVMatrixSwitch.AVMatrixSwitchBase).GetField("NotifyWakeupEventEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), [Delegate])
        handlers.DynamicInvoke(matrix, New Devices.AVMatrixSwitch.WakeupEventArgs With {.ZoneID = zoneID, .Schedule = matrix.Zones(zoneID).WakeupSchedule2(0)})
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Sub Close()
        If _Host IsNot Nothing Then _Host.Close()
        If _Svc IsNot Nothing Then _Svc.Close()
    End Sub
End Class

' The service's media libraries open the artwork cache files of the all-users data folder for
' themselves alone, as the other service hosts' do: so these classes run one at a time with them.
<Collection("Music services")>
Public Class SystemSvcTests
    Implements IClassFixture(Of SystemSvcFixture)

    Private ReadOnly _Svc As ISystemSvc
    Private ReadOnly _Fixture As SystemSvcFixture

    Public Sub New(ByVal fixture As SystemSvcFixture)
        _Fixture = fixture
        _Svc = fixture.Svc
    End Sub

    <Fact>
    Public Sub SystemAndZoneInformationAndZoneSettings()
        Dim info As SystemInfo = _Svc.GetSystemInfo()
        Assert.Equal(12, info.NumberOfZones)
        Assert.Equal(9, info.NumberOfSources)
        Assert.Equal("Kitchen", _Svc.GetZoneInfo(0).Name)
        Assert.True(_Svc.GetApplicationInfo().LicenseValid)

        _Svc.SetZonePower(2, True)
        _Svc.SetZoneVolume(2, 30)
        _Svc.SetZoneSource(2, 1)
        Dim zone As ZoneInfo = _Svc.GetZoneInfo(2)
        Assert.True(zone.Power)
        Assert.Equal(30, zone.Volume)
        Assert.Equal(1, zone.SourceID)
        ' a volume outside the matrix's range is refused
        _Svc.SetZoneVolume(2, 81)
        Assert.Equal(30, _Svc.GetZoneInfo(2).Volume)
        _Svc.SetZoneMute(2, True)
        Assert.True(_Svc.GetZoneInfo(2).Mute)
    End Sub

    <Fact>
    Public Sub AZoneGroupIsRecordedFromTheZonesThatAreOnAndControlledAsOne()
        _Svc.SetZonePower(4, True)
        _Svc.SetZoneVolume(4, 20)
        _Svc.SetZonePower(5, True)
        _Svc.SetZoneVolume(5, 26)
        Dim group As ZoneInfo = _Svc.RecordZoneGroup()
        Assert.True(group.ZoneID >= 1000)
        Dim members As List(Of ZoneGroupItem) = _Svc.GetZoneGroupInfo(group.ZoneID)
        Assert.Contains(members, Function(m) m.ZoneID = 4)
        Assert.Contains(members, Function(m) m.ZoneID = 5)

        _Svc.DeleteZoneGroupItem(group.ZoneID, 4)
        Assert.DoesNotContain(_Svc.GetZoneGroupInfo(group.ZoneID), Function(m) m.ZoneID = 4)
        _Svc.SetZoneName(group.ZoneID, "Downstairs")
        Assert.Equal("Downstairs", _Svc.GetZoneInfo(group.ZoneID).Name)

        _Svc.DeleteZoneGroup(group.ZoneID)
        Assert.Null(_Svc.GetZoneGroupInfo(group.ZoneID))
        Assert.Null(_Svc.GetZoneInfo(group.ZoneID))
    End Sub

    Private Function ZoneNamesBySection() As String()
        ' one "Location: zone, zone" line for each section, in order
        Return _Svc.GetAllZonesInfo().Where(Function(z) z.ZoneID < 1000).
            GroupBy(Function(z) z.LocationSortIndex >> 16).
            Select(Function(s) s.First().Location & ": " & String.Join(", ", s.Select(Function(z) z.Name))).ToArray()
    End Function

    <Fact>
    Public Sub ZonesAreSplitIntoLocationsMovedAndPutBackInOrder()
        Dim byName As String = "Rooms: Bedroom 1, Bedroom 2, Dining Rm, Family Rm, Guest, Kitchen, Living Rm, Master, Office, Patio Down, Pool, Studio"
        _Svc.ResetZoneOrder()
        Assert.Equal({byName}, ZoneNamesBySection())

        ' Office (zone 8) and the zones below it become a location of their own
        _Svc.SplitLocationForZones(8, "Upstairs")
        Assert.Equal({"Rooms: Bedroom 1, Bedroom 2, Dining Rm, Family Rm, Guest, Kitchen, Living Rm, Master",
                      "Upstairs: Office, Patio Down, Pool, Studio"}, ZoneNamesBySection())

        ' Kitchen (zone 0) moves to the second row of the other location and takes its name
        _Svc.MoveLocationForZone(0, 1, 1)
        Assert.Equal({"Rooms: Bedroom 1, Bedroom 2, Dining Rm, Family Rm, Guest, Living Rm, Master",
                      "Upstairs: Office, Kitchen, Patio Down, Pool, Studio"}, ZoneNamesBySection())
        Assert.Equal((1 << 16) + 1, _Svc.GetZoneInfo(0).LocationSortIndex)

        ' the last zone of a location moved away takes the location with it
        _Svc.MoveLocationForZones(8, 0)
        Assert.Equal("Upstairs: Office, Kitchen, Patio Down, Pool, Studio", ZoneNamesBySection()(0))

        _Svc.ResetZoneOrder()
        Assert.Equal({"Rooms: Bedroom 1, Bedroom 2, Dining Rm, Family Rm, Guest"}, ZoneNamesBySection().Take(1))
        Assert.Equal(byName.Substring(7).Split({", "}, StringSplitOptions.None),
                     _Svc.GetAllZonesInfo().Where(Function(z) z.ZoneID < 1000).Select(Function(z) z.Name))
    End Sub

    <Fact>
    Public Sub WakeupSchedulesAreAddedChangedAndDeleted()
        Assert.Null(_Svc.GetZoneWakeupSchedule(6))
        Dim item As New WakeupScheduleItem With {.Name = "Weekdays", .Enabled = True, .DaysOfTheWeek = 31,
            .StartTime = New TimeSetting With {.Hour = 6, .Minute = 45}, .StartVolume = 10, .EndVolume = 35, .SourceID = 2,
            .EnabledEndTime = True, .EndTime = New TimeSetting With {.Hour = 7, .Minute = 30}}
        _Svc.AddZoneWakeupScheduleItem(6, item)
        Assert.True(_Svc.GetZoneInfo(6).WakeupScheduled)
        ' Monday to Friday in the scheduler's bits (Sunday = 1 ... Saturday = 64)
        Assert.Equal({2 + 4 + 8 + 16 + 32}, _Fixture.Host.SchedulerDays(6))
        Dim saved As WakeupScheduleItem = Assert.Single(_Svc.GetZoneWakeupSchedule(6))
        Assert.Equal(31, saved.DaysOfTheWeek)
        Assert.Equal("Weekdays", saved.Name)
        Assert.Equal(6, saved.StartTime.Hour)
        Assert.Equal(45, saved.StartTime.Minute)
        Assert.Equal(30, saved.EndTime.Minute)
        Assert.Equal(35, saved.EndVolume)
        Assert.Equal(2, saved.SourceID)

        item.StartTime.Hour = 8
        item.EnabledEndTime = False
        _Svc.UpdateWakeupScheduleItem(6, 0, item)
        saved = Assert.Single(_Svc.GetZoneWakeupSchedule(6))
        Assert.Equal(8, saved.StartTime.Hour)
        Assert.False(saved.EnabledEndTime)

        _Svc.DeleteZoneWakeupScheduleItem(6, 0)
        Assert.Null(_Svc.GetZoneWakeupSchedule(6))
        Assert.False(_Svc.GetZoneInfo(6).WakeupScheduled)
    End Sub

    <Fact>
    Public Sub ASleepingZoneRampsItsVolumeDownThenGoesOffWithItsVolumeBack()
        ' the fixture's RampDownTime is 3 seconds
        _Svc.SetZonePower(10, True)
        _Svc.SetZoneVolume(10, 30)
        _Svc.SetZoneSleep(10, True, 1)
        Dim zone As ZoneInfo
        Dim deadline As Date = Now.AddSeconds(10)
        Do
            Threading.Thread.Sleep(100)
            zone = _Svc.GetZoneInfo(10)
        Loop While zone.Power AndAlso zone.Volume = 30 AndAlso Now < deadline
        Assert.True(zone.Power)
        Assert.InRange(zone.Volume, 1, 29)
        Do
            Threading.Thread.Sleep(100)
            zone = _Svc.GetZoneInfo(10)
        Loop While (zone.Power OrElse zone.Volume <> 30) AndAlso Now < deadline
        Assert.False(zone.Power)
        Assert.Equal(30, zone.Volume)
    End Sub

    <Fact>
    Public Sub AHiddenSourceIsShownAgainAndHiddenAgain()
        ' source 7 is one of the Demo matrix's unused external sources
        Assert.True(_Svc.GetSourceInfo(7).Hidden)
        _Svc.SetSourceHidden(7, False)
        Assert.False(_Svc.GetSourceInfo(7).Hidden)
        _Svc.SetSourceHidden(7, True)
        Assert.True(_Svc.GetSourceInfo(7).Hidden)
    End Sub

    <Fact>
    Public Sub ArtworkComesBackTransformed()
        ' an ID with no cover art gets the NoCoverArtPath image, fitted into 60 x 60 on white
        Dim art As Artwork = _Svc.GetArtwork2("no-such-album", ImageModeEnum.AspectFit, 60, 60, 0, Color.White.ToArgb(), 0, 0)
        Assert.Equal(60, art.Width)
        Assert.Equal(60, art.Height)
        Using img As New Bitmap(New MemoryStream(art.Data))
            Assert.Equal(60, img.Height)
            Assert.True(img.GetPixel(30, 5).G > 200)    ' band above the image
            Assert.True(img.GetPixel(30, 30).G < 60)     ' the red image
        End Using
        ' cover art at a URL that takes half a second to come is waited for (up to 5 seconds here)
        Dim port As Integer = FreePort()
        Dim server As New HttpListener()
        server.Prefixes.Add("http://127.0.0.1:" & port & "/")
        server.Start()
        Task.Run(Sub()
            Dim request As HttpListenerContext = server.GetContext()
            Threading.Thread.Sleep(500)
            Using square As New Bitmap(40, 40)
                square.Save(request.Response.OutputStream, Imaging.ImageFormat.Png)
            End Using
            request.Response.Close()
        End Sub)
        ' (a square, where the image for no cover art is 40 x 20)
        Assert.Equal(40, _Svc.GetArtwork2("http://127.0.0.1:" & port & "/square.png", ImageModeEnum.Raw, 0, 0, 0, 0, 0, 0).Height)
        server.Close()
        ' a reflection adds its share below the image
        Assert.Equal(90, _Svc.GetArtwork2("no-such-album", ImageModeEnum.AspectFit, 60, 60, 50, Color.White.ToArgb(), 0, 0).Height)
        ' and leaves the image it reflects upright: red above blue (24-bit: libgdiplus flips no ARGB image)
        Using img As New Bitmap(4, 4, Imaging.PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(img)
                g.Clear(Color.Red)
                g.FillRectangle(Brushes.Blue, 0, 2, 4, 2)
            End Using
            ImageServices.ReflectImage(img, 50, Color.White).Dispose()
            Assert.Equal(Color.Red.ToArgb(), img.GetPixel(0, 0).ToArgb())
        End Using
    End Sub

    Private Function Child(ByVal collection As MediaItem2, ByVal name As String) As MediaItem2
        Return _Svc.GetMediaCollection2(collection.MediaItems.First(Function(m) m.Name = name).ID, 0, 50, Nothing)
    End Function

    ''' <summary>Zone 1 listens to the Demo matrix's first player, whose collection is the folder of music.</summary>
    Private Function Zone1Library() As MediaItem2
        _Svc.SetZonePower(1, True)
        _Svc.SetZoneSource(1, 0)
        Return Child(_Svc.GetMusicServicesForZone2(1), "Windows Music")
    End Function

    <Fact>
    Public Sub AnAlbumIsBrowsedFoundPlayedAndItsQueueControlled()
        Dim library As MediaItem2 = Zone1Library()
        Dim blue As MediaItem2 = Child(Child(library, "Albums"), "Blue")
        Assert.Equal({"Morning", "Noon"}, blue.MediaItems.Select(Function(m) m.Name).OrderBy(Function(n) n))
        Dim found As MediaItem2 = _Svc.SearchMediaCollection2(library.ID, 0, 10, "evening")
        Assert.Equal("Evening", Assert.Single(found.MediaItems).Name)
        Dim byAlbum As MediaItem2 = _Svc.SearchMediaCollectionByAttribute2(library.ID, 0, 10, "blue", Devices.WMPInterface.SearchByAttributeEnum.SearchAlbums)
        Assert.Equal(2, _Svc.PlayMediaCollectionOrItem2(1, byAlbum.ID, Nothing, Remote.AddToQueueEnum.ReplaceAndPlayNow))

        Assert.Equal(2, _Svc.PlayMediaCollectionOrItem2(1, blue.ID, Nothing, Remote.AddToQueueEnum.ReplaceAndPlayNow))
        Dim queue As NowPlayingQueue2 = _Svc.GetCurrentQueue2(1, 0, 10)
        Assert.Equal(2, queue.QueueCount)
        Dim first As String = queue.MediaItems(0).Name
        Dim second As String = queue.MediaItems(1).Name
        Dim deadline As Date = Now.AddSeconds(10)
        While _Svc.GetCurrentSong2(1).Status <> NowPlayingStatusEnum.Playing AndAlso Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Dim playing As NowPlayingMediaItem2 = _Svc.GetCurrentSong2(1)
        Assert.Equal(NowPlayingStatusEnum.Playing, CType(playing.Status, NowPlayingStatusEnum))
        Assert.Equal(first, playing.MediaItem.Name)
        Assert.Equal(60, playing.Duration)
        Assert.StartsWith(second, playing.NextSong)

        _Svc.NextSong(1)
        deadline = Now.AddSeconds(10)
        While _Svc.GetCurrentSong2(1).QueueSongIndex <> 1 AndAlso Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Assert.Equal(second, _Svc.GetCurrentSong2(1).MediaItem.Name)
        _Svc.PauseSong(1)
        Assert.Equal(NowPlayingStatusEnum.Paused, CType(_Svc.GetCurrentSong2(1).Status, NowPlayingStatusEnum))

        _Svc.DeleteQueueItem(1, 0)
        Assert.Equal({second}, _Svc.GetCurrentQueue2(1, 0, 10).MediaItems.Select(Function(m) m.Name))
        _Svc.StopSong(1)
    End Sub

    ''' <summary>The album "Blue" queued on zone 1's player, which is then stopped.</summary>
    Private Function BlueQueuedAndStopped() As MediaItem2
        Dim blue As MediaItem2 = Child(Child(Zone1Library(), "Albums"), "Blue")
        _Svc.PlayMediaCollectionOrItem2(1, blue.ID, Nothing, Remote.AddToQueueEnum.ReplaceAndPlayNow)
        _Svc.StopSong(1)
        Return blue
    End Function

    <Fact>
    Public Sub AQueueSavedAsAPlaylistHoldsTheSongsOfTheQueue()
        BlueQueuedAndStopped()
        _Svc.SaveQueueAsPlaylist(1, New CTPlaylistInfo With {.Name = "Blue again"})
        Try
            Dim saved As MediaItem2 = Child(Child(_Svc.GetMusicServicesForZone2(1), "LanraLor Playlists"), "Blue again")
            Assert.Equal({"Morning", "Noon"}, saved.MediaItems.Select(Function(m) m.Name).OrderBy(Function(n) n))
        Finally
            _Svc.DeleteLanraLorPlaylist(_Svc.GetLanraLorPlaylists().Single(Function(p) p.Name = "Blue again"))
        End Try
    End Sub

    <Fact>
    Public Sub AQueueReplacedAfterAQueueItemWasChosenOnAStoppedPlayerStartsAtItsFirstSong()
        Dim blue As MediaItem2 = BlueQueuedAndStopped()
        _Svc.PlayQueueItem(1, 1)
        _Svc.PlayMediaCollectionOrItem2(1, blue.ID, Nothing, Remote.AddToQueueEnum.ReplaceAndPlayNow)
        Dim deadline As Date = Now.AddSeconds(5)
        While _Svc.GetCurrentSong2(1).QueueSongIndex <> 0 AndAlso Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Assert.Equal(0, _Svc.GetCurrentSong2(1).QueueSongIndex)
        _Svc.StopSong(1)
    End Sub

    <Fact>
    Public Sub AWakeupThatKeepsTheZonesSourcePlaysItsPlaylistThere()
        ' a playlist of the album "Green", then "Blue" queued on the player that zone 9 listens to
        _Svc.PlayMediaCollectionOrItem2(1, Child(Child(Zone1Library(), "Albums"), "Green").ID, Nothing, Remote.AddToQueueEnum.ReplaceAndPlayNow)
        _Svc.SaveQueueAsPlaylist(1, New CTPlaylistInfo With {.Name = "Wake up"})
        BlueQueuedAndStopped()
        _Svc.SetZoneSource(9, 0)
        Dim playlist As CTPlaylistInfo = _Svc.GetLanraLorPlaylists().Single(Function(p) p.Name = "Wake up")
        ' source ID -1: the zone keeps its source
        _Svc.AddZoneWakeupScheduleItem(9, New WakeupScheduleItem With {.Name = "Music", .Enabled = True, .DaysOfTheWeek = 127,
            .StartTime = New TimeSetting, .StartVolume = 20, .EndVolume = 20, .SourceID = -1, .PlaylistID = playlist.PlaylistID})
        Try
            _Fixture.Host.Wake(9)
            Assert.Equal({"Evening"}, _Svc.GetCurrentQueue2(9, 0, 10).MediaItems.Select(Function(m) m.Name))
        Finally
            _Svc.StopSong(9)
            _Svc.DeleteZoneWakeupScheduleItem(9, 0)
            _Svc.DeleteLanraLorPlaylist(playlist)
        End Try
    End Sub

    <Fact>
    Public Sub TheTunerChangesBandAndStepsThroughItsSerialLine()
        ' zone 3 listens to the tuner (source 5)
        _Svc.SetZonePower(3, True)
        _Svc.SetZoneSource(3, 5)
        Dim source As SourceInfo = _Svc.GetSourceInfo(5)
        Assert.Equal(SourceCategoryTypeEnum.TunerType, CType(source.Type, SourceCategoryTypeEnum))
        Assert.Equal(MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM, CType(source.MediaTypesSupported, MediaItemTypeEnum))

        Assert.Equal("AM:Not Available", _Svc.TunerBand2(3, MediaItemTypeEnum.AM).MediaItem.Name)
        Assert.Equal("FM:Not Available", _Svc.TunerBand2(3, MediaItemTypeEnum.FM).MediaItem.Name)
        _Svc.TunerStep2(3, MediaItemTypeEnum.FM, True)
        Dim deadline As Date = Now.AddSeconds(5)
        While Not _Fixture.TunerReceived.Contains("#1,02,") AndAlso Now < deadline
            Threading.Thread.Sleep(50)
        End While
        SyncLock _Fixture.TunerReceived
            Dim sent As List(Of String) = _Fixture.TunerReceived.SkipWhile(Function(c) c <> "#1,04,1").ToList()
            ' (the driver may send a command twice)
            Assert.Equal({"#1,04,1", "#1,04,0", "#1,02,"}, sent.Where(Function(c) c.StartsWith("#1,")).Distinct())
        End SyncLock
    End Sub

    <Fact>
    Public Sub ZoneChangesAreSentAsUdpEvents()
        Dim group As IPMulticastGroupInfo = _Svc.GetIPMulticastGroupInfo()
        Assert.Equal("127.0.0.1", group.IPAddress)
        Assert.Equal(CType(_Fixture.Events.Client.LocalEndPoint, IPEndPoint).Port, group.PortNumber)

        ' a name whose event is longer than a packet (80 characters here) goes out alone, ahead of the rest
        Dim name As String = _Svc.GetZoneInfo(7).Name
        _Svc.SetZoneName(7, "Master bedroom and dressing room")
        _Svc.SetZonePower(7, True)
        _Svc.SetZoneVolume(7, 22)
        _Svc.SetZoneName(7, name)
        Dim sender As New IPEndPoint(IPAddress.Any, 0)
        Dim deadline As Date = Now.AddSeconds(15)
        Do
            Dim packet As XElement = XElement.Parse(System.Text.Encoding.UTF8.GetString(_Fixture.Events.Receive(sender)))
            Assert.Equal("CT", packet.Name.LocalName)
            If packet.Elements("ZoneEvent").Any(Function(e) e.@ID = "7" AndAlso e.<Volume>.Value = "22") Then Exit Do
        Loop While Now < deadline
        Assert.True(Now < deadline)
    End Sub

    <Fact>
    Public Sub EventsTooLargeForOneDatagramTogetherGoOutInTwo()
        ' under the default packet limit, in an AppDomain of its own
        Dim folder As String = Path.Combine(Path.GetTempPath(), "SystemSvcEvents-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Using events As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            events.Client.ReceiveTimeout = 10000
            Dim domain As AppDomain = EventsDomain("SystemSvcEvents", folder, events)
            Try
                domain.DoCallBack(AddressOf SendTwoNamesOf40000Bytes)
                Dim sender As New IPEndPoint(IPAddress.Any, 0)
                Assert.Equal("1", XElement.Parse(System.Text.Encoding.UTF8.GetString(events.Receive(sender))).<ZoneEvent>.Single().@ID)
                Assert.Equal("2", XElement.Parse(System.Text.Encoding.UTF8.GetString(events.Receive(sender))).<ZoneEvent>.Single().@ID)
                domain.DoCallBack(AddressOf CloseManager)
            Finally
                AppDomain.Unload(domain)
            End Try
        End Using
        Directory.Delete(folder, True)
    End Sub

    Private Shared Manager As NotificationManager

    Private Shared Sub SendTwoNamesOf40000Bytes()
        Manager = New NotificationManager
        Dim names As CTNotificationEvent() = {New CTNotificationEvent(1, LanraLorCategoryEnum.Zone, "Name", New String("é"c, 20000)),
                                              New CTNotificationEvent(2, LanraLorCategoryEnum.Zone, "Name", New String("é"c, 20000))}
        Manager.AddSystemEventHandler(names(0))
        Manager.AddSystemEventHandler(names(1))
    End Sub

    Private Shared Sub CloseManager()
        Manager.Close()
    End Sub
End Class

''' <summary>
''' The service's gate (IsAppReadyAndLicenseValid) in an AppDomain of its own whose licence is
''' recorded as installed 31 days ago.
''' </summary>
<Collection("Music services")>
Public Class SystemSvcLicenceTests
    <Fact>
    Public Sub NothingIsServedBeforeTheStartOrAfterTheEvaluation()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "SystemSvcLicence-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Using events As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim domain As AppDomain = EventsDomain("SystemSvcLicence", folder, events)
            Try
                Dim gate As SystemSvcGateInDomain = CType(domain.CreateInstanceAndUnwrap(GetType(SystemSvcGateInDomain).Assembly.FullName, GetType(SystemSvcGateInDomain).FullName), SystemSvcGateInDomain)
                ' served before the start / after the start with the evaluation over / once the licence is valid again
                Assert.Equal({False, False, True}, gate.Calls(Path.Combine(folder, "License.xml")))
            Finally
                AppDomain.Unload(domain)
            End Try
        End Using
        Directory.Delete(folder, True)
    End Sub
End Class

Public Class SystemSvcGateInDomain
    Inherits MarshalByRefObject

    Private Shared Sub Install(ByVal licenseFile As String, ByVal day As Date)
        File.WriteAllText(licenseFile, String.Format("<License InstallDate=""{0:yyyy-MM-dd}"" SerialNumber="""" ActivationKey="""" User=""test"" />", day))
    End Sub

    Public Function Calls(ByVal licenseFile As String) As Boolean()
        Install(licenseFile, Date.Today.AddDays(-31))
        Dim demo As New Devices.AVMatrixSwitch.LanraLorDemo(Devices.BaseObjects.BaseGlobals.RootObj)
        demo.Init()
        Devices.AVMatrixSwitch.CurrentMatrix.Matrix = demo
        Dim svc As New SystemSvc
        Dim served As New List(Of Boolean)
        served.Add(svc.GetZoneInfo(0) IsNot Nothing)
        LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized = True
        served.Add(svc.GetZoneInfo(0) IsNot Nothing)
        Install(licenseFile, Date.Today)
        served.Add(svc.GetZoneInfo(0) IsNot Nothing)
        svc.Close()
        Return served.ToArray()
    End Function
End Class

''' <summary>
''' The service program (LanraLor.exe, its fixed ports) in a folder of its own: each start ends
''' with Enter, after which its data/config.xml is read.
''' </summary>
''' <summary>
''' An AppDomain of its own whose config file points ApplicationDataPath at folder and the event
''' notifications at the UDP port of events.
''' </summary>
Friend Module SystemSvcDomain
    Public Function EventsDomain(ByVal name As String, ByVal folder As String, ByVal events As UdpClient) As AppDomain
        Dim config As String = Path.Combine(folder, "service.config")
        Call <configuration><appSettings>
                 <add key="ApplicationDataPath" value=<%= folder %>/>
                 <add key="MulticastGroupIPAddress" value="127.0.0.1"/>
                 <add key="MulticastGroupPortNumber" value=<%= CStr(CType(events.Client.LocalEndPoint, IPEndPoint).Port) %>/>
             </appSettings></configuration>.Save(config)
        Return AppDomain.CreateDomain(name, Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
    End Function
End Module

Friend Module SavedConfig
    Private ReadOnly Wcf As New ChannelFactory(Of ISystemSvc)(New BasicHttpBinding(), New EndpointAddress("http://127.0.0.1:8731/BelnoVio/SystemSvc/Basic"))

    Public Function Svc() As ISystemSvc
        Return Wcf.CreateChannel()
    End Function

    ''' <summary>A Remoting client of the service.</summary>
    Public Function Client(Of T)(ByVal uri As String) As T
        Return RemoteObjectsServer.ClientAt(Of T)("http://127.0.0.1:7007/" & uri)
    End Function

    ''' <summary>Starts the service in the folder, makes the change once it is up, stops it with Enter and returns config.xml.</summary>
    Public Function After(ByVal folder As String, ByVal change As Action) As String
        Using service As Process = ServiceProgram.Start(ServiceProgram.Exe, folder)
            Try
                Dim deadline As Date = Now.AddSeconds(60)
                Do
                    Try
                        If Svc().GetApplicationInfo().AppInitialized Then Exit Do
                    Catch ex As CommunicationException
                    End Try
                    Threading.Thread.Sleep(500)
                Loop While Now < deadline
                change()
                service.StandardInput.WriteLine()
                Assert.True(service.WaitForExit(30000))
            Finally
                If Not service.HasExited Then service.Kill()
            End Try
        End Using
        Return File.ReadAllText(Directory.GetFiles(Path.Combine(folder, "data")).Single(Function(f) Path.GetFileName(f).ToLowerInvariant() = "config.xml"))
    End Function

    ''' <summary>A new folder whose service has had the Demo matrix chosen, as setup chooses it.</summary>
    Public Function DemoFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "LanraLorSaved" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "data"))
        After(folder, Sub() Client(Of Remote.iSettings)("RemoteSettingsObject.soap").Controller = New Remote.ControllerSettings With {.Type = Remote.ControllerTypeEnum.LanraLorDemo})
        Return folder
    End Function
End Module

Public Class SystemSvcSavesTests
    <Fact>
    Public Sub AZoneRenamedThroughTheServiceIsInConfigAfterTheStop()
        Dim folder As String = SavedConfig.DemoFolder()
        Assert.Contains("<Name>Den</Name>", SavedConfig.After(folder, Sub() SavedConfig.Svc().SetZoneName(3, "Den")))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub WakeupItemsAddedOverRestartsReadBackAndAStartAddsNoWakeupList()
        Dim folder As String = SavedConfig.DemoFolder()
        Dim item As New WakeupScheduleItem With {.Name = "Weekdays", .Enabled = True, .DaysOfTheWeek = 31, .StartTime = New TimeSetting With {.Hour = 6}}
        Dim first As String = SavedConfig.After(folder, Sub() SavedConfig.Svc().AddZoneWakeupScheduleItem(6, item))
        item.Name = "Weekend"
        Dim second As String = SavedConfig.After(folder, Sub() SavedConfig.Svc().AddZoneWakeupScheduleItem(6, item))
        Dim names As String() = Nothing
        SavedConfig.After(folder, Sub() names = SavedConfig.Svc().GetZoneWakeupSchedule(6).Select(Function(i) i.Name).ToArray())
        Assert.Equal({"Weekdays", "Weekend"}, names)
        ' each zone and group keeps the one wake-up list it was saved with
        Assert.Equal(System.Text.RegularExpressions.Regex.Matches(first, "<Schedule2\b").Count, System.Text.RegularExpressions.Regex.Matches(second, "<Schedule2\b").Count)
        Directory.Delete(folder, True)
    End Sub
End Class
