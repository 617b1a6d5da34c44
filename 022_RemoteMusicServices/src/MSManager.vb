' Keeps one process-wide list of music service objects and routes requests to them. A service is
' found by its type, by a media library ID, or by asking each service in turn whether it claims an
' item ID. The first MSManager constructed sets up the global radio database and builds the list.
' LoadMusicServicesConfig then reads each service's settings from an XML file, initialises every
' service and raises the shared completion event. SaveMusicServicesConfig writes the same file
' back. Most shared members enumerate the list without checking for Nothing, so an instance must
' be constructed before they are called.
Imports System.Configuration
Imports System.Xml.Linq
Imports Devices.WMPInterface
Imports System.IO
Imports ApplicationGlobals.Globals
Public Class MSManager

    ''' <summary>
    ''' Read once, when the class is first used. The "RadioStationsURL" app setting wins, and the
    ''' built-in address is used only when that key is absent.
    ''' </summary>
    Private Shared ReadOnly RadioStationURL As String = If(ConfigurationManager.AppSettings("RadioStationsURL"), "http://radio-data.example/other/radio/radiostations.xml")
    ''' <summary>
    ''' Shared, so a handler attached through the class hears the completion of every load from any
    ''' instance. It is raised even when reading the settings file failed.
    ''' </summary>
    Public Shared Event MusicServicesInitCompleteEvent(ByVal sender As MSManager, ByVal e As EventArgs)
    ''' <summary>
    ''' Nothing until the first constructor runs. The order of entries decides which service a
    ''' first-match lookup returns.
    ''' </summary>
    Private Shared _MusicServices As List(Of MSBase) = Nothing
    ''' <summary>
    ''' Only the first construction builds the list, so later instances share the same services and
    ''' settings. The list is built whole before it is published, and one construction at a time
    ''' builds it, so a caller on another thread never sees a part of it.
    ''' </summary>
    Public Sub New()
        SyncLock GetType(MSManager)
            If _MusicServices Is Nothing Then
                Dim services As New List(Of MSBase)
                ' Runs before any service object is created and only on the first construction, so
                ' the radio database exists when the services are built.
                Me.InitRadioLibrary()
                ' Lookups by item ID return the earliest entry that claims the ID, so this order
                ' sets precedence if two services claim the same ID.
                services.Add(New MSWindowsMedia)
                services.Add(New MSiTunes)
                services.Add(New MSiPod)
                services.Add(New MSLastFm)
                services.Add(New MSMP3Tunes)
                services.Add(New MSShoutcast)
                services.Add(New MSRadioTime)
                services.Add(New MSiNetCustom)
                _MusicServices = services
            End If
        End SyncLock

    End Sub


    ''' <summary>
    ''' Forwards to each service in list order. Does nothing if no instance has been constructed
    ''' yet.
    ''' </summary>
    Public Sub ProcessMigratedConfigSettings()
        If _MusicServices IsNot Nothing Then
            For i As Integer = 0 To _MusicServices.Count - 1
                _MusicServices(i).ProcessMigratedConfigSettings()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Creates the global radio database only when none exists, so later calls are no-ops.
    ''' </summary>
    Public Sub InitRadioLibrary()
        If glbRadioDB Is Nothing Then
            glbRadioDB = New RadioLibrary.Radio.RadioDataBase
            If glbRadioDB IsNot Nothing Then

                'Load/Download Radio Database
                If glbRadioDB.LocalRadioDBExists Then
                    ' A local copy, if present, is loaded first. A failed load is only traced as a
                    ' warning, and startup continues.
                    If Not glbRadioDB.Load Then
                        glbAppTracer.TraceEvent(TraceEventType.Warning, 400, "LanraLor Initialization: Unable to load local Radio Database file")
                    End If
                End If
                ' The download is attempted even when the local load succeeded. A failure is again
                ' only a warning, leaving whatever data the local load gave.
                If Not glbRadioDB.Download(RadioStationURL) Then
                    glbAppTracer.TraceEvent(TraceEventType.Warning, 400, "LanraLor Initialization: Unable to download master Radio Database file")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Logs each service's name, then closes it, in list order. Does nothing if the list was never
    ''' built.
    ''' </summary>
    Public Shared Sub Close()
        If _MusicServices IsNot Nothing Then
            For i As Integer = 0 To _MusicServices.Count - 1
                Log("Closing " & _MusicServices(i).Config.Name & " Music Service")
                _MusicServices(i).Close()
            Next
        End If
    End Sub

    Public Sub LoadMusicServicesConfig()

        Dim Type As MusicServiceTypeEnum
        ' Same path SaveMusicServicesConfig writes, so one method reads back what the other saved.
        Dim ConfigFilePath As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\ServicesConfig.xml"
        Try

            ' With no file, nothing is loaded, but the Finally block still initialises every
            ' service with its current settings.
            If File.Exists(ConfigFilePath) Then

                Dim xmlDoc As XDocument = XDocument.Load(ConfigFilePath)
                ' Descendants matches MusicService elements at any depth, which covers the
                ' MusicServices root layout written by SaveMusicServicesConfig.
                Dim MSConfigList As List(Of XElement) = xmlDoc.Descendants(XName.Get("MusicService")).ToList
                For Each MSElement As XElement In MSConfigList
                    ' Type.GetType() is called on the local enum variable, not on System.Type, so
                    ' it yields the MusicServiceTypeEnum type. Enum.Parse accepts a member name or
                    ' a number: Type="LastFM" gives MusicServiceTypeEnum.LastFM. A missing
                    ' attribute or unknown name throws into the Catch, and the remaining elements
                    ' are skipped.
                    Type = [Enum].Parse(Type.GetType(), MSElement.@Type)
                    ' Any parsed type not listed here is ignored without error.
                    Select Case Type

                        Case MusicServiceTypeEnum.WindowsMedia, _
                             MusicServiceTypeEnum.MediaLibraryVideoLocal, _
                             MusicServiceTypeEnum.MediaLibraryPictureLocal, _
                             MusicServiceTypeEnum.iTunes, _
                             MusicServiceTypeEnum.iPod, _
                             MusicServiceTypeEnum.LastFM, _
                             MusicServiceTypeEnum.MP3Tunes, _
                             MusicServiceTypeEnum.ShoutCast, _
                             MusicServiceTypeEnum.iNetCustom, _
                             MusicServiceTypeEnum.RadioTime

                            ' If no service in the list has this type, the lookup gives Nothing
                            ' and this call throws, which ends the loop in the Catch.
                            Me.GetMusicServiceByType(Type).LoadConfigFromXML(MSElement)
 
                    End Select

                Next
            End If

        Catch ex As Exception
            ' Errors are traced, not rethrown, so callers proceed as if loading finished.
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception in LoadMusicServicesConfig: " & ex.ToString)
        Finally
            ' Runs whether the file was absent, read fully, or read up to an exception, so every
            ' service is initialised exactly once per load. The list must already exist here.
            For i As Integer = 0 To _MusicServices.Count - 1
                _MusicServices(i).Init()
            Next
            ' Artist images use the Last.fm key and secret from the loaded settings.
            With CType(GetMusicServiceByType(MusicServiceTypeEnum.LastFM).Config, LastFmConfig)
                LanraLor.MusicServices.MusicInfo.MusicInfo.LastFmAPIKey = .APIKey
                LanraLor.MusicServices.MusicInfo.MusicInfo.LastFmAPISecret = .APISecret
            End With
            ' Raised only after every service has been initialised and the Last.fm keys copied.
            ' The sender is this instance.
            RaiseEvent MusicServicesInitCompleteEvent(Me, EventArgs.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole file from the in-memory services: a MusicServices root with one
    ''' MusicService element per service. Each element carries a Type attribute, and the service
    ''' adds its own settings to it.
    ''' </summary>
    Public Shared Sub SaveMusicServicesConfig()
        'create configuration document
        Dim ConfigFilePath As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\ServicesConfig.xml"
        Try
            ' Before the first construction there is nothing to save, and the file is left
            ' untouched.
            If _MusicServices IsNot Nothing Then
                Dim CDoc As New XDocument
                Dim CRoot As New XElement("MusicServices")
                CDoc.Add(CRoot)

                For Each MService As MSBase In _MusicServices
                    Dim MSE As New XElement("MusicService")
                    CRoot.Add(MSE)
                    ' The enum is written by its name, for example LastFM, which is the form
                    ' Enum.Parse reads back on load.
                    MSE.SetAttributeValue("Type", MService.Type)
                    MService.SaveConfigAsXml(MSE)
                Next

                'Save to disk
                CDoc.Save(ConfigFilePath)
            End If

        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception in SaveMusicServicesConfig: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first service whose Type matches, or Nothing. Unlike the credential methods
    ''' below, it compares MSBase.Type rather than Config.Type.
    ''' </summary>
    Public Shared Function GetMusicServiceByType(ByVal Type As MusicServiceTypeEnum) As MSBase
        For Each MusicService As MSBase In _MusicServices
            If MusicService.Type = Type Then
                Return MusicService
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Hands out the shared list itself, so a caller that changes it changes what every lookup here
    ''' sees.
    ''' </summary>
    Public Shared ReadOnly Property MusicServices() As List(Of MSBase)
        Get
            Return _MusicServices
        End Get
    End Property

    ''' <summary>
    ''' Indexed by item ID. Returns the settings of the first service that claims the ID, enabled or
    ''' not, or Nothing.
    ''' </summary>
    Public Shared ReadOnly Property Config(ByVal ID As String) As MSConfig
        Get
            For Each MusicService As MSBase In _MusicServices
                If MusicService.IsMusicServiceItemID(ID) Then
                    Return MusicService.Config
                End If
            Next
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' The getter builds a new ArrayList of each service's Config in list order. The setter matches
    ''' each incoming config to a service by the config's Type and replaces that service's settings.
    ''' Configs with no matching service are skipped, and the whole file is then saved. Every
    ''' element of value must be an MSConfig, or the loop cast throws.
    ''' </summary>
    Public Property MusicServicesConfig() As ArrayList
        Get
            Dim retval As New ArrayList
            For Each MusicService As MSBase In _MusicServices
                retval.Add(MusicService.Config)
            Next
            Return retval
        End Get
        Set(ByVal value As ArrayList)
            For Each MSConfig As MSConfig In value
                Dim MusicService As MSBase = Me.GetMusicServiceByType(MSConfig.Type)
                If MusicService IsNot Nothing Then
                    MusicService.Config = MSConfig
                End If
            Next
            SaveMusicServicesConfig()

        End Set
    End Property

    ''' <summary>
    ''' An ID that no service owns is ignored.
    ''' </summary>
    Public Sub RefreshMusicLibraryByLibraryID(ByVal MediaLibraryID As String)
        Dim MusicService As MSBase = Me.GetMusicServiceByLibID(MediaLibraryID)
        If MusicService IsNot Nothing Then
            MusicService.Refresh(MediaLibraryID)
        End If
    End Sub

    ''' <summary>
    ''' Local libraries (video, picture, Windows Media) are matched by asking WMPInterface for the
    ''' current libraries of that media type and comparing each LibraryID. Each remote service
    ''' compares against its single shared MusicServiceID. Comparisons are ordinal and
    ''' case-sensitive, and the Enable flag is not checked. Types with no case here, such as iTunes
    ''' and iPod, never match.
    ''' </summary>
    Public Function GetMusicServiceByLibID(ByVal MediaLibraryID As String) As MSBase
        For Each MusicService As MSBase In _MusicServices
            Select Case MusicService.Type

                Case MusicServiceTypeEnum.MediaLibraryVideoLocal
                    ' The library list is fetched again on every call, so libraries added since
                    ' startup are found.
                    Dim MSY As ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibrarylistByType(MediaItemTypeEnum.Video)

                    For j As Integer = 0 To MSY.Count - 1
                        If String.Equals(CType(MSY.Item(j), MediaLibraryDefinition).LibraryID, MediaLibraryID) Then
                            Return MusicService
                        End If
                    Next

                Case MusicServiceTypeEnum.MediaLibraryPictureLocal
                    Dim MSP As ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibrarylistByType(MediaItemTypeEnum.Picture)

                    For j As Integer = 0 To MSP.Count - 1
                        If String.Equals(CType(MSP.Item(j), MediaLibraryDefinition).LibraryID, MediaLibraryID) Then
                            Return MusicService
                        End If
                    Next

                Case MusicServiceTypeEnum.LastFM
                    If String.Equals(MSLastFm.MusicServiceID, MediaLibraryID) Then
                        Return MusicService
                    End If
                Case MusicServiceTypeEnum.MP3Tunes
                    If String.Equals(MSMP3Tunes.MusicServiceID, MediaLibraryID) Then
                        Return MusicService
                    End If
                Case MusicServiceTypeEnum.RadioTime
                    If String.Equals(MSRadioTime.MusicServiceID, MediaLibraryID) Then
                        Return MusicService
                    End If
                Case MusicServiceTypeEnum.ShoutCast
                    If String.Equals(MSShoutcast.MusicServiceID, MediaLibraryID) Then
                        Return MusicService
                    End If
                Case MusicServiceTypeEnum.iNetCustom
                    If String.Equals(MSiNetCustom.MusicServiceID, MediaLibraryID) Then
                        Return MusicService
                    End If

                Case MusicServiceTypeEnum.WindowsMedia
                    Dim MS As ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibrarylistByType(MediaItemTypeEnum.WM)

                    For j As Integer = 0 To MS.Count - 1
                        If String.Equals(CType(MS.Item(j), MediaLibraryDefinition).LibraryID, MediaLibraryID) Then
                            Return MusicService
                        End If
                    Next

            End Select
        Next
        Return Nothing
    End Function

    Public Function GetMusicServicesLibraries() As List(Of MediaLibraryDefinition)
        ' 1000 is the "all types" value that GetMusicServicesLibrariesByType checks for.
        Return Me.GetMusicServicesLibrariesByType(1000)
    End Function

    ''' <summary>
    ''' Unlike the other item-ID lookups, only services whose Enable flag is set can claim the ID
    ''' here.
    ''' </summary>
    Public Shared Function IsMusicServiceID(ByVal ID As String) As Boolean
        For i As Integer = 0 To _MusicServices.Count - 1
            If _MusicServices(i).Enable Then
                If _MusicServices(i).IsMusicServiceItemID(ID) Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The first service that claims the item's ID prepares it. If the item is Nothing or no
    ''' service claims it, the item is returned unchanged.
    ''' </summary>
    Public Shared Function PrepareMediaItemForPlayinng(ByVal mediaItem As MediaItemBase) As MediaItemBase
        If mediaItem IsNot Nothing Then
            For Each musicService As MSBase In _MusicServices
                If musicService.IsMusicServiceItemID(mediaItem.ID) Then
                    Return musicService.PrepareMediaItemForPlaying(mediaItem)
                End If
            Next

        End If
        Return mediaItem

    End Function

    ''' <summary>
    ''' False when no service claims the ID.
    ''' </summary>
    Public Shared Function IsMusicServiceNativelyScrobbled(ByVal ID As String) As Boolean
        For Each MusicService As MSBase In _MusicServices
            If MusicService.IsMusicServiceItemID(ID) Then
                Return MusicService.IsMusicServiceNativelyScrobbled()
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Matches on Config.Type, so the service's current settings decide the match. The first match
    ''' answers, p1 and p2 are passed through as they are, and an unknown type gives False.
    ''' </summary>
    Public Shared Function VerifyMusicServiceCredentials(ByVal Type As MusicServiceTypeEnum, ByVal UserName As String, ByVal Password As String, ByVal p1 As String, ByVal p2 As String) As Boolean
        For Each MusicService As MSBase In _MusicServices
            If MusicService.Config.Type = Type Then
                Return MusicService.VerifyMusicServiceCredentials(UserName, Password, p1, p2)
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Nothing converts to 0 for an Integer result, so an unmatched type returns 0.
    ''' </summary>
    Public Shared Function GetMusicServiceSubscriptionLevel(ByVal Type As MusicServiceTypeEnum, ByVal UserName As String, ByVal Password As String) As Integer
        For Each MusicService As MSBase In _MusicServices
            If MusicService.Config.Type = Type Then
                Return MusicService.GetMusicServiceSubscriptionLevel(UserName, Password)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only enabled services are asked, and the first one that claims the ID supplies the library
    ''' ID.
    ''' </summary>
    Public Shared Function GetMediaLibraryIDForMediaItemID(ByVal ID As String) As String
        For Each MusicService As MSBase In _MusicServices
            If MusicService.Enable Then
                If MusicService.IsMusicServiceItemID(ID) Then Return MusicService.GetMediaLibraryIDforMediaItem(ID)
            End If
        Next
        ' No enabled service claims the ID, so there is no library ID to return.
        Return Nothing
    End Function

    ''' <summary>
    ''' Answered from the claiming service's settings rather than by a call to the service. False
    ''' when no service claims the ID.
    ''' </summary>
    Public Shared Function ImplementsQueue(ByVal ID As String) As Boolean
        For Each MusicService As MSBase In _MusicServices
            If MusicService.IsMusicServiceItemID(ID) Then
                Return MusicService.Config.ImplementsQueue
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The first claiming service decides for both directions. NextTrack picks which direction is
    ''' asked about.
    ''' </summary>
    Public Shared Function IsNextOrPrevTrackEnabled(ByVal ID As String, ByVal NextTrack As Boolean) As Boolean
        For Each MusicService As MSBase In _MusicServices
            If MusicService.IsMusicServiceItemID(ID) Then
                Return MusicService.IsNextOrPrevTrackEnabled(ID, NextTrack)
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Resolved by item ID through GetMusicServiceByItemID. ForceRefresh is passed on unchanged.
    ''' </summary>
    Public Shared Function GetMusicServiceMediaItem(ByVal ID As String, ByVal ForceRefresh As Boolean) As MediaItemBase
        Dim MS As MSBase = GetMusicServiceByItemID(ID)
        If MS IsNot Nothing Then
            Return MS.GetMediaItem(ID, ForceRefresh)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolved by the item's MediaLibraryID rather than its ID. Returns Nothing when the item, its
    ''' library ID or the owning service is missing.
    ''' </summary>
    Public Function GetBrowseContent(ByVal MediaItem As MediaItemBase) As String
        If MediaItem IsNot Nothing Then
            If MediaItem.MediaLibraryID IsNot Nothing Then
                Dim MS As MSBase = Me.GetMusicServiceByLibID(MediaItem.MediaLibraryID)
                If MS IsNot Nothing Then
                    Return MS.GetBrowseContent(MediaItem)
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same resolution as GetBrowseContent, but asks the service for now-playing content.
    ''' </summary>
    Public Function GetNowPlayingContent(ByVal MediaItem As MediaItemBase) As String
        If MediaItem IsNot Nothing Then
            If MediaItem.MediaLibraryID IsNot Nothing Then
                Dim MS As MSBase = Me.GetMusicServiceByLibID(MediaItem.MediaLibraryID)
                If MS IsNot Nothing Then
                    Return MS.GetNowPlayingContent(MediaItem)
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects the library definitions of enabled services, in list order. Services are filtered
    ''' on Config.Enabled, not the Enable flag used by IsMusicServiceID. With Type=1000 and both
    ''' WindowsMedia and LastFM enabled, the Windows Media libraries come first, then the Last.fm
    ''' definitions.
    ''' </summary>
    Public Function GetMusicServicesLibrariesByType(ByVal Type As MusicServiceTypeEnum) As List(Of MediaLibraryDefinition)
        Dim retval As New List(Of MediaLibraryDefinition)
        Dim MN As Integer
        For Each MS As MSBase In _MusicServices
            If MS.Config.Enabled Then
                ' Type=1000 lets every enabled service through; any other value keeps only the
                ' service of exactly that type.
                If Type = 1000 Or Type = MS.Type Then
                    Select Case MS.Type
                        Case MusicServiceTypeEnum.MediaLibraryVideoLocal
                            Dim MSY As ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibrarylistByType(MediaItemTypeEnum.Video)

                            For j As Integer = 0 To MSY.Count - 1
                                retval.Add(CType(MSY.Item(j), MediaLibraryDefinition))

                            Next
                        Case MusicServiceTypeEnum.MediaLibraryPictureLocal
                            Dim MSY As ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibrarylistByType(MediaItemTypeEnum.Picture)

                            For j As Integer = 0 To MSY.Count - 1
                                retval.Add(CType(MSY.Item(j), MediaLibraryDefinition))

                            Next
                        Case MusicServiceTypeEnum.RadioTime
                            ' Remote services expose their libraries through shared methods, so
                            ' the definitions do not depend on this instance.
                            Dim MSL As List(Of MediaLibraryDefinition) = Remote.MusicServices.MSRadioTime.GetMediaLibraryDefinitions
                            For Each ML As MediaLibraryDefinition In MSL
                                retval.Add(ML)
                            Next
                        Case MusicServiceTypeEnum.LastFM
                            Dim MSL As List(Of MediaLibraryDefinition) = Remote.MusicServices.MSLastFm.GetMediaLibraryDefinitions
                            For Each ML As MediaLibraryDefinition In MSL
                                retval.Add(ML)
                            Next
                        Case MusicServiceTypeEnum.MP3Tunes
                            Dim MSL As List(Of MediaLibraryDefinition) = Remote.MusicServices.MSMP3Tunes.GetMediaLibraryDefinitions
                            For Each ML As MediaLibraryDefinition In MSL
                                retval.Add(ML)
                            Next

                        Case MusicServiceTypeEnum.iNetCustom
                            Dim MSL As List(Of MediaLibraryDefinition) = Remote.MusicServices.MSiNetCustom.GetMediaLibraryDefinitions
                            For Each ML As MediaLibraryDefinition In MSL
                                retval.Add(ML)
                            Next
                        Case MusicServiceTypeEnum.ShoutCast
                            Dim MSL As List(Of MediaLibraryDefinition) = Remote.MusicServices.MSShoutcast.GetMediaLibraryDefinitions
                            For Each ML As MediaLibraryDefinition In MSL
                                retval.Add(ML)
                            Next

                        Case MusicServiceTypeEnum.WindowsMedia
                            Dim MSA As ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibrarylistByType(MediaItemTypeEnum.WM)

                            For j As Integer = 0 To MSA.Count - 1
                                retval.Add(CType(MSA.Item(j), MediaLibraryDefinition))

                            Next

                    End Select
                End If
            End If
        Next

        Return retval
    End Function

    ''' <summary>
    ''' Resolved by item ID. StartIndex and MaxItems are passed through for paging, and Nothing is
    ''' returned when no service claims the ID.
    ''' </summary>
    Public Shared Function GetMediaCollection(ByVal ID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As MusicServiceCollectionItem
        Dim MS As MSBase = GetMusicServiceByItemID(ID)
        If MS IsNot Nothing Then
            Return MS.GetMediaCollection(ID, StartIndex, MaxItems, Filter)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same routing as GetMediaCollection, with SearchText passed through in place of a filter.
    ''' </summary>
    Public Shared Function SearchMediaCollection(ByVal ID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As MusicServiceCollectionItem
        Dim MS As MSBase = GetMusicServiceByItemID(ID)
        If MS IsNot Nothing Then
            Return MS.SearchMediaCollection(ID, StartIndex, MaxItems, SearchText)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first claiming service's selections, or Nothing when no service claims the ID.
    ''' </summary>
    Public Shared Function PlayMediaCollectionOrItem(ByVal ID As String, ByVal Filter As String) As List(Of MediaLibrarySelection)
        For Each MS As MSBase In _MusicServices
            If MS.IsMusicServiceItemID(ID) Then
                Return MS.PlayMediaCollectionOrItem(ID, Filter)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first service in list order that claims the ID, whether enabled or not, or
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetMusicServiceByItemID(ByVal ID As String) As MSBase
        For Each MS As MSBase In _MusicServices
            If MS.IsMusicServiceItemID(ID) Then
                Return MS
            End If
        Next
        Return Nothing
    End Function

End Class
