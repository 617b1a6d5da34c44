''' <summary>
''' Implicit values 0 to 3: two edge triggers, then two pulses.
''' </summary>
Public Enum TriggerSignalEnum
    TriggerLowToHigh
    TriggerHighToLow

    PulseLowToHighToLow
    PulseHighToLowToHigh
End Enum
Public Enum VolumeControlTypeEnum
    Absolute = 1 ' 0-100 in 1 unit steps
    Relative = 2 ' 0-100 in 5 unit steps
    NonAdjustable = 3 ' fixed volume
End Enum
