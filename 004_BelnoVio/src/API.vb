' Declares a WCF service contract for controlling zones, sources, zone groups, playback queues,
' media browsing, tuners and artwork, together with the integer code sets its callers use. Callers
' pick zones, sources and zone groups by Integer IDs and media collections by String IDs, and ask
' for long lists a page at a time with StartIndex and MaxItems. No operation signature names any
' of these enums: their values travel as plain Integers, so callers convert with CInt or CType.
' Enums whose members are distinct powers of two act as bit sets combined with Or and tested with
' And, while the others are plain sequential codes.
Imports System.ServiceModel

''' <summary>
''' None, AspectFill and AspectFit are plain codes (1 Or 2 gives 3, which is no member), but
''' ReflectionBelowImage sits clear of their bits, so it can be added to one of them: AspectFit Or
''' ReflectionBelowImage = 2 Or 16 = 18, and 18 And 16 still detects the reflection.
''' </summary>
Public Enum ArtworkTransformationEnum
    None = 0
    AspectFill = 1
    AspectFit = 2
    ReflectionBelowImage = 16
End Enum

''' <summary>
''' Sequential codes with Added as 0, so an uninitialised variable of this type reads as Added
''' rather than as no change.
''' </summary>
Public Enum CTPlaylistChangedEnum
    Added = 0
    Removed = 1
    Updated = 2
End Enum

''' <summary>
''' Unknown is -1 so that the zero value stays free for Zone; a fresh variable of this type defaults
''' to Zone, not Unknown, and code that needs an unset state must assign Unknown explicitly.
''' </summary>
Public Enum LanraLorCategoryEnum
    Unknown = -1
    Zone = 0
    Source = 1
    MetaData = 2
    AppStatus = 3
    SystemChanged = 4
    KeepAlive = 5
End Enum

''' <summary>
''' Every member is a separate power of two, so a controller's capabilities fit in one Integer: a
''' controller with party mode and keypad lock reports 4 Or 16 = 20, and (20 And
''' ControllerCapabilitiesEnum.DND) = 0 shows DND is absent. All ten bits together give 1023.
''' </summary>
Public Enum ControllerCapabilitiesEnum
    LoudnessCompensation = 1
    MasterMode = 2
    PartyMode = 4
    DND = 8
    KeypadLock = 16
    PowerOnVolume = 32
    MaximumVolume = 64
    ResetVolumeOnPower = 128
    PageVolume = 256
    ExtMuteOrPage = 512
End Enum

''' <summary>
''' Days form a bit set starting at Monday = 1, unlike System.DayOfWeek where Sunday is 0, so the
''' two must not be cast into each other. Monday to Friday combine to 31, the weekend to 96 and the
''' whole week to 127; 0 is a valid value meaning no day even though no member names it.
''' </summary>
Public Enum DaysOfTheWeekEnum
    Monday = 1
    Tuesday = 2
    Wednesday = 4
    Thursday = 8
    Friday = 16
    Saturday = 32
    Sunday = 64
End Enum

''' <summary>
''' Plain sequential codes, not bits, so they cannot be combined; None = 0 is the default. The
''' member spelled EndsSwith must keep that exact name wherever it is referenced by name.
''' </summary>
Public Enum FilterTypeEnum
    None = 0
    Contains = 1
    Equals = 2
    StartsWith = 3
    EndsSwith = 4
End Enum

''' <summary>
''' The Namespace given here is part of every message's qualified names, so changing it breaks
''' clients built against the current contract. WCF needs each operation name to be unique within a
''' contract, which is why later variants carry a numeric suffix instead of overloading an existing
''' name; adding, renaming or removing an operation also changes what existing clients can call.
''' </summary>
<ServiceContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Interface ISystemSvc
    ''' <summary>
    ''' OperationContract leaves IsOneWay at its default of False, so even the Sub operations below
    ''' are request-reply: the caller waits for the service to finish and receives any fault it
    ''' raises.
    ''' </summary>
    <OperationContract()> _
    Function GetSystemInfo() As SystemInfo
    <OperationContract()> _
    Sub ResetZoneOrder()
    <OperationContract()> _
    Function GetApplicationInfo() As ApplicationInfo
    'Zone Functions
    <OperationContract()> _
    Function GetZoneInfo(ByVal ZoneID As Integer) As ZoneInfo
    <OperationContract()> _
    Function GetAllZonesInfo() As System.Collections.Generic.List(Of ZoneInfo)
    <OperationContract()> _
    Sub SetAllZonesPower(ByVal Power As Boolean, ByVal SleepDelay As Integer)
    <OperationContract()> _
    Sub SetZoneName(ByVal ZoneID As Integer, ByVal Name As String)
    ''' <summary>
    ''' This takes a Section and Row position for one zone, while MoveLocationForZones below takes
    ''' only a new section index; they are separate operations with different arguments, not
    ''' overloads.
    ''' </summary>
    <OperationContract()> _
    Sub MoveLocationForZone(ByVal ZoneID As Integer, ByVal Section As Integer, ByVal Row As Integer)
    <OperationContract()> _
    Sub MoveLocationForZones(ByVal ZoneID As Integer, ByVal NewSectionIndex As Integer)
    <OperationContract()> _
    Sub SplitLocationForZones(ByVal ZoneID As Integer, ByVal NewLocation As String)
    <OperationContract()> _
    Sub SetZonePower(ByVal ZoneID As Integer, ByVal Power As Boolean)
    <OperationContract()> _
    Sub SetZoneSource(ByVal ZoneID As Integer, ByVal SourceID As Integer)
    <OperationContract()> _
    Sub SetZoneMute(ByVal ZoneID As Integer, ByVal Mute As Boolean)
    <OperationContract()> _
    Sub SetZoneVolume(ByVal ZoneID As Integer, ByVal Volume As Integer)
    <OperationContract()> _
    Sub SetZoneFixedVolume(ByVal ZoneID As Integer, ByVal FixedVolume As Integer)
    <OperationContract()> _
    Sub AdjustZoneVolume(ByVal ZoneID As Integer, ByVal VolumeAdjust As Integer)
    <OperationContract()> _
    Sub SetZoneHidden(ByVal ZoneID As Integer, ByVal Hidden As Boolean)
    <OperationContract()> _
    Sub SetZoneDND(ByVal ZoneID As Integer, ByVal DND As Boolean)
    <OperationContract()> _
    Sub SetZoneSourcesEnabled(ByVal ZoneID As Integer, ByVal SourcesEnabled As Integer)
    <OperationContract()> _
    Sub SetZoneKeypadLock(ByVal ZoneID As Integer, ByVal KeypadLock As Boolean)
    <OperationContract()> _
    Sub SetZonePartyMode(ByVal ZoneID As Integer, ByVal PartyMode As Boolean)
    <OperationContract()> _
    Sub SetZoneMasterMode(ByVal ZoneID As Integer, ByVal MasterMode As Boolean)
    <OperationContract()> _
    Sub SetZoneBalance(ByVal ZoneID As Integer, ByVal Balance As Integer)
    <OperationContract()> _
    Sub SetZoneBass(ByVal ZoneID As Integer, ByVal Bass As Integer)
    <OperationContract()> _
    Sub SetZoneTreble(ByVal ZoneID As Integer, ByVal Treble As Integer)
    <OperationContract()> _
    Sub SetZoneLoudness(ByVal ZoneID As Integer, ByVal Loudness As Boolean)
    <OperationContract()> _
    Sub SetZoneMaxVolume(ByVal ZoneID As Integer, ByVal MaxVolume As Integer)
    <OperationContract()> _
    Sub SetZonePowerOnVolume(ByVal ZoneID As Integer, ByVal PowerOnVolume As Integer)
    <OperationContract()> _
    Sub SetZoneResetVolumeOnPower(ByVal ZoneID As Integer, ByVal ResetVolumeOnPower As Boolean)
    <OperationContract()> _
    Sub SetZoneEnableExtMuteOrPage(ByVal ZoneID As Integer, ByVal Enable As Boolean)
    <OperationContract()> _
    Sub SetZonePageVolume(ByVal ZoneID As Integer, ByVal PageVolume As Integer)
    <OperationContract()> _
    Sub SimulateKeypadPress(ByVal ZoneID As Integer, ByVal KeypadCode As Integer)
    <OperationContract()> _
    Sub SetZoneSleep(ByVal ZoneID As Integer, ByVal EnableSleep As Boolean, ByVal SleepDelay As Integer)
    ''' <summary>
    ''' Delete and Update below identify a schedule entry only by its Integer ItemIndex, not by any
    ''' key inside WakeupScheduleItem, so an index is only meaningful against the list as it stood
    ''' when it was read.
    ''' </summary>
    <OperationContract()> _
    Function GetZoneWakeupSchedule(ByVal ZoneID As Integer) As System.Collections.Generic.List(Of WakeupScheduleItem)
    <OperationContract()> _
    Sub AddZoneWakeupScheduleItem(ByVal ZoneID As Integer, ByVal Item As WakeupScheduleItem)
    <OperationContract()> _
    Sub DeleteZoneWakeupScheduleItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer)
    <OperationContract()> _
    Sub UpdateWakeupScheduleItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer, ByVal Item As WakeupScheduleItem)
    'ZoneGroup Functions
    <OperationContract()> _
    Function GetZoneGroupInfo(ByVal ZoneGroupID As Integer) As System.Collections.Generic.List(Of ZoneGroupItem)
    ''' <summary>
    ''' Unlike the other zone group operations, this one takes no ZoneGroupID and returns a ZoneInfo
    ''' rather than a ZoneGroupItem list.
    ''' </summary>
    <OperationContract()> _
    Function RecordZoneGroup() As ZoneInfo
    <OperationContract()> _
    Sub DeleteZoneGroup(ByVal ZoneGroupID As Integer)
    ''' <summary>
    ''' UpdateZoneGroupItem and AddZoneGroupItem carry the whole item, while DeleteZoneGroupItem
    ''' picks the entry by ZoneID alone.
    ''' </summary>
    <OperationContract()> _
    Sub UpdateZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal Item As ZoneGroupItem)
    <OperationContract()> _
    Sub DeleteZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal ZoneID As Integer)
    <OperationContract()> _
    Sub AddZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal Item As ZoneGroupItem)
    'Source Functions
    <OperationContract()> _
    Function GetSourceInfo(ByVal SourceID As Integer) As SourceInfo
    <OperationContract()> _
    Function GetAllSourcesInfo() As System.Collections.Generic.List(Of SourceInfo)
    <OperationContract()> _
    Sub SetSourceName(ByVal SourceID As Integer, ByVal Name As String)
    <OperationContract()> _
    Sub SetSourceHidden(ByVal SourceID As Integer, ByVal Hidden As Boolean)
    'MetaData Functions
    <OperationContract()> _
    Function GetVolumeLevels(ByVal ZoneID As Integer) As Integer
    <OperationContract()> _
    Function GetCurrentSong(ByVal ZoneID As Integer) As NowPlayingMediaItem
    ''' <summary>
    ''' GetCurrentSong2 and GetCurrentSong3 return the same NowPlayingMediaItem2 type with the same
    ''' parameter, yet they are distinct operations and must both stay while any client calls either
    ''' name.
    ''' </summary>
    <OperationContract()> _
    Function GetCurrentSong2(ByVal ZoneID As Integer) As NowPlayingMediaItem2
    <OperationContract()> _
    Function GetCurrentSong3(ByVal ZoneID As Integer) As NowPlayingMediaItem2
    <OperationContract()> _
    Function GetCurrentSongForAllSources() As System.Collections.Generic.List(Of NowPlayingMediaItem)
    <OperationContract()> _
    Function GetCurrentSongForAllSources2() As System.Collections.Generic.List(Of NowPlayingMediaItem2)
    <OperationContract()> _
    Function NextSong(ByVal ZoneID As Integer) As NowPlayingMediaItem
    <OperationContract()> _
    Function PreviousSong(ByVal ZoneID As Integer) As NowPlayingMediaItem
    <OperationContract()> _
    Function SetPositionInSong(ByVal ZoneID As Integer, ByVal Position As Integer) As NowPlayingMediaItem
    <OperationContract()> _
    Sub PlaySong(ByVal ZoneID As Integer)
    <OperationContract()> _
    Sub PauseSong(ByVal ZoneID As Integer)
    <OperationContract()> _
    Sub StopSong(ByVal ZoneID As Integer)
    <OperationContract()> _
    Sub SetQueueShuffleMode(ByVal ZoneID As Integer, ByVal ShuffleMode As Boolean)
    <OperationContract()> _
    Sub SetQueueRepeatMode(ByVal ZoneID As Integer, ByVal RepeatMode As Integer)
    <OperationContract()> _
    Sub SetRating(ByVal ZoneID As Integer, ByVal Rating As Integer)
    ''' <summary>
    ''' Paged reads: StartIndex selects the first entry and MaxItems caps how many come back, so a
    ''' client walks a long queue by advancing StartIndex by the count it received.
    ''' </summary>
    <OperationContract()> _
    Function GetCurrentQueue(ByVal ZoneID As Integer, ByVal StartIndex As Integer, ByVal MaxItems As Integer) As NowPlayingQueue
    <OperationContract()> _
    Function GetCurrentQueue2(ByVal ZoneID As Integer, ByVal StartIndex As Integer, ByVal MaxItems As Integer) As NowPlayingQueue2
    <OperationContract()> _
    Sub DeleteQueueItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer)
    <OperationContract()> _
    Sub DeleteQueue(ByVal ZoneID As Integer)
    <OperationContract()> _
    Sub PlayQueueItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer)
    <OperationContract()> _
    Sub MoveQueueItem(ByVal ZoneID As Integer, ByVal AtItemIndex As Integer, ByVal InsertBeforeItemIndex As Integer)
    <OperationContract()> _
    Sub SaveQueueAsPlaylist(ByVal ZoneID As Integer, ByVal Info As CTPlaylistInfo)
    <OperationContract()> _
    Function GetLanraLorPlaylists() As System.Collections.Generic.List(Of CTPlaylistInfo)
    <OperationContract()> _
    Sub DeleteLanraLorPlaylist(ByVal Info As CTPlaylistInfo)
    <OperationContract()> _
    Sub UpdateLanraLorPlaylist(ByVal Info As CTPlaylistInfo)
    'availableMediaServices2 collection Functions
    <OperationContract()> _
    Function GetMediaCollectionForZone(ByVal ZoneID As Integer) As MediaItem2
    <OperationContract()> _
    Function GetMusicServicesForZone2(ByVal ZoneID As Integer) As MediaItem2
    ''' <summary>
    ''' Media collections are addressed by String CollectionID, not by the Integer IDs used for
    ''' zones and sources, so the same ID can be passed back into the search, play and eject
    ''' operations.
    ''' </summary>
    <OperationContract()> _
    Function GetMediaCollection2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As MediaItem2
    <OperationContract()> _
    Function SearchMediaCollectionByZone(ByVal ZoneID As Integer, ByVal OnlySearchCurrentMusicService As Boolean, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As MediaItem2
    <OperationContract()> _
    Function SearchMediaCollection2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As MediaItem2
    <OperationContract()> _
    Function SearchMediaCollectionByAttribute2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchAttribute As Integer) As MediaItem2
    ''' <summary>
    ''' AddToQueue is an Integer rather than a Boolean, so the contract itself places no limit on
    ''' the values a caller may send; the result is also returned as a plain Integer.
    ''' </summary>
    <OperationContract()> _
    Function PlayMediaCollectionOrItem2(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer) As Integer
    <OperationContract()> _
    Function PlayMediaCollectionList2(ByVal ZoneID As Integer, ByVal CollectionID As String, ByVal ItemIDs As System.Collections.Generic.List(Of String), ByVal IncludeItems As Boolean, ByVal AddToQueue As Integer) As Integer
    <OperationContract()> _
    Sub EjectDevice(ByVal CollectionID As String)
    'availableMediaServices collection Functions
    <OperationContract()> _
    Function GetImageCacheCollection(ByVal StartIndex As Integer, ByVal MaxItems As Integer) As ImageCacheInfo
    <OperationContract()> _
    Function GetMissingImageCacheCollection(ByVal StartIndex As Integer, ByVal MaxItems As Integer) As ImageCacheInfo
    <OperationContract()> _
    Function GetMusicServicesForZone(ByVal ZoneID As Integer) As MediaCollection 'DEPRECATED, use GetMusicServicesForZone2
    ''' <summary>
    ''' The older browse and search operations return MediaCollection and take an IncludeAttributes
    ''' list that their replacements do not, so moving a client to the newer names also means
    ''' dropping that argument and handling MediaItem2 results.
    ''' </summary>
    <OperationContract()> _
    Function GetMediaCollection(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection 'DEPRECATED, use GetMediaCollection2
    <OperationContract()> _
    Function SearchMediaCollection(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchTypesEnum As Integer, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection 'DEPRECATED, use SearchMediaCollection2
    <OperationContract()> _
    Function SearchMediaCollectionByAttribute(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchAttribute As Integer, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection 'DEPRECATED, use SearchMediaCollectionByAttribute2
    <OperationContract()> _
    Function PlayMediaCollectionOrItem(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer) As Integer 'DEPRECATED, use PlayMediaCollectionOrItem2
    <OperationContract()> _
    Sub RefreshMediaCollection(ByVal ZoneID As Integer, ByVal CollectionID As String)
    <OperationContract()> _
    Sub RefreshMediaCollectionByMediaType(ByVal MediaType As Integer)
    ''' <summary>
    ''' Each tuner operation has a twin with the suffix 2 that takes identical parameters and
    ''' differs only in returning NowPlayingMediaItem2, so changing a parameter in one without its
    ''' twin leaves the two out of step.
    ''' </summary>
    <OperationContract()> _
    Function TunerBand(ByVal ZoneID As Integer, ByVal Band As Integer) As NowPlayingMediaItem
    <OperationContract()> _
    Function TunerStep(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As NowPlayingMediaItem
    <OperationContract()> _
    Function TunerSeek(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As NowPlayingMediaItem
    <OperationContract()> _
    Function TunerScan(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Start As Boolean) As NowPlayingMediaItem
    <OperationContract()> _
    Function TunerDirect(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Station As String) As NowPlayingMediaItem
    <OperationContract()> _
    Function TunerBand2(ByVal ZoneID As Integer, ByVal Band As Integer) As NowPlayingMediaItem2
    <OperationContract()> _
    Function TunerStep2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As NowPlayingMediaItem2
    <OperationContract()> _
    Function TunerSeek2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As NowPlayingMediaItem2
    <OperationContract()> _
    Function TunerScan2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Start As Boolean) As NowPlayingMediaItem2
    <OperationContract()> _
    Function TunerDirect2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Station As String) As NowPlayingMediaItem2
    <OperationContract()> _
    Function GetNowPlayingImageList(ByVal ZoneID As Integer, ByVal MinWidth As Integer, ByVal MinHeight As Integer, ByVal PictFormat As Integer) As String()
    <OperationContract()> _
    Function GetArtwork(ByVal ID As String, ByVal MediaType As Integer, ByVal MaxImageWidthHeight As Integer) As Artwork 'DEPRECATED, use GetArtwork2
    <OperationContract()> _
    Function GetImageAsBytes(ByVal ID As String) As Byte()
    ''' <summary>
    ''' Every option travels as a separate Integer, including BackgroundColor and ImageTransform, so
    ''' the contract does not check them against ArtworkTransformationEnum or any other range.
    ''' </summary>
    <OperationContract()> _
    Function GetArtwork2(ByVal ID As String, ByVal ImageTransform As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal ReflectionPercent As Integer, ByVal BackgroundColor As Integer, ByVal MinWidthBeforeScaling As Integer, ByVal MinHeightBeforeScaling As Integer) As Artwork
    <OperationContract()> _
    Function GetIPMulticastGroupInfo() As IPMulticastGroupInfo
    <OperationContract()> _
    Function GetBrowserOptionsForZone(ByVal ZoneID As Integer) As System.Collections.Generic.List(Of BrowserInfo)
End Interface

''' <summary>
''' Sequential codes, not bits. The nine anchor modes from TopLeft = 4 to BottomRight = 12 run row
''' by row through a 3 by 3 grid, so row = (value - 4) \ 3 and column = (value - 4) Mod 3;
''' CenterRight = 9 gives row 1, column 2.
''' </summary>
Public Enum ImageModeEnum
    Raw = 0
    AspectFill = 1
    AspectFit = 2
    ScaleToFit = 3
    TopLeft = 4
    TopCenter = 5
    TopRight = 6
    CenterLeft = 7
    Center = 8
    CenterRight = 9
    BottomLeft = 10
    BottomCenter = 11
    BottomRight = 12
    MinAspectFit = 13
End Enum

''' <summary>
''' PNG is 0, so a default or uninitialised value of this type means PNG.
''' </summary>
Public Enum ImageTypeEnum
    PNG = 0
    JPEG = 1
End Enum

''' <summary>
''' Low bits 1 to 16 describe what kind of item this is, 256 is a display hint, and bits from 4096
''' upward say which actions are permitted; values are combined with Or, so a selectable,
''' refreshable collection is 8 Or 8192 Or 16384 = 24584.
''' </summary>
Public Enum MediaItem2FlagsEnum
    MediaItemTrack = 1
    MediaItemStream = 2
    MediaItemStation = 4
    MediaCollection = 8
    GroupedCollection = 16
    SelectItemsByImageRecommended = 256
    AllowAddToQueue = 4096
    AllowSelect = 8192
    AllowRefresh = 16384
    AllowDelete = 32768
    AllowEject = 65536
    AllowSortAndIndex = 131072
End Enum

''' <summary>
''' Each named type except Unknown is its own bit, so several types can share one Integer (AM Or FM
''' = 3). Unknown is 0 and therefore cannot be detected with And; compare the whole value with 0
''' instead.
''' </summary>
Public Enum MediaItemTypeEnum
    Unknown = 0
    AM = 1
    FM = 2
    WX = 4
    XM = 8
    Sirius = 16
    DAB = 32
    iNetRadio = 256
    WindowsMedia = 4096
    iPod = 8192
    iTunes = 16384
    Other = 32768
    globalPlaylists = 65536
End Enum

''' <summary>
''' Plain sequential view codes from 0 to 24, with CustomView set apart at 1000; they are compared
''' for equality, never combined.
''' </summary>
Public Enum MediaViewTypeEnum
    RootLevel = 0
    SourceLevel = 1
    ServiceLevel = 2
    ViewByAlbum = 3
    ViewByArtist = 4
    ViewByGenre = 5
    ViewByPlaylist = 6
    ViewBySong = 7
    ViewAlbumsByArtist = 8
    ViewAlbumsByGenre = 9
    ViewMediaItems = 10
    ViewMediaItem = 11
    ViewPlaylistMediaItems = 12
    ViewPlaylistMediaItem = 13
    ViewByGlobalPlaylist = 14
    ViewGlobalPlaylistMediaItems = 15
    ViewGlobalPlaylistMediaItem = 16
    ViewAllCategories = 17
    ViewSelectCategories = 18
    ViewByCategory = 19
    ViewByFavorites = 20
    ViewAllStations = 21
    ViewCategoryStations = 22
    ViewFavoriteStations = 23
    ViewStationItem = 24
    CustomView = 1000
End Enum

''' <summary>
''' Zero turns both features off; only 1 and 2 have names here.
''' </summary>
Public Enum MuteOrPageEnum
    MuteOrPageDisable = 0
    MuteEnabled = 1
    PageEnabled = 2
End Enum

''' <summary>
''' MediaPlayerControls is a preset built from the flags above: bits 1 to 64 (sum 127) plus
''' CanDisplayQueue 262144 and CanSaveAsPlaylist 2097152 give 2359423. iNetRadioPlayerControls = 3
''' is CanPlay Or CanStop. Changing any of those flag values requires recomputing both presets.
''' </summary>
Public Enum NowPlayingControlsEnum
    CanPlay = 1
    CanStop = 2
    CanPause = 4
    CanEnableShuffleMode = 8
    CanEnableRepeatMode = 16
    CanMoveToNextTrack = 32
    CanMoveToPrevTrack = 64
    CanDisplayProgressInfo = 128
    CanPositionWithinTrack = 256
    CanDisplayFavorite = 512
    CanDisplayQueue = 262144
    CanDisplayThumbsUpDown = 524288
    CanRateSong = 1048576
    CanSaveAsPlaylist = 2097152
    IsEnabledNextTrack = 16777216
    IsEnabledPrevTrack = 33554432
    IsEnabledDisplayQueue = 67108864
    AreArtistImagesAvailable = 134217728
    IsArtistBioAvailable = 268435456
    MediaPlayerControls = 2359423
    iNetRadioPlayerControls = 3
End Enum

''' <summary>
''' Shares values 0 to 2 with PlayingStatusEnum but has no WaitForRetry; converting a
''' PlayingStatusEnum of 3 into this type with CType gives an unnamed value instead of an error.
''' </summary>
Public Enum NowPlayingStatusEnum
    Stopped = 0
    Paused = 1
    Playing = 2
End Enum

Public Enum PlayingStatusEnum
    Stopped = 0
    Paused = 1
    Playing = 2
    WaitForRetry = 3
End Enum

''' <summary>
''' Plain codes: RepeatOff is 0 and the default, and the three modes are alternatives rather than
''' combinable bits.
''' </summary>
Public Enum RepeatModeEnum
    RepeatOff = 0
    RepeatOn = 1
    RepeatOnceOnly = 2
End Enum

''' <summary>
''' No member is 0, so an uninitialised variable of this type holds a value that matches neither
''' name.
''' </summary>
Public Enum SearchTypeEnum
    ByDisc = 1
    ByRadio = 2
End Enum

''' <summary>
''' Each category is its own bit, so a source can report more than one with Or, for example 1 Or 8 =
''' 9.
''' </summary>
Public Enum SourceCategoryTypeEnum
    MediaPlayerType = 1
    TunerType = 2
    ExternalDeviceType = 4
    BrowserControlledDeviceType = 8
End Enum

''' <summary>
''' Bits 1 to 256 match NowPlayingControlsEnum, but 512 means CanRateSong here and
''' CanDisplayFavorite there, so values cannot be passed between the two types unchanged.
''' </summary>
Public Enum TransportControlsEnum
    CanPlay = 1
    CanStop = 2
    CanPause = 4
    CanEnableShuffleMode = 8
    CanEnableRepeatMode = 16
    CanMoveToNextTrack = 32
    CanMoveToPreviousTrack = 64
    CanDisplayProgressInfo = 128
    CanPositionWithinTrack = 256
    CanRateSong = 512
    CanTuneDirect = 4096
    CanTuneUp = 8192
    CanTuneDown = 16384
    CanSeekUp = 32768
    CanSeekDown = 65536
    CanScan = 131072
End Enum

''' <summary>
''' No member is 0, so a default value of this type is neither Absolute nor Relative.
''' </summary>
Public Enum VolumeControlTypeEnum
    Absolute = 1
    Relative = 2
End Enum

''' <summary>
''' Bit set marking which optional fields of a schedule entry carry values; 0 means none. Volume Or
''' SourceID = 2 Or 8 = 10 means only those two are set.
''' </summary>
Public Enum WakeupScheduleItemFieldsSpeicifiedEnum
    EndTime = 1
    Volume = 2
    Playlist = 4
    SourceID = 8
End Enum

''' <summary>
''' Source types the device drivers' SourceTypeDef does not list; they take the values after it.
''' </summary>
Public Enum AVSourceTypes
    ''' <summary>
    ''' The two values are consecutive, so any further member needs a value not already used here to
    ''' stay distinct.
    ''' </summary>
    Tivo = 100
    AppleTV = 101
End Enum
