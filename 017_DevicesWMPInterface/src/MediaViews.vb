''' <summary>
''' Values from 8 upward are single bits and can be tested as flags. AlbumsByArtist (3) equals
''' ByAlbum Or ByArtist (1 + 2), and AlbumsByGenre (5) equals ByAlbum Or ByGenre (1 + 4).
''' </summary>
Public Enum MediaViews
    Unknown = -1
    All = 0
    ByAlbum = 1
    ByArtist = 2
    ByGenre = 4
    AlbumsByArtist = 3
    AlbumsByGenre = 5

    'iTunes specific categories
    ByComposer = 8
    ByConductor = 16
    'NowPlaying Applies to any player type
    NowPlaying = 32
    MyPlaylists = 64
    ByYearReleased = 128
    AutoPlaylists = 256

    ByMacros = 512
    'Special playlists applies to both WMP and iTunes - Moved this to the Library Class
    ShuffleMode = 1024
    RepeatMode = 2048

    iPod = 4096
    ClearQueue = 8192       'Really just a playlist, but we manage it internally
    PlayQueue = 16384       'Really just a playlist, but we manage it internally

    'iTunes only - for now.
    iNetRadio = &H10000                 '  0x00010000 - applies to iTunes AND VMR
    iNetRadio_AllStations = &H20000     '  0x00020000 - Could cause a potential conflict ... the g_vbtGroupAllMusic variable meant for the local tracks only is used
    iNetRadio_Favorites = &H40000       '  0x00040000 - The new iTunes NetRadio only allows favorites
    iNetRadio_ByCategory = &H80000      '  0x00080000 - Currently used in iTunes ( see g_vbtGroupByCategories )
    iNetRadio_StationsByCategory = &H100000 '  0x00100000 - From VMR.  I do not think this is in iTunes, but add it anyway for future use.
    iNetRadio_Category = &H200000       '  0x00200000 - All of the categories
    iNetRadio_Station = &H400000        '  0x00400000 - All of the stations in each of the categories
    ''' <summary>
    ''' &amp;H800000 is unassigned, so Tuner values start one bit above the iNetRadio range.
    ''' </summary>
    Tuner = &H1000000                   '  0x01000000 - Applies to iTunes AND VMR
    Tuner_AllStations = &H2000000       '  0x02000000 - Applies to iTunes AND VMR
    Tuner_ByCategory = &H4000000        '  0x04000000 - Applies to iTunes AND VMR
    Tuner_ByFavorites = &H8000000       '  0x08000000 - Applies to iTunes AND VMR
    Tuner_Station = &H10000000          '  0x10000000 - Applies to iTunes AND VMR

    'Video libraries, listed like albums
    VideoAlbums = &H20000000
    VideoMovies = &H40000000

End Enum
