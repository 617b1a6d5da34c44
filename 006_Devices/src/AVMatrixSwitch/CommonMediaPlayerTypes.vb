' Defines a media player's playback state and repeat mode, the kinds of state change a player
' reports, and the player backends configuration can choose, each in its own namespace.
Namespace AVMatrixSwitch
    Public Enum PlayerStateEnum
        Normal      '.Not in stop or play mode.
        Stopped
        Playing
        Paused
        FastForward
        Rewind
        ''' <summary>
        ''' Play-all and shuffle appear as separate states rather than flags, so a player is in
        ''' exactly one of these values at a time.
        ''' </summary>
        PlayingAll
        PlayingShuffle
        PlayingAllShuffle
    End Enum

    Public Enum RepeatModeEnum
        RepeatOff
        RepeatOn
        RepeatOnceOnly
    End Enum
End Namespace

Namespace MediaPlayer
    ''' <summary>
    ''' Each value names a single aspect of the player that changed, so one change is one value and
    ''' not a combination.
    ''' </summary>
    Public Enum MediaPlayerStateChangeEnum
        SongPositionChange
        PlayingStatusChange
        MetaDataChange
        QueueChange
        RepeatChange
        ShuffleChange
        NowPlayingImagesAvailableChange
    End Enum
End Namespace

Namespace MediaPlayer.Configuration
    Public Enum MediaPlayerTypeEnum
        NoPlayerDefined
        WMPlayer
        BassPlayer
        QuickTimePlayer
    End Enum
End Namespace
