' Connects the media library to a remote internet radio directory service. It registers one
' library definition, turns the service's XML outline responses into collection and stream items
' for browsing, searching and playback, and formats those items as display XML. Browse and search
' both go through QueryRadioTime, which retries the request and passes the outline elements to the
' recursive ParseOutline; single stations go through GetMediaItem and ParseStationDescription, and
' the results are cached. The first constructor call sets up the shared _Me instance, the library
' definition and the collection-title map, and later calls read them, so an instance must exist
' before the shared members are used.
Imports System
Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports System.Net
Imports System.Collections
Imports System.Collections.Generic

Imports Remote
Imports Devices
Imports Devices.WMPInterface
Imports Devices.MediaPlayer

Imports RadioLibrary.MusicServices

Imports ApplicationGlobals.Globals

''' <summary>
''' Every item ID this class creates is the library ID or a service ID with RTIdentifier in front,
''' which lets IsMusicServiceID and IsMusicServiceItemID route IDs back to this service.
''' </summary>
Public Class MSRadioTime
    Inherits MSBase

    ''' <summary>
    ''' Library ID that is registered with the media library and stamped on every item and
    ''' collection built here.
    ''' </summary>
    Private Const RTLibraryID As String = "F7DAA2C6-226B-47f4-BDA2-E579ACFDE61"
    ''' <summary>
    ''' Prefix added to service guide IDs and link URLs to make item IDs. Code that sends an ID back
    ''' to the service strips it with Substring(RTIdentifier.Length); for example "[RTID]s123"
    ''' becomes "s123".
    ''' </summary>
    Private Const RTIdentifier As String = "[RTID]"

    ''' <summary>
    ''' If() works as a null-coalescing operator here: the app-settings value is used when present,
    ''' otherwise the built-in default. Because the field is Shared ReadOnly, it is read once per
    ''' process.
    ''' </summary>
    Private Shared ReadOnly RTBaseURL As String = If(System.Configuration.ConfigurationManager.AppSettings("RadioTimeBaseURL"), "http://opml.radiotime.com/")
    Private Shared ReadOnly RTSecureBaseURL As String = If(System.Configuration.ConfigurationManager.AppSettings("RadioTimeSecureBaseURL"), "https://opml.radiotime.com/")
    ''' <summary>
    ''' Every endpoint already carries its first query parameter, so callers only append further
    ''' parameters that start with "&amp;".
    ''' </summary>
    Private Shared ReadOnly DescribeURL As String = RTBaseURL & "Describe.ashx?partnerId=YOUR_PARTNER_ID"
    ''' <summary>
    ''' Browse results are limited to the listed stream formats by the filters parameter.
    ''' </summary>
    Private Shared ReadOnly BrowseURL As String = RTBaseURL & "Browse.ashx?filters=wma,mp3,aac,ogg&partnerId=YOUR_PARTNER_ID"
    Private Shared ReadOnly SearchURL As String = RTBaseURL & "Search.ashx?partnerId=YOUR_PARTNER_ID"
    Private Shared ReadOnly PresetURL As String = RTBaseURL & "Preset.ashx?partnerId=YOUR_PARTNER_ID"
    ''' <summary>
    ''' Preset changes send the username and password, so they use the secure base rather than
    ''' RTBaseURL.
    ''' </summary>
    Private Shared ReadOnly SecurePresetURL As String = RTSecureBaseURL & "Preset.ashx?partnerId=YOUR_PARTNER_ID"
    ''' <summary>
    ''' Ends with "&amp;id=", so ParseStationDescription appends the bare guide ID directly to build
    ''' a stream URL.
    ''' </summary>
    Private Shared ReadOnly TuneURL As String = RTBaseURL & "Tune.ashx?partnerId=YOUR_PARTNER_ID&id="
    Private Shared ReadOnly ReportURL As String = RTBaseURL & "Report.ashx?partnerId=YOUR_PARTNER_ID"

    ''' <summary>
    ''' Credential check used by VerifyMusicServiceCredentials; the c=auth command is already
    ''' included.
    ''' </summary>
    Private Shared ReadOnly AccountURL As String = RTSecureBaseURL & "Account.ashx?partnerId=YOUR_PARTNER_ID&c=auth"

    Public Const ServiceType As String = "RadioTime"

    Private Shared _RTLibDefinition As MediaLibraryDefinition
    ''' <summary>
    ''' Starts False, so the first Enable = True in Init counts as a change and raises the
    ''' LibraryChanged notification.
    ''' </summary>
    Private _Enabled As Boolean = False
    ''' <summary>
    ''' Maps collection item IDs (prefix plus link URL) to their titles. ParseOutline fills it and
    ''' GetMediaCollection reads it to title a node it is asked to open. It is Shared and only
    ''' grows, and the first title seen for an ID is kept.
    ''' </summary>
    Private Shared _CollectionList As New SortedDictionary(Of String, String)
    ''' <summary>
    ''' Holds the first constructed instance. GetMediaItem reads Config through it, and the shared
    ''' GetMediaLibraryDefinitions reads Enable through it.
    ''' </summary>
    Private Shared _Me As MSRadioTime = Nothing

    Public Sub New()
        ' Only the first construction sets Type, Config and the library definition and subscribes
        ' to player errors. Any later instance skips all of this, which keeps one error handler
        ' and one definition.
        If _Me Is Nothing Then
            Type = MusicServiceTypeEnum.RadioTime
            Config = New RadioTimeConfig()
            ' The definition is built with the PlayerSettings value at construction time; the
            ' favorites flag is computed later in Init.
            _RTLibDefinition = New MediaLibraryDefinition(RTLibraryID, Config.PlayerSettings)
            With _RTLibDefinition
                .Enabled = Config.Enabled
                .IsMusicService = True
                .GetMetaDataFromStream = False
                .LibraryName = ServiceType
                .LibraryType = MediaItemTypeEnum.MusicService
                ' The media library calls back through this delegate to resolve item IDs, which
                ' ends in GetMediaItem.
                .MediaItemDeleg = AddressOf GetRadioTimeMediaItem
                .GroupName = "Internet Music"
            End With
            AddHandler MediaPlayerErrorEvent, AddressOf MediaPlayerErrorEventHandler
            _Me = Me
        End If
    End Sub

    ''' <summary>
    ''' The setter always registers or deregisters the definition, even when the value has not
    ''' changed. The change notification is raised only when the value actually flips.
    ''' </summary>
    Public Overrides Property Enable As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            ' The new value is written to the config before anything else, so SaveConfigAsXml
            ' persists it even when no change notification follows.
            Config.Enabled = value
            If value Then
                'Configure Library, but don't notify of change
                MediaLibrary.RegisterMusicServicesLibrary(_RTLibDefinition)
            Else
                'Disable the library
                MediaLibrary.DeregisterMusicServicesLibrary(_RTLibDefinition.LibraryID)
            End If
            ' _RTLibDefinition.Enabled and _Enabled are updated only on a real change. Setting the
            ' same value twice re-registers the library but does not notify again.
            If value <> _Enabled Then
                _RTLibDefinition.Enabled = value
                _Enabled = value
                If value Then
                    ' The music services library was updated.  Request the MediaLibraries to update
                    NotifyLibraryChanged(_RTLibDefinition, MediaLibraryChangeReasonEnum.LibraryChanged)
                Else
                    NotifyLibraryChanged(_RTLibDefinition, MediaLibraryChangeReasonEnum.LibraryRemoved)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or clears the SupportsFavorites bit in PlayerSettings by checking the stored
    ''' credentials against the service. A failed check or a network error clears it, so favorites
    ''' are offered only after a successful login.
    ''' </summary>
    Private Sub UpdateFavoritesAvailability()
        With CType(Config, RadioTimeConfig)
            If VerifyMusicServiceCredentials(.Username, .Password, Nothing, Nothing) Then
                ' Or sets only the SupportsFavorites bit and leaves all other settings bits
                ' unchanged.
                Config.PlayerSettings = Config.PlayerSettings Or PlayerSettingsEnum.SupportsFavorites
            Else
                ' And Not clears only the SupportsFavorites bit.
                Config.PlayerSettings = Config.PlayerSettings And Not PlayerSettingsEnum.SupportsFavorites
            End If
        End With
    End Sub

    ''' <summary>
    ''' Order matters here: credentials are checked first, then the handler is attached so later
    ''' config edits are tracked, and then Enable applies the stored enabled state and triggers the
    ''' first registration and notification.
    ''' </summary>
    Public Overrides Sub Init()
        UpdateFavoritesAvailability()
        AddHandler ConfigChangedEvent, AddressOf ConfigChangedHandler
        Enable = Config.Enabled
    End Sub

    'Indicates the MusicServiceID for Radio Time
    Public Shared ReadOnly Property MusicServiceID As String
        Get
            ' Same value as the library ID, so callers can compare against it without holding an
            ' instance.
            Return RTLibraryID
        End Get
    End Property

    Public Overrides Function GetMediaLibraryIDforMediaItem(ID As String) As String
        ' Returns Nothing for IDs that do not belong to this service, so the caller can try other
        ' services.
        If IsMusicServiceItemID(ID) Then Return RTLibraryID
        Return Nothing
    End Function

    ''' <summary>
    ''' Shared check that also accepts Nothing and returns False for it. For example, "[RTID]s123"
    ''' and the library ID both return True, and "s123" returns False.
    ''' </summary>
    Public Shared Function IsMusicServiceID(ID As String) As Boolean
        If ID IsNot Nothing Then
            If ID = RTLibraryID Or ID.StartsWith(RTIdentifier) Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs on every config change. It copies location and account fields into the RadioTime
    ''' properties, checks the credentials again so the favorites flag follows a new username or
    ''' password, and reapplies the enabled state.
    ''' </summary>
    Public Sub ConfigChangedHandler(sender As MSBase, e As EventArgs)
        With CType(Config, RadioTimeConfig)
            RadioTime.City = .City
            RadioTime.Country = .Country
            RadioTime.Latitude = .Latitude
            RadioTime.Longitude = .Longitude
            RadioTime.Zip = .ZipCode
            RadioTime.UserName = .Username
            RadioTime.Password = .Password
        End With
        UpdateFavoritesAvailability()
        Enable = Config.Enabled
    End Sub

    Public Overrides Sub Close()
    End Sub

    Public Overrides Sub Refresh(LibID As String)
    End Sub

    ''' <summary>
    ''' Child element names are matched exactly and unknown names are ignored. Elements that are
    ''' missing leave the current config value unchanged.
    ''' </summary>
    Public Overrides Sub LoadConfigFromXML(ConfigElem As XElement)
        MyBase.LoadConfigFromXML(ConfigElem)
        With CType(Config, RadioTimeConfig)
            Dim e As XElement
            For Each e In ConfigElem.Nodes
                Select Case e.Name
                    Case "City" : .City = e.Value
                    Case "Country" : .Country = e.Value
                    Case "Latitude" : .Latitude = e.Value
                    ' The enum type comes from the current LocationInfo value, and the stored text
                    ' must be one of that enum's member names or Enum.Parse throws.
                    Case "LocationInfo" : .LocationInfo = [Enum].Parse(.LocationInfo.GetType(), e.Value)
                    Case "Longitude" : .Longitude = e.Value
                    Case "Password" : .Password = e.Value
                    Case "Username" : .Username = e.Value
                    Case "ZipCode" : .ZipCode = e.Value
                End Select
            Next
        End With
    End Sub

    ''' <summary>
    ''' Writes the same element names that LoadConfigFromXML reads, so a saved config loads back
    ''' into the same fields.
    ''' </summary>
    Public Overrides Sub SaveConfigAsXml(ConfigElem As XElement)
        MyBase.SaveConfigAsXml(ConfigElem)
        With CType(Config, RadioTimeConfig)
            ConfigElem.Add(New XElement("City", .City))
            ConfigElem.Add(New XElement("Country", .Country))
            ConfigElem.Add(New XElement("Latitude", .Latitude))
            ConfigElem.Add(New XElement("Longitude", .Longitude))
            ConfigElem.Add(New XElement("LocationInfo", .LocationInfo))
            ConfigElem.Add(New XElement("Password", .Password))
            ConfigElem.Add(New XElement("Username", .Username))
            ConfigElem.Add(New XElement("ZipCode", .ZipCode))
        End With
    End Sub


    ''' <summary>
    ''' Handles player errors only for items whose ID belongs to this service. It reports the failed
    ''' stream URL, error code and optional message to the service. Problems while reporting are
    ''' only logged, and playback handling is not affected.
    ''' </summary>
    Public Sub MediaPlayerErrorEventHandler(e As MediaPlayerErrorEventArgs)
        If e.MediaItem IsNot Nothing AndAlso e.MediaItem.ID IsNot Nothing Then
            If IsMusicServiceID(CStr(e.MediaItem.Id)) Then
                Dim s As MusicServiceStreamItem = e.MediaItem
                If s.FileOrStreamURL IsNot Nothing Then
                    ' tell RadioTime that the stream failed.
                    Dim URL As String = ReportURL & "&streamUrl=" & Uri.EscapeDataString(s.FileOrStreamURL) & "&error=" & CStr(e.errCode)
                    If e.errMessage IsNot Nothing Then URL &= "&message=" & Uri.EscapeDataString(e.errMessage)
                    Dim response As HttpWebResponse = Nothing
                    Try
                        Dim httpWebRequest As HttpWebRequest = HttpWebRequest.Create(URL)
                        httpWebRequest.Timeout = _MusicServicesTimeout
                        response = CType(httpWebRequest.GetResponse(), HttpWebResponse)
                        If response.StatusCode <> HttpStatusCode.OK Then
                            Log(TraceEventType.Error, AppEventEnum.RadioTimeError, "Request to report failure to Radiotime failed with: " & CInt(response.StatusCode))
                        End If
                    Catch ex As Exception
                        Log(TraceEventType.Error, AppEventEnum.RadioTimeError, "Error in Radiotime Reporting: " & ex.ToString)
                    Finally
                        If Not response Is Nothing Then response.Close()
                    End Try
                End If
            End If
        End If
    End Sub

#Region "Media Collection Handling"

    ''' <summary>
    ''' Returns True only when the HTTP status is OK and the response body's own status element
    ''' reads 200. Missing credentials, a timeout or bad XML all give False. The last two parameters
    ''' are not used.
    ''' </summary>
    Public Overrides Function VerifyMusicServiceCredentials(UserName As String, Password As String, p1 As String, p2 As String) As Boolean
        VerifyMusicServiceCredentials = False
        If UserName IsNot Nothing And Password IsNot Nothing Then
            Dim response As HttpWebResponse = Nothing
            Try
                Dim httpWebRequest As HttpWebRequest = HttpWebRequest.Create(AccountURL & "&username=" & Uri.EscapeDataString(UserName) & "&password=" & Uri.EscapeDataString(Password))
                httpWebRequest.Timeout = _MusicServicesTimeout
                response = CType(httpWebRequest.GetResponse(), HttpWebResponse)
                If response.StatusCode = HttpStatusCode.OK Then
                    If GetStatus(response) = 200 Then
                        VerifyMusicServiceCredentials = True
                    End If
                End If
            Catch ex As Exception
                Log(TraceEventType.Error, AppEventEnum.RadioTimeError, "Error in MSRadioTime.VerifyMusicServiceCredentials(): " & ex.ToString)
            Finally
                If Not response Is Nothing Then response.Close()
            End Try
        End If
    End Function

    ''' <summary>
    ''' Reads the body using the charset reported by the response, parses it as XML and returns the
    ''' first status element anywhere in it, converted to Integer. A body with no status element
    ''' gives 404, which callers treat as failure.
    ''' </summary>
    Private Function GetStatus(response As System.Net.HttpWebResponse) As Integer
        Dim responseStream As System.IO.Stream = response.GetResponseStream()
        Dim characterEncoding As Text.Encoding = Text.Encoding.GetEncoding(response.CharacterSet)
        Dim responseReader As System.IO.StreamReader = New System.IO.StreamReader(responseStream, characterEncoding)
        Dim documentContents As String = responseReader.ReadToEnd()
        Dim Doc As XDocument = XDocument.Parse(documentContents)
        For Each Status As XElement In Doc.Descendants(XName.Get("status", ""))
            Return Status.Value
        Next
        Return 404
    End Function

    ''' <summary>
    ''' Rating 1 means the station is a saved preset. This matches how the parsers set Rating to 1
    ''' when is_preset is true.
    ''' </summary>
    Default Public Overloads Overrides Property RateTrackOrStreamOrStation(ID As String) As Integer
        Get
            ' Reading the rating may trigger a service request when the cached item is stale.
            ' Unknown IDs give 0.
            Dim Item As MusicServiceStreamItem = GetMediaItem(ID, False)
            If Item IsNot Nothing Then Return Item.Rating
            Return 0
        End Get
        Set(value As Integer)
            Dim URL As String = SecurePresetURL
            Dim UserName, Password As String
            UserName = CType(Config, RadioTimeConfig).Username
            Password = CType(Config, RadioTimeConfig).Password
            ' Preset changes need both stored credentials. Without them the setter exits before
            ' the cached item's rating is touched.
            If UserName IsNot Nothing And Password IsNot Nothing Then
                URL &= "&username=" & Uri.EscapeDataString(UserName) & "&password=" & Uri.EscapeDataString(Password)
                ' Only 1 adds a preset. Any other value, including 0, sends a remove.
                If value = 1 Then
                    URL &= "&c=add"
                Else
                    URL &= "&c=remove"
                End If
                ' For example, ID "[RTID]s123" with value 1 produces "&c=add&id=s123". An ID
                ' without the prefix is sent as it is.
                If ID.StartsWith(RTIdentifier) Then
                    URL &= "&id=" & ID.Substring(RTIdentifier.Length)
                Else
                    URL &= "&id=" & ID
                End If
            Else
                Exit Property
            End If

            ' The cached rating is updated before the request is sent and is not rolled back if
            ' the request fails, so the local value can differ from the service after an error.
            Dim Item As MusicServiceStreamItem = GetMediaItem(ID, False)
            If Item IsNot Nothing Then Item.Rating = value

            Dim response As HttpWebResponse = Nothing
            Try
                Dim httpWebRequest As HttpWebRequest = HttpWebRequest.Create(URL)
                httpWebRequest.Timeout = _MusicServicesTimeout
                response = CType(httpWebRequest.GetResponse(), HttpWebResponse)
                If response.StatusCode <> HttpStatusCode.OK Then
                    'Failed
                    Log(TraceEventType.Error, AppEventEnum.RadioTimeError, "Request to changes Radiotime Preset failed with: " & CInt(response.StatusCode))
                End If
            Catch ex As Exception
                Log(TraceEventType.Error, AppEventEnum.RadioTimeError, "Error in Radiotime Preset: " & ex.ToString)
            Finally
                If Not response Is Nothing Then response.Close()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Matches the MediaItemDeleg signature given to the library definition. LibraryID is ignored
    ''' because this service has only one library.
    ''' </summary>
    Private Function GetRadioTimeMediaItem(LibraryID As String, ID As String, ForceRefresh As Boolean) As MusicServiceStreamItem
        Return GetMediaItem(ID, ForceRefresh)
    End Function

    ''' <summary>
    ''' Returns the cached item unless a refresh is forced or the cache says it is stale. Otherwise
    ''' it asks the describe endpoint for the station with genre detail, making up to three
    ''' attempts.
    ''' </summary>
    Public Overrides Function GetMediaItem(ID As String, ForceRefresh As Boolean) As MusicServiceStreamItem
        Dim Item As MusicServiceStreamItem = Nothing
        Dim stationId As String
        ' The service expects the bare guide ID, so the prefix is removed if present.
        If ID.StartsWith(RTIdentifier) Then
            stationId = ID.Substring(RTIdentifier.Length)
        Else
            stationId = ID
        End If

        If Not ForceRefresh And Not MediaItemCache.IsTimeToRefresh(ID) Then
            Item = MediaItemCache.Lookup(ID)
        Else
            Dim URL As String = DescribeURL & "&detail=genre&id=" & stationId
            ' Reads config through the shared _Me, so it sees the first instance's settings
            ' whatever instance this method is called on.
            With CType(_Me.Config, RadioTimeConfig)
                If Not .Username Is Nothing Then
                    If .Username <> "" Then URL &= "&username=" & .Username
                End If
            End With
            Dim iter As Integer = 0
            ' Retries only while no item has been parsed. A successful parse, or a response with
            ' no outline content, ends the loop early.
            While (Item Is Nothing) AndAlso (iter < 3)
                iter += 1
                Dim response As HttpWebResponse = Nothing
                Try
                    Dim httpWebRequest As HttpWebRequest = HttpWebRequest.Create(URL)
                    httpWebRequest.Timeout = _MusicServicesTimeout
                    response = CType(httpWebRequest.GetResponse(), HttpWebResponse)
                    Dim responseStream As System.IO.Stream = response.GetResponseStream()
                    Dim characterEncoding As Encoding = System.Text.Encoding.GetEncoding(response.CharacterSet)
                    Dim responseReader As System.IO.StreamReader = New System.IO.StreamReader(responseStream, characterEncoding)
                    Dim documentContents As String = responseReader.ReadToEnd()
                    Dim Doc As XDocument = XDocument.Parse(documentContents)
                    ' Only elements below outline elements are passed to the parser. A response
                    ' with none gives an empty list, and the parser returns Nothing for it.
                    Item = ParseStationDescription(Doc.Descendants(XName.Get("outline", "")).Descendants().ToList)
                Catch ex As Exception
                    Log(TraceEventType.Error, AppEventEnum.RadioTimeError, "Error in MSRadioTime.GetMediaItem(): " & ex.ToString)
                Finally
                    ' Runs on each attempt. A failed lookup is cached as Nothing for 20 against
                    ' 900 for a success, so failures are retried sooner than good results are
                    ' refreshed. A later successful attempt overwrites the cached failure.
                    If Item Is Nothing Then
                        MediaItemCache.AddToCache(ID, Item, 20)
                    Else
                        'No reason to hammer the Items.  Hold this thing in cache for 15 minutes
                        MediaItemCache.AddToCache(ID, Item, 900)
                    End If
                    If Not response Is Nothing Then response.Close()
                End Try
            End While
        End If
        Return Item
    End Function

    ''' <summary>
    ''' Builds one stream item from the child elements of the given elements, matched by local name.
    ''' Empty values are skipped, and when two names map to one property the element that comes
    ''' later in the list wins (for example "current_song" and "title"). An empty or Nothing list
    ''' gives Nothing.
    ''' </summary>
    Private Shared Function ParseStationDescription(elems As List(Of XElement)) As MusicServiceStreamItem
        If elems IsNot Nothing Then
            If elems.Count > 0 Then
                Dim Station As New MusicServiceStreamItem(RTLibraryID)
                Station.Type = MediaItemTypeEnum.MusicService
                Station.ServiceType = ServiceType
                Dim Name As String
                For Each element In elems.Elements
                    If Not IsNullOrEmpty(element.Value) Then
                        Name = element.Name.LocalName
                        Select Case Name
                            Case "guide_id"
                                ' The guide ID gives both the prefixed item ID and the stream URL,
                                ' so these two always stay in step.
                                Station.ID = RTIdentifier & element.Value
                                Station.FileOrStreamURL = TuneURL & element.Value
                            Case "is_preset"
                                ' CBool accepts "true" or "false" text. Any other text throws, and
                                ' in GetMediaItem that is logged and counts as a failed attempt.
                                If CBool(element.Value) Then
                                    Station.Rating = 1
                                End If
                            Case "name"
                                Station.StationName = element.Value
                            Case "band"
                                Station.StationBand = element.Value
                            Case "call_sign"
                                Station.StationCallSign = element.Value
                            Case "slogan"
                                Station.StationSlogan = element.Value
                            Case "frequency"
                                Station.StationFrequency = element.Value
                            Case "logo"
                                Station.Artwork = element.Value
                            Case "description"
                                Station.Description = element.Value
                            Case "genre_name"
                                Station.Genres = element.Value
                            Case "current_song", "title"
                                Station.Title = element.Value
                            Case "current_artist", "hosts"
                                Station.Artists = element.Value
                            Case "current_album", "show_title"
                                Station.Album = element.Value
                        End Select
                    End If
                Next
                ' Removes a call sign that already appears inside the station name, so it is not
                ' shown twice. For example, name "KXYZ Rock" with call sign "KXYZ" leaves the call
                ' sign Nothing.
                If Station.StationCallSign IsNot Nothing And Station.StationName IsNot Nothing Then
                    If Station.StationName.Contains(Station.StationCallSign) Then Station.StationCallSign = Nothing
                End If
                Return Station
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns display XML of the form &lt;display lines="n"&gt;, where each line element holds
    ''' named parts. There are always at least two lines (station, then bitrate and reliability),
    ''' and a third when title, artists or album is present. A Nothing item gives Nothing.
    ''' </summary>
    Public Overrides Function GetBrowseContent(MediaItem As MediaItemBase) As String
        If Not MediaItem Is Nothing Then
            ' The item must be a MusicServiceStreamItem or this implicit cast throws.
            Dim MusicService As MusicServiceStreamItem = MediaItem
            Dim Line As XElement
            Dim Topline As XElement = New XElement("display")
            Dim LineCount As Integer = 0

            ' For example, band "FM", frequency "101.1", call sign "KXYZ", name "Rock" and slogan
            ' "Hits" give "FM:101.1 KXYZ Rock - Hits".
            Dim Station As New StringBuilder("")
            If MusicService.StationBand IsNot Nothing And MusicService.StationFrequency IsNot Nothing Then
                Station.AppendFormat("{0}:{1}", MusicService.StationBand, MusicService.StationFrequency)
            End If
            If MusicService.StationCallSign IsNot Nothing And MusicService.StationName IsNot Nothing Then
                If Not MusicService.StationName.Contains(MusicService.StationCallSign) Then
                    If Station.Length > 0 Then Station.Append(" ")
                    Station.Append(MusicService.StationCallSign)
                End If
            End If
            If MusicService.StationName IsNot Nothing Then
                If Station.Length > 0 Then Station.Append(" ")
                Station.Append(MusicService.StationName)
            End If
            If MusicService.StationSlogan IsNot Nothing Then
                Station.Append(" - ")
                Station.Append(MusicService.StationSlogan)
            End If
            Topline.Add(New XElement("line", New XElement("station", Station)))
            LineCount += 1

            ' This line is added even when bitrate and reliability are both 0, so it can be an
            ' empty line element. Bitrate 128 shows as "128K" and reliability 95 as "95%".
            Line = New XElement("line")
            If MusicService.BitRate <> 0 Then Line.Add(New XElement("bitrate", MusicService.BitRate & "K"))
            If MusicService.Reliability <> 0 Then Line.Add(New XElement("reliability", MusicService.Reliability & "%"))
            Topline.Add(Line)
            LineCount += 1

            If MusicService.Title IsNot Nothing Or MusicService.Artists IsNot Nothing Or MusicService.Album IsNot Nothing Then
                Line = New XElement("line")
                If MusicService.Title IsNot Nothing Then Line.Add(New XElement("title", MusicService.Title))
                If MusicService.Artists IsNot Nothing Then Line.Add(New XElement("artists", MusicService.Artists))
                If MusicService.Album IsNot Nothing Then Line.Add(New XElement("album", MusicService.Album))
                Topline.Add(Line)
                LineCount += 1
            End If

            ' The lines attribute equals the number of line elements added, so the reader can size
            ' its display from it.
            Topline.Add(New XAttribute("lines", LineCount))
            Return Topline.ToString
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Now-playing layout: optional title, artists and album lines come first, followed by an
    ''' always-present station line and genre line. That gives between 2 and 5 lines. Unlike the
    ''' browse layout, the name follows the rest after " - " and the slogan and reliability are left
    ''' out.
    ''' </summary>
    Public Overrides Function GetNowPlayingContent(MediaItem As MediaItemBase) As String
        If Not MediaItem Is Nothing Then
            Dim MusicService As MusicServiceStreamItem = MediaItem
            Dim Line As XElement
            Dim Topline As XElement = New XElement("display")
            Dim LineCount As Integer = 0

            If MusicService.Title IsNot Nothing Then
                Topline.Add(New XElement("line", New XElement("title", MusicService.Title)))
                LineCount += 1
            End If

            If MusicService.Artists IsNot Nothing Then
                Topline.Add(New XElement("line", New XElement("artists", MusicService.Artists)))
                LineCount += 1
            End If

            If MusicService.Album IsNot Nothing Then
                Topline.Add(New XElement("line", New XElement("album", MusicService.Album)))
                LineCount += 1
            End If

            Dim Station As New StringBuilder("")
            ' The band:frequency part is left out when the band is "Stream" in any letter case, so
            ' internet-only stations show no frequency.
            If MusicService.StationBand IsNot Nothing And MusicService.StationFrequency IsNot Nothing And String.Compare(MusicService.StationBand, "Stream", True) <> 0 Then
                Station.AppendFormat("{0}:{1}", MusicService.StationBand, MusicService.StationFrequency)
            End If
            If MusicService.StationCallSign IsNot Nothing And MusicService.StationName IsNot Nothing Then
                If Not MusicService.StationName.Contains(MusicService.StationCallSign) Then
                    If Station.Length > 0 Then Station.Append(" ")
                    Station.Append(MusicService.StationCallSign)
                End If
            End If
            If MusicService.StationName IsNot Nothing Then
                If Station.Length > 0 Then Station.Append(" - ")
                Station.Append(MusicService.StationName)
            End If
            Topline.Add(New XElement("line", New XElement("station", Station)))
            LineCount += 1

            Line = New XElement("line")
            If MusicService.Genres IsNot Nothing Then
                Line.Add(New XElement("genres", MusicService.Genres))
            Else
                ' Always shows a genre, and "Other" stands in when the item has none.
                Line.Add(New XElement("genres", "Other"))
            End If
            If MusicService.BitRate <> 0 Then Line.Add(New XElement("bitrate", MusicService.BitRate & "K"))
            Topline.Add(Line)
            LineCount += 1
            Topline.Add(New XAttribute("lines", LineCount))
            Return Topline.ToString
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Opens either the library root or a node returned by an earlier browse. It fetches the full
    ''' listing, then returns the requested window. Filter is not used. Because the whole list is
    ''' fetched on every call, each page request costs one full query.
    ''' </summary>
    Public Overrides Function GetMediaCollection(ID As String, StartIndex As Integer, MaxItems As Integer, Filter As String) As MusicServiceCollectionItem
        If ID IsNot Nothing Then
            Dim MediaItems As List(Of MediaItemBase)
            Dim NodeID As String
            Dim Collection As New MusicServiceCollectionItem(RTLibraryID)
            MediaItems = New List(Of MediaItemBase)
            Collection.CollectionFlags = 0
            Collection.Type = MediaItemTypeEnum.MusicService
            Collection.MediaItems = New List(Of MediaItemBase)
            ' The root ID maps to the browse endpoint, and the stored username is added so the
            ' account's presets can appear.
            If ID = RTLibraryID Then
                'The "Browse" selection on the Media Library list will show all the categories
                Collection.Title = ServiceType
                Collection.Description = "Free Talk and Music Radio Online"
                NodeID = BrowseURL
                With CType(Config, RadioTimeConfig)
                    If .Username IsNot Nothing Then
                        If .Username <> "" Then NodeID &= "&username=" & .Username
                    End If
                End With
            Else
                ' Node IDs are built in ParseOutline as prefix plus the link URL, so after
                ' stripping the prefix NodeID is a complete URL for QueryRadioTime.
                If ID.StartsWith(RTIdentifier) Then
                    'This is a node
                    NodeID = ID.Substring(RTIdentifier.Length)
                Else
                    NodeID = ID
                End If

                ' Titles are known only for nodes seen in an earlier listing in this process.
                ' Otherwise the title is "Unknown".
                If _CollectionList.ContainsKey(ID) Then
                    Collection.Title = _CollectionList(ID)
                Else
                    Collection.Title = "Unknown"
                End If
            End If
            Collection.ID = ID

            MediaItems = QueryRadioTime(NodeID, Nothing)

            ' When the query fails after its retries, the collection is returned with no items and
            ' TotalItemsAvailable is not set.
            If MediaItems IsNot Nothing Then
                Collection.TotalItemsAvailable = MediaItems.Count
                Dim i As Integer
                For i = 0 To MediaItems.Count - 1
                    'Add the item if it is within the specified range
                    If i >= StartIndex And Collection.MediaItems.Count < MaxItems Then
                        Collection.MediaItems.Add(MediaItems(i))
                    End If
                Next
            End If
            Return Collection
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Always returns a single by-item selection using the given ID as both item and station ID.
    ''' Collections are not expanded here, and Filter is not used.
    ''' </summary>
    Public Overrides Function PlayMediaCollectionOrItem(ID As String, Filter As String) As System.Collections.Generic.List(Of MediaLibrarySelection)
        Dim Selection As New MediaLibrarySelection(MediaItemTypeEnum.MusicService)
        With Selection
            .ItemID = ID
            .MediaLibraryID = RTLibraryID
            .SelectionType = MediaLibrarySelectionEnum.ByItem
            .StationID = ID
        End With
        PlayMediaCollectionOrItem = New List(Of MediaLibrarySelection)
        PlayMediaCollectionOrItem.Add(Selection)
    End Function

    ''' <summary>
    ''' Runs the search text through the search endpoint and pages the results the same way as
    ''' GetMediaCollection. A Nothing search text gives Nothing rather than an empty collection.
    ''' </summary>
    Public Overrides Function SearchMediaCollection(ID As String, StartIndex As Integer, MaxItems As Integer, SearchText As String) As MusicServiceCollectionItem
        If SearchText IsNot Nothing Then
            Dim MediaItems As New List(Of MediaItemBase)
            Dim URL As String = SearchURL & "&query=" & Uri.EscapeDataString(SearchText)
            Dim Collection As New MusicServiceCollectionItem(RTLibraryID)
            With Collection
                .CollectionFlags = 0
                .Type = MediaItemTypeEnum.MusicService
                .Title = "Search Results"
                .ID = ID
                .MediaItems = New List(Of MediaItemBase)
            End With
            MediaItems = QueryRadioTime(URL, Nothing)
            If MediaItems IsNot Nothing Then
                Collection.TotalItemsAvailable = MediaItems.Count
                Dim i As Integer
                For i = 0 To MediaItems.Count - 1
                    'Add the item if it is within the specified range
                    If i >= StartIndex And Collection.MediaItems.Count < MaxItems Then
                        ' Flags are compared for equality, not as a bit test, to choose the cast.
                        ' Each returned item is tagged with the service name as its group so the
                        ' results can be told apart from other libraries.
                        If MediaItems(i).Flags = MediaItemFlagsEnum.CollectionItem Then
                            CType(MediaItems(i), MusicServiceCollectionItem).GroupName = ServiceType
                        Else
                            CType(MediaItems(i), MusicServiceStreamItem).GroupName = ServiceType
                        End If
                        Collection.MediaItems.Add(MediaItems(i))
                    End If
                Next
            End If
            Return Collection
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Appends optional parameters as "&amp;key" or "&amp;key=value" without escaping, then fetches
    ''' and parses the outline list under the first body element. It makes up to three attempts and
    ''' returns Nothing only if all of them fail.
    ''' </summary>
    Private Function QueryRadioTime(URL As String, params As Dictionary(Of String, String)) As List(Of MediaItemBase)
        Dim Results As List(Of MediaItemBase) = Nothing
        If params IsNot Nothing Then
            For Each key As String In params.Keys
                URL &= "&" & key
                If params(key) IsNot Nothing Then URL &= "=" & params(key)
            Next
        End If
        Dim iter As Integer = 0
        While (Results Is Nothing) AndAlso (iter < 3)
            iter += 1
            Dim response As HttpWebResponse = Nothing
            Try
                Dim httpWebRequest As HttpWebRequest = HttpWebRequest.Create(URL)
                httpWebRequest.Timeout = _MusicServicesTimeout
                response = CType(httpWebRequest.GetResponse(), HttpWebResponse)
                Dim responseStream As System.IO.Stream = response.GetResponseStream()
                Dim characterEncoding As Encoding = System.Text.Encoding.GetEncoding(response.CharacterSet)
                Dim responseReader As System.IO.StreamReader = New System.IO.StreamReader(responseStream, characterEncoding)
                Dim documentContents As String = responseReader.ReadToEnd()

                Dim Doc As XDocument = XDocument.Parse(documentContents)
                ' If the response has no body element, ElementAtOrDefault gives Nothing and the
                ' Elements call throws. That is caught below and counts as a failed attempt.
                Dim elems As List(Of XElement) = Doc.Descendants(XName.Get("body", "")).ElementAtOrDefault(0).Elements(XName.Get("outline", "")).ToList
                ' An empty outline list still gives a non-Nothing empty result, which ends the
                ' retry loop.
                Results = ParseOutline(Nothing, elems, Nothing)
            Catch ex As Exception
                Log(TraceEventType.Error, AppEventEnum.RadioTimeError, "Error in QueryRadioTime(): " & ex.ToString)
            Finally
                If Not response Is Nothing Then response.Close()
            End Try
        End While
        Return Results
    End Function

    ''' <summary>
    ''' Flattens the outline tree into one list. Typed elements become items, and untyped elements
    ''' are groups whose children are parsed recursively into the same Results list, with the
    ''' group's text as their GroupName. For example, an untyped outline "Local" holding two audio
    ''' outlines adds two stations with GroupName "Local".
    ''' </summary>
    Private Function ParseOutline(Results As List(Of MediaItemBase), items As List(Of XElement), GroupName As String) As List(Of MediaItemBase)
        If Results Is Nothing Then Results = New List(Of MediaItemBase)
        For Each element As XElement In items
            If element.@type IsNot Nothing Then
                'This is either a collection or a stream
                Select Case element.@type
                    ' Links become collection items whose ID is the prefix plus the link URL, so
                    ' opening one later passes that URL back to QueryRadioTime through
                    ' GetMediaCollection.
                    Case "link"
                        Dim Collection As New MusicServiceCollectionItem(RTLibraryID)
                        With CType(Collection, MusicServiceCollectionItem)
                            .CollectionFlags = MusicServiceCollectionFlagsEnum.None
                            .Description = element.@subtext
                            .ID = RTIdentifier & element.@URL
                            .ImageURL = element.@image
                            .Title = element.@text
                            .GroupName = GroupName
                            If Not .ID Is Nothing And Not .Title Is Nothing Then
                                ' The first title recorded for an ID is kept, even if a later
                                ' listing gives the same link a different title.
                                If Not _CollectionList.ContainsKey(.ID) Then
                                    _CollectionList.Add(.ID, .Title)
                                End If
                            End If

                        End With
                        Results.Add(CType(Collection, MediaItemBase))
                    Case "audio"
                        Dim Station As New MusicServiceStreamItem(RTLibraryID)
                        Station.Type = MediaItemTypeEnum.MusicService
                        Station.ServiceType = ServiceType
                        Station.GroupName = GroupName
                        ' Attribute names are matched exactly, including the upper-case "URL".
                        ' Attributes with other names are ignored.
                        For Each attribute As XAttribute In element.Attributes
                            Select Case attribute.Name
                                Case "text"
                                    Station.StationName = attribute.Value
                                Case "URL"
                                    Station.FileOrStreamURL = attribute.Value
                                Case "guide_id"
                                    Station.ID = RTIdentifier & attribute.Value
                                Case "bitrate"
                                    Station.BitRate = attribute.Value
                                Case "reliability"
                                    Station.Reliability = attribute.Value
                                Case "image"
                                    Station.Artwork = attribute.Value
                                Case "is_preset"
                                    ' CBool throws on text other than "true" or "false". That
                                    ' aborts the whole parse, and QueryRadioTime treats it as a
                                    ' failed attempt.
                                    If CBool(attribute.Value) Then
                                        Station.Rating = 1
                                    End If
                                Case "subtext"
                                    Station.Title = attribute.Value
                            End Select
                        Next
                        Results.Add(CType(Station, MediaItemBase))
                    ' Throwing here discards everything parsed so far for this response.
                    ' QueryRadioTime catches the exception and retries.
                    Case "object", "search"
                        'Expected type values are:
                        'link, object, search, text, audio
                        Throw New Exception("Received unexpected type='" & element.@type & "' in RadioTime::ParseOutline()")
                    ' Text outlines and any type not listed here add nothing to the results.
                    Case "text"
                        'display string
                End Select
            Else
                Dim Exclude As Boolean = False
                If element.@key IsNot Nothing Then
                    Select Case element.@key
                        ' The preset URL group is skipped with everything under it.
                        Case "presetUrls"
                            Exclude = True
                    End Select
                End If
                If Not Exclude Then
                    Dim elems = element.Elements(XName.Get("outline", "")).ToList
                    ' Passes the same Results list down, so items nested at any depth end up in
                    ' one flat list in document order.
                    If Not elems Is Nothing Then ParseOutline(Results, elems, element.@text)
                End If
            End If
        Next
        Return Results
    End Function

#End Region

    ''' <summary>
    ''' Instance version of IsMusicServiceID. ID must be non-null because StartsWith is called on
    ''' it.
    ''' </summary>
    Public Overrides Function IsMusicServiceItemID(ID As String) As Boolean
        If ID = RTLibraryID Or ID.StartsWith(RTIdentifier) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns a one-element list when the service is enabled and Nothing when it is not. It reads
    ''' the shared _Me, so an instance must have been constructed first.
    ''' </summary>
    Public Shared Function GetMediaLibraryDefinitions() As List(Of MediaLibraryDefinition)
        If _Me.Enable Then
            Dim Libraries As New List(Of MediaLibraryDefinition)
            Libraries.Add(_RTLibDefinition)
            Return Libraries
        End If
        Return Nothing
    End Function

End Class
