Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Members are numbered in declaration order from 0. Binary serialization stores the number and
''' XML serialization stores the name, so append new members and keep existing names.
''' </summary>
Public Enum ConfigurationChangeEnum
    ApplicationSettings         ' any of the app level options
    ControllerSettings          ' change of controller
    LicenseSettings             ' Our license has changed or expired
    SourceSettings
    ZoneSettings
    SyncSettings
    KeypadSettings
    ''' <summary>
    ''' Handlers should treat this as a change to every other member of the list.
    ''' </summary>
    ConfigurationSettings         ' Everything is different
    RepeatStatus                  ' a source's repeat or shuffle mode changed
End Enum

''' <summary>
''' Defines multi-zone argument passed to db by the eventing pub/sub routines
''' </summary>
Public Class ConfigurationEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' Set by the constructor but public, so any handler can overwrite it before later
    ''' subscribers see it.
    ''' </summary>
    Public ConfigurationChange As ConfigurationChangeEnum

    Sub New(ByVal Change As ConfigurationChangeEnum)
        ConfigurationChange = Change
    End Sub

End Class

#Region "Setting Classes"
''' <summary>
''' RemoteCore License object
''' </summary>
''' <remarks>These values represent the current state of the remote software's license.</remarks>
<Serializable()> Public Class LicenseSettings
    Public UserName As String = ""
    Public SerialNumber As String = ""
    Public IsActivated As Boolean = False
    Public ActivationKey As String = ""
    Public Version As String = ""
    ''' <summary>
    ''' Today is read each time an instance is created, so InstallDate is the creation day at
    ''' midnight until deserialization or code overwrites it.
    ''' </summary>
    Public InstallDate As Date = CDate(Today())
    Public LicenseType As LicenseTypeEnum = LicenseTypeEnum.TimeLimited
    ''' <summary>
    ''' LicenseRemaining has no initializer and starts at 0.
    ''' </summary>
    Public LicenseRemaining As Integer
End Class

''' <summary>
''' Controller-level properties that define the type of Russound controller we're working with.
''' </summary>
''' <remarks>ControllerTypeEnum identifies the type of Russound controller used for audio distribution; 
''' Type specifies the Russound Keypad we'd prefer to use for this application; and 
''' CommType indicates whether we're using a defined serial port or IP serial port adaptor to do the work.</remarks>
<Serializable()> Public Class ControllerSettings
    Public Type As ControllerTypeEnum = ControllerTypeEnum.LanraLorDemo
    Public LinkedUnits As Integer = 1
    Public CommType As CommunicationTypeEnum = CommunicationTypeEnum.CommPort
    Public SerialPortNumber As Integer = 1
    Public SerialPortIPAddress As String = "192.168.0.100"
    Public KeypadType As RussoundKeypadEnum = RussoundKeypadEnum.UNO_S2

    ''' <summary>
    ''' The three ranges are structures with no initializer, so each starts with MinValue,
    ''' MaxValue and StepValue all 0 until assigned.
    ''' </summary>
    Public VolumeRange As RangeSettings
    Public EQSettingsRange As RangeSettings
    Public SourceGainRange As RangeSettings

    Public EnableNuvoNetAdapter As Boolean = False
End Class

''' <summary>
''' This is a value type, so assigning it copies all three numbers, and changing the copy leaves
''' the original untouched. Because the holders expose it as a field, a member such as
''' VolumeRange.MinValue can be set in place.
''' </summary>
<Serializable()> Public Structure RangeSettings
    Public MinValue As Integer
    Public MaxValue As Integer
    Public StepValue As Integer

    ''' <summary>
    ''' Values are stored as given. Nothing here checks that Min is at most Max or that Step is
    ''' positive.
    ''' </summary>
    Sub New(ByVal Min As Integer, ByVal Max As Integer, ByVal [Step] As Integer)
        MinValue = Min
        MaxValue = Max
        StepValue = [Step]

    End Sub
End Structure

''' <summary>
''' Controller-level variables that define default settings for a particular brand/model of Russound adapter
''' </summary>
''' <remarks>NumberLinkedUnitsAvailable: Defines the total possible number of Russound units can be daisychained together.
''' Example, for two units daisychained together into a 12 zone/6 source installation the NumberLinkedUnitsAvailable = 2.
''' NumberZonesPerUnit: NumberZonesPerUnit is determined by the type of Russound adapter our software supports. 
''' Current supported models have 6 zones per unit, future models such as the CAA66 will inherit a value of 6.
''' SerialCommunication is determined by whether or not our software requires a serial port (or the Barix serial port adapter) to
''' send serial commands to the machine.
''' </remarks>
<Serializable()> Public Class ControllerInfo
    Public Type As ControllerTypeEnum
    Public NumberLinkedUnitsAvailable As Integer    ' Max number of Russound machines we can daisychain together
    Public NumberZonesPerUnit As Integer    ' Number of zones available on each Russound unit
    Public NumberSources As Integer        ' number of sources supported by this machine - combination of all daisychained units 
    Public SerialCommunicationRequired As Boolean
    Public VolumeRange As RangeSettings
    Public EQSettingsRange As RangeSettings
    Public SourceGainRange As RangeSettings
    Public EnableUNOKeypadSelection As Boolean
    Public EnableNuvoNetAdapterSelection As Boolean        ' if TRUE, RemoteCore will act as a Nuvo Net adapter
    Public EnableLanraLorKeypadSelection As Boolean

    ''' <summary>
    ''' Only the type and four flags are set. NumberZonesPerUnit, NumberSources and the three
    ''' ranges stay 0 until the caller fills them for the given type.
    ''' EnableLanraLorKeypadSelection is not set and reads False.
    ''' </summary>
    Sub New(ByVal MatrixType As ControllerTypeEnum)
        Type = MatrixType
        NumberLinkedUnitsAvailable = 1
        SerialCommunicationRequired = True
        EnableNuvoNetAdapterSelection = False
        EnableUNOKeypadSelection = False
    End Sub
End Class

''' <summary>
''' Zone-level settings.
''' </summary>
''' <remarks>
''' NOTE NOTE NOTE: When other class elements are added to this class (or any other class definition), 
''' the XML spec must be updated accordingly in the XML configuration file!!! ALSO!!! same or simlar 
''' structure requirement exists between mirror code in the RemoteCore startup section.
''' </remarks>
<Serializable()> Public Class ZoneSettings
    Public ID As Integer
    Public Name As String
    Public Unused As Boolean
    Public Balance As Integer
    Public Bass As Integer
    Public Treble As Integer
    Public Loudness As Boolean
    Public PowerOnVolume As Integer
    Public VolumeReset As Boolean
    Public MaxVolume As Integer         ' used for Grand Max volume setting, limits source volume
    Public KeypadLCDColor As RussoundKeypadColorEnum
    Public SlaveTo, Group As Integer
    Public PageVolume, PartyVolume As Integer
    Public SourcesAllowed As Integer    ' result of trying fo program a UNO or Nuo-1 as a Grand Max or Grand Aria
    Public Brightness As Integer
    Public DimMode As Integer
    Public AutoDimDelay As Integer
    Public DisplayTime As Boolean
    Public IR As Integer
    Public ExclusiveSource As Boolean       ' UNO S2 function
    Public EnableMutePage As Boolean          ' used by muting scripts
    Public BitwiseEventsChanged As Boolean ' Used temporarily to flag that a trigger name or value has changed
    ''' <summary>
    ''' The constructor does not create this list, so it stays Nothing until assigned.
    ''' </summary>
    Public BitwiseEvents As ArrayList
    Public EnableFixedVolume As Boolean
    Public FixedVolumeLevel As Integer
    ''' <summary>
    ''' IDs are zero-based while names are one-based: ZoneID 0 gives "Zone1" and ZoneID 5 gives
    ''' "Zone6".
    ''' </summary>
    Sub New(ByVal ZoneID As Integer)
        ID = ZoneID
        Name = "Zone" & CStr(ID + 1)
        Unused = False
        Balance = 0
        Bass = 0
        Treble = 0
        ' The three volume defaults of 40 sit below the MaxVolume of 100. Nothing here checks
        ' one against the other.
        PowerOnVolume = 40
        PartyVolume = 40
        PageVolume = 40
        MaxVolume = 100
        EnableMutePage = True
        Loudness = False
        ' Fields not set here, such as SlaveTo, Group, Brightness, DimMode, IR and the
        ' fixed-volume fields, start at 0 or False.
        KeypadLCDColor = RussoundKeypadColorEnum.Amber
    End Sub

End Class

''' <summary>
''' Group of variables used to capture and process tuner events
''' </summary>
<Serializable()> _
Public Class TunerInfo
    ''' <summary>
    ''' There is no explicit constructor, so both fields start at their enum's zero member.
    ''' </summary>
    Public Type As MediaItemTypeEnum
    Public Capabilities As TunerCapabilitiesEnum
End Class

''' <summary>
''' Source-level settings.
''' </summary>
''' <remarks>NOTE NOTE NOTE: When other class elements are added to this class (or any other class definition), 
''' the XML spec must be updated accordingly in the XML configuration file!!! ALSO!!! same or simlar 
''' structure requirement exists between mirror code in the RemoteServer startup section.
''' </remarks>
<Serializable()> Public Class SourceSettings
    ''' <summary>
    ''' The database ID for this source
    ''' </summary>
    Public ID As Integer
    Public Name As String
    Public Type As SourceTypeEnum
    Public SourceInputGain As Integer

    ''' <summary>
    ''' Defines if a source supports a mult-tuner setup
    ''' </summary>
    Public TunerTypesSupported As MediaItemTypeEnum

    ''' <summary>
    ''' Bitwise flag defining specific capabilities of a tuner of this type.
    ''' </summary>
    Public TunerCapabilities As TunerCapabilitiesEnum

    ''' <summary>
    ''' Unique identifier if a source supports multi-tuner setup
    ''' </summary>
    Public TunerID As String

    ''' <summary>
    ''' Flag determining if Sirius serice is available
    ''' </summary>
    Public EnableXM As Boolean = False
    Public EnableDAB As Boolean = False
    Public EnableSirius As Boolean = False

    ''' <summary>
    ''' Sound device ID. This is the ID in the (SoundDevices) collection for the sound device (if any)
    ''' on the local computer in case we're using LanraLorServer to handle Music Library functions
    ''' </summary>
    Public SoundDevice As String
    Public EnableSpeakerSelection As Boolean
    Public Speakers As SoundDeviceSpeakersEnum
    ''' <summary>
    ''' Defines type of communication used to access this zone's serial control port.
    ''' </summary>
    ''' <remarks>There are two supported device types as of release version 4.9.4141 (CommPort, for directly connected
    ''' serial devices and BarixSerialServer for IP addressable serial port adaptors.</remarks>
    Public CommType As CommunicationTypeEnum
    ''' <summary>
    ''' Accessible (COM) port number or ListIndex value for the FIRST device connected to this zone.
    ''' RemoteServer looks up appropriate control port in Controller.SerialPorts or 
    ''' Controller.BarixAdapters based on its connection setting (CommtType
    ''' </summary>
    Public SerialPortNumber As Integer

    ''' <summary>
    ''' IP address of the Barix serial adaptor. If CommType is set to CommPort, this element is ignored.
    ''' </summary>
    ''' <remarks>If more than one serial adaptor is used, we need more IP address options in addition to SerialPortIPAddress and SerialPortNumber </remarks>
    Public SerialPortIPAddress As String


    ''' <summary>
    ''' Unique characteristics of this source; 
    ''' </summary>
    Public OnkyoReceiver As Boolean
    Public BrowseControlledDeviceName As String
    Public BrowseControlledStartPage As String      ' states any filename associated with the startuppage of a web-based source 

    ''' <summary>
    ''' Naming follows the zone rule: SourceID 0 gives "Source1".
    ''' </summary>
    Sub New(ByVal SourceID As Integer)
        ID = SourceID
        Name = "Source" & CStr(ID + 1)
        Type = SourceTypeEnum.Unknown
        TunerID = "0"
        ' SoundDevice starts empty rather than Nothing, so an unset device can be tested with
        ' a length check.
        SoundDevice = ""
        CommType = CommunicationTypeEnum.CommPort
        SerialPortNumber = 1
        SerialPortIPAddress = "192.168.0.100"
        Speakers = SoundDeviceSpeakersEnum.Speakers_1_And_2
        EnableSpeakerSelection = False
        OnkyoReceiver = False
        BrowseControlledDeviceName = ""
        BrowseControlledStartPage = ""
    End Sub
End Class

''' <summary>
''' Derived class from Settings that captures user-defined settings for our application beyond the
''' Controller/Sources/Zones settings and other pre-defined values in the Settings class
''' </summary>
<Serializable()> Public Class ApplicationSettings

    ''' <summary>
    ''' Sets the media library type based on available options. We'll receive settings from clients when
    ''' then can override this selection but by default we'll determine the type based on what's available.
    ''' </summary>
    Public MediaLibraryType As MediaItemTypeEnum = MediaItemTypeEnum.WM

End Class


#End Region

''' <summary>
''' Derived class from Settings that captures page setting information
''' </summary>
<Serializable()> Public Class PageSetting
    ''' <summary>
    ''' All fields start at their zero values, so PageSourceID 0 is the first source until
    ''' changed.
    ''' </summary>
    Public MutePageType As MutePageTypeEnum
    Public TriggerInSignal As TriggerSignalEnum
    Public PageSourceID As Integer
    Public EnablePageVolume As Boolean

End Class

''' <summary>
''' Define settings class - defines all user-defined settings for our application
''' These are presumably derived from user input.
''' </summary>
<Serializable> Public Class Settings
    ''' <summary>
    ''' Controller-level settings - settings for the Russound matrix we're using
    ''' ONLY ONE ALLOWED IN THIS APPLICATION
    ''' </summary>
    Public Controller As ControllerSettings
    ''' <summary>
    ''' The lists are untyped ArrayLists, so element types are not checked when items are added.
    ''' Every member of Settings is Nothing until assigned.
    ''' </summary>
    Public Sources As ArrayList
    Public Zones As ArrayList
    Public Application As ApplicationSettings
    Public License As LicenseSettings
    Public Sync As MusicSyncSettings
    Public Page As PageSetting
    Public MusicServices As ArrayList

End Class

#Region "Application Updates"
''' <summary>
''' Defines basic release and software information to be used when determining
''' if an RC software update is available
''' </summary>
<Serializable()> Public Class AppVersionInformation
    ''' <summary>
    ''' Current version and release date of the RemoteCore class
    ''' </summary>
    Public RemoteAPIVersion As String
    Public CurrentReleaseDate As Date
    ''' <summary>
    ''' Release and install URL and version information of the webserver containing the most likely new release
    ''' </summary>
    Public CurrentVersion As String
    ''' <summary>
    ''' UpgradeAvailable is stored, not derived from comparing CurrentVersion with NewVersion,
    ''' and it starts False.
    ''' </summary>
    Public UpgradeAvailable As Boolean

    ''' <summary>
    ''' Both release dates hold Date's minimum value until set.
    ''' </summary>
    Public NewReleaseDate As Date
    Public NewVersion As String

    Public NewReadmeURL As String
    Public NewInstallURL As String


End Class

#End Region

#Region "Music Sync"
''' <summary>
''' All three fields start False or Nothing until assigned.
''' </summary>
<Serializable()> Public Class MusicSyncSettings
    Public EnableLanraLorSync As Boolean
    Public LanraLorSyncFolder As String
    Public LanraLorSyncAggregate As Boolean
End Class
#End Region

#Region "Browser Devices"
''' <summary>
''' Describes the possible screen configuration options for a particular browser-based device
''' </summary>
''' <remarks>A Browsrr DeviceInfo class contains an ArrayList of BrowserDeviceDisplayOptions,
''' which specifies the various screen sizes and base URL extension (if any) for the device in question.
''' Note: the BaseURL variable may be modified by the display manager if extensions are active.
''' If this variable is null or zero-length, the default (root) web share for the controlled device
''' is selected. Other app-defined extensions include: perhaps LEDview, touch, and possibly large-screen display
''' </remarks>
<Serializable()> Public Class BrowserDeviceDisplayOption
    ''' <summary>
    ''' If defined, the named screen size: Apple iPhone, iPhone 4, iPod, iPad, etc
    ''' or if this value is Nothing/Null, use CustomScreenInfoName instead.
    ''' </summary>
    Public WellKnownScreenInfoName As String

    ''' <summary>
    ''' The values instantiate screen size info for the current device; they may be overwritten by non-null entries in ScreenInfoName below
    ''' </summary>
    Public ScreenInfoFriendlyName As String
    ''' <summary>
    ''' Width and Height are 0 until set.
    ''' </summary>
    Public Width As Integer
    Public Height As Integer

    Public BaseURL As String '' relative URL extension appended to DeviceBaseURL to specify web page file
    Public TouchEnabled As Boolean    ' true if touch screen active; false if not

    Sub New()

    End Sub
End Class

''' <summary>
''' Contains a defined design for a particular browser-controlled device
''' </summary>
<Serializable()> Public Class BrowserDeviceInfo
    Public Name As String ' pre-defined browser device name. These are designed to support a specific set of domains
    ''' <summary>
    ''' The constructor creates neither list, so both are Nothing until assigned.
    ''' </summary>
    Public DisplayOptions As ArrayList  ' list of BrowserDeviceDisplayOption objects. 
    Public DisplayPages As ArrayList    ' An array of URL's that define possible available pages designed for this device

    Sub New()

    End Sub
End Class
#End Region
