' Presents one zone in front of six sources, with volume and mute kept per source rather than per
' zone. MakeConnection copies the selected source's volume and mute state into the zone, and the
' Volume command writes to the currently selected source. A handler on the shared
' AVZone.NotifyZonePropertyChanged event writes program-driven mute changes back to that source.
' Init enables source volume for every source and attaches the handler, so mute mirroring starts
' only after Init.
Imports Remote
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class MultiSourceMediaPlayer : Inherits AVMatrixSwitchBase
    Private Const MAX_SOURCES As Integer = 6
    Private Const MAX_ZONES_PER_CONTROLLER As Integer = 1
    Private Const MAX_CONTROLLERS As Integer = 1

    Public Sub New(ByVal Parent As Devices.BaseObjects.BaseObject)
        MyBase.New(Parent, "MultiSource Media Player", "MSMP")
        ManufacturerModel(ChangedByEnum.Device) = MatrixTypes.MultiSource_MediaPlayer
        NumberOfSources(ChangedByEnum.Device) = DefaultNumberOfSources

        'Set the zones per controller and then set the device number of zones
        ZonesPerController = DefaultNumberOfZonesPerController
        NumberOfZones(ChangedByEnum.Device) = DefaultNumberOfZonesPerController

        'Set the device number of controllers and then override the setting so the value cannot be changed
        NumberOfControllers(ChangedByEnum.Device) = DefaultNumberOfControllers
        NumberOfControllers.MaxRange = DefaultNumberOfControllers
        NumberOfControllers.MinRange = DefaultNumberOfControllers

        Capabilities = MatrixCapabilityFlags.Toggle_Mute Or MatrixCapabilityFlags.No_Party_Mode_Settings Or MatrixCapabilityFlags.SourceVolume
    End Sub


    Public Overrides Sub Init()
        If Not Initialized Then
            MyBase.Init()

            Dim i As Integer
            ' The loop bound is NumberOfSources (6 by default), so per-source volume is enabled
            ' for each configured source.
            For i = 0 To NumberOfSources.Value - 1
                Me.Sources(i).SrcVolumeEnable.Value = True
            Next

            VolumeRangeMin = 0
            VolumeRangeMax = 100
            VolumeRangeStep = 1
            EQRangeMin = -10
            EQRangeMax = 10
            EQRangeStep = 1

            ' The zone's starting volume is taken from source 0, whatever source the zone
            ' currently has selected.
            Zones(0).Volume(ChangedByEnum.Device) = Sources(0).SrcVolume.Value
            ' Attached inside the Not Initialized guard; the handler mirrors mute only for changes
            ' marked as Program.
            AddHandler AVZone.NotifyZonePropertyChanged, AddressOf ZonePropertyChangedHandler
        End If
    End Sub

    Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
        Get
            Return MAX_ZONES_PER_CONTROLLER
        End Get
    End Property

    Shared ReadOnly Property DefaultNumberOfControllers() As Integer
        Get
            Return MAX_CONTROLLERS
        End Get
    End Property

    Shared ReadOnly Property DefaultNumberOfSources() As Integer
        Get
            Return MAX_SOURCES
        End Get
    End Property

    Public Overrides Sub ChangeProperty(ByVal Zone As Integer, ByVal Prop As String, ByVal Value As String, ByVal By As Devices.BaseObjects.ChangedByEnum)
        ' The power commands always target Zones(0) and ignore the Zone argument. Volume goes to
        ' the selected source's SrcVolume rather than to the zone, Input Source calls
        ' MakeConnection directly, and unknown names are ignored.
        If Initialized And By = ChangedByEnum.Program Then
            Select Case Prop
                Case "All Off"
                    Zones(0).Power.Value = False
                Case "All On"
                    Zones(0).Power.Value = True
                Case "Power"
                    Zones(0).Power.Value = CBool(Value)
                Case "Volume"
                    SetSourceVolume(Zone, CInt(Value))
                Case "Input Source"
                    MakeConnection(CInt(Value), Zone, AVFlags.AudioAndVideo)
                Case Else
            End Select
        End If
    End Sub

    Sub ZonePropertyChangedHandler(ByVal zone As AVZone, ByVal e As PropertyChangedEvent)
        ' The event is Shared, so only this device's single zone is handled here.
        If e.ChangeBy = ChangedByEnum.Program AndAlso zone Is Zones(0) Then
            ' The property name is matched case-insensitively, and src is whichever source the
            ' zone currently has selected.
            If String.Compare(e.PropertyName, "Muted", True) = 0 Then
                Dim src As AVSource = Sources(zone.Source.Value)

                If CBool(e.NewValue) Then
                    'Mute
                    src.SrcMute.Value = True
                    ' On mute, the zone's saved pre-mute level moves into the source; on unmute it
                    ' comes back, so each source keeps its own mute level across source switches.
                    src.SrcMuteVolume.Value = zone.MutedVolumeLevel.Value
                Else
                    'UnMute
                    src.SrcMute.Value = False
                    zone.MutedVolumeLevel.Value = src.SrcMuteVolume.Value
                End If
            End If
        End If
    End Sub

    Public Sub SetSourceVolume(ByVal zone As Integer, ByVal vol As Integer)
        ' Example: with zone 0 on source 2, vol 40 sets Sources(2).SrcVolume to 40; the zone's
        ' Volume is not touched here.
        Dim oSource As AVSource = Sources(Zones(zone).Source.Value)
        oSource.SrcVolume.Value = vol
    End Sub

    Public Overrides Function CreateSource(Parent As BaseDevice) As AVSource
        Return New AVSource(Parent)
    End Function

    Public Overrides Function CreateZone(Parent As BaseDevice) As AVZone
        Return New AVZone(Parent, "AVZone")
    End Function

    Public Overrides Sub MakeConnection(ByVal source As Integer, ByVal zone As Integer, ByVal flags As Devices.AVMatrixSwitch.AVFlags)
        With Zones(zone)
            ' The source is set first, then mute, muted level and volume are loaded from it, so
            ' switching to a source with SrcVolume 25 and SrcMute True leaves the zone muted at
            ' volume 25.
            .Source(ChangedByEnum.Device) = source
            .Mute(ChangedByEnum.Device) = Sources(source).SrcMute.Value
            .MutedVolumeLevel.Value = Sources(source).SrcMuteVolume.Value
            .Volume(ChangedByEnum.Device) = Sources(source).SrcVolume.Value
        End With
    End Sub

    Public Overrides Sub ProcessRxByte(ByVal RxByte As Byte)
    End Sub

    Public Overrides Sub DisplayKeypadMessage(ByVal source As Integer, ByVal Message As String, ByVal DisplayLineNumber As Integer)
    End Sub

    Public Overrides Sub SendKeypadDigit(ByVal zone As Integer, ByVal digit As Integer)
    End Sub

    Public Overrides Sub SendKeypadMessage(ByVal zone As Integer, ByVal key As AVKeypadButtons)
    End Sub

    Public Overrides Sub ProcessRxMessage(ByVal Message As Byte(), ByVal Size As Integer, ByVal ID As Integer)
    End Sub

    Public Overrides Sub RefreshZoneInformation(ByVal zone As Integer)
    End Sub

End Class
End Namespace
