' Turns property changes for a six-zone, seven-source audio/video matrix into binary RNET frames
' and queues them for serial output. ChangeProperty is the entry point: it maps each property name
' to a frame builder (zone parameter, volume, power, keycode or connection) and then raises a
' configuration-change notice. All builders except the broadcast one share a header: start byte,
' controller number, zone within that controller, then ExternalSourceKeypadID as the sender. After
' the payload come a seven-bit checksum from CalcChecksum and the end byte. Command bytes with the
' top bit set travel as RNETESCAPE followed by the inverted byte. CommonNew registers the inbound
' message patterns, and Init sets the volume, EQ and gain ranges.
#Const DEBUGON = True

Imports System.Threading
Imports System.IO.Ports
Imports Remote
Imports Globals

Namespace AVMatrixSwitch

    Partial Public Class Russound_CAV_6_6
        Inherits AVMatrixSwitchBase

        ''' <summary>
        ''' ORed with the source ID into byte 20 of the frame built by SendRNETBroadcastMessage.
        ''' With source 3 that byte becomes &amp;H23. The result must fit in a byte, or CByte
        ''' throws.
        ''' </summary>
        Private Const RNET_MULTI_FIELD_BROADCAST As Integer = &H20

        ''' <summary>
        ''' Used in this file only as the array index 16 (&amp;H10) inside the frame builders, not
        ''' for its bit value. In GetRNETZoneParameter that index holds the checksum, and in
        ''' GetRNETZoneInfo it holds the end byte.
        ''' </summary>
        Private Const RNET_SOURCE_BROADCAST As Integer = &H10

        ''' <summary>
        ''' Two-dimensional byte pattern that CommonNew pairs with a message type and adds to
        ''' RNETMessageList. This field and the other pattern fields are passed there as they stand,
        ''' so whatever they hold when CommonNew runs is what gets registered.
        ''' </summary>
        Private RNET_KEYPAD_MSG(,) As Byte

        Private RNET_KEYPAD_EVENT(,) As Byte

        Private RNET_DEVICE_RESTART_EVENT(,) As Byte

        Private RNET_REMOTECONTROL_MSG(,) As Byte

        Private RNET_ZONEPARAM_MSG(,) As Byte

        Private _RootControllerID As Integer

        Private RNET_PERIPHERAL_EVENT(,) As Byte

        Private RNET_ZONEINFO_MSG(,) As Byte

        Private RNET_ALLONOFF_MSG(,) As Byte

        Private RNET_ZONEONOFF_MSG(,) As Byte

        Private RNET_SPECIALSTATUS_MSG(,) As Byte

        Private RNET_LOCALRENDER_MSG(,) As Byte

        ''' <summary>
        ''' CommonNew registers this pattern and its P12 twin under the same
        ''' MsgType.RNET_TUNER_DIRECT_MSG. The two broadcast tuner pairs below follow the same
        ''' scheme.
        ''' </summary>
        Private RNET_TUNER_DIRECT_MSG(,) As Byte

        Private RNET_TUNER_BROADCAST_MSG(,) As Byte

        Private RNET_TUNER_BROADCAST2_MSG(,) As Byte

        Private RNET_TUNER_DIRECT_MSG_P12(,) As Byte

        Private RNET_TUNER_BROADCAST_MSG_P12(,) As Byte

        Private RNET_TUNER_BROADCAST2_MSG_P12(,) As Byte

        ''' <summary>
        ''' Value 18 (&amp;H12), used by the builders only as the index of byte 18. In
        ''' SendRNETBroadcastMessage that byte holds the payload length plus four.
        ''' </summary>
        Private Const RNET_TUNERCMD_SOURCE2_OFF As Integer = &H12

        ''' <summary>
        ''' Value 14 (&amp;HE), used as the index of byte 14. Every frame here that is long enough
        ''' to have that byte puts 0 there, except DeviceRestart, which puts 3.
        ''' </summary>
        Private Const RNET_TUNERCMD_EVENTID_OFF As Integer = &HE

        ' Frame bytes: start of message, escape (the next byte is inverted) and end of message.
        Private Const RNETSTART As Byte = &HF0
        Private Const RNETESCAPE As Byte = &HF1
        Private Const RNETEND As Byte = &HF7

        ''' <summary>
        ''' Sender ID written into byte 6 of every outgoing frame except the broadcast frame.
        ''' SetAllZonesPowerState also compares it with 113 to decide which byte carries the power
        ''' flag.
        ''' </summary>
        Friend ExternalSourceKeypadID As Byte

        ''' <summary>
        ''' Set through the "keypad Type" property. ChangeProperty derives KeypadWidth from it.
        ''' </summary>
        Public KeypadType As Devices.BaseObjects.PropertyInteger

        ''' <summary>
        ''' Holds the RNETMessage pattern/type pairs that CommonNew appends. CommonNew calls Add on
        ''' it directly, so the list must exist first, or a NullReferenceException results. Each
        ''' call of CommonNew appends the full set of pairs again.
        ''' </summary>
        Private RNETMessageList As System.Collections.ArrayList

        ''' <summary>
        ''' Fixes the model description (model code 2, seven sources, one controller of six zones)
        ''' and the capability flags. It then registers the inbound message patterns in the order
        ''' shown.
        ''' </summary>
        Public Sub CommonNew()
            ManufacturerModel(BaseObjects.ChangedByEnum.Device) = 2
            NumberOfSources(BaseObjects.ChangedByEnum.Device) = 7
            ZonesPerController = 6
            NumberOfZones(BaseObjects.ChangedByEnum.Device) = 6
            NumberOfControllers(BaseObjects.ChangedByEnum.Device) = 1
            Capabilities = MatrixCapabilityFlags.RNET_MATRIX_SWITCH Or MatrixCapabilityFlags.RS_232 Or MatrixCapabilityFlags.PARTYMODE_SUPPORTED Or MatrixCapabilityFlags.KEYPAD_SUPPORT Or MatrixCapabilityFlags.HIGHEND_MODEL

            Dim TempMessage As RNETMessage
            TempMessage = New RNETMessage(RNET_KEYPAD_MSG, MsgType.RNET_KEYPAD_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_ZONEINFO_MSG, MsgType.RNET_ZONEINFO_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_ALLONOFF_MSG, MsgType.RNET_ALLZONESONOFF_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_ZONEONOFF_MSG, MsgType.RNET_ZONEONOFF_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_LOCALRENDER_MSG, MsgType.RNET_LOCALRENDER_MSG)
            RNETMessageList.Add(TempMessage)
            ' The local-render pattern is added a second time under the virtual-keypad type, so
            ' one pattern appears in the list with two message types.
            TempMessage = New RNETMessage(RNET_LOCALRENDER_MSG, MsgType.RNET_PROCESS_VIRTUAL_KEYPAD_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_TUNER_DIRECT_MSG, MsgType.RNET_TUNER_DIRECT_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_TUNER_BROADCAST_MSG, MsgType.RNET_TUNER_BROADCAST_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_TUNER_BROADCAST2_MSG, MsgType.RNET_TUNER_BROADCAST2_MSG)
            RNETMessageList.Add(TempMessage)
            ' P12 variants of the tuner patterns, added under the same three tuner message types
            ' as the standard patterns above.
            TempMessage = New RNETMessage(RNET_TUNER_DIRECT_MSG_P12, MsgType.RNET_TUNER_DIRECT_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_TUNER_BROADCAST_MSG_P12, MsgType.RNET_TUNER_BROADCAST_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_TUNER_BROADCAST2_MSG_P12, MsgType.RNET_TUNER_BROADCAST2_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_SPECIALSTATUS_MSG, MsgType.RNET_SPECIALSTATUS_MSG)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_KEYPAD_EVENT, MsgType.RNET_KEYPAD_EVENT)
            RNETMessageList.Add(TempMessage)
            TempMessage = New RNETMessage(RNET_PERIPHERAL_EVENT, MsgType.RNET_PERIPHERAL_EVENT_MSG)
            RNETMessageList.Add(TempMessage)
        End Sub

        ''' <summary>
        ''' Does nothing when Initialized is already true. MyBase.Init runs before Sources(6) is
        ''' read. The seventh source is renamed only while it still carries the default name
        ''' "Source7", so a name the user changed is kept. Volume runs 0–100 in steps of 2, matching
        ''' the halving in SetZoneVolume. EQ runs −10 to +10, matching the +10 shift in
        ''' ChangeProperty. Gain is pinned to 0.
        ''' </summary>
        Public Overrides Sub Init()
            If Not Initialized Then
                MyBase.Init()
                If ManufacturerModel.Value = MatrixTypes.Russound_CAV_6_6 Then
                    If Sources(6).DisplayName.Value.CompareTo("Source7") = 0 Then
                        Sources(6).DisplayName.Value = "Front A/V In"
                    End If
                End If
                VolumeRangeMin = 0
                VolumeRangeMax = 100
                VolumeRangeStep = 2
                EQRangeMin = -10
                EQRangeMax = 10
                EQRangeStep = 1
                GainRangeMin = 0
                GainRangeMax = 0
                GainRangeStep = 1
            End If
        End Sub

        Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
            Get
                Return 6
            End Get
        End Property

        ''' <summary>
        ''' Reports 6 controllers. CommonNew separately sets NumberOfControllers to 1 on each
        ''' instance; the two values are independent.
        ''' </summary>
        Public Shared ReadOnly Property DefaultNumberOfControllers() As Integer
            Get
                Return 6
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
            Get
                Return 7
            End Get
        End Property

        ''' <summary>
        ''' Only queues the status, parameter and flag requests from GetRNETZoneInfo. Nothing here
        ''' reads a reply.
        ''' </summary>
        Public Overrides Sub RefreshZoneInformation(ByVal zone As Integer)
            GetRNETZoneInfo(zone)
        End Sub

        ''' <summary>
        ''' Only changes made by the program after initialization become frames, so a change
        ''' reported by the device is not sent back to it. Values arrive as strings and are
        ''' converted with CInt, CBool or CDbl, so a value that cannot be converted throws. Every
        ''' case, including an unknown property name, ends with a ControllerSettings configuration
        ''' notice.
        ''' </summary>
        Public Overrides Sub ChangeProperty(ByVal zone As Integer, ByVal Prop As String, ByVal Value As String, ByVal By As Devices.BaseObjects.ChangedByEnum)
            Dim Param As Integer
            If Initialized And By = BaseObjects.ChangedByEnum.Program Then
                Select Case Prop
                    Case "Balance"
                        ' Device parameters are unsigned, so the −10..+10 range is shifted by 10:
                        ' balance −4 becomes 6, and +10 becomes 20. Parameter 3 is balance, 0 is
                        ' bass and 1 is treble.
                        SetZoneParameter(zone, 3, CInt(Value) + 10)
                    Case "Bass"
                        SetZoneParameter(zone, 0, CInt(Value) + 10)
                    Case "keypad Type"
                        ' Only the three listed keypad types change KeypadWidth. Any other value
                        ' is stored but leaves the width unchanged.
                        KeypadType.Value = CInt(Value)
                        Select Case KeypadType.Value
                            Case KeypadTypeEnum.kepTypeKP121
                                KeypadWidth.Value = 5
                            Case KeypadTypeEnum.kepTypeManual
                                KeypadWidth.Value = 12
                            Case KeypadTypeEnum.kepTypeKP123
                                KeypadWidth.Value = 12
                        End Select
                    Case "Toggle Mute"
                        ' Mute is sent as keycode 13 rather than as a parameter, so the device
                        ' toggles it. When this zone is the party master, the party zones are
                        ' refreshed afterwards.
                        SendKeycode(zone, 13)
                        If IsMasterZone(zone) Then RefreshPartyModeZones()
                    Case "Treble"
                        SetZoneParameter(zone, 1, CInt(Value) + 10)
                    Case "Volume"
                        ' SetZoneVolume halves the value before sending.
                        SetZoneVolume(zone, CInt(Value))
                        If IsMasterZone(zone) Then RefreshPartyModeZones()
                    Case "Power"
                        SetZonePowerState(zone, CBool(Value))
                        If IsMasterZone(zone) Then RefreshPartyModeZones()
                    Case "Input Source"
                        ' Two checks gate the change: the source's own lock, then party
                        ' membership. A zone in party mode that is not master is refused silently,
                        ' with no frame and no error. The configuration notice still fires.
                        ' Connect gets the source number from Value and asks for audio and video
                        ' together.
                        Dim SourceObj As AVSource = GetSourceByZoneID(zone)
                        Dim CurrentZone As Russound_CAV_6_6_Zone
                        'If Source is locked for dnd or Party Mode then
                        If Not SourceObj.IsSourceLocked() Then
                            CurrentZone = CType(Zones(zone), Russound_CAV_6_6_Zone)
                            'If Partymode is off, then no problem... if it is on then only the master can change the input source
                            'of all other zones.
                            If Not CurrentZone.PartyMode.Value Or CurrentZone.Master.Value Then
                                Connect(CInt(Value), zone, AVFlags.AudioAndVideo)
                                If IsMasterZone(zone) Then RefreshPartyModeZones()
                            End If
                        End If
                    Case "Loudness"
                        ' Loudness is parameter 2, sent as 1 or 0.
                        If CBool(Value) Then
                            Param = 1
                        Else
                            Param = 0
                        End If
                        SetZoneParameter(zone, 2, Param)
                    Case "Enable Party Mode"
                        'DEVICE IS ALREADY IN PARTY MODE
                        'HOST = Selected FIRST, GUEST = Selected MANUALLY, HOSTLESS = Selected by another GUEST, SELECTED GUEST = SECOND selected GUEST
                        If Not CType(Zones(zone), Russound_CAV_6_6_Zone).Power.Value And CBool(Value) Then
                            ' A zone that is off is powered on first, and the parameter frame is
                            ' queued 300 ms after the power-on frame. Master and DND use the same
                            ' pattern.
                            SetZonePowerState(zone, True)
                            Thread.Sleep(300)
                        End If
                        If CBool(Value) Then
                            Param = 1
                        Else
                            Param = 0
                        End If
                        ' Parameter 7 carries the party state: 0 off, 1 in party, 2 master (see
                        ' the Master case).
                        SetZoneParameter(zone, 7, Param)

                        RefreshPartyModeZones()
                    ' Clearing Master sends 1 while the zone is still in party mode, so the zone
                    ' stays in the party as a guest. Setting Master calls SetupMasterZone before
                    ' the parameter frame is queued.
                    Case "Master"
                        If Not CType(Zones(zone), Russound_CAV_6_6_Zone).Power.Value And CBool(Value) Then
                            SetZonePowerState(zone, True)
                            Thread.Sleep(300)
                        End If
                        If CBool(Value) Then
                            Param = 2
                            SetupMasterZone(zone)
                        ElseIf CType(Zones(zone), Russound_CAV_6_6_Zone).PartyMode.Value Then
                            Param = 1
                        Else
                            Param = 0
                        End If

                        SetZoneParameter(zone, 7, Param)
                        RefreshPartyModeZones()

                    Case "DND" 'Enables or disables local source selection "Do Not Disturb"
                        ' Parameter 6 is sent only when SetSourceDNDLock returns True. If it
                        ' returns False, no frame is sent, but the configuration notice below
                        ' still fires. After sending, the zone is re-read through
                        ' RefreshZoneInformation.
                        If SetSourceDNDLock(zone, CBool(Value)) Then
                            If Not CType(Zones(zone), Russound_CAV_6_6_Zone).Power.Value And CBool(Value) Then
                                SetZonePowerState(zone, True)
                                Thread.Sleep(300)
                            End If
                            If CBool(Value) Then
                                Param = 1
                            Else
                                Param = 0
                            End If
                            SetZoneParameter(zone, 6, Param)

                            RefreshZoneInformation(zone)
                        End If
                    Case "Background Color"
                        ' Parameter 5 takes the colour value unchanged. If the zone is on, it is
                        ' switched off and then on again. The one-second sleep falls between
                        ' queuing the two power frames.
                        SetZoneParameter(zone, 5, CInt(Value))
                        If Zones(zone).Power.Value Then
                            SetZonePowerState(zone, False)
                            Thread.Sleep(1000)
                            SetZonePowerState(zone, True)
                        End If
                    Case "Turn On Volume"
                        ' Parameter 4 is stored at half scale, like the live volume: 40 becomes
                        ' 20. CInt rounds halves to even, so 45 (22.5) becomes 22.
                        SetZoneParameter(zone, 4, CInt(CDbl(Value) / 2))
                    Case "Front AV Enable"
                        If CBool(Value) Then
                            Param = 1
                        Else
                            Param = 0
                        End If
                        ' Front AV enable is parameter 8, sent as 1 or 0.
                        SetZoneParameter(zone, 8, Param)
                    Case "All On"
                        ' After the all-zones frame, the party-mode zones are refreshed and
                        ' auto-pause is given the new state. No single zone is time-stamped here.
                        SetAllZonesPowerState(True)
                        RefreshPartyModeZones()
                        RefreshAutoPauseStatus(True)
                    Case "All Off"
                        SetAllZonesPowerState(False)
                        RefreshPartyModeZones()
                        RefreshAutoPauseStatus(False)
                    Case Else
                        ' Unknown property names are only printed to the debug output. They still
                        ' reach the configuration notice below.
                        Debug.Print(Prop)
                End Select
                Me.NotifyConfigChanged(Remote.ConfigurationChangeEnum.ControllerSettings)
            End If
        End Sub

        Public Function IsMasterZone(ByVal zoneID As Integer) As Boolean
            ' Zones(zoneID) must hold a Russound_CAV_6_6_Zone, or the cast throws
            ' InvalidCastException.
            Return CType(Zones(zoneID), Russound_CAV_6_6_Zone).Master.Value
        End Function

        ''' <summary>
        ''' Builds a 22-byte connect frame from a global zone number. If MatrixInfo reports 6 zones
        ''' per controller, zone 8 goes to controller 8 \ 6 = 1 (bytes 1 and 4) and local zone 8 Mod
        ''' 6 = 2 (byte 5). Command &amp;H3E follows RNETESCAPE, the source goes in byte 17, and the
        ''' checksum covers bytes 0–19. A zone or source whose value does not fit in a byte makes
        ''' CType throw before anything is queued.
        ''' </summary>
        Public Overrides Sub MakeConnection(ByVal source As Integer, ByVal zone As Integer, ByVal flags As AVFlags)
            Dim RNET_CONNECT(22) As Byte

            RNET_CONNECT(0) = RNETSTART
            RNET_CONNECT(1) = CType(zone \ MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_CONNECT(2) = 0
            RNET_CONNECT(3) = &H7F
            RNET_CONNECT(4) = RNET_CONNECT(1)
            RNET_CONNECT(5) = CType(zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_CONNECT(6) = ExternalSourceKeypadID
            RNET_CONNECT(7) = 5
            RNET_CONNECT(8) = 2
            'RNET_EVENT(9) = 0 - No message, 1 - zone power button pressed, 2 - No message, 3 - Size two source field, 5 - Special Status
            RNET_CONNECT(9) = 0
            RNET_CONNECT(10) = 0
            RNET_CONNECT(11) = 0
            RNET_CONNECT(12) = RNETESCAPE
            RNET_CONNECT(13) = &H3E
            RNET_CONNECT(RNET_TUNERCMD_EVENTID_OFF) = 0
            RNET_CONNECT(15) = 0
            RNET_CONNECT(RNET_SOURCE_BROADCAST) = 0
            RNET_CONNECT(17) = CType(source, Byte)
            RNET_CONNECT(RNET_TUNERCMD_SOURCE2_OFF) = 0
            RNET_CONNECT(19) = 1
            RNET_CONNECT(20) = CalcChecksum(RNET_CONNECT, 19)
            RNET_CONNECT(21) = RNETEND
            'TimeStamp Zone Volume
            TimeStampZone(zone)
            ' Length 22 covers index 0 through the end byte at index 21.
            EnqueueMessage(New QueueElement(RNET_CONNECT, 22, True))
        End Sub

        ''' <summary>
        ''' Builds a restart special message addressed to controller 0, zone 0. Unlike the command
        ''' frames, it has no escaped command byte. Its fields fill bytes 9–18, the checksum over
        ''' bytes 0–18 goes in byte 19, and 21 bytes are queued. No zone is time-stamped.
        ''' </summary>
        Public Sub DeviceRestart()
            Dim RNET_DEVICERESTART(21) As Byte

            RNET_DEVICERESTART(0) = RNETSTART
            RNET_DEVICERESTART(1) = 0
            RNET_DEVICERESTART(2) = 0
            RNET_DEVICERESTART(3) = &H7F
            RNET_DEVICERESTART(4) = RNET_DEVICERESTART(1)
            RNET_DEVICERESTART(5) = RNET_DEVICERESTART(1)
            RNET_DEVICERESTART(6) = ExternalSourceKeypadID
            RNET_DEVICERESTART(7) = 5
            RNET_DEVICERESTART(8) = 2
            'RNET_EVENT(9) = Size of parameters to follow
            RNET_DEVICERESTART(9) = 2
            'RNET_EVENT(10) = always 0
            RNET_DEVICERESTART(10) = 0
            'RNET_EVENT(11) = always 0
            RNET_DEVICERESTART(11) = 0
            'RNET_EVENT(12) = Special message type O x 55 = restart
            RNET_DEVICERESTART(12) = &H55
            'RNET_EVENT(13) = All special messages here contain 1 ID which is best referred to their message type (No message type specifies this type apparently)
            RNET_DEVICERESTART(13) = 1
            RNET_DEVICERESTART(RNET_TUNERCMD_EVENTID_OFF) = 3
            RNET_DEVICERESTART(15) = 0
            RNET_DEVICERESTART(RNET_SOURCE_BROADCAST) = &H35
            RNET_DEVICERESTART(17) = 0
            RNET_DEVICERESTART(RNET_TUNERCMD_SOURCE2_OFF) = 1
            RNET_DEVICERESTART(19) = CalcChecksum(RNET_DEVICERESTART, 18)
            RNET_DEVICERESTART(20) = RNETEND

            EnqueueMessage(New QueueElement(RNET_DEVICERESTART, 21, True))
        End Sub

        ''' <summary>
        ''' Writes one zone parameter. Byte 7 is 0 here, where the read request uses 1. Byte 11
        ''' repeats the local zone, byte 13 is the parameter number and byte 21 the value. Both
        ''' numbers go through CByte, so a value outside 0–255, such as an unshifted negative EQ
        ''' level, throws OverflowException before anything is queued. The checksum covers bytes
        ''' 0–21, and 24 bytes are queued.
        ''' </summary>
        Public Sub SetZoneParameter(ByVal Zone As Integer, ByVal Parameter As Integer, ByVal value As Integer)
            Dim RNET_SETZONEPARAM(24) As Byte

            RNET_SETZONEPARAM(0) = RNETSTART
            RNET_SETZONEPARAM(1) = CType(Zone \ MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SETZONEPARAM(2) = 0
            RNET_SETZONEPARAM(3) = &H7F
            RNET_SETZONEPARAM(4) = RNET_SETZONEPARAM(1)
            RNET_SETZONEPARAM(5) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SETZONEPARAM(6) = ExternalSourceKeypadID
            RNET_SETZONEPARAM(7) = 0
            RNET_SETZONEPARAM(8) = 5
            'RNET_EVENT(9) = Node ID
            RNET_SETZONEPARAM(9) = 2 'Hardcoded as noted in DIC
            'RNET_EVENT(10) = controllerID
            RNET_SETZONEPARAM(10) = 0
            RNET_SETZONEPARAM(11) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SETZONEPARAM(12) = 0
            RNET_SETZONEPARAM(13) = CByte(Parameter)
            RNET_SETZONEPARAM(RNET_TUNERCMD_EVENTID_OFF) = 0
            RNET_SETZONEPARAM(15) = 0
            RNET_SETZONEPARAM(RNET_SOURCE_BROADCAST) = 0
            RNET_SETZONEPARAM(17) = 1
            RNET_SETZONEPARAM(RNET_TUNERCMD_SOURCE2_OFF) = 0
            RNET_SETZONEPARAM(19) = 1
            RNET_SETZONEPARAM(20) = 0
            RNET_SETZONEPARAM(21) = CByte(value)
            RNET_SETZONEPARAM(22) = CalcChecksum(RNET_SETZONEPARAM, 21)
            RNET_SETZONEPARAM(23) = RNETEND
            TimeStampZone(Zone)
            EnqueueMessage(New QueueElement(RNET_SETZONEPARAM, 24, True))
        End Sub

        'Needs to update ALL zone's state variables
        Public Sub SetAllZonesPowerState(ByVal Power As Boolean)
            ' Addresses all zones at once with controller byte &H7E and zone 0, with command &H22
            ' after the escape byte. The power flag normally goes in byte 16. When
            ' ExternalSourceKeypadID is 113, it moves to byte 15 and byte 16 stays 0.
            Dim RNET_SETZONEPOWER(22) As Byte

            RNET_SETZONEPOWER(0) = RNETSTART
            RNET_SETZONEPOWER(1) = &H7E
            RNET_SETZONEPOWER(2) = 0
            RNET_SETZONEPOWER(3) = &H7F
            RNET_SETZONEPOWER(4) = 0
            RNET_SETZONEPOWER(5) = RNET_SETZONEPOWER(4)
            RNET_SETZONEPOWER(6) = ExternalSourceKeypadID
            RNET_SETZONEPOWER(7) = 5
            RNET_SETZONEPOWER(8) = 2
            'RNET_EVENT(9) = All Voice assist units

            RNET_SETZONEPOWER(9) = 2
            RNET_SETZONEPOWER(10) = 0
            RNET_SETZONEPOWER(11) = 0
            RNET_SETZONEPOWER(12) = RNETESCAPE
            RNET_SETZONEPOWER(13) = &H22
            RNET_SETZONEPOWER(RNET_TUNERCMD_EVENTID_OFF) = 0
            'RNET 10 via MKV has the alloff codes different for power
            If ExternalSourceKeypadID = 113 Then
                If Power Then
                    RNET_SETZONEPOWER(15) = 1
                Else
                    RNET_SETZONEPOWER(15) = 0
                End If
                RNET_SETZONEPOWER(RNET_SOURCE_BROADCAST) = 0
            Else
                If Power Then
                    RNET_SETZONEPOWER(RNET_SOURCE_BROADCAST) = 1
                Else
                    RNET_SETZONEPOWER(RNET_SOURCE_BROADCAST) = 0
                End If
                RNET_SETZONEPOWER(15) = 0
            End If
            RNET_SETZONEPOWER(17) = 0
            RNET_SETZONEPOWER(RNET_TUNERCMD_SOURCE2_OFF) = 0
            RNET_SETZONEPOWER(19) = 1
            RNET_SETZONEPOWER(20) = CalcChecksum(RNET_SETZONEPOWER, 19)
            RNET_SETZONEPOWER(21) = RNETEND
            EnqueueMessage(New QueueElement(RNET_SETZONEPOWER, 22, True))
        End Sub

        ''' <summary>
        ''' Command &amp;H21 follows the escape byte. Byte 15 carries half the requested level and
        ''' byte 17 the local zone, so 0–100 becomes 0–50. CByte rounds halves to even: 51 gives
        ''' 25.5, sent as 26, and 53 gives 26.5, also sent as 26. Levels of 511 and up, or −2 and
        ''' below, throw OverflowException.
        ''' </summary>
        Public Sub SetZoneVolume(ByVal Zone As Integer, ByVal volume As Integer)
            Dim RNET_SETZONEPOWER(22) As Byte

            RNET_SETZONEPOWER(0) = RNETSTART
            RNET_SETZONEPOWER(1) = CType(Zone \ MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SETZONEPOWER(2) = 0
            RNET_SETZONEPOWER(3) = &H7F
            RNET_SETZONEPOWER(4) = RNET_SETZONEPOWER(1)
            RNET_SETZONEPOWER(5) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SETZONEPOWER(6) = ExternalSourceKeypadID
            RNET_SETZONEPOWER(7) = 5
            RNET_SETZONEPOWER(8) = 2
            'RNET_EVENT(9) = Node ID
            RNET_SETZONEPOWER(9) = 2
            'RNET_EVENT(10) = controllerID
            RNET_SETZONEPOWER(10) = 0
            RNET_SETZONEPOWER(11) = 0
            RNET_SETZONEPOWER(12) = RNETESCAPE
            'bug in the RNET DIC.... volume command is twice the actual value
            RNET_SETZONEPOWER(13) = &H21
            RNET_SETZONEPOWER(RNET_TUNERCMD_EVENTID_OFF) = 0
            RNET_SETZONEPOWER(15) = CByte(volume / 2)
            RNET_SETZONEPOWER(RNET_SOURCE_BROADCAST) = 0
            RNET_SETZONEPOWER(17) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SETZONEPOWER(RNET_TUNERCMD_SOURCE2_OFF) = 0
            RNET_SETZONEPOWER(19) = 1
            RNET_SETZONEPOWER(20) = CalcChecksum(RNET_SETZONEPOWER, 19)
            RNET_SETZONEPOWER(21) = RNETEND
            'TimeStamp Zone Volume
            TimeStampZone(Zone)
            EnqueueMessage(New QueueElement(RNET_SETZONEPOWER, 22, True))
        End Sub

        ''' <summary>
        ''' Command &amp;H23 follows the escape byte, with the on/off flag in byte 15 and the local
        ''' zone in byte 17. This is the only builder here that passes a fourth argument, 200, to
        ''' QueueElement.
        ''' </summary>
        Public Sub SetZonePowerState(ByVal Zone As Integer, ByVal Power As Boolean)
            Dim RNET_SETZONEPOWER(22) As Byte

            RNET_SETZONEPOWER(0) = RNETSTART
            RNET_SETZONEPOWER(1) = CType(Zone \ MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SETZONEPOWER(2) = 0
            RNET_SETZONEPOWER(3) = &H7F
            RNET_SETZONEPOWER(4) = RNET_SETZONEPOWER(1)
            RNET_SETZONEPOWER(5) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SETZONEPOWER(6) = ExternalSourceKeypadID
            RNET_SETZONEPOWER(7) = 5
            RNET_SETZONEPOWER(8) = 2

            RNET_SETZONEPOWER(9) = 2

            RNET_SETZONEPOWER(10) = 0

            RNET_SETZONEPOWER(11) = 0
            RNET_SETZONEPOWER(12) = RNETESCAPE
            RNET_SETZONEPOWER(13) = &H23
            RNET_SETZONEPOWER(RNET_TUNERCMD_EVENTID_OFF) = 0
            If Power Then
                RNET_SETZONEPOWER(15) = 1
            Else
                RNET_SETZONEPOWER(15) = 0
            End If
            RNET_SETZONEPOWER(RNET_SOURCE_BROADCAST) = 0
            RNET_SETZONEPOWER(17) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SETZONEPOWER(RNET_TUNERCMD_SOURCE2_OFF) = 0
            RNET_SETZONEPOWER(19) = 1
            RNET_SETZONEPOWER(20) = CalcChecksum(RNET_SETZONEPOWER, 19)
            RNET_SETZONEPOWER(21) = RNETEND
            'TimeStamp Zone Volume
            TimeStampZone(Zone)
            EnqueueMessage(New QueueElement(RNET_SETZONEPOWER, 22, True, 200))

        End Sub

        ''' <summary>
        ''' Requests one zone parameter; no reply is read here. The frame is 18 bytes: byte 13 names
        ''' the parameter and bytes 14–15 are zero. The checksum over bytes 0–15 sits at index 16,
        ''' written through the RNET_SOURCE_BROADCAST index, and the end byte at 17.
        ''' </summary>
        Public Sub GetRNETZoneParameter(ByVal Zone As Integer, ByVal Parameter As Byte)
            Dim RNET_GETZONEPARAM(18) As Byte

            RNET_GETZONEPARAM(0) = RNETSTART
            RNET_GETZONEPARAM(1) = CType(Zone \ MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_GETZONEPARAM(2) = 0
            RNET_GETZONEPARAM(3) = &H7F
            RNET_GETZONEPARAM(4) = RNET_GETZONEPARAM(1)
            RNET_GETZONEPARAM(5) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_GETZONEPARAM(6) = ExternalSourceKeypadID
            'RNET_EVENT(7) = FUNCTION ID
            RNET_GETZONEPARAM(7) = 1
            RNET_GETZONEPARAM(8) = 5
            'RNET_EVENT(9) = Node ID
            RNET_GETZONEPARAM(9) = 2 'Hardcoded as noted in DIC
            'RNET_EVENT(10) = controllerID
            RNET_GETZONEPARAM(10) = 0
            RNET_GETZONEPARAM(11) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_GETZONEPARAM(12) = 0
            RNET_GETZONEPARAM(13) = Parameter
            RNET_GETZONEPARAM(RNET_TUNERCMD_EVENTID_OFF) = 0
            RNET_GETZONEPARAM(15) = 0
            RNET_GETZONEPARAM(RNET_SOURCE_BROADCAST) = CalcChecksum(RNET_GETZONEPARAM, 15)
            RNET_GETZONEPARAM(17) = RNETEND

            EnqueueMessage(New QueueElement(RNET_GETZONEPARAM, 18, True))
        End Sub

        'SHOULD BE PART "B"
        Public Sub SendKeycode(ByVal Zone As Integer, ByVal Keycode As Byte)
            ' Command &H40 follows the escape byte, with the keycode in byte 17. ChangeProperty
            ' uses it with keycode 13 for mute. The frame uses the same controller and local-zone
            ' addressing as the other zone commands.
            Dim RNET_SENDKEYCODE(22) As Byte

            RNET_SENDKEYCODE(0) = RNETSTART
            RNET_SENDKEYCODE(1) = CType(Zone \ MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SENDKEYCODE(2) = 0
            RNET_SENDKEYCODE(3) = &H7F
            RNET_SENDKEYCODE(4) = RNET_SENDKEYCODE(1)
            RNET_SENDKEYCODE(5) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SENDKEYCODE(6) = ExternalSourceKeypadID
            RNET_SENDKEYCODE(7) = 5
            RNET_SENDKEYCODE(8) = 2
            'RNET_EVENT(9) = Node ID
            'If the matrix is an Outboard matrix ie PAMP, CAVX6V, IBQ6 then only that zone will do the keycode
            'if the matrix is full integration and the zone is commanded from the keypad page then it will redirect
            'to the appropriete zone by the master.
            RNET_SENDKEYCODE(9) = 2
            RNET_SENDKEYCODE(10) = 0
            RNET_SENDKEYCODE(11) = 0
            RNET_SENDKEYCODE(12) = RNETESCAPE
            RNET_SENDKEYCODE(13) = &H40
            RNET_SENDKEYCODE(RNET_TUNERCMD_EVENTID_OFF) = 0
            RNET_SENDKEYCODE(15) = 0
            RNET_SENDKEYCODE(RNET_SOURCE_BROADCAST) = 0
            'Keycode
            RNET_SENDKEYCODE(17) = Keycode
            RNET_SENDKEYCODE(RNET_TUNERCMD_SOURCE2_OFF) = 0
            RNET_SENDKEYCODE(19) = 1
            RNET_SENDKEYCODE(20) = CalcChecksum(RNET_SENDKEYCODE, 19)
            RNET_SENDKEYCODE(21) = RNETEND
            'TimeStamp Zone 
            TimeStampZone(Zone)
            EnqueueMessage(New QueueElement(RNET_SENDKEYCODE, 22, True))
        End Sub

        ''' <summary>
        ''' Builds a variable-length broadcast in a 64-byte buffer. The fixed header runs to byte
        ''' 20, followed by the message type, &amp;H1E, the payload copied unchanged, a 0, the
        ''' checksum and the end byte. For a 10-byte payload with a plain type: type at 21, &amp;H1E
        ''' at 22, payload at 23–32, 0 at 33, checksum over bytes 0–33 at 34, end byte at 35, 36
        ''' bytes queued. Payloads over 38 bytes (37 with an escaped type) do not fit and throw
        ''' before anything is queued.
        ''' </summary>
        Public Sub SendRNETBroadcastMessage(ByVal SourceID As Integer, ByVal BroadcastMessage() As Byte, ByVal BroadcastMessageType As BroadcastMultiFieldEnum)
            Dim RNET_SENDBROADCASTMESSAGE() As Byte
            Dim index As Integer = 0

            ReDim RNET_SENDBROADCASTMESSAGE(63)
            RNET_SENDBROADCASTMESSAGE(0) = RNETSTART
            RNET_SENDBROADCASTMESSAGE(1) = &H7D
            RNET_SENDBROADCASTMESSAGE(2) = 0
            RNET_SENDBROADCASTMESSAGE(3) = &H79
            RNET_SENDBROADCASTMESSAGE(4) = 0
            RNET_SENDBROADCASTMESSAGE(5) = RNET_SENDBROADCASTMESSAGE(1)
            RNET_SENDBROADCASTMESSAGE(6) = CByte(SourceID)
            RNET_SENDBROADCASTMESSAGE(7) = 0
            RNET_SENDBROADCASTMESSAGE(8) = 2
            RNET_SENDBROADCASTMESSAGE(9) = 1
            RNET_SENDBROADCASTMESSAGE(10) = 1
            RNET_SENDBROADCASTMESSAGE(11) = 2
            RNET_SENDBROADCASTMESSAGE(12) = 1
            RNET_SENDBROADCASTMESSAGE(13) = 1
            RNET_SENDBROADCASTMESSAGE(RNET_TUNERCMD_EVENTID_OFF) = 0
            RNET_SENDBROADCASTMESSAGE(15) = 0
            RNET_SENDBROADCASTMESSAGE(RNET_SOURCE_BROADCAST) = 1
            RNET_SENDBROADCASTMESSAGE(17) = 0
            ' Length field is the payload length plus four, for example 14 for a 10-byte payload,
            ' whether or not the type is escaped.
            RNET_SENDBROADCASTMESSAGE(RNET_TUNERCMD_SOURCE2_OFF) = CByte(BroadcastMessage.Length + 4)
            RNET_SENDBROADCASTMESSAGE(19) = 0
            RNET_SENDBROADCASTMESSAGE(20) = CByte(RNET_MULTI_FIELD_BROADCAST Or SourceID)

            ' A type with all MultiFieldMask bits set is sent as RNETESCAPE followed by the
            ' inverted type. That pushes every later byte one place to the right (index = 1).
            If (BroadcastMessageType And BroadcastMultiFieldEnum.MultiFieldMask) = BroadcastMultiFieldEnum.MultiFieldMask Then
                RNET_SENDBROADCASTMESSAGE(21) = RNETESCAPE
                RNET_SENDBROADCASTMESSAGE(22) = CByte(CInt(BroadcastMessageType) Xor &HFF)
                index = 1
            Else
                RNET_SENDBROADCASTMESSAGE(21) = CByte(BroadcastMessageType)
            End If

            RNET_SENDBROADCASTMESSAGE(22 + index) = &H1E
            Array.Copy(BroadcastMessage, 0, RNET_SENDBROADCASTMESSAGE, 23 + index, BroadcastMessage.Length)
            RNET_SENDBROADCASTMESSAGE(23 + BroadcastMessage.Length + index) = 0
            RNET_SENDBROADCASTMESSAGE(24 + BroadcastMessage.Length + index) = CalcChecksum(RNET_SENDBROADCASTMESSAGE, 23 + BroadcastMessage.Length + index)
            RNET_SENDBROADCASTMESSAGE(25 + BroadcastMessage.Length + index) = RNETEND

            EnqueueMessage(New QueueElement(RNET_SENDBROADCASTMESSAGE, (26 + BroadcastMessage.Length + index), True))
        End Sub

        ''' <summary>
        ''' Sends one keypad message byte to a zone. A byte with the top bit set, such as &amp;H85,
        ''' goes out as RNETESCAPE followed by &amp;H85 Xor &amp;HFF = &amp;H7A. The rest of the
        ''' frame shifts one place, making it 22 bytes instead of 21. The checksum covers bytes
        ''' 0–18, or bytes 0–19 when escaped.
        ''' </summary>
        Public Sub SendRNETKeypadMessage(ByVal Zone As Integer, ByVal KeypadMessage As Byte)
            Dim RNET_SENDKEYPADMESSAGE() As Byte
            Dim index As Integer = 0

            ReDim RNET_SENDKEYPADMESSAGE(22)
            RNET_SENDKEYPADMESSAGE(0) = RNETSTART
            RNET_SENDKEYPADMESSAGE(1) = CType(Zone \ MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SENDKEYPADMESSAGE(2) = 0
            RNET_SENDKEYPADMESSAGE(3) = &H7F
            RNET_SENDKEYPADMESSAGE(4) = RNET_SENDKEYPADMESSAGE(1)
            RNET_SENDKEYPADMESSAGE(5) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_SENDKEYPADMESSAGE(6) = ExternalSourceKeypadID
            RNET_SENDKEYPADMESSAGE(7) = 5
            RNET_SENDKEYPADMESSAGE(8) = 2
            'RNET_EVENT(9) = Node ID
            RNET_SENDKEYPADMESSAGE(9) = 2
            'RNET_EVENT(10) = controllerID
            RNET_SENDKEYPADMESSAGE(10) = 0
            RNET_SENDKEYPADMESSAGE(11) = 0

            If (KeypadMessage And &H80) = &H80 Then
                RNET_SENDKEYPADMESSAGE(12) = RNETESCAPE
                RNET_SENDKEYPADMESSAGE(13) = CByte(CInt(KeypadMessage) Xor &HFF)
                index = 1
            Else
                RNET_SENDKEYPADMESSAGE(12) = KeypadMessage
            End If

            RNET_SENDKEYPADMESSAGE(13 + index) = 0
            RNET_SENDKEYPADMESSAGE(RNET_TUNERCMD_EVENTID_OFF + index) = 0
            RNET_SENDKEYPADMESSAGE(15 + index) = 0
            RNET_SENDKEYPADMESSAGE(RNET_SOURCE_BROADCAST + index) = 0
            RNET_SENDKEYPADMESSAGE(17 + index) = 0
            RNET_SENDKEYPADMESSAGE(RNET_TUNERCMD_SOURCE2_OFF + index) = 1
            RNET_SENDKEYPADMESSAGE(19 + index) = CalcChecksum(RNET_SENDKEYPADMESSAGE, RNET_TUNERCMD_SOURCE2_OFF + index)
            RNET_SENDKEYPADMESSAGE(20 + index) = RNETEND
            EnqueueMessage(New QueueElement(RNET_SENDKEYPADMESSAGE, 21 + index, True))
        End Sub

        ''' <summary>
        ''' Queues the zone-info request first, then the parameter reads: 5 and 8 only for the two
        ''' listed models, 4 for every model. Byte 11 is the global zone number for the two
        ''' all-controller revisions and the local number otherwise. The 17-byte frame ends with the
        ''' checksum over bytes 0–14 at 15 and the end byte at 16.
        ''' </summary>
        Public Sub GetRNETZoneInfo(ByVal Zone As Integer)
            Dim RNET_GETZONEINFO(17) As Byte

            RNET_GETZONEINFO(0) = RNETSTART
            RNET_GETZONEINFO(1) = CType(Zone \ MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_GETZONEINFO(2) = 0
            RNET_GETZONEINFO(3) = &H7F
            RNET_GETZONEINFO(4) = RNET_GETZONEINFO(1)
            RNET_GETZONEINFO(5) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            RNET_GETZONEINFO(6) = ExternalSourceKeypadID
            RNET_GETZONEINFO(7) = 1
            RNET_GETZONEINFO(8) = 4
            RNET_GETZONEINFO(9) = 2
            RNET_GETZONEINFO(10) = 0
            'RNET_EVENT(11) = Zone to be read
            If ManufacturerModel.Value = RNetMatrixRev.RucusRNET1 Or ManufacturerModel.Value = RNetMatrixRev.RNETALLCONTROLLERMODE Then
                RNET_GETZONEINFO(11) = CByte(Zone)
            Else
                RNET_GETZONEINFO(11) = CType(Zone Mod MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value), Byte)
            End If
            RNET_GETZONEINFO(12) = 7
            RNET_GETZONEINFO(13) = 0
            RNET_GETZONEINFO(RNET_TUNERCMD_EVENTID_OFF) = 0
            RNET_GETZONEINFO(15) = CalcChecksum(RNET_GETZONEINFO, RNET_TUNERCMD_EVENTID_OFF)
            RNET_GETZONEINFO(RNET_SOURCE_BROADCAST) = RNETEND

            EnqueueMessage(New QueueElement(RNET_GETZONEINFO, 17, True))
            If ManufacturerModel.Value = MatrixTypes.Russound_CAV_6_6 Or ManufacturerModel.Value = RNetMatrixRev.Russound_DSM_AVrnet_6 Then
                'Group Assign
                GetRNETZoneParameter(Zone, 5)
                'Group status
                GetRNETZoneParameter(Zone, 8)
            End If
            'Get Zone Flags
            GetRNETZoneParameter(Zone, 4)
        End Sub

        ''' <summary>
        ''' Goes straight to SerialPortSendCommand instead of the message queue used by the other
        ''' builders. The 11 bytes are: controller ID in byte 1, zone 0, the sender ID, two bytes of
        ''' 2, the checksum over bytes 0–8, and the end byte. A ControllerID that does not fit in a
        ''' byte makes CType throw.
        ''' </summary>
        Public Sub SendRNETHandshakeMessage(ByVal ControllerID As Integer)
            Dim HandshakeMessage(11) As Byte

            HandshakeMessage(0) = RNETSTART
            HandshakeMessage(1) = CType(ControllerID, Byte) 'Std to 6V6
            HandshakeMessage(2) = 0
            HandshakeMessage(3) = &H7F
            HandshakeMessage(4) = 0
            HandshakeMessage(5) = HandshakeMessage(4)
            HandshakeMessage(6) = ExternalSourceKeypadID
            HandshakeMessage(7) = 2
            HandshakeMessage(8) = 2
            HandshakeMessage(9) = CalcChecksum(HandshakeMessage, 8)
            HandshakeMessage(10) = RNETEND
            SerialPortSendCommand(HandshakeMessage, 11)
        End Sub

        ''' <summary>
        ''' Sums bytes 0 through MessageSize, adds the number of bytes summed (MessageSize + 1) and
        ''' keeps the low seven bits, so the result never needs escaping. Example: F0 00 00 7F with
        ''' MessageSize 3 gives 240 + 127 = 367, plus 4 = 371, and 371 And &amp;H7F = &amp;H73.
        ''' Callers pass the index of the last byte before the checksum slot.
        ''' </summary>
        Public Function CalcChecksum(ByRef RNET_EVENT() As Byte, ByVal MessageSize As Integer) As Byte
            Dim i As Integer
            Dim ChkSum As Integer

            For i = 0 To MessageSize
                ChkSum += RNET_EVENT(i)
            Next

            ChkSum += MessageSize + 1

            Return CType((ChkSum And &H7F), Byte)
        End Function

        ''' <summary>
        ''' Size counts the bytes up to and including the checksum, not the end byte. The check sums
        ''' bytes 0 through Size − 2, adds their count (Size − 1), keeps seven bits and compares the
        ''' result with byte Size − 1, matching CalcChecksum(Message, Size − 2). Frames shorter than
        ''' three bytes return False.
        ''' </summary>
        Public Function VerifyCheckSum(ByRef Message() As Byte, ByVal Size As Integer) As Boolean
            Dim i As Integer
            Dim ChkSum As Integer

            If Not Size < 3 Then

                For i = 0 To Size - 2
                    ChkSum += Message(i)
                Next
                ChkSum += Size - 1

                Return (Message(Size - 1) = (ChkSum And &H7F))

            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Copies the master's volume and source into the given zone's model when that zone is in
        ''' party mode and not master. No frame is sent. The first zone found with Master set counts
        ''' as the master; with no master, nothing changes. Every zone scanned must be a
        ''' Russound_CAV_6_6_Zone, or the cast throws.
        ''' </summary>
        Public Sub RefreshPartyModeZone(ByVal zoneID As Integer)
            Dim i As Integer, MasterZone As Russound_CAV_6_6_Zone = Nothing, MyZone As Russound_CAV_6_6_Zone
            For i = 0 To NumberOfZones.Value - 1
                If CType(Zones(i), Russound_CAV_6_6_Zone).Master.Value Then
                    MasterZone = CType(Zones(i), Russound_CAV_6_6_Zone)
                    Exit For
                End If
            Next
            If Not MasterZone Is Nothing Then
                MyZone = CType(Zones(zoneID), Russound_CAV_6_6_Zone)
                If Not (MyZone.Master.Value) And MyZone.PartyMode.Value Then
                    MyZone.Volume.Value = MasterZone.Volume.Value
                    MyZone.Source.Value = MasterZone.Source.Value
                End If
                MyZone = Nothing

            End If
        End Sub

    End Class
End Namespace
