' <summary>
' Special Collection Flags.
' </summary>
Public Enum MusicServiceCollectionFlagsEnum
    ' <summary>
    ' Not set.
    ' </summary>
    None = 0
    ' <summary>
    ' The item is a track that can be played.
    ' </summary>
    MediaItemTrack = 1
    ' <summary>
    ' Item is a streaming URL.
    ' </summary>
    MediaItemStream = 2
    ' <summary>
    ' The item is a radio station.
    ' </summary>
    MediaItemStation = 4
    ' <summary>
    ' The item represents a collection i.e., container of tracks "Album".
    ' </summary>
    MediaCollection = 8
    ' <summary>
    ' The item is a navigation collection which a client use to present the contents in
    ' a staged fashion. "Genre".
    ' </summary>
    GroupedCollection = 16
    ' <summary>
    ' Indicates ImagesRecommended set.
    ' </summary>
    SelectByImagesRecommended = 256
    ' <summary>
    ' Indicates AllowAddToQueue set.
    ' </summary>
    AllowAddToQueue = 4096
    ' <summary>
    ' Indicates AllowSelect set.
    ' </summary>
    AllowSelect = 8192
    ' <summary>
    ' Indicates AllowRefresh set.
    ' </summary>
    AllowRefresh = 16384
    ' <summary>
    ' Indicates AllowDelete set.
    ' </summary>
    AllowDelete = 32768
    ' <summary>
    ' Indicates AllowEject set.
    ' </summary>
    AllowEject = 65536
    ' <summary>
    ' Indicates both AllowSortAndIndex set.
    ' </summary>
    AllowSortAndIndex = 131072
End Enum
