Imports System.IO
Imports Devices.AVMatrixSwitch
Imports Devices.BaseObjects
Imports Remote
Imports Xunit

''' <summary>
''' Joins the collection that DevicesMatrixTests.vb defines with parallelization off, so these tests
''' never run while another class is using BaseGlobals.RootObj.
''' </summary>
<Collection("Devices object tree")>
Public Class ExstreamerOutputTests
    Implements IDisposable

    Private ReadOnly demo As New LanraLorDemo(BaseGlobals.RootObj)
    Private ReadOnly device As New StandInDevices.ExstreamerDevice

    Public Sub New()
        demo.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        demo.Sources(4).Close()
        demo.Dispose()
        device.Dispose()
    End Sub

    <Fact>
    Public Sub AQueuedSongIsStreamedToTheExstreamerAndControlledOverItsCommandPort()
        demo.Sources(4).SourceType.Value = SourceTypeDef.BarixExstreamer
        ' Setting SourceType puts an AVSource_Exstreamer at Sources(4), so the source must be read
        ' again after the change for this cast to succeed.
        Dim ex As AVSource_Exstreamer = DirectCast(demo.Sources(4), AVSource_Exstreamer)
        ex.TCPCommandPort.Value = device.CommandPort
        ex.TCPStreamingPort.Value = device.StreamPort
        ex.IPAddress.Value = "127.0.0.1"
        ' Once the command port, the stream port and the address are set, the source reports
        ' "Open".
        Assert.Equal("Open", ex.Status.Value)

        ' the source's top volume is the player's top volume
        ex.SrcVolume.Value = 20
        ' The volume reaches the device as the command "v=20".
        WaitFor(Function() device.Commands().Contains("v=20"))

        ' A GUID in "N" format makes the file name unique, so runs cannot collide on a temp file.
        Dim song As String = Path.Combine(Path.GetTempPath(), "exsong-" & Guid.NewGuid.ToString("N") & ".mp3")
        ' The file holds 3000 bytes cycling 0 to 250 (byte 251 is 0 again); StreamedBytes must
        ' later equal 3000, so the whole file has to reach the stream port.
        File.WriteAllBytes(song, Enumerable.Range(0, 3000).Select(Function(i) CByte(i Mod 251)).ToArray())
        Dim player As Devices.MediaPlayer.Player = ex.Player
        ' One song is in the folder album, and the call is expected to return 1.
        Assert.Equal(1, player.AddToNowPlayingList(SyncFolderAlbum(song), False, True))
        WaitFor(Function() device.StreamedBytes = 3000 AndAlso player.IsSongPlaying)
        ' The pause gives any extra command time to arrive before the list is compared as a whole,
        ' so an unexpected fourth command would fail the test.
        Threading.Thread.Sleep(300)
        Assert.Equal({"v=20", "c=2", "c=44"}, device.Commands())
        Assert.Equal(NowPlayingStatusEnum.Playing, player.PlayerStatus)

        player.PauseMusic()
        player.PlayMusic()
        ' Pausing and playing each add one command, which brings the total from 3 to 5.
        WaitFor(Function() device.Commands().Length = 5)
        Assert.Equal({"c=3", "c=1"}, device.Commands().Skip(3))

        ' the song lasts 5 seconds by the library; then the queue has ended
        WaitFor(Function() player.Title Is Nothing, 15)
        Assert.False(player.IsSongPlaying)
    End Sub
End Class

<Collection("Devices object tree")>
Public Class BitwiseTriggerTests
    Implements IDisposable

    Private ReadOnly demo As New LanraLorDemo(BaseGlobals.RootObj)
    ''' <summary>
    ''' This is created inside the test, so Dispose has to allow for it still being Nothing.
    ''' </summary>
    Private device As StandInDevices.BitwiseBcxDevice
    Private ReadOnly service As New Devices.BitwiseService
    Private ReadOnly manager As New Devices.BitwiseEventManager

    Public Sub New()
        demo.Init()
        ' These instances go into the application globals so that code reaching the service and
        ' the event manager through them uses these ones; Dispose clears them first.
        ApplicationGlobals.Globals.glbBitwiseSvc = service
        ApplicationGlobals.Globals.glbBitwiseEventMgr = manager
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ApplicationGlobals.Globals.glbBitwiseSvc = Nothing
        ApplicationGlobals.Globals.glbBitwiseEventMgr = Nothing
        manager.ConfigChanged = False
        service.Close()
        If device IsNot Nothing Then device.Dispose()
        demo.Dispose()
    End Sub

    <Fact>
    Public Sub ADiscoveredControllerRunsTheMacrosSetForAZonesEvents()
        ' a discovery that no controller answers does not stop the next one
        service.Discover()
        device = New StandInDevices.BitwiseBcxDevice("BCX-0A1B", "00-04-A3-00-0A-1B", 30303, "Lights on", "Shades down")
        service.Discover()
        WaitFor(Function() service.GetAvailableBCX().Count = 1)
        Dim bcx As Bitwise.BCX = service.GetBCXListByID(device.MACAddress)
        Assert.Equal("BCX-0A1B", bcx.Name)
        Assert.Equal({"Lights on", "Shades down"}, bcx.Macros.Cast(Of Bitwise.BCXMacro).Select(Function(m) m.Name))
        Assert.Equal({1, 2}, bcx.Macros.Cast(Of Bitwise.BCXMacro).Select(Function(m) m.Index))

        Dim zone As AVZone = demo.Zones(5)
        ' Two events are set for zone 5: power on runs macro 1, and a volume change runs macro 2
        ' with VarID 3.
        For Each e As Bitwise.BitwiseEvent In {
                New Bitwise.BitwiseEvent With {.BcxID = bcx.MACAddress, .ZoneEventType = Bitwise.BitwiseEventTypeEnum.ZoneOn, .ZoneOrSourceID = zone.ZoneID.Value, .MacroNum = 1},
                New Bitwise.BitwiseEvent With {.BcxID = bcx.MACAddress, .ZoneEventType = Bitwise.BitwiseEventTypeEnum.VolumeChanged, .ZoneOrSourceID = zone.ZoneID.Value, .MacroNum = 2, .VarID = 3}}
            manager.AddOrUpdateBitwiseEvent(e)
        Next
        Dim before As Integer = device.Commands().Length

        zone.Power.Value = True
        zone.Volume.Value = 55
        ' another zone has no macros
        demo.Zones(6).Power.Value = True

        WaitFor(Function() device.Commands().Length = before + 3)
        Dim sent As String() = device.Commands().Skip(before).ToArray()
        ' Sorting makes the check independent of arrival order; the one order that matters is
        ' checked on the next line. The 55 is the zone volume set above.
        Assert.Equal({"bwc:macro:1:", "bwc:macro:2:", "bwc:set:state:60:55:"}, sent.OrderBy(Function(c) c))
        ' the volume is in the controller's variable before the volume macro runs
        Assert.True(Array.IndexOf(sent, "bwc:set:state:60:55:") < Array.IndexOf(sent, "bwc:macro:2:"))
        ' A query with All returns every event of the zone, so removing them leaves none behind
        ' for the source checks.
        For Each e As Bitwise.BitwiseEvent In manager.GetBitwiseEventsByTypeAndZoneID(Bitwise.BitwiseEventTypeEnum.All, zone.ZoneID.Value)
            manager.RemoveBitwiseEvent(e)
        Next

        ' A source's macros: the all-events query finds both, a one-type query only its own.
        For Each t In {Bitwise.BitwiseEventTypeEnum.SourceActive, Bitwise.BitwiseEventTypeEnum.SourceChanged}
            manager.AddOrUpdateBitwiseEvent(New Bitwise.BitwiseEvent With {.BcxID = bcx.MACAddress, .ZoneEventType = t, .ZoneOrSourceID = 7, .MacroNum = 1})
        Next
        Assert.Equal(2, manager.GetBitwiseEventsByTypeAndSourceID(Bitwise.BitwiseEventTypeEnum.All, 7).Count)
        Assert.Equal(1, manager.GetBitwiseEventsByTypeAndSourceID(Bitwise.BitwiseEventTypeEnum.SourceActive, 7).Count)

        ' An entry of the saved file that can't be read is skipped; the ones after it still load.
        Dim config As String = FileIO.SpecialDirectories.AllUsersApplicationData & "\Bitwise Controls\BitwiseConfig.xml"
        Dim entry As String = "<BitwiseEvent Enabled=""True"" BCXID=""" & bcx.MACAddress & """ ZoneEventType=""{0}"" ZoneID=""9"" MacroID=""1"" VarID=""0"" />"
        ' Three entries are written for zone 9 and one is unreadable, so two are expected after
        ' the load.
        File.WriteAllText(config, "<BitwiseEvents>" & String.Format(entry, "ZoneOn") & String.Format(entry, "Sleep") & String.Format(entry, "MuteOn") & "</BitwiseEvents>")
        manager.LoadConfig()
        Assert.Equal(2, manager.GetBitwiseEventsByTypeAndZoneID(Bitwise.BitwiseEventTypeEnum.All, 9).Count)
        File.Delete(config)
        manager.LoadConfig()
    End Sub
End Class

<Collection("Devices object tree")>
Public Class UsbKeypadHubDetectionTests
    <Fact>
    Public Sub WithNoHubPluggedInNoneIsFoundAndTheWatcherStartsAndStops()
        ' With no hub attached, discovery returns an empty list. The test passes as long as
        ' neither the watcher's Init nor its Close throws.
        Assert.Empty(Devices.LanraLorKeypadHub.DiscoverUSBxHubs())
        Dim watcher As New Devices.USBDeviceManager
        watcher.Init()
        Threading.Thread.Sleep(300)
        watcher.Close()
    End Sub
End Class
