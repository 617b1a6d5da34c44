''' <summary>
''' Per-zone feature flags as powers of two; None (0) means no features.
''' </summary>
Public Enum ZoneFeatures
    None = 0
    EQSettings = 1
    Loudness = 2
    ResetVolumeOnPower = 4
    PowerOnVolume = 8

    MaxVolume = 16
    PageVolume = 32
    PartyVolume = 64

    EnableMutePage = 128
    FixedVolume = 256
End Enum
