' Zone, mute, volume and source event kinds, plus None and All.
Namespace Bitwise
Public Enum BitwiseEventTypeEnum
    ZoneOn
    ZoneOff
    MuteOn
    MuteOff
    VolumeUp
    VolumeDown
    VolumeChanged
    SourceChanged
    SourceActive
    SourceInactive

    None
    All
End Enum
End Namespace
