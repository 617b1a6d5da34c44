''' <summary>
''' Turns property-change and status events from zones, zone groups, sources, media players, the app
''' status notifier and matrix switch settings into CTNotificationEvent objects and re-raises them
''' through the single shared NotifySystemChanged event. The constructor attaches one handler to
''' each of these shared device events. Each handler creates an event with an ID and a category,
''' renames device property names to short keys, and adds the new values. Most handlers raise only
''' when at least one key was added. The stored SystemSvc is used by the media player and tuner
''' handlers to check initialization and to build now-playing items.
''' </summary>
Public Class SystemEvents
    ''' <summary>
    ''' Shared, so a subscriber gets events from every instance without holding a reference to one;
    ''' each constructed instance adds its own handlers and would forward each device event again.
    ''' </summary>
    Public Shared Event NotifySystemChanged(ByVal evt As CTNotificationEvent)

    ''' <summary>
    ''' Used only by the media player and tuner handlers, to read application info and build
    ''' now-playing items.
    ''' </summary>
    Private svc As SystemSvc

    Public Sub New(ByVal SysSvc As SystemSvc)
        svc = SysSvc
        ' These are shared events, and this class never removes the handlers, so the instance
        ' stays reachable from them for as long as the events exist.
        AddHandler Devices.AVMatrixSwitch.AVZone.NotifyZonePropertyChanged, AddressOf ZoneChangedEventHandler
        AddHandler Devices.AVMatrixSwitch.MultiZoneGroup.NotifyZoneGroupPropertyChanged, AddressOf MultiZoneGroupChangedEventHandler
        AddHandler Devices.AVMatrixSwitch.AVSource.NotifySourcePropertyChanged, AddressOf SourceChangedEventHandler
        AddHandler Devices.MediaPlayer.Player.MediaPlayerStatusChange, AddressOf MediaPlayerStatusChangeEventHandler
        AddHandler LanraLor.AppStatusNotification.NotifyAppStatus.AppStatusNotification, AddressOf AppStatusNotificationHandler
        AddHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.DeviceSettingsChanged, AddressOf SystemChangedEventHandler
    End Sub

    ''' <summary>
    ''' Uses ID 0 and always raises, even with empty strings. TaskProgress is sent as text, so a
    ''' progress of 42 becomes "42", while the two flags keep their Boolean values.
    ''' </summary>
    Private Sub AppStatusNotificationHandler(ByVal AppInitialized As Boolean, ByVal TaskCompleted As Boolean, ByVal TaskProgress As Integer, ByVal TaskName As String)
        Dim evt As New CTNotificationEvent(0, LanraLorCategoryEnum.AppStatus)
        evt.Add("AppInitialized", AppInitialized)
        evt.Add("TaskCompleted", TaskCompleted)
        evt.Add("TaskProgress", CStr(TaskProgress))
        evt.Add("TaskName", TaskName)
        RaiseEvent NotifySystemChanged(evt)
    End Sub

    Private Sub SystemChangedEventHandler(ByVal device As Devices.AVMatrixSwitch.AVMatrixSwitchBase, ByVal e As Remote.ConfigurationEventArgs)
        ' Each configuration change kind sets exactly one reload flag. For example, ZoneSettings
        ' adds ReloadZoneInfo = True. Any other kind leaves the event empty, but unlike the other
        ' handlers this one still raises it.
        Dim evt As New CTNotificationEvent(0, LanraLorCategoryEnum.SystemChanged)
        Select Case e.ConfigurationChange
            Case Remote.ConfigurationChangeEnum.ConfigurationSettings
                evt.Add("ReloadAppInfo", True)
            Case Remote.ConfigurationChangeEnum.ControllerSettings
                evt.Add("ReloadSysInfo", True)
            Case Remote.ConfigurationChangeEnum.SourceSettings
                evt.Add("ReloadSourceInfo", True)
            Case Remote.ConfigurationChangeEnum.ZoneSettings
                evt.Add("ReloadZoneInfo", True)
        End Select
        RaiseEvent NotifySystemChanged(evt)
    End Sub

    Private Sub MediaPlayerStatusChangeEventHandler(ByVal sender As Devices.AVMatrixSwitch.AVSource, ByVal e As Devices.MediaPlayer.MediaPlayerChangeEventArgs)
        ' The sender must be an AVSource_AudioPlayer; any other source type makes this cast throw
        ' before anything is raised.
        Dim player As Devices.MediaPlayer.Player = CType(sender, Devices.AVMatrixSwitch.AVSource_AudioPlayer).Player
        Dim evt As CTNotificationEvent

        ' Player changes that arrive before the application reports itself initialized are dropped
        ' entirely.
        If svc.GetApplicationInfo.AppInitialized Then
            ' Position ticks go out under the Source category with only Progress; every other
            ' state change uses MetaData.
            If e.StatusChanged <> Devices.MediaPlayer.MediaPlayerStateChangeEnum.SongPositionChange Then
                evt = New CTNotificationEvent(sender.SourceID.Value, LanraLorCategoryEnum.MetaData)
            Else
                evt = New CTNotificationEvent(sender.SourceID.Value, LanraLorCategoryEnum.Source)
            End If
            Select Case e.StatusChanged
                Case Devices.MediaPlayer.MediaPlayerStateChangeEnum.PlayingStatusChange, _
                    Devices.MediaPlayer.MediaPlayerStateChangeEnum.MetaDataChange

                    ' Builds a full now-playing snapshot for the song at the player's current
                    ' index, so playing-status and metadata changes carry the complete state
                    ' rather than just the changed field.
                    Dim NowPlayingItem As NowPlayingMediaItem2 = svc.CreateNowPlayingMediaItemForMediaPlayerSource2(CType(sender, Devices.AVMatrixSwitch.AVSource_AudioPlayer), player.NowPlayingSongIndex)
                    With NowPlayingItem
                        evt.Add("Duration", .Duration)
                        evt.Add("Progress", .Progress)
                        ' PlayerStatus is sent as its numeric enum value in text form, not as its
                        ' name.
                        evt.Add("Status", CInt(player.PlayerStatus).ToString)
                        evt.Add("Controls", .Controls)
                        evt.Add("Shuffle", .ShuffleMode)
                        evt.Add("Repeat", .RepeatMode)
                        evt.Add("LockedByZoneID", .SourceLockedByZoneID)
                        evt.Add("QueueCount", .QueueCount)
                        evt.Add("QueueDuration", .QueueDuration)
                        evt.Add("QueueProgress", .QueueProgress)
                        evt.Add("QueueSongIndex", .QueueSongIndex)

                        ' Blank optional strings are left out, so listeners must treat a missing
                        ' key as "none".
                        If Helper.StringNotNullEmptyOrBlank(.NextSong) Then _
                            evt.Add("NextSong", .NextSong)
                    End With

                    If Not NowPlayingItem.MediaItem Is Nothing Then
                        With NowPlayingItem.MediaItem
                            evt.Add("Flags", .Flags)
                            evt.Add("Id", .ID)
                            If Helper.StringNotNullEmptyOrBlank(.DisplayXML) Then _
                                evt.Add("DisplayXML", .DisplayXML)
                            If Helper.StringNotNullEmptyOrBlank(.Name) Then _
                                evt.Add("Title", .Name)
                            ' Each free-form attribute is added under its own key after the fixed
                            ' keys above, so attribute keys share one namespace with them.
                            For Each att As KeyValueElem In .Attributes
                                evt.Add(att.Key, att.Value)
                            Next
                        End With
                    End If
                Case Devices.MediaPlayer.MediaPlayerStateChangeEnum.SongPositionChange
                    ' Sends only the player's live Progress, without building a now-playing item.
                    evt.Add("Progress", player.Progress)
            End Select
            'Selected events can be used to build a NowPlayingItem on the fly
            If evt.PropertyList.Count > 0 Then
                ' State changes not matched above add no keys, and this check keeps those empty
                ' events from being raised.
                RaiseEvent NotifySystemChanged(evt)
            End If
        End If

    End Sub

    'Change in AV source properties
    Private Sub SourceChangedEventHandler(ByVal sender As Devices.AVMatrixSwitch.AVSource, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
        ' Keyed by the source's ID in the Source category.
        Dim evt As New CTNotificationEvent(sender.SourceID.Value, LanraLorCategoryEnum.Source)
        Dim GetNowPlayItem As Boolean = False
        Select Case e.PropertyName
            Case "Name"
                evt.Add("Name", e.NewValue)
            Case "Source Type"
                evt.Add("Reload", True)
            ' Spaces are stripped to form the key, e.g. "Source Volume" becomes "SourceVolume" and
            ' "Input Gain" becomes "InputGain".
            Case "Input Gain", "Source Volume Enable", "Source Mute", "Source Volume", "Source Balance"
                evt.Add(e.PropertyName.Replace(" ", ""), e.NewValue)
            Case "InternetRadioMode"
                evt.Add("iNetRadio", e.NewValue)
            ' This case and the next one add nothing, so a change that only touches these
            ' properties leaves the event empty and nothing is raised.
            Case "IP Address", "TCP Command Port", "TCP Streaming Port", "Connection Status", "Audio Device", "Audio Speakers", "Enable Speaker Selection", _
            "Tuner Software Version", "Tuner RS232 Version", "Tuner DAB Version", "Barix Serial Port", "SerialPort", "Barix IP Address", "SerialPortStatus", "Tuner ID", "Baud", "Tuner Power"
                'These are configuration values that should be handled with reload zone info event
            Case "Station Preset Bank", "Station Preset", "Mono or Stereo", "Enable DAB", "Enable XM", "Enable Sirius"
                'These properties are not sent
            Case "Station Setting"
                ' Changes to setting, description, title, artist or category also attach the
                ' tuner's DisplayXML below.
                GetNowPlayItem = True
                evt.Add("Setting", e.NewValue)
                ' Assumes the sender is an AVSource_Tuner; Type carries the tuner's current
                ' station band value.
                evt.Add("Type", CType(sender, Devices.AVMatrixSwitch.AVSource_Tuner).StationBand.Value)
            Case "Station Artwork"
                evt.Add("ArtworkID", e.NewValue)
            Case "Station Description"
                GetNowPlayItem = True
                evt.Add("Description", e.NewValue)
            Case "Station Channel Info"
                evt.Add("ChannelInfo", e.NewValue)
            Case "Station Title"
                GetNowPlayItem = True
                evt.Add("Title", e.NewValue)
            Case "Station Artist"
                GetNowPlayItem = True
                evt.Add("Artists", e.NewValue)
            Case "Station Album"
                evt.Add("Album", e.NewValue)
            Case "Station Category"
                GetNowPlayItem = True
                evt.Add("Genres", e.NewValue)
            Case "Station Band"
                evt.Add("Band", e.NewValue) 'not really necessary - will be handled by other properties

        End Select

        If GetNowPlayItem Then
            ' Rebuilt from the tuner's current state. When this returns Nothing, DisplayXML is
            ' skipped but the property key added above is still sent.
            Dim NowPlayingItem As NowPlayingMediaItem2 = svc.CreateNowPlayingMediaItemForTunerSource2(CType(sender, Devices.AVMatrixSwitch.AVSource_Tuner))
            If NowPlayingItem IsNot Nothing Then
                evt.Add("DisplayXML", NowPlayingItem.MediaItem.DisplayXML)
            End If
        End If


        ' Property names not listed above fall through every case, leaving the event empty, so
        ' nothing is raised.
        If evt.PropertyList.Count > 0 Then
            RaiseEvent NotifySystemChanged(evt)
        End If
    End Sub

    'Event called when a zone group parameter changes
    Public Sub MultiZoneGroupChangedEventHandler(ByVal sender As Devices.AVMatrixSwitch.MultiZoneGroup, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
        ' Adding 1000 moves group IDs out of the zone ID range while keeping the Zone category,
        ' e.g. group 3 is reported as ID 1003.
        Dim evt As New CTNotificationEvent(sender.ZoneGroupID.Value + 1000, LanraLorCategoryEnum.Zone)   'group id starts with 1000 to differentiate from zone id

        Select Case e.PropertyName
            Case "Power"
                evt.Add("Power", e.NewValue)
            Case "Volume"
                evt.Add("Volume", e.NewValue)
            Case "Input Source"
                evt.Add("Source", e.NewValue)
            Case "Muted"
                evt.Add("Mute", e.NewValue)
            Case "Sleep Delay"
                evt.Add("SleepDelay", e.NewValue)
            Case "Lock"
                evt.Add("Lock", e.NewValue)
            ' Any other group property adds nothing and is therefore not raised.
            Case Else
                'Do nothing

        End Select

        'Selected events can be used to build a NowPlayingItem on the fly
        If evt.PropertyList.Count > 0 Then
            RaiseEvent NotifySystemChanged(evt)
        End If

    End Sub

    'Event called when a zone parameter changes
    Public Sub ZoneChangedEventHandler(ByVal sender As Devices.AVMatrixSwitch.AVZone, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
        ' Keyed by the zone's own ID, unshifted, in the Zone category shared with groups.
        Dim evt As New CTNotificationEvent(sender.ZoneID.Value, LanraLorCategoryEnum.Zone)

        Select Case e.PropertyName
            Case "Name"
                evt.Add("Name", e.NewValue)
            Case "Power"
                evt.Add("Power", e.NewValue)
            Case "Hide Zone"
                evt.Add("Hidden", e.NewValue)
            Case "Volume"
                evt.Add("Volume", e.NewValue)
            Case "Input Source"
                evt.Add("Source", e.NewValue)
            Case "Balance", "Bass", "Treble", "Loudness", "DND", "Lock", "Master"
                ' These names are already single words, so the property name is used unchanged as
                ' the key.
                evt.Add(e.PropertyName, e.NewValue)
            Case "Muted"
                evt.Add("Mute", e.NewValue)
            Case "Enable Party Mode"
                evt.Add("Party", e.NewValue)
            Case "Sleep Delay"
                evt.Add("SleepDelay", e.NewValue)
            Case "Sources Enabled"
                evt.Add("SourcesEnabled", e.NewValue)
            Case "Turn On Volume", "Max Volume", "Volume Reset", "Page Volume"
                ' Spaces are stripped, e.g. "Turn On Volume" becomes "TurnOnVolume" and "Page
                ' Volume" becomes "PageVolume".
                evt.Add(e.PropertyName.Replace(" ", ""), e.NewValue)
            Case "PageOrMute Zone Enable"
                evt.Add("EnableMuteOrPage", e.NewValue)
        End Select

        'Selected events can be used to build a NowPlayingItem on the fly
        If evt.PropertyList.Count > 0 Then
            ' Unlisted zone properties leave the event empty and are suppressed here.
            RaiseEvent NotifySystemChanged(evt)
        End If

    End Sub
End Class
