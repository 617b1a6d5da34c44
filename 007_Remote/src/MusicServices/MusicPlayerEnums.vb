Namespace MusicServices
Public Enum PlayerSettingsEnum
    RequiresItemCaching = 1
    IsContinuousStream = 2
    SupportsGetNextMediaItem = 4
    SupportsGetExtendedMetaData = 8
    ImplementsNativeScrobbling = 16
    DisplayTitle = 32
    DisplayArtist = 64

    SupportsDisplayProgressInfo = 256    ' If false, system will hide Progress Bar and Track Length NowPlayingInfoEnums
    SupportsPositioningWithinTrack = 512 ' If true, supports ability to seek within current track
    SupportsMoveToNextTrack = 1024
    SupportsMoveToPreviousTrack = 2048

    SupportsShuffleMode = 4096
    SupportsRepeatMode = 8192

    SupportsDisplayQueue = 16384   ' If false, the queue is hidden on the KPL
    SupportsFavorites = 65536      ' If false, Favorites Option is grayed out
    SupportsThumbsUpDown = 131072
    SupportsStarRating = 262144
    SupportsSaveAsPlaylist = 2097152
    Enabled = 524288                 ' set by 022 MSiPod when a standard iPod docks

    ''' <summary>
    ''' Built with +, which equals Or only while every term is a distinct bit; a repeated term would
    ''' carry into another flag. Value is 2129664.
    ''' </summary>
    DiscBasedSettings = _
        SupportsDisplayProgressInfo + _
    SupportsPositioningWithinTrack + _
    SupportsMoveToNextTrack + _
    SupportsMoveToPreviousTrack + _
    SupportsShuffleMode + _
    SupportsRepeatMode + _
    SupportsDisplayQueue + _
    SupportsSaveAsPlaylist

    ''' <summary>
    ''' Stations tuned from presets: one continuous stream with no track moves.
    ''' </summary>
    PresetBasedSettings = IsContinuousStream
End Enum

Public Enum SHOUTcastSortByEnum
    ListenerCount
    Name
End Enum

''' <summary>
''' Unknown is -1 and All is 1000, and 3 equals 1 Or 2, so these values cannot be combined as flags.
''' </summary>
Public Enum MusicServiceTypeEnum
    Unknown = -1
    WindowsMedia = 0
    iTunes = 1
    iPod = 2
    SHOUTcast = 3
    RadioTime = 4
    iNetCustom = 5
    LastFm = 6
    MP3tunes = 7
    MediaLibraryVideoLocal = 8
    MediaLibraryPictureLocal = 9

    All = 1000
End Enum

Public Enum RadioTimeLocationInfoEnum
    AutoDetect
    ByZip
    ByLatLong
    ByCityAndCountry
End Enum

End Namespace
