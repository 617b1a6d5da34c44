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

    Analog = 18
    SPDIF = 19
    OpticalDrive = 20
    iPod = 21
    UPnPMSInputFeed = 22

    ' Tuner model kinds (capability and band tables of AVSource_Tuner); no source is created with them.
    Tuner_AMFM = 30
    Tuner_AMFM_RDS = 31
    Tuner_AMFM_DAB = 32
    Tuner_AMFM_Sirius = 33
    Tuner_AMFM_Sirius_2 = 34
    Tuner_AMFM_Sirius_DAB = 35
    Tuner_AMFM_Sirius_DAB_2 = 36
    Tuner_AMFM_XM_Sirius_DAB = 37
    Tuner_XM = 38
    Tuner_XM_2 = 39
    Tuner_Sirius = 40

End Enum
