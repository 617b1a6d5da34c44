' Configures the inherited Grand Concerto matrix driver for the Essentia E6G: six fixed sources,
' six zones per controller, 57600 baud, one controller by default and up to two allowed.
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
    Public Class NUVO_Essentia_E6G
        Inherits NUVO_Grand_Concerto

        Public Sub New(ByVal Parent As BaseObject)
            MyBase.New(Parent, "NUVO Essentia-E6G Matrix")

            Me.ManufacturerModel(ChangedByEnum.Device) = 15
            ' Called through Me, this binds to this class's Shadows property, so sources start at
            ' 6.
            Me.NumberOfSources(ChangedByEnum.Device) = Me.DefaultNumberOfSources
            Me.ZonesPerController = NUVO_Essentia_E6G.DefaultNumberOfZonesPerController

            ' Zones start at one controller's worth, 6, which matches the single default
            ' controller set next.
            Me.NumberOfZones(ChangedByEnum.Device) = NUVO_Essentia_E6G.DefaultNumberOfZonesPerController

            Me.NumberOfControllers(ChangedByEnum.Device) = 1

            ' The controller count is limited to 1 or 2, the single-or-split case declared in the
            ' capabilities below.
            Me.NumberOfControllers.MaxRange = 2
            Me.NumberOfControllers.MinRange = 1

            Me.BaudRate = 57600
            Me.Capabilities = MatrixCapabilityFlags.IndependentSources Or MatrixCapabilityFlags.IndependentZones Or MatrixCapabilityFlags.FixedNumberOfSources Or MatrixCapabilityFlags.SingleOrSplitController

        End Sub

        Public Shared Shadows ReadOnly Property DefaultNumberOfZonesPerController() As Integer
            Get
                Return 6
            End Get
        End Property
        Public Shared Shadows ReadOnly Property DefaultNumberOfControllers() As Integer
            Get
                Return 2
            End Get
        End Property

        Public Shared Shadows ReadOnly Property DefaultNumberOfSources() As Integer
            Get
                Return 6
            End Get
        End Property
    End Class

End Namespace
