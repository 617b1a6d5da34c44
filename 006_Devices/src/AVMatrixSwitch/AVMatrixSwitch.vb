' Lets several zones of an AV matrix act as one group with shared power, source, volume, mute and
' sleep timer, and holds the wakeup schedule items for groups and zones. Changes made to a group
' by the program go through ZoneGroupPropertyChangedhandler into the SetZG helpers, which write
' each member zone that is not in DND, adding that zone's volume offset. In the other direction,
' every group hears the shared AVZone pre-notification, and PreProcessChangedEvents copies a
' master zone's changes back into the group. Init must run before the group reacts to program
' changes or the sleep timer, and Close detaches the shared handlers.
Option Explicit On

Imports Devices.BaseObjects
Imports RadioLibrary
Imports System.Timers
Namespace AVMatrixSwitch


#Region "MultiZoneGroup"
    ''' <summary>
    ''' Each member zone is a MultiZoneGroupItem in Zones, found by ZoneID; prvMatrix.Zones is
    ''' indexed by that same ZoneID.
    ''' </summary>
    Public Class MultiZoneGroup
        Inherits BaseDevice

        ''' <summary>
        ''' Shared by all groups. It names new groups and, after Init, stays above the highest
        ''' ZoneGroupID already loaded.
        ''' </summary>
        Private Shared InstanceCount As Integer = 1

        Public prvMatrix As AVMatrixSwitch.AVMatrixSwitchBase
#Region "Sleep and Wakeup vars"
        Private SleepEnabled As Boolean
        Private SleepDelayStarted As DateTime
        ''' <summary>
        ''' One-shot timer armed by SetZGSleepDelay. Its Elapsed handler is attached in Init and
        ''' removed in Close.
        ''' </summary>
        Private SleepDelayTimer As New System.Timers.Timer
        ''' <summary>
        ''' Seven slots, one per weekday. SchedulerItem.IDChangedHandler also writes an item into
        ''' the slot matching its ID.
        ''' </summary>
        Public WakeupSchedule(6) As SchedulerItem
        Public WakeupScheduleContainer2 As SchedulerItemContainer2
        Public WakeupSchedule2 As New List(Of SchedulerItem2)
#End Region

        Public Zones As New ArrayList
        Public ZoneGroupID As New PropertyInteger(Me, "ID", -1, ReadWritePropertyEnum.ReadOnlyProperty)

        Public Power As New PropertyBoolean(Me, "Power", False)
        Public Volume As New PropertyInteger(Me, "Volume", 0)
        Public Source As New PropertyInteger(Me, "Input Source", 0)
        Public Mute As New PropertyBoolean(Me, "Muted", False)
        Public MutedVolumeLevel As New PropertyInteger(Me, "Muted Volume", 0)
        Public SleepDelay As New PropertyInteger(Me, "Sleep Delay", 0)
        Public Lock As New PropertyBoolean(Me, "Lock", False)
        Public Location As New PropertyString(Me, "Location", "Room Groups")
        Public LocationSortIndex As New PropertyInteger(Me, "Location Sort Index", -1)

#Region "Event Handlers"
        Public Delegate Sub NotifyZoneGroupPropertyChangedEventHandler(ByVal sender As MultiZoneGroup, ByVal e As PropertyChangedEvent)
        ''' <summary>
        ''' Shared event, so a subscriber receives changes from every group and tells them apart by
        ''' sender.
        ''' </summary>
        Public Shared Event NotifyZoneGroupPropertyChanged As NotifyZoneGroupPropertyChangedEventHandler
#End Region

        Sub New(ByVal Parent As BaseObject)
            MyBase.New(Parent, "ZoneGroup", "ZoneGroup" & CStr(InstanceCount))
            ' The group's grandparent must be an AVMatrixSwitchBase, or the CType throws
            ' InvalidCastException.
            prvMatrix = CType(Parent.Parent, AVMatrixSwitch.AVMatrixSwitchBase)
            prvMatrix.MultiZoneGroups.Add(Me)
            Me.DisplayName.SetValue(ChangedByEnum.Device) = Me.Name
            InstanceCount += 1
            TypeFamily = "ZoneGroup"
            ' A new group starts at the matrix's turn-on volume.
            Volume.Value = prvMatrix.ZoneGroupTurnOnVolume.Value
            ' The ID takes the counter after the increment above, so the first group built (named
            ' ZoneGroup1) gets ID 2.
            ZoneGroupID.Value = InstanceCount
            LocationSortIndex.Value = InstanceCount + 100000 'Make the sort value higher than other locations
            ' Power, mute and sleep delay are marked not to persist.
            Power.Persist = False
            Mute.Persist = False
            SleepDelay.Persist = False
            ' AVZone.PreNotifyZonePropertyChanged is shared, so this group is called for every
            ' zone on every matrix and filters by its own Zones list.
            AddHandler AVZone.PreNotifyZonePropertyChanged, AddressOf PreProcessChangedEvents
            AddHandler NotifyPropertyChanged, AddressOf ZoneGroupPropertyChangedhandler
        End Sub

        Public Overrides Sub Init()
            If Not Me.Initialized Then
                MyBase.Init()
                ' Example: groups loaded with IDs 3 and 7 raise the counter to 7, then 8, so a
                ' group built later does not reuse an ID.
                For Each prvZG As AVMatrixSwitch.MultiZoneGroup In prvMatrix.MultiZoneGroups
                    InstanceCount = Math.Max(InstanceCount, prvZG.ZoneGroupID.Value)
                Next
                InstanceCount += 1
                ' The group volume uses the matrix's range and step.
                Volume.MinRange = Me.prvMatrix.VolumeRangeMin
                Volume.MaxRange = Me.prvMatrix.VolumeRangeMax
                Volume.Increment = Me.prvMatrix.VolumeRangeStep
                AddHandler SleepDelayTimer.Elapsed, AddressOf SleepDelayTimerElapsedHandler

                ' Defaults are built only when slot 0 is still empty. If the items already exist,
                ' they are left as they are.
                If WakeupSchedule(0) Is Nothing Then
                    Dim prvWakeupScheduleContainer As New SchedulerItemContainer(Me)
                    For i As Integer = 0 To 6
                        WakeupSchedule(i) = New SchedulerItem(prvWakeupScheduleContainer)
                        With WakeupSchedule(i)
                            .SchedulerItemID.Value = i
                            ' Bit mask with one bit per day: slot 0 gets 1, slot 6 gets 64. Each
                            ' item defaults to 8:00 and is disabled.
                            .DaysOfTheWeek.Value = 1 << i
                            .Hour.Value = 8
                            .Minute.Value = 0
                            .Enabled.Value = False
                        End With
                    Next
                End If

                If WakeupScheduleContainer2 Is Nothing Then
                    WakeupScheduleContainer2 = New SchedulerItemContainer2(Me)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Close runs first so no timer tick or shared event reaches a disposed group.
        ''' </summary>
        Public Overrides Sub Dispose()
            Me.Close()
            MyBase.Dispose()
        End Sub

        ''' <summary>
        ''' Removes the shared zone handler; otherwise the static event would keep calling this
        ''' group after it is gone.
        ''' </summary>
        Public Overrides Sub Close()
            SleepDelayTimer.Stop()
            RemoveHandler SleepDelayTimer.Elapsed, AddressOf SleepDelayTimerElapsedHandler
            RemoveHandler NotifyPropertyChanged, AddressOf ZoneGroupPropertyChangedhandler
            RemoveHandler AVZone.PreNotifyZonePropertyChanged, AddressOf PreProcessChangedEvents
        End Sub

        ''' <summary>
        ''' Does anything only while the group is powered. A master zone outside DND drives the
        ''' group through ProcessEvent. Any other member only rejoins or leaves on its own power
        ''' change, or becomes master when a program sets its Master flag. EventHandled is set only
        ''' when ProcessEvent returns True.
        ''' </summary>
        Public Sub PreProcessChangedEvents(ByVal zone As AVZone, ByVal e As Devices.BaseObjects.PropertyChangedEvent, ByRef EventHandled As Boolean)
            ApplicationGlobals.Globals.Log(String.Format("PreProcess Zone{0} in ZoneGroup {1}: {2} {3}", zone.ZoneID.Value, ZoneGroupID.Value, e.PropertyName, e.NewValue))
            If Me.Power.Value Then
                For Each prvMultiZoneGroupItem As MultiZoneGroupItem In Zones
                    If prvMultiZoneGroupItem.ZoneID.Value = zone.ZoneID.Value Then
                        If prvMultiZoneGroupItem.Master.Value And Not zone.DND.Value Then
                            If ProcessEvent(zone, e) Then
                                EventHandled = True
                            End If
                        Else
                            Select Case e.PropertyName
                                Case "Power"
                                    ' A member turned on joins the group and takes the group's
                                    ' source, then either mute or the group's volume without its
                                    ' offset.
                                    If CBool(e.NewValue) Then
                                        zone.ZoneGroupID.Value = ZoneGroupID.Value
                                        zone.Source.Value = Source.Value
                                        If Me.Mute.Value Then
                                            zone.Mute.Value = True
                                        Else
                                            zone.Volume.Value = Volume.Value
                                        End If
                                    Else
                                        ' A member turned off is detached by setting its
                                        ' ZoneGroupID to -1.
                                        zone.ZoneGroupID.Value = -1
                                    End If
                                Case "Master"
                                    ' Only program-made Master changes are taken. The new master's
                                    ' source and volume or mute become the group's.
                                    If e.ChangeBy = ChangedByEnum.Program Then
                                        prvMultiZoneGroupItem.Master.Value = CBool(e.NewValue)
                                        'If this zone is the master then adjust the ZoneGroup settings.
                                        If CBool(e.NewValue) Then
                                            zone.ZoneGroupID.Value = ZoneGroupID.Value
                                            Me.Source.Value = zone.Source.Value
                                            If zone.Mute.Value Then
                                                Me.Mute.Value = zone.Mute.Value
                                            Else
                                                Me.Volume.Value = zone.Volume.Value
                                            End If
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                Next

                'Make Sure that the Power is still on, if not kill the ZoneGroup
                Dim prvTurnZoneGroupOff As Boolean = True
                ' Group power is kept only while at least one member zone is powered. Setting it
                ' off with Device origin skips the program branch of
                ' ZoneGroupPropertyChangedhandler, so member zones are not switched again.
                For Each prvMultiZoneGroupItem As MultiZoneGroupItem In Zones
                    If prvMatrix.Zones(prvMultiZoneGroupItem.ZoneID.Value).Power.Value Then
                        prvTurnZoneGroupOff = False
                        Exit For
                    End If
                Next
                If prvTurnZoneGroupOff Then
                    Power.SetValue(ChangedByEnum.Device) = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns True only for Sleep Delay and Muted Volume, which tells the caller the zone
        ''' event was taken over by the group. Other properties are mirrored into the group and
        ''' return False.
        ''' </summary>
        Private Function ProcessEvent(ByVal Zone As AVZone, ByVal e As PropertyChangedEvent) As Boolean
            ProcessEvent = False
            Select Case e.PropertyName
                Case "Volume"
                    'Apply to All Matrix ZoneGroupite
                    For Each prvMultiZoneGroupItem As MultiZoneGroupItem In Zones
                        If prvMultiZoneGroupItem.ZoneID.Value = Zone.ZoneID.Value Then
                            ' Undoes the zone's offset. Example: master offset +5 at volume 30
                            ' gives group volume 25, and SetZGVolume then gives a zone with offset
                            ' -2 a volume of 23.
                            Me.Volume.Value = CInt(Zone.Volume.Value - prvMultiZoneGroupItem.VolumeAdjustment.Value)
                            Exit For
                        End If
                    Next
                Case "Power"
                    Me.Power.Value = CBool(Zone.Power.Value)
                Case "Input Source"
                    Me.Source.Value = CInt(Zone.Source.Value)
                Case "Sleep Delay"
                    Me.SleepDelay.Value = Zone.SleepDelay.Value
                    ProcessEvent = True
                Case "Muted"
                    Me.Mute.Value = CBool(Zone.Mute.Value)
                Case "Muted Volume"
                    Me.MutedVolumeLevel.Value = Zone.MutedVolumeLevel.Value
                    ProcessEvent = True
            End Select
        End Function

        ''' <summary>
        ''' Acts only after Init and only on Program changes. In every case it then re-raises the
        ''' change through the shared NotifyZoneGroupPropertyChanged.
        ''' </summary>
        Public Overridable Sub ZoneGroupPropertyChangedhandler(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
            Dim OldVolume As Integer
            If Me.Initialized And e.ChangeBy = ChangedByEnum.Program Then
                Select Case e.PropertyName
                    Case "Input Source"
                        ' When the group is off, a new source, mute or volume only turns power on.
                        ' The Power branch then pushes the stored values, the new one included,
                        ' through SetZGPower.
                        If Not Me.Power.Value Then
                            Me.Power.Value = True
                        Else
                            Me.SetZGSource(CInt(e.NewValue))
                        End If
                        prvMatrix.NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
                    Case "Muted"
                        If Not Me.Power.Value Then
                            Me.Power.Value = True
                        Else
                            ' Saves the current volume to restore on unmute. A volume of 0 is not
                            ' saved, so an earlier level is kept.
                            If Me.Volume.Value <> 0 Then Me.MutedVolumeLevel.Value = Me.Volume.Value
                            Me.SetZGMute(CBool(e.NewValue))
                        End If
                    Case "Power"
                        OldVolume = Me.Volume.Value
                        Me.SetZGPower(CBool(e.NewValue))
                        If CBool(e.NewValue) Then
                            ' Blocks the calling thread for one second before assigning the saved
                            ' volume again.
                            System.Threading.Thread.Sleep(1000) ' Wait a bit, then resend volume to amp
                            Me.Volume.Value = OldVolume
                        End If
                        prvMatrix.NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
                    Case "Sleep Delay"
                        ' A sleep delay is ignored while the group is off.
                        If Me.Power.Value Then Me.SetZGSleepDelay(CInt(e.NewValue))
                    Case "Volume"
                        If Not Me.Power.Value Then
                            Me.Power.Value = True
                        Else
                            Me.SetZGVolume(CInt(e.NewValue))
                        End If
                        prvMatrix.NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
                    Case "Muted Volume"
                        Me.SetZGMuteVolume()
                End Select
            End If
            RaiseEvent NotifyZoneGroupPropertyChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Zones in DND keep their own source.
        ''' </summary>
        Private Sub SetZGSource(ByVal SourceID As Integer)
            'Apply to ZoneGroupites
            For Each prvMultiZoneGroupItem As MultiZoneGroupItem In Zones
                Dim prvZone As AVZone = prvMatrix.Zones(prvMultiZoneGroupItem.ZoneID.Value)
                If Not prvZone.DND.Value Then prvZone.Source.Value = SourceID
            Next
        End Sub

        ''' <summary>
        ''' Turning on sets each non-DND zone's source, then mute or volume, and links it to the
        ''' group. Turning off, or DND, sets the zone's ZoneGroupID to -1. DND zones are not powered
        ''' either way.
        ''' </summary>
        Private Sub SetZGPower(ByVal powerOn As Boolean)
            'Apply to all MultiZoneGroupItems
            For Each prvMultiZoneGroupItem As MultiZoneGroupItem In Zones
                Dim prvZone As AVZone = prvMatrix.Zones(prvMultiZoneGroupItem.ZoneID.Value)
                If Not prvZone.DND.Value Then
                    prvZone.Power.Value = powerOn
                    If powerOn Then
                        prvZone.Source.Value = Source.Value
                        If Me.Mute.Value Then
                            prvZone.Mute.Value = True
                        Else
                            prvZone.Mute.Value = False
                            ' Volume 0 stays 0 rather than taking the offset. Example: group 20
                            ' with offset -3 gives 17, but group 0 gives 0.
                            If Volume.Value = 0 Then
                                prvZone.Volume.Value = 0
                            Else
                                prvZone.Volume.Value = Volume.Value + prvMultiZoneGroupItem.VolumeAdjustment.Value
                            End If
                        End If
                        prvZone.ZoneGroupID.Value = ZoneGroupID.Value
                    Else
                        prvZone.ZoneGroupID.Value = -1
                    End If
                Else
                    prvZone.ZoneGroupID.Value = -1
                End If
            Next
        End Sub

        ''' <summary>
        ''' Zone mute is set with Device origin. Muting then drives every volume to 0, and unmuting
        ''' restores MutedVolumeLevel plus each zone's offset.
        ''' </summary>
        Private Sub SetZGMute(ByVal muteOn As Boolean)
            For Each prvMultiZoneGroupItem As MultiZoneGroupItem In Zones
                Dim prvZone As AVZone = prvMatrix.Zones(prvMultiZoneGroupItem.ZoneID.Value)
                If Not prvZone.DND.Value Then prvZone.Mute.SetValue(ChangedByEnum.Device) = muteOn
            Next

            If muteOn Then 'Apply Volume to ZoneGroupites
                SetZGVolume(0)
            Else
                SetZGVolume(Me.MutedVolumeLevel.Value)
            End If
        End Sub
        ''' <summary>
        ''' Copies each non-DND zone's current nonzero volume into its own MutedVolumeLevel.
        ''' </summary>
        Private Sub SetZGMuteVolume()
            For Each prvMultiZoneGroupItem As MultiZoneGroupItem In Zones
                Dim prvZone As AVZone = prvMatrix.Zones(prvMultiZoneGroupItem.ZoneID.Value)
                If Not prvZone.DND.Value Then
                    If prvZone.Volume.Value <> 0 Then prvZone.MutedVolumeLevel.SetValue(ChangedByEnum.Device) = prvZone.Volume.Value
                End If
            Next
        End Sub

        ''' <summary>
        ''' Changes member volumes directly and leaves the group's Volume property as it is. A zero
        ''' step does nothing.
        ''' </summary>
        Public Sub AdjustVolume(ByVal AdjustVolumeBy As Integer)
            For Each prvMultiZoneGroupItem As MultiZoneGroupItem In Zones
                Dim prvZone As AVZone = prvMatrix.Zones(prvMultiZoneGroupItem.ZoneID.Value)

                ' If we have a DND property and we're in DND then we don't adjust volume
                If Not prvZone.DND.Value Then
                    ' Matrices that only step volume get one VolumeUp or VolumeDown call per unit.
                    ' Example: -3 runs the loop -3 to -1, giving three VolumeDown calls.
                    If (prvMatrix.Capabilities And MatrixCapabilityFlags.SupportRelativeVolumeControlOnly) = MatrixCapabilityFlags.SupportRelativeVolumeControlOnly Then
                        If AdjustVolumeBy > 0 Then
                            For i As Integer = 1 To AdjustVolumeBy
                                prvZone.VolumeUp.Invoke(ChangedByEnum.Program)
                            Next
                        ElseIf AdjustVolumeBy < 0 Then
                            For i As Integer = AdjustVolumeBy To -1
                                prvZone.VolumeDown.Invoke(ChangedByEnum.Program)
                            Next
                        End If
                    Else
                        ' Other matrices get an absolute value that includes the step.
                        prvZone.Volume.Value = prvZone.Volume.Value + AdjustVolumeBy
                    End If
                End If
            Next
        End Sub

        Private Sub SetZGVolume(ByVal newVolume As Integer)
            For Each prvMultiZoneGroupItem As MultiZoneGroupItem In Zones

                Dim prvZone As AVZone = prvMatrix.Zones(prvMultiZoneGroupItem.ZoneID.Value)
                ' If we have a DND property and we're in DND then we don't adjust volume
                If Not prvZone.DND.Value Then
                    ' Zero passes through without the offset, so a mute sends true silence.
                    If newVolume = 0 Then
                        prvZone.Volume.Value = 0
                    Else
                        prvZone.Volume.Value = newVolume + prvMultiZoneGroupItem.VolumeAdjustment.Value
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' SleepDelay acts as a command. It is reset to 0 with Device origin once the timer is
        ''' armed, which does not fire the program branch again.
        ''' </summary>
        Private Sub SetZGSleepDelay(ByVal DelayInSeconds As Integer)
            SleepDelayTimer.Stop()
            ' Zero or a negative delay cancels a pending sleep.
            If DelayInSeconds > 0 Then
                ' Seconds to milliseconds, e.g. 900 becomes 900000. Above 2147483 seconds the
                ' Integer product overflows and throws.
                SleepDelayTimer.Interval = DelayInSeconds * 1000
                SleepDelayTimer.AutoReset = False
                SleepDelayTimer.Start()
                SleepDelayStarted = Now
                SleepEnabled = True
            Else
                SleepEnabled = False
            End If
            SleepDelay.SetValue(ChangedByEnum.Device) = 0
        End Sub

        Private Sub SleepDelayTimerElapsedHandler(sender As Object, e As ElapsedEventArgs)
            ' The matrix gets the group ID plus 1000, e.g. 1003 for group 3. If it returns False,
            ' power stays on and SleepEnabled stays True.
            If prvMatrix.NotifyAndHandleSleepEvent(ZoneGroupID.Value + 1000) Then
                Power.Value = False
                SleepEnabled = False
            End If
        End Sub

        ''' <summary>
        ''' True if any item in either schedule is enabled. The seven fixed slots must be filled, as
        ''' Init does, or reading them throws.
        ''' </summary>
        Public Function IsWakeupScheduled() As Boolean
            ' The system service writes the group's wakeup items to WakeupSchedule2.
            For Each si As SchedulerItem2 In WakeupSchedule2
                If si.Enabled.Value Then Return True
            Next
            For iCnt As Integer = 0 To WakeupSchedule.Length - 1
                If WakeupSchedule(iCnt).Enabled.Value Then Return True
            Next
            Return False
        End Function

        Public Function WakeupEventSchedule() As Integer

        End Function
        Public Function IsSleepEnabled() As Boolean
            Return SleepEnabled
        End Function

        ''' <summary>
        ''' Seconds left until sleep, clamped at 0, or -1 when none is pending. Example: a
        ''' 600-second delay started 200 seconds ago gives 400.
        ''' </summary>
        Public Function SleepEventSchedule() As Integer
            Dim prvTimeSpan As Integer = -1
            Try
                If SleepEnabled Then
                    prvTimeSpan = Math.Max(0, CInt(SleepDelayStarted.AddMilliseconds(SleepDelayTimer.Interval).Subtract(Now).TotalSeconds))
                End If
            Catch ex As Exception
                'Go with the -1
            End Try
            Return prvTimeSpan
        End Function

        ''' <summary>
        ''' For a zone already in the group, only its volume offset changes and its Master and Lock
        ''' flags are kept. A new item gets all three values.
        ''' </summary>
        Public Sub AddZoneToZoneGroup(ByVal zoneID As Integer, ByVal VolumeOffset As Integer, ByVal Master As Boolean, ByVal KeypadLock As Boolean)
            Dim prvMultiZoneGroupItem As MultiZoneGroupItem = Nothing
            Dim prvFound As Boolean = False
            ' The loop variable is declared outside, so after Exit For it holds the matching item.
            For Each prvMultiZoneGroupItem In Zones
                If prvMultiZoneGroupItem.ZoneID.Value = zoneID Then
                    prvFound = True
                    Exit For
                End If
            Next
            If Not prvFound Then
                prvMultiZoneGroupItem = New MultiZoneGroupItem(Me)
                prvMultiZoneGroupItem.ZoneID.Value = zoneID
                prvMultiZoneGroupItem.Master.SetValue(ChangedByEnum.Device) = Master
                prvMultiZoneGroupItem.Lock.SetValue(ChangedByEnum.Device) = KeypadLock
            End If
            prvMultiZoneGroupItem.VolumeAdjustment.Value = VolumeOffset
            prvMatrix.NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End Sub

        Public Sub RemoveZoneFromZoneGroup(ByVal zoneID As Integer)
            For Each prvMultiZoneGroupItem As MultiZoneGroupItem In Zones
                If prvMultiZoneGroupItem.ZoneID.Value = zoneID Then
                    ' Exit For right after removing is required, because changing the ArrayList
                    ' during For Each makes the next step throw. The zone's own ZoneGroupID is
                    ' left unchanged here.
                    Zones.Remove(prvMultiZoneGroupItem)
                    RemoveChild(prvMultiZoneGroupItem)
                    prvMatrix.NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
                    Exit For
                End If
            Next
        End Sub

    End Class
#End Region

#Region "Alarm Schedule"

    Public Class SchedulerItemContainer
        Inherits Container
        Sub New(ByVal parent As BaseObject)
            MyBase.New(parent, "Schedule", "Schedule")
        End Sub
    End Class
    ''' <summary>
    ''' One wakeup time: hour, minute and a weekday bit mask, owned through its container by a group
    ''' or zone.
    ''' </summary>
    Public Class SchedulerItem
        Inherits BaseDevice

        Private Shared InstanceCount As Integer = 1

        ''' <summary>
        ''' Typed as Object, so the WakeupSchedule access below is late-bound. The owner must expose
        ''' an indexable WakeupSchedule.
        ''' </summary>
        Private ZoneOrZoneGroup As Object
        Public SchedulerItemID As New PropertyInteger(Me, "ID", -1)
        Public Enabled As New PropertyBoolean(Me, "Enabled", False)
        Public Hour As New PropertyInteger(Me, "Hour", 8)
        Public Minute As New PropertyInteger(Me, "Minute", 0)
        Public DaysOfTheWeek As New PropertyInteger(Me, "DaysOfTheWeek", 1)

        Sub New(ByVal Parent As BaseObject)
            MyBase.New(Parent, "ScheduleItem", "ScheduleItem" & CStr(InstanceCount))
            InstanceCount += 1
            ' The parent is the schedule container, and its parent is the group or zone that owns
            ' the schedule.
            Me.ZoneOrZoneGroup = Parent.Parent
            AddHandler NotifyPropertyChanged, AddressOf PropertyChangedHandler
            AddHandler SchedulerItemID.NotifyPropertyChanged, AddressOf IDChangedHandler
        End Sub

        Public Overrides Sub Init()
            If Not Me.Initialized Then
                MyBase.Init()
            End If
        End Sub

        Public Sub IDChangedHandler(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
            ' The ID is used as the array index, so for a group it must be 0 to 6 or the
            ' assignment throws.
            ZoneOrZoneGroup.WakeupSchedule(e.NewValue) = Me
        End Sub

        Public Sub PropertyChangedHandler(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
            If e.ChangeBy <> ChangedByEnum.Device Then
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Container for the second schedule list, created by MultiZoneGroup.Init when absent.
    ''' </summary>
    Public Class SchedulerItemContainer2
        Inherits Container
        Sub New(ByVal parent As BaseObject)
            MyBase.New(parent, "Schedule2", "Schedule2")
        End Sub
    End Class
#End Region

End Namespace
