''' <summary>
''' Playback states, numbered from 0 in declaration order, Stopped through Buffering.
''' </summary>
Public Enum NowPlayingStatusEnum
    Stopped
    Paused
    Playing
    Retrying
    Buffering
End Enum
