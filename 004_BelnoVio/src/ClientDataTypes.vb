' Declares the data-contract classes that carry playlist, zone, source, schedule, system and
' application state between service and client; each class is only private fields behind plain
' get/set properties, with no validation or behaviour. Every class uses the same contract
' namespace and every property carries DataMember, so DataContractSerializer reads and writes each
' value through its property accessors under the property's name, not the field's. The objects
' nest: WakeupScheduleItem holds two TimeSetting values, SystemInfo holds two SettingsRange
' values, and ZoneInfo holds lists of WakeupScheduleItem and ZoneGroupItem, so one ZoneInfo
' serializes as a small tree. References and lists left unset stay Nothing and are written as nil
' elements.
Imports System.Xml.Serialization
Imports System.Runtime
Imports System.Runtime.Serialization

''' <summary>
''' Describes one playlist. The namespace string must stay identical across all these contracts: a
''' type whose namespace changes on one side no longer matches the elements the other side writes,
''' and its members are not read.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class CTPlaylistInfo
    Private prvPlaylistID As String
    ''' <summary>
    ''' No Name or Order is given, so the element is named PlaylistID after the property, and
    ''' members are written in alphabetical order rather than declaration order; renaming a property
    ''' renames its element on the wire.
    ''' </summary>
    <DataMember()> _
    Public Property PlaylistID() As String
        Get
            Return Me.prvPlaylistID
        End Get
        Set(ByVal value As String)
            Me.prvPlaylistID = value
        End Set
    End Property

    Private prvName As String
    <DataMember()> _
    Public Property Name() As String
        Get
            Return Me.prvName
        End Get
        Set(ByVal value As String)
            Me.prvName = value
        End Set
    End Property

    Private prvShuffle As Boolean
    ''' <summary>
    ''' The element is ShuffleMode, after the property; the backing field name prvShuffle never
    ''' appears in the message.
    ''' </summary>
    <DataMember()> _
    Public Property ShuffleMode() As Boolean
        Get
            Return Me.prvShuffle
        End Get
        Set(ByVal value As Boolean)
            Me.prvShuffle = value
        End Set
    End Property

    ''' <summary>
    ''' RepeatMode is a bare Integer with no enum or range check, so any value a client sends is
    ''' stored and passed on unchanged.
    ''' </summary>
    Private prvRepeat As Integer
    <DataMember()> _
    Public Property RepeatMode() As Integer
        Get
            Return Me.prvRepeat
        End Get
        Set(ByVal value As Integer)
            Me.prvRepeat = value
        End Set
    End Property

    Private prvDynamic As Boolean
    ''' <summary>
    ''' The brackets around Dynamic only escape the identifier in source; the property and its
    ''' serialized element are still named Dynamic.
    ''' </summary>
    <DataMember()> _
    Public Property [Dynamic]() As Boolean
        Get
            Return Me.prvDynamic
        End Get
        Set(ByVal value As Boolean)
            Me.prvDynamic = value
        End Set
    End Property

End Class

''' <summary>
''' Describes a numeric range by lower bound, upper bound and step, and is the type of
''' SystemInfo.VolumeSettings and EQSettings. The class enforces no relation among the three values,
''' so code that steps from Minimum to Maximum by Increment must itself cope with an Increment of 0
''' or a Minimum above Maximum; for example Minimum 0, Maximum 100 and Increment 5 give 21
''' positions.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class SettingsRange
    Private prvMinimum As Integer
    <DataMember()> _
    Public Property Minimum() As Integer
        Get
            Return Me.prvMinimum
        End Get
        Set(ByVal value As Integer)
            Me.prvMinimum = value
        End Set
    End Property

    Private prvMaximum As Integer
    <DataMember()> _
    Public Property Maximum() As Integer
        Get
            Return Me.prvMaximum
        End Get
        Set(ByVal value As Integer)
            Me.prvMaximum = value
        End Set
    End Property

    Private prvIncrement As Integer
    <DataMember()> _
    Public Property Increment() As Integer
        Get
            Return Me.prvIncrement
        End Get
        Set(ByVal value As Integer)
            Me.prvIncrement = value
        End Set
    End Property
End Class

''' <summary>
''' Carries a time of day as two separate integers rather than a DateTime, so no date or time zone
''' travels with it; neither value is range-checked, so an Hour of 25 passes through untouched.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class TimeSetting
    Private prvHour As Integer
    <DataMember()> _
    Public Property Hour() As Integer
        Get
            Return Me.prvHour
        End Get
        Set(ByVal value As Integer)
            Me.prvHour = value
        End Set
    End Property

    Private prvMinute As Integer
    <DataMember()> _
    Public Property Minute() As Integer
        Get
            Return Me.prvMinute
        End Get
        Set(ByVal value As Integer)
            Me.prvMinute = value
        End Set
    End Property
End Class

''' <summary>
''' Describes one entry of ZoneInfo.WakeupEventSchedule; entries are independent objects, so nothing
''' here stops two entries in that list from sharing a Name or overlapping in time.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class WakeupScheduleItem
    Private prvName As String
    <DataMember()> _
    Public Property Name() As String
        Get
            Return Me.prvName
        End Get
        Set(ByVal value As String)
            Me.prvName = value
        End Set
    End Property

    Private prvEnabled As Boolean
    <DataMember()> _
    Public Property Enabled() As Boolean
        Get
            Return Me.prvEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.prvEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' DaysOfTheWeek is one Integer carried unchanged; its element takes the property name, not
    ''' prvDaysOfWeek.
    ''' </summary>
    Private prvDaysOfWeek As Integer
    <DataMember()> _
    Public Property DaysOfTheWeek() As Integer
        Get
            Return Me.prvDaysOfWeek
        End Get
        Set(ByVal value As Integer)
            Me.prvDaysOfWeek = value
        End Set
    End Property

    ''' <summary>
    ''' StartTime and EndTime are references that start as Nothing; a received item has them only if
    ''' the sender wrote them, so readers must check for Nothing before reading Hour or Minute.
    ''' </summary>
    Private prvStartTime As TimeSetting
    <DataMember()> _
    Public Property StartTime() As TimeSetting
        Get
            Return Me.prvStartTime
        End Get
        Set(ByVal value As TimeSetting)
            Me.prvStartTime = value
        End Set
    End Property

    Private prvEndTime As TimeSetting
    <DataMember()> _
    Public Property EndTime() As TimeSetting
        Get
            Return Me.prvEndTime
        End Get
        Set(ByVal value As TimeSetting)
            Me.prvEndTime = value
        End Set
    End Property

    ''' <summary>
    ''' StartVolume and EndVolume are plain integers with no clamp against ZoneInfo.MaxVolume or
    ''' SystemInfo.VolumeSettings; any bounds must be applied by the code that uses them.
    ''' </summary>
    Private _startVolume As Integer
    <DataMember()> _
    Public Property StartVolume() As Integer
        Get
            Return Me._startVolume
        End Get
        Set(ByVal value As Integer)
            Me._startVolume = value
        End Set
    End Property

    Private prvSourceID As Integer
    <DataMember()> _
    Public Property SourceID() As Integer
        Get
            Return Me.prvSourceID
        End Get
        Set(ByVal value As Integer)
            Me.prvSourceID = value
        End Set
    End Property

    ''' <summary>
    ''' Held as a String, the same type as CTPlaylistInfo.PlaylistID, but nothing in this class
    ''' checks that the value matches any playlist.
    ''' </summary>
    Private prvPlaylistID As String
    <DataMember()> _
    Public Property PlaylistID() As String
        Get
            Return Me.prvPlaylistID
        End Get
        Set(ByVal value As String)
            Me.prvPlaylistID = value
        End Set
    End Property

    ''' <summary>
    ''' EnabledEndTime is stored separately from EndTime and the class keeps no link between them:
    ''' the flag can be True while EndTime is Nothing, or False while an EndTime is present.
    ''' </summary>
    Private _enabledEndTime As Boolean

    <DataMember()> _
    Public Property EnabledEndTime() As Boolean
        Get
            Return Me._enabledEndTime
        End Get
        Set(ByVal value As Boolean)
            Me._enabledEndTime = value
        End Set
    End Property

    Private _endVolume As Integer

    <DataMember()> _
    Public Property EndVolume() As Integer
        Get
            Return Me._endVolume
        End Get
        Set(ByVal value As Integer)
            Me._endVolume = value
        End Set
    End Property

End Class


''' <summary>
''' A single string pair. Each instance stands alone, so a sequence of them, unlike a dictionary,
''' can repeat a Key or hold Nothing as a key.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class KeyValueElem
    Private prvKey As String
    <DataMember()> _
    Public Property Key() As String
        Get
            Return Me.prvKey
        End Get
        Set(ByVal value As String)
            Me.prvKey = value
        End Set
    End Property

    Private prvValue As String
    <DataMember()> _
    Public Property Value() As String
        Get
            Return Me.prvValue
        End Get
        Set(ByVal value As String)
            ' The setter's parameter is also named value, and within the setter that name refers
            ' to the parameter, so this stores the incoming text rather than reading the property.
            Me.prvValue = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps one string ID in its own contract type, so it travels as an element with an ID child
''' instead of as a bare string.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class ItemID
    Private prvID As String
    <DataMember()> _
    Public Property [ID]() As String
        Get
            Return Me.prvID
        End Get
        Set(ByVal value As String)
            Me.prvID = value
        End Set
    End Property
End Class

''' <summary>
''' One entry of ZoneInfo.ZoneGroupInfo, pairing a zone number with per-member settings.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class ZoneGroupItem
    Private prvZoneID As Integer
    <DataMember()> _
    Public Property [ZoneID]() As Integer
        Get
            Return Me.prvZoneID
        End Get
        Set(ByVal value As Integer)
            Me.prvZoneID = value
        End Set
    End Property

    ''' <summary>
    ''' The field is prvVolume but the element is VolumeAdjustment; because the serializer uses the
    ''' property name, renaming the field leaves the wire format unchanged while renaming the
    ''' property does not.
    ''' </summary>
    Private prvVolume As Integer
    <DataMember()> _
    Public Property VolumeAdjustment() As Integer
        Get
            Return Me.prvVolume
        End Get
        Set(ByVal value As Integer)
            Me.prvVolume = value
        End Set
    End Property

    ''' <summary>
    ''' Master is a per-item flag; nothing here limits how many items in a ZoneGroupInfo list have
    ''' it set.
    ''' </summary>
    Private prvMaster As Boolean
    <DataMember()> _
    Public Property [Master]() As Boolean
        Get
            Return Me.prvMaster
        End Get
        Set(ByVal value As Boolean)
            Me.prvMaster = value
        End Set
    End Property

    Private prvKeypadLock As Boolean
    <DataMember()> _
    Public Property KeypadLock() As Boolean
        Get
            Return Me.prvKeypadLock
        End Get
        Set(ByVal value As Boolean)
            Me.prvKeypadLock = value
        End Set
    End Property
End Class

''' <summary>
''' Snapshot of one zone's state and settings, the largest contract here; besides scalars it carries
''' two lists, so its size on the wire grows with the number of schedule and group entries.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class ZoneInfo
    ''' <summary>
    ''' The element is ZoneID whatever the backing field is called; the stored value is a plain
    ''' Integer with nothing alongside it to tell kinds of ID apart.
    ''' </summary>
    Private prvZoneOrZoneGroupID As Integer
    <DataMember()> _
    Public Property [ZoneID]() As Integer
        Get
            Return Me.prvZoneOrZoneGroupID
        End Get
        Set(ByVal value As Integer)
            Me.prvZoneOrZoneGroupID = value
        End Set
    End Property

    Private prvName As String
    <DataMember()> _
    Public Property Name() As String
        Get
            Return Me.prvName
        End Get
        Set(ByVal value As String)
            ' Value here is the setter parameter value; Visual Basic names are case-insensitive,
            ' so the capital V refers to the same parameter.
            Me.prvName = Value
        End Set
    End Property

    Private prvPower As Boolean
    <DataMember()> _
    Public Property Power() As Boolean
        Get
            Return Me.prvPower
        End Get
        Set(ByVal value As Boolean)
            Me.prvPower = value
        End Set
    End Property

    Private prvSourceID As Integer
    <DataMember()> _
    Public Property SourceID() As Integer
        Get
            Return Me.prvSourceID
        End Get
        Set(ByVal value As Integer)
            Me.prvSourceID = value
        End Set
    End Property

    Private prvIsSourceLocked As Boolean
    <DataMember()> _
    Public Property IsSourceLocked() As Boolean
        Get
            Return Me.prvIsSourceLocked
        End Get
        Set(ByVal value As Boolean)
            Me.prvIsSourceLocked = value
        End Set
    End Property

    Private prvIsSourceShared As Boolean
    <DataMember()> _
    Public Property IsSourceShared() As Boolean
        Get
            Return Me.prvIsSourceShared
        End Get
        Set(ByVal value As Boolean)
            Me.prvIsSourceShared = value
        End Set
    End Property

    Private prvMute As Boolean
    <DataMember()> _
    Public Property Mute() As Boolean
        Get
            Return Me.prvMute
        End Get
        Set(ByVal value As Boolean)
            Me.prvMute = value
        End Set
    End Property

    ''' <summary>
    ''' Volume is not clamped to MaxVolume; both are stored as given, so a reader that needs Volume
    ''' at or below MaxVolume must enforce it.
    ''' </summary>
    Private prvVolume As Integer
    <DataMember()> _
    Public Property Volume() As Integer
        Get
            Return Me.prvVolume
        End Get
        Set(ByVal value As Integer)
            Me.prvVolume = value
        End Set
    End Property

    Private prvMaxVolume As Integer
    <DataMember()> _
    Public Property MaxVolume() As Integer
        Get
            Return Me.prvMaxVolume
        End Get
        Set(ByVal value As Integer)
            Me.prvMaxVolume = value
        End Set
    End Property

    Private prvHidden As Boolean
    <DataMember()> _
    Public Property Hidden() As Boolean
        Get
            Return Me.prvHidden
        End Get
        Set(ByVal value As Boolean)
            Me.prvHidden = value
        End Set
    End Property

    Private prvDND As Boolean
    <DataMember()> _
    Public Property DND() As Boolean
        Get
            Return Me.prvDND
        End Get
        Set(ByVal value As Boolean)
            Me.prvDND = value
        End Set
    End Property

    Private prvKeypadLock As Boolean
    <DataMember()> _
    Public Property KeypadLock() As Boolean
        Get
            Return Me.prvKeypadLock
        End Get
        Set(ByVal value As Boolean)
            Me.prvKeypadLock = value
        End Set
    End Property

    Private prvPartyMode As Boolean
    <DataMember()> _
    Public Property PartyMode() As Boolean
        Get
            Return Me.prvPartyMode
        End Get
        Set(ByVal value As Boolean)
            Me.prvPartyMode = value
        End Set
    End Property

    Private prvMasterMode As Boolean
    <DataMember()> _
    Public Property MasterMode() As Boolean
        Get
            Return Me.prvMasterMode
        End Get
        Set(ByVal value As Boolean)
            Me.prvMasterMode = value
        End Set
    End Property

    Private prvBalance As Integer
    <DataMember()> _
    Public Property Balance() As Integer
        Get
            Return Me.prvBalance
        End Get
        Set(ByVal value As Integer)
            Me.prvBalance = value
        End Set
    End Property

    Private prvBass As Integer
    <DataMember()> _
    Public Property Bass() As Integer
        Get
            Return Me.prvBass
        End Get
        Set(ByVal value As Integer)
            Me.prvBass = value
        End Set
    End Property

    Private prvTreble As Integer
    <DataMember()> _
    Public Property Treble() As Integer
        Get
            Return Me.prvTreble
        End Get
        Set(ByVal value As Integer)
            Me.prvTreble = value
        End Set
    End Property

    Private prvLoudness As Boolean
    <DataMember()> _
    Public Property Loudness() As Boolean
        Get
            Return Me.prvLoudness
        End Get
        Set(ByVal value As Boolean)
            Me.prvLoudness = value
        End Set
    End Property

    Private prvSleepEnabled As Boolean
    <DataMember()> _
    Public Property SleepEnabled() As Boolean
        Get
            Return Me.prvSleepEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.prvSleepEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' No unit conversion happens here despite the field name; whatever Integer is assigned is
    ''' serialized unchanged as SleepEventSchedule.
    ''' </summary>
    Private prvSleepEventScheduleInSecs As Integer
    <DataMember()> _
    Public Property SleepEventSchedule() As Integer
        Get
            Return Me.prvSleepEventScheduleInSecs
        End Get
        Set(ByVal value As Integer)
            Me.prvSleepEventScheduleInSecs = value
        End Set
    End Property

    ''' <summary>
    ''' WakeupScheduled is independent of WakeupEventSchedule; the class keeps no link, so the flag
    ''' can be True while the list is Nothing or empty.
    ''' </summary>
    Private prvWakeupScheduled As Boolean
    <DataMember()> _
    Public Property WakeupScheduled() As Boolean
        Get
            Return Me.prvWakeupScheduled
        End Get
        Set(ByVal value As Boolean)
            Me.prvWakeupScheduled = value
        End Set
    End Property

    ''' <summary>
    ''' Both lists are Nothing until assigned. After a round trip a Nothing list comes back as
    ''' Nothing and an empty list as empty, so readers must handle both cases.
    ''' </summary>
    Private prvWakeupEventSchedule As List(Of WakeupScheduleItem)
    <DataMember()> _
    Public Property WakeupEventSchedule() As List(Of WakeupScheduleItem)
        Get
            Return Me.prvWakeupEventSchedule
        End Get
        Set(ByVal value As List(Of WakeupScheduleItem))
            Me.prvWakeupEventSchedule = value
        End Set
    End Property

    Private prvZoneGroupInfo As List(Of ZoneGroupItem)
    <DataMember()> _
    Public Property ZoneGroupInfo() As List(Of ZoneGroupItem)
        Get
            Return Me.prvZoneGroupInfo
        End Get
        Set(ByVal value As List(Of ZoneGroupItem))
            Me.prvZoneGroupInfo = value
        End Set
    End Property

    Private prvEnabledSources As Integer
    <DataMember()> _
    Public Property EnabledSources() As Integer
        Get
            Return Me.prvEnabledSources
        End Get
        Set(ByVal value As Integer)
            Me.prvEnabledSources = value
        End Set
    End Property

    ''' <summary>
    ''' The wire name EnableMuteOrPage comes from the property, not from the field prvExtMuteOrPage.
    ''' </summary>
    Private prvExtMuteOrPage As Integer
    <DataMember()> _
    Public Property EnableMuteOrPage() As Integer
        Get
            Return Me.prvExtMuteOrPage
        End Get
        Set(ByVal value As Integer)
            Me.prvExtMuteOrPage = value
        End Set
    End Property

    Private prvPageVolume As Integer
    <DataMember()> _
    Public Property PageVolume() As Integer
        Get
            Return Me.prvPageVolume
        End Get
        Set(ByVal value As Integer)
            Me.prvPageVolume = value
        End Set
    End Property

    Private prvPowerOnVolume As Integer
    <DataMember()> _
    Public Property PowerOnVolume() As Integer
        Get
            Return Me.prvPowerOnVolume
        End Get
        Set(ByVal value As Integer)
            Me.prvPowerOnVolume = value
        End Set
    End Property

    Private prvResetPowerOnVolume As Boolean
    <DataMember()> _
    Public Property ResetPowerOnVolume() As Boolean
        Get
            Return Me.prvResetPowerOnVolume
        End Get
        Set(ByVal value As Boolean)
            Me.prvResetPowerOnVolume = value
        End Set
    End Property

    ''' <summary>
    ''' The initializer sets 1 only for objects made with New. DataContractSerializer creates
    ''' instances without running constructors or field initializers, so a received ZoneInfo whose
    ''' message lacks this element ends up with 0, not 1.
    ''' </summary>
    Private prvVolumeControlType As Integer = 1
    <DataMember()> _
    Public Property VolumeControlType() As Integer
        Get
            Return Me.prvVolumeControlType
        End Get
        Set(ByVal value As Integer)
            Me.prvVolumeControlType = value
        End Set
    End Property

    Private _Location As String

    <DataMember()> _
    Public Property Location() As String
        Get
            Return Me._Location
        End Get
        Set(ByVal value As String)
            Me._Location = value
        End Set
    End Property

    Private _LocationSortIndex As Integer

    <DataMember()> _
    Public Property LocationSortIndex() As Integer
        Get
            Return Me._LocationSortIndex
        End Get
        Set(ByVal value As Integer)
            Me._LocationSortIndex = value
        End Set
    End Property

    ''' <summary>
    ''' FixedVolumeEnabled and FixedVolume are independent values; setting either one changes
    ''' neither Volume nor the other.
    ''' </summary>
    Private _FixedVolumeEnabled As Boolean

    <DataMember()> _
    Public Property FixedVolumeEnabled() As Boolean
        Get
            Return Me._FixedVolumeEnabled
        End Get
        Set(ByVal value As Boolean)
            Me._FixedVolumeEnabled = value
        End Set
    End Property

    Private _FixedVolume As Integer

    <DataMember()> _
    Public Property FixedVolume() As Integer
        Get
            Return Me._FixedVolume
        End Get
        Set(ByVal value As Integer)
            Me._FixedVolume = value
        End Set
    End Property

End Class

''' <summary>
''' Reports application-wide state rather than per-zone state; there is a single TaskName,
''' TaskProgress and TaskCompleted, so one instance describes at most one task at a time.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class ApplicationInfo

    Private _AppInitialized As Boolean

    <DataMember()> _
    Public Property AppInitialized() As Boolean
        Get
            Return Me._AppInitialized
        End Get
        Set(ByVal value As Boolean)
            Me._AppInitialized = value
        End Set
    End Property

    Private _iPodDevicesDocked As Boolean

    <DataMember()> _
    Public Property iPodDevicesDocked() As Boolean
        Get
            Return Me._iPodDevicesDocked
        End Get
        Set(ByVal value As Boolean)
            Me._iPodDevicesDocked = value
        End Set
    End Property

    ''' <summary>
    ''' The field is _LastChangedEventID, but the element is LastChangeEventID, taken from the
    ''' property; only the property name reaches clients.
    ''' </summary>
    Private _LastChangedEventID As Integer

    <DataMember()> _
    Public Property LastChangeEventID() As Integer
        Get
            Return Me._LastChangedEventID
        End Get
        Set(ByVal value As Integer)
            Me._LastChangedEventID = value
        End Set
    End Property

    Private _SessionID As String

    <DataMember()> _
    Public Property SessionID() As String
        Get
            Return Me._SessionID
        End Get
        Set(ByVal value As String)
            Me._SessionID = value
        End Set
    End Property

    Private _TaskCompleted As Boolean

    <DataMember()> _
    Public Property TaskCompleted() As Boolean
        Get
            Return Me._TaskCompleted
        End Get
        Set(ByVal value As Boolean)
            Me._TaskCompleted = value
        End Set
    End Property

    Private _TaskName As String

    <DataMember()> _
    Public Property TaskName() As String
        Get
            Return Me._TaskName
        End Get
        Set(ByVal value As String)
            Me._TaskName = value
        End Set
    End Property

    ''' <summary>
    ''' TaskProgress is an Integer with no range check; its scale is whatever the producer assigns.
    ''' </summary>
    Private _TaskProgress As Integer

    <DataMember()> _
    Public Property TaskProgress() As Integer
        Get
            Return Me._TaskProgress
        End Get
        Set(ByVal value As Integer)
            Me._TaskProgress = value
        End Set
    End Property

    Private prvLicenseValid As Boolean
    <DataMember()> _
    Public Property LicenseValid() As Boolean
        Get
            Return Me.prvLicenseValid
        End Get
        Set(ByVal value As Boolean)
            Me.prvLicenseValid = value
        End Set
    End Property

    Private prvLanraLorVersion As String
    <DataMember()> _
    Public Property LanraLorVersion() As String
        Get
            Return Me.prvLanraLorVersion
        End Get
        Set(ByVal value As String)
            Me.prvLanraLorVersion = value
        End Set
    End Property

    Private prvWebServicesVersion As String
    <DataMember()> _
    Public Property WebServicesVersion() As String
        Get
            Return Me.prvWebServicesVersion
        End Get
        Set(ByVal value As String)
            Me.prvWebServicesVersion = value
        End Set
    End Property
End Class

''' <summary>
''' Describes the system as a whole. Its counts are stored independently of any lists, so
''' NumberOfZones, for example, is not tied to how many ZoneInfo objects a client actually receives.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class SystemInfo
    Private prvNumberOfZones As Integer
    <DataMember()> _
    Public Property NumberOfZones() As Integer
        Get
            Return Me.prvNumberOfZones
        End Get
        Set(ByVal value As Integer)
            Me.prvNumberOfZones = value
        End Set
    End Property

    Private prvNumberOfZoneGroups As Integer
    <DataMember()> _
    Public Property NumberOfZoneGroups() As Integer
        Get
            Return Me.prvNumberOfZoneGroups
        End Get
        Set(ByVal value As Integer)
            Me.prvNumberOfZoneGroups = value
        End Set
    End Property

    Private prvNumberOfSources As Integer
    <DataMember()> _
    Public Property NumberOfSources() As Integer
        Get
            Return Me.prvNumberOfSources
        End Get
        Set(ByVal value As Integer)
            Me.prvNumberOfSources = value
        End Set
    End Property

    ''' <summary>
    ''' ControllerFeatures is one Integer carried as is; this class reads no meaning into it.
    ''' </summary>
    Private prvControllerFeatures As Integer
    <DataMember()> _
    Public Property ControllerFeatures() As Integer
        Get
            Return Me.prvControllerFeatures
        End Get
        Set(ByVal value As Integer)
            Me.prvControllerFeatures = value
        End Set
    End Property

    ''' <summary>
    ''' VolumeSettings and EQSettings are separate SettingsRange objects, each Nothing until
    ''' assigned, so a reader must check each one before reading Minimum, Maximum or Increment.
    ''' </summary>
    Private prvVolumeSettings As SettingsRange
    <DataMember()> _
    Public Property VolumeSettings() As SettingsRange
        Get
            Return Me.prvVolumeSettings
        End Get
        Set(ByVal value As SettingsRange)
            Me.prvVolumeSettings = value
        End Set
    End Property

    Private prvEQSettings As SettingsRange
    <DataMember()> _
    Public Property EQSettings() As SettingsRange
        Get
            Return Me.prvEQSettings
        End Get
        Set(ByVal value As SettingsRange)
            Me.prvEQSettings = value
        End Set
    End Property

    Private _VendorName As String
    <DataMember()> _
    Public Property VendorName() As String
        Get
            Return Me._VendorName
        End Get
        Set(ByVal value As String)
            Me._VendorName = value
        End Set
    End Property

    Private _VendorProductName As String
    <DataMember()> _
    Public Property VendorProductName() As String
        Get
            Return Me._VendorProductName
        End Get
        Set(ByVal value As String)
            Me._VendorProductName = value
        End Set
    End Property

    Private _VendorWebSiteURL As String
    <DataMember()> _
    Public Property VendorWebSiteURL() As String
        Get
            Return Me._VendorWebSiteURL
        End Get
        Set(ByVal value As String)
            Me._VendorWebSiteURL = value
        End Set
    End Property

    ''' <summary>
    ''' These image properties hold string IDs, not image data, and each stays Nothing until
    ''' assigned.
    ''' </summary>
    Private _VendorIPhoneStartupImageID As String
    <DataMember()> _
    Public Property VendorIPhoneStartupImageID() As String
        Get
            Return Me._VendorIPhoneStartupImageID
        End Get
        Set(ByVal value As String)
            Me._VendorIPhoneStartupImageID = value
        End Set
    End Property

    Private _VendorIPhoneBackgroundImageID As String
    <DataMember()> _
    Public Property VendorIPhoneBackgroundImageID() As String
        Get
            Return Me._VendorIPhoneBackgroundImageID
        End Get
        Set(ByVal value As String)
            Me._VendorIPhoneBackgroundImageID = value
        End Set
    End Property

    Private _VendorIPhoneDefaultRoomImageID As String
    <DataMember()> _
    Public Property VendorIPhoneDefaultRoomImageID() As String
        Get
            Return Me._VendorIPhoneDefaultRoomImageID
        End Get
        Set(ByVal value As String)
            Me._VendorIPhoneDefaultRoomImageID = value
        End Set
    End Property

    Private _VendorBrowserWatermarkImageID As String

    <DataMember()> _
    Public Property VendorBrowserWatermarkImageID() As String
        Get
            Return Me._VendorBrowserWatermarkImageID
        End Get
        Set(ByVal value As String)
            Me._VendorBrowserWatermarkImageID = value
        End Set
    End Property

    Private _VendorBrowserBackgroundImageID As String

    <DataMember()> _
    Public Property VendorBrowserBackgroundImageID() As String
        Get
            Return Me._VendorBrowserBackgroundImageID
        End Get
        Set(ByVal value As String)
            Me._VendorBrowserBackgroundImageID = value
        End Set
    End Property

    ''' <summary>
    ''' ZonesCustomOrdered is a flag only; this class holds no ordering data of its own.
    ''' </summary>
    Private _ZonesCustomOrdered As Boolean

    <DataMember()> _
    Public Property ZonesCustomOrdered() As Boolean
        Get
            Return Me._ZonesCustomOrdered
        End Get
        Set(ByVal value As Boolean)
            Me._ZonesCustomOrdered = value
        End Set
    End Property
End Class

''' <summary>
''' Describes one source. SourceID has the same Integer type as ZoneInfo.SourceID and
''' WakeupScheduleItem.SourceID, but nothing in these classes ties those values together.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class SourceInfo
    Private prvSourceID As Integer
    <DataMember()> _
    Public Property SourceID() As Integer
        Get
            Return Me.prvSourceID
        End Get
        Set(ByVal value As Integer)
            Me.prvSourceID = value
        End Set
    End Property

    Private prvName As String
    <DataMember()> _
    Public Property Name() As String
        Get
            Return Me.prvName
        End Get
        Set(ByVal value As String)
            Me.prvName = value
        End Set
    End Property

    Private prvHidden As Boolean
    <DataMember()> _
    Public Property Hidden() As Boolean
        Get
            Return Me.prvHidden
        End Get
        Set(ByVal value As Boolean)
            Me.prvHidden = value
        End Set
    End Property

    Private prvIsShared As Boolean
    <DataMember()> _
    Public Property IsShared() As Boolean
        Get
            Return Me.prvIsShared
        End Get
        Set(ByVal value As Boolean)
            Me.prvIsShared = value
        End Set
    End Property

    ''' <summary>
    ''' The field is prvSourceType; the serialized element is named Type, after the property.
    ''' </summary>
    Private prvSourceType As Integer
    <DataMember()> _
    Public Property Type() As Integer
        Get
            Return Me.prvSourceType
        End Get
        Set(ByVal value As Integer)
            Me.prvSourceType = value
        End Set
    End Property

    ''' <summary>
    ''' MediaTypesSupported is one Integer passed through unchanged.
    ''' </summary>
    Private prvMediaTypesSupported As Integer
    <DataMember()> _
    Public Property MediaTypesSupported() As Integer
        Get
            Return Me.prvMediaTypesSupported
        End Get
        Set(ByVal value As Integer)
            Me.prvMediaTypesSupported = value
        End Set
    End Property
End Class
