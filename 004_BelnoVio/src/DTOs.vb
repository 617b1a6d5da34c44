Imports Globals

''' <summary>
''' The namespace string, class names and property names together form the wire contract. Renaming
''' any of them breaks clients built against it, while the private field names can change freely.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class Artwork
    ''' <summary>
    ''' Backs the Type property, so this value travels under the element name Type; the field name
    ''' never appears in the message.
    ''' </summary>
    Private prvImageType As Integer
    Private prvWidth As Integer
    Private prvHeight As Integer
    ''' <summary>
    ''' Artwork carries its own ArtworkID, and MediaCollection and MediaItem carry ArtworkID strings
    ''' too. Nothing in these classes checks that such a string matches any Artwork instance.
    ''' </summary>
    Private prvArtworkID As String
    ''' <summary>
    ''' The image bytes travel inline in every reply that carries this object, base64 encoded in
    ''' XML, so large images enlarge the message in full.
    ''' </summary>
    Private prvData As Byte()

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Data() As Byte()
        Get
            ' The serializer reads each DataMember through its getter and writes it back through
            ' its setter, so both accessors must stay. This getter returns the stored array
            ' itself, so writing into the returned bytes changes this object's image.
            Return Me.prvData
        End Get
        Set(ByVal value As Byte())
            ' Keeps the caller's array reference rather than a copy. Nothing is accepted, and
            ' because EmitDefaultValue is left at its default it is sent as an explicit nil
            ' element rather than left out.
            Me.prvData = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Height() As Integer
        Get
            Return Me.prvHeight
        End Get
        Set(ByVal value As Integer)
            ' There is no range check: zero or negative heights are stored and sent exactly as
            ' given, and the same holds for Width.
            Me.prvHeight = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property ArtworkID() As String
        Get
            Return Me.prvArtworkID
        End Get
        Set(ByVal value As String)
            Me.prvArtworkID = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Type() As Integer
        Get
            Return Me.prvImageType
        End Get
        Set(ByVal value As Integer)
            ' Any Integer is accepted. The class defines no set of valid image types, so nothing
            ' here rejects an unknown value.
            Me.prvImageType = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Width() As Integer
        Get
            Return Me.prvWidth
        End Get
        Set(ByVal value As Integer)
            Me.prvWidth = value
        End Set
    End Property
End Class

''' <summary>
''' With no Order given, members are written alphabetically, so reordering properties in this file
''' does not change the message.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class BrowserInfo
    ''' <summary>
    ''' IsRequired is left at False on every member. When a client omits an element, the field keeps
    ''' its default: 0 for the sizes, False for TouchEnabled and Nothing for URL.
    ''' </summary>
    Private _Width As Integer
    Private _Height As Integer
    Private _URL As String
    Private _TouchEnabled As Boolean

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Height() As Integer
        Get
            Return Me._Height
        End Get
        Set(ByVal value As Integer)
            Me._Height = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property TouchEnabled() As Boolean
        Get
            Return Me._TouchEnabled
        End Get
        Set(ByVal value As Boolean)
            ' A client that leaves TouchEnabled out of its message is read as False, the same as
            ' one that sends False.
            Me._TouchEnabled = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property URL() As String
        Get
            Return Me._URL
        End Get
        Set(ByVal value As String)
            ' The URL is kept as a plain string and is not parsed, checked or normalised here, so
            ' an empty or malformed value passes through unchanged.
            Me._URL = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Width() As Integer
        Get
            Return Me._Width
        End Get
        Set(ByVal value As Integer)
            Me._Width = value
        End Set
    End Property
End Class

''' <summary>
''' Only members marked DataMember go on the wire. AllowEject, AllowSortAndIndex, GroupedCollection,
''' GroupName and SelectByImageRecommended stay on the server and read back as False or Nothing if a
''' client sends the object back.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class MediaCollection
    ''' <summary>
    ''' ID is not checked for Nothing or for uniqueness. Sibling collections in MediaCollections may
    ''' share an ID, and both are sent.
    ''' </summary>
    Private prvID As String
    Private prvName As String
    ''' <summary>
    ''' The list has no initializer and the constructor does nothing, so it is Nothing until set.
    ''' Readers must check before iterating.
    ''' </summary>
    Private prvAttributes As List(Of KeyValueElem)
    ''' <summary>
    ''' Every Allow flag starts as False, so a collection allows none of these actions until server
    ''' code sets them. A client receiving an instance whose flags were never set sees False for
    ''' each one.
    ''' </summary>
    Private prvAllowSelect As Boolean
    ''' <summary>
    ''' Backs the AllowLibraryRefresh property. The wire element takes the property's word order,
    ''' not this field's.
    ''' </summary>
    Private prvAllowRefreshLibrary As Boolean
    Private prvAllowAddToQueue As Boolean
    Private prvAllowDeleteItems As Boolean
    Private _GroupedCollection As Boolean
    Private prvArtworkID As String
    ''' <summary>
    ''' Nothing and an empty list serialize differently. Nothing goes out as a nil element and an
    ''' empty list as an empty element, and the reader gets back whichever one was sent.
    ''' </summary>
    Private prvMediaItems As List(Of MediaItem)
    ''' <summary>
    ''' Collections nest inside collections and each child is written inline. A collection that
    ''' contains itself, directly or further down, cannot be serialized.
    ''' </summary>
    Private prvMediaCollections As List(Of MediaCollection)
    ''' <summary>
    ''' Set independently of the lists and not tied to MediaItems.Count. A value of 500 with a
    ''' 50-element MediaItems list is stored and sent unchanged.
    ''' </summary>
    Private prvTotalItemsAvailable As Integer
    Private _AllowEject As Boolean
    Private _AllowSortAndIndex As Boolean
    Private _SelectByImageRecommended As Boolean
    Private _GroupName As String

    ''' <summary>
    ''' The serializer does not call this constructor when it reads a message, so setup placed here
    ''' or in field initializers will not run on deserialized instances.
    ''' </summary>
    Public Sub New()
    End Sub

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property AllowAddToQueue() As Boolean
        Get
            Return Me.prvAllowAddToQueue
        End Get
        Set(ByVal value As Boolean)
            Me.prvAllowAddToQueue = value
        End Set
    End Property

    Public Property AllowEject As Boolean
        Get
            Return Me._AllowEject
        End Get
        Set(ByVal value As Boolean)
            Me._AllowEject = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property AllowLibraryRefresh() As Boolean
        Get
            Return Me.prvAllowRefreshLibrary
        End Get
        Set(ByVal value As Boolean)
            Me.prvAllowRefreshLibrary = value
        End Set
    End Property

    Public Property AllowSortAndIndex As Boolean
        Get
            Return Me._AllowSortAndIndex
        End Get
        Set(ByVal value As Boolean)
            Me._AllowSortAndIndex = value
        End Set
    End Property

    Public Property GroupedCollection As Boolean
        Get
            Return Me._GroupedCollection
        End Get
        Set(ByVal value As Boolean)
            Me._GroupedCollection = value
        End Set
    End Property

    ''' <summary>
    ''' GroupName has no DataMember attribute, so it is never sent or read; MusicServiceItemComparer
    ''' sorts by it, so grouping only sees values set on the server side.
    ''' </summary>
    Public Property GroupName As String
        Get
            Return Me._GroupName
        End Get
        Set(ByVal value As String)
            Me._GroupName = value
        End Set
    End Property

    Public Property SelectByImageRecommended As Boolean
        Get
            Return Me._SelectByImageRecommended
        End Get
        Set(ByVal value As Boolean)
            Me._SelectByImageRecommended = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property TotalItemsAvailable() As Integer
        Get
            Return Me.prvTotalItemsAvailable
        End Get
        Set(ByVal value As Integer)
            Me.prvTotalItemsAvailable = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property AllowSelect() As Boolean
        Get
            Return Me.prvAllowSelect
        End Get
        Set(ByVal value As Boolean)
            Me.prvAllowSelect = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property MediaCollections() As List(Of MediaCollection)
        Get
            ' Returns the stored list, not a copy. Items added through this getter appear the next
            ' time this collection, or any parent holding it, is serialized.
            Return Me.prvMediaCollections
        End Get
        Set(ByVal value As List(Of MediaCollection))
            Me.prvMediaCollections = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property MediaItems() As List(Of MediaItem)
        Get
            ' No IsReference is set on these contracts. If the same MediaItem instance sits in
            ' several collections' lists, the serializer writes a full copy at each place, and a
            ' reader gets separate objects back.
            Return Me.prvMediaItems
        End Get
        Set(ByVal value As List(Of MediaItem))
            Me.prvMediaItems = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property ID() As String
        Get
            Return Me.prvID
        End Get
        Set(ByVal value As String)
            Me.prvID = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property ArtworkID() As String
        Get
            Return Me.prvArtworkID
        End Get
        Set(ByVal value As String)
            Me.prvArtworkID = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Name() As String
        Get
            Return Me.prvName
        End Get
        Set(ByVal value As String)
            Me.prvName = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Attributes() As List(Of KeyValueElem)
        Get
            ' Returns the live list, so changes made by callers alter this collection's attributes
            ' directly. On a deserialized instance it is Nothing when the message has no
            ' Attributes element.
            Return Me.prvAttributes
        End Get
        Set(ByVal value As List(Of KeyValueElem))
            Me.prvAttributes = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property AllowDeleteItems() As Boolean
        Get
            Return Me.prvAllowDeleteItems
        End Get
        Set(ByVal value As Boolean)
            Me.prvAllowDeleteItems = value
        End Set
    End Property
End Class

''' <summary>
''' DisplayXML and Flags have no DataMember attribute here, so they never reach clients. MediaItem2
''' declares both as serialized members.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class MediaItem
    ''' <summary>
    ''' Backs MediaID, so MediaItem sends its identifier as MediaID while MediaItem2 sends its
    ''' identifier as ID. Code that handles both classes cannot share one element name for it.
    ''' </summary>
    Private prvMediaItemID As String
    Private prvArtworkID As String
    ''' <summary>
    ''' Backs Type, an Integer with no range check. MediaItem2 has no Type member at all.
    ''' </summary>
    Private prvType As Integer
    Private prvName As String
    Private prvAtttributes As List(Of KeyValueElem)
    Private _DisplayXML As String
    Private _Flags As Integer

    <System.Runtime.Serialization.DataMember()> _
    Public Property Attributes() As List(Of KeyValueElem)
        Get
            Return Me.prvAtttributes
        End Get
        Set(ByVal value As List(Of KeyValueElem))
            ' Stores the caller's list by reference, so the caller and this item share one list.
            Me.prvAtttributes = value
        End Set
    End Property

    Public Property DisplayXML() As String
        Get
            Return Me._DisplayXML
        End Get
        Set(ByVal value As String)
            Me._DisplayXML = value
        End Set
    End Property

    Public Property Flags() As Integer
        Get
            Return Me._Flags
        End Get
        Set(ByVal value As Integer)
            Me._Flags = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property MediaID() As String
        Get
            Return Me.prvMediaItemID
        End Get
        Set(ByVal value As String)
            Me.prvMediaItemID = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property ArtworkID() As String
        Get
            Return Me.prvArtworkID
        End Get
        Set(ByVal value As String)
            Me.prvArtworkID = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Name() As String
        Get
            Return Me.prvName
        End Get
        Set(ByVal value As String)
            Me.prvName = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Type() As Integer
        Get
            Return Me.prvType
        End Get
        Set(ByVal value As Integer)
            Me.prvType = value
        End Set
    End Property
End Class

''' <summary>
''' MediaItems nests MediaItem2 inside MediaItem2, so one instance can carry a whole subtree. As
''' with MediaCollection, the tree must not loop back on itself.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class MediaItem2
    ''' <summary>
    ''' MediaItem2 has ID, Name, Flags, Attributes, MediaItems and DisplayXML but no ArtworkID or
    ''' Type. The values that MediaItem holds in those two members have no member of their own here.
    ''' </summary>
    Private _ID As String
    Private _Name As String
    Private _Flags As Integer
    Private _Attributes As List(Of KeyValueElem)
    ''' <summary>
    ''' A leaf item may leave this as Nothing. Code walking the tree must check each level before
    ''' iterating, because deserialized instances keep Nothing when the element is nil or absent.
    ''' </summary>
    Private _MediaItems As List(Of MediaItem2)
    Private _DisplayXML As String


    <System.Runtime.Serialization.DataMember()> _
    Public Property Attributes() As List(Of KeyValueElem)
        Get
            Return Me._Attributes
        End Get
        Set(ByVal value As List(Of KeyValueElem))
            Me._Attributes = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMember()> _
    Public Property DisplayXML() As String
        Get
            Return Me._DisplayXML
        End Get
        Set(ByVal value As String)
            ' The XML text is stored and sent as an ordinary string, so the serializer escapes its
            ' markup rather than writing it as child elements. It is not parsed or validated here.
            Me._DisplayXML = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMember()> _
    Public Property Flags() As Integer
        Get
            Return Me._Flags
        End Get
        Set(ByVal value As Integer)
            ' Flags is a plain Integer. The class defines no bit meanings and stores any value as
            ' given.
            Me._Flags = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMember()> _
    Public Property ID() As String
        Get
            Return Me._ID
        End Get
        Set(ByVal value As String)
            Me._ID = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property MediaItems() As List(Of MediaItem2)
        Get
            ' Returns the stored list, so changes to it alter this subtree in place, including
            ' what later replies carry.
            Return Me._MediaItems
        End Get
        Set(ByVal value As List(Of MediaItem2))
            Me._MediaItems = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me._Name = value
        End Set
    End Property


    ''' <summary>
    ''' No DataMember attribute, so this list stays on the server and is Nothing on any instance
    ''' read from a message.
    ''' </summary>
    Private _SearchListLibID As List(Of String)
    Public Property SearchListLibID As List(Of String)
        Get
            Return Me._SearchListLibID
        End Get
        Set(ByVal value As List(Of String))
            Me._SearchListLibID = value
        End Set
    End Property

End Class

''' <summary>
''' MediaItem here holds the first MediaItem type. NowPlayingMediaItem2 uses the same member name
''' for a MediaItem2, so the two classes are separate contracts.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class NowPlayingMediaItem
    ''' <summary>
    ''' Status, Progress and Controls are plain Integers with no enforced range or set of values. A
    ''' default of 0 is sent as an explicit 0, so a client cannot tell an unset value from a real 0.
    ''' </summary>
    Private prvStatus As Integer
    Private prvProgress As Integer
    Private prvControls As Integer
    Private prvIsShuffleModeEnabled As Boolean
    ''' <summary>
    ''' RepeatMode is an Integer on the wire while ShuffleMode is a Boolean. Changing either type
    ''' breaks existing clients.
    ''' </summary>
    Private prvIsRepeatModeEnabled As Integer
    ''' <summary>
    ''' NowPlayingMediaItem2 pairs this number with a SourceLockedByZone string, but this class
    ''' sends only the number.
    ''' </summary>
    Private prvSourceLockedByZoneID As Integer
    ''' <summary>
    ''' The List fields back the Queue properties on the wire: prvListCount is QueueCount,
    ''' prvListDuration is QueueDuration, prvListIndex is QueueSongIndex and prvListProgress is
    ''' QueueProgress.
    ''' </summary>
    Private prvListCount As Integer
    Private prvListDuration As Integer
    Private prvListIndex As Integer
    Private prvListProgress As Integer
    ''' <summary>
    ''' Holds a single MediaItem with no nesting. Nothing is allowed here and is sent as a nil
    ''' MediaItem element.
    ''' </summary>
    Private prvMediaItem As MediaItem

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Controls() As Integer
        Get
            Return Me.prvControls
        End Get
        Set(ByVal value As Integer)
            Me.prvControls = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property RepeatMode() As Integer
        Get
            Return Me.prvIsRepeatModeEnabled
        End Get
        Set(ByVal value As Integer)
            Me.prvIsRepeatModeEnabled = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property ShuffleMode() As Boolean
        Get
            Return Me.prvIsShuffleModeEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.prvIsShuffleModeEnabled = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueCount() As Integer
        Get
            Return Me.prvListCount
        End Get
        Set(ByVal value As Integer)
            Me.prvListCount = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueDuration() As Integer
        Get
            Return Me.prvListDuration
        End Get
        Set(ByVal value As Integer)
            Me.prvListDuration = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueSongIndex() As Integer
        Get
            Return Me.prvListIndex
        End Get
        Set(ByVal value As Integer)
            ' QueueSongIndex is not checked against QueueCount. An index of 12 with a count of 10
            ' is stored and sent unchanged.
            Me.prvListIndex = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueProgress() As Integer
        Get
            Return Me.prvListProgress
        End Get
        Set(ByVal value As Integer)
            ' QueueProgress and Progress are separate fields that are set independently; neither
            ' is derived from the other here.
            Me.prvListProgress = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property MediaItem() As MediaItem
        Get
            Return Me.prvMediaItem
        End Get
        Set(ByVal value As MediaItem)
            Me.prvMediaItem = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Progress() As Integer
        Get
            Return Me.prvProgress
        End Get
        Set(ByVal value As Integer)
            Me.prvProgress = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property SourceLockedByZoneID() As Integer
        Get
            Return Me.prvSourceLockedByZoneID
        End Get
        Set(ByVal value As Integer)
            Me.prvSourceLockedByZoneID = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Status() As Integer
        Get
            Return Me.prvStatus
        End Get
        Set(ByVal value As Integer)
            Me.prvStatus = value
        End Set
    End Property
End Class

''' <summary>
''' Same members as NowPlayingMediaItem plus Duration, NextSong and SourceLockedByZone, with
''' MediaItem holding a MediaItem2.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class NowPlayingMediaItem2
    Private prvStatus As Integer
    Private prvProgress As Integer
    ''' <summary>
    ''' Duration is separate from QueueDuration. Each is set on its own, and nothing here derives
    ''' one from the other or compares Progress against Duration.
    ''' </summary>
    Private _Duration As Integer
    Private prvControls As Integer
    Private prvIsShuffleModeEnabled As Boolean
    Private prvIsRepeatModeEnabled As Integer
    Private prvSourceLockedByZoneID As Integer
    ''' <summary>
    ''' SourceLockedByZone and SourceLockedByZoneID are independent fields, and nothing keeps the
    ''' string consistent with the number.
    ''' </summary>
    Private _SourceLockedByZone As String
    Private prvListCount As Integer
    Private prvListDuration As Integer
    Private prvListIndex As Integer
    Private prvListProgress As Integer
    ''' <summary>
    ''' Exposed as the MediaItem property, so both NowPlaying classes use the element name MediaItem
    ''' even though the contents differ. A MediaItem2 here can carry nested MediaItems, DisplayXML
    ''' and Flags.
    ''' </summary>
    Private prvMediaItem2 As MediaItem2

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Controls() As Integer
        Get
            Return Me.prvControls
        End Get
        Set(ByVal value As Integer)
            Me.prvControls = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMember()> _
    Public Property Duration() As Integer
        Get
            Return Me._Duration
        End Get
        Set(ByVal value As Integer)
            Me._Duration = value
        End Set
    End Property

    ''' <summary>
    ''' The field sits between members, but placement has no effect on the message because members
    ''' are ordered alphabetically.
    ''' </summary>
    Private _NextSong As String
    <System.Runtime.Serialization.DataMember()> _
    Public Property NextSong() As String
        Get
            Return Me._NextSong
        End Get
        Set(ByVal value As String)
            Me._NextSong = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property RepeatMode() As Integer
        Get
            Return Me.prvIsRepeatModeEnabled
        End Get
        Set(ByVal value As Integer)
            Me.prvIsRepeatModeEnabled = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property ShuffleMode() As Boolean
        Get
            Return Me.prvIsShuffleModeEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.prvIsShuffleModeEnabled = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueCount() As Integer
        Get
            Return Me.prvListCount
        End Get
        Set(ByVal value As Integer)
            Me.prvListCount = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueDuration() As Integer
        Get
            Return Me.prvListDuration
        End Get
        Set(ByVal value As Integer)
            Me.prvListDuration = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueSongIndex() As Integer
        Get
            Return Me.prvListIndex
        End Get
        Set(ByVal value As Integer)
            Me.prvListIndex = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueProgress() As Integer
        Get
            Return Me.prvListProgress
        End Get
        Set(ByVal value As Integer)
            Me.prvListProgress = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property MediaItem() As MediaItem2
        Get
            Return Me.prvMediaItem2
        End Get
        Set(ByVal value As MediaItem2)
            ' Keeps the caller's MediaItem2 by reference. Any subtree attached through its
            ' MediaItems list is serialized in full inside this reply.
            Me.prvMediaItem2 = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Progress() As Integer
        Get
            Return Me.prvProgress
        End Get
        Set(ByVal value As Integer)
            Me.prvProgress = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMember()> _
    Public Property SourceLockedByZone() As String
        Get
            Return Me._SourceLockedByZone
        End Get
        Set(ByVal value As String)
            Me._SourceLockedByZone = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property SourceLockedByZoneID() As Integer
        Get
            Return Me.prvSourceLockedByZoneID
        End Get
        Set(ByVal value As Integer)
            Me.prvSourceLockedByZoneID = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property Status() As Integer
        Get
            Return Me.prvStatus
        End Get
        Set(ByVal value As Integer)
            Me.prvStatus = value
        End Set
    End Property
End Class

''' <summary>
''' QueueCount is set independently of MediaItems, so the two can differ; the list length tells how
''' many items are actually present.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class NowPlayingQueue
    ''' <summary>
    ''' StartIndex, QueueSongIndex and QueueCount are three independent Integers. The class checks
    ''' none of them against the others or against MediaItems, so a StartIndex of 20 with a
    ''' 10-element list is stored as is.
    ''' </summary>
    Private prvStartingIndex As Integer
    Private prvNowPlayingListCount As Integer
    Private prvNowPlayingIndex As Integer
    ''' <summary>
    ''' Nothing until assigned. A reply built without setting it sends a nil MediaItems element, not
    ''' an empty list.
    ''' </summary>
    Private prvNowPlayingItems As List(Of MediaItem)

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueCount() As Integer
        Get
            Return Me.prvNowPlayingListCount
        End Get
        Set(ByVal value As Integer)
            Me.prvNowPlayingListCount = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property MediaItems() As List(Of MediaItem)
        Get
            ' Returns the stored list. Appending to it does not change QueueCount, which keeps
            ' whatever value was last assigned.
            Return Me.prvNowPlayingItems
        End Get
        Set(ByVal value As List(Of MediaItem))
            Me.prvNowPlayingItems = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueSongIndex() As Integer
        Get
            Return Me.prvNowPlayingIndex
        End Get
        Set(ByVal value As Integer)
            Me.prvNowPlayingIndex = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property StartIndex() As Integer
        Get
            Return Me.prvStartingIndex
        End Get
        Set(ByVal value As Integer)
            Me.prvStartingIndex = value
        End Set
    End Property
End Class

''' <summary>
''' Has the same four members as NowPlayingQueue, but MediaItems holds MediaItem2 objects. Each
''' entry can therefore carry nested children, DisplayXML and Flags, which the items in
''' NowPlayingQueue never send.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class NowPlayingQueue2
    Private prvStartingIndex As Integer
    Private prvNowPlayingListCount As Integer
    Private prvNowPlayingIndex As Integer
    Private prvNowPlayingItems As List(Of MediaItem2)

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueCount() As Integer
        Get
            Return Me.prvNowPlayingListCount
        End Get
        Set(ByVal value As Integer)
            ' QueueCount is written from the last value assigned, whatever the current length of
            ' MediaItems is.
            Me.prvNowPlayingListCount = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property MediaItems() As List(Of MediaItem2)
        Get
            Return Me.prvNowPlayingItems
        End Get
        Set(ByVal value As List(Of MediaItem2))
            Me.prvNowPlayingItems = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property QueueSongIndex() As Integer
        Get
            Return Me.prvNowPlayingIndex
        End Get
        Set(ByVal value As Integer)
            ' As in NowPlayingQueue, QueueSongIndex is not checked against QueueCount or against
            ' the list length.
            Me.prvNowPlayingIndex = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMember()> _
    Public Property StartIndex() As Integer
        Get
            Return Me.prvStartingIndex
        End Get
        Set(ByVal value As Integer)
            ' Any Integer, including a negative one, is stored for StartIndex and sent unchanged.
            Me.prvStartingIndex = value
        End Set
    End Property
End Class
