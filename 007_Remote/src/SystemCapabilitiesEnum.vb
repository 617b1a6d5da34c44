''' <summary>
''' Capability flags, each a distinct power of two from 1 to 131072, so a system's support is one
''' mask combining several values and tested bit by bit with And; 1024 and 2048 are not used.
''' </summary>
Public Enum SystemCapabilitiesEnum
    SupportLoudnessCompensation = 1
    SupportHardwareMasterMode = 2
    SupportHardwarePartyMode = 4
    SupportHardwareDND = 8
    SupportHardwareKeypadLock = 16

    SupportPowerOnVolume = 32
    SupportMaximumVolume = 64
    SupportVolumeReset = 128

    SupportPageVolume = 256
    SupportMutePaging = 512

    SupportRussoundKeypadLCDColor = 4096

    SupportRelativeVolumeControlOnly = 8192
    SupportEQSettings = 16384

    ' controller features reported by 023 RemoteServer
    Remote = 32768
    Thermostat = 65536
    RFIR = 131072
    Connectors = 262144
End Enum
