' Single-controller variant of the inherited matrix with four zones and four sources at 9600 baud;
' the controller count is pinned to 1 by equal minimum and maximum ranges.
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class NUVO_Simplese : Inherits NUVO_Essentia
    Private Const MAX_NUVO_CONTROLLERS As Integer = 2
    Private Const MAX_NUVO_ZONES_PER_CONTROLLER As Integer = 4
    Private Const MAX_NUVO_SOURCES As Integer = 4

    Public Sub New(ByVal Parent As Devices.BaseObjects.BaseObject)
        MyBase.New(Parent, "NUVO Simplese Matrix", "NUVO")
        ManufacturerModel(ChangedByEnum.Device) = MatrixTypes.NUVO_Simplese
        NumberOfSources(ChangedByEnum.Device) = MAX_NUVO_SOURCES

        'Set the zones per controller for this device
        ZonesPerController = MAX_NUVO_ZONES_PER_CONTROLLER

        'Set the device number of zones
        NumberOfZones(ChangedByEnum.Device) = MAX_NUVO_ZONES_PER_CONTROLLER

        NumberOfControllers(ChangedByEnum.Device) = 1
        NumberOfControllers.MaxRange = 1
        NumberOfControllers.MinRange = 1

        BaudRate = 9600
        Capabilities = Devices.AVMatrixSwitch.MatrixCapabilityFlags.No_Party_Mode_Settings
    End Sub

    Public Overrides Sub Init()
        If Not Initialized Then
            MyBase.Init()
            ' Runs after MyBase.Init, so these narrower ranges are the ones left in place; the
            ' gain range collapses to 0..0.
            VolumeRangeMin = 0
            VolumeRangeMax = 78
            VolumeRangeStep = 1
            EQRangeMin = -8
            EQRangeMax = 8
            EQRangeStep = 1
            GainRangeMin = 0
            GainRangeMax = 0
            GainRangeStep = 1
        End If
    End Sub

End Class
End Namespace
