''' <summary>
''' Defines the status values for a keypad hub and for a USB device's configuration, and a structure
''' that holds a message together with its handle and two parameters.
''' </summary>
Public Enum KeypadHubStatusEnum
    OK
    Disabled
    NotWorking
End Enum

''' <summary>
''' Values count up by one from OK = 0 to DeviceNotWorking2 = 31, so a numeric status n is the nth
''' member, and reordering members changes which status a number means.
''' </summary>
Public Enum USBConfigStatusEnum
    OK = 0
    DeviceNotConfiguredCorrectly
    WindowsCannotLoadDriver
    DriverCorrupted
    DeviceNotWorking
    DriverResourceNotManaged
    BootConfigurationConflict
    CannotFilter
    DriverLoaderMissing
    FirmwareMalfunction
    DeviceCannotStart
    DeviceFailed
    InsufficientResources
    CannotVerifyDeviceResources
    DeviceRequiresComputerRestart
    ReEnumerationIssue
    WindowsCannotIdentifyAllResources
    DeviceRequestingUnknownType
    DeviceDriverReinstallationRequired
    FailerUsingVxDLoader
    RegistryCorrupted
    SystemFailure
    DeviceIsDisabled
    SystemFailure2
    DeviceNotPresentNotWorkingOrMissingDrivers
    DeviceNotSetup
    DeviceNotSetup2
    InvalidLogConfiguration
    DeviceDriversNotInstalled
    DeviceIsDisabled2
    DeviceIRQConflict
    DeviceNotWorking2
End Enum

''' <summary>
''' Fields declared with Dim inside a Structure are Public. A structure gets sequential layout by
''' default, so the order declared here is the order in memory and must stay as it is if the
''' structure is marshalled.
''' </summary>
Friend Structure CWP
    Dim LParam As IntPtr
    Dim WParam As Integer
    Dim Message As UInt16
    Dim Handle As IntPtr
End Structure
