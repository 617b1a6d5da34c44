' Models a matrix switch's audio sources, its all-rooms container and its zone groups. Each
' AVSource registers itself in the matrix's Sources array by its SourceID. When its SourceType
' changes, it replaces itself with an instance of a subclass chosen from the new type, then
' closes. A per-source and a shared change counter advance on every property or lock change, so
' callers can spot sources that changed since an earlier reading. AVZoneContainer forwards its
' property changes to the matrix and runs a one-shot sleep timer that turns every zone off.
' Zone-group items add themselves to their parent group's Zones list when they are built.
Namespace AVMatrixSwitch
    ''' <summary>
    ''' Holds the source objects; each AVSource's NewCommon stores the container it is given as the
    ''' matrix's SourceContainer.
    ''' </summary>
    Public Class AVSourceContainer
        Inherits BaseObjects.Container
        Sub New(ByVal parent As BaseObjects.BaseObject)
            MyBase.New(parent, "AVSourceContainer", "Sources")
        End Sub

    End Class

    ''' <summary>
    ''' Raised by AVSource.SourceTypeChanged so listeners can swap references from the outgoing
    ''' source object to its replacement and see both the old and the new type.
    ''' </summary>
    Public Class SourceDeviceChangedEvent
        Inherits EventArgs

        Public NewObject As BaseObjects.BaseDevice
        Public OldObject As BaseObjects.BaseDevice
        Public OldType As SourceTypeDef
        Public NewType As SourceTypeDef

        Public Sub New(ByVal OldObj As BaseObjects.BaseDevice, ByVal NewObj As BaseObjects.BaseDevice, ByVal OldSource As SourceTypeDef, ByVal NewSource As SourceTypeDef)
            OldObject = OldObj
            NewObject = NewObj
            OldType = OldSource
            NewType = NewSource
        End Sub
    End Class


    ''' <summary>
    ''' One matrix input with its volume, gain and type properties, a single-zone lock and change
    ''' counters; type-specific behaviour lives in subclasses created by SourceTypeChanged.
    ''' </summary>
    Public Class AVSource
        Inherits BaseObjects.BaseDevice

#Region "Constructors"
        ''' <summary>
        ''' Copy of the shared counter taken at this source's latest change; 0 until the first
        ''' change.
        ''' </summary>
        Private _LastSourceChangeID As Integer = 0
        Private SourceLockedByZoneID As Integer = -1 'represents the object that has locked the source so it can not be used by other objects.

        ''' <summary>
        ''' The property objects must exist before NewCommon runs, because NewCommon attaches
        ''' handlers to SourceID and SourceType.
        ''' </summary>
        Public Sub New(ByVal Parent As BaseObjects.BaseObject, ByVal Type As String, ByVal Name As String) ' Creates a new object that is not partially created
            MyBase.new(Parent, Type, Name)
            SourceID = New BaseObjects.PropertyInteger(Me, "Source ID", -1, BaseObjects.ReadWritePropertyEnum.ReadOnlyProperty)
            SourceType = New BaseObjects.PropertyInteger(Me, "Source Type", SourceTypeDef.None, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            InputGain = New BaseObjects.PropertyInteger(Me, "Input Gain", 0, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SrcVolumeEnable = New BaseObjects.PropertyBoolean(Me, "Source Volume Enable", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SrcMute = New BaseObjects.PropertyBoolean(Me, "Source Mute", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SrcMuteVolume = New BaseObjects.PropertyInteger(Me, "Source Mute Volume", 100, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SrcVolume = New BaseObjects.PropertyInteger(Me, "Source Volume", 100, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SrcBalance = New BaseObjects.PropertyInteger(Me, "Source Balance", 0, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            NewCommon(Parent)
        End Sub

        ''' <summary>
        ''' The default name uses the shared InstanceCount before NewCommon increments it; for
        ''' example, a count of 3 gives "Source3" and leaves the count at 4.
        ''' </summary>
        Public Sub New(ByVal Parent As BaseObjects.BaseObject) ' Creates a new object that is not partially created
            MyBase.new(Parent, "Source", "Source" & InstanceCount)
            SourceID = New BaseObjects.PropertyInteger(Me, "Source ID", -1, BaseObjects.ReadWritePropertyEnum.ReadOnlyProperty)
            SourceType = New BaseObjects.PropertyInteger(Me, "Source Type", SourceTypeDef.None, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            InputGain = New BaseObjects.PropertyInteger(Me, "Input Gain", 0, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SrcVolumeEnable = New BaseObjects.PropertyBoolean(Me, "Source Volume Enable", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SrcMute = New BaseObjects.PropertyBoolean(Me, "Source Mute", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SrcMuteVolume = New BaseObjects.PropertyInteger(Me, "Source Mute Volume", 100, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SrcVolume = New BaseObjects.PropertyInteger(Me, "Source Volume", 100, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            SrcBalance = New BaseObjects.PropertyInteger(Me, "Source Balance", 0, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            NewCommon(Parent)
        End Sub

        ''' <summary>
        ''' Shared by AVSource and all its subclasses, and only ever increases; both constructors
        ''' increment it through NewCommon.
        ''' </summary>
        Public Shared InstanceCount As Integer = 1
        ''' <summary>
        ''' Parent.Parent must be an AVMatrixSwitchBase or the CType throws. Handling its own
        ''' NotifyPropertyChanged makes every property change on this source advance the change ID
        ''' and raise the shared NotifySourcePropertyChanged event.
        ''' </summary>
        Public Sub NewCommon(ByVal Parent As BaseObjects.BaseObject)
            InstanceCount = InstanceCount + 1
            prvMatrix = CType(Parent.Parent, AVMatrixSwitchBase)
            prvMatrix.SourceContainer = Parent
            DisplayName(BaseObjects.ChangedByEnum.Device) = Name
            TypeFamily = "AVSource"
            AddHandler SourceID.NotifyPropertyChanged, AddressOf SourceIDChanged
            AddHandler SourceType.NotifyPropertyChanged, AddressOf SourceTypeChanged
            AddHandler NotifyPropertyChanged, AddressOf PropertyChangedHandler
        End Sub

        ''' <summary>
        ''' The Initialized guard means the ranges are set only once. The gain range is copied from
        ''' the matrix at that moment, so the matrix's GainRange values must already be set when
        ''' Init runs.
        ''' </summary>
        Public Overrides Sub Init()
            If Not Initialized Then
                MyBase.Init()
                SrcVolume.MinRange = 0
                SrcVolume.MaxRange = 100
                SrcVolume.Increment = 1
                SrcBalance.MinRange = -10
                SrcBalance.MaxRange = 10
                SrcBalance.Increment = 1
                InputGain.MinRange = prvMatrix.GainRangeMin
                InputGain.MaxRange = prvMatrix.GainRangeMax
                InputGain.Increment = prvMatrix.GainRangeStep
            End If
        End Sub

#End Region
        Public prvMatrix As AVMatrixSwitchBase
        Public SourceID As BaseObjects.PropertyInteger
        Public SourceType As BaseObjects.PropertyInteger
        Public InputGain As BaseObjects.PropertyInteger
        'Source Volume Control 
        Public SrcVolumeEnable As BaseObjects.PropertyBoolean
        Public SrcMute As BaseObjects.PropertyBoolean
        Public SrcMuteVolume As BaseObjects.PropertyInteger
        Public SrcVolume As BaseObjects.PropertyInteger
        Public SrcBalance As BaseObjects.PropertyInteger

        ''' <summary>
        ''' Counts zones 0 to NumberOfZones-1 whose selected Source equals this SourceID. For
        ''' example, if zones 0 and 3 both select source 2, the count is 2 and the result is True;
        ''' with one zone it is False.
        ''' </summary>
        Public ReadOnly Property IsSharedSource() As Boolean
            Get
                Dim SourceSharedCount As Integer
                For i As Integer = 0 To prvMatrix.NumberOfZones.Value - 1
                    If prvMatrix.Zones(i).Source.Value = SourceID.Value Then SourceSharedCount += 1
                Next
                If SourceSharedCount > 1 Then Return True
                Return False
            End Get
        End Property

        Public Function GetLastSourceChangeID() As Integer
            Return _LastSourceChangeID
        End Function
        ''' <summary>
        ''' One sequence shared by all sources, so every change anywhere gets a larger number than
        ''' any earlier change.
        ''' </summary>
        Private Shared _LastGlobalSourceChangeID As Integer = 0
        Public Shared Function GetLastGlobalSourceChangeID() As Integer
            Return _LastGlobalSourceChangeID
        End Function

        ''' <summary>
        ''' Raises the shared counter by one and records the result on this source; for example, a
        ''' global value of 7 becomes 8 for both.
        ''' </summary>
        Public Function NextSourceChangeID() As Integer
            _LastGlobalSourceChangeID += 1
            _LastSourceChangeID = _LastGlobalSourceChangeID
        End Function

        ''' <summary>
        ''' True while any zone holds the lock, whichever zone that is.
        ''' </summary>
        Public Function IsSourceLocked() As Boolean
            If SourceLockedByZoneID = -1 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Compares only against the holder's ID, so passing -1 returns True exactly when no zone
        ''' holds the lock.
        ''' </summary>
        Public Function IsSourceLocked(ByVal ByZoneID As Integer) As Boolean
            If ByZoneID = SourceLockedByZoneID Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Locking replaces any current holder without checking it. Unlocking takes effect only for
        ''' the zone that holds the lock; any other zone's unlock is ignored and issues no change
        ''' ID.
        ''' </summary>
        Public Sub SetSourceLock(ByVal ZoneID As Integer, ByVal lock As Boolean)
            Select Case lock
                Case True
                    SourceLockedByZoneID = ZoneID
                    NextSourceChangeID()
                Case False
                    If SourceLockedByZoneID = ZoneID Then
                        SourceLockedByZoneID = -1
                        NextSourceChangeID()
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Returns the holding zone's ID, or -1 when unlocked.
        ''' </summary>
        Public Function GetSourceLock() As Integer
            Return SourceLockedByZoneID
        End Function

        Public Function IsTunerDevice() As Boolean
            Return IsTunerDevice(SourceType.Value)
        End Function

        ''' <summary>
        ''' Shared events, so one subscription hears about every source instance, including
        ''' replacements created later.
        ''' </summary>
        Public Delegate Sub NotifySourceDeviceChangedEventHandler(ByVal sender As BaseObjects.BaseObject, ByVal e As SourceDeviceChangedEvent)
        Public Shared Event NotifySourceDeviceChanged As NotifySourceDeviceChangedEventHandler

        Public Delegate Sub NotifySourcePropertyChangedEventHandler(ByVal sender As AVSource, ByVal e As BaseObjects.PropertyChangedEvent)
        Public Shared Event NotifySourcePropertyChanged As NotifySourcePropertyChangedEventHandler

        ''' <summary>
        ''' The list of type values treated as tuners; every term is a plain comparison, so the
        ''' non-short-circuit Or has no side effects.
        ''' </summary>
        Public Shared Function IsTunerDevice(ByVal SourceType As Integer) As Boolean
            Return (SourceType = SourceTypeDef.RussoundAMFMTuner) Or (SourceType = SourceTypeDef.RussoundXMTuner) Or (SourceType = SourceTypeDef.RussoundSIRIUSTuner) _
            Or (SourceType = SourceTypeDef.NuvoAMFMTuner) Or (SourceType = SourceTypeDef.NuvoXMTuner) Or (SourceType = SourceTypeDef.NuvoDABTuner) Or (SourceType = SourceTypeDef.XantechAMFMTuner) _
            Or (SourceType = SourceTypeDef.NuvoAMFM_T2SR) Or (SourceType = SourceTypeDef.ArcamT32) Or (SourceType = SourceTypeDef.Cambridge650T) Or (SourceType = SourceTypeDef.NuvoSirius_T2SR) Or (SourceType = SourceTypeDef.Onkyo_T4555)
        End Function

        Public Shared Function IsMediaPlayerDevice(ByVal SourceType As Integer) As Boolean
            Return (SourceType = SourceTypeDef.BarixExstreamer) Or (SourceType = SourceTypeDef.WMPDevice)
        End Function

        ''' <summary>
        ''' Onkyo_T4555 counts as an XM tuner here as well as a general tuner in IsTunerDevice.
        ''' </summary>
        Public Function IsXMTunerDevice() As Boolean
            Return (SourceType.Value = SourceTypeDef.NuvoXMTuner) Or (SourceType.Value = SourceTypeDef.RussoundXMTuner) Or (SourceType.Value = SourceTypeDef.Onkyo_T4555)
        End Function

        Public Function IsDABTunerDevice() As Boolean
            Return (SourceType.Value = SourceTypeDef.NuvoDABTuner)
        End Function

        Public Function IsWMPDevice() As Boolean
            Return SourceType.Value = SourceTypeDef.WMPDevice
        End Function

        Public Function IsExstreamerDevice() As Boolean
            Return SourceType.Value = SourceTypeDef.BarixExstreamer
        End Function

        Public Function IsCatalogedSource() As Boolean
            Return (SourceType.Value = SourceTypeDef.CatalogedSource)
        End Function

        ''' <summary>
        ''' Gives the same answer as the shared IsMediaPlayerDevice for this source's current type.
        ''' </summary>
        Public Function IsMediaPlayerDevice() As Boolean
            Return (Me.IsWMPDevice Or Me.IsExstreamerDevice)
        End Function

        ''' <summary>
        ''' Stores this object at the index given by the new ID, which must convert to an integer
        ''' inside the Sources array. The slot for the previous ID is not changed here.
        ''' </summary>
        Public Sub SourceIDChanged(ByVal sender As BaseObjects.BaseObject, ByVal e As BaseObjects.PropertyChangedEvent)
            prvMatrix.Sources(CInt(e.NewValue)) = Me
        End Sub

        ''' <summary>
        ''' Only changes made by the program are pushed to the hardware: gain only when the matrix
        ''' reports the ConfigurableSourceInputGain capability, and the name only on that one model.
        ''' Changes from any origin still advance the change ID and are rebroadcast.
        ''' </summary>
        Public Sub PropertyChangedHandler(ByVal sender As BaseObjects.BaseObject, ByVal e As BaseObjects.PropertyChangedEvent)
            If e.ChangeBy = BaseObjects.ChangedByEnum.Program Then
                Select Case e.PropertyName
                    Case "Input Gain"
                        If (prvMatrix.Capabilities And MatrixCapabilityFlags.ConfigurableSourceInputGain) <> 0 Then prvMatrix.SetSourceInputGain(SourceID.Value, CInt(e.NewValue))
                    Case "Name"
                        ' The DirectCast needs prvMatrix to really be NUVO_Grand_Concerto.
                        If prvMatrix.ManufacturerModel.Value = MatrixTypes.NUVO_Grand_Concerto Then
                            DirectCast(prvMatrix, NUVO_Grand_Concerto).SourceSetName(SourceID.Value, e.NewValue)
                        End If
                End Select
            End If
            NextSourceChangeID()

            RaiseEvent NotifySourcePropertyChanged(Me, e)
        End Sub

        Public Sub SourceTypeChanged(ByVal sender As BaseObjects.BaseObject, ByVal e As BaseObjects.PropertyChangedEvent)
            Dim ReplacementSource As AVSource = Nothing
            ' Changes marked Ignore or XML are skipped, so CopyProperties and loading from XML set
            ' the type without starting a replacement.
            If Not e.ChangeBy = BaseObjects.ChangedByEnum.Ignore And Not e.ChangeBy = BaseObjects.ChangedByEnum.XML Then
                ' Each case compares against the enum's numeric value as text. None,
                ' XantechAMFMTuner and Other all become a plain AVSource, and any value not listed
                ' throws.
                Select Case e.NewValue
                    Case CStr(SourceTypeDef.None)
                        ReplacementSource = New AVSource(Parent)
                    Case CStr(SourceTypeDef.RussoundAMFMTuner)
                        ReplacementSource = New AVSource_Russound_AMFMTuner(Parent)
                    Case CStr(SourceTypeDef.RussoundXMTuner)
                        ReplacementSource = New AVSource_Russound_XMTuner(Parent)
                    Case CStr(SourceTypeDef.RussoundSIRIUSTuner)
                        ReplacementSource = New AVSource_Russound_SIRIUSTuner(Parent)
                    Case CStr(SourceTypeDef.NuvoAMFMTuner)
                        ReplacementSource = New AVSource_NUVO_AMFMTuner(Parent)
                    Case CStr(SourceTypeDef.NuvoXMTuner)
                        ReplacementSource = New AVSource_NUVO_XMTuner(Parent)
                    Case CStr(SourceTypeDef.XantechAMFMTuner)
                        ReplacementSource = New AVSource(Parent)
                    Case CStr(SourceTypeDef.WMPDevice)
                        ReplacementSource = New AVSource_WMP(Parent)
                    Case CStr(SourceTypeDef.BarixExstreamer)
                        ReplacementSource = New AVSource_Exstreamer(Parent)
                    Case CStr(SourceTypeDef.Other)
                        ReplacementSource = New AVSource(Parent)
                    Case CStr(SourceTypeDef.Onkyo_T4555)
                        ReplacementSource = New AVSource_ONKYO_T4555(Parent)
                    ' Both T2SR type values map to the same subclass.
                    Case CStr(SourceTypeDef.NuvoAMFM_T2SR)
                        ReplacementSource = New AVSource_NUVO_SiriusTuner_T2SR(Parent)
                    Case CStr(SourceTypeDef.NuvoSirius_T2SR)
                        ReplacementSource = New AVSource_NUVO_SiriusTuner_T2SR(Parent)
                    Case CStr(SourceTypeDef.NuvoDABTuner)
                        ReplacementSource = New AVSource_NUVO_T2DAB(Parent)
                    Case CStr(SourceTypeDef.ArcamT32)
                        ReplacementSource = New AVSource_Arcam_T32(Parent)
                    Case CStr(SourceTypeDef.Cambridge650T)
                        ReplacementSource = New AVSource_CAMBRIDGE_AUDIO_650T(Parent)
                    Case CStr(SourceTypeDef.BrowserSource)
                        ReplacementSource = New AVSource_Browser(Parent)
                    Case Else
                        Throw New Exception("Unexpected Source Type in SourceTypeChanged()")
                End Select
                ' Copying first gives the replacement this source's SourceID, which the next line
                ' needs to put it into the matrix's slot. Init runs after the copy, so its ranges
                ' apply to the copied values.
                ReplacementSource.CopyProperties(Me)
                ReplacementSource.prvMatrix.Sources(SourceID.Value) = ReplacementSource
                ReplacementSource.Init()

                ' Raised while both objects are still open, before this one closes, so handlers
                ' can move references across; the old and new types are converted from the change
                ' event's values.
                RaiseEvent NotifySourceDeviceChanged(Me, New SourceDeviceChangedEvent(Me, ReplacementSource, CType(e.OldValue, SourceTypeDef), CType(e.NewValue, SourceTypeDef)))
                Me.Close()
                Me.Dispose()
                ' Runs on the replacement after the old object has been closed and disposed, with
                ' the SourceID it copied.
                ReplacementSource.MoveChild(SourceID.Value)
            End If
        End Sub

        ''' <summary>
        ''' SourceType and SourceID are set with Ignore so that SourceTypeChanged, which skips
        ''' Ignore changes, does not start another replacement on the new object.
        ''' </summary>
        Public Overrides Sub CopyProperties(ByVal CopyFromSource As BaseObjects.BaseObject)
            MyBase.CopyProperties(CopyFromSource)
            SourceType.SetValue(BaseObjects.ChangedByEnum.Ignore) = CType(CopyFromSource, AVSource).SourceType.Value
            SourceID.SetValue(BaseObjects.ChangedByEnum.Ignore) = CType(CopyFromSource, AVSource).SourceID.Value
        End Sub
    End Class

    ''' <summary>
    ''' The "All Rooms" node whose All On, All Off and sleep-delay properties act on the whole
    ''' matrix.
    ''' </summary>
    Public Class AVZoneContainer
        Inherits BaseObjects.Container
        Private _Matrix As AVMatrixSwitchBase
        Private SleepDelayTimer As Timers.Timer

        ''' <summary>
        ''' The property fields below are created by their initializers right after MyBase.New, so
        ''' they can be changed and hooked here; the parent must be an AVMatrixSwitchBase.
        ''' </summary>
        Sub New(ByVal Parent As BaseObjects.BaseObject)
            MyBase.New(Parent, "AVZoneContainer", "All Rooms")
            _Matrix = CType(Parent, AVMatrixSwitchBase)
            SleepDelay.Persist = False
            AllZonesOn.Persist = False
            AllZonesOff.Persist = False
            AddHandler SleepDelay.NotifyPropertyChanged, AddressOf SleepDelayChangedHandler
            AddHandler NotifyPropertyChanged, AddressOf ZoneContainerCommandHandler
        End Sub

        Public AllZonesOn As New BaseObjects.PropertyCommand(Me, "All On", BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
        Public AllZonesOff As New BaseObjects.PropertyCommand(Me, "All Off", BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
        Public SleepDelay As New BaseObjects.PropertyInteger(Me, "All Sleep Delay", 0, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)

        ''' <summary>
        ''' Passes each container property change to the matrix with a first argument of 0, keeping
        ''' the name, value and origin as received.
        ''' </summary>
        Public Sub ZoneContainerCommandHandler(ByVal sender As BaseObjects.BaseObject, ByVal e As BaseObjects.PropertyChangedEvent)
            _Matrix.ChangeProperty(0, e.PropertyName, e.NewValue, e.ChangeBy)
        End Sub
        ''' <summary>
        ''' Device-origin changes are ignored, so the reset to 0 at the end does not re-enter and
        ''' stop the timer. A nonzero value is taken as seconds for a one-shot timer; for example,
        ''' 30 gives 30000 ms. A new value restarts the timer with the new interval, and 0 cancels a
        ''' pending one. The timer and its handler are created only once.
        ''' </summary>
        Public Sub SleepDelayChangedHandler(ByVal sender As BaseObjects.BaseObject, ByVal e As BaseObjects.PropertyChangedEvent)
            If e.ChangeBy <> BaseObjects.ChangedByEnum.Device Then
                If CDbl(e.NewValue) <> 0 Then
                    If SleepDelayTimer Is Nothing Then
                        SleepDelayTimer = New Timers.Timer
                        AddHandler SleepDelayTimer.Elapsed, AddressOf SleepDelayTimerElapsedHandler
                    End If
                    SleepDelayTimer.AutoReset = False
                    SleepDelayTimer.Interval = CDbl(e.NewValue) * 1000
                    SleepDelayTimer.Start()
                Else
                    If Not SleepDelayTimer Is Nothing Then
                        SleepDelayTimer.Stop()
                    End If
                End If
                ' Resetting to 0 makes the property a trigger rather than a stored setting.
                SleepDelay.SetValue(BaseObjects.ChangedByEnum.Device) = 0
            End If
        End Sub

        ''' <summary>
        ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so turning all zones off
        ''' happens off the caller's thread.
        ''' </summary>
        Public Sub SleepDelayTimerElapsedHandler(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            PowerAllZonesOnOff(False)
        End Sub

        ''' <summary>
        ''' Sends "All On" with True or "All Off" with False through the matrix, marked as a program
        ''' change.
        ''' </summary>
        Public Sub PowerAllZonesOnOff(ByVal PowerOn As Boolean)
            If PowerOn Then
                _Matrix.ChangeProperty(0, "All On", True, BaseObjects.ChangedByEnum.Program)
            Else
                _Matrix.ChangeProperty(0, "All Off", False, BaseObjects.ChangedByEnum.Program)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Registers itself as the matrix's zone-group container; the parent must be an
    ''' AVMatrixSwitchBase.
    ''' </summary>
    Public Class MultiZoneGroupContainer
        Inherits BaseObjects.Container
        Private _Matrix As AVMatrixSwitchBase

        Sub New(ByVal Parent As BaseObjects.BaseObject)
            MyBase.New(Parent, "ZoneGroupContainer", "ZoneGroups")
            _Matrix = CType(Parent, AVMatrixSwitchBase)
            _Matrix.MultiZoneGroupContainer = Me
        End Sub
    End Class

    ''' <summary>
    ''' One zone's membership in a MultiZoneGroup; the parent must be that group, and the
    ''' constructor adds the item to the group's Zones list.
    ''' </summary>
    Public Class MultiZoneGroupItem
        Inherits BaseObjects.BaseDevice

        Private _ZoneGroup As MultiZoneGroup

        Public Sub New(ByVal parent As BaseObjects.BaseObject)
            ' The name uses the count before incrementing, so the first item is "ZoneGroupItem1";
            ' this counter is separate from AVSource's.
            MyBase.New(parent, "ZoneGroupItem", "ZoneGroupItem" & InstanceCount)
            InstanceCount = InstanceCount + 1
            _ZoneGroup = CType(parent, MultiZoneGroup)
            _ZoneGroup.Zones.Add(Me)
        End Sub

        Private Shared InstanceCount As Integer = 1

        ''' <summary>
        ''' -1 until a zone is assigned; read-only to users.
        ''' </summary>
        Public ZoneID As New BaseObjects.PropertyInteger(Me, "ID", -1, BaseObjects.ReadWritePropertyEnum.ReadOnlyProperty)

        Public Master As New BaseObjects.PropertyBoolean(Me, "Master", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
        Public Lock As New BaseObjects.PropertyBoolean(Me, "Lock", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
        Public VolumeAdjustment As New BaseObjects.PropertyInteger(Me, "Volume Adjustment", 0, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)

    End Class


End Namespace
