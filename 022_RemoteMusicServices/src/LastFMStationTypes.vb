''' <summary>
''' Gives each Last.fm station kind a fixed integer code, from 0 to 5.
''' </summary>
Public Enum LastFMStationTypes
    MyLibrary = 0
    RecommendedMusic = 1
    LovedMusic = 2
    NeighboursMusic = 3
    MusicTag = 4
    RecentStation = 5
End Enum
