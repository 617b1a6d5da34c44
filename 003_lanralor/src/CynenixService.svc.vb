' Runs a WCF service hosted under ASP.NET whose operations mostly forward to the SystemSvcClient
' proxy in svc, returning its results or HTML fragments built from them. Many operations wrap the
' forwarded call in a Try that discards any exception, so the caller gets Nothing or no sign of
' failure; the others let exceptions reach the WCF caller. The wakeup-schedule members fetch a
' zone's whole schedule array, address items by their position in it, and turn items into list
' markup through the private formatting helpers. Several members build a nested CynenixService
' with its own client inside Using, and Dispose closes or aborts the owned client.
Imports System.ServiceModel
Imports System.ServiceModel.Activation
Imports System.Text
Imports System.Web

''' <summary>
''' Operations are published under the "CT" contract namespace, and Allowed lets the service run
''' whether or not the host turns on ASP.NET compatibility mode.
''' </summary>
<ServiceContract([Namespace]:="CT")> _
<AspNetCompatibilityRequirements(RequirementsMode:=AspNetCompatibilityRequirementsMode.Allowed)> _
Public Class CynenixService : Implements IDisposable
    ''' <summary>
    ''' Each CynenixService instance owns one client, and Dispose closes it. Every helper created with
    ''' New CynenixService opens a separate client.
    ''' </summary>
    Private svc As New SystemSvcClient

    'this should probably be moved... it doesn't belong here..
    Private Const virtualKeyboardHTML As String = "<table cellpadding='0' cellspacing='0'><tr><td><div id='vkb-cancel' class='vkb-commands'>Cancel</div><div id='vkb-ok' class='vkb-commands'>OK</div><input id='vkb-text' type='text' title='' value=''/></td></tr><tr class='vkb-abc'><td><div class='vkb-item'>@</div><div class='vkb-item'>P</div><div class='vkb-item'>O</div><div class='vkb-item'>I</div><div class='vkb-item'>U</div><div class='vkb-item'>Y</div><div class='vkb-item'>T</div><div class='vkb-item'>R</div><div class='vkb-item'>E</div><div class='vkb-item'>W</div><div class='vkb-item'>Q</div></td></tr><tr class='vkb-abc'><td><div class='vkb-backspace'>delete</div><div class='vkb-item'>A</div><div class='vkb-item'>S</div><div class='vkb-item'>D</div><div class='vkb-item'>F</div><div class='vkb-item'>G</div><div class='vkb-item'>H</div><div class='vkb-item'>J</div><div class='vkb-item'>K</div><div class='vkb-item'>L</div></td></tr><tr class='vkb-abc'><td><div class='vkb-item'>.</div><div class='vkb-item'>-</div><div class='vkb-item'>M</div><div class='vkb-item'>N</div><div class='vkb-item'>B</div><div class='vkb-item'>V</div><div class='vkb-item'>C</div><div class='vkb-item'>X</div><div class='vkb-item'>Z</div><div class='vkb-shift-item vkb-caps'>caps lock</div></td></tr><tr class='vkb-123' style='display:none'><td><div class='vkb-item'>0</div><div class='vkb-item'>9</div><div class='vkb-item'>8</div><div class='vkb-item'>7</div><div class='vkb-item'>6</div><div class='vkb-item'>5</div><div class='vkb-item'>4</div><div class='vkb-item'>3</div><div class='vkb-item'>2</div><div class='vkb-item'>1</div><div class='vkb-item'>!</div></td></tr><tr class='vkb-123' style='display:none'><td><div class='vkb-backspace'>delete</div><div class='vkb-item'>]</div><div class='vkb-item'>[</div><div class='vkb-item'>*</div><div class='vkb-item'>:</div><div class='vkb-item'>.</div><div class='vkb-item'>?</div><div class='vkb-item'>&gt;</div><div class='vkb-item'>&lt;</div><div class='vkb-item'>_</div></td></tr><tr class='vkb-123' style='display:none'><td><div class='vkb-item'>&quot;</div><div class='vkb-item'>'</div><div class='vkb-item'>&frasl;</div><div class='vkb-item'>&#92;</div><div class='vkb-item'>}</div><div class='vkb-item'>{</div><div class='vkb-item'>&amp;</div><div class='vkb-item'>-</div><div class='vkb-item'>+</div><div class='vkb-item'>)</div><div class='vkb-item'>(</div></td></tr><tr><td><div class='vkb-shift-types'>#123</div><div class='vkb-spacebar'>&nbsp;</div><div class='vkb-shift-types'>#123</div></td></tr></table>"
    ''' <summary>
    ''' Fixed first entry of the wakeup list; GetWakeupScheduleHTML seeds its builder with it, so
    ''' the list starts with it even when the zone has no schedule.
    ''' </summary>
    Private Const WakeupEvent_NewHTML As String = "<div class='wiz-listitem-new'><div class='ct-image ct-image-add wiz-listitem-button'></div><div class='wiz-item-title'>New Event</div></div>"
    ''' <summary>
    ''' Format slots filled by GetWakeupScheduleHTML: {0} time text, {1} days text, {2} toggle id
    ''' "sdcb" plus index, {3} enabled attribute text, {4} row id "sd" plus index.
    ''' </summary>
    Private Const WakeupEvent_Item As String = "<div id='{4}' class='wiz-listitem'><div class='ct-image ct-image-delete wiz-listitem-button'></div><div class='wiz-listitem-content'><div class='wiz-item-title'>{0}</div><div class='wiz-item-subtitle'>{1}</div></div><div class='itoggle wiz-listitem-toggle'><div id='{2}' class='toggleswitch' value='{3}'></div></div></div>"
    ''' <summary>
    ''' Position i names the day whose bit is 1 &lt;&lt; i in a DaysOfTheWeek mask, as
    ''' GetDaysOfTheWeek reads it.
    ''' </summary>
    Private DaysOfWeek As String() = {"Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat"}
    ''' <summary>
    ''' &amp;H7F = 127 sets bits 0 to 6, so every name in DaysOfWeek is selected.
    ''' </summary>
    Private Const EveryDay As Integer = &H7F
    ''' <summary>
    ''' &amp;H3E = 62 sets bits 1 to 5, which GetDaysOfTheWeek maps to Mon through Fri.
    ''' </summary>
    Private Const WeekDays As Integer = &H3E
    ''' <summary>
    ''' {0} takes the source option list and {1} the playlist option list, both built by
    ''' GetWakeupHTMLForSourceAndPlaylistPage.
    ''' </summary>
    Private Const SourceIDandPlaylistIDHTML = "<fieldset><table cellpadding='0' cellspacing='0' width='100%'><tr><td class='wiz-label'><div>Source:</div></td><td class='wiz-content'><div style='display:inline'><select id='wup-sourceid' class='wiz-select'>{0}</select></div></td></tr></table></fieldset><fieldset><table cellpadding='0' cellspacing='0' width='100%'><tr><td class='wiz-label'><div>Playlist:</div></td><td class='wiz-content'><div style='display:inline'><select id='wup-playlistid' class='wiz-select'>{1}</select></div></td></tr></table></fieldset>"
    ''' <summary>
    ''' Set by Dispose so that cleanup runs at most once per instance.
    ''' </summary>
    Private disposedValue As Boolean = False

    <OperationContract()> _
    Public Function GetSystemInfo() As lanralor.com.WebService._2009._07.SystemInfo
        ' Any proxy failure is discarded, so a Nothing result is the caller's only sign that the
        ' call failed.
        Try
            Return svc.GetSystemInfo()
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    <OperationContract()> _
    Public Function GetSourcesInfo() As lanralor.com.WebService._2009._07.SourceInfo()
        Try
            ' The proxy operation is GetAllSourcesInfo; GetWakeupHTMLForSourceAndPlaylistPage
            ' relies on this method for its source list.
            Return svc.GetAllSourcesInfo()
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    <OperationContract()> _
    Public Function GetSystemStatus() As SystemStatus
        ' Three separate proxy calls fill the object, so the parts can reflect slightly different
        ' moments, and a failure in any one discards the whole result.
        Try
            Dim o As New SystemStatus
            With o
                .AppInfo = svc.GetApplicationInfo
                .SystemInfo = svc.GetSystemInfo
                .Sources = svc.GetAllSourcesInfo
            End With
            Return o
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    <OperationContract()> _
    Public Function GetAppStatus(ByVal ZoneID As Integer) As AppStatus
        ' ZoneID plays no part here: zones and now-playing data come back for all zones and
        ' sources at once.
        Try
            Dim j As New AppStatus
            j.AppInfo = svc.GetApplicationInfo
            j.Zones = svc.GetAllZonesInfo
            ' A single failed call among the three makes the method return Nothing rather than a
            ' partly filled AppStatus.
            j.NowPlayingInfo = svc.GetCurrentSongForAllSources2
            Return j
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    <OperationContract()> _
    Public Sub iPodEject(ByVal ID As String)
        ' This and the zone setters that follow swallow proxy exceptions, so the client gets no
        ' error when a command fails.
        Try
            svc.EjectDevice(ID)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub AdjustZoneVolume(ByVal ZoneID As Integer, ByVal Delta As Integer)
        Try
            svc.AdjustZoneVolume(ZoneID, Delta)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub SetZoneSource(ByVal ZoneID As Integer, ByVal SourceID As Integer)
        Try
            svc.SetZoneSource(ZoneID, SourceID)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub SetZonePower(ByVal ZoneID As Integer, ByVal Power As Boolean)
        Try
            svc.SetZonePower(ZoneID, Power)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub SetZoneMute(ByVal ZoneID As Integer, ByVal Mute As Boolean)
        Try
            svc.SetZoneMute(ZoneID, Mute)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub SetZoneDND(ByVal ZoneID As Integer, ByVal DND As Boolean)
        Try
            svc.SetZoneDND(ZoneID, DND)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub SetZoneLock(ByVal ZoneID As Integer, ByVal Lock As Boolean)
        Try
            svc.SetZoneKeypadLock(ZoneID, Lock)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub SetZonePartyMode(ByVal ZoneID As Integer, ByVal PartyMode As Boolean)
        Try
            svc.SetZonePartyMode(ZoneID, PartyMode)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub SetZoneMasterMode(ByVal ZoneID As Integer, ByVal MasterMode As Boolean)
        Try
            svc.SetZoneMasterMode(ZoneID, MasterMode)
        Catch ex As Exception

        End Try
    End Sub


    <OperationContract()> _
    Public Sub SetZoneVolume(ByVal ZoneID As Integer, ByVal Volume As Integer)
        Try
            svc.SetZoneVolume(ZoneID, Volume)
        Catch ex As Exception

        End Try
    End Sub


    <OperationContract()> _
    Public Sub SetZoneSleep(ByVal ZoneID As Integer, ByVal Enable As Boolean, ByVal Delay As Integer)
        Try
            svc.SetZoneSleep(ZoneID, Enable, Delay)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub SetPositionInSong(ByVal ZoneID As Integer, ByVal Position As Integer)
        Try
            svc.SetPositionInSong(ZoneID, Position)
        Catch ex As Exception

        End Try
    End Sub


    <OperationContract()> _
    Public Sub SetRating(ByVal ZoneID As Integer, ByVal Rating As Integer)
        Try
            svc.SetRating(ZoneID, Rating)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub SimulateKeypadPress(ByVal ZoneID As Integer, ByVal KeypadCode As Integer)
        Try
            svc.SimulateKeypadPress(ZoneID, KeypadCode)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub SetQueueRepeatMode(ByVal ZoneID As Integer, ByVal RepeatMode As Integer)
        ' The queue and transport commands below have no Try, so a proxy exception reaches the WCF
        ' caller as a fault.
        svc.SetQueueRepeatMode(ZoneID, RepeatMode)
    End Sub

    <OperationContract()> _
    Public Sub SetQueueShuffleMode(ByVal ZoneID As Integer, ByVal ShuffleMode As Boolean)
        svc.SetQueueShuffleMode(ZoneID, ShuffleMode)
    End Sub

    <OperationContract()> _
    Public Sub NextSong(ByVal ZoneID As Integer)
        svc.NextSong(ZoneID)
    End Sub

    <OperationContract()> _
    Public Sub PreviousSong(ByVal ZoneID As Integer)
        svc.PreviousSong(ZoneID)
    End Sub

    <OperationContract()> _
    Public Sub PlaySong(ByVal ZoneID As Integer)
        svc.PlaySong(ZoneID)
    End Sub

    <OperationContract()> _
    Public Sub PauseSong(ByVal ZoneID As Integer)
        svc.PauseSong(ZoneID)
    End Sub

    <OperationContract()> _
    Public Sub StopSong(ByVal ZoneID As Integer)
        svc.StopSong(ZoneID)
    End Sub

    <OperationContract()> _
    Public Function GetMusicServicesForZone2(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.MediaItem2
        ' No Try here or in the other media methods that follow, so proxy failures surface to the
        ' caller.
        Dim m As lanralor.com.WebService._2009._07.MediaItem2 = _
            svc.GetMusicServicesForZone2(ZoneID)
        Return m
    End Function

    <OperationContract()> _
    Public Function GetMediaCollection2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As lanralor.com.WebService._2009._07.MediaItem2
        Dim m As lanralor.com.WebService._2009._07.MediaItem2 = _
            svc.GetMediaCollection2(CollectionID, StartIndex, MaxItems, Filter)
        Return m
    End Function

    <OperationContract()> _
    Public Function PlayMediaCollectionOrItem2(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer) As Integer
        ' Returns the proxy's integer result unchanged; PlayMediaCollectionOrItem makes the same
        ' call but drops it.
        Return svc.PlayMediaCollectionOrItem2(ZoneID, ItemID, Filter, AddToQueue)
    End Function

    <OperationContract()> _
    Public Function PlayMediaCollectionList2(ByVal ZoneID As Integer, ByVal CollectionID As String, ByVal Items() As String, ByVal IncludeItems As Boolean, ByVal AddToQueue As Integer) As Integer
        Return svc.PlayMediaCollectionList2(ZoneID, CollectionID, Items, IncludeItems, AddToQueue)
    End Function
    <OperationContract()> _
    Public Function SearchMediaCollection2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As lanralor.com.WebService._2009._07.MediaItem2
        Dim m As lanralor.com.WebService._2009._07.MediaItem2 = _
            svc.SearchMediaCollection2(CollectionID, StartIndex, MaxItems, SearchText)
        Return m
    End Function


    <OperationContract()> _
    Public Function GetNowPlayingImageList(ByVal ZoneID As Integer, ByVal MinWidth As Integer, ByVal MinHeight As Integer, ByVal PictFormat As Integer) As String()
        Dim list() As String = _
            svc.GetNowPlayingImageList(ZoneID, MinWidth, MinHeight, PictFormat)
        Return list
    End Function

    <OperationContract()> _
    Public Function GetMediaCollectionImage2(ByVal ImageID As String, ByVal ImageTransform As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal ReflectionPercent As Integer, ByVal BackColor As Integer, ByVal MinWidthBeforeScaling As Integer, ByVal MinHeightBeforeScaling As Integer) As lanralor.com.WebService._2009._07.Artwork
        Dim art As lanralor.com.WebService._2009._07.Artwork = _
            svc.GetArtwork2(ImageID, ImageTransform, Width, Height, ReflectionPercent, BackColor, MinWidthBeforeScaling, MinHeightBeforeScaling)
        Return art
    End Function

    <OperationContract()> _
    Public Sub RefreshCollection(ByVal ZoneID As Integer, ByVal MediaCollectionID As String)
        svc.RefreshMediaCollection(ZoneID, MediaCollectionID)
    End Sub

    <OperationContract()> _
    Public Function GetApplicationInfo() As lanralor.com.WebService._2009._07.ApplicationInfo
        Return svc.GetApplicationInfo
    End Function

    <OperationContract()> _
    Public Function GetCurrentSong(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.NowPlayingMediaItem2
        Return svc.GetCurrentSong3(ZoneID)
    End Function

    <OperationContract()> _
    Public Sub TunerSelectBand(ByVal ZoneID As Integer, ByVal Band As Integer)
        Try
            svc.TunerBand2(ZoneID, Band)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub TunerStep(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean)
        Try
            svc.TunerStep2(ZoneID, Band, Up)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub TunerSeek(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean)
        Try
            svc.TunerSeek2(ZoneID, Band, Up)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub TunerScan(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Start As Boolean)
        Try
            svc.TunerScan2(ZoneID, Band, Start)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub TunerDirect(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Station As String)
        Try
            svc.TunerDirect2(ZoneID, Band, Station)
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Function GetImageAsBytes(ByVal ImageID As String) As Byte()
        Return svc.GetImageAsBytes(ImageID)
    End Function

    <OperationContract()> _
    Public Function SearchMediaCollectionByZone(ByVal ZoneID As Integer, ByVal Searchtext As String, ByVal SearchCurrentMusicServiceOnly As Boolean) As lanralor.com.WebService._2009._07.MediaItem2
        ' Paging is fixed to start 0 and at most 50 items, and the proxy takes the service-only
        ' flag before the paging values and the search text last.
        Return svc.SearchMediaCollectionByZone(ZoneID, SearchCurrentMusicServiceOnly, 0, 50, Searchtext)
    End Function

    <OperationContract()> _
    Public Sub PlayMediaCollectionOrItem(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer)
        ' Same proxy call as PlayMediaCollectionOrItem2, exposed as a Sub so the integer result is
        ' discarded.
        svc.PlayMediaCollectionOrItem2(ZoneID, ItemID, Filter, AddToQueue)
    End Sub

    <OperationContract()> _
    Public Function GetLanraLorPlaylists() As lanralor.com.WebService._2009._07.CTPlaylistInfo()
        Return svc.GetLanraLorPlaylists
    End Function

    <OperationContract()> _
    Public Sub SaveQueueAsPlaylist(ByVal ZoneID As Integer, ByVal PlaylistName As String)
        ' Only Name is filled; the proxy receives every other field of the playlist info at its
        ' default.
        Dim Playlist As New lanralor.com.WebService._2009._07.CTPlaylistInfo
        With Playlist
            .Name = PlaylistName
        End With
        svc.SaveQueueAsPlaylist(ZoneID, Playlist)
    End Sub

    <OperationContract()> _
    Public Sub DeleteLanraLorPlaylist(ByVal PlaylistID As String)
        ' Only PlaylistID is filled, so the proxy identifies the playlist to delete by that ID
        ' alone.
        Dim Playlist As New lanralor.com.WebService._2009._07.CTPlaylistInfo
        With Playlist
            .PlaylistID = PlaylistID
        End With
        svc.DeleteLanraLorPlaylist(Playlist)
    End Sub

    <OperationContract()> _
    Public Function GetWakeupScheduleForZone(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.WakeupScheduleItem()
        Return svc.GetZoneWakeupSchedule(ZoneID)
    End Function

    <OperationContract()> _
    Public Function GetWakeupScheduleForZoneAndIndex(ByVal ZoneID As Integer, ByVal Index As Integer) As lanralor.com.WebService._2009._07.WakeupScheduleItem
        ' Fetches the zone's whole schedule and picks one entry, so Index is a position in the
        ' array returned by GetZoneWakeupSchedule.
        Dim a As lanralor.com.WebService._2009._07.WakeupScheduleItem() = svc.GetZoneWakeupSchedule(ZoneID)
        ' A missing schedule or an index outside 0 to Length - 1 gives Nothing instead of an
        ' exception; with three items, Index 3 returns Nothing.
        If Not a Is Nothing AndAlso Index >= 0 AndAlso Index < a.Length Then
            Return a(Index)
        End If
        Return Nothing
    End Function

    <OperationContract()> _
    Public Sub SetWakeupScheduleForZoneAndIndex(ByVal ZoneID As Integer, ByVal Index As Integer, ByVal Enabled As Boolean, ByVal DaysOfTheWeek As Integer, ByVal StartHour As Integer, ByVal StartMinute As Integer, ByVal EndTimeEnabled As Boolean, ByVal EndHour As Integer, ByVal EndMinute As Integer, ByVal StartVolume As Integer, ByVal EndVolume As Integer, ByVal SourceID As Integer, ByVal PlaylistID As String)
        Try
            ' The overload runs on a nested instance holding its own client, which End Using
            ' closes; any failure inside, including in that overload, is discarded.
            Using self As New CynenixService
                Dim WakeItem As New lanralor.com.WebService._2009._07.WakeupScheduleItem
                With WakeItem
                    ' Both TimeSetting objects are created before the hours and minutes are set,
                    ' because the property assignments that follow write into them; EndTime is
                    ' filled even when EndTimeEnabled is False.
                    .StartTime = New lanralor.com.WebService._2009._07.TimeSetting
                    .EndTime = New lanralor.com.WebService._2009._07.TimeSetting

                    .Enabled = Enabled
                    .DaysOfTheWeek = DaysOfTheWeek
                    .StartTime.Hour = StartHour
                    .StartTime.Minute = StartMinute
                    .EnabledEndTime = EndTimeEnabled
                    .EndTime.Hour = EndHour
                    .EndTime.Minute = EndMinute
                    .StartVolume = StartVolume
                    .EndVolume = EndVolume
                    .SourceID = SourceID
                    ' An empty or Nothing PlaylistID leaves the new item's PlaylistID at its
                    ' default; Length is used as a Boolean, so any nonzero length counts as
                    ' present.
                    If Not PlaylistID Is Nothing AndAlso PlaylistID.Length Then .PlaylistID = PlaylistID
                End With
                ' Update-or-add is decided by the overload from the current schedule length, not
                ' by this method.
                self.SetWakeupScheduleForZoneAndIndex(ZoneID, Index, WakeItem)
            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Not marked OperationContract, so it is callable only from code; the WCF operation of the
    ''' same name builds the item and calls this overload.
    ''' </summary>
    Public Sub SetWakeupScheduleForZoneAndIndex(ByVal ZoneID As Integer, ByVal Index As Integer, ByVal ScheduleItem As lanralor.com.WebService._2009._07.WakeupScheduleItem)
        Try
            Dim sched() As lanralor.com.WebService._2009._07.WakeupScheduleItem = svc.GetZoneWakeupSchedule(ZoneID)
            If Not sched Is Nothing Then
                ' An Index inside the current array replaces that entry; any other Index, such as
                ' -1 or Length, appends a new item, so with three items Index 3 adds a fourth.
                If Index >= 0 And Index < sched.Length Then
                    svc.UpdateWakeupScheduleItem(ZoneID, Index, ScheduleItem)
                Else
                    svc.AddZoneWakeupScheduleItem(ZoneID, ScheduleItem)
                End If
            Else
                ' A zone with no schedule array always gets the item appended, whatever Index was
                ' passed.
                svc.AddZoneWakeupScheduleItem(ZoneID, ScheduleItem)
            End If
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Sub DeleteWakeupScheduleForZoneAndIndex(ByVal ZoneID As Integer, ByVal Index As Integer)
        ' Index is passed to the proxy unchecked, and exceptions are not caught here.
        svc.DeleteZoneWakeupScheduleItem(ZoneID, Index)
    End Sub

    <OperationContract()> _
    Public Sub EnableWakeupScheduleForZoneAndIndex(ByVal ZoneID As Integer, ByVal Index As Integer, ByVal Enable As Boolean)
        Try
            ' Read-modify-write: the full item is fetched, only Enabled is changed, and the whole
            ' item is written back, so the other settings keep their stored values.
            Dim sched() As lanralor.com.WebService._2009._07.WakeupScheduleItem = svc.GetZoneWakeupSchedule(ZoneID)
            If Not sched Is Nothing Then
                ' An out-of-range Index does nothing and reports nothing to the caller.
                If Index >= 0 And Index < sched.Length Then
                    sched(Index).Enabled = Enable
                    svc.UpdateWakeupScheduleItem(ZoneID, Index, sched(Index))
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    <OperationContract()> _
    Public Function GetBrowserDisplayOptionsForDevice(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.BrowserInfo()
        Try
            Return svc.GetBrowserOptionsForZone(ZoneID)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    <OperationContract()> _
    Public Function GetVirtualKeyboardHTMLAsString() As String
        ' Returns the fixed keyboard markup without calling the proxy.
        Return virtualKeyboardHTML
    End Function

    <OperationContract()> _
    Public Function GetBlankScheduleItem() As lanralor.com.WebService._2009._07.WakeupScheduleItem
        Dim a As New lanralor.com.WebService._2009._07.WakeupScheduleItem
        With a
            ' Defaults for a new event: every day, enabled, start 8:00 AM at volume 0, end 9:00 AM
            ' at volume 20 with the end time disabled.
            .DaysOfTheWeek = EveryDay
            .Enabled = True
            .EnabledEndTime = False
            .EndTime = New lanralor.com.WebService._2009._07.TimeSetting()
            .EndTime.Hour = 9
            .EndTime.Minute = 0
            .EndVolume = 20
            ' -1 matches the value of the "None Specified" source option built by
            ' GetWakeupHTMLForSourceAndPlaylistPage, so a blank item shows no source chosen.
            .SourceID = -1
            .PlaylistID = Nothing
            .StartVolume = 0
            .StartTime = New lanralor.com.WebService._2009._07.TimeSetting
            .StartTime.Hour = 8
            .StartTime.Minute = 0
        End With
        Return a
    End Function

    <OperationContract()> _
    Public Function GetWakeupScheduleHTML(ByVal ZoneID As Integer) As String
        Try
            ' The schedule is read through a nested instance with its own client, closed when
            ' Using ends; the Return inside still disposes it.
            Using self As New CynenixService
                Dim schedules() As lanralor.com.WebService._2009._07.WakeupScheduleItem = self.GetWakeupScheduleForZone(ZoneID)
                Dim html As New StringBuilder(WakeupEvent_NewHTML)
                If Not schedules Is Nothing Then
                    ' Loop index i is the schedule position, so the ids "sd" & i and "sdcb" & i
                    ' tie each row to the Index used by the ...ForZoneAndIndex operations.
                    For i As Integer = 0 To schedules.Length - 1
                        html.Append(String.Format(WakeupEvent_Item, GetWakeupEventTime(schedules(i)), GetDaysOfTheWeek(schedules(i).DaysOfTheWeek), "sdcb" & i, GetSchedItemEnabled(schedules(i).Enabled), "sd" & i))
                    Next
                End If
                ' Any exception, including from the formatting helpers, makes the method return
                ' Nothing instead of partial markup.
                Return html.ToString
            End Using
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Produces the attribute text placed in the toggle's value slot; a disabled item gets an empty
    ''' string.
    ''' </summary>
    Private Function GetSchedItemEnabled(ByVal enabled As Boolean) As String
        If enabled Then
            Return "checked='checked'"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Named shortcuts apply only on an exact mask match; any other mask lists the set days in
    ''' DaysOfWeek order.
    ''' </summary>
    Private Function GetDaysOfTheWeek(ByVal dow As Integer) As String
        If dow = EveryDay Then Return "Every Day"
        If dow = WeekDays Then Return "Week Days"
        Dim dowsb As New StringBuilder
        For i As Integer = 0 To 6
            ' Each bit i selects DaysOfWeek(i); the And result is used as a Boolean, so any
            ' nonzero value counts as set.
            If dow And (1 << i) Then
                ' A separator is added before every day except the first; e.g. mask 5 (bits 0 and
                ' 2) gives "Sun, Tue", and mask 0 gives an empty string.
                If dowsb.Length Then dowsb.Append(", ")
                dowsb.Append(DaysOfWeek(i))
            End If
        Next
        Return dowsb.ToString
    End Function

    ''' <summary>
    ''' Start time alone, or "start - end" when the end time is enabled, e.g. "8:00 AM - 9:00 AM".
    ''' </summary>
    Private Function GetWakeupEventTime(ByVal SchedItem As lanralor.com.WebService._2009._07.WakeupScheduleItem) As String
        Dim sb As New StringBuilder(GetTimeFromTimerSetting(SchedItem.StartTime))
        If SchedItem.EnabledEndTime Then
            sb.Append(" - ")
            sb.Append(GetTimeFromTimerSetting(SchedItem.EndTime))
        End If
        Return sb.ToString
    End Function

    Private Function GetTimeFromTimerSetting(ByVal tm As lanralor.com.WebService._2009._07.TimeSetting) As String
        Dim sb As New StringBuilder
        ' Hours 0 and 12 both print as 12, so 0 becomes 12 AM and 12 becomes 12 PM.
        If tm.Hour Mod 12 = 0 Then
            sb.Append("12")
        Else
            sb.Append(tm.Hour Mod 12)
        End If
        sb.Append(":")
        ' Minutes under 10 get a leading zero; Hour 13 and Minute 5 become "1:05 PM".
        If tm.Minute < 10 Then sb.Append("0")
        sb.Append(tm.Minute)
        ' The AM/PM marker comes from the raw hour, so any hour of 12 or more is PM.
        If tm.Hour >= 12 Then
            sb.Append(" PM")
        Else
            sb.Append(" AM")
        End If
        Return sb.ToString
    End Function

    <OperationContract()> _
    Public Function GetWakeupHTMLForSourceAndPlaylistPage(ByVal ZoneID As Integer, ByVal Index As Integer) As String
        Try
            ' Index -1 stands for a new event, so "None Specified" starts selected; the branches
            ' below rebuild the builder with or without selected.
            Dim sourcehtml As New StringBuilder("<option value='-1' selected='selected'>None Specified</option>")
            Dim schedules() As lanralor.com.WebService._2009._07.WakeupScheduleItem = GetWakeupScheduleForZone(ZoneID)
            Dim WakeupSched As lanralor.com.WebService._2009._07.WakeupScheduleItem = Nothing
            If Index <> -1 Then
                ' An Index past the end of the schedule leaves WakeupSched as Nothing, which is
                ' then treated like a new event.
                If Not schedules Is Nothing AndAlso schedules.Length > Index Then WakeupSched = schedules(Index)
                If WakeupSched Is Nothing OrElse WakeupSched.SourceID = -1 Then
                    ' "None Specified" stays selected when the item is missing or carries SourceID
                    ' -1, the value GetBlankScheduleItem uses.
                    sourcehtml = New StringBuilder("<option value='-1' selected='selected'>None Specified</option>")
                Else
                    sourcehtml = New StringBuilder("<option value='-1'>None Specified</option>")
                End If
            Else
                sourcehtml = New StringBuilder("<option value='-1' selected='selected'>None Specified</option>")
            End If

            ' GetSourcesInfo returns Nothing when its proxy call fails; the For Each then throws,
            ' and the outer Catch makes this method return Nothing.
            Dim sources As lanralor.com.WebService._2009._07.SourceInfo() = GetSourcesInfo()
            For Each s As lanralor.com.WebService._2009._07.SourceInfo In sources
                If Not WakeupSched Is Nothing AndAlso WakeupSched.SourceID = s.SourceID Then
                    ' Only the source whose ID equals the item's SourceID is marked selected;
                    ' isplayer carries IsMediaPlayer's Boolean as its text, True or False.
                    sourcehtml.Append("<option selected='selected' value='" & s.SourceID & "' isplayer='" & IsMediaPlayer(s) & "'>" & HtmlText(s.Name) & "</option>")
                Else
                    sourcehtml.Append("<option value='" & s.SourceID & "' isplayer='" & IsMediaPlayer(s) & "'>" & HtmlText(s.Name) & "</option>")
                End If
            Next

            Dim playlisthtml As StringBuilder
            ' Playlists come from a nested instance with its own client, disposed when Using ends.
            Using self As New CynenixService()
                Dim html As String
                Dim playlists As lanralor.com.WebService._2009._07.CTPlaylistInfo() = self.GetLanraLorPlaylists

                ' The placeholder text tells the user whether any playlists exist; its empty value
                ' is the one SetWakeupScheduleForZoneAndIndex treats as no playlist.
                If Not playlists Is Nothing AndAlso playlists.Length > 0 Then
                    html = "No Playlist Selected"
                Else
                    html = "No Playlists Available"
                End If

                If Index <> -1 Then
                    ' The empty placeholder is selected for a new event, for a missing item, or
                    ' for an item with no PlaylistID.
                    If WakeupSched Is Nothing OrElse WakeupSched.PlaylistID Is Nothing Then
                        playlisthtml = New StringBuilder("<option value='' selected='selected'>" & html & "</option>")
                    Else
                        playlisthtml = New StringBuilder("<option value=''>" & html & "</option>")
                    End If
                Else
                    playlisthtml = New StringBuilder("<option value='' selected='selected'>" & html & "</option>")
                End If

                If Not playlists Is Nothing Then
                    For i As Integer = 0 To playlists.Length - 1
                        ' The match uses VB string equality, under which Nothing and an empty
                        ' string compare equal.
                        If Not WakeupSched Is Nothing AndAlso WakeupSched.PlaylistID = playlists(i).PlaylistID Then
                            ' IDs and names pass through HtmlText because they are placed inside
                            ' single-quoted attributes and element text.
                            playlisthtml.Append("<option selected='selected' value='" & HtmlText(playlists(i).PlaylistID) & "'>" & HtmlText(playlists(i).Name) & "</option>")
                        Else
                            playlisthtml.Append("<option value='" & HtmlText(playlists(i).PlaylistID) & "'>" & HtmlText(playlists(i).Name) & "</option>")
                        End If
                    Next
                End If
            End Using
            ' Both option lists are inserted into the two select elements of the template; any
            ' earlier exception makes the method return Nothing.
            Return String.Format(SourceIDandPlaylistIDHTML, sourcehtml.ToString, playlisthtml.ToString)

        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Private Function HtmlText(ByVal value As String) As String
        ' Nothing becomes an empty string so the concatenations above always get a string.
        If value Is Nothing Then Return String.Empty
        ' HtmlEncode escapes markup characters, and the Replace turns any apostrophe it leaves
        ' into &#39;, since the option markup quotes attribute values with single quotes.
        Return HttpUtility.HtmlEncode(value).Replace("'", "&#39;")
    End Function

    Private Function IsMediaPlayer(ByVal Source As lanralor.com.WebService._2009._07.SourceInfo) As Boolean
        ' Type 1 is the only value that yields True; every other Type yields False.
        If Source.Type = 1 Then Return True
        Return False
    End Function

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Cleanup runs only on the first call; later calls only set disposedValue again.
        If Me.disposedValue = False Then
            If disposing Then
                If Not svc Is Nothing Then
                    Try
                        ' Close is skipped for an already closed client; if Close throws, Abort
                        ' tears the channel down instead so Dispose does not throw.
                        If svc.State <> CommunicationState.Closed Then svc.Close()
                    Catch ex As Exception
                        svc.Abort()
                    End Try
                    ' Clearing svc keeps a second cleanup pass from touching the released client.
                    svc = Nothing
                End If
            End If
        End If
        ' Set whether or not disposing is True, so a call with False also marks the instance as
        ' disposed.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the managed cleanup before finalization is suppressed, so the client is released
        ' even though the finalizer will not run.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
