' Defines serializable configuration records for the supported music services. MSConfig holds the
' fields shared by every service. Each derived class adds its own options, and its constructor
' sets the base fields to that service's fixed Type, Name and ID string plus its defaults for
' Enabled, ImplementsQueue, EnableScrobbling and PlayerSettings. The base constructor is empty, so
' any base field that a derived constructor skips keeps the language default: False, 0, Nothing or
' the first enum member. The classes carry data only; no method here reads or validates them.
Imports System
Imports System.Xml.Serialization

Namespace MusicServices
    ''' <summary>
    ''' MSConfig objects define the configuration for each music service
    ''' List each supported music service and every possible service setting here
    ''' Derived classes allow run-time configuration changes for individual services
    ''' </summary>

#Region "Music Svcs List"
    ''' <summary>
    ''' Base record for one service; Type and ID identify it, and the boolean switches have
    ''' different defaults per service. Among the derived classes, only LastFmConfig sets
    ''' ImplementsQueue to True, and only the Windows Media, iTunes, iPod and MP3tunes configs set
    ''' EnableScrobbling to True.
    ''' </summary>
    <Serializable()> _
    Public Class MSConfig
        Public Type As MusicServiceTypeEnum
        Public Name As String
        Public ID As String
        Public Enabled As Boolean
        Public PlayerSettings As PlayerSettingsEnum
        Public ImplementsQueue As Boolean
        Public EnableScrobbling As Boolean

        Sub New()
        End Sub
    End Class

#End Region
#Region "SHOUTcast"

    <Serializable()> _
    Public Class SHOUTcastConfig
        Inherits MSConfig
        ''' <summary>
        ''' The constructor does not set SortBy or MinListenerCount, so they start at the first enum
        ''' member and 0.
        ''' </summary>
        Public SortBy As SHOUTcastSortByEnum
        Public MinListenerCount As Integer
        Public MinBitRate As Integer
        Public MaxBitRate As Integer

        Sub New()
            Type = MusicServiceTypeEnum.SHOUTcast
            Name = "SHOUTcast"
            ID = "25A07FB9-EC6D-41b5-8A52-A62976864F4F"
            Enabled = True
            ImplementsQueue = False
            ' The default bit-rate window is 32 to 10000.
            MinBitRate = 32
            MaxBitRate = 10000
            PlayerSettings = PlayerSettingsEnum.PresetBasedSettings
        End Sub

    End Class
#End Region
#Region "Internet Radio Custom"

    <Serializable()> Public Class iNetCustomConfig
        Inherits MSConfig
        Sub New()
            Type = MusicServiceTypeEnum.iNetCustom
            Name = "My Internet Stations"
            ID = "7CDBFFFA-86F3-46f8-8168-CDF4AF49D9A8"
            ' This service starts disabled and adds no fields of its own, so it differs from
            ' MSConfig only in these constructor defaults.
            Enabled = False
            ImplementsQueue = False
            PlayerSettings = PlayerSettingsEnum.PresetBasedSettings
        End Sub
    End Class

#End Region
#Region "Windows Media"
    <Serializable()> Public Class WindowsMediaConfig
        Inherits MSConfig

        Public ExcludePlaylists As ArrayList
        Public Playlists As ArrayList
        Public AggregateWithiTunes As Boolean

        Sub New()
            Type = MusicServiceTypeEnum.WindowsMedia
            Name = "Windows Music"
            ID = "AB419A2F-F43F-4f25-93DD-0D2C38467C82"

            Enabled = True
            EnableScrobbling = True
            ImplementsQueue = False

            ' ExcludePlaylists starts as a list holding the single name "All Music". Playlists
            ' gets no list here and stays Nothing until assigned.
            ExcludePlaylists = New ArrayList
            ExcludePlaylists.Add("All Music")
            AggregateWithiTunes = False
            PlayerSettings = PlayerSettingsEnum.DiscBasedSettings
        End Sub
    End Class

#End Region
#Region "Apple iTunes®"

    <Serializable()> Public Class iTunesConfig
        Inherits MSConfig

        Public SyncFolder As String
        Public AggregateLibraries As Boolean

        Sub New()
            Type = MusicServiceTypeEnum.iTunes
            Name = "iTunes Music"
            ID = "0EB331D6-59C7-45bf-A03C-24AAC5CBD354"

            Enabled = False
            EnableScrobbling = True
            ImplementsQueue = False

            ' SyncFolder is explicitly Nothing and the service starts disabled, while
            ' AggregateLibraries starts True.
            SyncFolder = Nothing
            AggregateLibraries = True
            PlayerSettings = PlayerSettingsEnum.DiscBasedSettings
        End Sub
    End Class
#End Region
#Region "Apple iPod®"

    <Serializable()> Public Class iPodConfig
        Inherits MSConfig
        Sub New()
            Type = MusicServiceTypeEnum.iPod
            Name = "iPod Music"
            ID = "15BB89FE-B21E-4e45-8D5A-D6854CF55B9D"
            Enabled = True
            EnableScrobbling = True
            ImplementsQueue = False
            PlayerSettings = PlayerSettingsEnum.DiscBasedSettings
        End Sub

    End Class
#End Region
#Region "RadioTime"

    <Serializable()> Public Class RadioTimeConfig
        Inherits MSConfig

        Public LocationInfo As RadioTimeLocationInfoEnum
        Public City As String
        Public Country As String
        Public ZipCode As String
        Public Latitude, Longitude As String
        Public Username As String
        Public Password As String

        Sub New()
            Type = MusicServiceTypeEnum.RadioTime
            Name = "RadioTime"
            ID = "CCE4BD49-37BF-4d3d-9A96-CB78623EAC7C"

            Enabled = True
            ImplementsQueue = False
            ' Location defaults to auto-detection. City, Country, ZipCode, the coordinates and the
            ' credentials stay Nothing until set, and latitude and longitude are held as strings.
            LocationInfo = RadioTimeLocationInfoEnum.AutoDetect
            PlayerSettings = PlayerSettingsEnum.PresetBasedSettings
        End Sub

    End Class
#End Region
#Region "last.fm"

    <Serializable()> Public Class LastFmConfig
        Inherits MSConfig

        ''' <summary>
        ''' EnableScrobblingService is this class's own switch; the constructor leaves the inherited
        ''' EnableScrobbling at False.
        ''' </summary>
        Public EnableScrobblingService As Boolean
        Public EnableRadio As Boolean
        Public Username As String
        Public Password As String
        Public MaxRecentStations As Integer
        Public MaxSearchResults As Integer
        Public AssignToSource As Boolean
        Public AssignedSourceID As Integer
        ''' <summary>
        ''' The 'Key' value is also known as the public portion of the Client API ID agreement between this 
        ''' app and Last.FM
        ''' </summary>
        Public APIKey As String

        ''' <summary>
        ''' The 'secret' value is also known as the private portion of the Client API ID agreement between this 
        ''' app and Last.FM and must be protected!
        ''' </summary>
        Public APISecret As String

        ''' <summary>
        ''' Starts disabled; APIKey, APISecret, Username and Password get no value here and stay
        ''' Nothing.
        ''' </summary>
        Sub New()
            Type = MusicServiceTypeEnum.LastFm
            Name = "last.fm"
            ID = "237C781F-130A-4841-9B00-34047C1275A8"

            Enabled = False
            EnableScrobblingService = True
            EnableRadio = True
            ' With AssignToSource True, AssignedSourceID starts at source 0.
            AssignToSource = True
            AssignedSourceID = 0

            ImplementsQueue = True
            MaxRecentStations = 10
            MaxSearchResults = 20
            ' Adds the listed PlayerSettingsEnum values into one combined capability value;
            ' MP3TunesConfig below builds its value the same way.
            PlayerSettings = PlayerSettingsEnum.PresetBasedSettings + _
                             PlayerSettingsEnum.DisplayTitle + _
                             PlayerSettingsEnum.DisplayArtist + _
                             PlayerSettingsEnum.SupportsDisplayProgressInfo + _
                             PlayerSettingsEnum.SupportsRepeatMode + _
                             PlayerSettingsEnum.SupportsShuffleMode + _
                             PlayerSettingsEnum.SupportsFavorites + _
                             PlayerSettingsEnum.SupportsThumbsUpDown
        End Sub
    End Class

#End Region
#Region "MP3tunes™"

    <Serializable()> Public Class MP3TunesConfig
        Inherits MSConfig

        Public MaxItemsPerQuery As Integer
        Public Username As String
        Public Password As String

        Sub New()
            Type = MusicServiceTypeEnum.MP3tunes
            Name = "MP3tunes"
            ID = "12F36912-15A6-4b26-8591-22CD3D173AB3"

            Enabled = False
            EnableScrobbling = True
            ImplementsQueue = False
            ' MaxItemsPerQuery defaults to 50. This is the only service here whose capabilities
            ' include SupportsPositioningWithinTrack.
            MaxItemsPerQuery = 50
            PlayerSettings = PlayerSettingsEnum.PresetBasedSettings + _
                             PlayerSettingsEnum.DisplayTitle + _
                             PlayerSettingsEnum.DisplayArtist + _
                             PlayerSettingsEnum.SupportsDisplayProgressInfo + _
                             PlayerSettingsEnum.SupportsPositioningWithinTrack + _
                             PlayerSettingsEnum.SupportsThumbsUpDown
        End Sub
    End Class
#End Region

End Namespace
