''' <summary>
''' Now-playing fields as powers of two, so several combine with Or.
''' </summary>
Public Enum NowPlayingInfoEnum
    Station = 1
    Song = 2
    Album = 4
    Artist = 8
    Track = 16
    NumberOfTracks = 32

    Progress = 64
End Enum
