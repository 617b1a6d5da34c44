' Configures a variant as one controller with eight zones and twelve sources, on top of the shared
' base behavior.
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class Russound_ACA_E5
    Inherits Russound_ACA_Base

    Public Sub New(ByVal parent As BaseObject)
        MyBase.New(parent, "ACA-E5 Matrix", "ACAE5")
        ManufacturerModel.Value = MatrixTypes.Russound_ACA_E5
        NumberOfSources.Value = DefaultNumberOfSources
        ZonesPerController = 8
        NumberOfZones.Value = 8
        NumberOfControllers.Value = 1
    End Sub

    Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
        Get
            Return 12
        End Get
    End Property
End Class
End Namespace
