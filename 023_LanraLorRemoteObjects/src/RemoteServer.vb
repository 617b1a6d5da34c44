' Exposes the current AV matrix switch to remote clients through iSysInfo, turning live zones,
' sources, zone groups and wakeup schedules into Remote snapshot objects and writing client
' changes back onto the device properties. The shared _matrix and _SystemInfo caches are built
' together by SetupSystemInfo, which runs when the matrix raises NotifyMatrixChanged or
' DeviceSettingsChanged, or lazily from GetSystemInfo. Until then, the zone, source and group
' members return defaults or do nothing. Most zone members take an ID plus a ZoneGroup flag: True
' looks up a MultiZoneGroup by its ID, and False indexes the Zones collection directly.
' Configuration edits raise the shared ConfigurationChanged event, and simulated keypad presses
' raise VirtualKeypadPress locally before some models also get a hardware keypad message.
Option Explicit On

Imports System.Linq
Imports System.Timers
Imports Devices
Imports Devices.AVMatrixSwitch
Imports Remote

'Class that exposes local functions and properties across the Remoting bridge    
Public Class RemoteServer : Inherits MarshalByRefObject : Implements iSysInfo

    ''' <summary>
    ''' ConfigurationChanged is Shared, so one handler sees changes raised by every RemoteServer
    ''' instance; the args say which area changed, which here is ZoneSettings or RepeatStatus.
    ''' </summary>
    Public Delegate Sub ConfigurationChangedEventHandler(ByVal sender As Object, ByVal e As ConfigurationEventArgs)
    Public Shared Event ConfigurationChanged As ConfigurationChangedEventHandler

    ''' <summary>
    ''' Raised only by SimulateKeypadPress, with the matrix as sender and the zone's current source
    ''' in the args.
    ''' </summary>
    Public Delegate Sub VirtualKeypadPressEventHandler(ByVal sender As BaseObjects.BaseObject, ByVal e As KeypadEventArgs)
    Public Event VirtualKeypadPress As VirtualKeypadPressEventHandler

    Public Delegate Sub VirtualRemoteButtonPressEventHandler(ByVal sender As BaseObjects.BaseObject, ByVal e As KeypadEventArgs)
    Public Event VirtualRemoteButtonPress As VirtualRemoteButtonPressEventHandler

    ''' <summary>
    ''' Shared cache of CurrentMatrix.Matrix, replaced only by SetupSystemInfo. Each zone, source
    ''' and group member checks it for Nothing first, so no matrix means default results and ignored
    ''' writes.
    ''' </summary>
    Private Shared _matrix As AVMatrixSwitchBase
    ''' <summary>
    ''' Set in the same call as _matrix, so whenever _matrix is not Nothing this holds the matching
    ''' SystemType that InitZoneInfo switches on. It stays Nothing when there is no matrix.
    ''' </summary>
    Private Shared _SystemInfo As SystemInfo
    ''' <summary>
    ''' A single shared instance that UpdateAppStatus overwrites and returns on each call; its
    ''' license fields keep earlier values while the app is not yet initialized.
    ''' </summary>
    Public Shared _status As New Remote.AppStatus

    ''' <summary>
    ''' In VB, field initializers run after MyBase.New, so AllZonesSleepDelayTimer already exists
    ''' when its Elapsed handler is attached below.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Each RemoveHandler before its AddHandler leaves at most one subscription of this
        ' instance's handler per event. Both matrix events go to the same handler, so a matrix
        ' swap and a settings change each rebuild the cached info.
        RemoveHandler Devices.AVMatrixSwitch.CurrentMatrix.NotifyMatrixChanged, AddressOf Me.NotifyMatrixChangedHandler
        AddHandler Devices.AVMatrixSwitch.CurrentMatrix.NotifyMatrixChanged, AddressOf Me.NotifyMatrixChangedHandler
        RemoveHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.DeviceSettingsChanged, AddressOf Me.NotifyMatrixChangedHandler
        AddHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.DeviceSettingsChanged, AddressOf Me.NotifyMatrixChangedHandler
        RemoveHandler AllZonesSleepDelayTimer.Elapsed, AddressOf AllZonesSleepDelayTimerHandler
        AddHandler AllZonesSleepDelayTimer.Elapsed, AddressOf AllZonesSleepDelayTimerHandler
    End Sub

    ''' <summary>
    ''' The sender and args are ignored; the handler re-reads the current matrix instead of using
    ''' the one that raised the event.
    ''' </summary>
    Public Sub NotifyMatrixChangedHandler(ByVal sender As AVMatrixSwitchBase, ByVal e As System.EventArgs)
        SetupSystemInfo()
    End Sub

    ''' <summary>
    ''' Rebuilds both shared caches from whatever matrix is current. The result is seen by every
    ''' instance, because both fields are Shared.
    ''' </summary>
    Public Sub SetupSystemInfo()
        ' Cleared first so that a missing matrix leaves no stale info describing the previous one.
        _SystemInfo = Nothing

        'cache matrix model reference
        _matrix = Devices.AVMatrixSwitch.CurrentMatrix.Matrix

        'setup system info
        If Not _matrix Is Nothing Then
            ' A new SystemInfo is built on each rebuild rather than the old object being updated
            ' in place.
            _SystemInfo = New Remote.SystemInfo
            With _SystemInfo
                ' Counts are copied as plain values, so later changes to the matrix show up here
                ' only after the next rebuild.
                .NumberSources = _matrix.NumberOfSources.Value
                .NumberSystemUnits = _matrix.NumberOfControllers.Value
                .NumberZones = _matrix.NumberOfZones.Value
                .SystemType = _matrix.ManufacturerModel.Value 'enum should match between remote and DLL 
                .Version = ApplicationGlobals.Globals.glbLanraLorVersion

                ' Flags are combined with Or. For example, NUVO_Grand_Concerto gets Remote,
                ' SupportHardwareKeypadLock and RFIR but no party or master mode. A SystemType
                ' that matches no Case keeps whatever SystemCapabilities value the new SystemInfo
                ' started with.
                Select Case .SystemType
                    Case Remote.ControllerTypeEnum.LanraLor
                        .SystemCapabilities = Remote.SystemCapabilitiesEnum.Remote Or Remote.SystemCapabilitiesEnum.Thermostat
                    Case Remote.ControllerTypeEnum.Rio, Remote.ControllerTypeEnum.NUVONE
                        .SystemCapabilities = Remote.SystemCapabilitiesEnum.RFIR
                    Case Remote.ControllerTypeEnum.NUVO_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia
                        .SystemCapabilities = Remote.SystemCapabilitiesEnum.Remote Or Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock Or Remote.SystemCapabilitiesEnum.SupportHardwarePartyMode Or Remote.SystemCapabilitiesEnum.SupportHardwareMasterMode Or Remote.SystemCapabilitiesEnum.RFIR
                    Case Remote.ControllerTypeEnum.NUVO_Grand_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia_E6G
                        .SystemCapabilities = Remote.SystemCapabilitiesEnum.Remote Or Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock Or Remote.SystemCapabilitiesEnum.RFIR
                    Case Remote.ControllerTypeEnum.Russound_CAV_6_6, Remote.ControllerTypeEnum.Russound_CAM_6_6, Remote.ControllerTypeEnum.Russound_CAA66, Remote.ControllerTypeEnum.Russound_CAS44
                        .SystemCapabilities = Remote.SystemCapabilitiesEnum.Remote Or Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock Or Remote.SystemCapabilitiesEnum.SupportHardwarePartyMode Or Remote.SystemCapabilitiesEnum.SupportHardwareMasterMode
                    Case Remote.ControllerTypeEnum.LanraLorXLe, Remote.ControllerTypeEnum.LanraLorXLi, Remote.ControllerTypeEnum.LanraLorDemo
                        .SystemCapabilities = Remote.SystemCapabilitiesEnum.Remote Or Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock Or Remote.SystemCapabilitiesEnum.SupportHardwareMasterMode Or Remote.SystemCapabilitiesEnum.Connectors Or Remote.SystemCapabilitiesEnum.RFIR
                End Select

                'get vendor name and image resource IDs
                Dim cust As New LanraLor.Custom.VendorCustomization
                ' The vendor fields are filled only when the customization returns settings;
                ' otherwise they keep the new SystemInfo's initial values.
                Dim Settings As LanraLor.Custom.VendorSettings = cust.Settings
                If Not Settings Is Nothing Then
                    .VendorName = Settings.VendorName
                    .VendorProductName = Settings.VendorProductName
                    .VendorWebSiteURL = Settings.VendorWebSiteURL
                    .VendorIPhoneStartupImageID = Settings.VendorIPhoneStartupImageID
                    .VendorIPhoneBackgroundImageID = Settings.VendorIPhoneBackgroundImageID
                    .VendorIPhoneDefaultRoomImageID = Settings.VendorIPhoneDefaultRoomImageID
                    .VendorBrowserWatermarkImageID = Settings.VendorBrowserWatermarkImageID
                    .VendorBrowserBackgroundImageID = Settings.VendorBrowserBackgroundImageID
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Builds one ZoneInfo per zone index from 0 to NumberOfZones minus 1, and returns an empty
    ''' list when there is no matrix. The list is rebuilt from the live zones on every call.
    ''' </summary>
    Public Function InitZoneInfo() As ArrayList
        Dim zone As Devices.AVMatrixSwitch.AVZone
        Dim lst As New ArrayList
        If Not _matrix Is Nothing Then
            For ix As Integer = 0 To _matrix.NumberOfZones.Value - 1

                zone = _matrix.Zones(ix)
                Dim newZone As New Remote.ZoneInfo
                ' Adding before filling is harmless, because the With block below fills the same
                ' object the list already holds.
                lst.Add(newZone)

                With newZone
                    .Balance = zone.Balance.Value
                    .Bass = zone.Bass.Value
                    .DND = zone.DND.Value
                    .Hidden = zone.Hide.Value
                    .ID = zone.ZoneID.Value
                    .Mute = zone.Mute.Value
                    .Name = zone.DisplayName.Value
                    .Power = zone.Power.Value
                    .SourceID = zone.Source.Value
                    .Treble = zone.Treble.Value
                    .Volume = zone.Volume.Value
                    .ZoneGroupID = zone.ZoneGroupID.Value

                    .MaxVolume = zone.MaxVolume.Value
                    .DND = zone.DND.Value
                    .Loudness = zone.Loudness.Value
                    ' Goes through the Master property, so the model-specific rule applies:
                    ' zone-level Master on the Russound_CAV_6_6 and NUVO_Concerto families, and
                    ' the group item's Master masked by DND elsewhere.
                    .Master = Me.Master(ix)
                    .Lock = zone.Lock.Value
                    ' A fixed-volume zone reports NonAdjustable whatever its configured type is.
                    ' Otherwise the device value is cast by number into the remote enum.
                    If (zone.EnableFixedVolume.Value) Then
                        .VolumeControlType = Remote.VolumeControlTypeEnum.NonAdjustable
                    Else
                        .VolumeControlType = CType(zone.VolumeControlType.Value, Remote.VolumeControlTypeEnum)
                    End If
                    .LastZoneChangeID = zone.GetLastZoneChangeID

                    Select Case _SystemInfo.SystemType

                        ' These per-zone flags are set apart from
                        ' SystemInfo.SystemCapabilities and are not the same set. For example,
                        ' the XL types get no RFIR here, and LanraLor gets no
                        ' Thermostat.
                        Case Remote.ControllerTypeEnum.LanraLorXLe, Remote.ControllerTypeEnum.LanraLorXLi, Remote.ControllerTypeEnum.LanraLorDemo
                            .SysCapabilities = Remote.SystemCapabilitiesEnum.Remote Or Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock Or Remote.SystemCapabilitiesEnum.SupportHardwareMasterMode Or Remote.SystemCapabilitiesEnum.Connectors

                        Case Remote.ControllerTypeEnum.Rio, Remote.ControllerTypeEnum.NUVONE
                            .SysCapabilities = Remote.SystemCapabilitiesEnum.RFIR

                        Case Remote.ControllerTypeEnum.LanraLor
                            .SysCapabilities = Remote.SystemCapabilitiesEnum.Remote

                        Case Remote.ControllerTypeEnum.NUVO_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia
                            ' Derived from the Master value just set. For example, Master True
                            ' with DND True gives PartyMode False, and Master True with DND False
                            ' gives True.
                            .PartyMode = newZone.Master And (newZone.DND = False)
                            .SysCapabilities = Remote.SystemCapabilitiesEnum.Remote Or Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock Or Remote.SystemCapabilitiesEnum.SupportHardwarePartyMode Or Remote.SystemCapabilitiesEnum.SupportHardwareMasterMode Or Remote.SystemCapabilitiesEnum.RFIR

                        Case Remote.ControllerTypeEnum.NUVO_Grand_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia_E6G
                            ' The cast relies on those two models building
                            ' NUVO_Grand_Concerto_Zone objects, which carry the Group property
                            ' that the base AVZone lacks.
                            .Group = CType(zone, Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).Group.Value
                            .SysCapabilities = Remote.SystemCapabilitiesEnum.Remote Or Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock Or Remote.SystemCapabilitiesEnum.RFIR

                        Case Remote.ControllerTypeEnum.Russound_CAV_6_6, Remote.ControllerTypeEnum.Russound_CAM_6_6, Remote.ControllerTypeEnum.Russound_CAA66, Remote.ControllerTypeEnum.Russound_CAS44
                            ' This cast relies on Russound matrices building
                            ' Russound_CAV_6_6_Zone objects for every zone.
                            .PartyMode = CType(zone, Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).PartyMode.Value
                            .SysCapabilities = Remote.SystemCapabilitiesEnum.Remote Or Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock Or Remote.SystemCapabilitiesEnum.SupportHardwarePartyMode Or Remote.SystemCapabilitiesEnum.SupportHardwareMasterMode

                    End Select
                End With
            Next
        End If
        ' Returns an untyped ArrayList whose elements are Remote.ZoneInfo, in zone index order.
        Return lst
    End Function

    ''' <summary>
    ''' Builds one SourceInfo per source index from 0 to NumberOfSources minus 1; the list is empty
    ''' when there is no matrix.
    ''' </summary>
    Public Function InitSourceInfo() As ArrayList
        Dim Lst As New ArrayList
        Dim src As Devices.AVMatrixSwitch.AVSource
        If Not _matrix Is Nothing Then
            For ix As Integer = 0 To _matrix.NumberOfSources.Value - 1

                src = _matrix.Sources(ix)
                Dim newSource As New Remote.SourceInfo
                Lst.Add(newSource)
                With newSource
                    .ID = src.SourceID.Value
                    ' The docked flag comes from the single global iPod object, so every source in
                    ' one call reports the same value, which is False when that global is absent.
                    If Not Devices.iPod.Globals.glbiPod Is Nothing Then
                        .iPodDocked = Devices.iPod.Globals.glbiPod.iPodDocked
                    Else
                        .iPodDocked = False
                    End If
                    .Name = src.DisplayName.Value
                    .SourceLockedByZone = src.GetSourceLock()
                    .SourceInputGain = src.InputGain.Value
                    .SourceType = CType(src.SourceType.Value, Remote.SourceTypeEnum)
                    .LastSourceChangeID = src.GetLastSourceChangeID
                    ' Only media-player and tuner sources get the extra fields; other source types
                    ' leave Repeat, Shuffle and the tuner fields at their defaults.
                    If AVSource.IsMediaPlayerDevice(.SourceType) Then
                        ' Any nonzero RepeatEx counts as repeating. For example, RepeatEx 2 gives
                        ' Repeat True, and only 0 gives False. The cast relies on media-player
                        ' types being AVSource_AudioPlayer objects.
                        If Not CType(src, Devices.AVMatrixSwitch.AVSource_AudioPlayer).RepeatEx.Value = 0 Then
                            .Repeat = True
                        Else
                            .Repeat = False
                        End If
                        .Shuffle = CType(src, Devices.AVMatrixSwitch.AVSource_AudioPlayer).Shuffle.Value

                        .isInternetRadioMode = CType(src, Devices.AVMatrixSwitch.AVSource_AudioPlayer).iNetRadioMode.Value

                    ElseIf AVSource.IsTunerDevice(.SourceType) Then

                        ' The cast relies on tuner source types being AVSource_Tuner objects. It
                        ' reports both the configured bands and the currently selected band.
                        .TunerTypesConfigured = CType(src, Devices.AVMatrixSwitch.AVSource_Tuner).TunerTypesConfigured

                        .TunerTypeSelected = CType(src, Devices.AVMatrixSwitch.AVSource_Tuner).StationBand.Value

                    End If
                End With
            Next
        End If
        Return Lst
    End Function

    ''' <summary>
    ''' No caching: each remote call rebuilds the full source list from the live matrix.
    ''' </summary>
    Public Function GetSourceInfo() As ArrayList Implements Remote.iSysInfo.GetSourceInfo
        Return InitSourceInfo()
    End Function

    ''' <summary>
    ''' Lazy initialization. If nothing is cached yet, one rebuild is tried; the result is still
    ''' Nothing when no matrix is present, so the next call tries again.
    ''' </summary>
    Public Function GetSystemInfo() As Remote.SystemInfo Implements Remote.iSysInfo.GetSystemInfo
        If _SystemInfo Is Nothing Then
            SetupSystemInfo()
        End If

        Return _SystemInfo
    End Function

    ''' <summary>
    ''' Like GetSourceInfo, this rebuilds the zone list on each call.
    ''' </summary>
    Public Function GetZoneInfo() As ArrayList Implements Remote.iSysInfo.GetZoneInfo
        Return InitZoneInfo()
    End Function

    ''' <summary>
    ''' zoneID is used as an index into Zones, and key is cast by number to AVKeypadButtons. Local
    ''' listeners are notified first, then only the Russound_CAV_6_6 and NUVO_Grand_Concerto
    ''' families forward the key to the hardware; other models only raise the event.
    ''' </summary>
    Public Sub SimulateKeypadPress(ByVal zoneID As Integer, ByVal key As Integer) Implements Remote.iSysInfo.SimulateKeypadPress
        If Not _matrix Is Nothing Then
            RaiseEvent VirtualKeypadPress(_matrix, New KeypadEventArgs(zoneID, _matrix.Zones(zoneID).Source.Value, CType(key, Remote.AVKeypadButtons))) 'raise event for local listeners

            Select Case _matrix.ManufacturerModel.Value
                Case Remote.ControllerTypeEnum.Russound_CAV_6_6, Remote.ControllerTypeEnum.Russound_CAM_6_6, Remote.ControllerTypeEnum.Russound_CAA66, Remote.ControllerTypeEnum.Russound_CAS44
                    CType(_matrix, Devices.AVMatrixSwitch.Russound_CAV_6_6).SendKeypadMessage(zoneID, CType(key, Remote.AVKeypadButtons))
                Case Remote.ControllerTypeEnum.NUVO_Grand_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia_E6G
                    CType(_matrix, Devices.AVMatrixSwitch.NUVO_Grand_Concerto).SendKeypadMessage(zoneID, CType(key, Remote.AVKeypadButtons))
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Copies the four progress values from NotifyAppStatus into the shared status object. The
    ''' license is checked only once initialization has finished, using a new License object each
    ''' time.
    ''' </summary>
    Public Function UpdateAppStatus() As Remote.AppStatus
        _status.Initialized = LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized
        _status.Ready = LanraLor.AppStatusNotification.NotifyAppStatus.TaskCompleted
        _status.InitProgress = LanraLor.AppStatusNotification.NotifyAppStatus.TaskProgress
        _status.InitPhase = LanraLor.AppStatusNotification.NotifyAppStatus.TaskName


        If _status.Initialized Then
            'if lanralor is ready, verify license status
            Dim lic As New License.License

            ' LicenseExpired is the inverse of IsLicenseValid, so an invalid license for any
            ' reason reports as expired.
            _status.LicenseExpired = Not lic.IsLicenseValid
            _status.LicenseType = lic.LicenseType
        End If

        Return _status
    End Function
    ''' <summary>
    ''' The same shared AppStatus instance is returned on every call.
    ''' </summary>
    Public Function GetApplicationStatus() As Remote.AppStatus Implements iSysInfo.GetApplicationStatus
        Return UpdateAppStatus()
    End Function

    ''' <summary>
    ''' For a group, each member zone is refreshed by its own ZoneID, and an unknown group ID does
    ''' nothing. For a single zone, the ID is passed straight to RefreshZoneInformation.
    ''' </summary>
    Public Sub Refresh(ByVal ZoneOrZoneGroupID As Integer, ByVal ZoneGroup As Boolean) Implements Remote.iSysInfo.Refresh
        If Not _matrix Is Nothing Then
            If ZoneGroup Then
                Dim zoneGrp As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID)
                If Not zoneGrp Is Nothing Then
                    For Each zone As MultiZoneGroupItem In zoneGrp.Zones
                        _matrix.RefreshZoneInformation(zone.ZoneID.Value)
                    Next
                End If
            Else
                _matrix.RefreshZoneInformation(ZoneOrZoneGroupID)
            End If
        End If
    End Sub

#Region "Zone/ZoneGroup Property Bag"
    ''' <summary>
    ''' A group moves by exactly one step per call. A single zone invokes its VolumeUp or VolumeDown
    ''' command tagged as a program change.
    ''' </summary>
    Public Sub AdjustVolume(ByVal ZoneOrZoneGroupID As Integer, ByVal ZoneGroup As Boolean, ByVal Up As Boolean) Implements Remote.iSysInfo.AdjustVolume
        If Not _matrix Is Nothing Then
            If ZoneGroup Then
                Dim zoneGrp As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID)
                If Not zoneGrp Is Nothing Then
                    If Up Then
                        zoneGrp.AdjustVolume(1) 'for now just do single units, eventually will allow the client to adjust as many as they want
                    Else
                        zoneGrp.AdjustVolume(-1)
                    End If
                End If
            Else
                If Up Then
                    _matrix.Zones(ZoneOrZoneGroupID).VolumeUp.Invoke(BaseObjects.ChangedByEnum.Program)
                Else
                    _matrix.Zones(ZoneOrZoneGroupID).VolumeDown.Invoke(BaseObjects.ChangedByEnum.Program)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shared pattern for Volume, Source and Mute: ZoneGroup True looks the group up by ID, and
    ''' ZoneGroup False indexes Zones. For an unknown group or a missing matrix the getter falls to
    ''' Return Nothing, which yields 0 for Integer, and the setter writes nothing.
    ''' </summary>
    Public Property Volume(ByVal ZoneOrZoneGroupID As Integer, ByVal ZoneGroup As Boolean) As Integer Implements Remote.iSysInfo.Volume
        Get
            If Not _matrix Is Nothing Then
                If ZoneGroup Then
                    Dim mzg As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID)
                    If Not mzg Is Nothing Then
                        Return mzg.Volume.Value
                    End If
                Else
                    Return _matrix.Zones(ZoneOrZoneGroupID).Volume.Value
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer)
            If Not _matrix Is Nothing Then
                If ZoneGroup Then
                    Dim mzg As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID)
                    If Not mzg Is Nothing Then
                        mzg.Volume.Value = value
                    End If
                Else
                    _matrix.Zones(ZoneOrZoneGroupID).Volume.Value = value
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Source IDs are read and written as plain integers; an unknown group or missing matrix reads
    ''' as 0.
    ''' </summary>
    Public Property Source(ByVal ZoneOrZoneGroupID As Integer, ByVal ZoneGroup As Boolean) As Integer Implements Remote.iSysInfo.Source
        Get
            If Not _matrix Is Nothing Then
                If ZoneGroup Then
                    Dim mzg As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID)
                    If Not mzg Is Nothing Then
                        Return mzg.Source.Value
                    End If
                Else
                    Return _matrix.Zones(ZoneOrZoneGroupID).Source.Value
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer)
            If Not _matrix Is Nothing Then
                If ZoneGroup Then
                    Dim mzg As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID)
                    If Not mzg Is Nothing Then
                        mzg.Source.Value = value
                    End If
                Else
                    _matrix.Zones(ZoneOrZoneGroupID).Source.Value = value
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' DelayInSeconds matters only when switching off through the setter. True clears any sleep
    ''' delay and powers on. False with 0 clears the delay and powers off at once. False with 30
    ''' only sets SleepDelay to 30 and leaves Power unchanged. The getter ignores the delay, and
    ''' Return Nothing yields False.
    ''' </summary>
    Public Property Power(ByVal ZoneOrZoneGroupID As Integer, ByVal ZoneGroup As Boolean, ByVal DelayInSeconds As Integer) As Boolean Implements Remote.iSysInfo.Power
        Get
            If Not _matrix Is Nothing Then
                If ZoneGroup Then
                    Dim mzg As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID)
                    If Not mzg Is Nothing Then
                        Return mzg.Power.Value
                    End If
                Else
                    Return _matrix.Zones(ZoneOrZoneGroupID).Power.Value
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If Not _matrix Is Nothing Then
                If ZoneGroup Then
                    Dim mzg As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID)
                    If Not mzg Is Nothing Then
                        If value Or DelayInSeconds = 0 Then 'power-up or immediate power down
                            mzg.SleepDelay.Value = 0 'cancel the countdown
                            mzg.Power.Value = value
                        Else
                            mzg.SleepDelay.Value = DelayInSeconds 'start countdown
                        End If
                    End If
                Else
                    ' Same decision as the group branch, applied to the zone at index
                    ' ZoneOrZoneGroupID.
                    If value Or DelayInSeconds = 0 Then 'power-up or immediate power down
                        _matrix.Zones(ZoneOrZoneGroupID).SleepDelay.Value = 0 'cancel the countdown
                        _matrix.Zones(ZoneOrZoneGroupID).Power.Value = value
                    Else
                        _matrix.Zones(ZoneOrZoneGroupID).SleepDelay.Value = DelayInSeconds 'start countdown
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' A missing matrix or unknown group reads as False, since Return Nothing yields False for
    ''' Boolean.
    ''' </summary>
    Public Property Mute(ByVal ZoneOrZoneGroupID As Integer, ByVal ZoneGroup As Boolean) As Boolean Implements Remote.iSysInfo.Mute
        Get
            If Not _matrix Is Nothing Then
                If ZoneGroup Then
                    Dim mzg As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID)
                    If Not mzg Is Nothing Then
                        Return mzg.Mute.Value
                    End If
                Else
                    Return _matrix.Zones(ZoneOrZoneGroupID).Mute.Value
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If Not _matrix Is Nothing Then
                If ZoneGroup Then
                    Dim mzg As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID)
                    If Not mzg Is Nothing Then
                        mzg.Mute.Value = value
                    End If
                Else
                    _matrix.Zones(ZoneOrZoneGroupID).Mute.Value = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' DND exists only per zone, with no group form; zoneID is an index into Zones.
    ''' </summary>
    Public Property DND(ByVal zoneID As Integer) As Boolean Implements Remote.iSysInfo.DND
        Get
            If Not _matrix Is Nothing Then
                Return _matrix.Zones(zoneID).DND.Value
            End If
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If Not _matrix Is Nothing Then
                _matrix.Zones(zoneID).DND.Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only three model families carry a zone Lock, each on its own zone class reached by a cast.
    ''' Other models read False and ignore writes.
    ''' </summary>
    Public Property LockKeypad(ByVal zoneID As Integer) As Boolean Implements Remote.iSysInfo.LockKeypad
        Get
            If Not _matrix Is Nothing Then
                Select Case _matrix.ManufacturerModel.Value
                    Case Remote.ControllerTypeEnum.NUVO_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia
                        Return CType(_matrix.Zones(zoneID), Devices.AVMatrixSwitch.NUVOZone).Lock.Value
                    Case Remote.ControllerTypeEnum.NUVO_Grand_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia_E6G
                        Return CType(_matrix.Zones(zoneID), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).Lock.Value
                    Case Remote.ControllerTypeEnum.LanraLorXLe, Remote.ControllerTypeEnum.LanraLorXLi, Remote.ControllerTypeEnum.LanraLorDemo
                        Return CType(_matrix.Zones(zoneID), Devices.AVMatrixSwitch.LanraLorXL_Zone).Lock.Value
                End Select
            End If

            Return False
        End Get
        Set(ByVal value As Boolean)
            If Not _matrix Is Nothing Then
                Select Case _matrix.ManufacturerModel.Value
                    Case Remote.ControllerTypeEnum.NUVO_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia
                        CType(_matrix.Zones(zoneID), Devices.AVMatrixSwitch.NUVOZone).Lock.Value = value
                    Case Remote.ControllerTypeEnum.NUVO_Grand_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia_E6G
                        CType(_matrix.Zones(zoneID), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).Lock.Value = value
                    Case Remote.ControllerTypeEnum.LanraLorXLe, Remote.ControllerTypeEnum.LanraLorXLi, Remote.ControllerTypeEnum.LanraLorDemo
                        CType(_matrix.Zones(zoneID), Devices.AVMatrixSwitch.LanraLorXL_Zone).Lock.Value = value
                End Select
            End If
        End Set
    End Property

    Public Property PartyMode(ByVal zoneID As Integer) As Boolean Implements Remote.iSysInfo.PartyMode
        Get
            If Not _matrix Is Nothing Then
                ' Party mode is stored per zone only on Russound models.
                ' Other models read False and ignore the setter.
                Select Case _matrix.ManufacturerModel.Value
                    Case Remote.ControllerTypeEnum.Russound_CAV_6_6, Remote.ControllerTypeEnum.Russound_CAM_6_6, Remote.ControllerTypeEnum.Russound_CAA66, Remote.ControllerTypeEnum.Russound_CAS44
                        Return CType(_matrix.Zones(zoneID), Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).PartyMode.Value
                End Select
            End If

            Return False
        End Get
        Set(ByVal value As Boolean)
            If Not _matrix Is Nothing Then
                Select Case _matrix.ManufacturerModel.Value
                    Case Remote.ControllerTypeEnum.Russound_CAV_6_6, Remote.ControllerTypeEnum.Russound_CAM_6_6, Remote.ControllerTypeEnum.Russound_CAA66, Remote.ControllerTypeEnum.Russound_CAS44
                        CType(_matrix.Zones(zoneID), Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).PartyMode.Value = value
                End Select
            End If
        End Set
    End Property

    Public Property Master(ByVal ZoneID As Integer) As Boolean Implements Remote.iSysInfo.Master
        Get
            If Not _matrix Is Nothing Then
                ' Russound and NUVO keep Master on the zone itself. Every other
                ' model keeps it on the zone's entry in its zone group.
                Select Case _matrix.ManufacturerModel.Value
                    Case Remote.ControllerTypeEnum.Russound_CAV_6_6, Remote.ControllerTypeEnum.Russound_CAM_6_6, Remote.ControllerTypeEnum.Russound_CAA66, Remote.ControllerTypeEnum.Russound_CAS44
                        'Russound in Zone Group Master mode, controls Master property at zone level
                        Return CType(_matrix.Zones(ZoneID), Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).Master.Value
                    Case Remote.ControllerTypeEnum.NUVO_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia
                        'NUVO in PartyMode, zones are all controlled at the zone level (or from Keypad)
                        Return CType(_matrix.Zones(ZoneID), Devices.AVMatrixSwitch.NUVOZone).Master.Value
                End Select

                ' For the remaining models, a ZoneGroupID of -1 means the zone is in no group and
                ' reads False. Otherwise the zone's item in that group decides, masked by DND: for
                ' example, an item Master of True with DND True reads False.
                Dim z As Devices.AVMatrixSwitch.AVZone = _matrix.Zones(ZoneID)
                If z.ZoneGroupID.Value <> -1 Then
                    Dim zg As Devices.AVMatrixSwitch.MultiZoneGroup = _matrix.GetZoneGroupByID(z.ZoneGroupID.Value)
                    For Each m As Devices.AVMatrixSwitch.MultiZoneGroupItem In zg.Zones
                        If m.ZoneID.Value = ZoneID Then
                            Return m.Master.Value And z.DND.Value = False
                        End If
                    Next
                End If

            End If
            ' Also reached when the zone's ID is not among its group's items.
            Return False
        End Get
        Set(ByVal value As Boolean)
            If Not _matrix Is Nothing Then
                Select Case _matrix.ManufacturerModel.Value
                    Case Remote.ControllerTypeEnum.Russound_CAV_6_6, Remote.ControllerTypeEnum.Russound_CAM_6_6, Remote.ControllerTypeEnum.Russound_CAA66, Remote.ControllerTypeEnum.Russound_CAS44
                        'Russound in Zone Group Master mode, controls Master property at zone level
                        CType(_matrix.Zones(ZoneID), Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).Master.Value = value
                    Case Remote.ControllerTypeEnum.NUVO_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia
                        'NUVO in PartyMode, zones are all controlled at the zone level (or from Keypad)
                        CType(_matrix.Zones(ZoneID), Devices.AVMatrixSwitch.NUVOZone).Master.Value = value
                    ' The setter writes the matching group item's Master without considering DND,
                    ' so setting True on a DND zone still reads back False. A zone with
                    ' ZoneGroupID -1 ignores the write.
                    Case Else
                        Dim z As Devices.AVMatrixSwitch.AVZone = _matrix.Zones(ZoneID)
                        If z.ZoneGroupID.Value <> -1 Then
                            Dim zg As Devices.AVMatrixSwitch.MultiZoneGroup = _matrix.GetZoneGroupByID(z.ZoneGroupID.Value)
                            For Each m As Devices.AVMatrixSwitch.MultiZoneGroupItem In zg.Zones
                                If m.ZoneID.Value = ZoneID Then
                                    m.Master.Value = value
                                End If
                            Next
                        End If
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same rule as the Power setter, applied to the all-zones container: power on, or a delay of
    ''' 0, switches every zone at once, while off with a delay only sets the container's SleepDelay.
    ''' </summary>
    Public Sub PowerAllZones(ByVal Power As Boolean, ByVal SleepDelay As Integer) Implements Remote.iSysInfo.PowerAllZones
        If Not _matrix Is Nothing Then
            If Power Or SleepDelay = 0 Then
                _matrix.GetAllZonesContainer.PowerAllZonesOnOff(Power)
            Else
                _matrix.GetAllZonesContainer.SleepDelay.Value = SleepDelay
            End If

        End If
    End Sub

#End Region

#Region "Zone Group Functions"
    ''' <summary>
    ''' This function is used to add a zone group to the zone groups collection.
    ''' </summary>
    Public Function AddZoneGroup(ByVal ZoneGroupName As String) As Remote.ZoneGroupInfo Implements Remote.iSysInfo.AddZoneGroup
        ' ConfigurationChanged is raised as soon as the matrix call returns, even when it returned
        ' Nothing, in which case the caller also gets Nothing.
        If Not _matrix Is Nothing Then
            Dim zgx As MultiZoneGroup = _matrix.AddZoneGroup(ZoneGroupName)
            RaiseEvent ConfigurationChanged(Me, New ConfigurationEventArgs(ConfigurationChangeEnum.ZoneSettings))
            If Not zgx Is Nothing Then
                Return ConvertToZoneGroupInfo(zgx)
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' The event is raised only when the group exists; an unknown ZoneGroupID is ignored. The
    ''' fourth argument to AddZoneToZoneGroup is always False from here.
    ''' </summary>
    Public Sub AddZoneToZoneGroup(ByVal ZoneGroupID As Integer, ByVal ZoneID As Integer, ByVal VolumeAdjustment As Integer, ByVal Master As Boolean) Implements Remote.iSysInfo.AddZoneToZoneGroup

        If Not _matrix Is Nothing Then
            Dim zoneGroup As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneGroupID)
            If Not zoneGroup Is Nothing Then
                zoneGroup.AddZoneToZoneGroup(ZoneID, VolumeAdjustment, Master, False)
                RaiseEvent ConfigurationChanged(Me, New ConfigurationEventArgs(ConfigurationChangeEnum.ZoneSettings))
            End If
        End If
    End Sub
    ''' <summary>
    ''' One ZoneGroupInfo per group, in MultiZoneGroups order; the list is empty when there is no
    ''' matrix.
    ''' </summary>
    Public Function GetZoneGroupInfo() As ArrayList Implements Remote.iSysInfo.GetZoneGroupInfo
        Dim Lst As New ArrayList
        If Not _matrix Is Nothing Then
            For Each zg As MultiZoneGroup In _matrix.MultiZoneGroups
                Lst.Add(ConvertToZoneGroupInfo(zg))
            Next
        End If
        Return Lst
    End Function
    ''' <summary>
    ''' A linear search by ZoneGroupID rather than by position; it returns Nothing when no group
    ''' matches.
    ''' </summary>
    Public Function GetZoneGroupInfoByID(ByVal ZoneGroupID As Integer) As Remote.ZoneGroupInfo Implements Remote.iSysInfo.GetZoneGroupInfoByID
        If Not _matrix Is Nothing Then
            For Each zg As MultiZoneGroup In _matrix.MultiZoneGroups
                If zg.ZoneGroupID.Value = ZoneGroupID Then
                    Return ConvertToZoneGroupInfo(zg)
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Flattens a group and its member items into a ZoneGroupInfo, and returns Nothing for a
    ''' Nothing group.
    ''' </summary>
    Private Function ConvertToZoneGroupInfo(ByVal mzg As MultiZoneGroup) As Remote.ZoneGroupInfo
        Dim info As Remote.ZoneGroupInfo = Nothing
        If Not mzg Is Nothing Then
            info = New Remote.ZoneGroupInfo
            With info
                .ID = mzg.ZoneGroupID.Value
                .Mute = mzg.Mute.Value
                .Name = mzg.DisplayName.Value
                .Power = mzg.Power.Value
                .SourceID = mzg.Source.Value
                .Volume = mzg.Volume.Value
                ' MaxVolume is the matrix-wide VolumeRangeMax, not a per-group limit.
                .MaxVolume = _matrix.VolumeRangeMax

                ' Each member becomes a ZoneGroupItem carrying its volume offset relative to the
                ' group, its zone ID and its master flag, in the group's own order.
                For Each mzi As Devices.AVMatrixSwitch.MultiZoneGroupItem In mzg.Zones
                    Dim grpItm As New Remote.ZoneGroupItem
                    grpItm.VolumeOffset = mzi.VolumeAdjustment.Value
                    grpItm.zoneID = mzi.ZoneID.Value
                    grpItm.Master = mzi.Master.Value
                    .Zones.Add(grpItm)
                Next

            End With
        End If
        Return info
    End Function

    ''' <summary>
    ''' The event is raised only when the group exists; the matrix decides what happens when the
    ''' zone is not a member.
    ''' </summary>
    Public Sub RemoveZoneFromZoneGroup(ByVal ZoneGroupID As Integer, ByVal ZoneID As Integer) Implements Remote.iSysInfo.RemoveZoneFromZoneGroup
        If Not _matrix Is Nothing Then
            Dim zoneGroup As MultiZoneGroup = _matrix.GetZoneGroupByID(ZoneGroupID)
            If Not zoneGroup Is Nothing Then
                zoneGroup.RemoveZoneFromZoneGroup(ZoneID)
                RaiseEvent ConfigurationChanged(Me, New ConfigurationEventArgs(ConfigurationChangeEnum.ZoneSettings))
            End If
        End If
    End Sub
    ''' <summary>
    ''' ConfigurationChanged is raised whenever a matrix exists, whether or not the ID matched a
    ''' group.
    ''' </summary>
    Public Sub RemoveZoneGroup(ByVal ZoneGroupID As Integer) Implements Remote.iSysInfo.RemoveZoneGroup
        If Not _matrix Is Nothing Then
            _matrix.RemoveZoneGroup(ZoneGroupID)
            RaiseEvent ConfigurationChanged(Me, New ConfigurationEventArgs(ConfigurationChangeEnum.ZoneSettings))
        End If
    End Sub
#End Region

#Region "iPod/Source Related Methods"
    ''' <summary>
    ''' Does nothing when no global iPod object exists.
    ''' </summary>
    Public Sub iPodEject() Implements Remote.iSysInfo.iPodEject
        If Not Devices.iPod.Globals.glbiPod Is Nothing Then
            Devices.iPod.Globals.glbiPod.Eject(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns true if source is shared
    ''' </summary>
    Public ReadOnly Property IsSourceShared(ByVal SourceID As Integer) As Boolean Implements Remote.iSysInfo.IsSourceShared
        Get
            ' SourceID is an index into Sources. A missing matrix reads as False.
            If Not _matrix Is Nothing Then
                Return _matrix.Sources(SourceID).IsSharedSource
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' A missing matrix reads as 0, since Return Nothing yields 0 for Integer.
    ''' </summary>
    Public ReadOnly Property GetSourceLock(ByVal SourceID As Integer) As Integer Implements Remote.iSysInfo.GetSourceLock
        Get
            If Not _matrix Is Nothing Then
                Return _matrix.Sources(SourceID).GetSourceLock()
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Controls source repeat status
    ''' </summary>
    Public Property RepeatMode(ByVal SourceID As Integer) As Boolean Implements Remote.iSysInfo.RepeatMode
        Get
            If Not _matrix Is Nothing Then
                ' VB Or evaluates both sides, so both device checks run on every call.
                If _matrix.Sources(SourceID).IsExstreamerDevice Or _matrix.Sources(SourceID).IsWMPDevice Then
                    If CType(_matrix.Sources(SourceID), Devices.AVMatrixSwitch.AVSource_AudioPlayer).RepeatEx.Value <> RepeatModeEnum.RepeatOff Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If Not _matrix Is Nothing Then
                If _matrix.Sources(SourceID).IsExstreamerDevice Or _matrix.Sources(SourceID).IsWMPDevice Then
                    If value Then
                        ' True always maps to RepeatModeEnum.RepeatOn, and the getter reads any mode
                        ' other than None back as True.
                        If Not CType(_matrix.Sources(SourceID), Devices.AVMatrixSwitch.AVSource_AudioPlayer).RepeatEx.Value = RepeatModeEnum.RepeatOn Then
                            ' The event fires before the new mode is stored, so a handler that
                            ' reads RepeatEx during the event still sees the old value.
                            RaiseEvent ConfigurationChanged(Me, New ConfigurationEventArgs(ConfigurationChangeEnum.RepeatStatus))
                        End If
                        CType(_matrix.Sources(SourceID), Devices.AVMatrixSwitch.AVSource_AudioPlayer).RepeatEx.Value = RepeatModeEnum.RepeatOn
                    Else
                        If Not CType(_matrix.Sources(SourceID), Devices.AVMatrixSwitch.AVSource_AudioPlayer).RepeatEx.Value = RepeatModeEnum.RepeatOff Then
                            RaiseEvent ConfigurationChanged(Me, New ConfigurationEventArgs(ConfigurationChangeEnum.RepeatStatus))
                        End If
                        CType(_matrix.Sources(SourceID), Devices.AVMatrixSwitch.AVSource_AudioPlayer).RepeatEx.Value = RepeatModeEnum.RepeatOff
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Controls source repeat shuffle status
    ''' </summary>
    Public Property ShuffleMode(ByVal SourceID As Integer) As Boolean Implements Remote.iSysInfo.ShuffleMode
        Get
            If Not _matrix Is Nothing Then
                If _matrix.Sources(SourceID).IsExstreamerDevice Or _matrix.Sources(SourceID).IsWMPDevice Then
                    Return CType(_matrix.Sources(SourceID), Devices.AVMatrixSwitch.AVSource_AudioPlayer).Shuffle.Value
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If Not _matrix Is Nothing Then
                If _matrix.Sources(SourceID).IsExstreamerDevice Or _matrix.Sources(SourceID).IsWMPDevice Then
                    If Not CType(_matrix.Sources(SourceID), Devices.AVMatrixSwitch.AVSource_AudioPlayer).Shuffle.Value = value Then
                        RaiseEvent ConfigurationChanged(Me, New ConfigurationEventArgs(ConfigurationChangeEnum.RepeatStatus))
                    End If
                    CType(_matrix.Sources(SourceID), Devices.AVMatrixSwitch.AVSource_AudioPlayer).Shuffle.Value = value
                End If
            End If
        End Set
    End Property
#End Region

#Region "Wakeup Schedule"
    ''' <summary>
    ''' Returns seven Remote.Schedule copies of the zone's or group's SchedulerItems, or Nothing
    ''' when there is no matrix or the schedule array is Nothing.
    ''' </summary>
    Public Property Wakeup(ByVal ZoneOrZoneGroupID As Integer, ByVal ZoneGroup As Boolean) As Remote.Schedule() Implements Remote.iSysInfo.Wakeup
        Get
            If Not _matrix Is Nothing Then
                ' Dim Scheds(6) declares indices 0 to 6, so the array holds seven elements, which
                ' matches the fixed loop below.
                Dim Scheds(6) As Remote.Schedule
                Dim avsched() As Devices.AVMatrixSwitch.SchedulerItem
                If ZoneGroup Then
                    ' The group is looked up by its ZoneGroupID, as elsewhere.
                    avsched = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID).WakeupSchedule
                Else
                    avsched = _matrix.Zones(ZoneOrZoneGroupID).WakeupSchedule
                End If
                If Not avsched Is Nothing Then 'check for null case (group that deleted zone)
                    For ix As Integer = 0 To 6
                        Scheds(ix) = New Remote.Schedule
                        With Scheds(ix)
                            ' The device's day mask is cast by number into the remote
                            ' DaysOfWeekEnum.
                            .DaysOfWeek = CType(avsched(ix).DaysOfTheWeek.Value, Remote.DaysOfWeekEnum)
                            .Enabled = avsched(ix).Enabled.Value
                            .Hour = avsched(ix).Hour.Value
                            .Minute = avsched(ix).Minute.Value
                        End With
                    Next
                    Return Scheds
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Remote.Schedule())
            Try
                If Not _matrix Is Nothing Then
                    Dim avsched() As Devices.AVMatrixSwitch.SchedulerItem
                    If ZoneGroup Then
                        ' As in the getter, the group is looked up by its ZoneGroupID.
                        avsched = _matrix.GetZoneGroupByID(ZoneOrZoneGroupID).WakeupSchedule
                    Else
                        avsched = _matrix.Zones(ZoneOrZoneGroupID).WakeupSchedule
                    End If

                    ' The incoming array must hold at least seven schedules. A shorter array
                    ' is refused before any entry is written.
                    If value.Length < 7 Then Throw New ArgumentException("A wakeup schedule needs seven entries.")
                    For ix As Integer = 0 To 6
                        With avsched(ix)
                            ' The new values are written field by field into the existing device
                            ' SchedulerItems, which stay the same objects; entries beyond the
                            ' seventh in value are ignored.
                            .DaysOfTheWeek.Value = value(ix).DaysOfWeek
                            .Enabled.Value = value(ix).Enabled
                            .Hour.Value = value(ix).Hour
                            .Minute.Value = value(ix).Minute
                        End With
                    Next
                    ' The change notification goes out only after all seven entries are
                    ' written. Any exception ends the call without notifying and is passed on
                    ' to the client.
                    _matrix.NotifyConfigChanged(ConfigurationChangeEnum.ZoneSettings)
                    ' Both the matrix's own configuration notification and this class's shared
                    ' event are raised, so listeners on either side see the new schedule.
                    RaiseEvent ConfigurationChanged(Me, New ConfigurationEventArgs(ConfigurationChangeEnum.ZoneSettings))
                End If
            Catch ex As Exception
                Throw
            End Try
        End Set

    End Property
#End Region

    ''' <summary>
    ''' Each instance has its own timer, and the constructor attaches its Elapsed handler.
    ''' </summary>
    Private AllZonesSleepDelayTimer As New Timer

    ''' <summary>
    ''' Passing a delay of 0 takes the immediate branch of PowerAllZones, so every zone switches off
    ''' at once instead of starting another countdown. A System.Timers.Timer raises Elapsed on a
    ''' thread-pool thread unless a SynchronizingObject is set.
    ''' </summary>
    Private Sub AllZonesSleepDelayTimerHandler(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        PowerAllZones(False, 0)

    End Sub
End Class
