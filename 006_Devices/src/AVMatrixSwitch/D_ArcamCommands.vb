' Holds the numeric command codes for the Arcam T32 tuner and a separate set of remote-control key
' codes.
Namespace AVMatrixSwitch
    ''' <summary>
    ''' Values are explicit and have gaps (4 then 8, 27 then 32), so a code is fixed by its number
    ''' and not by its position. A new member needs its own explicit value, or it takes the previous
    ''' value plus one.
    ''' </summary>
    Friend Enum ArcamT32CommandsEnum
        Power = 0
        DisplayBrightness = 1
        RequestFMGenre = 2
        RequestSoftwareVersion = 3
        RestoreFactoryDefaults = 4
        SimulateRC = 8
        DisplayInfo = 9
        RequestMuteStatus = 14
        RequestRDSInfo = 18
        RequestMenuStatus = 20
        RequestTunerPreset = 21
        Tune = 22
        SelectPreset = 23
        RequestStationInfo = 24
        RequestCategoryInfo = 25
        RequestMusicInfo = 26
        GetPresetInfo = 27
        DABEraseOrScan = 32
        EnableStereoOrMono = 33
        EnableRDS = 34
        RequestRadioSignalStrength = 35
        SelectBand = 36
        ProgramPreset = 37
        Seek = 38
        ' Reply names the receive code lists with no command code known; numbered past a byte,
        ' so no reply matches them.
        RadioData = 256
        MonoStereo = 257
        RDSPresent = 258
        StationAutostore = 259
        RDSText = 260
        RDSTime = 261
        TestMode = 262
        PresetDefined = 263
        NoSpanBand = 264
        CurrentStationInfo = 265
    End Enum

    ''' <summary>
    ''' Digits map to themselves (ThreeDigit = 3), so a digit d can be cast straight to its code. OK
    ''' = 87 sits well outside that run.
    ''' </summary>
    Friend Enum ArcamT32RCCommandsEnum
        ZeroDigit = 0
        OneDigit = 1
        TwoDigit = 2
        ThreeDigit = 3
        FourDigit = 4
        FiveDigit = 5
        SixDigit = 6
        SevenDigit = 7
        EightDigit = 8
        NineDigit = 9
        OK = 87
    End Enum
End Namespace
