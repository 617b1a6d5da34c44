' Client side of the service contract that SystemSvcClient implements: the same operations as
' the service's BelnoVio.ISystemSvc, with arrays where the service has lists.
<System.ServiceModel.ServiceContractAttribute([Namespace]:="http://LanraLor.com/WebService/2009/07", ConfigurationName:="ISystemSvc")> _
Public Interface ISystemSvc

    ''' <summary>
    ''' Each Action is the contract namespace, then "/ISystemSvc/", then the operation name, and
    ''' each ReplyAction adds "Response". The service dispatches on the Action, so either string
    ''' must change on both sides together. The parameter names become element names in the wrapped
    ''' request, so renaming CollectionID or IncludeAttributes also changes the message.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMediaCollection", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMediaCollectionResponse")> _
    Function GetMediaCollection(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String, ByVal IncludeAttributes() As lanralor.com.WebService._2009._07.KeyValueElem) As lanralor.com.WebService._2009._07.MediaCollection

    ''' <summary>
    ''' Uses the same StartIndex and MaxItems pair as GetMediaCollection. The search kind travels as
    ''' a plain Integer, so both ends must agree on its numbers.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SearchMediaCollection", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SearchMediaCollectionResponse")> _
    Function SearchMediaCollection(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchTypesEnum As Integer, ByVal IncludeAttributes() As lanralor.com.WebService._2009._07.KeyValueElem) As lanralor.com.WebService._2009._07.MediaCollection

    ''' <summary>
    ''' Differs from SearchMediaCollection only in its Integer SearchAttribute and its own Action.
    ''' Both return MediaCollection.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SearchMediaCollectionByAttribute", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SearchMediaCollectionByAttributeResponse")> _
    Function SearchMediaCollectionByAttribute(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchAttribute As Integer, ByVal IncludeAttributes() As lanralor.com.WebService._2009._07.KeyValueElem) As lanralor.com.WebService._2009._07.MediaCollection

    ''' <summary>
    ''' AddToQueue is an Integer rather than a Boolean, so any number can be sent. The call also
    ''' returns an Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PlayMediaCollectionOrItem", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PlayMediaCollectionOrItemResponse")> _
    Function PlayMediaCollectionOrItem(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer) As Integer

    ''' <summary>
    ''' A Sub that has a ReplyAction and no IsOneWay is still request-reply: the call waits for an
    ''' empty reply, and a fault from the service surfaces as an exception. The same holds for every
    ''' Sub in this contract.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/RefreshMediaCollection", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/RefreshMediaCollectionResponse")> _
    Sub RefreshMediaCollection(ByVal ZoneID As Integer, ByVal CollectionID As String)

    ''' <summary>
    ''' The only refresh call without a ZoneID. The media type is sent as a plain Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/RefreshMediaCollectionByMediaType", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/RefreshMediaCollectionByMediaTypeResponse")> _
    Sub RefreshMediaCollectionByMediaType(ByVal MediaType As Integer)

    ''' <summary>
    ''' The first of five tuner calls, each taking ZoneID and Band and returning a
    ''' NowPlayingMediaItem. A caller gets the now-playing data back from the same request.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerBand", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerBandResponse")> _
    Function TunerBand(ByVal ZoneID As Integer, ByVal Band As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem

    ''' <summary>
    ''' Up is a Boolean direction. TunerSeek has exactly the same parameters and differs only in its
    ''' Action.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerStep", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerStepResponse")> _
    Function TunerStep(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem

    ''' <summary>
    ''' Same signature as TunerStep. Only the Action string tells the service which of the two
    ''' operations was called.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerSeek", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerSeekResponse")> _
    Function TunerSeek(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem

    ''' <summary>
    ''' Start is a Boolean, not a direction as in TunerStep and TunerSeek.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerScan", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerScanResponse")> _
    Function TunerScan(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Start As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem

    ''' <summary>
    ''' The station is sent as a String, not a number.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerDirect", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerDirectResponse")> _
    Function TunerDirect(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Station As String) As lanralor.com.WebService._2009._07.NowPlayingMediaItem

    ''' <summary>
    ''' TunerBand2 through TunerDirect2 repeat the five tuner calls with identical parameters. They
    ''' return NowPlayingMediaItem2 under their own Actions, so both sets can be offered side by
    ''' side.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerBand2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerBand2Response")> _
    Function TunerBand2(ByVal ZoneID As Integer, ByVal Band As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2

    ''' <summary>
    ''' Counterpart of TunerStep that returns NowPlayingMediaItem2.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerStep2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerStep2Response")> _
    Function TunerStep2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2

    ''' <summary>
    ''' Counterpart of TunerSeek that returns NowPlayingMediaItem2.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerSeek2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerSeek2Response")> _
    Function TunerSeek2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2

    ''' <summary>
    ''' Counterpart of TunerScan that returns NowPlayingMediaItem2.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerScan2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerScan2Response")> _
    Function TunerScan2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Start As Boolean) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2

    ''' <summary>
    ''' Counterpart of TunerDirect that returns NowPlayingMediaItem2.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerDirect2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/TunerDirect2Response")> _
    Function TunerDirect2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Station As String) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2

    ''' <summary>
    ''' Returns a String array. The size limits and the picture format are all plain Integers.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetNowPlayingImageList", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetNowPlayingImageListResponse")> _
    Function GetNowPlayingImageList(ByVal ZoneID As Integer, ByVal MinWidth As Integer, ByVal MinHeight As Integer, ByVal PictFormat As Integer) As String()

    ''' <summary>
    ''' Takes a String ID with an Integer media type and one size limit, and returns an Artwork.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetArtwork", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetArtworkResponse")> _
    Function GetArtwork(ByVal ID As String, ByVal MediaType As Integer, ByVal MaxImageWidthHeight As Integer) As lanralor.com.WebService._2009._07.Artwork

    ''' <summary>
    ''' The Byte array is serialized as base64 binary content inside the message.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetImageAsBytes", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetImageAsBytesResponse")> _
    Function GetImageAsBytes(ByVal ID As String) As Byte()

    ''' <summary>
    ''' Returns the same Artwork type as GetArtwork. It takes eight Integer options instead of a
    ''' media type and a single size limit.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetArtwork2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetArtwork2Response")> _
    Function GetArtwork2(ByVal ID As String, ByVal ImageTransform As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal ReflectionPercent As Integer, ByVal BackgroundColor As Integer, ByVal MinWidthBeforeScaling As Integer, ByVal MinHeightBeforeScaling As Integer) As lanralor.com.WebService._2009._07.Artwork

    ''' <summary>
    ''' Takes no arguments.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetIPMulticastGroupInfo", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetIPMulticastGroupInfoResponse")> _
    Function GetIPMulticastGroupInfo() As lanralor.com.WebService._2009._07.IPMulticastGroupInfo

    ''' <summary>
    ''' Returns an array of BrowserInfo for a single zone.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetBrowserOptionsForZone", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetBrowserOptionsForZoneResponse")> _
    Function GetBrowserOptionsForZone(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.BrowserInfo()

    ''' <summary>
    ''' Play, pause and stop each take only the zone, and none of them returns anything.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PlaySong", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PlaySongResponse")> _
    Sub PlaySong(ByVal ZoneID As Integer)

    ''' <summary>
    ''' Same shape as PlaySong, differing only in its Action.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PauseSong", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PauseSongResponse")> _
    Sub PauseSong(ByVal ZoneID As Integer)

    ''' <summary>
    ''' Same shape as PlaySong, differing only in its Action.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/StopSong", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/StopSongResponse")> _
    Sub StopSong(ByVal ZoneID As Integer)

    ''' <summary>
    ''' Shuffle is a Boolean, while SetQueueRepeatMode below takes an Integer mode.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetQueueShuffleMode", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetQueueShuffleModeResponse")> _
    Sub SetQueueShuffleMode(ByVal ZoneID As Integer, ByVal ShuffleMode As Boolean)

    ''' <summary>
    ''' RepeatMode is an Integer, so any number can be sent.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetQueueRepeatMode", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetQueueRepeatModeResponse")> _
    Sub SetQueueRepeatMode(ByVal ZoneID As Integer, ByVal RepeatMode As Integer)

    ''' <summary>
    ''' The rating is a plain Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetRating", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetRatingResponse")> _
    Sub SetRating(ByVal ZoneID As Integer, ByVal Rating As Integer)

    ''' <summary>
    ''' GetCurrentQueue2 has the same parameters and differs only in returning NowPlayingQueue2.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentQueue", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentQueueResponse")> _
    Function GetCurrentQueue(ByVal ZoneID As Integer, ByVal StartIndex As Integer, ByVal MaxItems As Integer) As lanralor.com.WebService._2009._07.NowPlayingQueue

    ''' <summary>
    ''' Counterpart of GetCurrentQueue with its own Action and result type.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentQueue2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentQueue2Response")> _
    Function GetCurrentQueue2(ByVal ZoneID As Integer, ByVal StartIndex As Integer, ByVal MaxItems As Integer) As lanralor.com.WebService._2009._07.NowPlayingQueue2

    ''' <summary>
    ''' The item is chosen by its position in the queue, ItemIndex, not by an ID.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteQueueItem", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteQueueItemResponse")> _
    Sub DeleteQueueItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer)

    ''' <summary>
    ''' Takes only the zone.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteQueue", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteQueueResponse")> _
    Sub DeleteQueue(ByVal ZoneID As Integer)

    ''' <summary>
    ''' Also chooses the item by its queue position.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PlayQueueItem", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PlayQueueItemResponse")> _
    Sub PlayQueueItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer)

    ''' <summary>
    ''' Takes two positions: the item at AtItemIndex and the index it is inserted before.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/MoveQueueItem", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/MoveQueueItemResponse")> _
    Sub MoveQueueItem(ByVal ZoneID As Integer, ByVal AtItemIndex As Integer, ByVal InsertBeforeItemIndex As Integer)

    ''' <summary>
    ''' The CTPlaylistInfo is serialized into the request. Nothing comes back, so any change the
    ''' service makes to it is not seen in the caller's object.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SaveQueueAsPlaylist", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SaveQueueAsPlaylistResponse")> _
    Sub SaveQueueAsPlaylist(ByVal ZoneID As Integer, ByVal Info As lanralor.com.WebService._2009._07.CTPlaylistInfo)

    ''' <summary>
    ''' Takes no arguments and returns an array of CTPlaylistInfo.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetLanraLorPlaylists", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetLanraLorPlaylistsResponse")> _
    Function GetLanraLorPlaylists() As lanralor.com.WebService._2009._07.CTPlaylistInfo()

    ''' <summary>
    ''' Deletion is keyed by a whole CTPlaylistInfo rather than an ID.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteLanraLorPlaylist", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteLanraLorPlaylistResponse")> _
    Sub DeleteLanraLorPlaylist(ByVal Info As lanralor.com.WebService._2009._07.CTPlaylistInfo)

    ''' <summary>
    ''' Like DeleteLanraLorPlaylist, it takes the whole CTPlaylistInfo and returns nothing.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/UpdateLanraLorPlaylist", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/UpdateLanraLorPlaylistResponse")> _
    Sub UpdateLanraLorPlaylist(ByVal Info As lanralor.com.WebService._2009._07.CTPlaylistInfo)

    ''' <summary>
    ''' The media calls ending in 2, and the one ending in ForZone, return a single MediaItem2
    ''' rather than a MediaCollection.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMediaCollectionForZone", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMediaCollectionForZoneResponse")> _
    Function GetMediaCollectionForZone(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.MediaItem2

    ''' <summary>
    ''' Same parameter as GetMusicServicesForZone, which returns MediaCollection instead of
    ''' MediaItem2.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMusicServicesForZone2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMusicServicesForZone2Response")> _
    Function GetMusicServicesForZone2(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.MediaItem2

    ''' <summary>
    ''' Unlike GetMediaCollection, it takes no IncludeAttributes array.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMediaCollection2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMediaCollection2Response")> _
    Function GetMediaCollection2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As lanralor.com.WebService._2009._07.MediaItem2

    ''' <summary>
    ''' Picks the scope by ZoneID rather than CollectionID. It adds a Boolean to limit the search,
    ''' and has no search type.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SearchMediaCollectionByZone", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SearchMediaCollectionByZoneResponse")> _
    Function SearchMediaCollectionByZone(ByVal ZoneID As Integer, ByVal OnlySearchCurrentMusicService As Boolean, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As lanralor.com.WebService._2009._07.MediaItem2

    ''' <summary>
    ''' Counterpart of SearchMediaCollection without the search type and the attribute array.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SearchMediaCollection2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SearchMediaCollection2Response")> _
    Function SearchMediaCollection2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As lanralor.com.WebService._2009._07.MediaItem2

    ''' <summary>
    ''' Counterpart of SearchMediaCollectionByAttribute without the attribute array.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SearchMediaCollectionByAttribute2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SearchMediaCollectionByAttribute2Response")> _
    Function SearchMediaCollectionByAttribute2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchAttribute As Integer) As lanralor.com.WebService._2009._07.MediaItem2

    ''' <summary>
    ''' Takes exactly the same parameters as PlayMediaCollectionOrItem, under its own Action.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PlayMediaCollectionOrItem2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PlayMediaCollectionOrItem2Response")> _
    Function PlayMediaCollectionOrItem2(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer) As Integer

    ''' <summary>
    ''' Sends the item IDs as an array together with a Boolean IncludeItems. Like the other play
    ''' calls, it returns an Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PlayMediaCollectionList2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PlayMediaCollectionList2Response")> _
    Function PlayMediaCollectionList2(ByVal ZoneID As Integer, ByVal CollectionID As String, ByVal ItemIDs() As String, ByVal IncludeItems As Boolean, ByVal AddToQueue As Integer) As Integer

    ''' <summary>
    ''' Keyed by CollectionID, not by zone.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/EjectDevice", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/EjectDeviceResponse")> _
    Sub EjectDevice(ByVal CollectionID As String)

    ''' <summary>
    ''' Uses the same StartIndex and MaxItems paging pair as the media calls, and returns
    ''' ImageCacheInfo.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetImageCacheCollection", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetImageCacheCollectionResponse")> _
    Function GetImageCacheCollection(ByVal StartIndex As Integer, ByVal MaxItems As Integer) As lanralor.com.WebService._2009._07.ImageCacheInfo

    ''' <summary>
    ''' Same shape and result type as GetImageCacheCollection.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMissingImageCacheCollection", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMissingImageCacheCollectionResponse")> _
    Function GetMissingImageCacheCollection(ByVal StartIndex As Integer, ByVal MaxItems As Integer) As lanralor.com.WebService._2009._07.ImageCacheInfo

    ''' <summary>
    ''' Returns MediaCollection, whereas GetMusicServicesForZone2 returns MediaItem2.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMusicServicesForZone", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetMusicServicesForZoneResponse")> _
    Function GetMusicServicesForZone(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.MediaCollection

    ''' <summary>
    ''' The zone setting calls from here on take ZoneID followed by a single value.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneResetVolumeOnPower", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneResetVolumeOnPowerResponse")> _
    Sub SetZoneResetVolumeOnPower(ByVal ZoneID As Integer, ByVal ResetVolumeOnPower As Boolean)

    ''' <summary>
    ''' Enable is a single Boolean.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneEnableExtMuteOrPage", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneEnableExtMuteOrPageResponse")> _
    Sub SetZoneEnableExtMuteOrPage(ByVal ZoneID As Integer, ByVal Enable As Boolean)

    ''' <summary>
    ''' The page volume is an Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZonePageVolume", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZonePageVolumeResponse")> _
    Sub SetZonePageVolume(ByVal ZoneID As Integer, ByVal PageVolume As Integer)

    ''' <summary>
    ''' The keypad code is sent as a plain Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SimulateKeypadPress", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SimulateKeypadPressResponse")> _
    Sub SimulateKeypadPress(ByVal ZoneID As Integer, ByVal KeypadCode As Integer)

    ''' <summary>
    ''' Sends both a Boolean and an Integer SleepDelay in one call, so they travel together.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneSleep", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneSleepResponse")> _
    Sub SetZoneSleep(ByVal ZoneID As Integer, ByVal EnableSleep As Boolean, ByVal SleepDelay As Integer)

    ''' <summary>
    ''' Returns an array of schedule items. The calls below add, delete and update them, with delete
    ''' and update taking an ItemIndex into this list.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetZoneWakeupSchedule", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetZoneWakeupScheduleResponse")> _
    Function GetZoneWakeupSchedule(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.WakeupScheduleItem()

    ''' <summary>
    ''' The item is serialized into the request and no index is returned.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/AddZoneWakeupScheduleItem", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/AddZoneWakeupScheduleItemResponse")> _
    Sub AddZoneWakeupScheduleItem(ByVal ZoneID As Integer, ByVal Item As lanralor.com.WebService._2009._07.WakeupScheduleItem)

    ''' <summary>
    ''' Chooses the item by its position, ItemIndex.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteZoneWakeupScheduleItem", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteZoneWakeupScheduleItemResponse")> _
    Sub DeleteZoneWakeupScheduleItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer)

    ''' <summary>
    ''' Passes the ItemIndex and the replacement item in one call.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/UpdateWakeupScheduleItem", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/UpdateWakeupScheduleItemResponse")> _
    Sub UpdateWakeupScheduleItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer, ByVal Item As lanralor.com.WebService._2009._07.WakeupScheduleItem)

    ''' <summary>
    ''' Returns an array of ZoneGroupItem for one group ID.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetZoneGroupInfo", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetZoneGroupInfoResponse")> _
    Function GetZoneGroupInfo(ByVal ZoneGroupID As Integer) As lanralor.com.WebService._2009._07.ZoneGroupItem()

    ''' <summary>
    ''' Takes no arguments and returns a ZoneInfo.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/RecordZoneGroup", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/RecordZoneGroupResponse")> _
    Function RecordZoneGroup() As lanralor.com.WebService._2009._07.ZoneInfo

    ''' <summary>
    ''' Takes only the group ID.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteZoneGroup", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteZoneGroupResponse")> _
    Sub DeleteZoneGroup(ByVal ZoneGroupID As Integer)

    ''' <summary>
    ''' Identifies the group by ID and sends the whole item.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/UpdateZoneGroupItem", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/UpdateZoneGroupItemResponse")> _
    Sub UpdateZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal Item As lanralor.com.WebService._2009._07.ZoneGroupItem)

    ''' <summary>
    ''' Chooses the member by ZoneID rather than by an item index.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteZoneGroupItem", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/DeleteZoneGroupItemResponse")> _
    Sub DeleteZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal ZoneID As Integer)

    ''' <summary>
    ''' Same parameters as UpdateZoneGroupItem, under its own Action.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/AddZoneGroupItem", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/AddZoneGroupItemResponse")> _
    Sub AddZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal Item As lanralor.com.WebService._2009._07.ZoneGroupItem)

    ''' <summary>
    ''' Returns the SourceInfo for a single source.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetSourceInfo", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetSourceInfoResponse")> _
    Function GetSourceInfo(ByVal SourceID As Integer) As lanralor.com.WebService._2009._07.SourceInfo

    ''' <summary>
    ''' Returns an array of SourceInfo with no filter.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetAllSourcesInfo", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetAllSourcesInfoResponse")> _
    Function GetAllSourcesInfo() As lanralor.com.WebService._2009._07.SourceInfo()

    ''' <summary>
    ''' The name is sent as a String.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetSourceName", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetSourceNameResponse")> _
    Sub SetSourceName(ByVal SourceID As Integer, ByVal Name As String)

    ''' <summary>
    ''' Hidden is a Boolean.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetSourceHidden", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetSourceHiddenResponse")> _
    Sub SetSourceHidden(ByVal SourceID As Integer, ByVal Hidden As Boolean)

    ''' <summary>
    ''' Returns a single Integer for the zone.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetVolumeLevels", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetVolumeLevelsResponse")> _
    Function GetVolumeLevels(ByVal ZoneID As Integer) As Integer

    ''' <summary>
    ''' Returns NowPlayingMediaItem. GetCurrentSong2 and GetCurrentSong3 have the same parameter but
    ''' return NowPlayingMediaItem2.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentSong", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentSongResponse")> _
    Function GetCurrentSong(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem

    ''' <summary>
    ''' Same signature as GetCurrentSong3, differing only in its Action.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentSong2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentSong2Response")> _
    Function GetCurrentSong2(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2

    ''' <summary>
    ''' Same signature as GetCurrentSong2, differing only in its Action.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentSong3", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentSong3Response")> _
    Function GetCurrentSong3(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2

    ''' <summary>
    ''' Takes no arguments and returns an array of NowPlayingMediaItem.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentSongForAllSources", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentSongForAllSourcesResponse")> _
    Function GetCurrentSongForAllSources() As lanralor.com.WebService._2009._07.NowPlayingMediaItem()

    ''' <summary>
    ''' Counterpart that returns an array of NowPlayingMediaItem2.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentSongForAllSources2", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetCurrentSongForAllSources2Response")> _
    Function GetCurrentSongForAllSources2() As lanralor.com.WebService._2009._07.NowPlayingMediaItem2()

    ''' <summary>
    ''' Returns the older NowPlayingMediaItem type, which has no counterpart ending in 2.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/NextSong", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/NextSongResponse")> _
    Function NextSong(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem

    ''' <summary>
    ''' Same shape as NextSong.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PreviousSong", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/PreviousSongResponse")> _
    Function PreviousSong(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem

    ''' <summary>
    ''' Position is an Integer, and the call returns NowPlayingMediaItem like NextSong.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetPositionInSong", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetPositionInSongResponse")> _
    Function SetPositionInSong(ByVal ZoneID As Integer, ByVal Position As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem

    ''' <summary>
    ''' Takes no arguments and returns SystemInfo.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetSystemInfo", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetSystemInfoResponse")> _
    Function GetSystemInfo() As lanralor.com.WebService._2009._07.SystemInfo

    ''' <summary>
    ''' Takes no arguments and returns nothing.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/ResetZoneOrder", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/ResetZoneOrderResponse")> _
    Sub ResetZoneOrder()

    ''' <summary>
    ''' Takes no arguments and returns ApplicationInfo.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetApplicationInfo", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetApplicationInfoResponse")> _
    Function GetApplicationInfo() As lanralor.com.WebService._2009._07.ApplicationInfo

    ''' <summary>
    ''' Returns the ZoneInfo for one zone.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetZoneInfo", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetZoneInfoResponse")> _
    Function GetZoneInfo(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.ZoneInfo

    ''' <summary>
    ''' Returns an array of ZoneInfo with no filter.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetAllZonesInfo", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/GetAllZonesInfoResponse")> _
    Function GetAllZonesInfo() As lanralor.com.WebService._2009._07.ZoneInfo()

    ''' <summary>
    ''' The only power call without a zone. It sends Power together with an Integer SleepDelay.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetAllZonesPower", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetAllZonesPowerResponse")> _
    Sub SetAllZonesPower(ByVal Power As Boolean, ByVal SleepDelay As Integer)

    ''' <summary>
    ''' The name is sent as a String.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneName", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneNameResponse")> _
    Sub SetZoneName(ByVal ZoneID As Integer, ByVal Name As String)

    ''' <summary>
    ''' Takes Section and Row, whereas MoveLocationForZones takes one section index.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/MoveLocationForZone", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/MoveLocationForZoneResponse")> _
    Sub MoveLocationForZone(ByVal ZoneID As Integer, ByVal Section As Integer, ByVal Row As Integer)

    ''' <summary>
    ''' Takes only a new section index.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/MoveLocationForZones", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/MoveLocationForZonesResponse")> _
    Sub MoveLocationForZones(ByVal ZoneID As Integer, ByVal NewSectionIndex As Integer)

    ''' <summary>
    ''' The new location is sent as a String.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SplitLocationForZones", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SplitLocationForZonesResponse")> _
    Sub SplitLocationForZones(ByVal ZoneID As Integer, ByVal NewLocation As String)

    ''' <summary>
    ''' Power is a Boolean. The sleep delay goes only through SetZoneSleep or SetAllZonesPower.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZonePower", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZonePowerResponse")> _
    Sub SetZonePower(ByVal ZoneID As Integer, ByVal Power As Boolean)

    ''' <summary>
    ''' The source is chosen by its Integer ID.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneSource", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneSourceResponse")> _
    Sub SetZoneSource(ByVal ZoneID As Integer, ByVal SourceID As Integer)

    ''' <summary>
    ''' Mute is a Boolean.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneMute", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneMuteResponse")> _
    Sub SetZoneMute(ByVal ZoneID As Integer, ByVal Mute As Boolean)

    ''' <summary>
    ''' Volume is an Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneVolume", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneVolumeResponse")> _
    Sub SetZoneVolume(ByVal ZoneID As Integer, ByVal Volume As Integer)

    ''' <summary>
    ''' Also takes a single Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneFixedVolume", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneFixedVolumeResponse")> _
    Sub SetZoneFixedVolume(ByVal ZoneID As Integer, ByVal FixedVolume As Integer)

    ''' <summary>
    ''' Takes an Integer VolumeAdjust rather than a Volume.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/AdjustZoneVolume", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/AdjustZoneVolumeResponse")> _
    Sub AdjustZoneVolume(ByVal ZoneID As Integer, ByVal VolumeAdjust As Integer)

    ''' <summary>
    ''' Hidden is a Boolean.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneHidden", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneHiddenResponse")> _
    Sub SetZoneHidden(ByVal ZoneID As Integer, ByVal Hidden As Boolean)

    ''' <summary>
    ''' DND is a Boolean.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneDND", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneDNDResponse")> _
    Sub SetZoneDND(ByVal ZoneID As Integer, ByVal DND As Boolean)

    ''' <summary>
    ''' All the enabled sources are sent as one Integer, not as an array.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneSourcesEnabled", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneSourcesEnabledResponse")> _
    Sub SetZoneSourcesEnabled(ByVal ZoneID As Integer, ByVal SourcesEnabled As Integer)

    ''' <summary>
    ''' KeypadLock is a Boolean.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneKeypadLock", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneKeypadLockResponse")> _
    Sub SetZoneKeypadLock(ByVal ZoneID As Integer, ByVal KeypadLock As Boolean)

    ''' <summary>
    ''' PartyMode is a Boolean.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZonePartyMode", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZonePartyModeResponse")> _
    Sub SetZonePartyMode(ByVal ZoneID As Integer, ByVal PartyMode As Boolean)

    ''' <summary>
    ''' MasterMode is a Boolean.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneMasterMode", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneMasterModeResponse")> _
    Sub SetZoneMasterMode(ByVal ZoneID As Integer, ByVal MasterMode As Boolean)

    ''' <summary>
    ''' Balance, bass and treble are each a single Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneBalance", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneBalanceResponse")> _
    Sub SetZoneBalance(ByVal ZoneID As Integer, ByVal Balance As Integer)

    ''' <summary>
    ''' Same shape as SetZoneBalance.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneBass", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneBassResponse")> _
    Sub SetZoneBass(ByVal ZoneID As Integer, ByVal Bass As Integer)

    ''' <summary>
    ''' Same shape as SetZoneBalance.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneTreble", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneTrebleResponse")> _
    Sub SetZoneTreble(ByVal ZoneID As Integer, ByVal Treble As Integer)

    ''' <summary>
    ''' Loudness is a Boolean, unlike the Integer tone settings above it.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneLoudness", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneLoudnessResponse")> _
    Sub SetZoneLoudness(ByVal ZoneID As Integer, ByVal Loudness As Boolean)

    ''' <summary>
    ''' MaxVolume is an Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneMaxVolume", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZoneMaxVolumeResponse")> _
    Sub SetZoneMaxVolume(ByVal ZoneID As Integer, ByVal MaxVolume As Integer)

    ''' <summary>
    ''' PowerOnVolume is an Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZonePowerOnVolume", ReplyAction:="http://LanraLor.com/WebService/2009/07/ISystemSvc/SetZonePowerOnVolumeResponse")> _
    Sub SetZonePowerOnVolume(ByVal ZoneID As Integer, ByVal PowerOnVolume As Integer)

End Interface
