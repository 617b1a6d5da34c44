' Declares the serializable records that describe live system state: zone groups, zones, sources,
' schedules, controller and vendor information, application status, media items and media-library
' selections. The types hold values and carry almost no behavior. The exceptions are
' ZoneGroupInfo, which marks a group that has no ID yet with -1, and MediaLibrarySelection, whose
' Clone copies every field into a new instance. Some constructors prefill defaults such as empty
' strings, empty lists and sentinel IDs, while others leave every field at the language default
' for the caller to fill.
Imports System

#Region "Cassette Event"
''' <summary>
''' Chooses how a selection enters the play queue: replace the queue and play, append only, or
''' append and start playing.
''' </summary>
Public Enum AddToQueueEnum
    ReplaceAndPlayNow
    AddToQueue
    AddAndPlayNow
End Enum
#End Region
#Region "Zone Groups"

''' <summary>
''' Describes one zone's membership in a group: its volume offset and whether it is the group's
''' master.
''' </summary>
<Serializable()> Public Class ZoneGroupItem
    Public zoneID As Integer
    Public VolumeOffset As Integer
    Public Master As Boolean

    Sub New()

    End Sub
End Class

<Serializable()> Public Class ZoneGroupInfo
    Public ID As Integer
    Private _Name As String
    Public Power As Boolean
    Public Mute As Boolean
    Public Volume As Integer
    Public MaxVolume As Integer
    Public SourceID As Integer
    ''' <summary>
    ''' The constructor creates Zones as an empty list, so items can be added without a null check.
    ''' </summary>
    Public Zones As ArrayList

    ''' <summary>
    ''' Reports whether the group has no ID yet. The constructor sets ID to -1, so a freshly built
    ''' group returns True, while a group with ID = 3 returns False.
    ''' </summary>
    Public Function IsNewZoneGroup() As Boolean
        If ID = -1 Then
            Return True
        End If
        Return False
    End Function

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Sub New()
        Zones = New ArrayList
        ID = -1
    End Sub
End Class

#End Region
#Region "Zone and Source Information"

<Serializable()> Public Class ZoneInfo
    Public ID As Integer
    Public Hidden As Boolean
    Public Name As String
    Public SourceID As Integer
    Public Power As Boolean
    Public Volume As Integer
    Public Mute As Boolean
    Public Balance As Integer
    Public Bass As Integer
    Public Treble As Integer
    Public Loudness As Boolean
    Public DND As Boolean
    Public Lock As Boolean
    Public Wakeup As ArrayList
    Public SleepDelay As Integer
    Public LastZoneChangeID As Integer
    Public ZoneGroupID As Integer
    Public MaxVolume As Integer
    Public Master As Boolean
    Public PartyMode As Boolean
    Public Group As Integer
    Public SysCapabilities As Integer
    ''' <summary>
    ''' VolumeControlType is this class's only field with a default, 1. Wakeup gets no list and
    ''' stays Nothing until one is assigned.
    ''' </summary>
    Public VolumeControlType As Integer = 1

    Sub New()

    End Sub
End Class

<Serializable()> Public Class SourceInfo
    Public ID As Integer
    Public Name As String
    Public SourceType As SourceTypeEnum
    Public isInternetRadioMode As Boolean
    Public Repeat As Boolean
    Public Shuffle As Boolean
    Public SourceLockedByZone As Integer
    Public LastSourceChangeID As Integer
    Public SourceInputGain As Integer
    Public iPodDocked As Boolean
    Public TunerTypesConfigured As Integer
    Public TunerTypeSelected As MediaItemTypeEnum

    Sub New()

    End Sub
End Class

''' <summary>
''' A time-of-day trigger on selected weekdays. DaysOfWeek is a flag set, so Monday, Wednesday and
''' Friday together are 2 + 8 + 32 = 42.
''' </summary>
<Serializable()> Public Class Schedule
    Public Enabled As Boolean
    Public Hour As Integer
    Public Minute As Integer
    Public DaysOfWeek As DaysOfWeekEnum

    Sub New()

    End Sub
End Class

#End Region
#Region "System Information"

''' <summary>
''' Has no constructor; every field starts at the language default and is filled in by whoever
''' builds the record.
''' </summary>
<Serializable()> Public Class SystemInfo
    ''' <summary>
    ''' The type or model of Russound controller we're targeting
    ''' </summary>
    Public SystemType As ControllerTypeEnum
    Public SystemCapabilities As SystemCapabilitiesEnum

    ''' <summary>
    ''' Define number of system units linked together in a daisychain serial configuration.
    ''' Also specifies total number of zones and sources active on this machine
    ''' Variables and databases are indexed from 0 to X where X is the max number of zones or sources
    ''' </summary>
    Public NumberSystemUnits As Integer
    Public NumberSources As Integer
    Public NumberZones As Integer

    ''' <summary>
    ''' Standard version string for the Remote app
    ''' </summary>
    Public Version As String

    ''' <summary>
    ''' Last mod indicator
    ''' </summary>
    Public LastSourceChangeID As Integer
    Public LastZoneChangeID As Integer

    ''' <summary>
    ''' 2645 Web Theming vendor customization definitions. These are just string variables and may be 
    ''' given any value.
    ''' </summary>
    Public VendorName As String
    Public VendorProductName As String
    Public VendorWebSiteURL As String

    ''' <summary>
    ''' ID's of image files located in the viewer share's images0[#] folder.
    ''' This allows on-site customization of all available screen sizes will be 
    ''' loaded with the specified ID.
    ''' </summary>
    Public VendorIPhoneStartupImageID As String
    Public VendorIPhoneBackgroundImageID As String
    Public VendorIPhoneDefaultRoomImageID As String
    Public VendorBrowserWatermarkImageID As String
    Public VendorBrowserBackgroundImageID As String

End Class
#End Region
#Region "AppStatus"

''' <summary>
''' Carries initialization state: InitPhase and InitProgress describe the current step, next to the
''' license state.
''' </summary>
<Serializable()> Public Class AppStatus
    Public Initialized As Boolean
    Public Ready As Boolean
    Public InitPhase As String
    Public InitProgress As Integer
    Public LicenseExpired As Boolean
    Public LicenseType As LicenseTypeEnum

End Class

#End Region
#Region "Media Items"

<Serializable()> Public Class MediaItem
    Public Type As MediaItemTypeEnum
    Public SongOrTitle As String
    Public Track As String
    Public Album As String
    Public AlbumCoverArtID As String
    Public Artist As String
    Public Progress As Integer
    Public Duration As Integer
    Public Composer As String
    Public Conductor As String
    Public GenreOrCategory As String
    Public LocationOrUrl As String
    Public YearReleased As String
    Public Comment As String
    Public Features As MediaItemFeaturesEnum
    Public IsFavorite As Boolean
    Public IsRecording As Boolean
    Public IsHidden As Boolean
    Public StationID As String
    Public StationSetting As String
    Public StationDescription As String
    Public ServiceType As String
    Public Controls As Integer
    Public NowPlayingImagesAvailable As Boolean

    ''' <summary>
    ''' Sets most text fields to empty strings, Type to Unknown and Features to 0, which means no
    ''' MediaItemFeaturesEnum flag is set. An item whose favorite and record options are both
    ''' selectable would hold 1 + 2 = 3.
    ''' </summary>
    Sub New()
        Type = MediaItemTypeEnum.Unknown
        SongOrTitle = ""
        Track = ""
        Album = ""
        AlbumCoverArtID = ""
        Artist = ""
        Progress = 0
        Duration = 0
        Composer = ""
        Conductor = ""
        GenreOrCategory = ""
        LocationOrUrl = ""
        YearReleased = ""
        Comment = ""
        Features = 0
        IsFavorite = False
        IsRecording = False
        IsHidden = False
        StationSetting = ""
        StationDescription = ""
        ServiceType = ""
    End Sub
End Class

<Serializable()> Public Class PresetMediaItem
    Inherits MediaItem
    Public Name As String
    Public BankID As Integer
    Public PresetID As Integer

    ''' <summary>
    ''' The implicit call to MediaItem's constructor applies the base defaults first; Name, BankID
    ''' and PresetID stay Nothing and 0.
    ''' </summary>
    Sub New()

    End Sub
End Class

<Serializable()> Public Class AlbumItem
    Public Name As String
    Public AlbumCoverArtID As String
    Public AlbumKey As String
    Public Tracks As Integer
    Public Duration As Integer
    Public Released As String
    Public Artists As ArrayList
    Public Genres As ArrayList

    ''' <summary>
    ''' Creates Artists and Genres as empty lists so names can be added directly.
    ''' </summary>
    Sub New()
        Artists = New ArrayList
        Genres = New ArrayList
    End Sub
End Class

#End Region
#Region "Media Library"

<Serializable()> Public Class MediaLibraryContainer
    Public Name As String

    ''' <summary>
    ''' This is the only constructor, so a container cannot be built without a name.
    ''' </summary>
    Sub New(ByVal ContainerName As String)
        Name = ContainerName
    End Sub
End Class

<Serializable()> Public Class AlbumArtCollection
    Public Rows As Integer
    Public Columns As Integer
    Public ImageWidth As Integer
    Public ImageHeight As Integer
    Public AlbumCoverArtCount As Integer
    ''' <summary>
    ''' Declared without a size, AlbumCoverID stays Nothing until an array is assigned.
    ''' </summary>
    Public AlbumCoverID() As String

    Sub New()

    End Sub
End Class

<Serializable()> Public Class MediaLibraryType
    Public ID As String
    Public Name As String
    Public Type As MediaItemTypeEnum

    Sub New()

    End Sub
End Class

<Serializable()> Public Class MediaLibrarySelection
    Implements ICloneable

    Public MediaLibraryID As String
    Public MediaType As MediaItemTypeEnum
    Public SelectionType As MediaLibrarySelectionEnum
    Public Album As String
    Public Artist As String
    Public Genre As String
    Public Playlist As String
    Public Filter As String
    Public ItemIndex As Integer
    Public ItemID As String
    Public StationID As String

    ''' <summary>
    ''' MediaType defaults to Unknown; the second constructor takes it from its argument instead.
    ''' </summary>
    Sub New()
        MediaType = MediaItemTypeEnum.Unknown
    End Sub

    Sub New(ByVal mType As MediaItemTypeEnum)
        MediaType = mType
    End Sub

    ''' <summary>
    ''' Builds a field-by-field copy. Every field is a string, an enum or an integer, so the copy
    ''' shares no mutable state with the original. A field added to the class must also be copied
    ''' here, or the clone keeps that field's default.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim NewSelection As New MediaLibrarySelection
        With NewSelection
            .MediaLibraryID = MediaLibraryID
            .MediaType = MediaType
            .SelectionType = SelectionType
            .Album = Album
            .Artist = Artist
            .Genre = Genre
            .Playlist = Playlist
            .Filter = Filter
            .ItemIndex = ItemIndex
            .ItemID = ItemID
            .StationID = StationID
        End With
        Return NewSelection
    End Function
End Class

<Serializable()> Public Class RadioLibraryItem
    Public ID As String
    Public Description As String
    Public Category As String
    Public Value As String
    Public Type As MediaItemTypeEnum
    Public CreatedOn As Date
    Public Favorite As Boolean
    Public Hidden As Boolean
    Public Locked As Boolean
    Public Deleted As Boolean

    ''' <summary>
    ''' No defaults are set, so CreatedOn starts as the zero date and all four flags start False.
    ''' </summary>
    Sub New()

    End Sub
End Class

#End Region
