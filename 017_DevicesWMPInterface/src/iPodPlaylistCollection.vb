' Keeps a private reference to an iPodMediaLibrary in _iPodML for this playlist collection.
Partial Public Class iPodPlaylistCollection
    Private _iPodML As iPodMediaLibrary
End Class
