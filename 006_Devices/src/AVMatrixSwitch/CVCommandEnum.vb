' Lists the per-zone and all-zone commands as implicitly numbered values: the zone commands run
' from 0 to 7 and GlobalZonePowerToggle starts again at 8.
Namespace AVMatrixSwitch

    Public Enum CVCommandEnum
        ZonePowerToggle
        ZoneAllPowerToggle
        ZoneSelectSource
        ZoneVolumeUp
        ZoneVolumeDown
        ZoneVolumeReset
        ZoneMute
        ZoneStatus

        GlobalZonePowerToggle
        GlobalSelectSource
        GlobalVolumeUp
        GlobalVolumeDown
        GlobalVolumeReset
        GlobalMute
        GlobalStatus

        ' The fixed-source toggle ("SF"); nothing queues it yet.
        SourceToggleFixed
        ZoneSourceToggleFixed
    End Enum

End Namespace
