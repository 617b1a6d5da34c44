' Zone type that adds turn-on volume, volume-reset, page volume and page-mute settings, where the
' matrix's ZonePower reads TurnOnVolume and ResetVolumeOnPowerOn.
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class LanraLorXL_Zone : Inherits AVZone

    Public TurnOnVolume As PropertyInteger
    Public ResetVolumeOnPowerOn As PropertyBoolean
    Public PageVolume As PropertyInteger
    Public EnableZonePageMute As PropertyBoolean

    Public Sub New(ByVal parent As BaseDevice)
        MyBase.New(parent, "LanraLorXL Zone")
        TurnOnVolume = New PropertyInteger(Me, "Turn On Volume", 50)
        ResetVolumeOnPowerOn = New PropertyBoolean(Me, "Volume Reset", False)
        PageVolume = New PropertyInteger(Me, "Page Volume", 60)
        EnableZonePageMute = New PropertyBoolean(Me, "PageOrMute Zone Enable", True)

        ' Takes prvMatrix.VolumeRangeMax as it stands at the moment the zone is constructed.
        MaxVolume.Value = prvMatrix.VolumeRangeMax
    End Sub

    Public Overrides Sub Init()
        If Not Initialized Then
            MyBase.Init()
            Power.Persist = True
            Volume.Persist = True
            Source.Persist = True
            Balance.Persist = True
            Bass.Persist = True
            Treble.Persist = True
            ' The turn-on and maximum volume ranges copy the owning matrix's volume range as it
            ' stands when the zone's Init runs.
            TurnOnVolume.MinRange = prvMatrix.VolumeRangeMin
            TurnOnVolume.MaxRange = prvMatrix.VolumeRangeMax
            TurnOnVolume.Increment = prvMatrix.VolumeRangeStep
            MaxVolume.MinRange = prvMatrix.VolumeRangeMin
            MaxVolume.MaxRange = prvMatrix.VolumeRangeMax
            MaxVolume.Increment = prvMatrix.VolumeRangeStep
        End If
    End Sub

End Class
End Namespace
