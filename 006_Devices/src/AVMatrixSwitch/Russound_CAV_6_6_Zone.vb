' Defines a zone of an AV matrix switch that adds six device-specific properties to the inherited
' AVZone ones. The constructor creates them with their defaults and starts MaxVolume at
' prvMatrix.VolumeRangeMax. Init then clears persistence, builds the background-color combo box
' and hides most of these properties. FrontAVSourceChangedHandler keeps FrontAVEnable in step with
' a source value of 6.
Option Strict On
Option Explicit On
Imports CommBase
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class Russound_CAV_6_6_Zone
    Inherits Devices.AVMatrixSwitch.AVZone


    Public PartyMode As PropertyBoolean
    Public SharedSource As PropertyBoolean
    Public BackgroundColor As PropertyInteger
    Public TurnOnVolume As PropertyInteger
    Public FrontAVEnable As PropertyBoolean
    Public LCDText As PropertyString


    Public Sub New(ByVal Parent As BaseDevice)
        MyBase.New(Parent, "CAV66 Zone")

        Me.PartyMode = New PropertyBoolean(Me, "Enable Party Mode", False, ReadWritePropertyEnum.ReadWriteProperty)
        ' SharedSource is the only property in this class created read-only.
        Me.SharedSource = New PropertyBoolean(Me, "Shared Source", False, ReadWritePropertyEnum.ReadOnlyProperty)
        Me.BackgroundColor = New PropertyInteger(Me, "Background Color", 1, ReadWritePropertyEnum.ReadWriteProperty)
        Me.TurnOnVolume = New PropertyInteger(Me, "Turn On Volume", 40, ReadWritePropertyEnum.ReadWriteProperty)
        Me.FrontAVEnable = New PropertyBoolean(Me, "Front AV Enable", False, ReadWritePropertyEnum.ReadWriteProperty)
        Me.LCDText = New PropertyString(Me, "LCD Text", "", ReadWritePropertyEnum.ReadWriteProperty)

        Me.MaxVolume.Value = prvMatrix.VolumeRangeMax
    End Sub

    Public Overloads Overrides Sub Init()
        MyBase.Init()
        Me.MutedVolumeLevel.Persist = False

        Me.DND.Persist = False
        Me.PartyMode.Persist = False
        Me.Master.Persist = False
        Me.SharedSource.Persist = False
        Me.BackgroundColor.Persist = False
        Me.TurnOnVolume.Persist = False
        Me.FrontAVEnable.Persist = False
        Me.LCDText.Persist = False
        Me.Loudness.Persist = False


        Me.BackgroundColor.UIControlType = ControlTypeEnum.ComboBox
        Dim l As ArrayList
        l = Me.BackgroundColor.CreatePickList()
        l.Add("Off")
        l.Add("Amber")
        l.Add("Green")


        Me.LCDText.Hidden = True
        Me.SharedSource.Hidden = True
        Me.FrontAVEnable.Hidden = True
        Me.DND.Hidden = True
        Me.PartyMode.Hidden = True
        Me.Master.Hidden = True
        Me.BackgroundColor.Hidden = True
        Me.Loudness.Hidden = True

        ' TurnOnVolume is hidden but still bounded by the matrix minimum, maximum and step.
        Me.TurnOnVolume.Hidden = True
        Me.TurnOnVolume.MinRange = prvMatrix.VolumeRangeMin
        Me.TurnOnVolume.MaxRange = prvMatrix.VolumeRangeMax
        Me.TurnOnVolume.Increment = prvMatrix.VolumeRangeStep

    End Sub
    ''' <summary>
    ''' Has the signature of a property-changed handler. Moving away from 6 clears FrontAVEnable,
    ''' and moving to 6 sets it. For an old value of 6 and a new value of 6, both lines run and the
    ''' flag ends True; for 2 to 4, neither runs. CDbl requires both values to convert to a number.
    ''' </summary>
    Public Sub FrontAVSourceChangedHandler(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
        If CDbl(e.OldValue) = 6 Then Me.FrontAVEnable.Value = False
        If CDbl(e.NewValue) = 6 Then Me.FrontAVEnable.Value = True
    End Sub
End Class
End Namespace
