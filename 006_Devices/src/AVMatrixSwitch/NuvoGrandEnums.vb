' Names the display dimming levels and the keypad buttons and press actions for the NuVo Grand
' keypad.
Namespace AVMatrixSwitch
    Public Enum NuvoGrandDimModeEnum
        DisplayOff
        Low
        Medium
        High
    End Enum
    ''' <summary>
    ''' Buttons start at 1, so 0, the unset default, matches no button.
    ''' </summary>
    Public Enum NuvoGrandKeypadButtonEnum
        OK = 1
        PlayPause = 2
        Prev = 3
        [Next] = 4
        PowerMute = 5
        Up = 6
        Down = 7
    End Enum
    Public Enum NuvoGrandKeypadActionEnum
        DownUp
        Down
        Up
    End Enum

End Namespace
