' Configures an eight-zone variant as one controller whose source count, zones per controller and
' total zones all come from DefaultNumberOfSources.
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class Russound_ACA_C5
    Inherits Russound_ACA_Base

    Public Sub New(ByVal parent As BaseObject)
        MyBase.New(parent, "ACA-C5 Matrix", "ACAC5")
        ManufacturerModel.Value = MatrixTypes.Russound_MCA_C5
        NumberOfSources.Value = DefaultNumberOfSources
        ' The zone counts reuse the source default, so changing that property also changes both
        ' zone counts.
        ZonesPerController = DefaultNumberOfSources
        NumberOfZones.Value = DefaultNumberOfSources
        NumberOfControllers.Value = 1
    End Sub

    Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
        Get
            Return 8
        End Get
    End Property
End Class
End Namespace
