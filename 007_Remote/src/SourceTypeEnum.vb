Public Enum SourceTypeEnum
    None = 0
    RussoundAMFMTuner = 1
    RussoundXMTuner = 2
    NuvoAMFMTuner = 3
    NuvoXMTuner = 4

    WindowsMediaPlayer = 6
    BarixEstreamerPlayer = 7

    ''' <summary>
    ''' Unknown is 9 rather than 0, so an unset value reads as None.
    ''' </summary>
    Unknown = 9

    RussoundSiriusTuner = 10
    NuvoAMFM_T2SR = 11 ' Contains both AM/FM and SR
    NuvoSirius_T2SR = 12

    Onkyo_T4555_Tuner = 13
    NuvoT2DAB = 14

  ArcamT32 = 15

    Cambridge650T = 16

    BrowserSource = 17

End Enum
