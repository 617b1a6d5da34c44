Public Enum MediaItemTypeEnum
    Unknown = 0
    AM = 1
    FM = 2
    WX = 4
    XM = 8
    Sirius = 16
    DAB = 32
    iNetRadio = 256
    WM = 4096
    iPod = 8192
    iTunes = 16384
    Other = 32768
    ''' <summary>
    ''' An item of a music service (Last.fm, SHOUTcast, RadioTime and the like): internet radio's
    ''' value, which the source masks, the player and the web UI know.
    ''' </summary>
    MusicService = iNetRadio
    ''' <summary>
    ''' Local video and picture libraries (022 MSManager).
    ''' </summary>
    Video = 262144
    Picture = 524288

    ''' <summary>
    ''' AllRadio leaves out WX (4); its value works out to 315.
    ''' </summary>
    AllRadio = AM Or FM Or XM Or Sirius Or iNetRadio Or DAB
End Enum
