' Defines three matrix-switch device types and a command holder. Each device constructor first
' calls its base constructor, then sets the model and the source, zone and controller counts
' through properties indexed by ChangedByEnum.Device. Shared Default properties expose each
' class's constants without needing an instance. LanraLorCommand pairs a command value with up to
' four untyped parameters.
#Region "Option Statements"
Option Explicit On
Option Strict On
#End Region

Imports ApplicationGlobals
Imports Devices.BaseObjects

Namespace AVMatrixSwitch

#Region "Subclasses"

    ''' <summary>
    ''' A single controller with six zones and five sources.
    ''' </summary>
    Public Class LanraLorXLi : Inherits LanraLorXLBase

        Private Const MAX_ZONES_PER_CONTROLLER As Integer = 6
        Private Const MAX_CONTROLLERS As Integer = 1
        Private Const MAX_SOURCES As Integer = 5

        Sub New(ByVal Parent As Devices.BaseObjects.BaseObject)
            MyBase.New(Parent, "LanraLorXLi Matrix", "LanraLorXLi")
            ManufacturerModel(ChangedByEnum.Device) = MatrixTypes.LanraLorXLi_Matrix
            NumberOfSources(ChangedByEnum.Device) = DefaultNumberOfSources
            ZonesPerController = DefaultNumberOfZonesPerController
            ' The zone total is zones per controller times controllers, so 6 * 1 gives 6 zones.
            NumberOfZones(ChangedByEnum.Device) = DefaultNumberOfZonesPerController * DefaultNumberOfControllers
            NumberOfControllers(ChangedByEnum.Device) = DefaultNumberOfControllers
        End Sub

        Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
            Get
                Return MAX_ZONES_PER_CONTROLLER
            End Get
        End Property
        Public Shared ReadOnly Property DefaultNumberOfControllers() As Integer
            Get
                Return MAX_CONTROLLERS
            End Get
        End Property
        Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
            Get
                Return MAX_SOURCES
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Up to four controllers of twelve zones each, but a new instance starts with a single
    ''' controller.
    ''' </summary>
    Public Class LanraLorXLe : Inherits LanraLorXLBase

        Private Const MAX_ZONES_PER_CONTROLLER As Integer = 12
        Private Const MAX_CONTROLLERS As Integer = 4
        Private Const MAX_SOURCES As Integer = 9

        Sub New(ByVal Parent As Devices.BaseObjects.BaseObject)
            MyBase.New(Parent, "LanraLorXLe Matrix", "LanraLorXLe")
            ManufacturerModel(ChangedByEnum.Device) = MatrixTypes.LanraLorXLe_Matrix
            ' Globals.IsVista chooses the source count: 9 when true, 8 otherwise.
            ' DefaultNumberOfSources makes the same choice, so the two agree.
            If Globals.IsVista Then
                NumberOfSources(ChangedByEnum.Device) = MAX_SOURCES
            Else
                NumberOfSources(ChangedByEnum.Device) = MAX_SOURCES - 1
            End If
            ZonesPerController = MAX_ZONES_PER_CONTROLLER
            ' The zones cover one controller, so 12 zones. The result does not come from
            ' DefaultNumberOfControllers, which reports the maximum of 4.
            NumberOfZones(ChangedByEnum.Device) = MAX_ZONES_PER_CONTROLLER
            NumberOfControllers(ChangedByEnum.Device) = 1
            ZonesPerController = DefaultNumberOfZonesPerController
        End Sub
        Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
            Get
                Return MAX_ZONES_PER_CONTROLLER
            End Get
        End Property
        Public Shared ReadOnly Property DefaultNumberOfControllers() As Integer
            Get
                Return MAX_CONTROLLERS
            End Get
        End Property
        ''' <summary>
        ''' Reads Globals.IsVista on every call, so the value follows the flag at the moment of the
        ''' call.
        ''' </summary>
        Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
            Get
                If Globals.IsVista Then
                    Return MAX_SOURCES
                Else
                    Return MAX_SOURCES - 1
                End If
            End Get
        End Property


    End Class
    ''' <summary>
    ''' A demo matrix with the same limits as LanraLorXLe. It starts with one controller of 12
    ''' zones.
    ''' </summary>
    Public Class LanraLorDemo : Inherits LanraLorDemoBase
        Private Const MAX_ZONES_PER_CONTROLLER As Integer = 12
        Private Const MAX_CONTROLLERS As Integer = 4
        Private Const MAX_SOURCES As Integer = 9

        Sub New(ByVal Parent As Devices.BaseObjects.BaseObject)
            MyBase.New(Parent, "LanraLorDemo", "LanraLorDemo")
            ManufacturerModel(ChangedByEnum.Device) = MatrixTypes.LanraLorDemo_Matrix
            ZonesPerController = MAX_ZONES_PER_CONTROLLER
            NumberOfZones(ChangedByEnum.Device) = MAX_ZONES_PER_CONTROLLER
            NumberOfControllers(ChangedByEnum.Device) = 1
            ' Always 9 sources, whatever the operating system, unlike LanraLorXLe.
            NumberOfSources(ChangedByEnum.Device) = 9
        End Sub
        Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
            Get
                Return MAX_ZONES_PER_CONTROLLER
            End Get
        End Property
        Public Shared ReadOnly Property DefaultNumberOfControllers() As Integer
            Get
                Return MAX_CONTROLLERS
            End Get
        End Property
        ''' <summary>
        ''' Returns 9, which matches the constructor's fixed source count.
        ''' </summary>
        Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
            Get
                Return MAX_SOURCES
            End Get
        End Property
    End Class

#End Region

    ''' <summary>
    ''' Holds one command with up to four parameters. The meaning of each parameter depends on
    ''' Command.
    ''' </summary>
    Public Class LanraLorCommand
        Public Command As LanraLorCommandsEnum
        ''' <summary>
        ''' The parameters are typed Object. Under Option Strict, readers must convert them
        ''' explicitly to the type the command expects.
        ''' </summary>
        Public p1 As Object
        Public p2 As Object
        Public p3 As Object
        Public p4 As Object

        Sub New(ByVal Cmd As LanraLorCommandsEnum, ByVal parm1 As Object, ByVal parm2 As Object, ByVal parm3 As Object, ByVal parm4 As Object)
            Command = Cmd
            p1 = parm1
            p2 = parm2
            p3 = parm3
            p4 = parm4
        End Sub

    End Class

End Namespace
