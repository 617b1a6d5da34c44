' Runtime control and status contract for zones, sources and zone groups. Most members take an ID
' plus a ZoneGroup flag that says whether the ID names a zone or a zone group, so one
' parameterized property serves both. Status comes back as lists or info objects, and groups are
' built by creating one and then adding zones, each with a volume offset and a master flag.
Imports System.Collections
Imports Remote.Sources

Public Interface iSysInfo
  Function GetApplicationStatus() As AppStatus
  Function GetSystemInfo() As SystemInfo
  Function GetZoneInfo() As ArrayList
  Function GetSourceInfo() As ArrayList
  Function GetZoneGroupInfo() As ArrayList

  Sub PowerAllZones(ByVal Power As Boolean, ByVal Delay As Int32)

  ''' <summary>
  ''' As the Default property, indexing the object directly reaches Power. The sleep delay is an
  ''' index argument, so it must be supplied on reads as well as writes.
  ''' </summary>
  Default Property Power(ByVal ZoneOrZoneGroupID As Int32, ByVal ZoneGroup As Boolean, ByVal SleepDelayInSeconds As Int32) As Boolean
  Property Source(ByVal ZoneOrZoneGroupID As Int32, ByVal ZoneGroup As Boolean) As Int32
  Property Volume(ByVal ZoneOrZoneGroupID As Int32, ByVal ZoneGroup As Boolean) As Int32
  ''' <summary>
  ''' Steps volume up or down instead of setting an absolute level.
  ''' </summary>
  Sub AdjustVolume(ByVal ZoneOrZoneGroupID As Int32, ByVal ZoneGroup As Boolean, ByVal Up As Boolean)
  Property Mute(ByVal ZoneOrZoneGroupID As Int32, ByVal ZoneGroup As Boolean) As Boolean
  Property Wakeup(ByVal ZoneOrZoneGroupID As Int32, ByVal ZoneGroup As Boolean) As Schedule()

  Sub Refresh(ByVal ZoneOrZoneGroupID As Int32, ByVal ZoneGroup As Boolean)

  ''' <summary>
  ''' These keypad and mode flags take a zone ID only, with no zone group form.
  ''' </summary>
  Property DND(ByVal zoneID As Int32) As Boolean
  Property PartyMode(ByVal zoneID As Int32) As Boolean
  Property Master(ByVal ZoneID As Int32) As Boolean
  Property LockKeypad(ByVal zoneID As Int32) As Boolean
  Sub SimulateKeypadPress(ByVal zoneID As Int32, ByVal key As Integer)

    Function GetZoneGroupInfoByID(ByVal ZoneGroupID As Int32) As ZoneGroupInfo
  ''' <summary>
  ''' The returned ZoneGroupInfo carries the group that AddZoneToZoneGroup and RemoveZoneGroup then
  ''' act on.
  ''' </summary>
  Function AddZoneGroup(ByVal zoneGroupName As String) As ZoneGroupInfo
  Sub RemoveZoneGroup(ByVal zoneGroupID As Int32)
  Sub AddZoneToZoneGroup(ByVal zoneGroupID As Int32, ByVal zoneID As Int32, ByVal VolumeOffset As Int32, ByVal Master As Boolean)
  Sub RemoveZoneFromZoneGroup(ByVal zoneGroupID As Int32, ByVal zoneID As Int32)

    ''' <summary>
    ''' Shuffle, repeat, sharing and lock are keyed by source rather than zone.
    ''' </summary>
    Property ShuffleMode(ByVal SourceID As Integer) As Boolean
    Property RepeatMode(ByVal SourceID As Integer) As Boolean

    ReadOnly Property IsSourceShared(ByVal SourceID As Integer) As Boolean
    ReadOnly Property GetSourceLock(ByVal SourceID As Integer) As Integer

    Sub iPodEject()

End Interface
