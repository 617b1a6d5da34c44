' Models media items as a class tree. MediaItemBase holds the library ID, capability flags, ID,
' title and type; MediaItemTrackOrStream adds track and stream metadata; MediaItemTrack fixes the
' flags to a track item and adds DRM and raw-item access. MusicServiceCollectionItem groups a list
' of items with a count and image, and MusicServiceStreamItem keeps station details in plain
' backing fields. MusicServiceStreamItem2, ITMediaItem and iPodMediaItem are adapters: their
' overridden getters read live from a radio station entry, an iTunes COM track or an iPod database
' track, and their overridden setters discard values. iTunesMediaID packs four iTunes identifiers
' into comma-separated text and back.
Imports RadioLibrary

''' <summary>
''' Defines an individual mediaitem.
''' </summary>
''' <remarks></remarks>
Public Class MediaItemBase
    ''' <summary>
    ''' Holds media item classes
    ''' </summary>
    ''' <remarks></remarks>
    Private _Flags As MediaItemFlagsEnum
    ''' <summary>
    ''' iPodMediaItem.FileOrStreamURL reads this value to find its library, so changing it changes
    ''' where that item's file path is resolved.
    ''' </summary>
    Private _MediaLibraryID As String
    ''' <summary>
    ''' Holds type actually returned
    ''' </summary>
    ''' <remarks></remarks>
    Private _Type As Remote.MediaItemTypeEnum
    Private _ServiceType As String
    ''' <summary>
    ''' The ID is typed Object because subclasses return different kinds of value: a String stream
    ''' ID, a boxed iTunesMediaID structure, or the iPod track's Id.
    ''' </summary>
    Private _ID As Object
    Private _Title As String

    Public Sub New(ByVal LibID As String, ByVal MediaItemFlags As MediaItemFlagsEnum)
        _MediaLibraryID = LibID
        _Flags = MediaItemFlags
        ' The flags must equal TrackItem exactly for AllowAddToQueue to be added. A caller passing
        ' TrackItem combined with other bits keeps its flags unchanged. MediaItemTrack always
        ' passes plain TrackItem, so every track subclass gains AllowAddToQueue; stream and
        ' collection items do not.
        If _Flags = MediaItemFlagsEnum.TrackItem Then _Flags = _Flags Or MediaItemFlagsEnum.AllowAddToQueue
    End Sub
    ''' <summary>
    ''' Different classes of media provide different capabilities
    ''' the flags property holds lists of capabilities.
    ''' </summary>
    Public Property Flags() As MediaItemFlagsEnum
        Get
            Return _Flags
        End Get
        Set(ByVal value As MediaItemFlagsEnum)
            _Flags = value
        End Set
    End Property
    ''' <summary>
    ''' Defines the main ID for a mediaitem.  Used by client to refer
    ''' to object when calling methods in the server.
    ''' </summary>
    Public Overridable Property ID() As Object
        Get
            ' Every adapter subclass here overrides ID to read from its own source. For those
            ' objects this field is never read, and setting ID has no effect.
            Return _ID
        End Get
        Set(ByVal value As Object)
            _ID = value
        End Set
    End Property
    ''' <summary>
    ''' Defines the designator of the containerin which the mediaitem
    ''' resides.
    ''' </summary>
    Public Overridable Property MediaLibraryID() As String
        Get
            Return _MediaLibraryID
        End Get
        Set(ByVal value As String)
            _MediaLibraryID = value
        End Set
    End Property
    ''' <summary>
    ''' Differentiates between different types of media when the
    ''' media provides multiple views.  For instance iPOd provides
    ''' folder and track views and this property would be used to
    ''' let the client know which is which.
    ''' </summary>
    Public Property ServiceType() As String
        Get
            ' iPodMediaItem sets this to "iPod" in its constructor. The other classes here leave
            ' it Nothing unless a caller assigns it.
            Return _ServiceType
        End Get
        Set(ByVal value As String)
            _ServiceType = value
        End Set
    End Property
    ''' <summary>
    ''' Used to display the media item title properly in the
    ''' track and/or folder views
    ''' </summary>
    Public Overridable Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property
    ''' <summary>
    ''' Distinguishes between the class types.
    ''' </summary>
    Public Overridable Property Type() As Remote.MediaItemTypeEnum
        Get
            ' Until it is set, this returns the enum's zero value. The adapter subclasses override
            ' it to return a fixed constant.
            Return _Type
        End Get
        Set(ByVal value As Remote.MediaItemTypeEnum)
            _Type = value
        End Set
    End Property

End Class
''' <summary>
''' Defines siginificant properties of a media track or stream.
''' </summary>
''' <remarks></remarks>
Public Class MediaItemTrackOrStream : Inherits MediaItemBase
    ''' <summary>
    ''' These are backing fields for the default property bodies. The adapter subclasses override
    ''' most Overridable properties, so for them these fields stay unused. LastPlayed and
    ''' ArtistImagePictsAvailable are not Overridable, so they always store what is set.
    ''' </summary>
    Private _Artists As String, _Duration As Double, _FileOrStreamURL As String,
            _Album As String, _Artwork As String, _Composers As String,
            _Conductors As String, _Genre As String, _LastPlayed As Date,
            _Track As String, _Released As String
    Private _ArtistImagePictsAvailable As Boolean
    ''' <summary>
    ''' Constructs the object.
    ''' </summary>
    ''' <param name="LibID"></param>
    ''' <param name="ClassType"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal LibID As String, ByVal ClassType As MediaItemFlagsEnum)
        ' The caller's flags go straight to the base constructor. Only exactly TrackItem gains
        ' AllowAddToQueue there.
        MyBase.New(LibID, ClassType)
    End Sub
    ''' <summary>
    ''' Album associated with item.
    ''' </summary>
    Public Overridable Property Album() As String
        Get
            Return _Album
        End Get
        Set(ByVal value As String)
            _Album = value
        End Set
    End Property

    Public Property ArtistImagePictsAvailable() As Boolean
        Get
            Return _ArtistImagePictsAvailable
        End Get
        Set(ByVal value As Boolean)
            _ArtistImagePictsAvailable = value
        End Set
    End Property

    Public Overridable Property Artwork() As String
        Get
            Return _Artwork
        End Get
        Set(ByVal value As String)
            _Artwork = value
        End Set
    End Property
    ''' <summary>
    ''' Artist associated with item.
    ''' </summary>
    Public Overridable Property Artists() As String
        Get
            Return _Artists
        End Get
        Set(ByVal value As String)
            _Artists = value
        End Set
    End Property
    ''' <summary>
    ''' Composer associated with item.
    ''' </summary>
    Public Overridable Property Composers() As String
        Get
            Return _Composers
        End Get
        Set(ByVal value As String)
            _Composers = value
        End Set
    End Property
    ''' <summary>
    ''' Conductor associated with item
    ''' </summary>
    Public Overridable Property Conductors() As String
        Get
            Return _Conductors
        End Get
        Set(ByVal value As String)
            _Conductors = value
        End Set
    End Property
    ''' <summary>
    ''' Duration of piece
    ''' </summary>
    Public Overridable Property Duration() As Double
        Get
            ' The base version returns whatever was stored. Overrides differ: the iPod item
            ' returns seconds from its TimeSpan, and MusicServiceStreamItem2 always returns 0.
            Return _Duration
        End Get
        Set(ByVal value As Double)
            _Duration = value
        End Set
    End Property
    ''' <summary>
    ''' Genre associated with item
    ''' </summary>
    Public Overridable Property Genres() As String
        Get
            Return _Genre
        End Get
        Set(ByVal value As String)
            _Genre = value
        End Set
    End Property
    ''' <summary>
    ''' Universal path to the item.
    ''' </summary>
    Public Overridable Property FileOrStreamURL() As String
        Get
            Return _FileOrStreamURL
        End Get
        Set(ByVal value As String)
            _FileOrStreamURL = value
        End Set
    End Property
    ''' <summary>
    ''' Last time item was played (local copy)
    ''' </summary>
    Public Property LastPlayed() As Date
        Get
            ' Until set, this holds the Date default value, since nothing here assigns it.
            Return _LastPlayed
        End Get
        Set(ByVal value As Date)
            _LastPlayed = value
        End Set
    End Property
    ''' <summary>
    ''' Year item was released.
    ''' </summary>
    Public Overridable Property Released() As String
        Get
            Return _Released
        End Get
        Set(ByVal value As String)
            _Released = value
        End Set
    End Property
    ''' <summary>
    ''' Track item number.
    ''' </summary>
    Public Overridable Property Track() As String
        Get
            Return _Track
        End Get
        Set(ByVal value As String)
            _Track = value
        End Set
    End Property

End Class
''' <summary>
''' Defines the properties of singular mediaitem.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class MediaItemTrack : Inherits MediaItemTrackOrStream

    Public Sub New(ByVal LibID As String)
        ' Every concrete track type passes exactly TrackItem here, so the base constructor also
        ' adds AllowAddToQueue for all of them.
        MyBase.New(LibID, MediaItemFlagsEnum.TrackItem)
    End Sub
    ''' <summary>
    ''' Used with drm protected items to add or extract license
    ''' files
    ''' </summary>
    Public MustOverride Property DRMProtected() As Boolean

    Public Overridable Property GetItem() As Object
        Get
            ' By default the getter returns Nothing and the setter ignores its value. Each adapter
            ' overrides the getter to return its underlying source object.
            Return Nothing
        End Get
        Set(ByVal item As Object)

        End Set
    End Property

End Class
''' <summary>
''' Contains the service track stream
''' </summary>
''' <remarks></remarks>
Public Class MusicServiceCollectionItem : Inherits MediaItemBase

    ''' <summary>
    ''' Collections start with AllowSortAndIndex in CollectionFlags and a total of -1, which is
    ''' distinct from a real count of 0. _MediaItems starts as Nothing, so a list must be assigned
    ''' before the items can be used.
    ''' </summary>
    Private _CollectionFlags As MusicServiceCollectionFlagsEnum = _
        MusicServiceCollectionFlagsEnum.AllowSortAndIndex,
        _Description, _GroupName, _ImageURL As String,
        _MediaItems As Generic.List(Of MediaItemBase),
        _TotalItemsAvailable As Integer = -1

    Public Sub New(ByVal LibraryID As String)
        ' The CollectionItem flag is not exactly TrackItem, so no AllowAddToQueue bit is added.
        MyBase.New(LibraryID, MediaItemFlagsEnum.CollectionItem)
    End Sub

    Public Property CollectionFlags() As MusicServiceCollectionFlagsEnum
        Get
            Return _CollectionFlags
        End Get
        Set(ByVal value As MusicServiceCollectionFlagsEnum)
            _CollectionFlags = value
        End Set
    End Property
    ''' <summary>
    ''' Description of the item (as opposed to its absolute contents)
    ''' </summary>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    ''' <summary>
    ''' Represents the group name (i.e. Genre, Artist, Album etc)
    ''' when the class type is Group.
    ''' </summary>
    Public Property GroupName() As String
        Get
            Return _GroupName
        End Get
        Set(ByVal value As String)
            _GroupName = value
        End Set
    End Property
    ''' <summary>
    ''' Images associated with each item.
    ''' </summary>
    Public Property ImageURL() As String
        Get
            Return _ImageURL
        End Get
        Set(ByVal value As String)
            _ImageURL = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the list of mediaitems contained within the complete
    ''' collectionitem
    ''' </summary>
    Public Property MediaItems() As Generic.List(Of MediaItemBase)
        Get
            ' Returns Nothing unless a list has been assigned. The list is stored and returned as
            ' given, so changes by any holder are seen by all.
            Return _MediaItems
        End Get
        Set(ByVal value As Generic.List(Of MediaItemBase))
            _MediaItems = value
        End Set
    End Property
    ''' <summary>
    ''' Collectionitems, when part of a group need to provide a count of the items in
    ''' them (the client assumes that this is the total, so that is reported)
    ''' </summary>
    Public Property TotalItemsAvailable() As Integer
        Get
            ' Returns -1 until a caller sets a count.
            Return _TotalItemsAvailable
        End Get
        Set(ByVal value As Integer)
            _TotalItemsAvailable = value
        End Set
    End Property
End Class
''' <summary>
''' Holds the information that defines a music stream
''' </summary>
''' <remarks></remarks>
Public Class MusicServiceStreamItem : Inherits MediaItemTrackOrStream

    ''' <summary>
    ''' Only _ListenerCount starts at -1. BitRate, Reliability and Rating start at 0, so a 0 there
    ''' cannot be told apart from an unset value.
    ''' </summary>
    Private _StationName, _StationCallSign, _StationSlogan, _StationFrequency,
            _StationPresetID, _Description, _GroupName, _Band As String,
            _BitRate As Integer, _ListenerCount As Integer = -1, _Reliability, _Rating As Integer

    Public Sub New(ByVal LibID As String)
        ' The StreamItem flag is not TrackItem, so stream items get no AllowAddToQueue bit from
        ' the base constructor.
        MyBase.New(LibID, MediaItemFlagsEnum.StreamItem)
    End Sub

    Public Property StationBand() As String
        Get
            Return _Band
        End Get
        Set(ByVal value As String)
            _Band = value
        End Set
    End Property

    Public Property BitRate() As Integer
        Get
            Return _BitRate
        End Get
        Set(ByVal value As Integer)
            _BitRate = value
        End Set
    End Property

    Public Property GroupName() As String
        Get
            Return _GroupName
        End Get
        Set(ByVal value As String)
            _GroupName = value
        End Set
    End Property

    Public Property ListenerCount() As Integer
        Get
            ' Returns -1 until a listener count is assigned.
            Return _ListenerCount
        End Get
        Set(ByVal value As Integer)
            _ListenerCount = value
        End Set
    End Property

    Public Property Rating() As Integer
        Get
            Return _Rating
        End Get
        Set(ByVal value As Integer)
            _Rating = value
        End Set
    End Property

    Public Property Reliability() As Integer
        Get
            Return _Reliability
        End Get
        Set(ByVal value As Integer)
            _Reliability = value
        End Set
    End Property

    Public Property StationSlogan() As String
        Get
            Return _StationSlogan
        End Get
        Set(ByVal value As String)
            _StationSlogan = value
        End Set
    End Property

    Public Property StationCallSign() As String
        Get
            Return _StationCallSign
        End Get
        Set(ByVal value As String)
            _StationCallSign = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Property StationFrequency() As String
        Get
            Return _StationFrequency
        End Get
        Set(ByVal value As String)
            _StationFrequency = value
        End Set
    End Property

    Public Property StationName() As String
        Get
            Return _StationName
        End Get
        Set(ByVal value As String)
            _StationName = value
        End Set
    End Property

    Public Property StationPresetID() As String
        Get
            Return _StationPresetID
        End Get
        Set(ByVal value As String)
            _StationPresetID = value
        End Set
    End Property

End Class
''' <summary>
''' Provides a container for information that is contained
''' in a track
''' </summary>
Public Class MusicServiceStreamItem2 : Inherits MediaItemTrack

    ''' <summary>
    ''' stn is the station found at construction and can be Nothing. StreamID keeps the ID the
    ''' caller passed, whether or not a station was found.
    ''' </summary>
    Private stn As Radio.RadioStation, StreamID As String

    Public Sub New(ByVal LibID As String, ByVal ID As String)
        MyBase.New(LibID)
        StreamID = ID
        ' The lookup runs only here. Later calls use whatever station object, or Nothing, was
        ' found now; they do not search again.
        stn = Radio.RadioDataBase.StationEntries.FindByID(ID)
    End Sub

    ''' <summary>
    ''' get station description
    ''' </summary>
    ''' <returns></returns>
    Public Function StationDescription() As String
        ' Returns an empty string rather than Nothing when no station was found.
        If stn IsNot Nothing Then Return stn.Description
        Return ""
    End Function

    Overrides Property Album() As String
        Get
            ' Streams carry no album data, so a fixed placeholder is returned and any assigned
            ' value is discarded. Artists, Composers, Conductors and Title below follow the same
            ' pattern.
            Return "Album information not available"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string, while ITMediaItem returns Nothing for Artwork. A caller checking
    ''' for missing artwork sees different values depending on the item type.
    ''' </summary>
    Overrides Property Artwork() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Artists() As String
        Get
            Return "Artist information not available"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Overrides Property Composers() As String
        Get
            Return "Composer information not available"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Overrides Property Conductors() As String
        Get
            Return "Conductor information not available"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Overrides Property DRMProtected() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' A stream has no fixed length here, so Duration is always 0 and assignments are ignored.
    ''' </summary>
    Overrides Property Duration() As Double
        Get
            Return 0
        End Get
        Set(ByVal value As Double)

        End Set
    End Property

    Overrides Property Genres() As String
        Get
            ' The station's category stands in for the genre. Without a station the result is
            ' "Other", the same fallback iPodMediaItem uses.
            If stn IsNot Nothing Then Return stn.Category
            Return "Other"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property GetItem() As Object
        Get
            ' Returns the station object itself, which is Nothing when the lookup in the
            ' constructor failed.
            Return stn
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Overrides Property ID() As Object
        Get
            ' Returns the constructor's ID even when no station matched. The setter discards its
            ' value, so the base _ID field is never used.
            Return StreamID
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property

    Overrides Property FileOrStreamURL() As String
        Get
            ' The station's Setting value serves as the playback URL. Without a station the result
            ' is an empty string.
            If stn IsNot Nothing Then Return stn.Setting
            Return ""
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Released() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Title() As String
        Get
            Return "Song name not available"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Track() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Type() As Remote.MediaItemTypeEnum
        Get
            ' Because this class inherits MediaItemTrack, its flags are TrackItem plus
            ' AllowAddToQueue, but Type reports MusicService.
            Return Remote.MediaItemTypeEnum.MusicService
        End Get
        Set(ByVal value As Remote.MediaItemTypeEnum)

        End Set
    End Property
End Class

''' <summary>
''' Holds the four integer identifiers of an iTunes track. ToString and Parse convert them to and
''' from comma-separated text in a fixed order.
''' </summary>
Friend Structure iTunesMediaID

    Dim SourceID As Integer, PlaylistID As Integer, TrackID As Integer, TrackDatabaseID As Integer

    Sub New(ByVal MediaObj As iTunesLib.IITTrack)
        ' The identifiers are copied once here, so later changes on the COM track are not
        ' reflected.
        SourceID = MediaObj.sourceID : PlaylistID = MediaObj.playlistID
        TrackID = MediaObj.trackID : TrackDatabaseID = MediaObj.TrackDatabaseID
    End Sub

    Public Overrides Function ToString() As String
        ' Fields are joined in the order Source, Playlist, Track, Database. For example, 5, 12,
        ' 340 and 9001 give "5,12,340,9001".
        Return SourceID & "," & PlaylistID & "," & TrackID & "," & TrackDatabaseID
    End Function

    Public Sub Parse(ByVal str As String)
        Dim piles() As String = str.Split(","c)
        ' Text that does not split into exactly four parts leaves all fields unchanged, so
        ' "5,12,340" does nothing. A part that CInt cannot convert throws, and because fields are
        ' assigned in order, earlier fields may already be updated. For example, "5,x,340,9001"
        ' sets SourceID to 5 and then throws.
        If piles.Length = 4 Then
            SourceID = CInt(piles(0))
            PlaylistID = CInt(piles(1))
            TrackID = CInt(piles(2))
            TrackDatabaseID = CInt(piles(3))
        End If
    End Sub
End Structure
''' <summary>
''' Derived from a track, contains information about tracks stored
''' in an iTunes library
''' </summary>
Public Class ITMediaItem : Inherits MediaItemTrack


    Private _Item As iTunesLib.IITTrack, _ID As iTunesMediaID

    Public Sub New(ByVal LibID As String, ByVal MediaObj As iTunesLib.IITTrack)
        MyBase.New(LibID)
        _Item = MediaObj
        ' The identifiers are captured once at construction. The ID property returns this
        ' snapshot, not a fresh read from the track.
        _ID = New iTunesMediaID(MediaObj)
    End Sub

    Overrides Property Album() As String
        Get
            Try
                ' If maps a Nothing album to an empty string, and any exception from the COM call
                ' also yields an empty string. The other iTunes getters use the same guard.
                Return If(_Item.Album, "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Finds cover art beside the track's file. It takes the folder from FileOrStreamURL up to and
    ''' including the last backslash, prefers folder.jpg there, and otherwise takes a file matching
    ''' AlbumArt*large.jpg. It returns Nothing when there is no backslash, no match, or any
    ''' exception. For example, \\host\share\Album\01.wma leads to a check for
    ''' \\host\share\Album\folder.jpg.
    ''' </summary>
    Function GetAlbumCoverPath() As String
        Try
            Dim dir As String
            Dim path As String = FileOrStreamURL
            Dim DIndex As Integer = path.LastIndexOf("\"c)
            ' When FileOrStreamURL fell back to an empty string, LastIndexOf returns -1 and the
            ' method returns Nothing.
            If DIndex <> -1 Then
                dir = path.Substring(0, DIndex + 1)
                If System.IO.File.Exists(dir & "folder.jpg") Then
                    Return dir & "folder.jpg"
                Else
                    Dim results() As String
                    ' Directory.GetFiles does not guarantee an order, so with several matches the
                    ' file returned is whichever the file system lists first.
                    results = System.IO.Directory.GetFiles(dir, "AlbumArt*large.jpg")
                    If results.Length > 0 Then Return results(0)
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Overrides Property Artists() As String
        Get
            Try
                Return If(_Item.Artist, "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Composers() As String
        Get
            Try
                Return If(_Item.Composer, "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Conductors() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Duration() As Double
        Get
            Try
                ' Any exception from the COM track yields 0.
                Return _Item.Duration
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As Double)

        End Set
    End Property

    Overrides Property Genres() As String
        Get
            Try
                Return If(_Item.Genre, "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property ID() As Object
        Get
            Try
                ' The iTunesMediaID structure is boxed when returned as Object, so callers get a
                ' copy, and its ToString gives the comma-separated form.
                Return _ID
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    Overrides Property FileOrStreamURL() As String
        Get
            Try
                ' Location is only reachable through IITFileOrCDTrack. A track of another kind
                ' makes the cast throw, and the result is then an empty string. The path goes
                ' through the mapped-drive-to-UNC conversion, and a Nothing result also becomes an
                ' empty string.
                Return If(MediaLibraryBase.ConvertMappedDriveToUNCpath( _
                               CType(_Item, iTunesLib.IITFileOrCDTrack).Location), "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Released() As String
        Get
            Try
                Return If(CStr(_Item.Year), "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Title() As String
        Get
            Try
                Return If(_Item.Name, "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Track() As String
        Get
            Try
                ' TrackNumber is converted to String on return. Any exception yields an empty
                ' string.
                Return _Item.TrackNumber
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overrides Property DRMProtected() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Overrides Property Artwork() As String
        Get
            ' Always Nothing for iTunes items. The cover-file search is in GetAlbumCoverPath,
            ' which this property does not call.
            Return Nothing
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property GetItem() As Object
        Get
            ' Exposes the underlying COM track object itself.
            Return _Item
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Overrides Property Type() As Remote.MediaItemTypeEnum
        Get
            Return Remote.MediaItemTypeEnum.iTunes
        End Get
        Set(ByVal value As Remote.MediaItemTypeEnum)

        End Set
    End Property
End Class
''' <summary>
''' Holds significant features of track held in ipod
''' </summary>
''' <remarks></remarks>
Public Class iPodMediaItem : Inherits MediaItemTrack

    ''' <summary>
    ''' Holds respective ojects
    ''' </summary>
    Private _Item As SharePodLib.Parsers.iTunesDB.Track

    ''' <summary>
    ''' ServiceType is set to "iPod" here, so iPod tracks are marked as such without the caller
    ''' setting it.
    ''' </summary>
    Public Sub New(ByVal LibID As String, ByVal track As SharePodLib.Parsers.iTunesDB.Track)
        MyBase.New(LibID)
        _Item = track
        ServiceType = "iPod"
    End Sub

    Overrides Property Album() As String
        Get
            ' A Nothing album and an empty album both give the placeholder text. A whitespace-only
            ' album is returned unchanged.
            Dim ret As String = _Item.Album
            If ret IsNot Nothing Then
                If ret.Length = 0 Then Return "Album information not available"
                Return ret
            Else
                Return "Album information not available"
            End If
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' The key comes from the album text with '&amp;' replaced by '_', then passed to
    ''' MapNameToUniqueID, so every track with the same album text supplies the same input. For
    ''' example, "Rock &amp; Roll" becomes "Rock _ Roll", and a Nothing album becomes an empty
    ''' string.
    ''' </summary>
    Overrides Property Artwork() As String
        Get
            'this needs to return something unique for the particular album
            Return ApplicationGlobals.Globals.MapNameToUniqueID(If(_Item.Album, "").Replace("&"c, "_"c))
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Artists() As String
        Get
            ' Follows the same rule as Album: Nothing or empty gives the placeholder text.
            Dim ret As String = _Item.Artist
            If ret IsNot Nothing Then
                If ret.Length = 0 Then Return "Artist information not available"
                Return ret
            Else
                Return "Artist information not available"
            End If
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Composers() As String
        Get
            ' The composer is returned as is and may be Nothing, with no placeholder unlike Album
            ' and Artist.
            Return _Item.Composer
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Conductors() As String
        Get
            Return "Conductor information not available"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property DRMProtected() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Overrides Property Duration() As Double
        Get
            ' Converts the TimeSpan length to seconds. For example, a length of 3 minutes 25
            ' seconds gives 205.0.
            Return _Item.Length.TotalSeconds
        End Get
        Set(ByVal value As Double)

        End Set
    End Property

    Overrides Property Genres() As String
        Get
            ' A Nothing or empty genre is reported as "Other".
            Dim ret As String = _Item.Genre
            If ret IsNot Nothing Then
                If ret.Length = 0 Then Return "Other"
                Return ret
            Else
                Return "Other"
            End If
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property ID() As Object
        Get
            ' Returns the iPod database track's own Id, so IDs from this class are not comparable
            ' with iTunes or stream IDs.
            Return _Item.Id
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    Overrides Property FileOrStreamURL() As String
        Get
            Dim iPodLib As iPodMediaLibrary
            ' The library is looked up by MediaLibraryID on every call. When no library is found,
            ' the property returns Nothing.
            iPodLib = MediaLibrary.GetMediaLibraryByID(MediaLibraryID)
            If iPodLib IsNot Nothing Then
                ' For an iPhone or iPod touch, FilePath is returned unchanged. Otherwise the drive
                ' letter, ":\" and FilePath are joined and converted to a UNC path. For example,
                ' drive E and "Music\01.mp3" give E:\Music\01.mp3 before conversion.
                If iPodLib.IsIPhoneOrITouch Then
                    Return _Item.FilePath
                Else
                    Return MediaLibraryBase.ConvertMappedDriveToUNCpath( _
                               CStr(iPodLib.DriveLetter) & ":\" & _Item.FilePath)
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Released() As String
        Get
            ' Year, Title and TrackNumber are passed through with no fallback, so they can be
            ' Nothing.
            Return _Item.Year
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Title() As String
        Get
            Return _Item.Title
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property Track() As String
        Get
            Return _Item.TrackNumber
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Overrides Property GetItem() As Object
        Get
            Return _Item
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Overrides Property Type() As Remote.MediaItemTypeEnum
        Get
            ' Always reports iPod, whatever is assigned.
            Return Remote.MediaItemTypeEnum.iPod
        End Get
        Set(ByVal value As Remote.MediaItemTypeEnum)

        End Set
    End Property
End Class
