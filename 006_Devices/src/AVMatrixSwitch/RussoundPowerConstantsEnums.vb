' Lists the matrix models the program knows and the Russound RNET keypad key codes.
Namespace AVMatrixSwitch
    ''' <summary>
    ''' Values are implicit and follow declaration order, not vendor. UnknownModel is 7 and sits
    ''' between the Xantech and later NUVO models, so any new model belongs at the end to keep
    ''' stored numbers valid.
    ''' </summary>
    Public Enum MatrixTypes
        NUVO_Concerto
        NUVO_Essentia
        Russound_CAV_6_6
        Russound_CAM_6_6
        Xantech_ZPR6810
        Xantech_MC44
        Xantech_MC88
        UnknownModel
        NUVO_Grand_Concerto
        Russound_CAA66
        Russound_CAS44
        NUVO_Simplese
        MultiSource_MediaPlayer
        LanraLorXLe_Matrix
        LanraLorXLi_Matrix
        NUVO_Essentia_E6G
        Russound_ACA_E5
        Russound_MCA_C5
        LanraLorDemo_Matrix
        ChannelVision_ARIA
    End Enum

    ''' <summary>
    ''' Values are explicit and not sorted. Several functions have two codes (Stop 109 and 27, Pause
    ''' 110 and 30, Play 115 and 26, VolUp 127 and 11, VolDown 128 and 12), so a match on a key must
    ''' check both. Digits 1 to 9 equal their value, but 0 is 10 and Enter is 17.
    ''' </summary>
    Public Enum Russound_UNO_S2_Keys
        RNET_KEYCODE_Setup = 100
        RNET_KEYCODE_Previous = 103
        RNET_KEYCODE_Next = 104
        RNET_KEYCODE_Plus = 105
        RNET_KEYCODE_Minus = 106
        RNET_KEYCODE_SourceStep = 107
        RNET_KEYCODE_PowerOnOff = 16
        RNET_KEYCODE_Stop = 109
        RNET_KEYCODE_Stop2 = 27
        RNET_KEYCODE_Pause = 110
        RNET_KEYCODE_Pause2 = 30
        RNET_KEYCODE_Fav1 = 111
        RNET_KEYCODE_Fav2 = 112
        RNET_KEYCODE_Play = 115
        RNET_KEYCODE_Play2 = 26
        RNET_KEYCODE_VolUp2 = 11
        RNET_KEYCODE_VolDown2 = 12
        RNET_KEYCODE_VolUp = 127
        RNET_KEYCODE_VolDown = 128
        RNET_KEYCODE_Rewind = 48
        RNET_KEYCODE_FastForward = 47
        RNET_KEYCODE_Guide = 40
        RNET_KEYCODE_Menu = 32
        RNET_KEYCODE_MenuUp = 33
        RNET_KEYCODE_MenuDown = 34
        RNET_KEYCODE_MenuLeft = 35
        RNET_KEYCODE_MenuRight = 36
        RNET_KEYCODE_MenuSelect = 37
        RNET_KEYCODE_MenuExit = 38
        RNET_KEYCODE_Mute = 13
        RNET_KEYCODE_Info = 39
        RNET_KEYCODE_Input = 24
        RNET_KEYCODE_Last = 18
        RNET_KEYCODE_Sleep = 57
        RNET_KEYCODE_ChannelUp = 14
        RNET_KEYCODE_ChannelDown = 15
        RNET_KEYCODE_Record = 31
        RNET_KEYCODE_1 = 1
        RNET_KEYCODE_2 = 2
        RNET_KEYCODE_3 = 3
        RNET_KEYCODE_4 = 4
        RNET_KEYCODE_5 = 5
        RNET_KEYCODE_6 = 6
        RNET_KEYCODE_7 = 7
        RNET_KEYCODE_8 = 8
        RNET_KEYCODE_9 = 9
        RNET_KEYCODE_0 = 10
        RNET_KEYCODE_Enter = 17
    End Enum
End Namespace
