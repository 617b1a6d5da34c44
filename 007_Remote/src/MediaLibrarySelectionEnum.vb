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

End Enum
