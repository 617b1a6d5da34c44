Namespace AVMatrixSwitch
#Region "Enums"
    Public Enum LanraLorXLShutdownEnum
        Disable
        Enable
    End Enum

    Public Enum LanraLorXLTypeEnum
        LANRALOR_XLi
        LANRALOR_XLe
        UsingHPAmp
    End Enum

    ''' <summary>
    ''' Bit values that combine; for example, Zone1 Or Zone3 = 5. None (0) means no bit is set.
    ''' </summary>
    Public Enum LanraLorTriggerOutEnum
        None = 0
        Zone1 = 1
        Zone2 = 2
        Zone3 = 4       'a value of four indicates zone3
        Zones1_6 = 8    'a value of eight indicates zones 1-6
        Zones7_12 = 16  'a value of 16 indicates zones 7-12 enabled
    End Enum

    ''' <summary>
    ''' What the trigger input does: nothing, mute the page/mute zone group, or page it.
    ''' </summary>
    Public Enum ExtPageMuteEnableEnum
        Disable
        EnableMute
        EnablePage
    End Enum

    ''' <summary>
    ''' Which level of the trigger input turns the page or mute on.
    ''' </summary>
    Public Enum ExtPageMuteTriggerEnum
        WhenTriggerInHighEnable
        WhenTriggerInLowEnable
    End Enum

    Public Enum LanraLorTriggerEnum
        LowToHigh
        HighToLow
    End Enum
#End Region
End Namespace
