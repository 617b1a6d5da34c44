' Names the LanraLor matrix commands, the error codes, the internal and external six-zone layouts,
' and the external page/mute modes.
Namespace AVMatrixSwitch

#Region "Enums"
    ''' <summary>
    ''' Numbering is implicit from 0 (Reset = 0, UpdateFirmware = 13, Shutdown = 14), so the order
    ''' must stay as it is.
    ''' </summary>
    Public Enum LanraLorCommandsEnum
        Reset
        GetSystemInfo
        SetAllOff
        SetVolume
        SetZoneInfo
        SetBass
        SetTreble
        SetLoudness
        GetNumberControllers
        SendIR
        SetTriggerOutMode
        SetTriggerOut
        GetTriggerIn
        UpdateFirmware        'this is used to identify the command used to update the firmware
        Shutdown
    End Enum

    ''' <summary>
    ''' HW_OK is 0, which is also the value of a variable of this type that was never set.
    ''' </summary>
    Public Enum ZalteVexErrorEnum
        HW_OK
        HW_UnknownError
    End Enum

    Public Enum LanraLorMatrixEnum
        INT_SIX_ZONE
        EXT_SIX_ZONE
    End Enum

    Public Enum LanraLorExtPageMuteEnum
        None
        ExternalMute
        ExternalPage
    End Enum
#End Region

End Namespace
