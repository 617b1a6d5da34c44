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
End Enum
