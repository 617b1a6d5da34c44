' Defines a zone of an AV matrix switch that adds device-specific settings on top of the inherited
' AVZone properties. The constructor creates each extra property with its label and default, and
' starts MaxVolume at prvMatrix.VolumeRangeMax. Init must run afterwards to attach pick lists,
' numeric bounds and persistence flags. The four volume settings here (turn-on, max, page and
' party) all take their minimum, maximum and step from prvMatrix, so they share one range with the
' matrix.
Option Strict On
Option Explicit On
Imports System.Collections

Imports CommBase
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
   Public Class NUVO_Grand_Concerto_Zone
        Inherits Devices.AVMatrixSwitch.AVZone

        Public TurnOnVolume As PropertyInteger
        Public PageVolume As PropertyInteger
        Public PartyVolume As PropertyInteger
        Public VolumeReset As PropertyBoolean
        Public Enabled As PropertyBoolean
        Public SlaveTo As PropertyInteger
        Public Group As PropertyInteger
        Public SourcesAllowed As PropertyInteger
        Public ExclusiveSourceAccess As PropertyBoolean
        Public IR As PropertyInteger
        Public Brightness As PropertyInteger
        Public DimMode As PropertyInteger
        Public AutoDimDelay As PropertyInteger
        Public DisplayTime As PropertyBoolean

        Public Sub New(ByVal Parent As BaseDevice)
            MyBase.New(Parent, "NUVO Grand Zone")

            Me.TurnOnVolume = New PropertyInteger(Me, "Turn On Volume", 40, ReadWritePropertyEnum.ReadWriteProperty)
            Me.PageVolume = New PropertyInteger(Me, "Page Volume", 40, ReadWritePropertyEnum.ReadWriteProperty)
            Me.PartyVolume = New PropertyInteger(Me, "Party Volume", 40, ReadWritePropertyEnum.ReadWriteProperty)
            Me.VolumeReset = New PropertyBoolean(Me, "Volume Reset", False, ReadWritePropertyEnum.ReadWriteProperty)
            Me.Enabled = New PropertyBoolean(Me, "Enable Zone", True, ReadWritePropertyEnum.ReadWriteProperty)
            Me.SlaveTo = New PropertyInteger(Me, "Slave To Zone", 0, ReadWritePropertyEnum.ReadWriteProperty)
            Me.Group = New PropertyInteger(Me, "Group", 0, ReadWritePropertyEnum.ReadWriteProperty)
            Me.SourcesAllowed = New PropertyInteger(Me, "Sources Allowed", 63, ReadWritePropertyEnum.ReadWriteProperty)
            Me.ExclusiveSourceAccess = New PropertyBoolean(Me, "Exclusive Source Access", True, ReadWritePropertyEnum.ReadWriteProperty)
            Me.IR = New PropertyInteger(Me, "IR Mode", 0, ReadWritePropertyEnum.ReadWriteProperty)
            Me.Brightness = New PropertyInteger(Me, "Brightness", 2, ReadWritePropertyEnum.ReadWriteProperty)
            Me.DimMode = New PropertyInteger(Me, "Dim Mode", 2, ReadWritePropertyEnum.ReadWriteProperty)
            Me.AutoDimDelay = New PropertyInteger(Me, "Auto Dim Delay", 0, ReadWritePropertyEnum.ReadWriteProperty)
            Me.DisplayTime = New PropertyBoolean(Me, "Display Time", True, ReadWritePropertyEnum.ReadWriteProperty)

            ' MaxVolume gets its value here, but its MinRange, MaxRange and Increment are only
            ' assigned later in Init.
            Me.MaxVolume.Value = prvMatrix.VolumeRangeMax

        End Sub

        Public Overrides Sub Init()
            ' Once Initialized is true the whole method returns at once, so neither the base Init
            ' nor the pick-list Add calls below run again.
            If Me.Initialized Then Exit Sub

            MyBase.Init()
            Dim l As ArrayList
            ' Each CreatePickList call returns an ArrayList that is filled in place. The labels
            ' are added in order, so a label's position in the list follows the order of these Add
            ' calls.
            l = Me.Group.CreatePickList()
            l.Add("No Group")
            l.Add("Group 1")
            l.Add("Group 2")
            l.Add("Group 3")
            l.Add("Group 4")
            l = Me.IR.CreatePickList()
            l.Add("IR enabled")
            l.Add("IR pass-through disabled")
            l.Add("All IR disabled")

            ' DimMode gets four labels, while Brightness below uses a numeric range instead of a
            ' pick list.
            l = Me.DimMode.CreatePickList()
            l.Add("Turn display off")
            l.Add("Low Brightness")
            l.Add("Medium Brightness")
            l.Add("High Brightness")

            l = Me.AutoDimDelay.CreatePickList()

            l.Add("Do not dim display")
            l.Add("Dim after 15 seconds")
            l.Add("Dim after 30 seconds")
            l.Add("Dim after 1 minute")
            l.Add("Dim after 2 minutes")
            l.Add("Dim after 5 minutes")
            l.Add("Dim after 10 minutes")
            l.Add("Dim after 30 minutes")
            l.Add("Dim after 1 hour")


            ' Brightness is limited to 1 through 7, and the constructor default of 2 falls inside
            ' this range.
            Me.Brightness.MinRange = 1
            Me.Brightness.MaxRange = 7
            ' Persist is cleared on every device-setting property, both those declared here and
            ' inherited ones such as MutedVolumeLevel, MaxVolume, Loudness, DND and Lock.
            Me.MutedVolumeLevel.Persist = False
            Me.TurnOnVolume.Persist = False
            Me.MaxVolume.Persist = False
            Me.PageVolume.Persist = False
            Me.PartyVolume.Persist = False
            Me.Loudness.Persist = False


            Me.VolumeReset.Persist = False
            Me.Enabled.Persist = False
            Me.SlaveTo.Persist = False
            Me.SourcesAllowed.Persist = False
            Me.Group.Persist = False
            Me.ExclusiveSourceAccess.Persist = False
            Me.IR.Persist = False
            Me.DND.Persist = False
            Me.Lock.Persist = False
            Me.Brightness.Persist = False
            Me.DimMode.Persist = False
            Me.AutoDimDelay.Persist = False
            Me.DisplayTime.Persist = False


            ' The bounds come from prvMatrix and are not fixed here. The default of 40 given to
            ' TurnOnVolume, PageVolume and PartyVolume in the constructor is therefore only in
            ' range if the matrix range includes it.
            Me.TurnOnVolume.MinRange = prvMatrix.VolumeRangeMin
            Me.TurnOnVolume.MaxRange = prvMatrix.VolumeRangeMax
            Me.TurnOnVolume.Increment = prvMatrix.VolumeRangeStep
            Me.MaxVolume.MinRange = prvMatrix.VolumeRangeMin
            Me.MaxVolume.MaxRange = prvMatrix.VolumeRangeMax
            Me.MaxVolume.Increment = prvMatrix.VolumeRangeStep
            Me.PageVolume.MinRange = prvMatrix.VolumeRangeMin
            Me.PageVolume.MaxRange = prvMatrix.VolumeRangeMax
            Me.PageVolume.Increment = prvMatrix.VolumeRangeStep
            Me.PartyVolume.MinRange = prvMatrix.VolumeRangeMin
            Me.PartyVolume.MaxRange = prvMatrix.VolumeRangeMax
            Me.PartyVolume.Increment = prvMatrix.VolumeRangeStep

        End Sub
    End Class
End Namespace
