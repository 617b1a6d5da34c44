Imports System.ServiceModel
Imports LanraLor
Imports Remote.MusicServices
Imports System.Collections.Generic
Imports Devices.BaseObjects
Imports Devices.WMPInterface
Imports Remote
Imports Devices
Imports Devices.AVMatrixSwitch
Imports System.Threading
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging


<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)> _
Partial Public Class SystemSvc
    Implements ISystemSvc

    ''' <summary>
    ''' Reported to clients through the WebServicesVersion field of the shared ApplicationInfo,
    ''' which the constructor fills in.
    ''' </summary>
    Private Const WebServicesVersion As String = "5.1"
    ''' <summary>
    ''' Splits the single ZoneID space that clients use: values below 1000 index a zone directly,
    ''' and values from 1000 up name zone group (value − 1000), so group 3 travels as 1003. Every
    ''' zone and group dispatch in this class, and the ZoneID that group snapshots report, depends
    ''' on this constant.
    ''' </summary>
    Private Const ZoneGroupOffset As Integer = 1000

    ''' <summary>
    ''' Cached system description handed out by GetSystemInfo. It is built on the first request and
    ''' rebuilt whenever the matrix raises a change or settings event.
    ''' </summary>
    Private Shared sysInfo As SystemInfo = Nothing
    ''' <summary>
    ''' Single ApplicationInfo object shared by every instance. The constructor and
    ''' AppStatusNotificationHandler update its fields in place, and GetApplicationInfo returns this
    ''' same object to every caller.
    ''' </summary>
    Private Shared appInfo As New ApplicationInfo()
    ''' <summary>
    ''' Shared media-navigation object exposed through the Music property; browse, search, play and
    ''' cover-art-by-ID requests go through it.
    ''' </summary>
    Private Shared _music As New MediaServicesNavigation
    ''' <summary>
    ''' Shared playlist store behind the playlist get, save, update and delete operations.
    ''' </summary>
    Private Shared CynenixPlaylists As New CTPlaylists()
    ''' <summary>
    ''' Holds the events object, and while it is Nothing it also marks that the once-per-process
    ''' setup in the constructor has not yet run.
    ''' </summary>
    Private Shared SysEvents As SystemEvents = Nothing
    Private Shared NotifyMgr As NotificationManager = Nothing
    ''' <summary>
    ''' Created on first use by GetMusicServicesManager and reused afterwards.
    ''' </summary>
    Private Shared _MusicServicesMgr As MSManager = Nothing
    ''' <summary>
    ''' Gate read by IsAppReadyAndLicenseValid: while False, every guarded operation returns
    ''' Nothing, zero or an empty result, or does nothing. It is set from the application status at
    ''' construction and again on each status notification.
    ''' </summary>
    Private Shared IsInitialized As Boolean = False
    ''' <summary>
    ''' Overridden by the SortZonesByName app setting. GetAllZonesInfo uses it only when the matrix
    ''' is not custom sorted.
    ''' </summary>
    Private Shared SortZonesByName As Boolean = True
    ''' <summary>
    ''' Milliseconds GetImageFromURL waits for a URL image to finish caching. The constructor
    ''' converts the seconds-based app setting, so a setting of 3 gives 3000.
    ''' </summary>
    Private Shared MaxWaitForImageDownload As Integer = 5000
    ''' <summary>
    ''' Image that GetDefaultImage loads whenever no artwork can be found; the NoCoverArtPath app
    ''' setting replaces it.
    ''' </summary>
    Private Shared NoCoverArtPath As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\dordaLix\LanraLor2\Images\NoCoverArt.jpg"

    ''' <summary>
    ''' Runs for each instance. The shared setup inside the first guard runs only while SysEvents is
    ''' still Nothing, so normally once per process. The constructor then snapshots the application
    ''' status into appInfo and attaches this instance's handlers to the shared matrix and status
    ''' events.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Any exception here is swallowed, such as one from a setting that CBool or CInt cannot
        ' convert. That setting and every one read after it keep their defaults, and because
        ' SysEvents is already assigned the block is not attempted again by later instances.
        Try
            If (SysEvents Is Nothing) Then
                SysEvents = New SystemEvents(Me)
                NotifyMgr = New NotificationManager

                If Not System.Configuration.ConfigurationManager.AppSettings("SortZonesByName") Is Nothing Then
                    SortZonesByName = CBool(System.Configuration.ConfigurationManager.AppSettings("SortZonesByName"))
                End If

                If Not System.Configuration.ConfigurationManager.AppSettings("MaxWaitForImageDownloadInSecs") Is Nothing Then
                    ' The setting is in seconds and the field in milliseconds: "8" becomes 8000,
                    ' which lets GetImageFromURL poll up to 80 times at 100 ms.
                    MaxWaitForImageDownload = CInt(System.Configuration.ConfigurationManager.AppSettings("MaxWaitForImageDownloadInSecs")) * 1000
                End If

                If Not System.Configuration.ConfigurationManager.AppSettings("NoCoverArtPath") Is Nothing Then
                    NoCoverArtPath = CStr(System.Configuration.ConfigurationManager.AppSettings("NoCoverArtPath"))
                End If
            End If
        Catch ex As Exception
        End Try

        ' Copies the status as it stands at this moment. Later changes arrive through
        ' AppStatusNotificationHandler, which keeps IsInitialized and these fields in step.
        With appInfo
            .AppInitialized = AppStatusNotification.NotifyAppStatus.AppInitialized
            ' IsInitialized takes the same value as AppInitialized, so the license gate is already
            ' open at construction if the application finished starting before this instance was
            ' created.
            IsInitialized = AppStatusNotification.NotifyAppStatus.AppInitialized
            .TaskCompleted = AppStatusNotification.NotifyAppStatus.TaskCompleted
            .TaskName = AppStatusNotification.NotifyAppStatus.TaskName
            .TaskProgress = AppStatusNotification.NotifyAppStatus.TaskProgress

            .WebServicesVersion = Me.WebServicesVersion
            ' If the registry key is missing, OpenSubKey returns Nothing and the following
            ' GetValue throws. The exception is swallowed and the version field keeps whatever it
            ' held before.
            Try
                Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\DordaLix\LanraLor")
                .LanraLorVersion = CStr(key.GetValue("Version", "2.80"))
            Catch ex As Exception
            End Try
        End With

        'Register for Callback events
        RemoveHandler Devices.AVMatrixSwitch.CurrentMatrix.NotifyMatrixChanged, AddressOf Me.NotifyMatrixChangedHandler
        ' The RemoveHandler just above removes only a delegate bound to this same instance and
        ' method, so it keeps this instance from being attached twice. Handlers attached by other
        ' instances of the class stay in place, and each pair below follows the same pattern.
        AddHandler Devices.AVMatrixSwitch.CurrentMatrix.NotifyMatrixChanged, AddressOf Me.NotifyMatrixChangedHandler

        RemoveHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.DeviceSettingsChanged, AddressOf Me.NotifyMatrixChangedHandler
        ' Device settings changes reuse NotifyMatrixChangedHandler, so both events rebuild the
        ' cached system info.
        AddHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.DeviceSettingsChanged, AddressOf Me.NotifyMatrixChangedHandler

        RemoveHandler LanraLor.AppStatusNotification.NotifyAppStatus.AppStatusNotification, AddressOf Me.AppStatusNotificationHandler
        AddHandler LanraLor.AppStatusNotification.NotifyAppStatus.AppStatusNotification, AddressOf Me.AppStatusNotificationHandler

        RemoveHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.NotifyWakeupEvent, AddressOf Me.WakeupZoneEventHandler
        ' Wakeup and sleep schedule events from the matrix go to WakeupZoneEventHandler and
        ' SleepEventHandler below.
        AddHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.NotifyWakeupEvent, AddressOf Me.WakeupZoneEventHandler

        RemoveHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.NotifySleepEvent, AddressOf Me.SleepEventHandler
        AddHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.NotifySleepEvent, AddressOf Me.SleepEventHandler

    End Sub

    ''' <summary>
    ''' Shuts down the shared notification manager and calls Close on the RampVolume type. Both are
    ''' shared, so closing from one instance affects all instances.
    ''' </summary>
    Public Sub Close()
        NotifyMgr.Close()
        RampVolume.Close()
    End Sub

    ''' <summary>
    ''' Status callback from the application. It opens or closes the license gate through
    ''' IsInitialized and refreshes the cached appInfo that GetApplicationInfo returns.
    ''' </summary>
    Public Sub AppStatusNotificationHandler(ByVal AppInitialized As Boolean, ByVal TaskCompleted As Boolean, ByVal TaskProgress As Integer, ByVal TaskName As String)

        With appInfo
            IsInitialized = AppInitialized
            .AppInitialized = AppInitialized
            .TaskCompleted = AppStatusNotification.NotifyAppStatus.TaskCompleted
            .TaskName = TaskName
            .TaskProgress = TaskProgress
        End With

    End Sub

    ''' <summary>
    ''' Rebuilds the cached system info from the matrix that raised the event, so the next
    ''' GetSystemInfo call reflects the new counts, ranges and features.
    ''' </summary>
    Public Sub NotifyMatrixChangedHandler(ByVal sender As Devices.AVMatrixSwitch.AVMatrixSwitchBase, ByVal e As System.EventArgs)
        sysInfo = SetupSystemInfo(sender)
    End Sub

    ''' <summary>
    ''' Creates the shared music services manager on first use and reuses it afterwards. It supplies
    ''' now-playing and browse display content, and it locates a music service for rating.
    ''' </summary>
    Private Function GetMusicServicesManager() As MSManager
        If (_MusicServicesMgr Is Nothing) Then
            _MusicServicesMgr = New MSManager()
        End If

        Return _MusicServicesMgr
    End Function

    ''' <summary>
    ''' Builds a fresh SystemInfo for the given matrix from its counts, volume and EQ ranges looked
    ''' up by manufacturer model, a per-model feature value, and optional vendor branding. The local
    ''' variable hides the shared sysInfo field, so nothing is cached here;
    ''' NotifyMatrixChangedHandler and GetSystemInfo store the result.
    ''' </summary>
    Public Function SetupSystemInfo(ByVal matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase) As SystemInfo
        Dim sysInfo As New SystemInfo

        With sysInfo
            .NumberOfSources = matrix.NumberOfSources.Value
            .NumberOfZones = matrix.NumberOfZones.Value
            ' The group count comes from the multi-zone group collection itself, not from a stored
            ' number.
            .NumberOfZoneGroups = matrix.MultiZoneGroups.Count

            .VolumeSettings = New SettingsRange
            ' The volume range is looked up by model number and copied field by field into the
            ' contract's SettingsRange: MinValue to Minimum, MaxValue to Maximum, StepValue to
            ' Increment.
            Dim VolumeSettings As Remote.RangeSettings = MatrixInfo.GetVolumeRange(matrix.ManufacturerModel.Value)
            sysInfo.VolumeSettings.Minimum = VolumeSettings.MinValue
            sysInfo.VolumeSettings.Maximum = VolumeSettings.MaxValue
            sysInfo.VolumeSettings.Increment = VolumeSettings.StepValue

            .EQSettings = New SettingsRange
            ' The EQ range uses the same model lookup. The bass, treble and balance setters check
            ' values against the matrix's EQRangeMin and EQRangeMax instead.
            Dim EQSettings As Remote.RangeSettings = MatrixInfo.GetEQSettingsRange(matrix.ManufacturerModel.Value)
            sysInfo.EQSettings.Minimum = EQSettings.MinValue
            sysInfo.EQSettings.Maximum = EQSettings.MaxValue
            sysInfo.EQSettings.Increment = EQSettings.StepValue

            ' The feature value is chosen by model number. Models 13, 14 and 18 share one value,
            ' and a model number not listed leaves ControllerFeatures at the value a new
            ' SystemInfo starts with.
            Select Case matrix.ManufacturerModel.Value
                Case 19
                    .ControllerFeatures = 8200

                Case 11
                    .ControllerFeatures = 16464

                Case 1
                    .ControllerFeatures = 16465

                Case 0
                    .ControllerFeatures = 16479

                Case 8, 15
                    .ControllerFeatures = 16473

                Case 2, 3, 16, 17
                    .ControllerFeatures = 16463

                Case 13, 14
                    .ControllerFeatures = 17145

                Case 18
                    .ControllerFeatures = 17145

            End Select

            ' Vendor branding is copied only when the customization object yields settings;
            ' otherwise those fields stay at their initial values.
            Dim vc As New Custom.VendorCustomization
            Dim vs As Custom.VendorSettings = vc.Settings
            If (Not vs Is Nothing) Then
                .VendorBrowserBackgroundImageID = vs.VendorBrowserBackgroundImageID
                .VendorBrowserWatermarkImageID = vs.VendorBrowserWatermarkImageID
                .VendorIPhoneBackgroundImageID = vs.VendorIPhoneBackgroundImageID
                .VendorIPhoneDefaultRoomImageID = vs.VendorIPhoneDefaultRoomImageID
                .VendorIPhoneStartupImageID = vs.VendorIPhoneStartupImageID
                .VendorName = vs.VendorName
                .VendorProductName = vs.VendorProductName
                .VendorWebSiteURL = vs.VendorWebSiteURL
            End If

        End With

        Return sysInfo
    End Function

    ''' <summary>
    ''' Snapshots one physical zone into the contract's ZoneInfo, or returns Nothing when no matrix
    ''' is loaded or ZoneID is not below the zone count. Common fields come from AVZone; page,
    ''' power-on and party fields come from model-specific zone subclasses chosen by the matrix's
    ''' model number.
    ''' </summary>
    Private Function SetupZoneInfo(ByVal ZoneID As Integer) As ZoneInfo
        Dim ziz As ZoneInfo = Nothing

        Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix
        If Not (matrix Is Nothing) AndAlso (ZoneID < matrix.NumberOfZones.Value) Then
            Dim z As AVZone = matrix.Zones(ZoneID)
            ziz = New ZoneInfo
            With ziz
                .Balance = z.Balance.Value
                .Bass = z.Bass.Value
                .DND = z.DND.Value
                .Loudness = z.Loudness.Value
                .MasterMode = z.Master.Value
                .KeypadLock = z.Lock.Value
                .Hidden = z.Hide.Value
                .Mute = z.Mute.Value
                .Name = z.DisplayName.Value
                .Power = z.Power.Value
                .SourceID = z.Source.Value
                .Treble = z.Treble.Value
                .Volume = z.Volume.Value
                .MaxVolume = z.MaxVolume.Value
                .ZoneID = z.ZoneID.Value
                ' SleepEnabled and SleepEventSchedule come from the zone itself.
                ' WakeupEventSchedule goes through the public GetZoneWakeupSchedule, which is
                ' license-gated and yields Nothing for an empty schedule.
                .SleepEnabled = z.IsSleepEnabled()
                .SleepEventSchedule = z.SleepEventSchedule()
                .WakeupScheduled = z.IsWakeupScheduled()
                .WakeupEventSchedule = GetZoneWakeupSchedule(ZoneID)
                .EnabledSources = z.SourcesEnabled.Value
                .Location = z.Location.Value
                .LocationSortIndex = z.LocationSortIndex.Value
                .FixedVolume = z.FixedVolumeLevel.Value
                .FixedVolumeEnabled = z.EnableFixedVolume.Value
                ' Fixed volume overrides the zone's own control type: with EnableFixedVolume set,
                ' clients see NonAdjustable whatever VolumeControlType holds.
                If (z.EnableFixedVolume.Value) Then
                    .VolumeControlType = Remote.VolumeControlTypeEnum.NonAdjustable
                Else
                    .VolumeControlType = z.VolumeControlType.Value
                End If

                ' The model number picks the zone subclass each cast targets, so every cast
                ' assumes the matrix built zones of that type for that model; a mismatch raises
                ' InvalidCastException to the caller. Model 19 and models not listed leave the
                ' page, power-on and party fields at their initial values.
                Select Case matrix.ManufacturerModel.Value
                    Case 13, 14, 18
                        ' EnableZonePageMute is converted to an Integer for the contract;
                        ' SetupZoneGroupInfo puts -1 in this same field for groups.
                        .EnableMuteOrPage = CType(CType(z, Devices.AVMatrixSwitch.LanraLorXL_Zone).EnableZonePageMute.Value, Integer)
                        .PowerOnVolume = CType(z, Devices.AVMatrixSwitch.LanraLorXL_Zone).TurnOnVolume.Value
                        .ResetPowerOnVolume = CType(z, Devices.AVMatrixSwitch.LanraLorXL_Zone).ResetVolumeOnPowerOn.Value
                        .PageVolume = CType(z, Devices.AVMatrixSwitch.LanraLorXL_Zone).PageVolume.Value

                    Case 8, 15
                        .PageVolume = CType(z, Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).PageVolume.Value
                        .PowerOnVolume = CType(z, Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).TurnOnVolume.Value
                        .ResetPowerOnVolume = CType(z, Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).VolumeReset.Value

                    Case 2, 3, 9, 16, 17
                        .PartyMode = CType(z, Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).PartyMode.Value
                        'Russound AVR Amps don't support a power-on volume setting. Though if the AVR is powered
                        'a separate power-on volume can be set at the AVR level.
                        .PowerOnVolume = CType(z, Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).TurnOnVolume.Value

                    Case 19

                End Select
            End With
        End If

        Return ziz
    End Function

    ''' <summary>
    ''' Snapshots a zone group as a ZoneInfo, so clients can treat groups and zones alike. Tone,
    ''' DND, loudness, master and hidden fields are fixed defaults, while lock, mute, power, source,
    ''' volume and location come from the group. A Nothing group returns Nothing.
    ''' </summary>
    Private Function SetupZoneGroupInfo(ByVal mzg As Devices.AVMatrixSwitch.MultiZoneGroup) As ZoneInfo
        Dim ziz As ZoneInfo = Nothing

        If Not (mzg Is Nothing) Then
            ziz = New ZoneInfo
            With ziz
                .Balance = 0
                .Bass = 0
                .DND = False
                .Loudness = False
                .MasterMode = False
                .KeypadLock = mzg.Lock.Value
                .Hidden = False
                .Mute = mzg.Mute.Value
                .Name = mzg.DisplayName.Value
                .Power = mzg.Power.Value
                .SourceID = mzg.Source.Value
                .Treble = 0
                .Volume = mzg.Volume.Value
                ' Groups have no separate power-on or page volume, so both fields mirror the
                ' current group volume.
                .PowerOnVolume = .Volume
                .ResetPowerOnVolume = False
                .PageVolume = .Volume
                .Location = mzg.Location.Value
                .LocationSortIndex = mzg.LocationSortIndex.Value
                'Find the max volume of the zones in the zone group
                For i As Integer = 0 To mzg.Zones.Count - 1
                    ' Reports the largest MaxVolume among member zones, starting from the
                    ' ZoneInfo's initial value: members capped at 60 and 80 give 80. Each member's
                    ' ZoneID indexes the matrix's Zones directly.
                    .MaxVolume = Math.Max(.MaxVolume, CurrentMatrix.Matrix.Zones(CType(mzg.Zones(i), MultiZoneGroupItem).ZoneID.Value).MaxVolume.Value)
                Next
                ' Client-facing ID: group 4 becomes 1004, the form that GetZoneInfo, the ZoneGroup
                ' property and the setters expect.
                .ZoneID = mzg.ZoneGroupID.Value + ZoneGroupOffset
                .SleepEnabled = mzg.IsSleepEnabled()
                .SleepEventSchedule = mzg.SleepEventSchedule()
                .WakeupScheduled = mzg.IsWakeupScheduled()
                ' The wakeup schedule and the membership list are fetched through the public
                ' methods that take client-form IDs, so the offset is added here and subtracted
                ' again inside them.
                .WakeupEventSchedule = GetZoneWakeupSchedule(mzg.ZoneGroupID.Value + ZoneGroupOffset)
                .ZoneGroupInfo = Me.GetZoneGroupInfo(mzg.ZoneGroupID.Value + ZoneGroupOffset)
                ' The value -1 in EnabledSources and in EnableMuteOrPage marks an entry as a group
                ' rather than a zone.
                .EnabledSources = -1
                .EnableMuteOrPage = -1

            End With
        End If

        Return ziz
    End Function

    ''' <summary>
    ''' Finds the group whose ID plus the offset equals ZoneID and snapshots it; Nothing when no
    ''' matrix is loaded or nothing matches. The loop does not stop at a match, so with duplicate
    ''' group IDs the last one wins, whereas the ZoneGroup property returns the first.
    ''' </summary>
    Private Function SetupZoneGroupInfo(ByVal ZoneID As Integer)
        Dim ziz As ZoneInfo = Nothing

        Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix()
        If Not (matrix Is Nothing) Then
            For Each mzg As Devices.AVMatrixSwitch.MultiZoneGroup In matrix.MultiZoneGroups

                If ((ZoneID - ZoneGroupOffset) = mzg.ZoneGroupID.Value) Then

                    ziz = SetupZoneGroupInfo(mzg)

                End If
            Next
        End If

        Return ziz
    End Function

    ''' <summary>
    ''' Matrix sleep-timer callback. With RampDownTime configured as 0, the event is left
    ''' uncancelled and the matrix's default handling powers off. Otherwise, including when the
    ''' setting is absent, a RampVolume is started from the current zone or group volume toward 0,
    ''' and the event is cancelled.
    ''' </summary>
    Private Sub SleepEventHandler(ByVal sender As AVMatrixSwitchBase, ByVal e As SleepEventArgs)
        Dim z As AVZone = Nothing
        Dim zg As MultiZoneGroup = Nothing
        Dim zgFound As Boolean = False

        If (System.Configuration.ConfigurationManager.AppSettings("RampDownTime") IsNot Nothing) Then
            ' CDbl treats "0" and "0.0" alike, so both select the matrix's default power-off.
            If (CDbl(System.Configuration.ConfigurationManager.AppSettings("RampDownTime")) = 0) Then
                'do not cancel the event to let default Matrix handling do the power off
                e.Cancel = False
                Exit Sub
            End If
        End If

        System.Diagnostics.Debug.WriteLine("SleepEvent Handler: " & Now.ToLongTimeString)

        ' IDs below the offset are zones, so the zone's current volume starts the ramp; otherwise
        ' the group found by ZoneGroup supplies it.
        If (e.ZoneID < ZoneGroupOffset) Then
            z = Zone(e.ZoneID)
            ' The arguments are the client-facing ID, the starting volume, the target 0 and True;
            ' WakeupZoneEventHandler passes False for its upward ramp.
            Dim rm As New RampVolume(e.ZoneID, z.Volume.Value, 0, True)
        Else
            zg = ZoneGroup(e.ZoneID)
            Dim rm2 As New RampVolume(e.ZoneID, zg.Volume.Value, 0, True)
        End If

        ' Cancelling reports to the raiser that this handler has taken over the sleep.
        e.Cancel = True
    End Sub
    ''' <summary>
    ''' Matrix wakeup callback for a zone or a group. It applies the start volume and powers on, and
    ''' it turns an enabled end time into a SleepDelay in seconds. It then ramps to the schedule's
    ''' volume when that differs from the start volume, switches the source unless the schedule
    ''' holds -1, and loads a playlist onto a media-player source.
    ''' </summary>
    Private Sub WakeupZoneEventHandler(ByVal sender As Devices.AVMatrixSwitch.AVMatrixSwitchBase, ByVal e As Devices.AVMatrixSwitch.WakeupEventArgs)

        '--- Turn on zone and set the volume

        Dim endWakeupDuration As TimeSpan
        Dim z As AVZone = Nothing
        Dim zg As MultiZoneGroup = Nothing
        Dim IsZoneGroup As Boolean = False

        System.Diagnostics.Debug.WriteLine("WakeupZoneEvent handler: " & Now.ToLongTimeString)

        ' From here on exactly one of z and zg is set, and IsZoneGroup records which one.
        If (e.ZoneID < ZoneGroupOffset) Then
            'If wake up for a grouped zone then ignore group and handle the wakeup schedule for the zone. All grouped zones should have
            'the same wakeup schedule (the same source)
            z = Zone(e.ZoneID)
        Else
            zg = ZoneGroup(e.ZoneID)
            IsZoneGroup = True
        End If

        If (IsZoneGroup) Then
            zg.Volume.Value = e.Schedule.StartVolume.Value
            zg.Power.Value = True
        Else
            z.Volume.Value = e.Schedule.StartVolume.Value
            z.Power.Value = True
        End If
        ' The end time matters only when enabled; it becomes an automatic-off delay measured from
        ' the start time.
        If (e.Schedule.EndTimeEnabled.Value) Then
            Dim startTime As New TimeSpan(e.Schedule.StartHour.Value, e.Schedule.StartMinute.Value, 0)
            Dim endTime As New TimeSpan(e.Schedule.EndHour.Value, e.Schedule.EndMinute.Value, 0)
            ' Same-day case: start 06:00 and end 07:30 give 5400 seconds. Equal start and end give
            ' 0, the value SetZoneSleep writes when sleep is disabled.
            If (endTime >= startTime) Then
                'End wakeup time is on the same day
                endWakeupDuration = endTime.Subtract(startTime)
            Else
                Dim oneDay As New TimeSpan(24, 0, 0)
                'End wakeup time is on the next day
                Dim endTimeNextDay As TimeSpan = endTime.Add(oneDay)
                ' Crossing midnight: start 23:30 and end 00:15 give 00:15 + 24 h = 24:15, minus
                ' 23:30 = 45 minutes, so SleepDelay becomes 2700.
                endWakeupDuration = endTimeNextDay.Subtract(startTime)
            End If

            If (IsZoneGroup) Then
                ' CInt rounds TotalSeconds, which is exact here because start and end times hold
                ' whole minutes.
                zg.SleepDelay.Value = CInt(endWakeupDuration.TotalSeconds)
            Else
                z.SleepDelay.Value = CInt(endWakeupDuration.TotalSeconds)
            End If
        End If

        'Turn on zone
        If (IsZoneGroup) Then
            zg.Volume.Value = e.Schedule.StartVolume.Value
        Else
            z.Volume.Value = e.Schedule.StartVolume.Value
        End If
        ' A ramp runs only when the end volume differs; for example, StartVolume 10 and Volume 30
        ' ramp upward from 10 to 30, with a last argument of False where the sleep ramp uses True.
        If (e.Schedule.Volume.Value <> e.Schedule.StartVolume.Value) Then
            'Adjust volume of event
            Dim rv As New RampVolume(e.ZoneID, e.Schedule.StartVolume.Value, e.Schedule.Volume.Value, False)

        End If
        ' A SourceID of -1 keeps whatever source the zone or group already has.
        If (e.Schedule.SourceID.Value <> -1) Then
            If (IsZoneGroup) Then
                zg.Source.Value = e.Schedule.SourceID.Value
            Else
                z.Source.Value = e.Schedule.SourceID.Value
            End If
        End If
        ' A Nothing, empty or blank playlist ID skips playback entirely.
        If (Helper.StringNotNullEmptyOrBlank(e.Schedule.PlayListID.Value)) Then
            'play the playlist on the zone's source (set above, or kept for source ID -1) if the source is a media player
            If (SourceByZoneID(e.ZoneID).IsMediaPlayerDevice()) Then
                Dim ctPlaylists As New CTPlaylists()
                ' The playlist is resolved through a new CTPlaylists object rather than the shared
                ' store. The loaded list is then sent to the player with ReplaceAndPlayNow, which
                ' replaces the queue.
                Dim ldList As List(Of MediaLibrarySelection) = ctPlaylists.PlayLanraLorPlaylist(e.Schedule.PlayListID.Value)
                'send the loaded music to the zone

                CType(SourceByZoneID(e.ZoneID), AVSource_AudioPlayer).Player.AddToNowPlayingList(ldList, Remote.AddToQueueEnum.ReplaceAndPlayNow, True)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts a stored scheduler item into the contract type; Nothing in gives Nothing out. The
    ''' scheduler's Volume becomes the contract's EndVolume, while StartVolume keeps its name.
    ''' </summary>
    Private Function ConvertSchedulerItem2ToWakeupScheduleItem(ByVal item As SchedulerItem2) As WakeupScheduleItem
        Dim wsi As WakeupScheduleItem = Nothing
        If (Not item Is Nothing) Then
            wsi = New WakeupScheduleItem
            With wsi
                .Name = item.DisplayName.Value
                ' the scheduler's Sunday = 1 ... Saturday = 64 to the contract's Monday = 1 ... Sunday = 64
                .DaysOfTheWeek = (item.DaysOfTheWeek.Value >> 1) Or ((item.DaysOfTheWeek.Value And 1) << 6)
                .Enabled = item.Enabled.Value
                .StartTime = New TimeSetting
                .StartTime.Hour = item.StartHour.Value
                .StartTime.Minute = item.StartMinute.Value
                .EnabledEndTime = item.EndTimeEnabled.Value
                .EndTime = New TimeSetting
                .EndTime.Hour = item.EndHour.Value
                .EndTime.Minute = item.EndMinute.Value
                .EndVolume = item.Volume.Value
                .StartVolume = item.StartVolume.Value
                .PlaylistID = item.PlayListID.Value
                .SourceID = item.SourceID.Value

            End With
        End If
        Return wsi
    End Function
    ''' <summary>
    ''' Copies a contract item into an existing scheduler item, for both new and updated items. A
    ''' Nothing wsi leaves si untouched. Without StartTime, only name, days and enabled are written.
    ''' End hour and minute are written only when the end time is enabled and present; otherwise the
    ''' previous values stay.
    ''' </summary>
    Public Sub PopulateWakeupScheduleItemToSchedulerItem2(ByVal wsi As WakeupScheduleItem, ByVal si As SchedulerItem2)
        If Not wsi Is Nothing Then
            With wsi
                ' DisplayName is reached through a cast to BaseDevice.
                CType(si, Devices.BaseObjects.BaseDevice).DisplayName.Value = .Name
                ' the contract's Monday = 1 ... Sunday = 64 to the scheduler's Sunday = 1 ... Saturday = 64
                si.DaysOfTheWeek.Value = ((.DaysOfTheWeek << 1) And 127) Or (.DaysOfTheWeek >> 6)
                si.Enabled.Value = .Enabled
                If Not wsi.StartTime Is Nothing Then
                    si.StartHour.Value = .StartTime.Hour
                    si.StartMinute.Value = .StartTime.Minute
                    si.SourceID.Value = .SourceID
                    si.Volume.Value = .EndVolume
                    si.StartVolume.Value = .StartVolume
                    si.PlayListID.Value = .PlaylistID
                    si.EndTimeEnabled.Value = .EnabledEndTime

                    If (.EnabledEndTime) Then
                        If (Not wsi.EndTime Is Nothing) Then
                            si.EndHour.Value = .EndTime.Hour
                            si.EndMinute.Value = .EndTime.Minute
                        End If
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns the zone's or group's wakeup items in stored order; these positions are the
    ''' ItemIndex values that UpdateWakeupScheduleItem and DeleteZoneWakeupScheduleItem expect. The
    ''' result is Nothing, not an empty list, when the gate is closed, the ID matches nothing, or
    ''' the schedule is empty.
    ''' </summary>
    Public Function GetZoneWakeupSchedule(ByVal ZoneID As Integer) As List(Of WakeupScheduleItem) Implements ISystemSvc.GetZoneWakeupSchedule
        Dim sList As List(Of SchedulerItem2) = Nothing
        Dim wsiList As List(Of WakeupScheduleItem) = Nothing

        If (IsAppReadyAndLicenseValid()) Then
            Dim matrix As AVMatrixSwitchBase = CurrentMatrix.Matrix()


            If (ZoneID < ZoneGroupOffset) Then
                If ((ZoneID >= 0) And (ZoneID < matrix.NumberOfZones.Value)) Then
                    sList = matrix.Zones(ZoneID).WakeupSchedule2
                End If
            Else
                ' As in SetupZoneGroupInfo(Integer), the loop keeps scanning after a match, so a
                ' later duplicate ID would win.
                For Each mzg As MultiZoneGroup In matrix.MultiZoneGroups
                    If ((ZoneID - ZoneGroupOffset) = mzg.ZoneGroupID.Value) Then
                        sList = mzg.WakeupSchedule2
                    End If
                Next
            End If
            If Not (sList Is Nothing) Then
                For Each si As SchedulerItem2 In sList
                    ' The list is created at the first item, which is why an empty schedule yields
                    ' Nothing.
                    If (wsiList Is Nothing) Then
                        wsiList = New List(Of WakeupScheduleItem)
                    End If
                    wsiList.Add(ConvertSchedulerItem2ToWakeupScheduleItem(si))

                Next
            End If

        End If

        Return wsiList
    End Function


    ''' <summary>
    ''' Gate for every guarded operation: True only when the application reports initialized and a
    ''' License object reports valid. The License is a Static local, kept per instance across calls.
    ''' When it reports invalid, it is replaced by a freshly built one and asked again, so each
    ''' failing check retries with a new object.
    ''' </summary>
    Private Function IsAppReadyAndLicenseValid() As Boolean
        Static LicenseInfo As New License.License()
        Dim rVal As Boolean

        If IsInitialized Then
            If (LicenseInfo.IsLicenseValid) Then
                rVal = True
            Else
                LicenseInfo = New License.License()
                rVal = LicenseInfo.IsLicenseValid
            End If
        Else
            rVal = False
        End If

        IsAppReadyAndLicenseValid = rVal

    End Function

    ''' <summary>
    ''' Creates a new scheduler item against the target's container, initializes it and fills it
    ''' from Item. sList serves only to confirm that a zone or group matched; nothing here adds the
    ''' new item to it. Both notifications go out whenever the gate is open, even when no target
    ''' matched.
    ''' </summary>
    Public Sub AddZoneWakeupScheduleItem(ByVal ZoneID As Integer, ByVal Item As WakeupScheduleItem) Implements ISystemSvc.AddZoneWakeupScheduleItem


        If (IsAppReadyAndLicenseValid()) Then
            Dim matrix As AVMatrixSwitchBase = CurrentMatrix.Matrix()
            Dim sList As List(Of SchedulerItem2) = Nothing
            Dim sItemContainer As SchedulerItemContainer2 = Nothing
            If (ZoneID < ZoneGroupOffset) Then
                If ((ZoneID >= 0) And (ZoneID < matrix.NumberOfZones.Value)) Then
                    sList = matrix.Zones(ZoneID).WakeupSchedule2
                    sItemContainer = matrix.Zones(ZoneID).WakeupScheduleContainer2
                End If
            Else
                For Each mzg As MultiZoneGroup In matrix.MultiZoneGroups
                    If ((ZoneID - ZoneGroupOffset) = mzg.ZoneGroupID.Value) Then
                        sList = mzg.WakeupSchedule2
                        sItemContainer = mzg.WakeupScheduleContainer2
                    End If
                Next
            End If

            If Not (sList Is Nothing) Then
                ' Init runs first, so any field it sets is then overwritten by the fields the
                ' populate routine copies.
                Dim si As New SchedulerItem2(sItemContainer)
                si.Init()
                PopulateWakeupScheduleItemToSchedulerItem2(Item, si)
            End If
            matrix.NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If

    End Sub

    ''' <summary>
    ''' Edits an existing item in place; ItemIndex is a position in the list that
    ''' GetZoneWakeupSchedule returns. Out-of-range indexes and unmatched IDs are ignored but still
    ''' trigger both notifications.
    ''' </summary>
    Public Sub UpdateWakeupScheduleItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer, ByVal Item As WakeupScheduleItem) Implements ISystemSvc.UpdateWakeupScheduleItem

        If (IsAppReadyAndLicenseValid()) Then
            Dim matrix As AVMatrixSwitchBase = CurrentMatrix.Matrix()
            Dim sList As List(Of SchedulerItem2) = Nothing
            If (ZoneID < ZoneGroupOffset) Then
                If ((ZoneID >= 0) And (ZoneID < matrix.NumberOfZones.Value)) Then
                    sList = matrix.Zones(ZoneID).WakeupSchedule2
                End If
            Else
                For Each mzg As MultiZoneGroup In matrix.MultiZoneGroups
                    If ((ZoneID - ZoneGroupOffset) = mzg.ZoneGroupID.Value) Then
                        sList = mzg.WakeupSchedule2
                    End If
                Next
            End If

            If Not (sList Is Nothing) Then
                If ((ItemIndex >= 0) And (ItemIndex < sList.Count)) Then
                    Dim si As SchedulerItem2 = sList.Item(ItemIndex)
                    PopulateWakeupScheduleItemToSchedulerItem2(Item, si)
                End If
            End If
            matrix.NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If


    End Sub

    ''' <summary>
    ''' Deletes one wakeup item by position. The item is removed from the root object tree together
    ''' with its children, then from the schedule list. An invalid index or unmatched ID changes
    ''' nothing but still sends both notifications.
    ''' </summary>
    Public Sub DeleteZoneWakeupScheduleItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer) Implements ISystemSvc.DeleteZoneWakeupScheduleItem

        If (IsAppReadyAndLicenseValid()) Then
            Dim matrix As AVMatrixSwitchBase = CurrentMatrix.Matrix()
            Dim sList As List(Of SchedulerItem2) = Nothing
            If (ZoneID < ZoneGroupOffset) Then
                If ((ZoneID >= 0) And (ZoneID < matrix.NumberOfZones.Value)) Then
                    sList = matrix.Zones(ZoneID).WakeupSchedule2
                End If
            Else
                For Each mzg As MultiZoneGroup In matrix.MultiZoneGroups
                    If ((ZoneID - ZoneGroupOffset) = mzg.ZoneGroupID.Value) Then
                        sList = mzg.WakeupSchedule2
                    End If
                Next
            End If

            If Not (sList Is Nothing) Then
                If ((ItemIndex >= 0) And (ItemIndex < sList.Count)) Then
                    Devices.BaseObjects.BaseGlobals.RootObj.RemoveObjectAndChildren(sList.Item(ItemIndex))
                    sList.RemoveAt(ItemIndex)
                End If
            End If
            matrix.NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If

    End Sub

    ''' <summary>
    ''' Renumbers the already sorted list into packed section and row indexes and writes each one
    ''' back to its zone or group. A new section starts whenever Location differs, ignoring case,
    ''' from the previous entry's, and the row restarts at 0. For example, locations "Up", "up",
    ''' "Down" give 0, 1 and 65536 (section 1 &lt;&lt; 16).
    ''' </summary>
    Private Function ReorderSortIndex(ByVal SortedZones As List(Of ZoneInfo)) As List(Of ZoneInfo)

        If (Not SortedZones Is Nothing) Then
            Dim SectionStr As String = ""
            Dim SectionIndex As Integer = -1
            Dim RowIndex As Integer = 0

            For Each zi As ZoneInfo In SortedZones
                If (String.Compare(SectionStr, zi.Location, True) <> 0) Then
                    SectionStr = zi.Location
                    SectionIndex += 1
                    RowIndex = 0

                End If

                ' The section sits in the high 16 bits and the row in the low 16, the layout that
                ' SortIndex unpacks.
                zi.LocationSortIndex = (SectionIndex << 16) + RowIndex
                ' Because of this write-back, every GetAllZonesInfo call rewrites the stored
                ' indexes, and with custom sorting on they become the keys of the next sort.
                ZoneLocationSortIndex(zi.ZoneID) = zi.LocationSortIndex

                RowIndex += 1
            Next
        End If

        Return SortedZones
    End Function

    ''' <summary>
    ''' Lists all zones, then all groups, sorts them and renumbers their location indexes. Custom
    ''' order by stored sort index takes precedence over name order; with neither, matrix order
    ''' stays. When the gate is closed or no matrix is loaded, the result is an empty list, not
    ''' Nothing.
    ''' </summary>
    Public Function GetAllZonesInfo() As List(Of ZoneInfo) Implements ISystemSvc.GetAllZonesInfo
        Dim ziList As New List(Of ZoneInfo)

        If (IsAppReadyAndLicenseValid()) Then
            ' The loop bound is the same count that SetupZoneInfo checks against, so each index
            ' passes its range check.
            If Not CurrentMatrix.Matrix Is Nothing Then
                For i As Integer = 0 To CurrentMatrix.Matrix.NumberOfZones.Value - 1
                    ziList.Add(SetupZoneInfo(i))
                Next

                For Each mzg As Devices.AVMatrixSwitch.MultiZoneGroup In CurrentMatrix.Matrix.MultiZoneGroups
                    ziList.Add(SetupZoneGroupInfo(mzg))
                Next

                ' Name order through CompareZones puts zones before groups, while stored-index
                ' order interleaves them by their packed index.
                If (CurrentMatrix.Matrix.ZonesCustomSorted.Value) Then
                    ziList.Sort(New CompareZonesBySortIndex())
                ElseIf (SortZonesByName = True) Then
                    ziList.Sort(New CompareZones())
                End If
            End If
        End If

        ' ReorderSortIndex also receives the empty list and returns it unchanged.
        Return ReorderSortIndex(ziList)
    End Function

    ''' <summary>
    ''' Fills license validity, the last notification packet ID, the session ID and the dock state
    ''' into the shared appInfo, then returns that shared object. A new License is built on each
    ''' call, separate from the gate's cached one. Exceptions are swallowed, so callers still get
    ''' appInfo with whichever fields were set.
    ''' </summary>
    Public Function GetApplicationInfo() As ApplicationInfo Implements ISystemSvc.GetApplicationInfo
        Try
            With appInfo
                Dim objLicense As License.License = New License.License()

                .LicenseValid = objLicense.IsLicenseValid

                .LastChangeEventID = NotificationManager.PacketID
                .SessionID = ApplicationGlobals.Globals.glbSessionID
                If (Not Devices.iPod.Globals.glbiPod Is Nothing) Then
                    .iPodDevicesDocked = Devices.iPod.Globals.glbiPod.iPodDocked
                Else
                    .iPodDevicesDocked = False
                End If
            End With
        Catch ex As Exception

        End Try

        Return appInfo
    End Function

    ''' <summary>
    ''' Returns the cached SystemInfo, building it on the first call; after that, only
    ''' NotifyMatrixChangedHandler rebuilds it. Returns Nothing while the gate is closed.
    ''' </summary>
    Public Function GetSystemInfo() As SystemInfo Implements ISystemSvc.GetSystemInfo
        If (IsAppReadyAndLicenseValid()) Then
            If (sysInfo Is Nothing) Then
                sysInfo = SetupSystemInfo(CurrentMatrix.Matrix)
            End If

            Return sysInfo
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Dispatches on the offset: 5 selects zone 5 and 1002 the group with ID 2. A zone ID at or
    ''' past the zone count, or a group ID that matches nothing, yields Nothing.
    ''' </summary>
    Public Function GetZoneInfo(ByVal ZoneID As Integer) As ZoneInfo Implements ISystemSvc.GetZoneInfo

        If (IsAppReadyAndLicenseValid()) Then
            If ZoneID < ZoneGroupOffset Then
                Return SetupZoneInfo(ZoneID)
            Else
                Return SetupZoneGroupInfo(ZoneID)
            End If
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The tone setters share one pattern. They act on zones only, and the value must lie within
    ''' EQRangeMin to EQRangeMax inclusive; anything else is silently ignored. The configuration
    ''' notification goes out whenever the gate is open, also for group IDs and rejected values.
    ''' </summary>
    Public Sub SetZoneBalance(ByVal ZoneID As Integer, ByVal Balance As Integer) Implements ISystemSvc.SetZoneBalance

        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    If ((Balance >= CurrentMatrix.Matrix.EQRangeMin) And (Balance <= CurrentMatrix.Matrix.EQRangeMax)) Then
                        z.Balance.Value = Balance
                    End If
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If

    End Sub

    ''' <summary>
    ''' Same rule as balance: the value is checked against the matrix EQ limits, and group IDs are
    ''' ignored.
    ''' </summary>
    Public Sub SetZoneBass(ByVal ZoneID As Integer, ByVal Bass As Integer) Implements ISystemSvc.SetZoneBass

        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    If ((Bass >= CurrentMatrix.Matrix.EQRangeMin) And (Bass <= CurrentMatrix.Matrix.EQRangeMax)) Then
                        z.Bass.Value = Bass
                    End If
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If

    End Sub

    ''' <summary>
    ''' Zones only; a group ID changes nothing but still triggers the notification.
    ''' </summary>
    Public Sub SetZoneDND(ByVal ZoneID As Integer, ByVal DND As Boolean) Implements ISystemSvc.SetZoneDND
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    z.DND.Value = DND
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Zones only; group snapshots report Hidden as False.
    ''' </summary>
    Public Sub SetZoneHidden(ByVal ZoneID As Integer, ByVal Hidden As Boolean) Implements ISystemSvc.SetZoneHidden
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    z.Hide.Value = Hidden
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Applies to zones and groups alike; an unknown ID of either kind changes nothing.
    ''' </summary>
    Public Sub SetZoneKeypadLock(ByVal ZoneID As Integer, ByVal KeypadLock As Boolean) Implements ISystemSvc.SetZoneKeypadLock
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    z.Lock.Value = KeypadLock
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If Not (zg Is Nothing) Then
                    zg.Lock.Value = KeypadLock
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Zones only; group snapshots report Loudness as False.
    ''' </summary>
    Public Sub SetZoneLoudness(ByVal ZoneID As Integer, ByVal Loudness As Boolean) Implements ISystemSvc.SetZoneLoudness
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    z.Loudness.Value = Loudness
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Zones only; group snapshots report MasterMode as False.
    ''' </summary>
    Public Sub SetZoneMasterMode(ByVal ZoneID As Integer, ByVal MasterMode As Boolean) Implements ISystemSvc.SetZoneMasterMode
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    z.Master.Value = MasterMode
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Resolves the ID through the Zone or ZoneGroup property and applies to either.
    ''' </summary>
    Public Sub SetZoneMute(ByVal ZoneID As Integer, ByVal Mute As Boolean) Implements ISystemSvc.SetZoneMute
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    z.Mute.Value = Mute
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If Not (zg Is Nothing) Then
                    zg.Mute.Value = Mute
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads or writes a zone's or group's Location by client-facing ID. The getter returns -1 when
    ''' nothing matches, and the setter converts with CStr. Declared without a type, the property is
    ''' Object.
    ''' </summary>
    Private Property ZoneLocation(ByVal ZoneID As Integer)
        Get
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    Return z.Location.Value
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If Not (zg Is Nothing) Then
                    Return zg.Location.Value
                End If
            End If

            Return -1
        End Get

        Set(ByVal value)
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    z.Location.Value = CStr(value)
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If Not (zg Is Nothing) Then
                    zg.Location.Value = CStr(value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same dispatch for the packed sort index, with -1 for no match. SortIndex unpacks -1 into
    ''' Section -1 and Row 65535 and packs that back to -1, which is how MoveLocationForZones
    ''' detects the case.
    ''' </summary>
    Private Property ZoneLocationSortIndex(ByVal ZoneID As Integer)
        Get
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    Return z.LocationSortIndex.Value
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If Not (zg Is Nothing) Then
                    Return zg.LocationSortIndex.Value
                End If
            End If

            Return -1

        End Get
        Set(ByVal value)

            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    z.LocationSortIndex.Value = CInt(value)
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If Not (zg Is Nothing) Then
                    zg.LocationSortIndex.Value = CInt(value)
                End If
            End If
        End Set

    End Property

    ''' <summary>
    ''' Groups the current zone list by section. ReorderSortIndex numbers sections 0, 1, 2 and so on
    ''' in list order, so each entry belongs either to the last list or to a new one at index
    ''' SortTree.Count. The tree is empty when the gate is closed.
    ''' </summary>
    Public Function CreateLocationSortIndexTree() As List(Of List(Of ZoneInfo))

        Dim SortTree As New List(Of List(Of ZoneInfo))
        Dim zoneList As List(Of ZoneInfo) = GetAllZonesInfo()

        For Each z As ZoneInfo In zoneList
            Dim si As SortIndex = New SortIndex(z.LocationSortIndex)
            If (si.Section >= SortTree.Count) Then
                SortTree.Add(New List(Of ZoneInfo))
            End If

            SortTree(si.Section).Add(z)
        Next


        Return SortTree
    End Function

    ''' <summary>
    ''' Moves a whole location section, meaning every zone and group sharing the target's Location,
    ''' to a new position and renumbers. Custom sorting is switched on first, so the tree comes from
    ''' stored-index order instead of names. The zone's index is read after the tree is built, so it
    ''' matches the numbering GetAllZonesInfo has just written.
    ''' </summary>
    Public Sub MoveLocationForZones(ByVal ZoneID As Integer, ByVal NewSectionIndex As Integer) Implements ISystemSvc.MoveLocationForZones
        If (IsAppReadyAndLicenseValid()) Then
            'Move our zone to the end of the sort tree.

            CurrentMatrix.Matrix.ZonesCustomSorted.Value = True

            Dim SortTree As List(Of List(Of ZoneInfo)) = CreateLocationSortIndexTree()
            Dim currentSortIndex As New SortIndex(CType(ZoneLocationSortIndex(ZoneID), Integer))

            If (currentSortIndex.Value <> -1) Then

                ' Example: with sections [A, B, C, D] and the zone in B (section 1),
                ' NewSectionIndex 3 first removes B, leaving [A, C, D]. Since 3 ≥ 1 the index
                ' becomes 2, giving [A, C, B, D]. NewSectionIndex -1 appends instead.
                Dim SectionList As List(Of ZoneInfo) = SortTree.Item(currentSortIndex.Section) 'get zone
                SortTree.RemoveAt(currentSortIndex.Section)

                If (NewSectionIndex = -1) Then
                    'Add zone to end of sort tree.
                    SortTree.Add(SectionList)
                Else
                    If (NewSectionIndex >= currentSortIndex.Section) Then
                        'make up for the fact that we just moved the frompos to the end of the sort tree
                        NewSectionIndex = NewSectionIndex - 1
                    End If
                    SortTree.Insert(NewSectionIndex, SectionList)
                End If

                RegenerateLocationSortIndices(SortTree)
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub


    ''' <summary>
    ''' Renames a zone or group. A Nothing or empty name is ignored, but the notification still goes
    ''' out.
    ''' </summary>
    Public Sub SetZoneName(ByVal ZoneID As Integer, ByVal Name As String) Implements ISystemSvc.SetZoneName

        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If ((Not z Is Nothing) AndAlso (Not Name Is Nothing)) Then
                    If (Name.Length > 0) Then
                        z.DisplayName.Value = Name
                    End If
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If ((Not zg Is Nothing) AndAlso (Not Name Is Nothing)) Then
                    If (Name.Length > 0) Then
                        zg.DisplayName.Value = Name
                    End If
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If

    End Sub

    ''' <summary>
    ''' Party mode is set only for the model types listed; for other models and for group IDs the
    ''' call does nothing. The cast assumes those models build zones of that subclass.
    ''' </summary>
    Public Sub SetZonePartyMode(ByVal ZoneID As Integer, ByVal PartyMode As Boolean) Implements ISystemSvc.SetZonePartyMode
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    Select Case CurrentMatrix.Matrix.ManufacturerModel.Value
                        Case AVMatrixSwitch.MatrixTypes.Russound_CAA66, AVMatrixSwitch.MatrixTypes.Russound_CAV_6_6, AVMatrixSwitch.MatrixTypes.Russound_CAM_6_6, AVMatrixSwitch.MatrixTypes.Russound_MCA_C5, AVMatrixSwitch.MatrixTypes.Russound_ACA_E5
                            CType(z, Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).PartyMode.Value = PartyMode
                    End Select
                End If
            End If
        End If
    End Sub

    Public Sub SetZonePower(ByVal ZoneID As Integer, ByVal Power As Boolean) Implements ISystemSvc.SetZonePower
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then

                    z.Power.Value = Power
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If Not (zg Is Nothing) Then
                    zg.Power.Value = Power
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared event, so every subscriber sees virtual presses made through any instance.
    ''' </summary>
    Public Shared Event VirtualKeypadPress(ByVal sender As BaseObject, ByVal e As KeypadEventArgs)
    ''' <summary>
    ''' Raises VirtualKeypadPress first, carrying the zone's current source. Then, for models that
    ''' accept keypad messages, the button is forwarded to the hardware; for other models only the
    ''' event is raised. Group IDs are ignored.
    ''' </summary>
    Public Sub SimulateKeypadPress(ByVal ZoneID As Integer, ByVal KeypadCode As Integer) Implements ISystemSvc.SimulateKeypadPress
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    If (Not CurrentMatrix.Matrix Is Nothing) Then

                        RaiseEvent VirtualKeypadPress(CurrentMatrix.Matrix, New KeypadEventArgs(ZoneID, CurrentMatrix.Matrix.Zones(ZoneID).Source.Value, CType(KeypadCode, Remote.AVKeypadButtons)))

                        Select Case CurrentMatrix.Matrix.ManufacturerModel.Value
                            Case AVMatrixSwitch.MatrixTypes.Russound_CAA66, _
                                    AVMatrixSwitch.MatrixTypes.Russound_MCA_C5, _
                                    AVMatrixSwitch.MatrixTypes.Russound_ACA_E5

                                CType(CurrentMatrix.Matrix, Devices.AVMatrixSwitch.Russound_CAV_6_6).SendKeypadMessage(ZoneID, CType(KeypadCode, Remote.AVKeypadButtons))

                            Case AVMatrixSwitch.MatrixTypes.Russound_CAV_6_6, _
                                    AVMatrixSwitch.MatrixTypes.Russound_CAM_6_6

                                CType(CurrentMatrix.Matrix, Devices.AVMatrixSwitch.Russound_CAV_6_6).SendKeypadMessage(ZoneID, CType(KeypadCode, Remote.AVKeypadButtons))

                            Case AVMatrixSwitch.MatrixTypes.NUVO_Essentia_E6G, _
                                    AVMatrixSwitch.MatrixTypes.NUVO_Grand_Concerto

                                CType(CurrentMatrix.Matrix, Devices.AVMatrixSwitch.NUVO_Grand_Concerto).SendKeypadMessage(ZoneID, CType(KeypadCode, Remote.AVKeypadButtons))

                        End Select

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' EnableSleep False writes 0, the same delay the wakeup handler produces for equal start and
    ''' end times. SleepDelay counts seconds, as the wakeup handler's TotalSeconds conversion shows.
    ''' </summary>
    Public Sub SetZoneSleep(ByVal ZoneID As Integer, ByVal EnableSleep As Boolean, ByVal SleepDelay As Integer) Implements ISystemSvc.SetZoneSleep
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    If (EnableSleep) Then
                        z.SleepDelay.Value = SleepDelay
                    Else
                        z.SleepDelay.Value = 0
                    End If
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If Not (zg Is Nothing) Then
                    If (EnableSleep) Then
                        zg.SleepDelay.Value = SleepDelay
                    Else
                        zg.SleepDelay.Value = 0
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' SourceID must be 0 to source count − 1; out-of-range values are ignored. Zones and groups
    ''' are both handled.
    ''' </summary>
    Public Sub SetZoneSource(ByVal ZoneID As Integer, ByVal SourceID As Integer) Implements ISystemSvc.SetZoneSource
        If (IsAppReadyAndLicenseValid()) Then
            If ((SourceID >= 0) And (SourceID < CurrentMatrix.Matrix.NumberOfSources.Value)) Then
                If (ZoneID < ZoneGroupOffset) Then
                    Dim z As AVZone = Zone(ZoneID)
                    If Not (z Is Nothing) Then
                        z.Source.Value = SourceID
                    End If
                Else
                    Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                    If Not (zg Is Nothing) Then
                        zg.Source.Value = SourceID
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the model types listed carry the page/mute flag; SetupZoneInfo reads it back as
    ''' EnableMuteOrPage.
    ''' </summary>
    Public Sub SetZoneEnableExtMuteOrPage(ByVal ZoneID As Integer, ByVal Enable As Boolean) Implements ISystemSvc.SetZoneEnableExtMuteOrPage
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    Select Case CurrentMatrix.Matrix.ManufacturerModel.Value
                        Case AVMatrixSwitch.MatrixTypes.LanraLorXLe_Matrix, AVMatrixSwitch.MatrixTypes.LanraLorXLi_Matrix, AVMatrixSwitch.MatrixTypes.LanraLorDemo_Matrix
                            CType(z, Devices.AVMatrixSwitch.LanraLorXL_Zone).EnableZonePageMute.Value = Enable
                    End Select
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Zones only; a group snapshot reports the largest MaxVolume among its members.
    ''' </summary>
    Public Sub SetZoneMaxVolume(ByVal ZoneID As Integer, ByVal MaxVolume As Integer) Implements ISystemSvc.SetZoneMaxVolume
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    z.MaxVolume.Value = MaxVolume
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub


    ''' <summary>
    ''' Only the two model families listed carry a page volume; for other models the call changes
    ''' nothing.
    ''' </summary>
    Public Sub SetZonePageVolume(ByVal ZoneID As Integer, ByVal PageVolume As Integer) Implements ISystemSvc.SetZonePageVolume
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    Select Case CurrentMatrix.Matrix.ManufacturerModel.Value
                        Case AVMatrixSwitch.MatrixTypes.LanraLorXLe_Matrix, AVMatrixSwitch.MatrixTypes.LanraLorXLi_Matrix, AVMatrixSwitch.MatrixTypes.LanraLorDemo_Matrix
                            CType(z, Devices.AVMatrixSwitch.LanraLorXL_Zone).PageVolume.Value = PageVolume

                        Case AVMatrixSwitch.MatrixTypes.NUVO_Grand_Concerto, AVMatrixSwitch.MatrixTypes.NUVO_Essentia_E6G
                            CType(z, Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).PageVolume.Value = PageVolume

                    End Select
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub
    ''' <summary>
    ''' Three model families carry a power-on volume, each through its own zone subclass;
    ''' SetupZoneInfo reads the value back from the same properties.
    ''' </summary>
    Public Sub SetZonePowerOnVolume(ByVal ZoneID As Integer, ByVal PowerOnVolume As Integer) Implements ISystemSvc.SetZonePowerOnVolume
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    Select Case CurrentMatrix.Matrix.ManufacturerModel.Value
                        Case AVMatrixSwitch.MatrixTypes.LanraLorXLe_Matrix, AVMatrixSwitch.MatrixTypes.LanraLorXLi_Matrix, AVMatrixSwitch.MatrixTypes.LanraLorDemo_Matrix
                            CType(z, Devices.AVMatrixSwitch.LanraLorXL_Zone).TurnOnVolume.Value = PowerOnVolume

                        Case AVMatrixSwitch.MatrixTypes.NUVO_Grand_Concerto, AVMatrixSwitch.MatrixTypes.NUVO_Essentia_E6G
                            CType(z, Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).TurnOnVolume.Value = PowerOnVolume

                        Case AVMatrixSwitch.MatrixTypes.Russound_CAA66, AVMatrixSwitch.MatrixTypes.Russound_CAV_6_6, AVMatrixSwitch.MatrixTypes.Russound_CAM_6_6, AVMatrixSwitch.MatrixTypes.Russound_MCA_C5, AVMatrixSwitch.MatrixTypes.Russound_ACA_E5
                            CType(z, Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).TurnOnVolume.Value = PowerOnVolume
                    End Select
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Only two model families store the reset flag, under different property names.
    ''' </summary>
    Public Sub SetZoneResetVolumeOnPower(ByVal ZoneID As Integer, ByVal ResetVolumeOnPower As Boolean) Implements ISystemSvc.SetZoneResetVolumeOnPower
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    Select Case CurrentMatrix.Matrix.ManufacturerModel.Value
                        Case AVMatrixSwitch.MatrixTypes.LanraLorXLe_Matrix, AVMatrixSwitch.MatrixTypes.LanraLorXLi_Matrix, AVMatrixSwitch.MatrixTypes.LanraLorDemo_Matrix
                            CType(z, Devices.AVMatrixSwitch.LanraLorXL_Zone).ResetVolumeOnPowerOn.Value = ResetVolumeOnPower

                        Case AVMatrixSwitch.MatrixTypes.NUVO_Grand_Concerto, AVMatrixSwitch.MatrixTypes.NUVO_Essentia_E6G
                            CType(z, Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).VolumeReset.Value = ResetVolumeOnPower
                    End Select
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Stored as given; group snapshots report -1 for this field.
    ''' </summary>
    Public Sub SetZoneSourcesEnabled(ByVal ZoneID As Integer, ByVal SourcesEnabled As Integer) Implements ISystemSvc.SetZoneSourcesEnabled
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    z.SourcesEnabled.Value = SourcesEnabled
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Same EQ range rule as bass and balance.
    ''' </summary>
    Public Sub SetZoneTreble(ByVal ZoneID As Integer, ByVal Treble As Integer) Implements ISystemSvc.SetZoneTreble
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    If ((Treble >= CurrentMatrix.Matrix.EQRangeMin) And (Treble <= CurrentMatrix.Matrix.EQRangeMax)) Then
                        z.Treble.Value = Treble
                    End If
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Zones change one volume step per invocation: +3 calls VolumeUp three times, and -2 loops
    ''' from -2 to -1 and calls VolumeDown twice; 0 does nothing. Groups hand the whole amount to
    ''' AdjustVolume.
    ''' </summary>
    Public Sub AdjustZoneVolume(ByVal ZoneID As Integer, ByVal AdjustVolumeBy As Integer) Implements ISystemSvc.AdjustZoneVolume
        If (IsAppReadyAndLicenseValid()) Then
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    If (AdjustVolumeBy > 0) Then
                        For i As Integer = 1 To AdjustVolumeBy
                            z.VolumeUp.Invoke(ChangedByEnum.Program)
                        Next
                    ElseIf (AdjustVolumeBy < 0) Then
                        For i As Integer = AdjustVolumeBy To -1
                            z.VolumeDown.Invoke(ChangedByEnum.Program)
                        Next

                    End If
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If Not (zg Is Nothing) Then
                    zg.AdjustVolume(AdjustVolumeBy)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The value must lie within VolumeRangeMin to VolumeRangeMax inclusive; group IDs are ignored.
    ''' </summary>
    Public Sub SetZoneFixedVolume(ByVal ZoneID As Integer, ByVal FixedVolume As Integer) Implements ISystemSvc.SetZoneFixedVolume
        If (IsAppReadyAndLicenseValid()) Then
            If ((FixedVolume >= CurrentMatrix.Matrix.VolumeRangeMin) And (FixedVolume <= CurrentMatrix.Matrix.VolumeRangeMax)) Then
                If (ZoneID < ZoneGroupOffset) Then
                    Dim z As AVZone = Zone(ZoneID)
                    If Not (z Is Nothing) Then
                        z.FixedVolumeLevel.Value = FixedVolume
                    End If
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Same range rule as fixed volume, except that groups are accepted too.
    ''' </summary>
    Public Sub SetZoneVolume(ByVal ZoneID As Integer, ByVal Volume As Integer) Implements ISystemSvc.SetZoneVolume
        If (IsAppReadyAndLicenseValid()) Then
            If ((Volume >= CurrentMatrix.Matrix.VolumeRangeMin) And (Volume <= CurrentMatrix.Matrix.VolumeRangeMax)) Then
                If (ZoneID < ZoneGroupOffset) Then
                    Dim z As AVZone = Zone(ZoneID)
                    If Not (z Is Nothing) Then
                        z.Volume.Value = Volume
                    End If
                Else
                    Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                    If Not (zg Is Nothing) Then
                        zg.Volume.Value = Volume
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the collection ID straight to the media navigation object.
    ''' </summary>
    Public Sub EjectDevice(ByVal CollectionID As String) Implements ISystemSvc.EjectDevice
        If (IsAppReadyAndLicenseValid()) Then
            Music.EjectDevice(CollectionID)

        End If
    End Sub

    ''' <summary>
    ''' ZoneGroupID arrives in client form, and the offset is removed for the matrix lookup: 1003
    ''' becomes group 3. The item's zone is given by its plain zone ID.
    ''' </summary>
    Public Sub AddZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal Item As ZoneGroupItem) Implements ISystemSvc.AddZoneGroupItem
        If (IsAppReadyAndLicenseValid()) Then
            Dim zg As MultiZoneGroup = CurrentMatrix.Matrix.GetZoneGroupByID(ZoneGroupID - ZoneGroupOffset)
            If Not (zg Is Nothing) Then
                zg.AddZoneToZoneGroup(Item.ZoneID, Item.VolumeAdjustment, Item.Master, Item.KeypadLock)
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Removes one member, given by its plain zone ID, from the group found by the offset-adjusted
    ''' ID.
    ''' </summary>
    Public Sub DeleteZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal ZoneID As Integer) Implements ISystemSvc.DeleteZoneGroupItem
        If (IsAppReadyAndLicenseValid()) Then
            Dim zg As MultiZoneGroup = CurrentMatrix.Matrix.GetZoneGroupByID(ZoneGroupID - ZoneGroupOffset)
            If Not (zg Is Nothing) Then
                zg.RemoveZoneFromZoneGroup(ZoneID)
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Lists a group's members as contract items. Returns Nothing when the gate is closed or the
    ''' group is unknown, and an empty list for a group without members.
    ''' </summary>
    Public Function GetZoneGroupInfo(ByVal ZoneGroupID As Integer) As List(Of ZoneGroupItem) Implements ISystemSvc.GetZoneGroupInfo
        Dim zgiList As List(Of ZoneGroupItem) = Nothing

        If (IsAppReadyAndLicenseValid()) Then
            Dim zg As MultiZoneGroup = CurrentMatrix.Matrix.GetZoneGroupByID(ZoneGroupID - ZoneGroupOffset)
            If Not (zg Is Nothing) Then
                zgiList = New List(Of ZoneGroupItem)

                For Each zgi As MultiZoneGroupItem In zg.Zones
                    Dim zgiz As New ZoneGroupItem
                    With zgiz
                        .Master = zgi.Master.Value
                        .VolumeAdjustment = zgi.VolumeAdjustment.Value
                        .ZoneID = zgi.ZoneID.Value
                    End With
                    zgiList.Add(zgiz)
                Next
            End If

        End If

        Return zgiList
    End Function

    ''' <summary>
    ''' Every member entry whose ZoneID matches is updated; an unmatched ZoneID changes nothing.
    ''' </summary>
    Public Sub UpdateZoneGroupItem(ByVal ZoneGroupID As Integer, ByVal Item As ZoneGroupItem) Implements ISystemSvc.UpdateZoneGroupItem
        If (IsAppReadyAndLicenseValid()) Then
            Dim zg As MultiZoneGroup = CurrentMatrix.Matrix.GetZoneGroupByID(ZoneGroupID - ZoneGroupOffset)
            If Not (zg Is Nothing) Then
                For Each zgi As MultiZoneGroupItem In zg.Zones
                    If (zgi.ZoneID.Value = Item.ZoneID) Then
                        zgi.VolumeAdjustment.Value = Item.VolumeAdjustment
                        zgi.Master.Value = Item.Master
                        zgi.Lock.Value = Item.KeypadLock
                    End If
                Next
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as one zone is powered on and False otherwise, including when no matrix
    ''' is loaded. RecordZoneGroup requires this before creating a group.
    ''' </summary>
    Public Function IsZoneGroupRecordAvailable() As Boolean
        Dim rval As Boolean
        Dim matrix As AVMatrixSwitchBase = CurrentMatrix.Matrix()
        If (Not matrix Is Nothing) Then
            For i As Integer = 0 To matrix.NumberOfZones.Value - 1
                Dim z As AVZone = matrix.Zones(i)
                If (z.Power.Value = True) Then
                    Return True
                End If
            Next
        End If

        Return rval
    End Function

    ''' <summary>
    ''' Captures the currently powered zones into a new group. The first powered zone (lowest index)
    ''' sets the group volume and the reference level, and each member's VolumeAdjustment is its
    ''' volume minus that reference. Example: zone 1 at 30, zone 2 at 45 and zone 3 at 20 give group
    ''' volume 30 and adjustments 0, 15 and -10.
    ''' </summary>
    Public Function RecordZoneGroup() As ZoneInfo Implements ISystemSvc.RecordZoneGroup
        If (IsAppReadyAndLicenseValid()) Then

            Dim matrix As AVMatrixSwitchBase = CurrentMatrix.Matrix()
            If (Not matrix Is Nothing) Then
                If (IsZoneGroupRecordAvailable()) Then
                    Dim minvol As Integer = -1

                    Dim zg As MultiZoneGroup
                    zg = matrix.AddZoneGroup("New Room Group")
                    If Not (zg Is Nothing) Then

                        For i As Integer = 0 To matrix.NumberOfZones.Value - 1
                            Dim z As AVZone = matrix.Zones(i)
                            If (z.Power.Value = True) Then
                                ' minvol stays -1 only until the first powered zone is seen.
                                If minvol = -1 Then
                                    minvol = z.Volume.Value
                                    zg.Volume.Value = z.Volume.Value
                                End If

                                If (z.Power.Value = True) Then
                                    zg.AddZoneToZoneGroup(z.ZoneID.Value, z.Volume.Value - minvol, False, False)
                                End If
                            End If
                        Next i
                    End If
                    NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)


                    ' The new group is read back through GetZoneInfo with the offset added, so the
                    ' returned snapshot includes its members and schedule.
                    Return GetZoneInfo(zg.ZoneGroupID.Value + ZoneGroupOffset)
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' ZoneID is in client form, so 1002 removes group 2.
    ''' </summary>
    Public Sub DeleteZoneGroup(ByVal ZoneID As Integer) Implements ISystemSvc.DeleteZoneGroup
        If (IsAppReadyAndLicenseValid()) Then
            CurrentMatrix.Matrix.RemoveZoneGroup(ZoneID - ZoneGroupOffset)
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    ''' <summary>
    ''' Power True, or False with a delay of 0, switches all zones at once. Power False with a
    ''' positive delay only sets the all-zones SleepDelay, so (False, 600) stores 600 seconds
    ''' instead of powering off now.
    ''' </summary>
    Public Sub SetAllZonesPower(ByVal Power As Boolean, ByVal SleepDelay As Integer) Implements ISystemSvc.SetAllZonesPower
        If (IsAppReadyAndLicenseValid()) Then
            If (Not CurrentMatrix.Matrix Is Nothing) Then
                If (Power = True) Or (SleepDelay = 0) Then
                    CurrentMatrix.Matrix.GetAllZonesContainer.PowerAllZonesOnOff(Power)
                Else
                    CurrentMatrix.Matrix.GetAllZonesContainer.SleepDelay.Value = SleepDelay
                End If
            End If
        End If
    End Sub

#Region "MediaServices"
    ''' <summary>
    ''' Shared accessor for the navigation object, used by instance methods and shared helpers
    ''' alike.
    ''' </summary>
    Public Shared ReadOnly Property Music() As MediaServicesNavigation
        Get
            Return _music
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Zone lookup by plain index; group IDs and other indexes outside 0 to zone count − 1 give
    ''' Nothing.
    ''' </summary>
    Private ReadOnly Property Zone(ByVal ID As Integer) As AVZone
        Get
            If (ID >= 0) And (ID < CurrentMatrix.Matrix.NumberOfZones.Value) Then
                Return CurrentMatrix.Matrix.Zones(ID)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the first group whose ID plus the offset equals ID, so it takes client-form IDs;
    ''' Nothing if none matches.
    ''' </summary>
    Private ReadOnly Property ZoneGroup(ByVal ID As Integer) As MultiZoneGroup
        Get
            For Each mzg As MultiZoneGroup In CurrentMatrix.Matrix.MultiZoneGroups
                If ((mzg.ZoneGroupID.Value + ZoneGroupOffset) = ID) Then
                    Return mzg
                End If
            Next
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Source lookup by index, with the same bounds rule as Zone.
    ''' </summary>
    Private ReadOnly Property Source(ByVal ID As Integer) As AVSource
        Get
            If (ID >= 0) And (ID < CurrentMatrix.Matrix.NumberOfSources.Value) Then
                Return CurrentMatrix.Matrix.Sources(ID)
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Resolves the source that a zone or group is currently switched to. Returns Nothing when the
    ''' ID matches nothing or the stored source number is out of range. The playback, now-playing,
    ''' queue and tuner operations start here.
    ''' </summary>
    Private ReadOnly Property SourceByZoneID(ByVal ZoneID As Integer) As AVSource
        Get
            If (ZoneID < ZoneGroupOffset) Then
                Dim z As AVZone = Zone(ZoneID)
                If Not (z Is Nothing) Then
                    Return Source(z.Source.Value)
                End If
            Else
                Dim zg As MultiZoneGroup = ZoneGroup(ZoneID)
                If Not (zg Is Nothing) Then
                    Return Source(zg.Source.Value)
                End If
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Skips any index for which SetupSourceInfo returns Nothing, so list positions match source
    ''' IDs only while every source exists.
    ''' </summary>
    Public Function GetAllSourcesInfo() As List(Of SourceInfo) Implements ISystemSvc.GetAllSourcesInfo
        Dim sList As New List(Of SourceInfo)

        If (IsAppReadyAndLicenseValid()) Then
            For i As Integer = 0 To CurrentMatrix.Matrix.NumberOfSources.Value - 1
                Dim si As SourceInfo = SetupSourceInfo(i)
                If Not (si Is Nothing) Then
                    sList.Add(si)
                End If
            Next
        End If
        Return sList
    End Function

    Public Function GetSourceInfo(ByVal SourceID As Integer) As SourceInfo Implements ISystemSvc.GetSourceInfo
        If (IsAppReadyAndLicenseValid()) Then
            Return SetupSourceInfo(SourceID)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds the contract view of one source. A source of type None is flagged hidden, the form
    ''' that SetSourceHidden writes. The category and supported media types follow the source type,
    ''' and sources outside the tuner and named-device cases keep the initial Type.
    ''' </summary>
    Private Function SetupSourceInfo(ByVal SourceID As Integer) As SourceInfo
        Dim si As SourceInfo = Nothing
        Dim src As AVSource = Source(SourceID)
        If Not (src Is Nothing) Then
            si = New SourceInfo()
            With src
                If src.SourceType.Value = SourceTypeDef.None Then
                    si.Hidden = True
                End If
                si.IsShared = .IsSharedSource
                si.Name = .DisplayName.Value
                si.SourceID = .SourceID.Value
                Select Case (src.SourceType.Value)
                    ' The fixed AM/FM tuner types get a fixed media set; the generic tuner branch
                    ' below instead asks the tuner which bands it has configured.
                    Case SourceTypeDef.RussoundAMFMTuner, SourceTypeDef.NuvoAMFMTuner, SourceTypeDef.XantechAMFMTuner, SourceTypeDef.NuvoAMFM_T2SR
                        'The tuner devices
                        si.Type = SourceCategoryTypeEnum.TunerType
                        si.MediaTypesSupported = MediaItemTypeEnum.iNetRadio Or MediaItemTypeEnum.FM Or MediaItemTypeEnum.AM

                    Case SourceTypeDef.RussoundXMTuner, SourceTypeDef.NuvoXMTuner
                        si.Type = SourceCategoryTypeEnum.TunerType
                        si.MediaTypesSupported = MediaItemTypeEnum.iNetRadio Or MediaItemTypeEnum.XM

                    Case AVSourceTypes.Tivo
                        'Special case for myHD - treat it as a cable box. Add if any other tuner type sources appear in the future
                        si.Type = SourceCategoryTypeEnum.ExternalDeviceType
                    Case AVSourceTypes.AppleTV
                        si.Type = SourceCategoryTypeEnum.BrowserControlledDeviceType

                    Case Else
                        ' Any other source that reports itself as a tuner is cast to
                        ' AVSource_Tuner and asked for its configured bands.
                        If (src.IsTunerDevice()) Then
                            si.Type = SourceCategoryTypeEnum.TunerType
                            Dim tuner As AVSource_Tuner = CType(src, AVSource_Tuner)
                            si.MediaTypesSupported = tuner.TunerTypesConfigured()
                        End If
                End Select
            End With
        End If
        Return si
    End Function

    ''' <summary>
    ''' Hiding sets the type to None, which discards the old type: a hidden tuner shown again comes
    ''' back as Other, not as a tuner. Showing an already visible source leaves its type alone.
    ''' </summary>
    Public Sub SetSourceHidden(ByVal SourceID As Integer, ByVal Hidden As Boolean) Implements ISystemSvc.SetSourceHidden
        If (IsAppReadyAndLicenseValid()) Then
            Dim src As AVSource = Source(SourceID)
            If Not (src Is Nothing) Then
                ' a hidden source is one of type None; shown again, it is an other (external) source
                If Hidden Then
                    src.SourceType.Value = SourceTypeDef.None
                ElseIf src.SourceType.Value = SourceTypeDef.None Then
                    src.SourceType.Value = SourceTypeDef.Other
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.SourceSettings)
        End If
    End Sub

    Public Sub SetSourceName(ByVal SourceID As Integer, ByVal Name As String) Implements ISystemSvc.SetSourceName
        If (IsAppReadyAndLicenseValid()) Then
            Dim src As AVSource = Source(SourceID)
            If Not (src Is Nothing) Then
                src.DisplayName.Value = Name
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.SourceSettings)
        End If
    End Sub

    ''' <summary>
    ''' Only for media-player sources: returns the first 200 entries of the library the player is
    ''' attached to. Returns Nothing for other sources or when the player has no library ID.
    ''' </summary>
    Public Function GetMediaCollectionForZone(ByVal ZoneID As Integer) As MediaItem2 Implements ISystemSvc.GetMediaCollectionForZone
        If (IsAppReadyAndLicenseValid()) Then
            If Not (CurrentMatrix.Matrix Is Nothing) Then
                Dim src As AVSource = SourceByZoneID(ZoneID)
                If Not (src Is Nothing) Then
                    If src.IsMediaPlayerDevice() Then
                        Dim mLibID As String = CType(src, AVSource_AudioPlayer).Player.MediaLibraryID
                        If Not (mLibID Is Nothing) Then
                            Return GetMediaCollection2(mLibID, 0, 200, Nothing)
                        End If
                    End If
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Defers to the navigation object for the zone's current source. Returns Nothing when the gate
    ''' is closed, no matrix is loaded, or the source cannot be resolved; the first-generation
    ''' variant below behaves the same way.
    ''' </summary>
    Public Function GetMusicServicesForZone2(ByVal ZoneID As Integer) As MediaItem2 Implements ISystemSvc.GetMusicServicesForZone2
        If (IsAppReadyAndLicenseValid()) Then
            If Not (CurrentMatrix.Matrix Is Nothing) Then
                Dim src As AVSource = SourceByZoneID(ZoneID)
                If Not (src Is Nothing) Then
                    Return Music.GetMediaCollectionForSource2(src)
                End If

            End If
        End If

        Return Nothing

    End Function
    Public Function GetMusicServicesForZone(ByVal ZoneID As Integer) As MediaCollection Implements ISystemSvc.GetMusicServicesForZone
        If (IsAppReadyAndLicenseValid()) Then
            If Not (CurrentMatrix.Matrix Is Nothing) Then
                Dim src As AVSource = SourceByZoneID(ZoneID)
                If Not (src Is Nothing) Then
                    Return Music.GetMediaCollectionForSource(src)
                End If

            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Lists the collection with the fixed ID shown, finds the item with the fixed playlists folder
    ''' name, and returns that item's contents. Both calls ask for up to ZoneGroupOffset (1000)
    ''' items. Returns Nothing when no such item exists.
    ''' </summary>
    Public Function GetLanraLorPlaylistCollection() As MediaItem2
        Dim collectionList As MediaItem2 = GetMediaCollection2("00000000-0000-0000-0000-000000000000", 0, ZoneGroupOffset, Nothing)
        If Not collectionList Is Nothing Then
            If Not collectionList.MediaItems Is Nothing Then
                For Each Item As MediaItem2 In collectionList.MediaItems
                    If (Item.Name = "LanraLor Playlists") Then
                        Return GetMediaCollection2(Item.ID, 0, ZoneGroupOffset, Nothing)
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' First-generation browse call, passed straight through with its paging, filter and attribute
    ''' list.
    ''' </summary>
    Public Function GetMediaCollection(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection Implements ISystemSvc.GetMediaCollection
        If (IsAppReadyAndLicenseValid()) Then
            Return Music.GetMediaServiceItems(CollectionID, StartIndex, MaxItems, Filter, IncludeAttributes)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' A Nothing CollectionID returns Nothing before the navigation object is reached.
    ''' </summary>
    Public Function GetMediaCollection2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As MediaItem2 Implements ISystemSvc.GetMediaCollection2

        If (IsAppReadyAndLicenseValid()) Then
            If Not (CollectionID Is Nothing) Then

                Return Music.GetMediaServiceItems2(CollectionID, StartIndex, MaxItems, Filter)
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one entry per source index: player sources get a full now-playing item, tuners a
    ''' tuner item, and other sources a Nothing placeholder. A Nothing source, or an exception while
    ''' building an entry, adds nothing, which shifts later entries down by one.
    ''' </summary>
    Public Function GetCurrentSongForAllSources2() As List(Of NowPlayingMediaItem2) Implements ISystemSvc.GetCurrentSongForAllSources2
        If (IsAppReadyAndLicenseValid()) Then
            If Not (CurrentMatrix.Matrix Is Nothing) Then
                Dim npList As New List(Of NowPlayingMediaItem2)
                For i As Integer = 0 To CurrentMatrix.Matrix.NumberOfSources.Value - 1
                    Try
                        Dim src As AVSource = CurrentMatrix.Matrix.Sources(i)
                        If Not (src Is Nothing) Then
                            If (src.IsMediaPlayerDevice()) Then
                                npList.Add(CreateNowPlayingMediaItemForMediaPlayerSource2(CType(src, AVSource_AudioPlayer), CType(src, AVSource_AudioPlayer).Player.GetNowPlayingSongIndex()))
                            ElseIf (src.IsTunerDevice()) Then
                                npList.Add(CreateNowPlayingMediaItemForTunerSource2(CType(src, AVSource_Tuner)))
                            Else
                                npList.Add(Nothing)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
                Return npList
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Same walk as the version 2 method, using the first-generation item types.
    ''' </summary>
    Public Function GetCurrentSongForAllSources() As List(Of NowPlayingMediaItem) Implements ISystemSvc.GetCurrentSongForAllSources
        If (IsAppReadyAndLicenseValid()) Then
            If Not (CurrentMatrix.Matrix Is Nothing) Then
                Dim npList As New List(Of NowPlayingMediaItem)
                For i As Integer = 0 To CurrentMatrix.Matrix.NumberOfSources.Value - 1
                    Try
                        Dim src As AVSource = CurrentMatrix.Matrix.Sources(i)
                        If Not (src Is Nothing) Then
                            If (src.IsMediaPlayerDevice()) Then
                                npList.Add(CreateNowPlayingMediaItemForMediaPlayerSource(CType(src, AVSource_AudioPlayer), CType(src, AVSource_AudioPlayer).Player.GetNowPlayingSongIndex()))
                            ElseIf (src.IsTunerDevice()) Then
                                npList.Add(CreateNowPlayingMediaItemForTunerSource(CType(src, AVSource_Tuner)))
                            Else
                                npList.Add(Nothing)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
                Return npList
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Only sources of the WMPDevice type answer; anything else returns 0. A Nothing source throws
    ''' inside the Try, is logged, and also returns 0.
    ''' </summary>
    Public Function GetVolumeLevels(ByVal ZoneID As Integer) As Integer Implements ISystemSvc.GetVolumeLevels
        Try
            Dim src As AVSource = SourceByZoneID(ZoneID)
            If (src.SourceType.Value = SourceTypeDef.WMPDevice) Then
                Return CType(src, AVSource_AudioPlayer).Player.GetVolumeLevels()
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: GetVolumeLevels():" & ex.ToString())
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Like GetCurrentSong2, but goes through GetCurrentSongBySource3, which also sets Status.
    ''' </summary>
    Public Function GetCurrentSong3(ByVal ZoneID As Integer) As NowPlayingMediaItem2 Implements ISystemSvc.GetCurrentSong3
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource = SourceByZoneID(ZoneID)
                Return GetCurrentSongBySource3(src)
            Catch ex As Exception
                ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: GetCurrentSong2():" & ex.ToString())
            End Try
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' For player sources, Status is overwritten with PlayerStatus2 after the item is built; tuner
    ''' items keep the fixed status 2 set when they are created. Returns Nothing for a Nothing
    ''' source or any other source type.
    ''' </summary>
    Public Function GetCurrentSongBySource3(ByVal Src As AVSource) As NowPlayingMediaItem2
        Dim npi As NowPlayingMediaItem2 = Nothing
        Try
            If Not (Src Is Nothing) Then
                If (Src.IsMediaPlayerDevice()) Then
                    npi = CreateNowPlayingMediaItemForMediaPlayerSource2(CType(Src, AVSource_AudioPlayer), CType(Src, AVSource_AudioPlayer).Player.GetNowPlayingSongIndex())
                    If Not (npi Is Nothing) Then
                        npi.Status = CInt(CType(Src, AVSource_AudioPlayer).Player.PlayerStatus2())
                    End If
                ElseIf (Src.IsTunerDevice()) Then
                    npi = CreateNowPlayingMediaItemForTunerSource2(CType(Src, AVSource_Tuner))
                End If
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: GetCurrentSong2():" & ex.ToString())
        End Try

        Return npi
    End Function

    Public Function GetCurrentSong2(ByVal ZoneID As Integer) As NowPlayingMediaItem2 Implements ISystemSvc.GetCurrentSong2
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource = SourceByZoneID(ZoneID)
                Return GetCurrentSongBySource2(src)
            Catch ex As Exception
                ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: GetCurrentSong2():" & ex.ToString())
            End Try
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Shared build step behind GetCurrentSong2: a player or tuner item, otherwise Nothing.
    ''' Exceptions are logged and yield whatever npi held at that point.
    ''' </summary>
    Public Function GetCurrentSongBySource2(ByVal Src As AVSource) As NowPlayingMediaItem2
        Dim npi As NowPlayingMediaItem2 = Nothing
        Try
            If Not (Src Is Nothing) Then
                If (Src.IsMediaPlayerDevice()) Then
                    npi = CreateNowPlayingMediaItemForMediaPlayerSource2(CType(Src, AVSource_AudioPlayer), CType(Src, AVSource_AudioPlayer).Player.GetNowPlayingSongIndex())
                ElseIf (Src.IsTunerDevice()) Then
                    npi = CreateNowPlayingMediaItemForTunerSource2(CType(Src, AVSource_Tuner))
                End If
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: GetCurrentSong2():" & ex.ToString())
        End Try

        Return npi
    End Function

    ''' <summary>
    ''' First-generation form. Exceptions are logged with message and stack trace, and the method
    ''' then returns Nothing or the item built so far.
    ''' </summary>
    Public Function GetCurrentSong(ByVal ZoneID As Integer) As NowPlayingMediaItem Implements ISystemSvc.GetCurrentSong
        Dim npi As NowPlayingMediaItem = Nothing

        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource = SourceByZoneID(ZoneID)
                If Not (src Is Nothing) Then
                    If (src.IsMediaPlayerDevice()) Then
                        npi = CreateNowPlayingMediaItemForMediaPlayerSource(CType(src, AVSource_AudioPlayer), CType(src, AVSource_AudioPlayer).Player.GetNowPlayingSongIndex())
                    ElseIf (src.IsTunerDevice()) Then
                        npi = CreateNowPlayingMediaItemForTunerSource(CType(src, AVSource_Tuner))
                    End If
                End If
            Catch ex As Exception
                ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: QueryNowPlayingItem():" & ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End If

        Return npi
    End Function

    ''' <summary>
    ''' Builds the version 2 now-playing item for a tuner, with Status fixed at 2. A lock ID other
    ''' than -1 is turned into the locking zone's display name by indexing Zones directly. Station
    ''' details prefer the radio database entry and fall back to the tuner's own fields. Exceptions
    ''' are logged and return what was built so far.
    ''' </summary>
    Public Function CreateNowPlayingMediaItemForTunerSource2(ByVal tuner As AVSource_Tuner) As NowPlayingMediaItem2
        Dim StationDescription As String
        Dim StationCategory As String
        Dim npi As NowPlayingMediaItem2 = Nothing

        Try
            npi = New NowPlayingMediaItem2
            npi.Controls = CInt(tuner.TunerControls)
            npi.Status = 2
            npi.SourceLockedByZoneID = tuner.GetSourceLock()
            If (npi.SourceLockedByZoneID <> -1) Then
                npi.SourceLockedByZone = CurrentMatrix.Matrix.Zones(npi.SourceLockedByZoneID).DisplayName.Value
            End If

            If Not (tuner Is Nothing) Then
                npi.MediaItem = New MediaItem2
                With npi.MediaItem
                    .ID = tuner.StationSetting.Value
                    If (Helper.StringNotNullEmptyOrBlank(tuner.StationSetting.Value)) Then
                        ' The name is "<band enum name>:<station setting>", so "FM:101.1"; a blank
                        ' setting gives "FM:Not Available".
                        .Name = [Enum].GetName(GetType(MediaItemTypeEnum), tuner.StationBand.Value) & ":" & tuner.StationSetting.Value
                    Else
                        .Name = [Enum].GetName(GetType(MediaItemTypeEnum), tuner.StationBand.Value) & ":Not Available"
                    End If
                    .Flags = 4
                    .Attributes = New List(Of KeyValueElem)
                    .Attributes.Add(CreateKeyValueElem("MediaType", [Enum].GetName(GetType(MediaItemTypeEnum), tuner.StationBand.Value)))
                    .Attributes.Add(CreateKeyValueElem("ServiceType", [Enum].GetName(GetType(MediaItemTypeEnum), tuner.StationBand.Value)))

                    ' The database lookup is keyed by band and setting. A found station supplies
                    ' description, category, logo and favorite flag.
                    Dim station As RadioLibrary.Radio.RadioStation = CType(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase).GetStationBySetting(CType(tuner.StationBand.Value, Remote.MediaItemTypeEnum), tuner.StationSetting.Value)
                    If Not (station Is Nothing) Then
                        ' ArtworkID is added only for a non-blank logo URL, so clients may receive
                        ' no ArtworkID attribute.
                        If (Helper.StringNotNullEmptyOrBlank(station.LogoURL)) Then
                            .Attributes.Add(CreateKeyValueElem("ArtworkID", station.LogoURL))
                        End If
                        StationDescription = station.Description
                        StationCategory = station.Category
                        If (station.Favorite) Then
                            .Attributes.Add(CreateKeyValueElem("Favorite", "true"))
                        End If
                    Else
                        StationDescription = tuner.StationDescription.Value
                        StationCategory = tuner.StationCategory.Value
                    End If

                    ' The display content is built from the title, the artist, the resolved
                    ' category, the composed name and the resolved description.
                    .DisplayXML = MSBase.GetTunerNowPlayingContent(tuner.StationTitle.Value, tuner.StationArtist.Value, StationCategory, .Name, StationDescription)
                End With
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: CreateNowPlayingMediaItemForTunerSource2():" & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        Return npi
    End Function

    ''' <summary>
    ''' First-generation tuner item. It uses the same name and database lookup, but artwork goes
    ''' into ArtworkID directly, and each station detail becomes an attribute only when non-blank.
    ''' </summary>
    Public Function CreateNowPlayingMediaItemForTunerSource(ByVal tuner As AVSource_Tuner) As NowPlayingMediaItem
        Dim npi As NowPlayingMediaItem = Nothing
        Dim station As RadioLibrary.Radio.RadioStation
        Dim StationDescription As String
        Dim StationCategory As String

        Try
            npi = New NowPlayingMediaItem
            npi.Controls = CInt(tuner.TunerControls)
            npi.Status = 2
            npi.SourceLockedByZoneID = tuner.GetSourceLock()

            If Not (tuner Is Nothing) Then
                npi.MediaItem = New MediaItem
                With npi.MediaItem
                    .Type = tuner.StationBand.Value
                    If (Helper.StringNotNullEmptyOrBlank(tuner.StationSetting.Value)) Then
                        .Name = [Enum].GetName(GetType(MediaItemTypeEnum), tuner.StationBand.Value) & ":" & tuner.StationSetting.Value
                    Else
                        .Name = [Enum].GetName(GetType(MediaItemTypeEnum), tuner.StationBand.Value) & ":Not Available"
                    End If
                    .Attributes = New List(Of KeyValueElem)

                    station = CType(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase).GetStationBySetting(CType(.Type, Remote.MediaItemTypeEnum), tuner.StationSetting.Value)
                    If Not (station Is Nothing) Then
                        .ArtworkID = station.LogoURL
                        StationDescription = station.Description
                        StationCategory = station.Category
                        If (station.Favorite) Then
                            .Attributes.Add(CreateKeyValueElem("Favorite", "true"))
                        End If
                    Else
                        StationDescription = tuner.StationDescription.Value
                        StationCategory = tuner.StationCategory.Value
                    End If

                    ' Attributes follow a fixed order: Favorite, Genres, Description, Album,
                    ' Artists, Title, ChannelInfo, each added only when non-blank.
                    If (Helper.StringNotNullEmptyOrBlank(StationCategory)) Then
                        .Attributes.Add(CreateKeyValueElem("Genres", StationCategory))
                    End If
                    If (Helper.StringNotNullEmptyOrBlank(StationDescription)) Then
                        .Attributes.Add(CreateKeyValueElem("Description", StationDescription))
                    End If
                    If (Helper.StringNotNullEmptyOrBlank(tuner.StationAlbum.Value)) Then
                        .Attributes.Add(CreateKeyValueElem("Album", tuner.StationAlbum.Value))
                    End If
                    If (Helper.StringNotNullEmptyOrBlank(tuner.StationArtist.Value)) Then
                        .Attributes.Add(CreateKeyValueElem("Artists", tuner.StationArtist.Value))
                    End If
                    If (Helper.StringNotNullEmptyOrBlank(tuner.StationTitle.Value)) Then
                        .Attributes.Add(CreateKeyValueElem("Title", tuner.StationTitle.Value))
                    End If
                    If (Helper.StringNotNullEmptyOrBlank(tuner.StationChannelInfo.Value)) Then
                        .Attributes.Add(CreateKeyValueElem("ChannelInfo", tuner.StationChannelInfo.Value))
                    End If

                    .DisplayXML = MSBase.GetTunerNowPlayingContent(tuner.StationTitle.Value, tuner.StationArtist.Value, tuner.StationCategory.Value, .Name, StationDescription)
                End With
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: CreateNowPlayingMediaItemForTunerSource():" & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        Return npi
    End Function

    ''' <summary>
    ''' Starts from iNetRadioPlayerControls and ORs in one named control per PlayerSettings bit. For
    ''' example, PlayerSettings 3072 (1024 + 2048) adds CanMoveToNextTrack and CanMoveToPrevTrack.
    ''' Bits not tested here have no effect.
    ''' </summary>
    Public Shared Function ConfigureMusicServiceControls(ByVal PlayerSettings As PlayerSettingsEnum) As NowPlayingControlsEnum
        Dim Controls As NowPlayingControlsEnum = NowPlayingControlsEnum.iNetRadioPlayerControls

        If (AreBitsSet(CInt(PlayerSettings), 1024)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanMoveToNextTrack
        End If
        If (AreBitsSet(CInt(PlayerSettings), 2048)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanMoveToPrevTrack
        End If
        If (AreBitsSet(CInt(PlayerSettings), 512)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanPositionWithinTrack
        End If
        If (AreBitsSet(CInt(PlayerSettings), 256)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanDisplayProgressInfo
        End If
        If (AreBitsSet(CInt(PlayerSettings), 16384)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanDisplayQueue
        End If
        If (AreBitsSet(CInt(PlayerSettings), 8192)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanEnableRepeatMode
        End If
        If (AreBitsSet(CInt(PlayerSettings), 4096)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanEnableShuffleMode
        End If
        If (AreBitsSet(CInt(PlayerSettings), 65536)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanDisplayFavorite
        End If
        If (AreBitsSet(CInt(PlayerSettings), 131072)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanDisplayThumbsUpDown
        End If
        If (AreBitsSet(CInt(PlayerSettings), 262144)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanRateSong
        End If
        If (AreBitsSet(CInt(PlayerSettings), 2097152)) Then
            Controls = Controls Or NowPlayingControlsEnum.CanSaveAsPlaylist
        End If

        Return Controls
    End Function

    ''' <summary>
    ''' Returns True only when every bit of Mask is set in Value: (6, 2) is True, while (6, 3) is
    ''' False because bit 1 is clear in 6. A Mask of 0 always gives True.
    ''' </summary>
    Public Shared Function AreBitsSet(ByVal Value As Integer, ByVal Mask As Integer) As Boolean
        If ((Value And Mask) = Mask) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' First-generation now-playing item for a media-player source. Queue and progress fields come
    ''' from the player, and the item itself comes from GetNowPlayingitem(SongIndex). Type 256 items
    ''' are handled as music-service streams, with service-driven controls and a composed station
    ''' name. Types 4096, 8192 and 16384 are handled as tracks with repeat and shuffle. With no
    ''' item, Controls is 2359423 and Status 0.
    ''' </summary>
    Public Function CreateNowPlayingMediaItemForMediaPlayerSource(ByVal mpSrc As AVSource_AudioPlayer, ByVal SongIndex As Integer) As NowPlayingMediaItem
        Dim npi As New NowPlayingMediaItem
        Dim mItem As MediaItemTrackOrStream
        Dim attrValue As String
        Dim msConfig As MSConfig
        Dim CallSign As String
        Dim Description As String
        Dim Frequency As String
        Dim StationName As String

        Try
            npi.Progress = mpSrc.Player.Progress
            npi.Status = CInt(mpSrc.Player.PlayerStatus())
            ' The lock is read from the matrix's source at this source's ID, not from mpSrc
            ' itself.
            npi.SourceLockedByZoneID = CurrentMatrix.Matrix.Sources(mpSrc.SourceID.Value).GetSourceLock()
            npi.QueueCount = mpSrc.Player.TotalItems
            npi.QueueDuration = mpSrc.Player.TotalDuration
            npi.QueueSongIndex = mpSrc.Player.GetNowPlayingSongIndex()
            npi.QueueProgress = mpSrc.Player.TotalProgress

            mItem = mpSrc.Player.GetNowPlayingitem(SongIndex)
            If Not (mItem Is Nothing) Then
                npi.MediaItem = New MediaItem
                With npi.MediaItem
                    .Flags = CInt(mItem.Flags)
                    .ArtworkID = mpSrc.Player.AlbumCoverArtID
                    .MediaID = mpSrc.Player.ID
                    .Type = CInt(mItem.Type)
                    .Name = mpSrc.Player.Title
                    .Attributes = New List(Of KeyValueElem)
                    .Attributes.Add(CreateKeyValueElem("ServiceType", mItem.ServiceType))
                    .Attributes.Add(CreateKeyValueElem("MediaType", [Enum].GetName(mItem.Type.GetType(), mItem.Type)))

                    ' Each track text attribute is added only when non-blank, and Duration only
                    ' when positive.
                    attrValue = mpSrc.Player.Album
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Album", attrValue))
                    End If
                    attrValue = mpSrc.Player.Artist
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Artists", attrValue))
                    End If
                    attrValue = mpSrc.Player.Composer
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Composers", attrValue))
                    End If
                    attrValue = mpSrc.Player.Conductor
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Conductors", attrValue))
                    End If
                    attrValue = mpSrc.Player.Released
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Released", attrValue))
                    End If
                    attrValue = mpSrc.Player.Track
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Track", attrValue))
                    End If
                    If (mpSrc.Player.Duration > 0) Then
                        .Attributes.Add(CreateKeyValueElem("Duration", CStr(mpSrc.Player.Duration)))
                    End If

                    Select Case CInt(mItem.Type)
                        Case 256
                            ' Controls come from the service configuration found by the item's ID;
                            ' without a configuration the fixed value 3 is used.
                            msConfig = MSManager.Config(CStr(mItem.ID))
                            If Not (msConfig Is Nothing) Then
                                npi.Controls = CInt(ConfigureMusicServiceControls(msConfig.PlayerSettings))
                            Else
                                npi.Controls = 3
                            End If

                            Dim streamItem As MusicServiceStreamItem = CType(mItem, MusicServiceStreamItem)
                            StationName = streamItem.StationName
                            CallSign = streamItem.StationCallSign
                            Frequency = streamItem.StationFrequency
                            ' Name composition: "Jazz", "ABCD" and "88.1" give "Jazz (ABCD 88.1)";
                            ' without a call sign the name is just "Jazz", and without a station
                            ' name it is "ABCD (88.1)". With neither, the player title set earlier
                            ' stays.
                            If Not (StationName Is Nothing) Then
                                .Name = StationName
                                If Not (CallSign Is Nothing) Then
                                    .Name = .Name & " (" & CallSign
                                    If Not (Frequency Is Nothing) Then
                                        .Name = .Name & " " & Frequency & ")"
                                    Else
                                        .Name = .Name & ")"
                                    End If
                                End If
                            Else
                                If Not (CallSign Is Nothing) Then
                                    .Name = CallSign
                                    If Not (Frequency Is Nothing) Then
                                        .Name = .Name & " (" & Frequency & ")"
                                    End If
                                End If
                            End If

                            ' The stream's description is preferred over its slogan, and an empty
                            ' result adds no attribute.
                            Description = Nothing
                            If Not (streamItem.Description Is Nothing) Then
                                Description = streamItem.Description
                            ElseIf Not (streamItem.StationSlogan Is Nothing) Then
                                Description = streamItem.StationSlogan
                            End If
                            If Not (Description Is Nothing) Then
                                If (Description.Length > 0) Then
                                    .Attributes.Add(CreateKeyValueElem("Description", Description))
                                End If
                            End If
                            ' A positive rating marks the stream as a favorite.
                            If (streamItem.Rating > 0) Then
                                .Attributes.Add(CreateKeyValueElem("Favorite", "true"))
                            End If
                            If (streamItem.BitRate > 0) Then
                                .Attributes.Add(CreateKeyValueElem("BitRate", CStr(streamItem.BitRate)))
                            End If
                            .Attributes.Add(CreateKeyValueElem("Genres", mItem.Genres))
                            .DisplayXML = MSBase.GetInternetStreamNowPlayingContent(.Name, Description, mpSrc.Player.Title, mpSrc.Player.Artist, mpSrc.Player.Genre, streamItem.BitRate)

                        Case 4096, 8192, 16384
                            npi.Controls = 2359423
                            npi.RepeatMode = mpSrc.RepeatEx.Value
                            npi.ShuffleMode = mpSrc.Shuffle.Value
                            attrValue = mpSrc.Player.Genre
                            If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                                .Attributes.Add(CreateKeyValueElem("Genres", attrValue))
                            End If
                            .DisplayXML = MSBase.GetTrackNowPlayingContent(mpSrc.Player.Title, mpSrc.Player.Artist, mpSrc.Player.Album, mpSrc.Player.Genre, mpSrc.Player.Released)
                    End Select
                End With
            Else
                With npi
                    .Controls = 2359423
                    .Status = 0
                End With
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: CreateNowPlayingMediaItemForMediaPlayerSource():" & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        Return npi
    End Function

    ''' <summary>
    ''' Version 2 now-playing item for a media-player source. Controls is assembled as bit flags: a
    ''' base value by item type, then navigation bits from the service or the local queue, then
    ''' extra bits while playing. Exceptions are logged, and the partly filled item is still
    ''' returned.
    ''' </summary>
    Public Function CreateNowPlayingMediaItemForMediaPlayerSource2(ByVal mpSrc As AVSource_AudioPlayer, ByVal SongIndex As Integer) As NowPlayingMediaItem2
        Dim npi As New NowPlayingMediaItem2
        Dim mItem As MediaItemTrackOrStream
        Dim msConfig As MSConfig

        Try
            npi.NextSong = Nothing
            npi.Duration = mpSrc.Player.Duration
            npi.Progress = mpSrc.Player.Progress
            npi.Status = CInt(mpSrc.Player.PlayerStatus())
            npi.SourceLockedByZoneID = CurrentMatrix.Matrix.Sources(mpSrc.SourceID.Value).GetSourceLock()
            ' -1 means no zone holds the lock; otherwise the locking zone's name is looked up by
            ' index.
            If (npi.SourceLockedByZoneID <> -1) Then
                npi.SourceLockedByZone = CurrentMatrix.Matrix.Zones(npi.SourceLockedByZoneID).DisplayName.Value
            End If
            npi.QueueCount = mpSrc.Player.TotalItems
            npi.QueueDuration = mpSrc.Player.TotalDuration
            npi.QueueSongIndex = mpSrc.Player.GetNowPlayingSongIndex()
            npi.QueueProgress = mpSrc.Player.TotalProgress

            mItem = mpSrc.Player.GetNowPlayingitem(SongIndex)
            If Not (mItem Is Nothing) Then
                npi.MediaItem = New MediaItem2
                With npi.MediaItem
                    .ID = mpSrc.Player.ID
                    .Name = mpSrc.Player.Title
                    ' Display content comes from the shared music services manager.
                    .DisplayXML = GetMusicServicesManager().GetNowPlayingContent(mItem)
                    .Flags = CInt(mItem.Flags)
                    .Attributes = New List(Of KeyValueElem)
                    .Attributes.Add(CreateKeyValueElem("ArtworkID", mpSrc.Player.AlbumCoverArtID))
                    .Attributes.Add(CreateKeyValueElem("MediaType", [Enum].GetName(mItem.Type.GetType(), mItem.Type)))
                    .Attributes.Add(CreateKeyValueElem("ServiceType", mItem.ServiceType))
                    ' NowPlayingImagesAvailable is added only when true; it is never written as
                    ' false.
                    If (mItem.ArtistImagePictsAvailable) Then
                        .Attributes.Add(CreateKeyValueElem("NowPlayingImagesAvailable", CStr(True)))
                    End If

                    npi.RepeatMode = mpSrc.RepeatEx.Value
                    npi.ShuffleMode = mpSrc.Shuffle.Value

                    Select Case CInt(mItem.Type)
                        Case 256
                            ' Stream (type 256) controls start from the service's PlayerSettings
                            ' via ConfigureMusicServiceControls. A service that keeps its own
                            ' queue is asked about next and previous by the player's current ID.
                            ' Otherwise the player's local queue decides through
                            ' IsNextTrackEnabled and IsPrevTrackEnabled. Without a configuration,
                            ' Controls is 3 and no navigation bits are added.
                            msConfig = MSManager.Config(mItem.MediaLibraryID)
                            If Not (msConfig Is Nothing) Then
                                npi.Controls = CInt(ConfigureMusicServiceControls(msConfig.PlayerSettings))
                                If (msConfig.ImplementsQueue) Then
                                    If (MSManager.IsNextOrPrevTrackEnabled(.ID, True)) Then
                                        npi.Controls = npi.Controls Or 16777216
                                    End If
                                    If (MSManager.IsNextOrPrevTrackEnabled(.ID, False)) Then
                                        npi.Controls = npi.Controls Or 33554432
                                    End If
                                Else
                                    If (IsNextTrackEnabled(mpSrc.Player)) Then
                                        npi.Controls = npi.Controls Or 16777216
                                    End If
                                    If (IsPrevTrackEnabled(mpSrc.Player)) Then
                                        npi.Controls = npi.Controls Or 33554432
                                    End If
                                End If
                            Else
                                npi.Controls = 3
                            End If

                            ' The cast assumes type 256 items are MusicServiceStreamItem objects,
                            ' as the first-generation builder also does.
                            If (CType(mItem, MusicServiceStreamItem).Rating > 0) Then
                                .Attributes.Add(CreateKeyValueElem("Favorite", "true"))
                            End If

                        Case 4096, 8192, 16384
                            ' Tracks start at 2359423. 128 and 256 are added only for a positive
                            ' duration, followed by the navigation bits and the next-song text.
                            npi.Controls = 2359423
                            npi.Duration = mpSrc.Player.Duration
                            If (mpSrc.Player.Duration > 0) Then
                                npi.Controls = npi.Controls Or 128 Or 256
                            End If
                            If (IsNextTrackEnabled(mpSrc.Player)) Then
                                npi.Controls = npi.Controls Or 16777216
                            End If
                            If (IsPrevTrackEnabled(mpSrc.Player)) Then
                                npi.Controls = npi.Controls Or 33554432
                            End If
                            npi.NextSong = GetNextSong(mpSrc.Player)
                    End Select

                    ' This applies only while Status is nonzero. If bit 262144 is set and the
                    ' queue is not empty, 67108864 is added, and available artist pictures add
                    ' 134217728. For tracks, 2359423 = 2097152 + 262144 + 127, so bit 262144 is
                    ' already present and a non-empty queue adds 67108864.
                    If (npi.Status <> 0) Then
                        If (AreBitsSet(npi.Controls, 262144)) Then
                            If (mpSrc.Player.NowPlaying.GetNowPlayingListCount() > 0) Then
                                npi.Controls = npi.Controls Or 67108864
                            End If
                        End If
                        If (mItem.ArtistImagePictsAvailable) Then
                            npi.Controls = npi.Controls Or 134217728
                        End If
                    End If
                End With
            Else
                ' With no current item, Controls takes the same base value as a track and Status
                ' is 0.
                With npi
                    .Controls = 2359423
                    .Status = 0
                End With
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: CreateNowPlayingMediaItemForMediaPlayerSource2():" & ex.ToString())
        End Try

        Return npi
    End Function

    ''' <summary>
    ''' Text for the entry after the current one, as "Title - Artists - Album", leaving out Nothing
    ''' parts and their separators. Past the end, it wraps to 0 only when repeat is on: with 5 items
    ''' at index 4, repeat off gives Nothing and repeat on describes item 0. An empty queue,
    ''' all-Nothing fields or an exception give Nothing.
    ''' </summary>
    Public Shared Function GetNextSong(ByVal player As Devices.MediaPlayer.Player) As String
        Dim NextIndex As Integer
        Dim sb As System.Text.StringBuilder

        Try
            If Not (player Is Nothing) Then
                If (player.NowPlaying.GetNowPlayingListCount() > 0) Then
                    NextIndex = player.GetNowPlayingSongIndex() + 1
                    If ((NextIndex < player.GetNowPlayingListCount()) Or (player.Repeat <> RepeatModeEnum.RepeatOff)) Then
                        If (NextIndex >= player.GetNowPlayingListCount()) Then
                            NextIndex = 0
                        End If
                        Dim mItem As MediaItemTrackOrStream = player.GetNowPlayingitem(NextIndex)
                        sb = New System.Text.StringBuilder
                        If Not (mItem.Title Is Nothing) Then
                            sb.Append(mItem.Title)
                        End If
                        If Not (mItem.Artists Is Nothing) Then
                            If (sb.Length > 0) Then
                                sb.Append(" - ")
                            End If
                            sb.Append(mItem.Artists)
                        End If
                        If Not (mItem.Album Is Nothing) Then
                            If (sb.Length > 0) Then
                                sb.Append(" - ")
                            End If
                            sb.Append(mItem.Album)
                        End If
                        If (sb.Length > 0) Then
                            Return sb.ToString()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' True when the queue has items and either repeat is on or another item follows; with 3 items
    ''' at index 2 it is False unless repeat is on.
    ''' </summary>
    Public Shared Function IsNextTrackEnabled(ByVal player As Devices.MediaPlayer.Player) As Boolean
        If Not (player Is Nothing) Then
            If (player.NowPlaying.GetNowPlayingListCount() > 0) Then
                If ((player.Repeat <> RepeatModeEnum.RepeatOff) Or (player.NowPlayingSongIndex + 1 < player.NowPlaying.GetNowPlayingListCount())) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when the queue has items and either repeat is on or the current index is above 0.
    ''' </summary>
    Public Shared Function IsPrevTrackEnabled(ByVal player As Devices.MediaPlayer.Player) As Boolean
        If Not (player Is Nothing) Then
            If (player.NowPlaying.GetNowPlayingListCount() > 0) Then
                If ((player.Repeat <> RepeatModeEnum.RepeatOff) Or (player.NowPlayingSongIndex > 0)) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Converts a queue entry for version 2 queue listings; Nothing in gives Nothing out. Display
    ''' content uses the manager's browse layout, streams are marked favorite by a positive rating,
    ''' and tracks get Duration only when positive.
    ''' </summary>
    Private Function CreateMediaItem2FromTrackOrStreamMediaItem(ByVal mItem As MediaItemTrackOrStream) As MediaItem2
        If Not (mItem Is Nothing) Then
            Dim mi As New MediaItem2
            With mi
                .ID = CStr(mItem.ID)
                .Name = mItem.Title
                .DisplayXML = GetMusicServicesManager().GetBrowseContent(mItem)
                .Attributes = New List(Of KeyValueElem)
                .Attributes.Add(CreateKeyValueElem("ArtworkID", mItem.Artwork))
                .Attributes.Add(CreateKeyValueElem("MediaType", [Enum].GetName(mItem.Type.GetType(), mItem.Type)))
                .Attributes.Add(CreateKeyValueElem("ServiceType", mItem.ServiceType))

                Select Case CInt(mItem.Type)
                    Case 256
                        If (CType(mItem, MusicServiceStreamItem).Rating > 0) Then
                            .Attributes.Add(CreateKeyValueElem("Favorite", "true"))
                        End If
                    Case 4096, 8192, 16384
                        If (mItem.Duration > 0) Then
                            .Attributes.Add(CreateKeyValueElem("Duration", CStr(mItem.Duration)))
                        End If
                End Select
            End With
            Return mi
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' First-generation queue entry built from a track, with each text attribute added only when
    ''' non-blank. Exceptions are logged, and the result is then Nothing or a partly filled item.
    ''' </summary>
    Private Function CreateMediaItemFromNowPlayingItem(ByVal npi As MediaItemTrack) As MediaItem
        Dim mi As MediaItem = Nothing
        Dim attrValue As String

        Try
            If Not (npi Is Nothing) Then
                mi = New MediaItem
                With mi
                    .MediaID = CStr(npi.ID)
                    .ArtworkID = npi.Artwork
                    .Type = CInt(npi.Type)
                    .Name = npi.Title
                    .Attributes = New List(Of KeyValueElem)

                    attrValue = npi.Album
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Album", attrValue))
                    End If
                    attrValue = npi.Artists
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Artists", attrValue))
                    End If
                    attrValue = npi.Composers
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Composers", attrValue))
                    End If
                    attrValue = npi.Conductors
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Conductors", attrValue))
                    End If
                    attrValue = npi.Released
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Released", attrValue))
                    End If
                    attrValue = npi.Track
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Track", attrValue))
                    End If
                    If (npi.Duration > 0) Then
                        .Attributes.Add(CreateKeyValueElem("Duration", CStr(npi.Duration)))
                    End If
                    attrValue = npi.Genres
                    If (Helper.StringNotNullEmptyOrBlank(attrValue)) Then
                        .Attributes.Add(CreateKeyValueElem("Genres", attrValue))
                    End If
                End With
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: CreateMediaItemFromNowPlayingItem():" & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        Return mi
    End Function

    ''' <summary>
    ''' Pages through a media player's queue: StartIndex 10 and MaxItems 5 over 12 entries yield
    ''' entries 10 and 11, because the loop stops at the list's end. Non-player sources give
    ''' Nothing. A Nothing source throws inside the Try and is logged, also giving Nothing.
    ''' </summary>
    Public Function GetCurrentQueue2(ByVal ZoneID As Integer, ByVal StartIndex As Integer, ByVal MaxItems As Integer) As NowPlayingQueue2 Implements ISystemSvc.GetCurrentQueue2
        Dim npq As NowPlayingQueue2 = Nothing

        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource = SourceByZoneID(ZoneID)
                If (src.IsMediaPlayerDevice()) Then
                    Dim mpSrc As AVSource_AudioPlayer = CType(src, AVSource_AudioPlayer)
                    npq = New NowPlayingQueue2
                    With npq
                        .StartIndex = StartIndex
                        .QueueSongIndex = mpSrc.Player.GetNowPlayingSongIndex()
                        .QueueCount = mpSrc.Player.TotalItems
                        .MediaItems = New List(Of MediaItem2)
                        ' MaxItems of 0 or less makes the loop empty, so the queue object comes
                        ' back with no items.
                        For i As Integer = StartIndex To StartIndex + MaxItems - 1
                            If (i < mpSrc.Player.GetNowPlayingList().Count) Then
                                .MediaItems.Add(CreateMediaItem2FromTrackOrStreamMediaItem(mpSrc.Player.GetNowPlayingitem(i)))
                            Else
                                Exit For
                            End If
                        Next
                    End With
                End If
            Catch ex As Exception
                ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: GetCurrentQueue2():" & ex.ToString())
            End Try
        End If

        Return npq
    End Function

    ''' <summary>
    ''' Same paging as GetCurrentQueue2, except that each entry is cast to MediaItemTrack before
    ''' conversion; any exception is logged and Nothing is returned.
    ''' </summary>
    Public Function GetCurrentQueue(ByVal ZoneID As Integer, ByVal StartIndex As Integer, ByVal MaxItems As Integer) As NowPlayingQueue Implements ISystemSvc.GetCurrentQueue
        Dim npq As NowPlayingQueue = Nothing

        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource = SourceByZoneID(ZoneID)
                If (src.IsMediaPlayerDevice()) Then
                    Dim mpSrc As AVSource_AudioPlayer = CType(src, AVSource_AudioPlayer)
                    npq = New NowPlayingQueue
                    With npq
                        .StartIndex = StartIndex
                        .QueueSongIndex = mpSrc.Player.GetNowPlayingSongIndex()
                        .QueueCount = mpSrc.Player.TotalItems
                        .MediaItems = New List(Of MediaItem)
                        For i As Integer = StartIndex To StartIndex + MaxItems - 1
                            If (i < mpSrc.Player.GetNowPlayingList().Count) Then
                                .MediaItems.Add(CreateMediaItemFromNowPlayingItem(CType(mpSrc.Player.GetNowPlayingitem(i), MediaItemTrack)))
                            Else
                                Exit For
                            End If
                        Next
                    End With
                End If
            Catch ex As Exception
                ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "LanraLor Service Error: QueryNowPlayingList():" & ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End If

        Return npq
    End Function

    ''' <summary>
    ''' Returns the navigation object's result, or 0 when the gate is closed or the zone has no
    ''' resolvable source.
    ''' </summary>
    Public Function PlayMediaCollectionList2(ByVal ZoneID As Integer, ByVal CollectionID As String, ByVal ItemIDs As List(Of String), ByVal IncludeItems As Boolean, ByVal AddToQueue As Integer) As Integer Implements ISystemSvc.PlayMediaCollectionList2
        If (IsAppReadyAndLicenseValid()) Then
            Dim src As AVSource = SourceByZoneID(ZoneID)
            If Not (src Is Nothing) Then
                Return Music.PlaySelectionList2(src, CollectionID, ItemIDs, IncludeItems, AddToQueue)
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' AddToQueue is cast to AddToQueueEnum before the call is handed off.
    ''' </summary>
    Public Function PlayMediaCollectionOrItem2(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer) As Integer Implements ISystemSvc.PlayMediaCollectionOrItem2
        If (IsAppReadyAndLicenseValid()) Then
            Dim src As AVSource = SourceByZoneID(ZoneID)
            If Not (src Is Nothing) Then
                Return Music.PlaySelection2(src, ItemID, Filter, CType(AddToQueue, Remote.AddToQueueEnum))
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Source-based variant for callers that already hold the source object.
    ''' </summary>
    Public Function PlayMediaCollectionOrItem2BySource(ByVal Source As AVSource, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer) As Integer
        If (IsAppReadyAndLicenseValid()) Then
            If Not (Source Is Nothing) Then
                Return Music.PlaySelection2(Source, ItemID, Filter, CType(AddToQueue, Remote.AddToQueueEnum))
            End If
        End If

        Return 0
    End Function

    Public Function PlayMediaCollectionOrItem(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer) As Integer Implements ISystemSvc.PlayMediaCollectionOrItem
        If (IsAppReadyAndLicenseValid()) Then
            Dim src As AVSource = SourceByZoneID(ZoneID)
            If Not (src Is Nothing) Then
                Return Music.PlaySelection(src, ItemID, Filter, CType(AddToQueue, Remote.AddToQueueEnum))
            End If
        End If

        Return 0
    End Function

    Public Sub RefreshMediaCollection(ByVal ZoneID As Integer, ByVal CollectionID As String) Implements ISystemSvc.RefreshMediaCollection
        If (IsAppReadyAndLicenseValid()) Then
            Music.Refresh(CollectionID)
        End If

    End Sub

    ''' <summary>
    ''' MediaType is cast to MediaItemTypeEnum, and every collection of that type is refreshed.
    ''' </summary>
    Public Sub RefreshMediaCollectionByMediaType(ByVal MediaType As Integer) Implements ISystemSvc.RefreshMediaCollectionByMediaType
        If (IsAppReadyAndLicenseValid()) Then
            Music.RefreshByMediaType(CType(MediaType, MediaItemTypeEnum))
        End If
    End Sub
    ''' <summary>
    ''' Zone-based overloads resolve the source and delegate; the Source overload checks the gate
    ''' and the source type.
    ''' </summary>
    Public Sub SetQueueRepeatMode(ByVal ZoneID As Integer, ByVal RepeatMode As Integer) Implements ISystemSvc.SetQueueRepeatMode
        Dim src As AVSource = SourceByZoneID(ZoneID)
        Me.SetQueueRepeatMode(src, RepeatMode)

    End Sub

    ''' <summary>
    ''' 0 maps to RepeatOff, 1 to RepeatOn and 2 to RepeatOnceOnly. Other values and non-player
    ''' sources are ignored, and exceptions are swallowed.
    ''' </summary>
    Public Sub SetQueueRepeatMode(ByVal Source As AVSource, ByVal RepeatMode As Integer)
        Try
            If (IsAppReadyAndLicenseValid()) Then
                If Not (Source Is Nothing) Then
                    If (Source.IsMediaPlayerDevice()) Then

                        Select Case RepeatMode
                            Case 0
                                CType(Source, AVSource_AudioPlayer).Player.Repeat = RepeatModeEnum.RepeatOff
                            Case 1
                                CType(Source, AVSource_AudioPlayer).Player.Repeat = RepeatModeEnum.RepeatOn
                            Case 2
                                CType(Source, AVSource_AudioPlayer).Player.Repeat = RepeatModeEnum.RepeatOnceOnly

                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub SetQueueShuffleMode(ByVal ZoneID As Integer, ByVal ShuffleMode As Boolean) Implements ISystemSvc.SetQueueShuffleMode
        Dim src As AVSource = SourceByZoneID(ZoneID)
        SetQueueShuffleMode(src, ShuffleMode)
    End Sub
    ''' <summary>
    ''' Asking for shuffle while it is already on reshuffles the list before the flag is written
    ''' again; switching on from off only sets the flag.
    ''' </summary>
    Public Sub SetQueueShuffleMode(ByVal Source As AVSource, ByVal ShuffleMode As Boolean)

        Try
            If (IsAppReadyAndLicenseValid()) Then
                If Not (Source Is Nothing) Then
                    If (Source.IsMediaPlayerDevice()) Then
                        With CType(Source, AVSource_AudioPlayer)
                            If (.Player.Shuffle = True And ShuffleMode = True) Then
                                'Re-shuffle the songlist.
                                .Player.ReShuffle()
                            End If
                            .Player.Shuffle = ShuffleMode
                        End With

                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the player to play at specific time. 30 seconds in Position = 30000. This is a request 
    ''' and the hardware will try to set the position to the next available position. If the position is past the end of the track
    ''' the system will move to next track. Set the position to 0 to start song over again at a 0 position.
    ''' </summary>
    ''' <param name="ZoneID"></param>
    ''' <param name="Position"></param>
    ''' <returns></returns>
    Public Function SetPositionInSong(ByVal ZoneID As Integer, ByVal Position As Integer) As NowPlayingMediaItem Implements ISystemSvc.SetPositionInSong
        If (IsAppReadyAndLicenseValid()) Then
            Try
                ' CType throws for a source that is not an audio player, and a Nothing source
                ' throws at the Player access; both are swallowed and Nothing is returned.
                Dim src As AVSource_AudioPlayer = CType(SourceByZoneID(ZoneID), AVSource_AudioPlayer)
                src.Player.SetPosition(Position)

                ' The state read back is the first-generation now-playing item.
                Return GetCurrentSong(ZoneID)
            Catch ex As Exception

            End Try
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' The ZoneID overload resolves the zone's current source and delegates to the Source overload,
    ''' which checks the gate and the source type.
    ''' </summary>
    Public Sub PauseSong(ByVal ZoneID As Integer) Implements ISystemSvc.PauseSong
        Dim src As AVSource = SourceByZoneID(ZoneID)
        PauseSong(src)
    End Sub
    Public Sub PauseSong(ByVal Source As AVSource)

        Try
            If (IsAppReadyAndLicenseValid()) Then
                If Not (Source Is Nothing) Then
                    If (Source.IsMediaPlayerDevice()) Then
                        CType(Source, AVSource_AudioPlayer).Player.PauseMusic()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Public Sub PlaySong(ByVal ZoneID As Integer) Implements ISystemSvc.PlaySong
        Dim src As AVSource = SourceByZoneID(ZoneID)
        PlaySong(src)
    End Sub
    Public Sub PlaySong(ByVal Source As AVSource)

        Try
            If (IsAppReadyAndLicenseValid()) Then
                If Not (Source Is Nothing) Then
                    If (Source.IsMediaPlayerDevice()) Then
                        CType(Source, AVSource_AudioPlayer).Player.PlayMusic()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Moves to the next track first, then returns the zone's now-playing item as it stands
    ''' afterwards.
    ''' </summary>
    Public Function NextSong(ByVal ZoneID As Integer) As NowPlayingMediaItem Implements ISystemSvc.NextSong
        Dim src As AVSource = SourceByZoneID(ZoneID)
        NextSong(src)
        Return GetCurrentSong(ZoneID)
    End Function
    Public Sub NextSong(ByVal Source As AVSource)

        If (IsAppReadyAndLicenseValid()) Then
            If Not (Source Is Nothing) Then
                If (Source.IsMediaPlayerDevice()) Then
                    CType(Source, AVSource_AudioPlayer).Player.NextMusic()
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same pattern as NextSong: step back first, then read the current song.
    ''' </summary>
    Public Function PreviousSong(ByVal ZoneID As Integer) As NowPlayingMediaItem Implements ISystemSvc.PreviousSong
        Dim src As AVSource = SourceByZoneID(ZoneID)
        PreviousSong(src)
        Return GetCurrentSong(ZoneID)
    End Function
    Public Sub PreviousSong(ByVal Source As AVSource)

        Try
            If (IsAppReadyAndLicenseValid()) Then
                If Not (Source Is Nothing) Then
                    If (Source.IsMediaPlayerDevice()) Then
                        CType(Source, AVSource_AudioPlayer).Player.PreviousMusic()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Public Sub StopSong(ByVal ZoneID As Integer) Implements ISystemSvc.StopSong
        Dim src As AVSource = SourceByZoneID(ZoneID)
        Me.StopSong(src)
    End Sub
    Public Sub StopSong(ByVal Source As AVSource)

        Try
            If (IsAppReadyAndLicenseValid()) Then
                If Not (Source Is Nothing) Then
                    If (Source.IsMediaPlayerDevice()) Then
                        CType(Source, AVSource_AudioPlayer).Player.StopMusic(True)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Clears the player's now-playing list through the Source overload.
    ''' </summary>
    Public Sub DeleteQueue(ByVal ZoneID As Integer) Implements ISystemSvc.DeleteQueue
        Dim src As AVSource = SourceByZoneID(ZoneID)
        Me.DeleteQueue(src)
    End Sub
    Public Sub DeleteQueue(ByVal Source As AVSource)

        Try
            If (IsAppReadyAndLicenseValid()) Then
                If Not (Source Is Nothing) Then
                    If (Source.IsMediaPlayerDevice()) Then
                        CType(Source, AVSource_AudioPlayer).Player.ClearNowPlayingList()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Queue edits by index go straight to the player after the cast; any failure, including a
    ''' non-player source, is swallowed.
    ''' </summary>
    Public Sub DeleteQueueItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer) Implements ISystemSvc.DeleteQueueItem
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource_AudioPlayer = CType(SourceByZoneID(ZoneID), AVSource_AudioPlayer)
                src.Player.DeleteSong(ItemIndex)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Sub MoveQueueItem(ByVal ZoneID As Integer, ByVal FromItemIndex As Integer, ByVal ToItemIndex As Integer) Implements ISystemSvc.MoveQueueItem
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource_AudioPlayer = CType(SourceByZoneID(ZoneID), AVSource_AudioPlayer)
                src.Player.MoveSong(FromItemIndex, ToItemIndex)
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Jumps to the given queue position; failures are swallowed in the same way.
    ''' </summary>
    Public Sub PlayQueueItem(ByVal ZoneID As Integer, ByVal ItemIndex As Integer) Implements ISystemSvc.PlayQueueItem
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource_AudioPlayer = CType(SourceByZoneID(ZoneID), AVSource_AudioPlayer)
                src.Player.NowPlayingSkipToSongByIndex(ItemIndex)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The playlist operations pass straight to the shared playlist store once the gate is open.
    ''' </summary>
    Public Sub DeleteLanraLorPlaylist(ByVal Info As CTPlaylistInfo) Implements ISystemSvc.DeleteLanraLorPlaylist
        If (IsAppReadyAndLicenseValid()) Then
            CynenixPlaylists.DeleteLanraLorPlaylist(Info)
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing when the gate is closed.
    ''' </summary>
    Public Function GetLanraLorPlaylists() As List(Of CTPlaylistInfo) Implements ISystemSvc.GetLanraLorPlaylists
        If (IsAppReadyAndLicenseValid()) Then
            Return CynenixPlaylists.GetLanraLorPlaylists()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' ZoneID selects the zone whose queue the playlist store saves.
    ''' </summary>
    Public Sub SaveQueueAsPlaylist(ByVal ZoneID As Integer, ByVal Info As CTPlaylistInfo) Implements ISystemSvc.SaveQueueAsPlaylist
        If (IsAppReadyAndLicenseValid()) Then
            CynenixPlaylists.CreatePlaylist(ZoneID, Info)
        End If
    End Sub

    Public Sub UpdateLanraLorPlaylist(ByVal Info As CTPlaylistInfo) Implements ISystemSvc.UpdateLanraLorPlaylist
        If (IsAppReadyAndLicenseValid()) Then
            CynenixPlaylists.UpdateLanraLorPlaylistInfo(Info)
        End If
    End Sub

    ''' <summary>
    ''' Rating follows two paths. For a WMPDevice source in internet-radio mode, the current item is
    ''' rated through its music service, and a rating of 0 or less on a service supporting thumbs
    ''' up/down also skips to the next song. For a tuner, the rating sets the station's favorite
    ''' flag in the radio database. Other sources and all exceptions are ignored.
    ''' </summary>
    Public Sub SetRating(ByVal ZoneID As Integer, ByVal Rating As Integer) Implements ISystemSvc.SetRating
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource = SourceByZoneID(ZoneID)
                If (src.SourceType.Value = SourceTypeDef.WMPDevice) Then
                    If (CType(src, AVSource_AudioPlayer).iNetRadioMode.Value = True) Then
                        With CType(src, AVSource_AudioPlayer)
                            If Not (.Player Is Nothing) Then
                                Dim mItem As WMPInterface.MediaItemTrackOrStream = .Player.GetNowPlayingitem(.Player.GetNowPlayingSongIndex)
                                If Not (mItem Is Nothing) Then
                                    Dim ms As MSBase = GetMusicServicesManager.GetMusicServiceByLibID(mItem.MediaLibraryID)
                                    If Not (ms Is Nothing) Then
                                        ms.RateTrackOrStreamOrStation(CStr(mItem.ID)) = Rating

                                        If (Rating <= 0) Then
                                            ' The skip goes through the zone-based NextSong, which
                                            ' returns the new now-playing item; that value is not
                                            ' used here.
                                            If ((ms.Config.PlayerSettings And PlayerSettingsEnum.SupportsThumbsUpDown) = PlayerSettingsEnum.SupportsThumbsUpDown) Then
                                                Me.NextSong(ZoneID)
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        End With
                    End If
                Else
                    If (src.IsTunerDevice()) Then
                        Dim tuner As AVSource_Tuner = CType(src, AVSource_Tuner)
                        Dim station As RadioLibrary.Radio.RadioStation = CType(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase).GetStationBySetting(CType(tuner.StationBand.Value, Remote.MediaItemTypeEnum), tuner.StationSetting.Value)
                        If Not (station Is Nothing) Then
                            ' Only 0 clears the favorite; any other rating, a negative one
                            ' included, sets it.
                            If Rating = 0 Then
                                station.Favorite = False
                            Else
                                station.Favorite = True
                            End If
                        ElseIf Rating > 0 Then
                            'Add radio station to the favorites
                            station = New RadioLibrary.Radio.RadioStation
                            ' An unknown station is added only for a positive rating, under
                            ' category "Other". Its description is the setting plus " AM" for the
                            ' AM band and " FM" for every other band, as in "101.1 FM".
                            With station
                                .Category = "Other"
                                Select Case tuner.StationBand.Value
                                    Case Remote.MediaItemTypeEnum.AM
                                        .Description = tuner.StationSetting.Value & " AM"
                                    Case Else
                                        .Description = tuner.StationSetting.Value & " FM"
                                End Select
                                .Favorite = True
                                .RadioType = CType(tuner.StationBand.Value, Remote.MediaItemTypeEnum)
                                .Setting = tuner.StationSetting.Value
                            End With


                            ' New stations go into the shared StationEntries collection of the
                            ' radio database type.
                            RadioLibrary.Radio.RadioDataBase.StationEntries.Add(station)

                        End If
                    End If
                End If

            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The tuner commands share one pattern: act on the zone's current source, pause 500 ms, then
    ''' return the zone's now-playing item. A non-tuner source fails the check or the cast, and any
    ''' exception is swallowed, returning Nothing.
    ''' </summary>
    Public Function TunerBand(ByVal ZoneID As Integer, ByVal Band As Integer) As NowPlayingMediaItem Implements ISystemSvc.TunerBand
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource = SourceByZoneID(ZoneID)
                If Not (src Is Nothing) Then
                    If (src.IsTunerDevice()) Then
                        CType(src, AVSource_Tuner).SetTunerBand(CType(Band, Remote.MediaItemTypeEnum))
                        ' The 500 ms pause sits between the command and reading the state back,
                        ' and it blocks the calling thread for that time.
                        Thread.Sleep(500)
                        Return GetCurrentSong(ZoneID)
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

        Return Nothing
    End Function

    Public Function TunerDirect(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Station As String) As NowPlayingMediaItem Implements ISystemSvc.TunerDirect
        If (IsAppReadyAndLicenseValid()) Then
            Try
                ' CType throws for a non-tuner source; the exception is swallowed and Nothing
                ' returned.
                Dim tuner As AVSource_Tuner = CType(SourceByZoneID(ZoneID), AVSource_Tuner)
                If Not (tuner Is Nothing) Then
                    ' The requested band is written before tuning; the version 2 seek and step
                    ' methods skip this write when Band is -1.
                    tuner.StationBand.Value = CInt(Band)
                    tuner.TuneToStation(Station)
                    Thread.Sleep(500)
                    Return GetCurrentSong(ZoneID)
                End If
            Catch ex As Exception
            End Try
        End If

        Return Nothing
    End Function

    Public Function TunerScan(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Start As Boolean) As NowPlayingMediaItem Implements ISystemSvc.TunerScan
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim tuner As AVSource_Tuner = CType(SourceByZoneID(ZoneID), AVSource_Tuner)
                If Not (tuner Is Nothing) Then
                    tuner.StationBand.Value = CInt(Band)
                    tuner.TunerScan(Start)
                    Thread.Sleep(500)
                    Return GetCurrentSong(ZoneID)
                End If
            Catch ex As Exception
            End Try
        End If

        Return Nothing
    End Function

    Public Function TunerSeek(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As NowPlayingMediaItem Implements ISystemSvc.TunerSeek
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim tuner As AVSource_Tuner = CType(SourceByZoneID(ZoneID), AVSource_Tuner)
                If Not (tuner Is Nothing) Then
                    tuner.StationBand.Value = CInt(Band)
                    tuner.TunerSeek(Up)
                    Thread.Sleep(500)
                    Return GetCurrentSong(ZoneID)
                End If
            Catch ex As Exception
            End Try
        End If
        Return Nothing
    End Function

    Public Function TunerStep(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As NowPlayingMediaItem Implements ISystemSvc.TunerStep
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim tuner As AVSource_Tuner = CType(SourceByZoneID(ZoneID), AVSource_Tuner)
                If Not (tuner Is Nothing) Then
                    tuner.StationBand.Value = CInt(Band)
                    tuner.TunerStep(Up)
                    Thread.Sleep(500)
                    Return GetCurrentSong(ZoneID)
                End If
            Catch ex As Exception
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The version 2 tuner commands return GetCurrentSong2's item instead of the first-generation
    ''' one.
    ''' </summary>
    Public Function TunerBand2(ByVal ZoneID As Integer, ByVal Band As Integer) As NowPlayingMediaItem2 Implements ISystemSvc.TunerBand2
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim src As AVSource = SourceByZoneID(ZoneID)
                If Not (src Is Nothing) Then
                    If (src.IsTunerDevice()) Then
                        CType(src, AVSource_Tuner).SetTunerBand(CType(Band, Remote.MediaItemTypeEnum))
                        Thread.Sleep(500)
                        Return GetCurrentSong2(ZoneID)
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

        Return Nothing
    End Function

    Public Function TunerDirect2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Station As String) As NowPlayingMediaItem2 Implements ISystemSvc.TunerDirect2
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim tuner As AVSource_Tuner = CType(SourceByZoneID(ZoneID), AVSource_Tuner)
                If Not (tuner Is Nothing) Then
                    tuner.StationBand.Value = CInt(Band)
                    tuner.TuneToStation(Station)
                    Thread.Sleep(500)
                    Return GetCurrentSong2(ZoneID)
                End If
            Catch ex As Exception
            End Try
        End If

        Return Nothing
    End Function

    Public Function TunerScan2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Start As Boolean) As NowPlayingMediaItem2 Implements ISystemSvc.TunerScan2
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim tuner As AVSource_Tuner = CType(SourceByZoneID(ZoneID), AVSource_Tuner)
                If Not (tuner Is Nothing) Then
                    tuner.StationBand.Value = CInt(Band)
                    tuner.TunerScan(Start)
                    Thread.Sleep(500)
                    Return GetCurrentSong2(ZoneID)
                End If
            Catch ex As Exception
            End Try
        End If

        Return Nothing
    End Function

    Public Function TunerSeek2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal Up As Boolean) As NowPlayingMediaItem2 Implements ISystemSvc.TunerSeek2
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim tuner As AVSource_Tuner = CType(SourceByZoneID(ZoneID), AVSource_Tuner)
                If Not (tuner Is Nothing) Then
                    ' Band -1 keeps the tuner's current band.
                    If Not (Band = -1) Then
                        tuner.StationBand.Value = CInt(Band)
                    End If

                    tuner.TunerSeek(Up)
                    Thread.Sleep(500)
                    Return GetCurrentSong2(ZoneID)
                End If
            Catch ex As Exception
            End Try
        End If
        Return Nothing
    End Function

    Public Function TunerStep2(ByVal ZoneID As Integer, ByVal Band As Integer, ByVal up As Boolean) As NowPlayingMediaItem2 Implements ISystemSvc.TunerStep2
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim tuner As AVSource_Tuner = CType(SourceByZoneID(ZoneID), AVSource_Tuner)
                If Not (tuner Is Nothing) Then
                    If Not (Band = -1) Then
                        tuner.StationBand.Value = CInt(Band)
                    End If

                    tuner.TunerStep(up)
                    Thread.Sleep(500)
                    Return GetCurrentSong2(ZoneID)
                End If
            Catch ex As Exception
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists the display options configured for a browser source's device; each URL is the option's
    ''' base URL followed by the source's start page. Returns Nothing for non-browser sources,
    ''' devices without options, a closed gate or any exception.
    ''' </summary>
    Public Function GetBrowserOptionsForZone(ByVal ZoneID As Integer) As List(Of BrowserInfo) Implements ISystemSvc.GetBrowserOptionsForZone
        Dim biList As List(Of BrowserInfo)
        If (IsAppReadyAndLicenseValid()) Then
            Try
                Dim bsrc As AVSource_Browser = CType(SourceByZoneID(ZoneID), AVSource_Browser)
                If Not (bsrc Is Nothing) Then
                    Dim resolutionList As ArrayList = AVSource_Browser.GetBrowserResolutionOptions(bsrc.DeviceName.Value)
                    'There are resolution settings for the device. Use the supported resolutions else use the default resolution for the zone
                    If ((Not resolutionList Is Nothing) AndAlso (resolutionList.Count > 0)) Then
                        biList = New List(Of BrowserInfo)
                        For Each res As Remote.BrowserDeviceDisplayOption In resolutionList
                            Dim bi As New BrowserInfo
                            With bi
                                .Height = res.Height
                                .Width = res.Width
                                .URL = res.BaseURL & bsrc.StartPage.Value
                                .TouchEnabled = res.TouchEnabled
                            End With
                            biList.Add(bi)
                        Next

                        Return biList
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        Return Nothing
    End Function

#Region "Image Services"
    ''' <summary>
    ''' Delegates to the artwork cache's ID conversion.
    ''' </summary>
    Public Function GetArtworkIDAsInteger(ByVal ArtworkID As String) As Integer
        Return AlbumArtworkCache.GetArtworkIDAsInteger(ArtworkID)
    End Function

    ''' <summary>
    ''' Loads the no-cover-art image once into a Static cache, re-encoded as JPEG, and hands out a
    ''' new Artwork on each call. The new object shares the cached Data array, but GetArtwork2
    ''' assigns a fresh array instead of writing into it, so the cached copy stays intact. A missing
    ''' file or an exception leaves the cache empty, so loading is retried on the next call.
    ''' </summary>
    Private Function GetDefaultImage() As Artwork
        Static NoAlbumArt As Artwork = Nothing

        Try
            If (NoAlbumArt Is Nothing) Then
                If (System.IO.File.Exists(NoCoverArtPath)) Then
                    Dim NoAlbumArtImg As Image = Image.FromFile(NoCoverArtPath)
                    If (Not NoAlbumArtImg Is Nothing) Then
                        NoAlbumArt = New Artwork
                        With NoAlbumArt
                            .Height = NoAlbumArtImg.Height
                            .Width = NoAlbumArtImg.Width
                            ' Type holds the loaded file's pixel format, while Data holds the JPEG
                            ' re-encoding.
                            .Type = NoAlbumArtImg.PixelFormat

                            Dim ms As New MemoryStream()
                            NoAlbumArtImg.Save(ms, ImageFormat.Jpeg)
                            Dim bytes(CInt(ms.Length)) As Byte
                            .Data = bytes
                            ms.Seek(0, SeekOrigin.Begin)
                            ms.Read(.Data, 0, CInt(ms.Length))
                            ms.Close()
                        End With
                    End If

                End If
            End If

            If Not (NoAlbumArt Is Nothing) Then
                Dim rval As New Artwork
                With rval
                    .ArtworkID = NoAlbumArt.ArtworkID
                    .Data = NoAlbumArt.Data
                    .Height = NoAlbumArt.Height
                    .Type = NoAlbumArt.Type
                    .Width = NoAlbumArt.Width
                End With

                Return rval
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("Exception in GetDefaultImage(): " & ex.ToString())
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Image URLs for the current item of a media-player source, filtered by minimum size and
    ''' picture format. Returns Nothing for other sources or on any exception.
    ''' </summary>
    Public Function GetNowPlayingImageList(ByVal ZoneID As Integer, ByVal MinWidth As Integer, ByVal MinHeight As Integer, ByVal PictFormat As Integer) As String() Implements ISystemSvc.GetNowPlayingImageList
        Try
            Dim Src As AVSource = SourceByZoneID(ZoneID)
            If ((Not Src Is Nothing) AndAlso (Src.IsMediaPlayerDevice())) Then
                Dim LinkList As List(Of String) = CType(Src, AVSource_AudioPlayer).Player.GetNowPlayingImageURLs(MinWidth, MinHeight, CType(PictFormat, Remote.PictureFormatEnum))
                If Not LinkList Is Nothing Then
                    Return LinkList.ToArray()
                End If
            End If
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' One page of cached image IDs, together with the total count of cached items.
    ''' </summary>
    Public Function GetImageCacheCollection(ByVal StartIndex As Integer, ByVal MaxItems As Integer) As ImageCacheInfo Implements ISystemSvc.GetImageCacheCollection
        Dim ici As New ImageCacheInfo
        With ici
            .TotalItems = WMPInterface.MediaLibrary.Artwork.Cache.GetCachedItemCount()
            .ImageIDList = WMPInterface.MediaLibrary.Artwork.Cache.GetCachedItems(StartIndex, MaxItems)
        End With

        Return ici
    End Function
    ''' <summary>
    ''' One page of missing-artwork IDs; when no missing-artwork tracker exists, an empty
    ''' ImageCacheInfo is returned.
    ''' </summary>
    Public Function GetMissingImageCacheCollection(ByVal StartIndex As Integer, ByVal MaxItems As Integer) As ImageCacheInfo Implements ISystemSvc.GetMissingImageCacheCollection
        Dim ici As New ImageCacheInfo
        With ici
            If Not WMPInterface.MediaLibrary.Artwork.MissingArtwork Is Nothing Then
                .TotalItems = WMPInterface.MediaLibrary.Artwork.MissingArtwork.GetMissingAlbumArtworkCount()
                .ImageIDList = WMPInterface.MediaLibrary.Artwork.MissingArtwork.GetMissingAlbumArtworkList(StartIndex, MaxItems)
            End If
        End With

        Return ici
    End Function

    ''' <summary>
    ''' Bytes for a cached image ID, taken straight from the artwork cache.
    ''' </summary>
    Public Function GetImageAsBytes(ByVal ID As String) As Byte() Implements ISystemSvc.GetImageAsBytes
        Return WMPInterface.MediaLibrary.Artwork.Cache.GetArtworkAsBytes(ID)
    End Function

    ''' <summary>
    ''' Fetches artwork by ID and returns it as JPEG, sized and optionally reflected. The ID's form
    ''' picks where the image comes from, and the default image stands in when no data is found. The
    ''' result carries the final size with Type 1. Exceptions are logged and give Nothing, as does a
    ''' Nothing ID.
    ''' </summary>
    Public Function GetArtwork2(ByVal ID As String, ByVal ImageTransform As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal ReflectionPercent As Integer, ByVal BackgroundColor As Integer, ByVal MinWidthBeforeScaling As Integer, ByVal MinHeightBeforeScaling As Integer) As Artwork Implements ISystemSvc.GetArtwork2
        Try
            If Not (ID Is Nothing) Then
                Dim arti As Artwork
                Dim img As Image = Nothing

                'LanraLor is using the convention that all absolute URLs start with "http:" in its MediaItem collection
                If ID.StartsWith("http:") Then
                    arti = GetImageFromURL(ID)
                ElseIf ID.StartsWith("\\") Or ID.Substring(1).StartsWith(":\") Then
                    arti = GetIntraNetImage(ID)
                Else
                    arti = Music.GetCoverArtByID(ID) 'Get the image from its media library
                End If

                ' A missing image, or one without data, falls back to the default, which is itself
                ' Nothing when the default file is absent.
                If (arti Is Nothing) OrElse (arti.Data Is Nothing) Then
                    arti = GetDefaultImage()

                End If

                If ((arti IsNot Nothing) AndAlso (arti.Data IsNot Nothing)) Then
                    ' GDI+ reads from the stream for as long as the image lives, so it stays open.
                    img = Image.FromStream(New IO.MemoryStream(arti.Data))
                End If

                If Not (img Is Nothing) Then

                    ' Scaling happens only when both dimensions exceed the minima; otherwise the
                    ' image keeps its size and is only converted to 32-bit ARGB on the background
                    ' color. GetArtwork passes minima of 0, so any image with a positive size is
                    ' scaled.
                    If img.Height > MinHeightBeforeScaling And img.Width > MinWidthBeforeScaling Then
                        img = ImageServices.TransformImage(img, CType(ImageTransform, ImageModeEnum), Width, Height, Color.FromArgb(BackgroundColor))
                    Else
                        img = ImageServices.ConvertImageTo32ARGBFormat(img, Color.FromArgb(BackgroundColor))
                    End If

                    ' Reflection works on the already sized image.
                    If (ReflectionPercent > 0) Then
                        img = ImageServices.ReflectImage(img, ReflectionPercent, Color.FromArgb(BackgroundColor))
                    End If

                    ' The fields of arti are overwritten here. When arti came from GetDefaultImage
                    ' it is a fresh wrapper, so the cached default keeps its own fields.
                    With arti
                        .Height = img.Height
                        .Width = img.Width
                        .Type = 1
                        Dim ms As New MemoryStream()
                        img.Save(ms, ImageFormat.Jpeg)
                        Dim bytes(CInt(ms.Length)) As Byte
                        .Data = bytes
                        ms.Seek(0, SeekOrigin.Begin)
                        ms.Read(.Data, 0, CInt(ms.Length))
                        ms.Close()
                    End With

                    img.Dispose()
                End If
                Return arti
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("Exception in GetArtwork2: " & ex.ToString())
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first installed encoder whose MIME type matches exactly, or Nothing when none
    ''' does.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders() As ImageCodecInfo
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a local or network file into an Artwork when the resolved path lies under the
    ''' application's base directory and the file exists; ArtworkID keeps the path as given. Returns
    ''' Nothing otherwise, including on exceptions such as invalid path characters.
    ''' </summary>
    Private Shared Function GetIntraNetImage(ByVal Path As String) As Artwork
        Try

            ' Only a file inside the program's folder is read.
            Dim FullPath As String = IO.Path.GetFullPath(Path)
            ' GetFullPath resolves relative and ".." segments first, so the case-insensitive
            ' prefix comparison judges the path by where it actually points.
            If FullPath.StartsWith(AppDomain.CurrentDomain.BaseDirectory, StringComparison.OrdinalIgnoreCase) AndAlso IO.File.Exists(FullPath) Then
                Dim ai As New Artwork
                With ai
                    .Data = IO.File.ReadAllBytes(FullPath)
                    .ArtworkID = Path
                End With
                Return ai
            End If
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the artwork cache to fetch the URL, then polls every 100 ms while the download is in
    ''' progress, for at most MaxWaitForImageDownload; the default 5000 ms allows 50 polls. Only an
    ''' Available status yields an Artwork; a timeout, a failure or an exception gives Nothing.
    ''' </summary>
    Private Shared Function GetImageFromURL(ByVal URL As String) As Artwork
        Try
            'Caching Code

            Dim MaxWaitTime As Integer = MaxWaitForImageDownload
            Dim CacheStatus As ArtworkCacheStatus = Devices.WMPInterface.MediaLibrary.Artwork.Cache.AddArtworkFromURLToCache(URL)
            If (CacheStatus = ArtworkCacheStatus.InProcess) Then
                While ((MaxWaitTime > 0) And (CacheStatus = ArtworkCacheStatus.InProcess))
                    System.Threading.Thread.Sleep(100)
                    MaxWaitTime = MaxWaitTime - 100
                    CacheStatus = Devices.WMPInterface.MediaLibrary.Artwork.Cache.isArtworkInCache(URL)
                End While
            End If
            If (CacheStatus = ArtworkCacheStatus.Available) Then
                Dim ai As ArtworkInfo = Devices.WMPInterface.MediaLibrary.Artwork.Cache.GetArtworkInfoFromCache(URL)
                If Not (ai Is Nothing) Then
                    Dim retVal As New Artwork
                    With ai
                        retVal.ArtworkID = URL
                        retVal.Data = .ImageData
                        retVal.Type = .Type
                        retVal.Height = .Height
                        retVal.Width = .Width
                    End With
                    Return retVal
                End If

            End If

        Catch ex As Exception
            ApplicationGlobals.Globals.Log("Exception in GetImageFromURL: " & ex.ToString())
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Compatibility wrapper that calls GetArtwork2 with transform mode 1, a square box of
    ''' MaxImageWidthHeight, no reflection, background value 0 and minima of 0.
    ''' </summary>
    Public Function GetArtwork(ByVal MediaItemID As String, ByVal MediaType As Integer, ByVal MaxImageWidthHeight As Integer) As Artwork Implements ISystemSvc.GetArtwork
        If (IsAppReadyAndLicenseValid()) Then
            Return GetArtwork2(MediaItemID, 1, MaxImageWidthHeight, MaxImageWidthHeight, 0, 0, 0, 0)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds one key/value attribute pair; every attribute list in this class is filled through
    ''' it.
    ''' </summary>
    Private Function CreateKeyValueElem(ByVal Key As String, ByVal Value As String) As KeyValueElem
        Dim kv As New KeyValueElem
        kv.Key = Key
        kv.Value = Value

        Return kv
    End Function
    ''' <summary>
    ''' Returns the value of the first entry whose key matches by String.CompareTo, a
    ''' culture-sensitive comparison, or Nothing when the key is absent.
    ''' </summary>
    Private Function GetValueForKey(ByVal Attributes As List(Of KeyValueElem), ByVal Key As String) As String
        For Each kve As KeyValueElem In Attributes
            If (kve.Key.CompareTo(Key) = 0) Then
                Return kve.Value
            End If
        Next

        Return Nothing

    End Function

#End Region

    ''' <summary>
    ''' Version 2 search within one collection, passed straight to the navigation object.
    ''' </summary>
    Public Function SearchMediaCollection2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As MediaItem2 Implements ISystemSvc.SearchMediaCollection2
        If (IsAppReadyAndLicenseValid()) Then
            Return Music.SearchForMediaServiceItems2(CollectionID, StartIndex, MaxItems, SearchText)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' With OnlySearchCurrentMusicService set and a media-player source, only the library of the
    ''' item now playing is searched. If that finds nothing, the method calls itself with the flag
    ''' False, which searches the collection the source is attached to. Otherwise, and for
    ''' non-player sources, the source's own collection is searched. Returns Nothing when no
    ''' collection or library ID can be found.
    ''' </summary>
    Public Function SearchMediaCollectionByZone(ByVal ZoneID As Integer, ByVal OnlySearchCurrentMusicService As Boolean, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As MediaItem2 Implements ISystemSvc.SearchMediaCollectionByZone
        If (IsAppReadyAndLicenseValid()) Then
            If Not (CurrentMatrix.Matrix Is Nothing) Then
                Dim src As AVSource = SourceByZoneID(ZoneID)
                If (Not src Is Nothing) Then
                    If (((src.IsMediaPlayerDevice()) And (OnlySearchCurrentMusicService = True))) Then
                        'To limit the searching to a single media device, retrieve the MediaLibrary
                        'collection that the source is attached to.

                        'First find the media device
                        Dim audioSrc As AVSource_AudioPlayer = CType(src, AVSource_AudioPlayer)
                        Dim mItem As MediaItemTrackOrStream = audioSrc.Player.GetNowPlayingitem(audioSrc.Player.GetNowPlayingSongIndex)
                        If Not (mItem Is Nothing) Then
                            If Not (mItem.MediaLibraryID Is Nothing) Then
                                Dim MediaLibraryList As New List(Of String)
                                MediaLibraryList.Add(mItem.MediaLibraryID)
                                ' musicCollection is returned as is when it has items; MediaItems
                                ' being Nothing or empty triggers the wider search.
                                Dim musicCollection As MediaItem2 = Music.SearchLibsForMediaItems(MediaLibraryList, StartIndex, MaxItems, SearchText)
                                If (musicCollection.MediaItems Is Nothing) OrElse (musicCollection.MediaItems.Count = 0) Then
                                    'Fall through to search through all media libraries.
                                    Return SearchMediaCollectionByZone(ZoneID, False, StartIndex, MaxItems, SearchText)
                                End If
                                Return musicCollection

                            End If
                        Else
                            'Attempt to get the source's collection directly if the current playing media.
                            Dim mediaCollection As MediaItem2 = Music.GetMediaCollectionForSource2(src)
                            If Not mediaCollection Is Nothing Then
                                Return Music.SearchForMediaServiceItems2(mediaCollection.ID, StartIndex, MaxItems, SearchText)
                            End If
                        End If
                    Else
                        ' If you are searching for Tuners then a music service collection should be returned.

                        Dim mediaCollection As MediaItem2 = Music.GetMediaCollectionForSource2(src)
                        If Not mediaCollection Is Nothing Then
                            Return Music.SearchForMediaServiceItems2(mediaCollection.ID, StartIndex, MaxItems, SearchText)
                        End If

                    End If
                End If
            End If

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Attribute search is passed through unchanged.
    ''' </summary>
    Public Function SearchMediaCollectionByAttribute2(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchAttribute As Integer) As MediaItem2 Implements ISystemSvc.SearchMediaCollectionByAttribute2
        If (IsAppReadyAndLicenseValid()) Then
            Return Music.SearchMediaCollectionByAttribute2(CollectionID, StartIndex, MaxItems, SearchText, SearchAttribute)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Searches discs and radio together across all attributes.
    ''' </summary>
    Public Function SearchMediaCollection(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchType As Integer, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection Implements ISystemSvc.SearchMediaCollection
        If (IsAppReadyAndLicenseValid()) Then
            Return Music.SearchForMediaServiceItems(CollectionID, StartIndex, MaxItems, SearchText, SearchTypeEnum.ByDisc Or SearchTypeEnum.ByRadio, SearchByAttributeEnum.SearchAll, IncludeAttributes)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Attribute 4 is routed to the playlist search, which takes neither paging nor the attribute
    ''' list; every other value goes to the collection search.
    ''' </summary>
    Public Function SearchMediaCollectionByAttribute(ByVal CollectionID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String, ByVal SearchAttribute As Integer, ByVal IncludeAttributes As List(Of KeyValueElem)) As MediaCollection Implements ISystemSvc.SearchMediaCollectionByAttribute
        If (IsAppReadyAndLicenseValid()) Then
            If (SearchAttribute = 4) Then 'Playlists
                Return Music.SearchForPlaylistItems(CollectionID, SearchText)
            End If
            Return Music.SearchForMediaServiceCollections(CollectionID, StartIndex, MaxItems, SearchText, CType(SearchAttribute, SearchByAttributeEnum), IncludeAttributes)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Delegates to the shared notification manager.
    ''' </summary>
    Public Function GetIPMulticastGroupInfo() As IPMulticastGroupInfo Implements ISystemSvc.GetIPMulticastGroupInfo
        Return NotifyMgr.GetIPMulticastGroupInfo()
    End Function

    ''' <summary>
    ''' Orders zone snapshots by packed sort index, with Nothing sorting first. For example, 65536
    ''' (section 1, row 0) comes after 1 (section 0, row 1).
    ''' </summary>
    Private Class CompareZonesBySortIndex
        Implements IComparer(Of ZoneInfo)
        Public Function Compare(ByVal x As ZoneInfo, ByVal y As ZoneInfo) As Integer Implements IComparer(Of ZoneInfo).Compare
            If (x Is Nothing) Then
                If (y Is Nothing) Then
                    ' If x is nothing and y is nothing, they're
                    ' equal.
                    Return 0
                Else
                    ' If x is nothing and y is not nothing, y
                    ' is greater.
                    Return -1
                End If
            Else
                ' If x is not nothing.
                If (y Is Nothing) Then
                    ' ...and y is nothing, x is greater.
                    Return 1
                Else
                    ' ...and y is not nothing, compare the sort indices.
                    Return x.LocationSortIndex - y.LocationSortIndex
                End If
            End If
        End Function
    End Class

    ''' <summary>
    ''' Name order with zones ahead of groups: a zone named "Patio" comes before a group named
    ''' "All", and within each kind names compare ignoring case.
    ''' </summary>
    Private Class CompareZones
        Implements IComparer(Of ZoneInfo)
        Public Function Compare(ByVal x As ZoneInfo, ByVal y As ZoneInfo) As Integer Implements IComparer(Of ZoneInfo).Compare

            If (x Is Nothing) Then

                If (y Is Nothing) Then
                    ' If x is nothing and y is nothing, they're
                    ' equal.
                    Return 0
                Else
                    ' If x is nothing and y is not nothing, y
                    ' is greater.
                    Return -1
                End If
            Else
                ' If x is not nothing.
                If (y Is Nothing) Then
                    ' ...and y is nothing, x is greater.
                    Return 1
                Else
                    ' ...and y is not nothing, zones come before zone groups, then compare by name.

                    If (x.ZoneID >= ZoneGroupOffset) Then
                        'Zone group

                        If (y.ZoneID >= ZoneGroupOffset) Then
                            'Zone group

                            Return String.Compare(x.Name, y.Name, True)

                        Else
                            'Zone
                            Return 1
                        End If

                    Else
                        'Zone
                        If (y.ZoneID >= ZoneGroupOffset) Then
                            'Zone group
                            Return -1
                        Else
                            'Zone
                            Return String.Compare(x.Name, y.Name, True)
                        End If
                    End If
                End If
            End If
        End Function
    End Class

    ''' <summary>
    ''' Packs and unpacks the location sort index, with the section in the high 16 bits and the row
    ''' in the low 16. Section 2 and row 3 give 131075, and setting Value to 131075 gives back 2 and
    ''' 3.
    ''' </summary>
    Private Class SortIndex
        ''' <summary>
        ''' The two-argument form builds an index from its parts; packing happens only when Value is
        ''' read.
        ''' </summary>
        Public Sub New(ByVal LocationSortIndexSection As Integer, ByVal LocationSortIndexRow As Integer)
            _Row = LocationSortIndexRow
            _Section = LocationSortIndexSection
        End Sub

        Public Sub New(ByVal LocationSortIndex As Integer)
            ' Unpacks through the Value setter.
            Me.Value = LocationSortIndex
        End Sub

        Private _Row As Integer
        Private _Section As Integer

        Public Property Row As Integer
            Get
                Return _Row
            End Get
            Set(ByVal value As Integer)
                _Row = value
            End Set

        End Property

        Public Property Section As Integer
            Get
                Return _Section
            End Get
            Set(ByVal value As Integer)
                _Section = value
            End Set

        End Property


        ''' <summary>
        ''' Typed as Object, so the shifts and the And in the setter are evaluated at run time on
        ''' the boxed value. Unpacking -1 gives Section -1 and Row 65535, which pack back to -1.
        ''' </summary>
        Public Property Value As Object
            Get
                Return (_Section << 16) + _Row
            End Get
            Set(ByVal value As Object)
                ' The right shift keeps the sign, so a negative packed value gives a negative
                ' section.
                _Section = value >> 16
                _Row = value And &HFFFF
            End Set

        End Property

    End Class

End Class
