' Models one output zone of an AV matrix switch as a device built from observable properties, plus
' a second-style wakeup schedule entry that attaches itself to a zone. A zone's parent is its
' AVZoneContainer, and that container's parent is the AVMatrixSwitchBase that sends commands.
' Every property change on a zone passes through ZonePropertyChanged. That method stamps a change
' ID and offers the change to shared pre-listeners. A change not made by the device is then
' forwarded to the matrix, local side effects are applied and all listeners are told. Init must
' run after construction and after ZoneID is known, because it copies ranges from the matrix and
' fills the seven older schedule slots. NUVOZone layers model-specific settings on the same flow.
Imports System.Collections.Generic
Imports System.Management
Imports System.Threading
Imports Remote
Imports Devices.BaseObjects

#Region "AVMatrixSwitchBase"

Namespace AVMatrixSwitch

    ''' <summary>
    ''' One wakeup entry with day, start, end, volume, source and playlist settings. Its constructor
    ''' registers the new entry in its grandparent's WakeupSchedule2 list, so it must be created
    ''' under a container whose parent owns such a list.
    ''' </summary>
    Public Class SchedulerItem2
        Inherits BaseObjects.BaseDevice

        ''' <summary>
        ''' Typed Object, so the WakeupSchedule2 call in the constructor is late-bound and resolved
        ''' at run time against whatever object the grandparent is.
        ''' </summary>
        Dim ZoneOrZoneGroup As Object

        ''' <summary>
        ''' Defaults to 1, the same value Init in AVZone gives the slot-0 older schedule as its day
        ''' bit.
        ''' </summary>
        Public DaysOfTheWeek As BaseObjects.PropertyInteger
        Public Enabled As BaseObjects.PropertyBoolean
        Public StartHour As BaseObjects.PropertyInteger
        Public StartMinute As BaseObjects.PropertyInteger
        Public EndHour As BaseObjects.PropertyInteger
        Public EndMinute As BaseObjects.PropertyInteger
        Public Volume As BaseObjects.PropertyInteger
        Public StartVolume As BaseObjects.PropertyInteger
        Public SourceID As BaseObjects.PropertyInteger
        ''' <summary>
        ''' The property is registered under the name "Playlist", not the field name, so lookups by
        ''' property name must use that string.
        ''' </summary>
        Public PlayListID As BaseObjects.PropertyString
        Public EndTimeEnabled As BaseObjects.PropertyBoolean

        ''' <summary>
        ''' Shared across all entries and only ever incremented, so the device names built from it
        ''' are not reused during a run.
        ''' </summary>
        Private Shared InstanceCount As Integer = 1

        Sub New(ByVal Parent As BaseObject)
            ' Uses the count before it is incremented, so the first entry is named
            ' "ScheduleItem21", the second "ScheduleItem22", and so on.
            MyBase.New(Parent, "ScheduleItem2", "ScheduleItem2" & InstanceCount)

            DaysOfTheWeek = New BaseObjects.PropertyInteger(Me, "DaysOfTheWeek", 1, ReadWritePropertyEnum.ReadWriteProperty)
            Enabled = New BaseObjects.PropertyBoolean(Me, "Enabled", False, ReadWritePropertyEnum.ReadWriteProperty)
            StartHour = New BaseObjects.PropertyInteger(Me, "StartHour", 8, ReadWritePropertyEnum.ReadWriteProperty)
            StartMinute = New BaseObjects.PropertyInteger(Me, "StartMinute", 0, ReadWritePropertyEnum.ReadWriteProperty)
            EndHour = New BaseObjects.PropertyInteger(Me, "EndHour", 9, ReadWritePropertyEnum.ReadWriteProperty)
            EndMinute = New BaseObjects.PropertyInteger(Me, "EndMinute", 0, ReadWritePropertyEnum.ReadWriteProperty)
            Volume = New BaseObjects.PropertyInteger(Me, "Volume", 40, ReadWritePropertyEnum.ReadWriteProperty)
            StartVolume = New BaseObjects.PropertyInteger(Me, "StartVolume", 40, ReadWritePropertyEnum.ReadWriteProperty)
            SourceID = New BaseObjects.PropertyInteger(Me, "SourceID", -1, ReadWritePropertyEnum.ReadWriteProperty)
            PlayListID = New BaseObjects.PropertyString(Me, "Playlist", "", ReadWritePropertyEnum.ReadWriteProperty)
            ' Registered as "Enabled EndTime", which is distinct from the "Enabled" property
            ' above; both flags are kept separately.
            EndTimeEnabled = New BaseObjects.PropertyBoolean(Me, "Enabled EndTime", False, ReadWritePropertyEnum.ReadWriteProperty)

            InstanceCount = InstanceCount + 1

            ' The immediate parent is a container, so the owning zone or group is one level
            ' further up.
            ZoneOrZoneGroup = Parent.Parent
            ZoneOrZoneGroup.WakeupSchedule2.add(Me)

            AddHandler Me.NotifyPropertyChanged, AddressOf PropertyChangedHandler
        End Sub

        ''' <summary>
        ''' The guard keeps a second Init call from running the base initialisation again.
        ''' </summary>
        Overrides Sub Init()
            If Initialized Then Return

            MyBase.Init()
        End Sub

        Sub PropertyChangedHandler(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
            If e.ChangeBy <> ChangedByEnum.Device Then
            End If

        End Sub
    End Class

    ''' <summary>
    ''' A single zone. It keeps its live state and configuration as properties and turns user-side
    ''' changes into commands to its matrix.
    ''' </summary>
    Public Class AVZone
        Inherits BaseObjects.BaseDevice

        ''' <summary>
        ''' This event is shared, so a subscriber sees changes from every zone. If it sets Handled
        ''' to True, that change is not forwarded to the matrix, gets no side effects and raises no
        ''' NotifyZonePropertyChanged.
        ''' </summary>
        Public Shared Event PreNotifyZonePropertyChanged(ByVal sender As AVZone, ByVal e As PropertyChangedEvent, ByRef Handled As Boolean)
        Public Shared Event NotifyZonePropertyChanged(ByVal sender As AVZone, ByVal e As PropertyChangedEvent)

        ''' <summary>
        ''' This counter is bumped on any zone's change. Each zone stores the value it got at its
        ''' own last change. Example: a change on zone A makes the global counter 1 and A's ID 1. A
        ''' later change on zone B makes the global counter 2 and B's ID 2. A poller that last saw
        ''' global 1 can then tell that B changed and A did not.
        ''' </summary>
        Shared _LastGlobalZoneChangeID As Integer = 0
        Dim _LastZoneChangeID As Integer = 0

        ''' <summary>
        ''' Assigned from the grandparent in the constructor; every command and range lookup in this
        ''' class goes through it.
        ''' </summary>
        Public prvMatrix As AVMatrixSwitchBase
        Public LastCommandSent As Date

        ''' <summary>
        ''' These fields hold the sleep countdown state. They are written by
        ''' SleepDelayChangedHandler and the elapsed handler, and read by SleepEventSchedule.
        ''' </summary>
        Dim SleepDelayStarted As Date
        Dim SleepEnabled As Boolean
        Dim SleepDelayTimer As System.Timers.Timer

        ''' <summary>
        ''' Seven slots, indices 0 to 6, which Init fills with one older schedule item per day bit.
        ''' </summary>
        Public WakeupSchedule(6) As SchedulerItem
        Public WakeupScheduleContainer2 As SchedulerItemContainer2
        Public WakeupSchedule2 As New List(Of SchedulerItem2)

        Public ZoneID As BaseObjects.PropertyInteger
        Public Power As BaseObjects.PropertyBoolean
        Public Hide As BaseObjects.PropertyBoolean
        Public Volume As BaseObjects.PropertyInteger
        Public Source As BaseObjects.PropertyInteger
        Public Balance As BaseObjects.PropertyInteger
        Public Bass As BaseObjects.PropertyInteger
        Public Treble As BaseObjects.PropertyInteger
        Public Mute As BaseObjects.PropertyBoolean
        Public MuteToggle As BaseObjects.PropertyCommand
        Public MutedVolumeLevel As BaseObjects.PropertyInteger
        Public ZoneGroupID As BaseObjects.PropertyInteger 'an observer pattern{not really} to let the group know the a zone has changed.
        Public DND As BaseObjects.PropertyBoolean
        Public SleepDelay As BaseObjects.PropertyInteger
        Public Loudness As BaseObjects.PropertyBoolean
        Public Lock As BaseObjects.PropertyBoolean
        Public Master As BaseObjects.PropertyBoolean
        Public MaxVolume As BaseObjects.PropertyInteger
        Public VolumeControlType As BaseObjects.PropertyInteger 'Different amps may have different control algorithms
        Public VolumeUp As BaseObjects.PropertyCommand
        Public VolumeDown As BaseObjects.PropertyCommand
        Public EnableFixedVolume As BaseObjects.PropertyBoolean
        Public FixedVolumeLevel As BaseObjects.PropertyInteger
        Public Location As BaseObjects.PropertyString
        Public LocationSortIndex As BaseObjects.PropertyInteger

        ''' <summary>
        ''' The default 65535 has the low 16 bits set, so the first sixteen sources start out
        ''' enabled.
        ''' </summary>
        Public SourcesEnabled As BaseObjects.PropertyInteger  'Bit flag of active sources

        Private Shared InstanceCount As Integer = 1

        Sub New(ByVal Parent As BaseObjects.BaseObject, ByVal Type As String)
            ' The subclass supplies the type string; the name is "Zone" plus the shared count, for
            ' example "Zone1" for the first zone created.
            MyBase.New(Parent, Type, "Zone" & CStr(InstanceCount))

            ' Stays read-only and -1 until the ID is assigned; ZoneIDChanged then registers the
            ' zone in the matrix's table.
            ZoneID = New BaseObjects.PropertyInteger(Me, "Zone ID", -1, ReadWritePropertyEnum.ReadOnlyProperty)
            Power = New BaseObjects.PropertyBoolean(Me, "Power", False, ReadWritePropertyEnum.ReadWriteProperty)
            Hide = New BaseObjects.PropertyBoolean(Me, "Hide Zone", False, ReadWritePropertyEnum.ReadWriteProperty)
            Volume = New BaseObjects.PropertyInteger(Me, "Volume", 40, ReadWritePropertyEnum.ReadWriteProperty)

            Source = New BaseObjects.PropertyInteger(Me, "Input Source", 0, ReadWritePropertyEnum.ReadWriteProperty)
            Balance = New BaseObjects.PropertyInteger(Me, "Balance", 0, ReadWritePropertyEnum.ReadWriteProperty)
            Bass = New BaseObjects.PropertyInteger(Me, "Bass", 0, ReadWritePropertyEnum.ReadWriteProperty)
            Treble = New BaseObjects.PropertyInteger(Me, "Treble", 0, ReadWritePropertyEnum.ReadWriteProperty)

            Mute = New BaseObjects.PropertyBoolean(Me, "Muted", False, ReadWritePropertyEnum.ReadWriteProperty)
            MuteToggle = New BaseObjects.PropertyCommand(Me, "Toggle Mute", ReadWritePropertyEnum.ReadWriteProperty)
            MutedVolumeLevel = New BaseObjects.PropertyInteger(Me, "Muted Volume", 40, ReadWritePropertyEnum.ReadWriteProperty)
            ZoneGroupID = New BaseObjects.PropertyInteger(Me, "ZoneGroup ID", -1, ReadWritePropertyEnum.ReadWriteProperty)
            DND = New BaseObjects.PropertyBoolean(Me, "DND", False, ReadWritePropertyEnum.ReadWriteProperty)
            SleepDelay = New BaseObjects.PropertyInteger(Me, "Sleep Delay", 0, ReadWritePropertyEnum.ReadWriteProperty)
            Loudness = New BaseObjects.PropertyBoolean(Me, "Loudness", False, ReadWritePropertyEnum.ReadWriteProperty)
            Lock = New BaseObjects.PropertyBoolean(Me, "Lock", False, ReadWritePropertyEnum.ReadWriteProperty)
            Master = New BaseObjects.PropertyBoolean(Me, "Master", False, ReadWritePropertyEnum.ReadWriteProperty)
            MaxVolume = New BaseObjects.PropertyInteger(Me, "Max Volume", 100, ReadWritePropertyEnum.ReadWriteProperty)
            VolumeControlType = New BaseObjects.PropertyInteger(Me, "Volume Type", VolumeControlTypeEnum.Relative, ReadWritePropertyEnum.ReadWriteProperty)
            VolumeUp = New BaseObjects.PropertyCommand(Me, "Volume Up", ReadWritePropertyEnum.ReadWriteProperty)
            VolumeDown = New BaseObjects.PropertyCommand(Me, "Volume Down", ReadWritePropertyEnum.ReadWriteProperty)
            EnableFixedVolume = New BaseObjects.PropertyBoolean(Me, "Enable Fixed Volume", False, ReadWritePropertyEnum.ReadWriteProperty)
            FixedVolumeLevel = New BaseObjects.PropertyInteger(Me, "Fixed Volume Level", 40, ReadWritePropertyEnum.ReadWriteProperty)
            Location = New BaseObjects.PropertyString(Me, "Location", "Rooms", ReadWritePropertyEnum.ReadWriteProperty)
            LocationSortIndex = New BaseObjects.PropertyInteger(Me, "Location Sort Index", -1, ReadWritePropertyEnum.ReadWriteProperty)

            SourcesEnabled = New BaseObjects.PropertyInteger(Me, "Sources Enabled", 65535, ReadWritePropertyEnum.ReadWriteProperty)

            ' CType throws InvalidCastException if the grandparent is not an AVMatrixSwitchBase,
            ' so zones can only be built under a matrix's container.
            prvMatrix = CType(Parent.Parent, AVMatrixSwitchBase)
            ' Each zone writes its container back to the matrix, so the matrix ends up holding the
            ' container of the last zone constructed.
            prvMatrix.ZoneContainer = CType(Parent, AVZoneContainer)
            DisplayName(ChangedByEnum.Device) = Name
            InstanceCount = InstanceCount + 1

            TypeFamily = "AVZone"

            ' Handlers are attached only after all properties and the display name are set, so
            ' those initial assignments never reach ZonePropertyChanged or the matrix.
            AddHandler Me.NotifyPropertyChanged, AddressOf ZonePropertyChanged
            AddHandler ZoneID.NotifyPropertyChanged, AddressOf ZoneIDChanged
            AddHandler Mute.NotifyPropertyChanged, AddressOf MuteChangedHandler
            AddHandler SleepDelay.NotifyPropertyChanged, AddressOf SleepDelayChangedHandler
        End Sub

        ''' <summary>
        ''' Marks the live state (power, volume, source, tone, mute, sleep, group and the command
        ''' properties) as not persisted. Configuration such as Max Volume, fixed volume, location
        ''' and enabled sources keeps the Persist setting the base Init left.
        ''' </summary>
        Overrides Sub Init()
            If Initialized Then Exit Sub

            ' The base initialisation runs first, so the Persist flags set below are the last ones
            ' applied.
            MyBase.Init()

            DND.Persist = False
            Power.Persist = False
            Volume.Persist = False
            Source.Persist = False
            Balance.Persist = False
            Bass.Persist = False
            Treble.Persist = False
            Mute.Persist = False
            MuteToggle.Persist = False
            SleepDelay.Persist = False
            ZoneGroupID.Persist = False
            VolumeControlType.Persist = False
            VolumeUp.Persist = False
            VolumeDown.Persist = False

            'Must initialize a few ranges so that the UI accepts them
            Volume.MinRange = prvMatrix.VolumeRangeMin
            Volume.MaxRange = prvMatrix.VolumeRangeMax
            Volume.Increment = prvMatrix.VolumeRangeStep

            Balance.MinRange = prvMatrix.EQRangeMin
            Balance.MaxRange = prvMatrix.EQRangeMax
            Balance.Increment = prvMatrix.EQRangeStep

            Bass.MinRange = prvMatrix.EQRangeMin
            Bass.MaxRange = prvMatrix.EQRangeMax
            Bass.Increment = prvMatrix.EQRangeStep

            Treble.MinRange = prvMatrix.EQRangeMin
            Treble.MaxRange = prvMatrix.EQRangeMax
            Treble.Increment = prvMatrix.EQRangeStep

            ' Uses ZoneID.Value, so the ID must already be assigned when Init runs.
            prvMatrix.ValidateEnabledSourcesForZone(ZoneID.Value)

            ' Fixed-volume zones are forced to relative volume control on every Init.
            If EnableFixedVolume.Value = True Then
                VolumeControlType.Value = VolumeControlTypeEnum.Relative
            End If

            ' Filling happens only when slot 0 is empty. If slot 0 is already set, all seven slots
            ' are left untouched.
            If WakeupSchedule(0) Is Nothing Then
                Dim NewSchedulerItemCollection As New SchedulerItemContainer(Me)
                Dim i As Integer = 0

                Dim SchedulerItem As SchedulerItem

                For i = 0 To 6
                    WakeupSchedule(i) = New SchedulerItem(NewSchedulerItemCollection)
                    SchedulerItem = WakeupSchedule(i)
                    SchedulerItem.SchedulerItemID.Value = i
                    ' Gives each slot its own bit: slot 0 gets 1, slot 3 gets 8 and slot 6 gets
                    ' 64.
                    SchedulerItem.DaysOfTheWeek.Value = 1 << i 'sunday
                    SchedulerItem.Hour.Value = 8
                    SchedulerItem.Minute.Value = 0
                    SchedulerItem.Enabled.Value = False
                    SchedulerItem = Nothing
                Next
            End If

            ' Created once; later Init calls keep the existing container and its items.
            If WakeupScheduleContainer2 Is Nothing Then
                WakeupScheduleContainer2 = New SchedulerItemContainer2(Me)
            End If

        End Sub

        ''' <summary>
        ''' Stopping the timer and detaching the handler keeps a pending sleep countdown from
        ''' powering off a zone that has been closed.
        ''' </summary>
        Public Overrides Sub Close()
            If Not SleepDelayTimer Is Nothing Then
                SleepDelayTimer.Stop()
                RemoveHandler SleepDelayTimer.Elapsed, AddressOf SleepDelayTimerElapsedHandler
            End If

            MyBase.Close()
        End Sub

        Function GetLastZoneChangeID() As Integer
            Return _LastZoneChangeID
        End Function

        Shared Function GetLastGlobalZoneChangeID() As Integer
            Return _LastGlobalZoneChangeID
        End Function


        ''' <summary>
        ''' Stamps this zone with the new global value, so the newest changed zone always holds the
        ''' highest ID.
        ''' </summary>
        Function NextZoneChangeID() As Integer
            _LastGlobalZoneChangeID = _LastGlobalZoneChangeID + 1
            _LastZoneChangeID = _LastGlobalZoneChangeID
        End Function

        ''' <summary>
        ''' Asks the matrix to re-read this zone by its ID instead of reading hardware here.
        ''' </summary>
        Public Overrides Sub Refresh()
            prvMatrix.RefreshZoneInformation(ZoneID.GetValue)
        End Sub

        ''' <summary>
        ''' The change ID is taken before the pre-notify event, so it advances even when a listener
        ''' marks the change handled.
        ''' </summary>
        Public Overridable Sub ZonePropertyChanged(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
            Dim bHandled As Boolean = False

            NextZoneChangeID()

            RaiseEvent PreNotifyZonePropertyChanged(Me, e, bHandled)

            If Not bHandled Then
                ' Changes reported by the device itself are not sent back to the matrix, so values
                ' read from hardware do not echo as new commands.
                If e.ChangeBy <> ChangedByEnum.Device Then
                    ' The raw change, including command properties such as "Volume Up", goes to
                    ' the matrix before any local side effect below.
                    prvMatrix.ChangeProperty(Me.ZoneID.GetValue, e.PropertyName, e.NewValue, e.ChangeBy)

                    Select Case e.PropertyName
                        Case "Power"
                            If CBool(e.NewValue) = False Then
                                ' Powering off clears the sleep delay. That assignment passes
                                ' through SleepDelayChangedHandler, which stops a running timer
                                ' when the change is not marked as coming from the device.
                                SleepDelay.Value = 0
                            End If
                        Case "Max Volume"
                            prvMatrix.NotifyConfigChanged(ConfigurationChangeEnum.ZoneSettings)
                        Case "Enable Fixed Volume"
                            If CBool(e.NewValue) Then
                                ' Turning fixed volume on snaps the volume to the fixed level; for
                                ' example, volume 65 with a fixed level of 40 becomes 40.
                                Volume.Value = FixedVolumeLevel.Value
                            End If
                        Case "Fixed Volume Level"
                            If EnableFixedVolume.Value Then
                                ' While fixed volume is on, changing the fixed level moves the
                                ' current volume with it.
                                Volume.Value = CInt(e.NewValue)
                            End If
                        Case "Volume Up"
                            ' Up and down commands become single steps of +1 or -1 through
                            ' AdjustVolume.
                            AdjustVolume(1)
                        Case "Volume Down"
                            AdjustVolume(-1)
                        Case "Location", "Location Sort Index"
                            ' Any edit to location or its sort index flags the matrix's zone list
                            ' as custom-sorted.
                            prvMatrix.ZonesCustomSorted.Value = True
                    End Select
                End If

                ' Raised for device and non-device changes alike, but only when no pre-listener
                ' handled the change.
                RaiseEvent NotifyZonePropertyChanged(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Stores this zone in the matrix's Zones table under the new ID. The first time an ID
        ''' arrives, it also seeds the sort index: ID 3 with index -1 gives index 3. After that the
        ''' index is no longer -1 and is left alone.
        ''' </summary>
        Public Sub ZoneIDChanged(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
            prvMatrix.Zones(CInt(e.NewValue)) = Me
            If LocationSortIndex.Value = -1 Then
                LocationSortIndex.Value = CInt(e.NewValue)
            End If
        End Sub

        Public Sub MuteChangedHandler(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
            ' On matrices that only take relative volume commands, mute is left to that command
            ' path and the volume is not touched here.
            If (prvMatrix.Capabilities And MatrixCapabilityFlags.SupportRelativeVolumeControlOnly) = MatrixCapabilityFlags.SupportRelativeVolumeControlOnly Then
                Exit Sub ' will be set using the relative volume command
            End If
            If e.ChangeBy <> ChangedByEnum.Device Then
                ' Muting saves the current volume and sets it to 0; unmuting restores the saved
                ' value. Example: at volume 35, mute saves 35 and sets 0, and unmute sets 35
                ' again. If the volume is already 0, the earlier saved level is kept, so unmute
                ' never restores 0 from a mute.
                If CBool(e.NewValue) Then
                    If Volume.Value <> 0 Then
                        MutedVolumeLevel.Value = Volume.Value
                    End If
                    Volume.Value = 0
                Else
                    Volume.Value = MutedVolumeLevel.Value
                End If
            End If
        End Sub

        ''' <summary>
        ''' The delay is in seconds. A non-zero value starts or restarts a one-shot countdown, which
        ''' replaces any pending one. A value of 0 cancels it. Device-originated values are ignored.
        ''' </summary>
        Public Sub SleepDelayChangedHandler(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
            If e.ChangeBy <> ChangedByEnum.Device Then
                If CDbl(e.NewValue) <> 0 Then
                    If SleepDelayTimer Is Nothing Then
                        SleepDelayTimer = New System.Timers.Timer
                        AddHandler SleepDelayTimer.Elapsed, AddressOf SleepDelayTimerElapsedHandler
                    Else
                        SleepDelayTimer.Stop()
                    End If
                    SleepDelayTimer.AutoReset = False
                    ' For example, 600 becomes an interval of 600000 ms, or ten minutes. A
                    ' negative delay makes the Interval setter throw ArgumentException.
                    SleepDelayTimer.Interval = CDbl(e.NewValue) * 1000
                    SleepDelayTimer.Start()
                    SleepDelayStarted = Now
                    SleepEnabled = True
                Else
                    If Not SleepDelayTimer Is Nothing Then
                        SleepDelayTimer.Stop()
                        SleepEnabled = False
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread, because the timer has no SynchronizingObject. The matrix
        ''' decides whether to act. If it returns False, power stays on and SleepEnabled stays True,
        ''' so SleepEventSchedule then reports 0 seconds left.
        ''' </summary>
        Public Sub SleepDelayTimerElapsedHandler(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            If prvMatrix.NotifyAndHandleSleepEvent(CInt(Me.ZoneID.Value)) Then
                Power.Value = False
                SleepEnabled = False
            End If
        End Sub

        ''' <summary>
        ''' True when any of the zone's wakeup items (WakeupSchedule2, where the system service
        ''' writes them) or of its seven older schedules is enabled. The older ones expect all seven
        ''' slots to be filled, which Init does. Calling it before Init throws on the empty slot.
        ''' </summary>
        Function IsWakeupScheduled() As Boolean
            For Each si As SchedulerItem2 In WakeupSchedule2
                If si.Enabled.Value = True Then Return True
            Next
            For i As Integer = 0 To WakeupSchedule.Length - 1
                If WakeupSchedule(i).Enabled.Value = True Then
                    Return True
                End If
            Next
            Return False
        End Function

        Function IsSleepEnabled() As Boolean
            Return SleepEnabled
        End Function

        ''' <summary>
        ''' Returns -1 when no sleep is pending, otherwise the whole seconds left, never below 0.
        ''' Example: started at 10:00:00 with a 600000 ms interval and read at 10:04:00, it returns
        ''' 360. If the timer was never created, the exception is caught and -1 is returned.
        ''' </summary>
        Function SleepEventSchedule() As Integer
            Dim NextSleepEvent As Integer = -1

            Try
                If SleepEnabled = True Then
                    Dim TimeRemaining As Integer
                    Dim NowTime As Date = Now
                    TimeRemaining = CInt(SleepDelayStarted.AddMilliseconds(SleepDelayTimer.Interval).Subtract(NowTime).TotalSeconds)
                    NextSleepEvent = Math.Max(0, TimeRemaining)
                End If
            Catch ex As Exception
            End Try

            Return NextSleepEvent
        End Function

        ''' <summary>
        ''' The step goes to the matrix only if one is set. The "VolumeAdjusted" notice below is
        ''' raised regardless, with old value 0 and the step as the new value. It bypasses the
        ''' pre-notify event. When called from ZonePropertyChanged, listeners see it before the
        ''' "Volume Up" or "Volume Down" notice itself.
        ''' </summary>
        Private Sub AdjustVolume(ByVal AdjustVolumeBy As Integer)
            If prvMatrix IsNot Nothing Then
                prvMatrix.AdjustVolume(Me.ZoneID.Value, AdjustVolumeBy)
            End If

            'Notify 3rd Party Devices
            RaiseEvent NotifyZonePropertyChanged(Me, New PropertyChangedEvent("VolumeAdjusted", 0, AdjustVolumeBy, ChangedByEnum.Program))
        End Sub

    End Class

    ''' <summary>
    ''' A zone variant with extra per-zone settings for its display, source grouping, security and
    ''' IR handling. Its construction and Init reuse the base flow.
    ''' </summary>
    Public Class NUVOZone
        Inherits AVZone

        Public TurnOnVolume As BaseObjects.PropertyInteger
        Public LCDText As BaseObjects.PropertyString
        Public OpenSourceControl As BaseObjects.PropertyBoolean
        Public SourceGroup As BaseObjects.PropertyInteger
        Public SecurityCode As BaseObjects.PropertyString
        Public VolumeReset As BaseObjects.PropertyBoolean
        Public AutoBlank As BaseObjects.PropertyBoolean
        Public SecureMasterMode As BaseObjects.PropertyBoolean
        Public SecureAdvancedMenu As BaseObjects.PropertyBoolean
        Public NoIR As BaseObjects.PropertyInteger

        Sub New(ByVal parent As BaseObjects.BaseDevice)
            MyBase.New(parent, "NUVO Zone")

            TurnOnVolume = New BaseObjects.PropertyInteger(Me, "Turn On Volume", 40, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            LCDText = New BaseObjects.PropertyString(Me, "LCD Text", "", BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            OpenSourceControl = New BaseObjects.PropertyBoolean(Me, "Open Source", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SourceGroup = New BaseObjects.PropertyInteger(Me, "Source Group", 0, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SecurityCode = New BaseObjects.PropertyString(Me, "Security Code", "5555", BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            VolumeReset = New BaseObjects.PropertyBoolean(Me, "Volume Reset", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            AutoBlank = New BaseObjects.PropertyBoolean(Me, "Auto-Blank", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SecureMasterMode = New BaseObjects.PropertyBoolean(Me, "Secure Master Mode", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SecureAdvancedMenu = New BaseObjects.PropertyBoolean(Me, "Secure Advanced Mode", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            NoIR = New BaseObjects.PropertyInteger(Me, "IR Mode", 0, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)

            ' Relies on prvMatrix having been set by the base constructor; the starting Max Volume
            ' is the top of the matrix's volume range.
            MaxVolume.Value = prvMatrix.VolumeRangeMax
        End Sub

        ''' <summary>
        ''' The base Init is guarded by Initialized, but the code below has no such guard and runs
        ''' on each call.
        ''' </summary>
        Overrides Sub Init()
            MyBase.Init()

            ' Shown as a combo box with the five labels added below, in that order.
            SourceGroup.UIControlType = BaseObjects.ControlTypeEnum.ComboBox
            'build a simple list for the picklist values
            Dim PickList As ArrayList = SourceGroup.CreatePickList
            PickList.Add("No Group")
            PickList.Add("Group 1")
            PickList.Add("Group 2")
            PickList.Add("Group 3")
            PickList.Add("Group 4")

            ' Labels the three IR modes for the combo box, in the order they are added.
            NoIR.UIControlType = BaseObjects.ControlTypeEnum.ComboBox
            PickList = NoIR.CreatePickList
            PickList.Add("IR enabled")
            PickList.Add("IR pass-through disabled")
            PickList.Add("All IR disabled")

            ' Widens the non-persisted set to cover these settings. It also includes Max Volume
            ' and Lock, which the base Init leaves persisted.
            MutedVolumeLevel.Persist = False
            DND.Persist = False
            Master.Persist = False
            TurnOnVolume.Persist = False
            MaxVolume.Persist = False
            LCDText.Persist = False
            Loudness.Persist = False
            OpenSourceControl.Persist = False
            SourceGroup.Persist = False
            VolumeReset.Persist = False
            AutoBlank.Persist = False
            SecureMasterMode.Persist = False
            SecureAdvancedMenu.Persist = False
            NoIR.Persist = False

            Lock.Persist = False

            ' Turn-on and maximum volume take the same range and step the base Init gives Volume.
            TurnOnVolume.MinRange = prvMatrix.VolumeRangeMin
            TurnOnVolume.MaxRange = prvMatrix.VolumeRangeMax
            TurnOnVolume.Increment = prvMatrix.VolumeRangeStep
            MaxVolume.MinRange = prvMatrix.VolumeRangeMin
            MaxVolume.MaxRange = prvMatrix.VolumeRangeMax
            MaxVolume.Increment = prvMatrix.VolumeRangeStep
        End Sub

    End Class

End Namespace

#End Region
