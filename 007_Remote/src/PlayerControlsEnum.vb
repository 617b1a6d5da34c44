''' <summary>
''' The player controls a client may show for a MediaItem (MediaItem.Controls); bits, combined with
''' Or. Where the meaning is the same, the bits are those of BelnoVio.NowPlayingControlsEnum, whose
''' values 023 stores in the same field.
''' </summary>
<Flags()> _
Public Enum PlayerControlsEnum
    Play = 1
    Pause = 4
    Shuffle = 8
    Repeat = 16
    NextSong = 32
    PreviousSong = 64
    Seek = 256
    StartOver = 1024
    ShowCover = 2048
    Playlists = 262144
    NowPlayingImages = 134217728
End Enum
