' Configuration contract: the application, controller and license settings are read-write objects,
' and activation and deactivation take a serial number and return an ActivationErrorEnum. Tuner
' support is queried by SourceTypeEnum, and zone features by controller type. It also holds the
' source, zone and zone group lists, the page and sync settings, and music service credentials.
' Bitwise devices are found by a discovery call and then read back separately, and Bitwise events
' are filtered by event type together with either a zone or a source.
Imports System.Collections

Public Interface iSettings
  Function IsAppSetupRequired() As Boolean

  Function GetSettings() As Settings
  Function GetSoundDevices() As ArrayList

  Property Application() As ApplicationSettings
  Property Controller() As ControllerSettings
  Property License() As LicenseSettings

  ''' <summary>
  ''' Each call takes a serial number and returns an ActivationErrorEnum rather than a Boolean.
  ''' </summary>
  Function ActivateApplication(ByVal SerialNumber As String) As ActivationErrorEnum
  Function DeActivateApplication(ByVal SerialNumber As String) As ActivationErrorEnum

    Function GetAppVersionInformation() As AppVersionInformation
    Function GetControllerInfo(ByVal type As ControllerTypeEnum) As ControllerInfo

  ' iTuner support
  Function GetTunerCapabilities(ByVal TunerType As SourceTypeEnum) As Integer
  Function GetTunerTypeSupported(ByVal TunerType As SourceTypeEnum) As Integer

    ''' <summary>
    ''' Returns a ZoneFeatures mask that can hold several flags combined.
    ''' </summary>
    Function GetZoneFeatures(ByVal type As ControllerTypeEnum) As ZoneFeatures

  Property Source() As ArrayList
  Property Zone() As ArrayList
  Property ZoneGroups() As ArrayList

  Property PageSettings() As PageSetting
  Property SyncSettings() As MusicSyncSettings

  Function IsZoneGroupRecordAvailable() As Boolean
  ''' <summary>
  ''' Returns a Boolean result; a separate check reports whether recording is available.
  ''' </summary>
  Function RecordZoneGroup() As Boolean
  Property KeypadDisplayTitle() As String

  Function IsLastFMAvailable() As Boolean


  ' Supported Music services
  Property MusicServices() As ArrayList
  Function VerifyMusicServiceCredentials(ByVal Type As Remote.MusicServices.MusicServiceTypeEnum, ByVal UserName As String, ByVal Password As String, ByVal p1 As String, ByVal p2 As String) As Boolean
  Function GetMusicServiceSubscriptionLevel(ByVal Type As Remote.MusicServices.MusicServiceTypeEnum, ByVal UserName As String, ByVal Password As String) As Integer

    Function IsBitwiseServiceAvailable() As Boolean
    ''' <summary>
    ''' This call returns nothing, so discovered devices are read through GetBCXDevices.
    ''' </summary>
    Sub DiscoverBCXDevices()
    Function GetBCXDevices() As Remote.Bitwise.BCX()
    ''' <summary>
    ''' The filter's event type may also be None or All from BitwiseEventTypeEnum.
    ''' </summary>
    Function GetBitwiseEventsByEventTypeAndZoneID(ByVal EventType As Remote.Bitwise.BitwiseEventTypeEnum, ByVal ZoneID As Integer) As ArrayList
    Function GetBitwiseEventsByEventTypeAndSourceID(ByVal EventType As Remote.Bitwise.BitwiseEventTypeEnum, ByVal SourceID As Integer) As ArrayList
    ''' <summary>
    ''' A single entry point both inserts a new event and changes an existing one.
    ''' </summary>
    Sub AddOrUpdateBitwiseEvent(ByVal bwEvent As Remote.Bitwise.BitwiseEvent)

    Function GetBrowserControlledDevices() As ArrayList
End Interface
