Imports System.IO
Imports Devices.AVMatrixSwitch
Imports Xunit

''' <summary>
''' Russound keypads through a Russound matrix driven over the Barix TCP path (the test holds the
''' device end): the peripheral events the matrix raises from RNET frames browse the LanraLor
''' playlists, show them on the keypad display (the RNET broadcast display frame) and play them,
''' through the system service, in an AppDomain of its own whose current matrix is the Russound.
''' </summary>
<Collection("Music services")>
Public Class RussoundKeypadTests

    Private Const [Next] As Byte = 14, Previous As Byte = 15, Pause As Byte = 30, Plus As Byte = 47, Minus As Byte = 48

    ''' <summary>A peripheral event frame from the peripheral of source 1 (ID 0).</summary>
    Private Shared Sub Press(ByVal device As GatewayEnd, ByVal code As Byte)
        Dim frame As Byte() = {&HF0, 0, &H7D, 0, 0, 0, &H7F, 5, 2, 1, 0, 2, 1, 0, code, 0, 0, 0, 0, 0, 1, 0, &HF7}
        frame(21) = CByte((frame.Take(21).Sum(Function(b) CInt(b)) + 21) And &H7F)
        device.Send(frame)
    End Sub

    ''' <summary>The text of the next display frame (RNET broadcast) the driver sends.</summary>
    Private Shared Function DisplayText(ByVal device As GatewayEnd) As String
        Do
            Dim frame As Byte() = device.ReadUntil(&HF7)
            If frame.Length > 24 AndAlso frame(1) = &H7D AndAlso frame(3) = &H79 Then
                Assert.Equal(&H1E, frame(22))
                Return Text.Encoding.ASCII.GetString(frame, 23, Array.IndexOf(frame, CByte(0), 23) - 23)
            End If
        Loop
    End Function

    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(10)
        Do Until condition() OrElse Now > until
            Threading.Thread.Sleep(50)
        Loop
        Assert.True(condition())
    End Sub

    ''' <summary>Silence (8 kHz, 8 bit, mono), tagged: long enough to be still playing.</summary>
    Private Shared Sub MakeWav(ByVal file As String, ByVal title As String, ByVal album As String, ByVal track As Integer)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Dim samples As Integer = 8000 * 60
        Using w As New BinaryWriter(IO.File.Create(file))
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + samples)
            w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : w.Write(16)
            w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(8000) : w.Write(8000) : w.Write(CShort(1)) : w.Write(CShort(8))
            w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(samples)
            w.Write(Enumerable.Repeat(CByte(128), samples).ToArray())
        End Using
        Using f As TagLib.File = TagLib.File.Create(file)
            Dim tag As TagLib.Tag = f.GetTag(TagLib.TagTypes.Id3v2, True)
            tag.Title = title
            tag.Album = album
            tag.Performers = {"The Band"}
            tag.Track = CUInt(track)
            f.Save()
        End Using
    End Sub

    <Fact>
    Public Sub PlusAndMinusBrowsePlaylistsOnTheDisplayAndPausePlaysTheOneShown()
        Dim folder As String = MediaTestFiles.NewFolder("russoundkeypad")
        Dim music As String = Path.Combine(folder, "Music")
        MakeWav(Path.Combine(music, "Blue", "01.wav"), "Morning", "Blue", 1)
        MakeWav(Path.Combine(music, "Blue", "02.wav"), "Noon", "Blue", 2)
        MakeWav(Path.Combine(music, "Green", "01.wav"), "Evening", "Green", 1)
        Dim config As String = Path.Combine(folder, "keypad.config")
        Call <configuration>
                 <configSections>
                     <section name="LanraLorDecoders" type="Devices.MediaPlayer.Configuration.DecoderSection, Devices"/>
                 </configSections>
                 <LanraLorDecoders>
                     <add name="WAV Files" extension="wav" mediaPlayer="BassPlayer"/>
                 </LanraLorDecoders>
                 <appSettings>
                     <add key="ApplicationDataPath" value=<%= folder %>/>
                     <add key="WMPMediaFolder" value=<%= music %>/>
                     <add key="BarixSerialTcpPort" value=<%= System.Configuration.ConfigurationManager.AppSettings("BarixSerialTcpPort") %>/>
                 </appSettings>
             </configuration>.Save(config)
        Devices.WMPInterface.AlbumArtworkCache.Close()
        Dim domain As AppDomain = AppDomain.CreateDomain("RussoundKeypadTests", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
        Try
            Using device As New GatewayEnd()
                Dim host As RussoundKeypadHost = CType(domain.CreateInstanceAndUnwrap(GetType(RussoundKeypadHost).Assembly.FullName, GetType(RussoundKeypadHost).FullName), RussoundKeypadHost)
                host.AddPlaylist("Green songs", "Green")
                host.AddPlaylist("Blue songs", "Blue")
                host.Start()
                Try
                    device.Accept()
                    ' zone 1 listens to the player, with the Green album queued
                    host.PlayAlbum("Green")

                    ' playlists in name order, both ways round
                    Press(device, Plus)
                    Assert.Equal("Blue songs", DisplayText(device))
                    Press(device, Minus)
                    Assert.Equal("Green songs", DisplayText(device))
                    Press(device, Plus)
                    Assert.Equal("Blue songs", DisplayText(device))

                    ' Pause plays the playlist shown; Next and Previous step through it
                    Press(device, Pause)
                    WaitFor(Function() host.Queue().OrderBy(Function(n) n).SequenceEqual({"Morning", "Noon"}))
                    Dim queue As String() = host.Queue()
                    WaitFor(Function() host.Song() = queue(0))
                    Press(device, [Next])
                    WaitFor(Function() host.Song() = queue(1))
                    Press(device, Previous)
                    WaitFor(Function() host.Song() = queue(0))

                    ' with no playlist shown Pause pauses and the display says so
                    Press(device, Pause)
                    Do
                    Loop Until DisplayText(device) = "Paused"
                    Assert.Equal(Remote.NowPlayingStatusEnum.Paused, host.Status())
                Finally
                    host.Close()
                End Try
            End Using
        Finally
            MusicServicesDomain.Unload(domain)
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class

''' <summary>The service's side: the Russound matrix with a player as source 1, the system service, the Russound keypad handler and the generic keypad menus, as MainApp joins them.</summary>
Public Class RussoundKeypadHost
    Inherits MarshalByRefObject

    Private Matrix As Russound_CAV_6_6
    Private Svc As BelnoVio.SystemSvc
    Private Keypad As LanraLor.Keypads.Russound.RussoundKeypad
    Private ReadOnly Saved As New List(Of BelnoVio.CTPlaylistInfo)

    Public Sub Start()
        Matrix = New Russound_CAV_6_6(Devices.BaseObjects.BaseGlobals.RootObj)
        Matrix.BarixIPAddress.Value = "127.0.0.1"
        Matrix.BarixPort.Value = True
        Matrix.Init()
        Matrix.Sources(0).SourceType.Value = SourceTypeDef.WMPDevice
        CType(Matrix.Sources(0), AVSource_WMP).AudioDriver.Value = CStr(New Devices.WMPInterface.AudioDevices().GetList(0))
        CurrentMatrix.Matrix = Matrix
        ApplicationGlobals.Globals.glbRadioDB = New RadioLibrary.Radio.RadioDataBase
        Svc = New BelnoVio.SystemSvc
        ApplicationGlobals.Globals.glbWCFSvc = Svc
        Dim services As New Remote.MusicServices.MSManager
        services.LoadMusicServicesConfig()
        LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized = True
        Keypad = New LanraLor.Keypads.Russound.RussoundKeypad
        ' the generic keypad menus run beside it, on the same matrix
        ApplicationGlobals.Globals.glbRefreshKeypadTimer = New System.Timers.Timer(ApplicationGlobals.Globals.glbRefreshKeypadInterval)
        AddHandler ApplicationGlobals.Globals.glbRefreshKeypadTimer.Elapsed, AddressOf LanraLor.Keypads.Base.Keypad.RefreshKeypadTimerElapsed
        LanraLor.Keypads.Base.Keypad.BuildKeypadList(Matrix)
        AddHandler AVMatrixSwitchBase.NotifyKeypadEvent, AddressOf LanraLor.Keypads.Base.Keypad.KeypadEventHandler
    End Sub

    Private Function Child(ByVal collection As BelnoVio.MediaItem2, ByVal name As String) As BelnoVio.MediaItem2
        Return Svc.GetMediaCollection2(collection.MediaItems.First(Function(m) m.Name = name).ID, 0, 50, Nothing)
    End Function

    ''' <summary>Plays the album in zone 1 (source 1).</summary>
    Public Sub PlayAlbum(ByVal album As String)
        Svc.SetZonePower(0, True)
        Svc.SetZoneSource(0, 0)
        Dim library As BelnoVio.MediaItem2 = Child(Svc.GetMusicServicesForZone2(0), "Windows Music")
        Svc.PlayMediaCollectionOrItem2(0, Child(Child(library, "Albums"), album).ID, Nothing, Remote.AddToQueueEnum.ReplaceAndPlayNow)
    End Sub

    ''' <summary>
    ''' Writes a LanraLor playlist of one album into the playlists folder (the machine's) before the
    ''' service reads it.
    ''' </summary>
    Public Sub AddPlaylist(ByVal name As String, ByVal album As String)
        Dim info As New BelnoVio.CTPlaylistInfo With {.PlaylistID = Guid.NewGuid.ToString, .Name = name}
        Dim folder As String = CStr(GetType(BelnoVio.CTPlaylists).GetField("PlaylistPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
        Call <LanraLorPlaylist ID=<%= info.PlaylistID %> Name=<%= name %> Shuffle="False" Repeat="0" Dynamic="False">
                 <Selection LibID=<%= Devices.WMPInterface.MediaLibrary.WindowsLibraryID %> MediaType=<%= CInt(Remote.MediaItemTypeEnum.WM) %>
                     SelectionType=<%= CInt(Remote.MediaLibrarySelectionEnum.ByAlbum) %>>
                     <Album><%= album %></Album>
                 </Selection>
             </LanraLorPlaylist>.Save(folder & "\" & info.PlaylistID & ".ctp")
        Saved.Add(info)
    End Sub

    Public Function Queue() As String()
        Return Svc.GetCurrentQueue2(0, 0, 10).MediaItems.Select(Function(m) m.Name).ToArray()
    End Function

    Public Function Song() As String
        Dim playing As BelnoVio.NowPlayingMediaItem2 = Svc.GetCurrentSong2(0)
        Return If(playing.MediaItem Is Nothing, Nothing, playing.MediaItem.Name)
    End Function

    Public Function Status() As Remote.NowPlayingStatusEnum
        Return CType(Svc.GetCurrentSong2(0).Status, Remote.NowPlayingStatusEnum)
    End Function

    Public Sub Close()
        ApplicationGlobals.Globals.glbRefreshKeypadTimer.Stop()
        Keypad.Close()
        Svc.StopSong(0)
        ' the playlists folder is the machine's
        For Each info As BelnoVio.CTPlaylistInfo In Saved
            Svc.DeleteLanraLorPlaylist(info)
        Next
        Svc.Close()
        Matrix.Close()
        Matrix.Dispose()
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
