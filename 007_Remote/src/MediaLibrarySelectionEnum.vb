Public Enum MediaLibrarySelectionEnum
    ''' <summary>
    ''' ByItem is implicitly 0, so it cannot be tested as a flag bit.
    ''' </summary>
    ByItem
    ByAlbum
    ByArtist
    ByGenre = 4
    ByPlaylist = 64

    ' Logical OR of above
    AlbumsByArtist = ByAlbum Or ByArtist
    AlbumsByGenre = ByAlbum Or ByGenre
    ByItemDetail = 16
    ByItemDetailForPlaylist = 128
    ByFavorites = 256

    ByAllGenres = 512     ' special

    ' Every track of the artists or genres the filter selects.
    ArtistTracks = 1024
    GenreTracks = 2048

End Enum
