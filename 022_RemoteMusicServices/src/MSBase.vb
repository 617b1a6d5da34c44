''' <summary>
''' Serves as the abstract base for pluggable music-service providers, and also hosts shared helpers
''' and a shared cache. The first instance constructed subscribes once to the device library-change
''' and player-error events and re-raises them as shared events. It also reads an optional timeout
''' setting. Each instance holds an MSConfig that is saved to and loaded from child XML elements,
''' and most virtual members return neutral defaults for subclasses to replace. The shared
''' Get…Content functions build a "display" XML string of "line" children, and the nested
''' MediaItemCache keeps media items by ID with a per-entry lifetime.
''' </summary>
Public MustInherit Class MSBase
    Private _Config As MSConfig
    Private _Type As MusicServiceTypeEnum

    Public MustOverride Property Enable() As Boolean
    Public MustOverride Sub Init()
    Public MustOverride Sub Close()

    Public MustOverride Sub Refresh(ByVal LibID As String)

    Public MustOverride Function GetBrowseContent(ByVal MediaItem As Global.Devices.WMPInterface.MediaItemBase) As String
    Public MustOverride Function GetNowPlayingContent(ByVal MediaItem As Global.Devices.WMPInterface.MediaItemBase) As String

    ''' <summary>
    ''' Shared across every subclass and instance, so event hook-up and timeout parsing happen in
    ''' the first constructor call only.
    ''' </summary>
    Private Shared _Initialized As Boolean = False

    ''' <summary>
    ''' Held in milliseconds: the default 10000 is 10 seconds, and the constructor converts the
    ''' seconds-based setting by multiplying by 1000.
    ''' </summary>
    Friend Shared _MusicServicesTimeout As Integer = 10000

    ''' <summary>
    ''' Raised by the Config setter on every assignment, even when the same object is assigned
    ''' again.
    ''' </summary>
    Public Event ConfigChangedEvent(ByVal Sender As MSBase, ByVal e As EventArgs)
    ''' <summary>
    ''' Shared, so a listener subscribes once and hears changes from every service instead of
    ''' hooking each instance.
    ''' </summary>
    Public Shared Event MediaLibraryChangeEvent(ByVal Sender As MSBase, ByVal e As MediaLibraryChangeEventArgs)
    Public Shared Event MediaPlayerErrorEvent(ByVal e As Global.Devices.MediaPlayer.MediaPlayerErrorEventArgs)

    Public Sub New()
        If Not _Initialized Then
            _Initialized = True

            ' AddressOf binds these handlers to the first instance built, so Sender in
            ' MediaLibraryChangeEvent is always that instance, whichever service type it is.
            AddHandler Global.Devices.WMPInterface.MediaLibrary.NotifyMediaLibraryChanged, AddressOf NotifyLibraryChanged
            AddHandler Global.Devices.MediaPlayer.Player.MediaPlayerError, AddressOf NotifyMediaPlayerErrorHandler

            ' If the setting cannot be parsed, or the scaled value overflows Integer, the
            ' exception is swallowed and the timeout keeps its previous value (10000 unless
            ' changed).
            Try
                If System.Configuration.ConfigurationManager.AppSettings("MusicServicesTimeoutInSecs") IsNot Nothing Then
                    ' InvariantCulture makes "2.5" read as 2.5 seconds in any locale, giving 2500
                    ' ms. CInt rounds half to even, so "0.0025" gives 2.5 and then 2.
                    _MusicServicesTimeout = CInt(Double.Parse(System.Configuration.ConfigurationManager.AppSettings("MusicServicesTimeoutInSecs"), System.Globalization.CultureInfo.InvariantCulture) * 1000)
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Property Config() As MSConfig
        Get
            Return _Config
        End Get
        Set(ByVal value As MSConfig)
            _Config = value
            RaiseEvent ConfigChangedEvent(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property Type() As MusicServiceTypeEnum
        Get
            Return _Type
        End Get
        Set(ByVal value As MusicServiceTypeEnum)
            _Type = value
        End Set
    End Property

    ''' <summary>
    ''' Runs only on the first-constructed instance and wraps the library definition and reason into
    ''' event args for the shared event.
    ''' </summary>
    Public Sub NotifyLibraryChanged(ByVal mlDef As Global.Devices.WMPInterface.MediaLibraryDefinition, ByVal Reason As Global.Devices.WMPInterface.MediaLibraryChangeReasonEnum)
        Dim ea As New MediaLibraryChangeEventArgs
        ea.MediaLib = mlDef
        ea.Reason = Reason
        RaiseEvent MediaLibraryChangeEvent(Me, ea)
    End Sub
    ''' <summary>
    ''' Config must already be set, or the With block throws NullReferenceException. The element
    ''' names written here must match the cases in LoadConfigFromXML for a save/load round trip.
    ''' Overrides can call this and then append their own elements.
    ''' </summary>
    Public Overridable Sub SaveConfigAsXml(ByVal ConfigElem As XElement)
        With Config
            ConfigElem.Add(New XElement("ID", .ID))
            ConfigElem.Add(New XElement("Enabled", .Enabled))
            ConfigElem.Add(New XElement("Name", .Name))

            ConfigElem.Add(New XElement("EnableScrobbling", .EnableScrobbling))
        End With
    End Sub

    Public Overridable Sub LoadConfigFromXML(ByVal ConfigXml As XElement)

        ' Load common Configuration attributes
        With Config
            ' Looks only at direct child elements. Unknown names are ignored, a missing element
            ' leaves the current value unchanged, and a repeated element means the last one wins.
            For Each Elem As XElement In ConfigXml.Nodes.OfType(Of XElement)()
                ' The string cases convert to XName, so an element in any XML namespace will not
                ' match and is skipped.
                Select Case Elem.Name
                    Case "Enabled"
                        ' Boolean values saved by SaveConfigAsXml are written as "true"/"false",
                        ' which CBool accepts. Other text throws InvalidCastException, and this
                        ' method does not catch it.
                        .Enabled = CBool(Elem.Value)
                    Case "ID"
                        .ID = Elem.Value
                    Case "Name"
                        .Name = Elem.Value

                    Case "EnableScrobbling"
                        .EnableScrobbling = CBool(Elem.Value)

                End Select
            Next
        End With
    End Sub

    ''' <summary>
    ''' Bound to the first instance only. It forwards the player's error args unchanged through the
    ''' shared event.
    ''' </summary>
    Public Sub NotifyMediaPlayerErrorHandler(ByVal sender As Object, ByVal e As Global.Devices.MediaPlayer.MediaPlayerErrorEventArgs)
        RaiseEvent MediaPlayerErrorEvent(e)
    End Sub

    ''' <summary>
    ''' The base answers False. Overrides return True for services that handle scrobbling
    ''' themselves.
    ''' </summary>
    Public Overridable Function IsMusicServiceNativelyScrobbled() As Boolean
        Return False
    End Function
    Public Overridable Sub EjectDevice(ByVal LibID As String)
        'do nothing
    End Sub

    Public Overridable Function GetMediaItem(ID As String, ByVal ForceRefresh As Boolean) As Global.Devices.WMPInterface.MusicServiceStreamItem
        ' Nothing to do here - implemented in specialized services
        Return Nothing
    End Function

    Public Overridable Function PrepareMediaItemForPlaying(ByVal mediaItem As Global.Devices.WMPInterface.MediaItemBase) As Global.Devices.WMPInterface.MediaItemBase
        ' Do nothing - used in classes that inherit from this one
        Return mediaItem
    End Function

    ' ONLY internet radio stations are rated (can only be stations in our world everything is implemented as a playlist!)
    Public Overridable Property RateTrackOrStreamOrStation(ByVal ID As String) As Integer
        Get
            ' The base has no ratings: reads return 0 and assignments are discarded.
            Return 0
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Overridable Function IsMusicServiceAvailableForSourceID(SourceID As Integer) As Boolean
        Return True
    End Function

    Public Overridable Function VerifyMusicServiceCredentials(ByVal UserName As String, ByVal Password As String, ByVal P1 As String, ByVal P2 As String) As Boolean
        Return False

    End Function

    ''' <summary>
    ''' The existing comment gives the code meanings. The base always answers 0.
    ''' </summary>
    Public Overridable Function GetMusicServiceSubscriptionLevel(UserName As String, Password As String) As Integer
        'return 0 = error, 1= free, 2, paid
        Return 0
    End Function

    ''' <summary>
    ''' The base returns Nothing for collection, search and play requests, so callers must handle
    ''' Nothing when a service does not override them.
    ''' </summary>
    Public Overridable Function GetMediaCollection(ID As String, StartIndex As Integer, MaxItems As Integer, Filter As String) As Global.Devices.WMPInterface.MusicServiceCollectionItem
        Return Nothing
    End Function

    Public Overridable Function SearchMediaCollection(ID As String, StartIndex As Integer, MaxItems As Integer, SearchText As String) As Global.Devices.WMPInterface.MusicServiceCollectionItem
        Return Nothing
    End Function

    Public Overridable Function PlayMediaCollectionOrItem(ID As String, Filter As String) As List(Of MediaLibrarySelection)
        Return Nothing
    End Function

    Public Overridable Function IsMusicServiceItemID(ID As String) As Boolean
        Return False
    End Function

    Public Overridable Function GetMediaLibraryIDforMediaItem(ID As String) As String
        Return Nothing
    End Function

    Public Overridable Sub ProcessMigratedConfigSettings()
        ' Do nothing ...
    End Sub

    ''' <summary>
    ''' Builds lines in a fixed order: title, artist, station and description, each included only
    ''' when the value is not Nothing, so an empty string still yields a line. A final line is
    ''' always added with genres ("Other" when Nothing) plus bitrate when nonzero. For example,
    ''' Title "A", Artist Nothing, StationName "S", Description Nothing, Genres Nothing and BitRate
    ''' 128 give lines="3": title, station, then genres "Other" with bitrate "128K".
    ''' </summary>
    Public Shared Function GetInternetStreamNowPlayingContent(ByVal StationName As String, ByVal Description As String, ByVal Title As String, ByVal Artist As String, ByVal Genres As String, ByVal BitRate As Integer) As String
        Dim SB As String
        Dim Lines As Integer = 0

        ' Title, Artist, StationName, Description, Genre, Bitrate
        Dim Elem As New XElement("display")
        Dim embedElem As XElement

        If Title IsNot Nothing Then
            embedElem = New XElement("line")
            embedElem.Add(New XElement("title", Title))
            Elem.Add(embedElem)
            Lines += 1
        End If

        If Artist IsNot Nothing Then
            embedElem = New XElement("line")
            embedElem.Add(New XElement("artists", Artist))
            Elem.Add(embedElem)
            Lines += 1
        End If

        If StationName IsNot Nothing Then
            embedElem = New XElement("line")
            embedElem.Add(New XElement("station", StationName))
            Elem.Add(embedElem)
            Lines += 1
        End If
        If Description IsNot Nothing Then
            embedElem = New XElement("line")
            embedElem.Add(New XElement("description", Description))
            Elem.Add(embedElem)
            Lines += 1
        End If
        embedElem = New XElement("line")
        If Genres IsNot Nothing Then
            embedElem.Add(New XElement("genres", Genres))
        Else
            embedElem.Add(New XElement("genres", "Other"))
        End If
        If BitRate <> 0 Then
            embedElem.Add(New XElement("bitrate", CStr(BitRate) & "K"))
        End If

        Elem.Add(embedElem)
        Lines += 1

        ' Equals the number of line children added, because every Elem.Add of a line is paired
        ' with Lines += 1.
        Elem.Add(New XAttribute("lines", Lines))
        SB = Elem.ToString

        Return SB
    End Function

    ''' <summary>
    ''' The station and description lines are optional. The genres/bitrate/listener line and the
    ''' title line are always present, so lines is between 2 and 4. ListenerCount -1 means unknown
    ''' and is omitted, while 0 is still written.
    ''' </summary>
    Public Shared Function GetInternetStreamBrowseContent(ByVal StationName As String, ByVal Description As String, ByVal Genres As String, ByVal BitRate As Integer, ByVal ListenerCount As Integer, ByVal Title As String) As String
        Dim SB As String
        Dim Lines As Integer = 0

        ' StationName, Description, Genre, Bitrate, ListenerCount, Title
        Dim Elem As New XElement("display")
        Dim embedElem As XElement
        If StationName IsNot Nothing Then
            embedElem = New XElement("line")
            embedElem.Add(New XElement("station", StationName))
            Elem.Add(embedElem)
            Lines += 1
        End If
        If Description IsNot Nothing Then
            embedElem = New XElement("line")
            embedElem.Add(New XElement("description", Description))
            Elem.Add(embedElem)
            Lines += 1
        End If
        embedElem = New XElement("line")
        If Genres IsNot Nothing Then
            embedElem.Add(New XElement("genres", Genres))
        Else
            embedElem.Add(New XElement("genres", "Other"))
        End If
        If BitRate <> 0 Then
            embedElem.Add(New XElement("bitrate", CStr(BitRate) & "K"))
        End If
        If ListenerCount <> -1 Then
            embedElem.Add(New XElement("listenercount", ListenerCount))
        End If
        Elem.Add(embedElem)
        Lines += 1

        ' Both Nothing and an empty title get the placeholder, so the last line is never blank.
        If Title Is Nothing OrElse Title.Length = 0 Then
            Title = "Now playing information unavailable"
        End If
        embedElem = New XElement("line")
        embedElem.Add(New XElement("title", Title))
        Elem.Add(embedElem)
        Lines += 1

        Elem.Add(New XAttribute("lines", Lines))
        SB = Elem.ToString

        Return SB
    End Function

    ''' <summary>
    ''' Gives at most two lines: the title, then one shared line holding whichever of artists and
    ''' album are not Nothing. Both missing gives lines="0" and an empty display element.
    ''' </summary>
    Public Shared Function GetTrackBrowseContent(ByVal Title As String, ByVal Artists As String, ByVal Album As String) As String
        Dim SB As String
        Dim embedElem As XElement
        Dim Lines As Integer = 0

        Dim Elem As New XElement("display")
        If Title IsNot Nothing Then
            Elem.Add(New XElement("line", New XElement("title", Title)))
            Lines += 1
        End If
        If Artists IsNot Nothing Or Album IsNot Nothing Then
            embedElem = New XElement("line")
            If Artists IsNot Nothing Then
                embedElem.Add(New XElement("artists", Artists))
            End If
            If Album IsNot Nothing Then
                embedElem.Add(New XElement("album", Album))
            End If
            Elem.Add(embedElem)
            Lines += 1
        End If
        Elem.Add(New XAttribute("lines", Lines))

        SB = Elem.ToString
        Return SB
    End Function

    ''' <summary>
    ''' Title, artists and album each get their own line, while genres and released share a final
    ''' line. Up to four lines are produced, in that order.
    ''' </summary>
    Public Shared Function GetTrackNowPlayingContent(ByVal Title As String, ByVal Artists As String, ByVal Album As String, ByVal Genres As String, ByVal Released As String) As String
        Dim SB As String
        Dim embedElem As XElement
        Dim Lines As Integer = 0

        Dim Elem As New XElement("display")
        If Title IsNot Nothing Then
            Elem.Add(New XElement("line", New XElement("title", Title)))
            Lines += 1
        End If
        If Artists IsNot Nothing Then
            Elem.Add(New XElement("line", New XElement("artists", Artists)))
            Lines += 1
        End If
        If Album IsNot Nothing Then
            Elem.Add(New XElement("line", New XElement("album", Album)))
            Lines += 1
        End If
        If Released IsNot Nothing Or Genres IsNot Nothing Then
            embedElem = New XElement("line")
            If Genres IsNot Nothing Then
                embedElem.Add(New XElement("genres", Genres))
            End If
            If Released IsNot Nothing Then
                embedElem.Add(New XElement("released", Released))
            End If
            Elem.Add(embedElem)
            Lines += 1
        End If

        Elem.Add(New XAttribute("lines", Lines))
        SB = Elem.ToString

        Return SB
    End Function

    ''' <summary>
    ''' Gives zero, one or two lines (station then description), depending on which values are not
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetTunerBrowseContent(ByVal StationName As String, ByVal Description As String) As String
        Dim SB As String
        Dim Lines As Integer = 0

        Dim Elem As New XElement("display")
        If StationName IsNot Nothing Then
            Elem.Add(New XElement("line", New XElement("station", StationName)))
            Lines += 1
        End If
        If Description IsNot Nothing Then
            Elem.Add(New XElement("line", New XElement("description", Description)))
            Lines += 1
        End If

        Elem.Add(New XAttribute("lines", Lines))
        SB = Elem.ToString

        Return SB
    End Function

    ''' <summary>
    ''' Unlike the other builders, this one also skips empty strings for description, title, artists
    ''' and genres. The station line is always present, using "--:---" when StationName is Nothing
    ''' (an empty name is kept as is), so lines ranges from 1 to 5.
    ''' </summary>
    Public Shared Function GetTunerNowPlayingContent(ByVal Title As String, ByVal Artists As String, ByVal Genres As String, ByVal StationName As String, ByVal Description As String) As String
        Dim SB As String
        Dim Lines As Integer = 0

        Dim Elem As New XElement("display")
        If Description IsNot Nothing Then
            If Description.Length > 0 Then
                Elem.Add(New XElement("line", New XElement("description", Description)))
                Lines += 1
            End If
        End If
        If StationName Is Nothing Then
            StationName = "--:---"
        End If
        Elem.Add(New XElement("line", New XElement("station", StationName)))
        Lines += 1
        If Title IsNot Nothing Then
            If Title.Length > 0 Then
                Elem.Add(New XElement("line", New XElement("title", Title)))
                Lines += 1
            End If
        End If
        If Artists IsNot Nothing Then
            If Artists.Length > 0 Then
                Elem.Add(New XElement("line", New XElement("artists", Artists)))
                Lines += 1
            End If
        End If
        If Genres IsNot Nothing Then
            If Genres.Length > 0 Then
                Elem.Add(New XElement("line", New XElement("genres", Genres)))
                Lines += 1
            End If
        End If

        Elem.Add(New XAttribute("lines", Lines))
        SB = Elem.ToString

        Return SB
    End Function
    ''' <summary>
    ''' Returns True exactly when String.IsNullOrEmpty would: True for Nothing and for "".
    ''' </summary>
    Friend Shared Function IsNullOrEmpty(ByVal Str As String) As Boolean
        If Not String.IsNullOrEmpty(Str) Then
            If Str.Length > 0 Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the flag from Config, so Config must be set. The ID is ignored in the base.
    ''' </summary>
    Public Overridable Function ImplementsQueue(ID As String) As Boolean
        Return Config.ImplementsQueue
    End Function

    Public Overridable Function IsNextOrPrevTrackEnabled(ID As String, NextTrack As Boolean) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Process-wide cache of media items keyed by ID string. Each entry records when it was added
    ''' and how many seconds it stays valid.
    ''' </summary>
    Public Class MediaItemCache
        ''' <summary>
        ''' Checked before each add. Once there are more than 50 entries, ClearCache drops those
        ''' older than 900 seconds, so the cache can stay above 50 while its entries are fresh.
        ''' </summary>
        Private Const ClearCacheThreshold As Integer = 50
        Private Const TTLinSeconds As Integer = 900
        Private Class CacheItem
            Public mItem As Global.Devices.WMPInterface.MediaItemBase
            Public CreationDate As DateTime
            Public TimeToRefresh As Integer
        End Class
        Private Shared _Cache As New Dictionary(Of String, CacheItem)

        ''' <summary>
        ''' The lifetime defaults to 900 seconds. Adding an existing ID replaces its entry and
        ''' restarts its age.
        ''' </summary>
        Public Shared Sub AddToCache(ByVal ID As String, ByVal mItem As Global.Devices.WMPInterface.MediaItemBase, Optional ByVal RefreshTimeInSecs As Integer = TTLinSeconds)
            If _Cache.Count > ClearCacheThreshold Then
                ClearCache()
            End If
            Dim ci As New CacheItem
            ci.mItem = mItem
            ci.CreationDate = Now
            ci.TimeToRefresh = RefreshTimeInSecs

            SyncLock _Cache
                ' The remove happens first because Dictionary.Add throws ArgumentException for a
                ' duplicate key.
                If _Cache.ContainsKey(ID) Then
                    _Cache.Remove(ID)
                End If
                _Cache.Add(ID, ci)
            End SyncLock
        End Sub
        Friend Function IsNullOrEmpty(ByVal Text As String) As Boolean
            If Text IsNot Nothing AndAlso Text.Length > 0 Then
                Return False
            End If
            Return True
        End Function
        Public Shared Sub RemoveFromCache(ByVal ID As String)
            If _Cache.ContainsKey(ID) Then
                _Cache.Remove(ID)
            End If
        End Sub
        ''' <summary>
        ''' True when the ID is absent or the entry's age has reached its lifetime. With a
        ''' 900-second lifetime, an age of 899 gives False and an age of 900 gives True, yet Lookup
        ''' still returns the item at exactly 900 because it uses &lt;=.
        ''' </summary>
        Public Shared Function IsTimeToRefresh(ByVal ID As String) As Boolean
            If _Cache.ContainsKey(ID) Then
                Dim ci As CacheItem = _Cache(ID)
                Dim d As TimeSpan = Now - ci.CreationDate
                If d.TotalSeconds < ci.TimeToRefresh Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Returns Nothing for an absent or expired ID. Expired entries stay in the dictionary
        ''' until ClearCache removes them.
        ''' </summary>
        Public Shared Function Lookup(ByVal ID As String) As Object
            If _Cache.ContainsKey(ID) Then
                Dim ci As CacheItem = _Cache(ID)
                Dim d As TimeSpan = Now - ci.CreationDate
                If d.TotalSeconds <= ci.TimeToRefresh Then
                    Return ci.mItem
                End If
            End If
            Return Nothing
        End Function

        Public Shared Sub ClearCache()
            ' Keys are collected first and removed after the loop, because removing from a
            ' Dictionary while enumerating it throws InvalidOperationException.
            Dim ToDeleteList As New ArrayList
            SyncLock _Cache
                For Each kv As KeyValuePair(Of String, CacheItem) In _Cache
                    Dim d As TimeSpan = Now - kv.Value.CreationDate
                    ' Uses the fixed 900 seconds rather than each entry's own TimeToRefresh. An
                    ' entry added with 3600 is purged after 900 seconds, and one added with 60
                    ' lingers until 900.
                    If d.TotalSeconds > TTLinSeconds Then
                        ToDeleteList.Add(kv.Key)
                    End If
                Next
                For Each ID As String In ToDeleteList
                    _Cache.Remove(ID)
                Next
            End SyncLock
        End Sub

    End Class
End Class

''' <summary>
''' Carries the library definition and change reason that NotifyLibraryChanged copies from the
''' device callback into MediaLibraryChangeEvent.
''' </summary>
Public Class MediaLibraryChangeEventArgs
    Inherits EventArgs
    Public MediaLib As Global.Devices.WMPInterface.MediaLibraryDefinition
    Public Reason As Global.Devices.WMPInterface.MediaLibraryChangeReasonEnum
End Class
