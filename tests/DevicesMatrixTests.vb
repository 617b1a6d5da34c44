Imports System.IO
Imports Devices.AVMatrixSwitch
Imports Devices.BaseObjects
Imports Xunit

''' <summary>
''' The matrix jobs share the one object tree (BaseGlobals.RootObj), so they run one at a time.
''' </summary>
<CollectionDefinition("Devices object tree", DisableParallelization:=True)>
Public Class DevicesObjectTreeCollection
End Class

''' <summary>
''' There is no constructor here: the test builds its own demo, because it has to dispose it part
''' way through.
''' </summary>
<Collection("Devices object tree")>
Public Class DevicesConfigurationTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Whatever matrix the load left as current is disposed and cleared, so the next class does
        ' not start with one.
        If CurrentMatrix.Matrix IsNot Nothing Then CurrentMatrix.Matrix.Dispose()
        CurrentMatrix.Matrix = Nothing
    End Sub

    <Fact>
    Public Sub ASavedDemoMatrixComesBackAfterARestart()
        ' The save writes under this folder, so it has to exist first.
        Directory.CreateDirectory(Configuration.ConfigurationManager.AppSettings("ApplicationDataPath"))
        Dim demo As New LanraLorDemo(BaseGlobals.RootObj)
        demo.Init()
        demo.Zones(2).DisplayName.Value = "Library"
        demo.Sources(6).DisplayName.Value = "Turntable"
        Devices.Config.XmlConfig.SaveXMLConfigurationToFile()

        ' A restart: the tree is gone and the root has a new GUID.
        demo.Dispose()
        ' Giving the root a new GUID makes the load work without the saved root GUID matching.
        BaseGlobals.RootObj.GUID = Guid.NewGuid()
        Devices.Config.XmlConfig.LoadXMLConfigurationFromFile()

        Dim loaded As AVMatrixSwitchBase = CurrentMatrix.Matrix
        Assert.IsType(Of LanraLorDemo)(loaded)
        Assert.NotSame(demo, loaded)
        ' The defaults come back along with the edits: 12 zones, 9 sources, the unchanged zone 0
        ' as "Kitchen", and source 0 as a WMP source.
        Assert.Equal(12, loaded.NumberOfZones.Value)
        Assert.Equal(9, loaded.NumberOfSources.Value)
        Assert.Equal("Library", loaded.Zones(2).DisplayName.Value)
        Assert.Equal("Kitchen", loaded.Zones(0).DisplayName.Value)
        Assert.Equal("Turntable", loaded.Sources(6).DisplayName.Value)
        Assert.IsType(Of AVSource_WMP)(loaded.Sources(0))
    End Sub
End Class

<Collection("Devices object tree")>
Public Class DevicesDemoZoneTests
    Implements IDisposable

    Private ReadOnly demo As New LanraLorDemo(BaseGlobals.RootObj)

    Public Sub New()
        demo.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        demo.Dispose()
    End Sub

    <Fact>
    Public Sub PowerVolumeAndSourceChangeTheZone()
        Dim zone As AVZone = demo.Zones(3)
        zone.Power.Value = True
        zone.Volume.Value = 35
        zone.Source.Value = 2
        Assert.True(zone.Power.Value)
        Assert.Equal(35, zone.Volume.Value)
        Assert.Equal(2, zone.Source.Value)
        ' Source 2 counts as active while a powered zone selects it.
        Assert.True(demo.IsActiveSource(2))

        ' "All Off" is sent through ChangeProperty on index 0; it powers zone 3 off, and source 2
        ' is then no longer active.
        demo.ChangeProperty(0, "All Off", "", ChangedByEnum.Program)
        Assert.False(zone.Power.Value)
        Assert.False(demo.IsActiveSource(2))
    End Sub

    <Fact>
    Public Sub VolumeAboveTheZoneMaximumIsHeldAtIt()
        Dim zone As AVZone = demo.Zones(1)
        zone.MaxVolume.Value = 60
        ' 75 is above the zone's maximum of 60, so the stored volume is 60.
        zone.Volume.Value = 75
        Assert.Equal(60, zone.Volume.Value)
    End Sub

    <Fact>
    Public Sub AZoneOfAnotherMatrixLeavesThisMatrixsPlayerPlaying()
        ' A second demo is built on the same root; Finally disposes it even when an assertion
        ' fails.
        Dim other As New LanraLorDemo(BaseGlobals.RootObj)
        other.Init()
        Try
            Dim player As AVSource_AudioPlayer = CType(demo.Sources(1), AVSource_AudioPlayer)
            demo.Zones(3).Source.Value = 1
            demo.Zones(3).Power.Value = True
            Assert.False(player.IsPoweredDown)

            ' Switching the other matrix's zone 3 on and off must not power down this demo's
            ' player for source 1.
            other.Zones(3).Power.Value = True
            other.Zones(3).Power.Value = False
            Assert.False(player.IsPoweredDown)
        Finally
            other.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AZoneGroupTurnedOnGivesItsMuteToItsZonesAndTellsTheSleepTimeLeft()
        Dim group As MultiZoneGroup = demo.AddZoneGroup("Downstairs")
        group.AddZoneToZoneGroup(4, 0, False, False)
        demo.Zones(4).Mute.Value = True

        group.Power.Value = True
        Assert.Equal(group.ZoneGroupID.Value, demo.Zones(4).ZoneGroupID.Value)
        ' Zone 4 was muted before the group was powered on, and now it is not.
        Assert.False(demo.Zones(4).Mute.Value)

        group.SleepDelay.Value = 90
        ' The range 85 to 90 allows for a little time passing between setting 90 and reading what
        ' is left.
        Assert.InRange(group.SleepEventSchedule(), 85, 90)
    End Sub
End Class
