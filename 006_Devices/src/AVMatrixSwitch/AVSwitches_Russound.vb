' Defines three matrix-switch models that reuse one shared base class and differ only in their
' setup values and command handling. Each constructor passes a display name and short name to the
' base, records its model type as a device-side change, and sets source, controller and zone
' counts. The zone total is always controllers multiplied by zones per controller. Two of the
' models override ChangeProperty to handle program-issued commands themselves and pass the rest to
' the base.
Imports Russound
Imports Devices.BaseObjects
Imports System.Net.Sockets
Imports Remote
Imports CommBase

Namespace AVMatrixSwitch
    ''' <summary>
    ''' Model with six controllers of six zones each and six sources; it is the only one here with
    ''' keypad width 12 and keypad type 0.
    ''' </summary>
    Public Class Russound_CAM_6_6
        Inherits Russound_CAV_6_6

        ' Russound 66

        Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
            Get
                Return 6
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfControllers() As Integer
            Get
                Return 6
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
            Get
                Return 6
            End Get
        End Property

        Public Sub New(ByVal parent As BaseObject)
            MyBase.New(parent, "CAM66 Matrix", "CAM66")
            Me.ManufacturerModel(ChangedByEnum.Device) = MatrixTypes.Russound_CAM_6_6

            Me.NumberOfSources(ChangedByEnum.Device) = DefaultNumberOfSources
            Me.ZonesPerController = DefaultNumberOfZonesPerController
            ' Zone total is derived rather than fixed: 6 controllers × 6 zones per controller = 36
            ' zones.
            Me.NumberOfZones(ChangedByEnum.Device) = DefaultNumberOfControllers * DefaultNumberOfZonesPerController
            Me.NumberOfControllers(ChangedByEnum.Device) = DefaultNumberOfControllers

            Me.KeypadWidth.Value = 12
            Me.KeypadType.Value = 0

            ' The flags are combined with Or as a bit set, so this model advertises master mute,
            ' power and volume together.
            Me.Capabilities = MatrixCapabilityFlags.MasterMute Or MatrixCapabilityFlags.Power Or MatrixCapabilityFlags.Volume
        End Sub

    End Class

    ''' <summary>
    ''' Same counts as the six-by-six model, but with keypad width 5 and type 3, and with its own
    ''' handling of program commands.
    ''' </summary>
    Public Class Russound_CAA66
        Inherits Russound_CAV_6_6

        ' Russound 66

        Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
            Get
                Return 6
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfControllers() As Integer
            Get
                Return 6
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
            Get
                Return 6
            End Get
        End Property

        Public Sub New(ByVal parent As BaseObject)
            MyBase.New(parent, "CAA66 Matrix", "CAA66")
            Me.ManufacturerModel(ChangedByEnum.Device) = MatrixTypes.Russound_CAA66

            Me.NumberOfSources(ChangedByEnum.Device) = DefaultNumberOfSources
            Me.ZonesPerController = DefaultNumberOfZonesPerController
            Me.NumberOfZones(ChangedByEnum.Device) = DefaultNumberOfControllers * DefaultNumberOfZonesPerController
            Me.NumberOfControllers(ChangedByEnum.Device) = DefaultNumberOfControllers

            Me.KeypadWidth.Value = 5
            Me.KeypadType.Value = 3

            Me.Capabilities = MatrixCapabilityFlags.MasterMute Or MatrixCapabilityFlags.Power Or MatrixCapabilityFlags.Volume
        End Sub

        ''' <summary>
        ''' Acts only when the device is initialized and the change comes from the program; any
        ''' other call is dropped here and never reaches the base. Party mode, master,
        ''' do-not-disturb and background color are swallowed silently.
        ''' </summary>
        Public Overrides Sub ChangeProperty(ByVal zone As Integer, ByVal Prop As String, ByVal Value As String, ByVal By As ChangedByEnum)
            If Initialized And By = ChangedByEnum.Program Then
                Select Case Prop
                    Case "Enable Party Mode"
                        ' can't control here.  Instead, check to see if it has been turned on and turn on all zone power through normal commands.  
                    Case "Master", "Do Not Disturb", "Background Color"
                        ' no support for master
                    Case "All On"
                        ' "All On" sets each zone's Power one at a time, e.g. indices 0 through 35
                        ' for 36 zones. This relies on Zones holding at least NumberOfZones
                        ' entries.
                        For zoneIndex As Integer = 0 To NumberOfZones.Value - 1
                            Zones(zoneIndex).Power.Value = True
                        Next
                    Case "All Off"
                        ' "All Off" goes through the shared helper rather than the per-zone loop
                        ' used for "All On".
                        Me.SetAllZonesPowerState(False)
                    Case Else
                        ' Every other property goes to the base unchanged, still only under the
                        ' initialized and program-origin condition above.
                        MyBase.ChangeProperty(zone, Prop, Value, By)
                End Select
            End If
        End Sub


    End Class

    ''' <summary>
    ''' Smaller model: two controllers of four zones each and four sources, with the same keypad
    ''' settings as the model above.
    ''' </summary>
    Public Class Russound_CAS44
        Inherits Russound_CAV_6_6

        '' Russound 44

        Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
            Get
                Return 4
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfControllers() As Integer
            Get
                Return 2
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
            Get
                Return 4
            End Get
        End Property

        Public Sub New(ByVal parent As BaseObject)
            MyBase.New(parent, "CAS44 Matrix", "CAS44")
            Me.ManufacturerModel(ChangedByEnum.Device) = MatrixTypes.Russound_CAS44

            Me.NumberOfSources(ChangedByEnum.Device) = DefaultNumberOfSources
            Me.ZonesPerController = DefaultNumberOfZonesPerController
            ' 2 controllers × 4 zones per controller = 8 zones in total.
            Me.NumberOfZones(ChangedByEnum.Device) = DefaultNumberOfControllers * DefaultNumberOfZonesPerController
            Me.NumberOfControllers(ChangedByEnum.Device) = DefaultNumberOfControllers

            Me.KeypadWidth.Value = 5
            Me.KeypadType.Value = 3

            Me.Capabilities = MatrixCapabilityFlags.MasterMute Or MatrixCapabilityFlags.Power Or MatrixCapabilityFlags.Volume
        End Sub


        ''' <summary>
        ''' Same filtering as the other override. Only initialized, program-origin changes are
        ''' handled, unsupported properties are ignored, and the rest fall through to the base.
        ''' </summary>
        Public Overrides Sub ChangeProperty(ByVal zone As Integer, ByVal Prop As String, ByVal Value As String, ByVal By As ChangedByEnum)
            If Initialized And By = ChangedByEnum.Program Then
                Select Case Prop
                    Case "Enable Party Mode"
                        ' can't control here.  Instead, check to see if it has been turned on and turn on all zone power through normal commands.  
                    Case "Master", "Do Not Disturb", "Background Color"
                        ' no support for master
                    Case "All On"
                        ' Powers on zones 0 through 7 for the default 8-zone layout, one property
                        ' set per zone.
                        For zoneIndex As Integer = 0 To NumberOfZones.Value - 1
                            Zones(zoneIndex).Power.Value = True
                        Next
                    Case "All Off"
                        Me.SetAllZonesPowerState(False)
                    Case Else
                        MyBase.ChangeProperty(zone, Prop, Value, By)
                End Select
            End If
        End Sub

    End Class

End Namespace
