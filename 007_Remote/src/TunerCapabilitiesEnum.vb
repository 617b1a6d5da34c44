''' <summary>
''' Lists tuner features as distinct powers of two, so several combine with Or into one value and
''' each is tested with And; for example, SeekUp Or SeekDown gives 12.
''' </summary>
Public Enum TunerCapabilitiesEnum
    None = 0
    RDS = 1
    Bands = 2
    SeekUp = 4
    SeekDown = 8
    Scan = 16
    ''' <summary>
    ''' Step is bracketed because Step is a Visual Basic keyword.
    ''' </summary>
    [Step] = 32
    QueryPresets = 64
    SelectPresets = 128
    SavePresets = 256
    DirectTuneAMFM = 512
    DirectTuneXMSirius = 1024
    DirectTuneDAB = 2048

    XMOptional = 4096
    SiriusOptional = 8192
    DABOptional = 16384
    PowerOnOff = 32768
    TunerStatus = 65536
    SignalStrengthAvailable = 131072
    AlwaysLockInStereo = 262144
    CanGetStationName = 524288
    CanGetDescription = 1048576
    CanGetModeInfo = 2097152
    ''' <summary>
    ''' LookBack is 2^22, the highest bit used, so every combination fits well within Integer.
    ''' </summary>
    LookBack = 4194304
End Enum
