''' <summary>
''' What a media item is and what may be done with it; the values are bits and combine with Or.
''' </summary>
<Flags()> _
Public Enum MediaItemFlagsEnum
    TrackItem = 1
    StreamItem = 2
    CollectionItem = 8
    AllowAddToQueue = 4096
End Enum

''' <summary>
''' Why MediaLibrary.NotifyMediaLibraryChanged was raised.
''' </summary>
Public Enum MediaLibraryChangeReasonEnum
    LibraryAdded
    LibraryRemoved
    LibraryChanged
End Enum

''' <summary>
''' How a paged track query maps a page position to a media object: through an artist, genre or
''' album song list, through the title-sorted items that match a search prefix, or straight
''' through the title-sorted items.
''' </summary>
Friend Enum MLItemQueryStateEnum
    SongIndexMap
    SongWithSearchMap
    SongDirectMap
End Enum
