' Models a matrix audio switch whose zones and sources exist only as software objects.
' Program-originated property changes arrive through ChangeProperty, which routes them to the
' ZonePower, ZoneVolume, ZoneMaxVolume and ZoneToggleMute helpers and then raises one
' configuration-changed notification. Zones are created as LanraLorXL_Zone so that ZonePower can
' read their turn-on volume settings, while sources are plain AVSource objects. On first
' initialization, default zone names, four players tied to the first audio device, a fifth player
' and four external sources are filled in. VolumeLeft and VolumeRight turn a volume and a balance
' into per-channel levels through a fixed attenuation table.
Imports Devices.BaseObjects
Imports Remote
Imports ZalteVex

Namespace AVMatrixSwitch
Public MustInherit Class LanraLorDemoBase : Inherits AVMatrixSwitchBase
    Private Const TRIGGER_IN_BIT As Integer = 1
    Private WithEvents CTController As ZalteVex.CController
    Private SystemInfo As ZalteVex.CONTROLLER_CONFIG


    Private NumberLanraLorControllers As Integer = 1
    Public ExtPageMuteEnabled As PropertyInteger
    Public ExtPageMuteTrigger As PropertyInteger
    Public ExtPageSourceID As PropertyInteger
    Public ResetVolumeOnPage As PropertyBoolean
    Public TriggerOutMode1 As PropertyInteger
    Public TriggerOutMode2 As PropertyInteger
    Public TriggerOutMode3 As PropertyInteger
    Public TriggerOutMode4 As PropertyInteger
    Public TriggerOutMode5 As PropertyInteger
    Public TriggerOutValue1 As PropertyInteger
    Public TriggerOutValue2 As PropertyInteger
    Public TriggerOutValue3 As PropertyInteger
    Public TriggerOutValue4 As PropertyInteger
    Public TriggerOutValue5 As PropertyInteger

    ''' <summary>
    ''' Attenuation subtracted from one channel for each balance step, indexed by the balance
    ''' magnitude, so balance must lie in -7..7 or the lookup throws IndexOutOfRangeException.
    ''' </summary>
    Private VolumeBalanceTable() As Integer = New Integer() {0, 2, 5, 10, 20, 30, 50, 80}


    ''' <summary>
    ''' Base class for controlling a LanraLor demo box
    ''' </summary>
    ''' <param name="Parent">Parent object</param>
    Public Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
        MyBase.New(Parent, Type, Name)
        ExtPageMuteEnabled = New PropertyInteger(Me, "PageOrMute Enable", 0)
        ExtPageMuteTrigger = New PropertyInteger(Me, "PageOrMute Trigger Level", 0)
        ExtPageSourceID = New PropertyInteger(Me, "Change Page Source", -1)
        ResetVolumeOnPage = New PropertyBoolean(Me, "Page Volume Reset", True)
        TriggerOutMode1 = New PropertyInteger(Me, "Trigger Out Mode1", 0)
        TriggerOutMode2 = New PropertyInteger(Me, "Trigger Out Mode2", 0)
        TriggerOutMode3 = New PropertyInteger(Me, "Trigger Out Mode3", 0)
        TriggerOutMode4 = New PropertyInteger(Me, "Trigger Out Mode4", 0)
        TriggerOutMode5 = New PropertyInteger(Me, "Trigger Out Mode5", 0)
        TriggerOutValue1 = New PropertyInteger(Me, "Trigger Out Values1", 0)
        TriggerOutValue2 = New PropertyInteger(Me, "Trigger Out Values2", 0)
        TriggerOutValue3 = New PropertyInteger(Me, "Trigger Out Values3", 0)
        TriggerOutValue4 = New PropertyInteger(Me, "Trigger Out Values4", 0)
        TriggerOutValue5 = New PropertyInteger(Me, "Trigger Out Values5", 0)

        Capabilities = CType(7488, MatrixCapabilityFlags)
    End Sub


    Public Overrides Sub Init()
        If Not Initialized Then
            ' Captured before MyBase.Init runs so the decision reflects the state on entry:
            ' SetupZonesAndSources applies its defaults only when SourceContainer was Nothing at
            ' that point, and an already present container keeps its names.
            Dim SrcInitilized As Boolean = False

            If SourceContainer IsNot Nothing Then
                SrcInitilized = True
            End If

            MyBase.Init()

            ' Assigned after MyBase.Init, so these values win over any set inside it; volume runs
            ' 0..80, which matches the largest VolumeBalanceTable entry.
            VolumeRangeMin = 0
            VolumeRangeMax = 80
            VolumeRangeStep = 1
            EQRangeMin = -7
            EQRangeMax = 7
            EQRangeStep = 1
            GainRangeMin = -20
            GainRangeMax = 20
            GainRangeStep = 1

            If Not SrcInitilized Then
                SetupZonesAndSources()

            End If
        End If

    End Sub

    Private Sub SetupZonesAndSources()
        Dim AudioDevices As New Devices.WMPInterface.AudioDevices
        Dim i As Integer

        ' Twelve names for Zones(0) through Zones(11); any exception in this method ends it
        ' silently through the empty Catch, so every default after the failing step keeps its
        ' previous value.
        Dim SpNamesArray() As String = _
             New String() {"Kitchen", "Dining Rm", "Family Rm", "Living Rm", _
                            "Patio Down", "Pool", _
                            "Master", "Guest", "Office", "Studio", "Bedroom 1", "Bedroom 2"}

        Try
            For i = 0 To SpNamesArray.Length - 1
                Zones(i).DisplayName.Value = SpNamesArray(i)
            Next

            'According to product literature, have 4 sources plus 4 'external' players
            For i = 0 To 3
                ' The source type is set before the DirectCast; the cast succeeds only if
                ' Sources(i) is then an AVSource_WMP, otherwise InvalidCastException lands in the
                ' Catch.
                Sources(i).SourceType.Value = SourceTypeDef.WMPDevice
                Dim WMP As AVSource_WMP = DirectCast(Sources(i), AVSource_WMP)
                ' Each player uses the first entry of the audio device list and its own speaker
                ' index i (0..3); display names run from Player 1 to Player 4.
                WMP.AudioDriver.Value = CStr(AudioDevices.GetList(0))
                WMP.AudioSpeakers.Value = i
                WMP.EnableSpeakerSelection.Value = True
                WMP.DisplayName.Value = "Player " & i + 1
                WMP = Nothing
            Next

            'Set Player 5
            Sources(4).SourceType.Value = SourceTypeDef.None
            Sources(4).DisplayName.Value = "Player 5"

            'Set external sources
            For i = 1 To 4
                ' Sources(5) through Sources(8) become Ext Source 1..4 with no source type, so
                ' nine sources are needed in total.
                Sources(i + 4).SourceType.Value = SourceTypeDef.None
                Sources(i + 4).DisplayName.Value = "Ext Source " & i
            Next

        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub Close()
        MyBase.Close()
    End Sub

    Public Overrides Sub ChangeProperty(ByVal ZoneID As Integer, ByVal Prop As String, ByVal Value As String, ByVal By As Devices.BaseObjects.ChangedByEnum)
        Dim ItemUsed As Boolean = True
        ' Only program changes on an initialized device are handled; Value is parsed with CBool or
        ' CInt outside any Try, so an unparsable value propagates to the caller.
        If Initialized And By = ChangedByEnum.Program Then
            Select Case Prop
                Case "All Off"
                    For i As Integer = 0 To NumberOfZones.Value - 1
                        ' All Off skips zones with DND set, whereas All On below powers every zone
                        ' regardless.
                        If Zones(i).DND.Value = False Then ZonePower(i, False)
                    Next
                Case "All On"
                    For i As Integer = 0 To NumberOfZones.Value - 1
                        ZonePower(i, True)
                    Next
                Case "DND"
                    SetSourceDNDLock(ZoneID, CBool(Value))
                Case "Input Source"
                    Connect(CInt(Value), ZoneID, AVFlags.AudioAndVideo)
                Case "Max Volume"
                    ZoneMaxVolume(ZoneID, CInt(Value))
                Case "Power"
                    ZonePower(ZoneID, CBool(Value))
                Case "Toggle Mute"
                    ZoneToggleMute(ZoneID)
                Case "Volume"
                    ZoneVolume(ZoneID, CInt(Value))
                Case Else
                    ItemUsed = False
            End Select
            ' One notification for each recognized property, raised even when a helper's own range
            ' check ignored the zone; unrecognized names leave ItemUsed False and notify nothing.
            If ItemUsed Then NotifyConfigChanged(ConfigurationChangeEnum.ConfigurationSettings)
        End If
    End Sub


    Public Sub ZonePower(ByVal ZoneID As Integer, ByVal PowerOn As Boolean)
        ' The cast relies on CreateZone returning LanraLorXL_Zone. The range check below guards
        ' only the volume reset, not the power change.
        Dim zn As LanraLorXL_Zone = CType(Zones(ZoneID), LanraLorXL_Zone)
        zn.Power(ChangedByEnum.Device) = PowerOn
        If PowerOn Then
            If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
                If zn.ResetVolumeOnPowerOn.Value Then
                    ' TurnOnVolume (default 50) is written straight to Volume, bypassing
                    ' ZoneVolume's MaxVolume clamp.
                    zn.Volume(ChangedByEnum.Device) = zn.TurnOnVolume.Value
                End If
            End If
        Else
            ' Powering off clears DND, so a zone that was skipped by All Off loses that protection
            ' once it is turned off directly.
            zn.DND.Value = False
        End If
    End Sub

    Public Sub ZoneVolume(ByVal ZoneID As Integer, ByVal Volume As Integer)
        Try
            If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
                With Zones(ZoneID)
                    ' The clamp works only at the top: with MaxVolume 60, a request of 75 sets 60.
                    ' Out-of-range zone IDs and any exception are ignored.
                    If Volume > .MaxVolume.Value Then Volume = .MaxVolume.Value
                    .Volume(ChangedByEnum.Device) = Volume
                End With
            End If

        Catch ex As Exception
        End Try
    End Sub

    Public Sub ZoneMaxVolume(ByVal ZoneID As Integer, ByVal MaxVol As Integer)
        Try
            If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
                With Zones(ZoneID)
                    ' MaxVol only pulls the current volume down: volume 70 with MaxVol 50 calls
                    ' ZoneVolume(ZoneID, 50), which clamps again to the zone's own MaxVolume; the
                    ' MaxVolume property itself is not written here.
                    If MaxVol < .Volume.Value Then
                        ZoneVolume(ZoneID, MaxVol)
                    End If
                End With
            End If

        Catch ex As Exception
        End Try
    End Sub

    Public Sub ZoneToggleMute(ByVal ZoneID As Integer)
        Try
            ' There is no zone range check here; an exception from a bad ZoneID is swallowed by
            ' the Catch.
            With Zones(ZoneID)
                .Mute.Value = Not .Mute.Value
            End With
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Default property: a positive balance attenuates the left channel by
    ''' VolumeBalanceTable(Balance), floored at 0. Volume 40 with balance 3 gives 40 - 10 = 30,
    ''' volume 15 with balance 5 gives max(0, -15) = 0, and a balance of zero or below returns
    ''' Volume.
    ''' </summary>
    Default Public ReadOnly Property VolumeLeft(ByVal Volume As Integer, ByVal Balance As Integer) As Integer
        Get
            'Left Side
            If Balance > 0 Then
                Return Math.Max(0, Volume - VolumeBalanceTable(Balance))
            Else
                Return Math.Max(0, Volume)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Mirror of VolumeLeft, where a negative balance attenuates the right channel; for example,
    ''' volume 40 with balance -4 gives 40 - 20 = 20.
    ''' </summary>
    Public ReadOnly Property VolumeRight(ByVal Volume As Integer, ByVal Balance As Integer) As Integer
        Get
            'Right Side
            If Balance < 0 Then
                Return Math.Max(0, Volume - VolumeBalanceTable(-Balance))
            Else
                Return Math.Max(0, Volume)
            End If
        End Get
    End Property


    Public Overrides Function CreateSource(Parent As BaseDevice) As AVSource
        Return New AVSource(Parent)
    End Function

    Public Overrides Function CreateZone(Parent As BaseDevice) As AVZone
        ' ZonePower's CType to LanraLorXL_Zone depends on every zone coming from this factory.
        Return New LanraLorXL_Zone(Parent)
    End Function

    Public Overrides Sub DisplayKeypadMessage(ByVal source As Integer, ByVal Message As String, ByVal DisplayLineNumber As Integer)
    End Sub


    Public Overrides Sub MakeConnection(ByVal SourceID As Integer, ByVal ZoneID As Integer, ByVal flags As AVFlags)
    End Sub


    Public Overrides Sub ProcessRxByte(ByVal RxByte As Byte)
    End Sub


    Public Overrides Sub ProcessRxMessage(ByVal Message As Byte(), ByVal Size As Integer, ByVal ID As Integer)
    End Sub


    Public Overrides Sub RefreshZoneInformation(ByVal zone As Integer)
    End Sub


    Public Overrides Sub SendKeypadDigit(ByVal zone As Integer, ByVal digit As Integer)
    End Sub


    Public Overrides Sub SendKeypadMessage(ByVal zone As Integer, ByVal key As Remote.AVKeypadButtons)
    End Sub

End Class
End Namespace
