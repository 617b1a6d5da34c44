' Defines the data contracts exchanged with a remote media and zone control service, and a client
' proxy for that service. KeyValueElem, MediaCollection and MediaItem are property bags serialized
' by DataContractSerializer; each keeps unrecognized elements in ExtensionData so they survive a
' read-modify-send cycle. SystemSvcClient derives from ClientBase(Of ISystemSvc), and each of its
' methods passes its arguments unchanged to MyBase.Channel and returns whatever that call returns.
' The client does no validation, caching or retry, so the service alone decides how indexes, IDs
' and integer codes are interpreted, and any fault or communication exception reaches the caller
' as thrown.
Imports System.Runtime.Serialization

Namespace lanralor.com.WebService._2009._07
    
    ''' <summary>
    ''' A plain string pair that serves as an entry of the Attributes arrays on MediaCollection and
    ''' MediaItem, and as the IncludeAttributes argument of several client calls. Nothing here keeps
    ''' keys unique or non-empty, so duplicate keys and Nothing values are serialized exactly as
    ''' given.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="KeyValueElem", [Namespace]:="http://LanraLor.com/WebService/2009/07")>  _
    Public Class KeyValueElem
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Filled by DataContractSerializer with elements in the incoming payload that match no
        ''' DataMember here. Writing the object back out emits them again, which is the only reason
        ''' this field exists.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Stays Nothing after deserialization when the payload has no Key element, because the
        ''' data member is not marked IsRequired.
        ''' </summary>
        Private KeyField As String
        
        Private ValueField As String
        
        ''' <summary>
        ''' Serialized under the element name Key. No Order is set, so DataContractSerializer writes
        ''' members alphabetically, which puts Key before Value on the wire.
        ''' </summary>
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Key() As String
            Get
                Return Me.KeyField
            End Get
            Set
                Me.KeyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' When the payload lacks Value it stays Nothing rather than an empty string, so callers
        ''' comparing values should allow for both.
        ''' </summary>
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Value() As String
            Get
                Return Me.ValueField
            End Get
            Set
                Me.ValueField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Implements IExtensibleDataObject. Replacing or clearing this object drops the unmatched
        ''' elements it carries, and later serialization will then omit them.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One node of a browsable media tree. A node can hold both child nodes (MediaCollections) and
    ''' leaf entries (MediaItems), each array independently Nothing or empty. The serializer writes
    ''' nested children recursively, and because IsReference is not set, an object graph where a
    ''' collection contains itself would cause a serialization exception rather than an endless
    ''' write.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="MediaCollection", [Namespace]:="http://LanraLor.com/WebService/2009/07")>  _
    Public Class MediaCollection
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Holds elements of a MediaCollection payload that none of the declared members match, so
        ''' they are written back on re-serialization.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' The four Allow flags are plain Booleans. A payload that omits one leaves it False, the
        ''' Boolean default, so a missing flag and an explicit False cannot be told apart here.
        ''' </summary>
        Private AllowAddToQueueField As Boolean
        
        Private AllowDeleteItemsField As Boolean
        
        Private AllowLibraryRefreshField As Boolean
        
        Private AllowSelectField As Boolean
        
        Private ArtworkIDField As String
        
        ''' <summary>
        ''' Nothing when the payload has no Attributes element, and an empty array when the element
        ''' is present but has no entries. Code reading this should check for both.
        ''' </summary>
        Private AttributesField() As KeyValueElem
        
        Private IDField As String
        
        ''' <summary>
        ''' Children of the same type, giving the tree structure. Each child carries its own
        ''' ExtensionData and its own TotalItemsAvailable.
        ''' </summary>
        Private MediaCollectionsField() As MediaCollection
        
        Private MediaItemsField() As MediaItem
        
        Private NameField As String
        
        ''' <summary>
        ''' Set independently of the array lengths. If a server returns a page of 20 items and
        ''' reports 250 here, MediaItems.Length is 20 and this stays 250. Nothing in this class
        ''' keeps the two consistent, and a missing element leaves it 0.
        ''' </summary>
        Private TotalItemsAvailableField As Integer
        
        ''' <summary>
        ''' Serialized with element names equal to the property names. Without Order values,
        ''' DataContractSerializer writes these members in alphabetical order, AllowAddToQueue first
        ''' and TotalItemsAvailable last, which matches their declaration order.
        ''' </summary>
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AllowAddToQueue() As Boolean
            Get
                Return Me.AllowAddToQueueField
            End Get
            Set
                Me.AllowAddToQueueField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AllowDeleteItems() As Boolean
            Get
                Return Me.AllowDeleteItemsField
            End Get
            Set
                Me.AllowDeleteItemsField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AllowLibraryRefresh() As Boolean
            Get
                Return Me.AllowLibraryRefreshField
            End Get
            Set
                Me.AllowLibraryRefreshField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AllowSelect() As Boolean
            Get
                Return Me.AllowSelectField
            End Get
            Set
                Me.AllowSelectField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ArtworkID() As String
            Get
                Return Me.ArtworkIDField
            End Get
            Set
                Me.ArtworkIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shares the KeyValueElem type with MediaItem.Attributes, so the same lookup code can
        ''' serve both.
        ''' </summary>
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Attributes() As KeyValueElem()
            Get
                Return Me.AttributesField
            End Get
            Set
                Me.AttributesField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ID() As String
            Get
                Return Me.IDField
            End Get
            Set
                Me.IDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Each child in this array is a full MediaCollection whose own arrays may be Nothing, so
        ''' walking the tree needs a Nothing check at every level.
        ''' </summary>
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MediaCollections() As MediaCollection()
            Get
                Return Me.MediaCollectionsField
            End Get
            Set
                Me.MediaCollectionsField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MediaItems() As MediaItem()
            Get
                Return Me.MediaItemsField
            End Get
            Set
                Me.MediaItemsField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                Me.NameField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TotalItemsAvailable() As Integer
            Get
                Return Me.TotalItemsAvailableField
            End Get
            Set
                Me.TotalItemsAvailableField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Round-trip store for MediaCollection. A copy built by assigning the declared properties
        ''' to a new instance, without this one, loses any unmatched elements.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A single entry inside a MediaCollection. It carries its own identifier, name, numeric type,
    ''' artwork reference and attribute pairs, and it keeps unmatched payload elements like the
    ''' other contracts.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="MediaItem", [Namespace]:="http://LanraLor.com/WebService/2009/07")>  _
    Public Class MediaItem
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' A string reference kept separately from MediaID. The client has GetArtwork and
        ''' GetImageAsBytes calls that take a string ID, but this class does not tie the two
        ''' together.
        ''' </summary>
        Private ArtworkIDField As String
        
        Private AttributesField() As KeyValueElem
        
        Private MediaIDField As String
        
        Private NameField As String
        
        ''' <summary>
        ''' An Integer with no enum mapping here, so any value the server sends, including ones
        ''' unknown to the caller, is stored as is. A missing element leaves it 0.
        ''' </summary>
        Private TypeField As Integer
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ArtworkID() As String
            Get
                Return Me.ArtworkIDField
            End Get
            Set
                Me.ArtworkIDField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Attributes() As KeyValueElem()
            Get
                Return Me.AttributesField
            End Get
            Set
                Me.AttributesField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MediaID() As String
            Get
                Return Me.MediaIDField
            End Get
            Set
                Me.MediaIDField = value
            End Set
        End Property
        
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                Me.NameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A property named Type is legal in Visual Basic because it sits in a member context. The
        ''' serialized element name is Type.
        ''' </summary>
        <Global.System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Type() As Integer
            Get
                Return Me.TypeField
            End Get
            Set
                Me.TypeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Keeps MediaItem elements from the payload that none of the properties above match, so
        ''' they can be sent back intact.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
    End Class
    
End Namespace

''' <summary>
''' Client proxy for the ISystemSvc contract. ClientBase creates the channel on the first call
''' through Channel and opens it implicitly. After a communication failure the channel can enter the
''' Faulted state, in which later calls on the same instance throw, so callers usually Abort it and
''' create a new client. Instances should be closed when no longer needed to release the connection.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
Public Class SystemSvcClient
    Inherits System.ServiceModel.ClientBase(Of ISystemSvc)
    Implements ISystemSvc
    
    ''' <summary>
    ''' Uses the single client endpoint configured for ISystemSvc in the application configuration.
    ''' ClientBase throws if none exists, or if more than one does and it cannot choose.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Picks the named endpoint element from configuration, for when several endpoints for this
    ''' contract exist.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub
    
    ''' <summary>
    ''' Takes the binding and behaviors from the named configuration but overrides the address with
    ''' this string, which must be a valid absolute URI.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Same as the string overload, but the address is already an EndpointAddress, so it can carry
    ''' identity or headers.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Builds the client without reading configuration, so binding settings such as message size
    ''' quotas must be set on the binding passed in.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' StartIndex and MaxItems page through a collection and are forwarded without range checks.
    ''' The caller compares the returned TotalItemsAvailable with StartIndex plus the number of
    ''' items received to decide whether to fetch another page. IncludeAttributes may be Nothing or
    ''' empty. What it selects is decided by the service.
    ''' </summary>
    Public Function GetMediaCollection(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String, ByVal IncludeAttributes() As lanralor.com.WebService._2009._07.KeyValueElem) As lanralor.com.WebService._2009._07.MediaCollection Implements ISystemSvc.GetMediaCollection
        Return MyBase.Channel.GetMediaCollection(CollectionID, StartIndex, MaxItems, Filter, IncludeAttributes)
    End Function
    
    ''' <summary>
    ''' Same paging arguments as GetMediaCollection, plus a search string and an Integer search type
    ''' passed through uncoerced, so values this client knows nothing about still reach the service.
    ''' </summary>
    Public Function SearchMediaCollection(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchTypesEnum As Integer, ByVal IncludeAttributes() As lanralor.com.WebService._2009._07.KeyValueElem) As lanralor.com.WebService._2009._07.MediaCollection Implements ISystemSvc.SearchMediaCollection
        Return MyBase.Channel.SearchMediaCollection(CollectionID, StartIndex, MaxItems, SearchText, SearchTypesEnum, IncludeAttributes)
    End Function
    
    ''' <summary>
    ''' Differs from SearchMediaCollection only in that the search is narrowed by an Integer
    ''' attribute code rather than a search type code.
    ''' </summary>
    Public Function SearchMediaCollectionByAttribute(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchAttribute As Integer, ByVal IncludeAttributes() As lanralor.com.WebService._2009._07.KeyValueElem) As lanralor.com.WebService._2009._07.MediaCollection Implements ISystemSvc.SearchMediaCollectionByAttribute
        Return MyBase.Channel.SearchMediaCollectionByAttribute(CollectionID, StartIndex, MaxItems, SearchText, SearchAttribute, IncludeAttributes)
    End Function
    
    ''' <summary>
    ''' AddToQueue is an Integer rather than a Boolean, so it can carry more than two modes. The
    ''' Integer result comes straight from the service and is not interpreted here.
    ''' </summary>
    Public Function PlayMediaCollectionOrItem(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer) As Integer Implements ISystemSvc.PlayMediaCollectionOrItem
        Return MyBase.Channel.PlayMediaCollectionOrItem(ZoneID, ItemID, Filter, AddToQueue)
    End Function
    
    ''' <summary>
    ''' A Sub: no result comes back, and success is known only by the absence of an exception.
    ''' </summary>
    Public Sub RefreshMediaCollection(ByVal ZoneID As Integer, ByVal CollectionID As String) Implements ISystemSvc.RefreshMediaCollection
        MyBase.Channel.RefreshMediaCollection(ZoneID, CollectionID)
    End Sub
    
    Public Sub RefreshMediaCollectionByMediaType(ByVal MediaType As Integer) Implements ISystemSvc.RefreshMediaCollectionByMediaType
        MyBase.Channel.RefreshMediaCollectionByMediaType(MediaType)
    End Sub
    
    ''' <summary>
    ''' The five Tuner calls take a zone and a band code and return the resulting now-playing state.
    ''' This lets a caller refresh its display from the reply without a separate GetCurrentSong
    ''' call.
    ''' </summary>
    Public Function TunerBand(ByVal ZoneID As Integer, ByVal Band As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem Implements ISystemSvc.TunerBand
        Return MyBase.Channel.TunerBand(ZoneID, Band)
    End Function
    
    ''' <summary>
    ''' Up chooses the direction of a single step. The band must be given again on every call,
    ''' because this client keeps no per-zone state.
    ''' </summary>
    Public Function TunerStep(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem Implements ISystemSvc.TunerStep
        Return MyBase.Channel.TunerStep(ZoneID, Band, Up)
    End Function
    
    ''' <summary>
    ''' Same arguments as TunerStep, with Up choosing the direction. Only the returned
    ''' NowPlayingMediaItem tells the caller where the tuner ended up.
    ''' </summary>
    Public Function TunerSeek(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem Implements ISystemSvc.TunerSeek
        Return MyBase.Channel.TunerSeek(ZoneID, Band, Up)
    End Function
    
    ''' <summary>
    ''' Start is a Boolean flag, so the same call is used with True and with False. Its meaning is
    ''' left to the service.
    ''' </summary>
    Public Function TunerScan(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Start As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem Implements ISystemSvc.TunerScan
        Return MyBase.Channel.TunerScan(ZoneID, Band, Start)
    End Function
    
    ''' <summary>
    ''' Station is a string, so its format is whatever the service accepts. The client performs no
    ''' parsing.
    ''' </summary>
    Public Function TunerDirect(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Station As String) As lanralor.com.WebService._2009._07.NowPlayingMediaItem Implements ISystemSvc.TunerDirect
        Return MyBase.Channel.TunerDirect(ZoneID, Band, Station)
    End Function
    
    ''' <summary>
    ''' The Tuner calls ending in 2 mirror the calls above argument for argument and differ only in
    ''' returning NowPlayingMediaItem2, so a caller can switch families by changing the result type
    ''' it handles.
    ''' </summary>
    Public Function TunerBand2(ByVal ZoneID As Integer, ByVal Band As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2 Implements ISystemSvc.TunerBand2
        Return MyBase.Channel.TunerBand2(ZoneID, Band)
    End Function
    
    Public Function TunerStep2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2 Implements ISystemSvc.TunerStep2
        Return MyBase.Channel.TunerStep2(ZoneID, Band, Up)
    End Function
    
    Public Function TunerSeek2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2 Implements ISystemSvc.TunerSeek2
        Return MyBase.Channel.TunerSeek2(ZoneID, Band, Up)
    End Function
    
    Public Function TunerScan2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Start As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2 Implements ISystemSvc.TunerScan2
        Return MyBase.Channel.TunerScan2(ZoneID, Band, Start)
    End Function
    
    Public Function TunerDirect2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Station As String) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2 Implements ISystemSvc.TunerDirect2
        Return MyBase.Channel.TunerDirect2(ZoneID, Band, Station)
    End Function
    
    ''' <summary>
    ''' Returns a String array sized by the service. MinWidth, MinHeight and the PictFormat code are
    ''' forwarded unchecked.
    ''' </summary>
    Public Function GetNowPlayingImageList(ByVal ZoneID As Integer, ByVal MinWidth As Integer, ByVal MinHeight As Integer, ByVal PictFormat As Integer) As String() Implements ISystemSvc.GetNowPlayingImageList
        Return MyBase.Channel.GetNowPlayingImageList(ZoneID, MinWidth, MinHeight, PictFormat)
    End Function
    
    ''' <summary>
    ''' MaxImageWidthHeight is a single bound that the service applies to both dimensions. The image
    ''' data arrives inside the Artwork contract in one reply.
    ''' </summary>
    Public Function GetArtwork(ByVal ID As String, ByVal MediaType As Integer, ByVal MaxImageWidthHeight As Integer) As lanralor.com.WebService._2009._07.Artwork Implements ISystemSvc.GetArtwork
        Return MyBase.Channel.GetArtwork(ID, MediaType, MaxImageWidthHeight)
    End Function
    
    ''' <summary>
    ''' The whole image comes back as one byte array in a single message. With default WCF binding
    ''' quotas, a reply larger than MaxReceivedMessageSize (65536 bytes by default) fails with a
    ''' communication exception unless the binding raises that limit.
    ''' </summary>
    Public Function GetImageAsBytes(ByVal ID As String) As Byte() Implements ISystemSvc.GetImageAsBytes
        Return MyBase.Channel.GetImageAsBytes(ID)
    End Function
    
    ''' <summary>
    ''' Eight arguments, all forwarded in order. Swapping Width with Height, or the two
    ''' MinBeforeScaling values, still compiles, because they share the Integer type.
    ''' </summary>
    Public Function GetArtwork2(ByVal ID As String, ByVal ImageTransform As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal ReflectionPercent As Integer, ByVal BackgroundColor As Integer, ByVal MinWidthBeforeScaling As Integer, ByVal MinHeightBeforeScaling As Integer) As lanralor.com.WebService._2009._07.Artwork Implements ISystemSvc.GetArtwork2
        Return MyBase.Channel.GetArtwork2(ID, ImageTransform, Width, Height, ReflectionPercent, BackgroundColor, MinWidthBeforeScaling, MinHeightBeforeScaling)
    End Function
    
    ''' <summary>
    ''' Takes no arguments. The returned object comes from the service, and the client does not use
    ''' it to join any group.
    ''' </summary>
    Public Function GetIPMulticastGroupInfo() As lanralor.com.WebService._2009._07.IPMulticastGroupInfo Implements ISystemSvc.GetIPMulticastGroupInfo
        Return MyBase.Channel.GetIPMulticastGroupInfo
    End Function
    
    ''' <summary>
    ''' Returns an array of BrowserInfo for the zone, which may be empty or Nothing as the service
    ''' returns it.
    ''' </summary>
    Public Function GetBrowserOptionsForZone(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.BrowserInfo() Implements ISystemSvc.GetBrowserOptionsForZone
        Return MyBase.Channel.GetBrowserOptionsForZone(ZoneID)
    End Function
    
    ''' <summary>
    ''' Play, pause and stop are Subs that report nothing back. To learn the resulting state, call
    ''' GetCurrentSong afterwards.
    ''' </summary>
    Public Sub PlaySong(ByVal ZoneID As Integer) Implements ISystemSvc.PlaySong
        MyBase.Channel.PlaySong(ZoneID)
    End Sub
    
    Public Sub PauseSong(ByVal ZoneID As Integer) Implements ISystemSvc.PauseSong
        MyBase.Channel.PauseSong(ZoneID)
    End Sub
    
    Public Sub StopSong(ByVal ZoneID As Integer) Implements ISystemSvc.StopSong
        MyBase.Channel.StopSong(ZoneID)
    End Sub
    
    ''' <summary>
    ''' ShuffleMode is a Boolean, while RepeatMode in the next call is an Integer code, so repeat
    ''' can have more than two settings.
    ''' </summary>
    Public Sub SetQueueShuffleMode(ByVal ZoneID As Integer, ByVal ShuffleMode As Boolean) Implements ISystemSvc.SetQueueShuffleMode
        MyBase.Channel.SetQueueShuffleMode(ZoneID, ShuffleMode)
    End Sub
    
    Public Sub SetQueueRepeatMode(ByVal ZoneID As Integer, ByVal RepeatMode As Integer) Implements ISystemSvc.SetQueueRepeatMode
        MyBase.Channel.SetQueueRepeatMode(ZoneID, RepeatMode)
    End Sub
    
    ''' <summary>
    ''' Rating is applied to whatever is playing in the zone at the moment the service handles the
    ''' call, not to an item named by the caller.
    ''' </summary>
    Public Sub SetRating(ByVal ZoneID As Integer, ByVal Rating As Integer) Implements ISystemSvc.SetRating
        MyBase.Channel.SetRating(ZoneID, Rating)
    End Sub
    
    ''' <summary>
    ''' Pages through a zone's play queue with StartIndex and MaxItems. GetCurrentQueue2 takes the
    ''' same arguments and returns NowPlayingQueue2 instead.
    ''' </summary>
    Public Function GetCurrentQueue(ByVal ZoneID As Integer, ByVal StartIndex As Integer, ByVal MaxItems As Integer) As lanralor.com.WebService._2009._07.NowPlayingQueue Implements ISystemSvc.GetCurrentQueue
        Return MyBase.Channel.GetCurrentQueue(ZoneID, StartIndex, MaxItems)
    End Function
    
    Public Function GetCurrentQueue2(ByVal ZoneID As Integer, ByVal StartIndex As Integer, ByVal MaxItems As Integer) As lanralor.com.WebService._2009._07.NowPlayingQueue2 Implements ISystemSvc.GetCurrentQueue2
        Return MyBase.Channel.GetCurrentQueue2(ZoneID, StartIndex, MaxItems)
    End Function
    
    ''' <summary>
    ''' ItemIndex refers to a position in the queue as last fetched. If the queue changes between
    ''' GetCurrentQueue and this call, the same index can name a different item.
    ''' </summary>
    Public Sub DeleteQueueItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer) Implements ISystemSvc.DeleteQueueItem
        MyBase.Channel.DeleteQueueItem(ZoneID, ItemIndex)
    End Sub
    
    ''' <summary>
    ''' Clears the zone's whole queue in one call, rather than calling DeleteQueueItem for each
    ''' position.
    ''' </summary>
    Public Sub DeleteQueue(ByVal ZoneID As Integer) Implements ISystemSvc.DeleteQueue
        MyBase.Channel.DeleteQueue(ZoneID)
    End Sub
    
    Public Sub PlayQueueItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer) Implements ISystemSvc.PlayQueueItem
        MyBase.Channel.PlayQueueItem(ZoneID, ItemIndex)
    End Sub
    
    ''' <summary>
    ''' Two positions in the same queue. Both are forwarded unchanged, so whether an index past the
    ''' end is accepted is up to the service.
    ''' </summary>
    Public Sub MoveQueueItem(ByVal ZoneID As Integer, ByVal AtItemIndex As Integer, ByVal InsertBeforeItemIndex As Integer) Implements ISystemSvc.MoveQueueItem
        MyBase.Channel.MoveQueueItem(ZoneID, AtItemIndex, InsertBeforeItemIndex)
    End Sub
    
    ''' <summary>
    ''' The playlist details travel in a CTPlaylistInfo object built by the caller.
    ''' </summary>
    Public Sub SaveQueueAsPlaylist(ByVal ZoneID As Integer, ByVal Info As lanralor.com.WebService._2009._07.CTPlaylistInfo) Implements ISystemSvc.SaveQueueAsPlaylist
        MyBase.Channel.SaveQueueAsPlaylist(ZoneID, Info)
    End Sub
    
    ''' <summary>
    ''' Takes no arguments and returns the service's playlists as CTPlaylistInfo objects. These are
    ''' the objects that DeleteLanraLorPlaylist and UpdateLanraLorPlaylist expect back.
    ''' </summary>
    Public Function GetLanraLorPlaylists() As lanralor.com.WebService._2009._07.CTPlaylistInfo() Implements ISystemSvc.GetLanraLorPlaylists
        Return MyBase.Channel.GetLanraLorPlaylists
    End Function
    
    ''' <summary>
    ''' Takes the full CTPlaylistInfo rather than just an ID, so the object passed should be one
    ''' returned by GetLanraLorPlaylists.
    ''' </summary>
    Public Sub DeleteLanraLorPlaylist(ByVal Info As lanralor.com.WebService._2009._07.CTPlaylistInfo) Implements ISystemSvc.DeleteLanraLorPlaylist
        MyBase.Channel.DeleteLanraLorPlaylist(Info)
    End Sub
    
    ''' <summary>
    ''' Like the delete call, this sends the whole CTPlaylistInfo, so a changed copy of an object
    ''' from GetLanraLorPlaylists is what gets passed.
    ''' </summary>
    Public Sub UpdateLanraLorPlaylist(ByVal Info As lanralor.com.WebService._2009._07.CTPlaylistInfo) Implements ISystemSvc.UpdateLanraLorPlaylist
        MyBase.Channel.UpdateLanraLorPlaylist(Info)
    End Sub
    
    ''' <summary>
    ''' The calls from here that return MediaItem2 form a second browsing family that uses
    ''' MediaItem2 instead of MediaCollection. Most drop the IncludeAttributes argument of the first
    ''' family.
    ''' </summary>
    Public Function GetMediaCollectionForZone(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.MediaItem2 Implements ISystemSvc.GetMediaCollectionForZone
        Return MyBase.Channel.GetMediaCollectionForZone(ZoneID)
    End Function
    
    Public Function GetMusicServicesForZone2(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.MediaItem2 Implements ISystemSvc.GetMusicServicesForZone2
        Return MyBase.Channel.GetMusicServicesForZone2(ZoneID)
    End Function
    
    Public Function GetMediaCollection2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As lanralor.com.WebService._2009._07.MediaItem2 Implements ISystemSvc.GetMediaCollection2
        Return MyBase.Channel.GetMediaCollection2(CollectionID, StartIndex, MaxItems, Filter)
    End Function
    
    ''' <summary>
    ''' Scoped by zone rather than by collection ID. OnlySearchCurrentMusicService narrows the
    ''' search before paging applies.
    ''' </summary>
    Public Function SearchMediaCollectionByZone(ByVal ZoneID As Integer, ByVal OnlySearchCurrentMusicService As Boolean, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As lanralor.com.WebService._2009._07.MediaItem2 Implements ISystemSvc.SearchMediaCollectionByZone
        Return MyBase.Channel.SearchMediaCollectionByZone(ZoneID, OnlySearchCurrentMusicService, StartIndex, MaxItems, SearchText)
    End Function
    
    Public Function SearchMediaCollection2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As lanralor.com.WebService._2009._07.MediaItem2 Implements ISystemSvc.SearchMediaCollection2
        Return MyBase.Channel.SearchMediaCollection2(CollectionID, StartIndex, MaxItems, SearchText)
    End Function
    
    Public Function SearchMediaCollectionByAttribute2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchAttribute As Integer) As lanralor.com.WebService._2009._07.MediaItem2 Implements ISystemSvc.SearchMediaCollectionByAttribute2
        Return MyBase.Channel.SearchMediaCollectionByAttribute2(CollectionID, StartIndex, MaxItems, SearchText, SearchAttribute)
    End Function
    
    ''' <summary>
    ''' Same arguments and Integer result as PlayMediaCollectionOrItem. Only the operation invoked
    ''' on the service differs.
    ''' </summary>
    Public Function PlayMediaCollectionOrItem2(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer) As Integer Implements ISystemSvc.PlayMediaCollectionOrItem2
        Return MyBase.Channel.PlayMediaCollectionOrItem2(ZoneID, ItemID, Filter, AddToQueue)
    End Function
    
    ''' <summary>
    ''' Sends an array of item IDs together with a collection ID. IncludeItems is a Boolean whose
    ''' effect on that list is decided by the service. An empty or Nothing ItemIDs array is
    ''' forwarded as is.
    ''' </summary>
    Public Function PlayMediaCollectionList2(ByVal ZoneID As Integer, ByVal CollectionID As String, ByVal ItemIDs() As String, ByVal IncludeItems As Boolean, ByVal AddToQueue As Integer) As Integer Implements ISystemSvc.PlayMediaCollectionList2
        Return MyBase.Channel.PlayMediaCollectionList2(ZoneID, CollectionID, ItemIDs, IncludeItems, AddToQueue)
    End Function
    
    ''' <summary>
    ''' Identified by a collection ID string, the same kind of ID used by the browse calls.
    ''' </summary>
    Public Sub EjectDevice(ByVal CollectionID As String) Implements ISystemSvc.EjectDevice
        MyBase.Channel.EjectDevice(CollectionID)
    End Sub
    
    ''' <summary>
    ''' Both image cache calls page with StartIndex and MaxItems and return a single ImageCacheInfo
    ''' per page.
    ''' </summary>
    Public Function GetImageCacheCollection(ByVal StartIndex As Integer, ByVal MaxItems As Integer) As lanralor.com.WebService._2009._07.ImageCacheInfo Implements ISystemSvc.GetImageCacheCollection
        Return MyBase.Channel.GetImageCacheCollection(StartIndex, MaxItems)
    End Function
    
    Public Function GetMissingImageCacheCollection(ByVal StartIndex As Integer, ByVal MaxItems As Integer) As lanralor.com.WebService._2009._07.ImageCacheInfo Implements ISystemSvc.GetMissingImageCacheCollection
        Return MyBase.Channel.GetMissingImageCacheCollection(StartIndex, MaxItems)
    End Function
    
    ''' <summary>
    ''' Returns a MediaCollection, while GetMusicServicesForZone2 above returns a MediaItem2 for the
    ''' same zone argument.
    ''' </summary>
    Public Function GetMusicServicesForZone(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.MediaCollection Implements ISystemSvc.GetMusicServicesForZone
        Return MyBase.Channel.GetMusicServicesForZone(ZoneID)
    End Function
    
    ''' <summary>
    ''' The zone setting calls below each change one property of one zone and return nothing.
    ''' Reading values back requires GetZoneInfo.
    ''' </summary>
    Public Sub SetZoneResetVolumeOnPower(ByVal ZoneID As Integer, ByVal ResetVolumeOnPower As Boolean) Implements ISystemSvc.SetZoneResetVolumeOnPower
        MyBase.Channel.SetZoneResetVolumeOnPower(ZoneID, ResetVolumeOnPower)
    End Sub
    
    Public Sub SetZoneEnableExtMuteOrPage(ByVal ZoneID As Integer, ByVal Enable As Boolean) Implements ISystemSvc.SetZoneEnableExtMuteOrPage
        MyBase.Channel.SetZoneEnableExtMuteOrPage(ZoneID, Enable)
    End Sub
    
    Public Sub SetZonePageVolume(ByVal ZoneID As Integer, ByVal PageVolume As Integer) Implements ISystemSvc.SetZonePageVolume
        MyBase.Channel.SetZonePageVolume(ZoneID, PageVolume)
    End Sub
    
    ''' <summary>
    ''' KeypadCode is an Integer passed through without mapping, so an unsupported code is rejected,
    ''' if at all, only by the service.
    ''' </summary>
    Public Sub SimulateKeypadPress(ByVal ZoneID As Integer, ByVal KeypadCode As Integer) Implements ISystemSvc.SimulateKeypadPress
        MyBase.Channel.SimulateKeypadPress(ZoneID, KeypadCode)
    End Sub
    
    ''' <summary>
    ''' EnableSleep and SleepDelay go in one call, so both must be supplied even when sleep is being
    ''' turned off.
    ''' </summary>
    Public Sub SetZoneSleep(ByVal ZoneID As Integer, ByVal EnableSleep As Boolean, ByVal SleepDelay As Integer) Implements ISystemSvc.SetZoneSleep
        MyBase.Channel.SetZoneSleep(ZoneID, EnableSleep, SleepDelay)
    End Sub
    
    ''' <summary>
    ''' Returns the schedule as an array. The ItemIndex taken by the delete and update calls below
    ''' refers to positions in that array as last fetched.
    ''' </summary>
    Public Function GetZoneWakeupSchedule(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.WakeupScheduleItem() Implements ISystemSvc.GetZoneWakeupSchedule
        Return MyBase.Channel.GetZoneWakeupSchedule(ZoneID)
    End Function
    
    Public Sub AddZoneWakeupScheduleItem(ByVal ZoneID As Integer, ByVal Item As lanralor.com.WebService._2009._07.WakeupScheduleItem) Implements ISystemSvc.AddZoneWakeupScheduleItem
        MyBase.Channel.AddZoneWakeupScheduleItem(ZoneID, Item)
    End Sub
    
    Public Sub DeleteZoneWakeupScheduleItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer) Implements ISystemSvc.DeleteZoneWakeupScheduleItem
        MyBase.Channel.DeleteZoneWakeupScheduleItem(ZoneID, ItemIndex)
    End Sub
    
    ''' <summary>
    ''' Replaces the item at ItemIndex with a whole WakeupScheduleItem, so fields the caller leaves
    ''' unset in Item are sent as their defaults.
    ''' </summary>
    Public Sub UpdateWakeupScheduleItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer, ByVal Item As lanralor.com.WebService._2009._07.WakeupScheduleItem) Implements ISystemSvc.UpdateWakeupScheduleItem
        MyBase.Channel.UpdateWakeupScheduleItem(ZoneID, ItemIndex, Item)
    End Sub
    
    ''' <summary>
    ''' Zone group calls address a group by an Integer ID, and its members by ZoneGroupItem or by
    ''' ZoneID.
    ''' </summary>
    Public Function GetZoneGroupInfo(ByVal ZoneGroupID As Integer) As lanralor.com.WebService._2009._07.ZoneGroupItem() Implements ISystemSvc.GetZoneGroupInfo
        Return MyBase.Channel.GetZoneGroupInfo(ZoneGroupID)
    End Function
    
    ''' <summary>
    ''' Takes no arguments and returns a ZoneInfo, unlike the other group calls, which return
    ''' ZoneGroupItem arrays or nothing.
    ''' </summary>
    Public Function RecordZoneGroup() As lanralor.com.WebService._2009._07.ZoneInfo Implements ISystemSvc.RecordZoneGroup
        Return MyBase.Channel.RecordZoneGroup
    End Function
    
    Public Sub DeleteZoneGroup(ByVal ZoneGroupID As Integer) Implements ISystemSvc.DeleteZoneGroup
        MyBase.Channel.DeleteZoneGroup(ZoneGroupID)
    End Sub
    
    Public Sub UpdateZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal Item As lanralor.com.WebService._2009._07.ZoneGroupItem) Implements ISystemSvc.UpdateZoneGroupItem
        MyBase.Channel.UpdateZoneGroupItem(ZoneGroupID, Item)
    End Sub
    
    Public Sub DeleteZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal ZoneID As Integer) Implements ISystemSvc.DeleteZoneGroupItem
        MyBase.Channel.DeleteZoneGroupItem(ZoneGroupID, ZoneID)
    End Sub
    
    Public Sub AddZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal Item As lanralor.com.WebService._2009._07.ZoneGroupItem) Implements ISystemSvc.AddZoneGroupItem
        MyBase.Channel.AddZoneGroupItem(ZoneGroupID, Item)
    End Sub
    
    ''' <summary>
    ''' GetSourceInfo returns one source by ID, and GetAllSourcesInfo returns them all, so listing
    ''' every source takes one round trip instead of one per source.
    ''' </summary>
    Public Function GetSourceInfo(ByVal SourceID As Integer) As lanralor.com.WebService._2009._07.SourceInfo Implements ISystemSvc.GetSourceInfo
        Return MyBase.Channel.GetSourceInfo(SourceID)
    End Function
    
    Public Function GetAllSourcesInfo() As lanralor.com.WebService._2009._07.SourceInfo() Implements ISystemSvc.GetAllSourcesInfo
        Return MyBase.Channel.GetAllSourcesInfo
    End Function
    
    Public Sub SetSourceName(ByVal SourceID As Integer, ByVal Name As String) Implements ISystemSvc.SetSourceName
        MyBase.Channel.SetSourceName(SourceID, Name)
    End Sub
    
    Public Sub SetSourceHidden(ByVal SourceID As Integer, ByVal Hidden As Boolean) Implements ISystemSvc.SetSourceHidden
        MyBase.Channel.SetSourceHidden(SourceID, Hidden)
    End Sub
    
    ''' <summary>
    ''' Returns a single Integer for the zone.
    ''' </summary>
    Public Function GetVolumeLevels(ByVal ZoneID As Integer) As Integer Implements ISystemSvc.GetVolumeLevels
        Return MyBase.Channel.GetVolumeLevels(ZoneID)
    End Function
    
    ''' <summary>
    ''' Three variants for the same zone argument. GetCurrentSong returns NowPlayingMediaItem, while
    ''' GetCurrentSong2 and GetCurrentSong3 both return NowPlayingMediaItem2.
    ''' </summary>
    Public Function GetCurrentSong(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem Implements ISystemSvc.GetCurrentSong
        Return MyBase.Channel.GetCurrentSong(ZoneID)
    End Function
    
    Public Function GetCurrentSong2(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2 Implements ISystemSvc.GetCurrentSong2
        Return MyBase.Channel.GetCurrentSong2(ZoneID)
    End Function
    
    Public Function GetCurrentSong3(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2 Implements ISystemSvc.GetCurrentSong3
        Return MyBase.Channel.GetCurrentSong3(ZoneID)
    End Function
    
    ''' <summary>
    ''' One round trip for every source. The array length and order come from the service.
    ''' </summary>
    Public Function GetCurrentSongForAllSources() As lanralor.com.WebService._2009._07.NowPlayingMediaItem() Implements ISystemSvc.GetCurrentSongForAllSources
        Return MyBase.Channel.GetCurrentSongForAllSources
    End Function
    
    Public Function GetCurrentSongForAllSources2() As lanralor.com.WebService._2009._07.NowPlayingMediaItem2() Implements ISystemSvc.GetCurrentSongForAllSources2
        Return MyBase.Channel.GetCurrentSongForAllSources2
    End Function
    
    ''' <summary>
    ''' Next, previous and seek return the now-playing state that results, like the Tuner calls, so
    ''' no extra status request is needed.
    ''' </summary>
    Public Function NextSong(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem Implements ISystemSvc.NextSong
        Return MyBase.Channel.NextSong(ZoneID)
    End Function
    
    Public Function PreviousSong(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem Implements ISystemSvc.PreviousSong
        Return MyBase.Channel.PreviousSong(ZoneID)
    End Function
    
    ''' <summary>
    ''' Position is an Integer forwarded unchanged. Its unit and valid range are set by the service.
    ''' </summary>
    Public Function SetPositionInSong(ByVal ZoneID As Integer, ByVal Position As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem Implements ISystemSvc.SetPositionInSong
        Return MyBase.Channel.SetPositionInSong(ZoneID, Position)
    End Function
    
    Public Function GetSystemInfo() As lanralor.com.WebService._2009._07.SystemInfo Implements ISystemSvc.GetSystemInfo
        Return MyBase.Channel.GetSystemInfo
    End Function
    
    ''' <summary>
    ''' A parameterless command that returns nothing.
    ''' </summary>
    Public Sub ResetZoneOrder() Implements ISystemSvc.ResetZoneOrder
        MyBase.Channel.ResetZoneOrder
    End Sub
    
    Public Function GetApplicationInfo() As lanralor.com.WebService._2009._07.ApplicationInfo Implements ISystemSvc.GetApplicationInfo
        Return MyBase.Channel.GetApplicationInfo
    End Function
    
    ''' <summary>
    ''' GetZoneInfo takes one zone and GetAllZonesInfo takes none, returning an array.
    ''' </summary>
    Public Function GetZoneInfo(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.ZoneInfo Implements ISystemSvc.GetZoneInfo
        Return MyBase.Channel.GetZoneInfo(ZoneID)
    End Function
    
    Public Function GetAllZonesInfo() As lanralor.com.WebService._2009._07.ZoneInfo() Implements ISystemSvc.GetAllZonesInfo
        Return MyBase.Channel.GetAllZonesInfo
    End Function
    
    ''' <summary>
    ''' Applies to every zone at once. SleepDelay is sent together with Power in a single call.
    ''' </summary>
    Public Sub SetAllZonesPower(ByVal Power As Boolean, ByVal SleepDelay As Integer) Implements ISystemSvc.SetAllZonesPower
        MyBase.Channel.SetAllZonesPower(Power, SleepDelay)
    End Sub
    
    Public Sub SetZoneName(ByVal ZoneID As Integer, ByVal Name As String) Implements ISystemSvc.SetZoneName
        MyBase.Channel.SetZoneName(ZoneID, Name)
    End Sub
    
    ''' <summary>
    ''' MoveLocationForZone takes a section and a row. MoveLocationForZones takes only a new section
    ''' index, and SplitLocationForZones names a new location by string.
    ''' </summary>
    Public Sub MoveLocationForZone(ByVal ZoneID As Integer, ByVal Section As Integer, ByVal Row As Integer) Implements ISystemSvc.MoveLocationForZone
        MyBase.Channel.MoveLocationForZone(ZoneID, Section, Row)
    End Sub
    
    Public Sub MoveLocationForZones(ByVal ZoneID As Integer, ByVal NewSectionIndex As Integer) Implements ISystemSvc.MoveLocationForZones
        MyBase.Channel.MoveLocationForZones(ZoneID, NewSectionIndex)
    End Sub
    
    Public Sub SplitLocationForZones(ByVal ZoneID As Integer, ByVal NewLocation As String) Implements ISystemSvc.SplitLocationForZones
        MyBase.Channel.SplitLocationForZones(ZoneID, NewLocation)
    End Sub
    
    ''' <summary>
    ''' Each remaining setter sends one zone ID and one value. Booleans switch a feature, and
    ''' Integers carry levels whose ranges are enforced, if at all, by the service.
    ''' </summary>
    Public Sub SetZonePower(ByVal ZoneID As Integer, ByVal Power As Boolean) Implements ISystemSvc.SetZonePower
        MyBase.Channel.SetZonePower(ZoneID, Power)
    End Sub
    
    Public Sub SetZoneSource(ByVal ZoneID As Integer, ByVal SourceID As Integer) Implements ISystemSvc.SetZoneSource
        MyBase.Channel.SetZoneSource(ZoneID, SourceID)
    End Sub
    
    Public Sub SetZoneMute(ByVal ZoneID As Integer, ByVal Mute As Boolean) Implements ISystemSvc.SetZoneMute
        MyBase.Channel.SetZoneMute(ZoneID, Mute)
    End Sub
    
    Public Sub SetZoneVolume(ByVal ZoneID As Integer, ByVal Volume As Integer) Implements ISystemSvc.SetZoneVolume
        MyBase.Channel.SetZoneVolume(ZoneID, Volume)
    End Sub
    
    Public Sub SetZoneFixedVolume(ByVal ZoneID As Integer, ByVal FixedVolume As Integer) Implements ISystemSvc.SetZoneFixedVolume
        MyBase.Channel.SetZoneFixedVolume(ZoneID, FixedVolume)
    End Sub
    
    ''' <summary>
    ''' Unlike SetZoneVolume, VolumeAdjust is a relative change, so it can be negative to lower the
    ''' volume.
    ''' </summary>
    Public Sub AdjustZoneVolume(ByVal ZoneID As Integer, ByVal VolumeAdjust As Integer) Implements ISystemSvc.AdjustZoneVolume
        MyBase.Channel.AdjustZoneVolume(ZoneID, VolumeAdjust)
    End Sub
    
    Public Sub SetZoneHidden(ByVal ZoneID As Integer, ByVal Hidden As Boolean) Implements ISystemSvc.SetZoneHidden
        MyBase.Channel.SetZoneHidden(ZoneID, Hidden)
    End Sub
    
    Public Sub SetZoneDND(ByVal ZoneID As Integer, ByVal DND As Boolean) Implements ISystemSvc.SetZoneDND
        MyBase.Channel.SetZoneDND(ZoneID, DND)
    End Sub
    
    ''' <summary>
    ''' SourcesEnabled is a single Integer covering the zone's sources, not a per-source Boolean.
    ''' </summary>
    Public Sub SetZoneSourcesEnabled(ByVal ZoneID As Integer, ByVal SourcesEnabled As Integer) Implements ISystemSvc.SetZoneSourcesEnabled
        MyBase.Channel.SetZoneSourcesEnabled(ZoneID, SourcesEnabled)
    End Sub
    
    Public Sub SetZoneKeypadLock(ByVal ZoneID As Integer, ByVal KeypadLock As Boolean) Implements ISystemSvc.SetZoneKeypadLock
        MyBase.Channel.SetZoneKeypadLock(ZoneID, KeypadLock)
    End Sub
    
    Public Sub SetZonePartyMode(ByVal ZoneID As Integer, ByVal PartyMode As Boolean) Implements ISystemSvc.SetZonePartyMode
        MyBase.Channel.SetZonePartyMode(ZoneID, PartyMode)
    End Sub
    
    Public Sub SetZoneMasterMode(ByVal ZoneID As Integer, ByVal MasterMode As Boolean) Implements ISystemSvc.SetZoneMasterMode
        MyBase.Channel.SetZoneMasterMode(ZoneID, MasterMode)
    End Sub
    
    ''' <summary>
    ''' Balance, bass and treble are separate calls, so changing all three takes three round trips,
    ''' and a failure can leave some applied and others not.
    ''' </summary>
    Public Sub SetZoneBalance(ByVal ZoneID As Integer, ByVal Balance As Integer) Implements ISystemSvc.SetZoneBalance
        MyBase.Channel.SetZoneBalance(ZoneID, Balance)
    End Sub
    
    Public Sub SetZoneBass(ByVal ZoneID As Integer, ByVal Bass As Integer) Implements ISystemSvc.SetZoneBass
        MyBase.Channel.SetZoneBass(ZoneID, Bass)
    End Sub
    
    Public Sub SetZoneTreble(ByVal ZoneID As Integer, ByVal Treble As Integer) Implements ISystemSvc.SetZoneTreble
        MyBase.Channel.SetZoneTreble(ZoneID, Treble)
    End Sub
    
    Public Sub SetZoneLoudness(ByVal ZoneID As Integer, ByVal Loudness As Boolean) Implements ISystemSvc.SetZoneLoudness
        MyBase.Channel.SetZoneLoudness(ZoneID, Loudness)
    End Sub
    
    ''' <summary>
    ''' MaxVolume and PowerOnVolume are separate settings from the current volume set by
    ''' SetZoneVolume, and each is sent in its own call.
    ''' </summary>
    Public Sub SetZoneMaxVolume(ByVal ZoneID As Integer, ByVal MaxVolume As Integer) Implements ISystemSvc.SetZoneMaxVolume
        MyBase.Channel.SetZoneMaxVolume(ZoneID, MaxVolume)
    End Sub
    
    Public Sub SetZonePowerOnVolume(ByVal ZoneID As Integer, ByVal PowerOnVolume As Integer) Implements ISystemSvc.SetZonePowerOnVolume
        MyBase.Channel.SetZonePowerOnVolume(ZoneID, PowerOnVolume)
    End Sub
End Class
