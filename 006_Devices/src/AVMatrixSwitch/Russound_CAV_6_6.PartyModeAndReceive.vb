' Receives RNET frames from the serial link of a six-zone matrix switch and applies them to zone
' state, including the party-mode links between zones. ProcessRxByte builds frames byte by byte
' between &HF0 and &HF7, checks the checksum and queues good frames. ProcessRxMessage later takes
' a queued frame, matches it against the masked patterns in RNETMessageList and passes it to the
' handler for that message type. Most handlers work out a zone index from controller and zone
' bytes, drop indexes out of range, and write zone properties with ChangedByEnum.Device. The
' party-mode helpers copy a master zone's source and volume to the other zones in party mode.
Imports ApplicationGlobals
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Partial Public Class Russound_CAV_6_6
    Inherits AVMatrixSwitchBase

#Region " Private Declarations "

    ''' <summary>
    ''' Marks where an overlong receive frame is dropped, and is the multiplier for the high byte of
    ''' a two-byte preset number in ProcessLocallyRenderedMsg.
    ''' </summary>
    Private Const RNET_MAX_MESSAGE_SIZE As Integer = 256

    ''' <summary>
    ''' Indexed by Message(8) in ProcessLocallyRenderedMsg render types 5 and 24, which check the
    ''' index against GetUpperBound(0) before reading.
    ''' </summary>
    Private SourceNamesTable() As String
    Private MasterStringTable() As String

    'Process the entire zone as a group so all zones know the party mode has changed
    Public Sub RefreshPartyModeZones()

        'Find the party mode master zone
        Dim partyModeMasterZone As Russound_CAV_6_6_Zone = Nothing

        ' The first zone with Master set is used, and later zones that also claim Master are
        ' ignored.
        For i As Integer = 0 To NumberOfZones.Value - 1
            If CType(Zones(i), Russound_CAV_6_6_Zone).Master.Value = True Then
                partyModeMasterZone = CType(Zones(i), Russound_CAV_6_6_Zone)
                Exit For
            End If
        Next

        ' If no zone is master, no zone is changed.
        If Not partyModeMasterZone Is Nothing Then
            For i As Integer = 0 To NumberOfZones.Value - 1
                With CType(Zones(i), Russound_CAV_6_6_Zone)
                    ' The master itself is skipped, and only party-mode zones follow it. For
                    ' example, if master zone 2 is at volume 40 on source 3, a party-mode zone 4
                    ' is set to 40 and 3, and a zone 5 outside party mode keeps its settings.
                    If Not .Master.Value And .PartyMode.Value Then
                        .Volume(ChangedByEnum.Device) = partyModeMasterZone.Volume.Value
                        .Source(ChangedByEnum.Device) = partyModeMasterZone.Source.Value
                    End If
                End With
            Next
        End If
    End Sub

#End Region

#Region " Support Routines "

    ''' <summary>
    ''' Only sources flagged IsMediaPlayerDevice are touched. The cast throws InvalidCastException
    ''' if such a source is not an AVSource_AudioPlayer.
    ''' </summary>
    Public Sub RefreshAutoPauseStatus(ByVal power As Boolean)

        For i As Integer = 0 To NumberOfSources.Value - 1
            If Sources(i).IsMediaPlayerDevice Then
                If power Then
                    CType(Sources(i), AVSource_AudioPlayer).PowerUp()
                Else
                    CType(Sources(i), AVSource_AudioPlayer).PowerDown()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every zone except zoneID loses its Master flag, whether or not it is in party mode, so
    ''' zoneID stays the only master. Only zones in party mode take the new source.
    ''' </summary>
    Public Sub UpdatePartyModeSources(ByVal zoneID As Integer, ByVal sourceID As Integer)
        For i As Integer = 0 To NumberOfZones.Value - 1
            If i <> zoneID Then
                With CType(Zones(i), Russound_CAV_6_6_Zone)
                    .Master(ChangedByEnum.Device) = False
                    If .PartyMode.Value Then
                        .Source(ChangedByEnum.Device) = sourceID
                    End If
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the volume to every other zone in party mode and leaves Master flags alone.
    ''' </summary>
    Public Sub UpdatePartyModeVolume(ByVal zoneID As Integer, ByVal volume As Integer)
        For i As Integer = 0 To NumberOfZones.Value - 1
            If i <> zoneID Then
                If CType(Zones(i), Russound_CAV_6_6_Zone).PartyMode.Value Then
                    CType(Zones(i), Russound_CAV_6_6_Zone).Volume(ChangedByEnum.Device) = volume
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handlers call this before indexing Zones, because their zone indexes are computed from raw
    ''' message bytes.
    ''' </summary>
    Private Function IsValidZoneID(ByVal zoneID As Integer) As Boolean
        Return zoneID >= 0 AndAlso zoneID < NumberOfZones.Value
    End Function

    ''' <summary>
    ''' Protects the Sources lookup in the keypad handlers against a zone whose source value is out
    ''' of range.
    ''' </summary>
    Private Function IsValidSourceID(ByVal sourceID As Integer) As Boolean
        Return sourceID >= 0 AndAlso sourceID < NumberOfSources.Value
    End Function

    ''' <summary>
    ''' Does not check zoneID. ProcessSpecialStatusMsg validates it before calling. The zone is
    ''' flagged first, and then the others are updated, so with source 2 and volume 30 every other
    ''' zone loses Master and each party-mode zone gets source 2 and volume 30.
    ''' </summary>
    Public Sub SetupMasterZone(ByVal zoneID As Integer)
        With CType(Zones(zoneID), Russound_CAV_6_6_Zone)
            .PartyMode(ChangedByEnum.Device) = True
            .Master(ChangedByEnum.Device) = True
            UpdatePartyModeSources(zoneID, .Source.Value)
            UpdatePartyModeVolume(zoneID, .Volume.Value)
        End With
    End Sub
#End Region

#Region " Universal RS-232 message processing "
    ''' <summary>
    ''' Because the event is Shared, one subscription receives events from every instance, and the
    ''' sender argument tells the instances apart.
    ''' </summary>
    Public Shared Event PeripheralEvent As PeripheralEventEventHandler

    ''' <summary>
    ''' The Static buffer and count keep their values between calls, one set for each instance, so a
    ''' frame can arrive split across any number of calls.
    ''' </summary>
    Public Overrides Sub ProcessRxByte(ByVal RxByte As Byte)
        Static RxBuffer(RNET_MAX_MESSAGE_SIZE) As Byte
        Static RxCount As Integer = 0

        Select Case RxByte
            ' A start byte always restarts the frame, so any partial frame still in progress is
            ' thrown away.
            Case &HF0
                RxCount = 0
                RxBuffer(RxCount) = RxByte
                RxCount += 1
                Exit Select

            ' The end byte is stored at RxCount, so the frame length is RxCount + 1. For F0, three
            ' data bytes and F7, RxCount is 4, F7 goes to index 4 and 5 bytes are queued. A frame
            ' that fails the checksum is dropped without logging.
            Case &HF7
                RxBuffer(RxCount) = RxByte
                If VerifyCheckSum(RxBuffer, RxCount) Then
                    ' The queue is locked because the code that takes frames off it runs
                    ' separately from this byte handler.
                    SyncLock ReceiveMessageQueue.SyncRoot
                        ReceiveMessageQueue.Enqueue(New QueueElement(RxBuffer, RxCount + 1, False))
                    End SyncLock
                End If

            Case Else
                ' While RxCount is 0, bytes are ignored, so noise before the first start byte
                ' never enters the buffer.
                If RxCount <> 0 Then
                    RxBuffer(RxCount) = RxByte
                    RxCount += 1
                    ' A frame that reaches the limit without an end byte is abandoned. Setting the
                    ' count to 0 makes every later byte be ignored until the next &HF0.
                    If RxCount >= RNET_MAX_MESSAGE_SIZE Then
                        RxCount = 0
                    End If
                End If
        End Select

    End Sub

    Public Overrides Sub ProcessRxMessage(ByVal Message() As Byte, ByVal Size As Integer, ByVal ID As Integer)
        Dim i As Integer
        Dim MessageArray As RNETMessage
        Dim MessageMatch As Boolean

        ' Matching below uses Message and Size as they stand after this call.
        RemoveInvertBitsAndGetSize(Message, Size)

        'Find the RNETMessage object that matches the message received
        For Each MessageArray In RNETMessageList
            ' A pattern is tried only if it is at least as long as the received frame. Each byte
            ' is ANDed with the mask in column 1 and compared with column 0, so a mask of 0 with a
            ' value of 0 accepts any byte.
            If MessageArray.Size >= Size Then
                MessageMatch = True
                For i = 0 To Size - 1
                    If MessageArray.MessageArray(i, 0) <> (Message(i) And MessageArray.MessageArray(i, 1)) Then
                        MessageMatch = False
                        Exit For
                    End If
                Next

                If MessageMatch Then

                    ' Acknowledgement handling applies only to these ManufacturerModel values, and
                    ' it runs before the message is dispatched.
                    If (ManufacturerModel.Value = RNET_SOURCE_BROADCAST) Or (ManufacturerModel.Value = &H11I) Then
                        CheckForMessageAck(Message, Size)
                    End If

                    Select Case MessageArray.MessageType
                        Case MsgType.RNET_KEYPAD_MSG
                            ProcessKeyPadMsg(Message)
                        Case MsgType.RNET_ZONEINFO_MSG
                            ProcessZoneInfoMsg(Message)
                        Case MsgType.RNET_ZONEONOFF_MSG
                            ProcessZoneOnOffMsg(Message)
                        Case MsgType.RNET_ALLZONESONOFF_MSG
                            ProcessAllZonesOnOffMsg(Message)
                        Case MsgType.RNET_ZONEPARAM_MSG
                            ProcessZoneParamMsg(Message)
                        ' Both of these message types go through the display handler and then the
                        ' track-control handler.
                        Case MsgType.RNET_LOCALRENDER_MSG, MsgType.RNET_PROCESS_VIRTUAL_KEYPAD_MSG
                            ProcessLocallyRenderedMsg(Message)
                            ProcessVirtualKeypadEvent(Message)
                        Case MsgType.RNET_TUNER_DIRECT_MSG
                            ProcessTunerDirectMsg(Message)
                        Case MsgType.RNET_TUNER_BROADCAST_MSG, MsgType.RNET_TUNER_BROADCAST2_MSG
                            ProcessTunerBroadcastMsg(Message)
                        Case MsgType.RNET_SPECIALSTATUS_MSG
                            ProcessSpecialStatusMsg(Message)
                        Case MsgType.RNET_KEYPAD_EVENT
                            ProcessKeypadEventMsg(Message)
                        Case MsgType.RNET_PERIPHERAL_EVENT_MSG
                            ProcessPeripheralEventMsg(Message)
                        ' A pattern that matches but has a type not listed here throws, and the
                        ' exception reaches the caller of ProcessRxMessage.
                        Case Else
                            Throw New Exception("Error in ProcessRNETMessage")
                    End Select
                    ' The first match wins, so the order of RNETMessageList decides which handler
                    ' gets a frame that several patterns would fit.
                    Exit For
                End If
            End If
        Next

        ' Display unmatched message
        If MessageMatch = False Then
            ' MessageMatch is still False if the list is empty, if every pattern is shorter than
            ' the frame, or if the last pattern tried failed. The whole frame is then logged in
            ' hex.
            Globals.Log("Unmatched Russound CAV 6.6 Message (ID " & ID & "): ")
            For i = 0 To Size - 1
                Globals.Log(Message(i).ToString("X2") + " ")
            Next
            Globals.Log(ControlChars.NewLine)
        End If
    End Sub

    ''' <summary>
    ''' Only the head of the send queue is looked at, and it is removed only if it is marked
    ''' InProcess and byte 3 of the reply equals ExternalSourceKeypadID. Any other reply leaves the
    ''' queue unchanged.
    ''' </summary>
    Private Sub CheckForMessageAck(ByVal message() As Byte, ByVal Size As Integer)
        Dim pendingElement As QueueElement
        If SendMessageQueue.Count > 0 Then
            SyncLock SendMessageQueue.SyncRoot
                pendingElement = CType(SendMessageQueue.Peek, QueueElement)
                If pendingElement.InProcess = True Then
                    If message(3) = ExternalSourceKeypadID Then
                        SendMessageQueue.Dequeue()
                    End If
                End If
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Zone index = controller byte times zones per controller plus zone byte. If
    ''' NumberOfZonesPerController returns 6, controller 1 zone 2 gives index 8.
    ''' </summary>
    Public Sub ProcessSpecialStatusMsg(ByVal Message() As Byte)
        Dim zoneID As Integer
        Dim zone As Russound_CAV_6_6_Zone

        zoneID = (Message(1) * MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value) + Message(2))
        If Not IsValidZoneID(zoneID) Then
            Exit Sub
        End If
        zone = CType(Zones(zoneID), Russound_CAV_6_6_Zone)
        If Not zone Is Nothing Then
            ' Byte 11 selects the setting and byte 21 holds its value, where 0 means off and any
            ' other value means on.
            Select Case Message(11)
                Case 1 'Do Not Disturb
                    If Message(21) = 0 Then
                        zone.DND(ChangedByEnum.Device) = False
                    Else
                        zone.DND(ChangedByEnum.Device) = True
                    End If
                    Globals.Log("Russound Message: Set Do Not Disturb in Zone" & zone.ZoneID.Value & " to " & zone.DND.Value)
                Case 2 'Shared Source Enable
                    If Message(21) = 0 Then
                        zone.SharedSource(ChangedByEnum.Device) = False
                    Else
                        zone.SharedSource(ChangedByEnum.Device) = True
                    End If
                    Globals.Log("Russound Message: Set Shared Source in Zone" & zone.ZoneID.Value & " to " & zone.SharedSource.Value)
                ' Mute is recognised but changes nothing.
                Case 3 'Mute
                Case 4 'Set Party Mode
                    If Message(21) = 0 Then
                        zone.PartyMode(ChangedByEnum.Device) = False
                    Else
                        zone.PartyMode(ChangedByEnum.Device) = True
                        ' Only turning party mode on calls RefreshPartyModeZone for this zone.
                        ' Turning it off only clears the flag.
                        RefreshPartyModeZone(zoneID)
                    End If
                    Globals.Log("Russound Message: Set Party Mode in Zone" & zone.ZoneID.Value & " to " & zone.PartyMode.Value)
                Case 5 'Set Master
                    If Message(21) = 0 Then
                        zone.Master(ChangedByEnum.Device) = False
                    Else
                        ' Setting master goes through SetupMasterZone, which also turns on party
                        ' mode and pushes this zone's source and volume to the others. Clearing
                        ' master only clears the flag.
                        SetupMasterZone(zoneID)
                    End If
                    Globals.Log("Russound Message: Set Party Mode in Zone" & zone.ZoneID.Value & " to " & zone.PartyMode.Value)
            End Select
        End If
    End Sub

    Public Sub ProcessPeripheralEventMsg(ByVal [message]() As Byte)
        Dim peripheralID As Integer
        Dim eventID As Integer

        'Get the Peripheral ID
        peripheralID = message(3)
        ' The peripheral ID is read from byte 3 and the event ID from the fixed offset
        ' RNET_TUNERCMD_EVENTID_OFF, and both go to every subscriber of the shared event.
        eventID = message(RNET_TUNERCMD_EVENTID_OFF)

        RaiseEvent PeripheralEvent(Me, peripheralID, eventID)
    End Sub

    Public Sub ProcessKeypadEventMsg(ByVal message() As Byte)
        Dim zoneID As Integer
        Dim zone As Russound_CAV_6_6_Zone

        ' This message carries controller and zone in bytes 4 and 5, not in bytes 1 and 2 as in
        ' the status messages.
        zoneID = (message(4) * MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value) + message(5))
        If Not IsValidZoneID(zoneID) Then
            Exit Sub
        End If
        zone = CType(Zones(zoneID), Russound_CAV_6_6_Zone)
        If Not zone Is Nothing Then
            ' The key is forwarded only when the zone's current source is a valid index and a
            ' media player. The key code in byte 12 is cast to Russound_UNO_S2_Keys.
            If IsValidSourceID(zone.Source.Value) AndAlso Sources(zone.Source.Value).IsMediaPlayerDevice Then
                ProcessRNETKeypadEvent(zoneID, zone.Source.GetValue, CType(message(12), Russound_UNO_S2_Keys))
            End If
        End If
    End Sub

    Public Sub ProcessKeyPadMsg(ByVal Message() As Byte)
        Dim refreshZoneInfo As Boolean = False
        Dim zoneID As Integer
        Dim tempZone As Russound_CAV_6_6_Zone

        ' Controller and zone are in bytes 4 and 5, and the key code is in byte 15.
        zoneID = (Message(4) * MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value) + Message(5))
        If Not IsValidZoneID(zoneID) Then
            Exit Sub
        End If

        ' Keys that can change zone state (source, power, favourites, volume) set refreshZoneInfo.
        ' The other keys are only logged.
        Select Case Message(15)
            Case 100
                Globals.Log("Russound Message: Setup Button Pressed in zone: " & zoneID)
            Case 103 'Prev
                Globals.Log("Russound Message: Previous Button Pressed in zone: " & zoneID)
            Case 104 'Next
                Globals.Log("Russound Message: Next Button Pressed in zone: " & zoneID)
            Case 105 'Plus
                Globals.Log("Russound Message: Plus Button Pressed in zone: " & zoneID)
            Case 106 'Minus
                Globals.Log("Russound Message: Minus Button Pressed in zone: " & zoneID)
            Case 107 'Source
                refreshZoneInfo = True
                Globals.Log("Russound Message: Source Step Pressed in zone")
            Case 16 'Power
                Globals.Log("Russound Message: Power Button Pressed in zone: " & zoneID)
                refreshZoneInfo = True
            Case 109 'Stop
                Globals.Log("Russound Message: Stop Button Pressed in zone: " & zoneID)
            Case 110 'Pause
                Globals.Log("Russound Message: Pause Button Pressed in zone: " & zoneID)
            Case 111 'Fav1
                refreshZoneInfo = True
                Globals.Log("Russound Message: Fav1 Button Pressed in zone: " & zoneID)
            Case 112 'Fav2
                refreshZoneInfo = True
                Globals.Log("Russound Message: Fav2 Button Pressed in zone: " & zoneID)
            Case 115 'Play
                Globals.Log("Russound Message: Play Button Pressed in zone: " & zoneID)
            Case 11, 127 'Volume Up
                refreshZoneInfo = True
                Globals.Log("Russound Message: Volume Up Button Pressed in zone: " & zoneID)
            Case 12, 128 'Volume Down
                refreshZoneInfo = True
                Globals.Log("Russound Message: Volume Down Button Pressed in zone: " & zoneID)
        End Select

        If refreshZoneInfo Then
            ' Re-reads the zone from the device rather than working out the new state from the key
            ' press.
            Me.GetRNETZoneInfo(zoneID)
        End If


        'Party Mode
        'PartyMode = false or 
        'PartyMode = true and DND = false
        tempZone = CType(Zones(zoneID), Russound_CAV_6_6_Zone)
        If Not tempZone Is Nothing Then
            ' Every key, including codes not listed above, is forwarded unless the zone is in
            ' party mode with DND on. Party off forwards the key, and party on with DND off
            ' forwards it too.
            If tempZone.PartyMode.Value = False Or (tempZone.PartyMode.Value = True And tempZone.DND.Value = False) Then
                ProcessRNETKeypadEvent(zoneID, tempZone.Source.GetValue, CType(Message(15), Russound_UNO_S2_Keys))
            End If
        End If
    End Sub

    Public Sub ProcessLocallyRenderedMsg(ByVal Message() As Byte)
        Dim text As String = ""
        Dim tempZone As Russound_CAV_6_6_Zone
        Dim zoneID As Integer

        ' Any exception, such as an index outside the Message array, is logged as a warning and
        ' not passed on, so one bad frame does not stop processing.
        Try
            'Process specified messages
            If ((Message(1) * MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value)) + Message(2)) < NumberOfZones.Value Then
                tempZone = CType(Zones((Message(1) * MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value)) + Message(2)), Russound_CAV_6_6_Zone)

                Select Case Message(12)
                    Case 1, 2, 14, 23
                        'LCDText
                        'Tuner 1  : Preset : #
                        'Tuner 2  : Preset : #
                        'Tuner 14 : Preset : #
                        'Tuner 23 : Preset : #
                        text = CStr(Message(8) + (Message(9) * RNET_MAX_MESSAGE_SIZE))
                    ' The preset number is byte 8 plus byte 9 times 256, so bytes 5 and 1 give
                    ' 261.
                    Case 4, 31
                        'LCDText
                        'Tuner 4 : Source #
                        'Tuner 31: Source #
                        text = "Source" + CStr(Message(8) + 1)
                    ' Shown one-based, so byte 0 gives "Source1".
                    Case 5
                        'LCDText
                        'Tuner 5 : MasterString Table : ### - ###
                        tempZone.Source(ChangedByEnum.Device) = Message(9)
                        If Message(8) <= SourceNamesTable.GetUpperBound(0) Then
                            text = SourceNamesTable(Message(8))
                        Else
                            text = "???"
                        End If
                    Case 16
                        'LCDText
                        'Tuner 16 : Volume : ##
                        text = "Volume: " & Message(8) * 2
                        ' The byte is doubled, so 20 gives volume 40.
                        tempZone.Volume(ChangedByEnum.Device) = Message(8) * 2
                        Globals.Log("Russound Message: Set volume in zone" & tempZone.ZoneID.Value & " to " & Message(8) * 2)
                    Case 17
                        'LCDText
                        'Tuner 17 : Bass : ##
                        text = "Bass: " & Message(8) - 10
                        ' Bass, treble and balance are stored with an offset of 10, so byte 0
                        ' gives -10, byte 10 gives 0 and byte 20 gives +10.
                        tempZone.Bass(ChangedByEnum.Device) = Message(8) - 10
                        Globals.Log("Russound Message: Set bass in zone" & tempZone.ZoneID.Value & " to " & Message(8) - 10)
                    Case 18
                        'LCDText
                        'Tuner 18 : Treble : ##
                        text = "Treble: " & Message(8) - 10
                        tempZone.Treble(ChangedByEnum.Device) = Message(8) - 10
                        Globals.Log("Russound Message: Set treble in zone" & tempZone.ZoneID.Value & " to " & Message(8) - 10)
                    Case 19
                        'LCDText
                        'Tuner 19 : Balance : ##
                        text = "Balance: " & Message(8) - 10
                        tempZone.Balance(ChangedByEnum.Device) = Message(8) - 10
                        Globals.Log("Russound Message: Set balance in zone" & tempZone.ZoneID.Value & " to " & Message(8) - 10)
                    ' If the index is out of range, text stays empty, and that empty text is still
                    ' logged and displayed.
                    Case 24
                        'LCDText
                        'Tuner 24 : MasterString Table : ### - ###
                        If Message(8) <= MasterStringTable.GetUpperBound(0) Then
                            text = MasterStringTable(Message(8))
                        End If
                    Case Else
                        'LCDText
                        'No Action
                        Globals.Log("ProcessLocallyRenderedMessage: RenderType = " & Message(12))
                End Select
                Globals.Log("ProcessLocallyRenderedMessage: Type = " & Message(12) & " Message: " & text)

                'Process message globally
                Select Case Message(3)
                    ' Byte 3 picks the target: 127 writes the text to every zone's LCDText, 125
                    ' writes only to the addressed zone, and any other value displays nothing.
                    Case 127 ' Send message to all LCD devices
                        For zoneID = 0 To NumberOfZones.Value - 1
                            CType(Zones(zoneID), Russound_CAV_6_6_Zone).LCDText(ChangedByEnum.Device) = text
                        Next

                    Case 125 'Send message to specified LCD device
                        CType(Zones((Message(1) * MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value)) + Message(2)), Russound_CAV_6_6_Zone).LCDText(ChangedByEnum.Device) = text
                    Case Else
                        Globals.Log("ProcessLocallyRenderedMessage: Target Keypad ID = " & Message(3))
                        'Don't send message to any LCD device
                End Select

            End If
        Catch ex As Exception
            Globals.glbAppTracer.TraceEvent(Diagnostics.TraceEventType.Warning, 400, "ProcessLocallyRenderedMessage() Exception: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns track-control display updates into keypad key events for a media-player source. Render
    ''' types 9 and 30 use different data codes for the same five actions, and any other render type
    ''' or code is ignored.
    ''' </summary>
    Public Sub ProcessVirtualKeypadEvent(ByVal Message() As Byte)

        Globals.Log("ProcessVirtualKeypadEvent: RenderType = " & Message(12) & " Data = " & Message(8))
        If Not IsValidZoneID((Message(1) * MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value)) + Message(2)) Then
            Exit Sub
        End If
        Dim zone As Russound_CAV_6_6_Zone = CType(Zones((Message(1) * MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value)) + Message(2)), Russound_CAV_6_6_Zone)
        ' Exits unless the zone exists and its source is a valid index, because Sources is indexed
        ' by that value below.
        If zone Is Nothing OrElse Not IsValidSourceID(zone.Source.Value) Then
            Exit Sub
        End If

        Select Case Message(12)
            Case 9
                'Tuner 9   : Track Control : Paused
                'Tuner 9   : Track Control : Playing
                'Tuner 9   : Track Control : Next Track
                'Tuner 9   : Track Control : Previous Track
                If Sources(zone.Source.Value).IsMediaPlayerDevice Then
                    ' Same gate as in ProcessKeyPadMsg: events are forwarded unless the zone is in
                    ' party mode with DND on.
                    If zone.PartyMode.Value = False Or (zone.PartyMode.Value = True And zone.DND.Value = False) Then
                        Select Case Message(8)
                            Case 51
                                ' Play
                                ProcessRNETKeypadEvent(zone.ZoneID.Value, zone.Source.Value, Russound_UNO_S2_Keys.RNET_KEYCODE_Play)
                            Case 71
                                ' Stop
                                ProcessRNETKeypadEvent(zone.ZoneID.Value, zone.Source.Value, Russound_UNO_S2_Keys.RNET_KEYCODE_Stop)
                            Case 38 To 40
                                ' Next
                                ProcessRNETKeypadEvent(zone.ZoneID.Value, zone.Source.Value, Russound_UNO_S2_Keys.RNET_KEYCODE_Next)
                            Case 56 To 58
                                ' Previous
                                ProcessRNETKeypadEvent(zone.ZoneID.Value, zone.Source.Value, Russound_UNO_S2_Keys.RNET_KEYCODE_Previous)
                            Case 47
                                ' Pause
                                ProcessRNETKeypadEvent(zone.ZoneID.Value, zone.Source.Value, Russound_UNO_S2_Keys.RNET_KEYCODE_Pause)
                        End Select
                    End If
                End If
            Case 30
                'Tuner 30  : Track Control : Paused
                'Tuner 30  : Track Control : Playing
                'Tuner 30  : Track Control : Next Track
                'Tuner 30  : Track Control : Previous Track
                If Sources(zone.Source.Value).IsMediaPlayerDevice Then
                    If zone.PartyMode.Value = False Or (zone.PartyMode.Value = True And zone.DND.Value = False) Then
                        Select Case Message(8)
                            Case 26
                                ' Play
                                ProcessRNETKeypadEvent(zone.ZoneID.Value, zone.Source.Value, Russound_UNO_S2_Keys.RNET_KEYCODE_Play)
                            Case 27
                                ' Stop
                                ProcessRNETKeypadEvent(zone.ZoneID.Value, zone.Source.Value, Russound_UNO_S2_Keys.RNET_KEYCODE_Stop)
                            Case 28
                                ' Next
                                ProcessRNETKeypadEvent(zone.ZoneID.Value, zone.Source.Value, Russound_UNO_S2_Keys.RNET_KEYCODE_Next)
                            Case 29
                                ' Previous
                                ProcessRNETKeypadEvent(zone.ZoneID.Value, zone.Source.Value, Russound_UNO_S2_Keys.RNET_KEYCODE_Previous)
                            Case 30
                                ' Pause
                                ProcessRNETKeypadEvent(zone.ZoneID.Value, zone.Source.Value, Russound_UNO_S2_Keys.RNET_KEYCODE_Pause)
                        End Select
                    End If
                End If
        End Select
    End Sub

    Public Sub ProcessRemoteControlMsg(ByVal Message() As Byte)
        Dim zoneID As Integer

        ' Only the zone address in bytes 4 and 5 is used. The zone is re-read from the device and
        ' the rest of the message is ignored.
        zoneID = Message(4) * MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value) + Message(5)
        If Not IsValidZoneID(zoneID) Then
            Exit Sub
        End If
        Me.GetRNETZoneInfo(zoneID)
    End Sub

    Public Sub ProcessZoneOnOffMsg(ByVal Message() As Byte)
        Dim zone As Integer

        ' The zone comes from bytes 1 and 2, and the power value from the byte at index
        ' RNET_SOURCE_BROADCAST, where 0 means off.
        zone = (MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value) * Message(1)) + Message(2)
        If Not IsValidZoneID(zone) Then
            Exit Sub
        End If

        If Message(RNET_SOURCE_BROADCAST) = 0 Then
            Zones(zone).Power(ChangedByEnum.Device) = False
        Else
            Zones(zone).Power(ChangedByEnum.Device) = True
            ' Turning power on triggers a full zone re-read so the other settings catch up.
            ' Turning it off only clears Power.
            Me.GetRNETZoneInfo(zone)
        End If
        Globals.Log("Russound Message: Set power in zone" & zone & " to " & Zones(zone).Power.Value)
    End Sub

    Public Sub ProcessAllZonesOnOffMsg(ByVal Message() As Byte)
        Dim zone As Integer

        ' Byte 17 is only logged. Each zone is re-queried, so zone state comes from the replies
        ' and not from this message.
        Globals.Log("Russound Message: Set Power to All Zones to " & Message(17))
        For zone = 0 To NumberOfZones.Value - 1
            Me.GetRNETZoneInfo(zone)
        Next
    End Sub

    Public Sub ProcessZoneParamMsg(ByVal Message() As Byte)
        Dim zone As Integer
        Dim tempZone As Russound_CAV_6_6_Zone

        ' The controller comes from byte 1 but the zone from byte 11, unlike the other handlers.
        ' Byte 13 selects the parameter and byte 21 holds its value, and other parameters are
        ' ignored.
        zone = (MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value) * Message(1)) + Message(11)
        If Not IsValidZoneID(zone) Then
            Exit Sub
        End If
        tempZone = CType(Zones(zone), Russound_CAV_6_6_Zone)

        Select Case Message(13)
            Case 4
                tempZone.TurnOnVolume(ChangedByEnum.Device) = Message(21)
                Globals.Log("Russound Message: Set Turn On Volume in zone" & zone & " to " & Message(21))
            Case 5
                tempZone.BackgroundColor(ChangedByEnum.Device) = Message(21)
                Globals.Log("Russound Message: Set Background Color in zone" & zone & " to " & Message(21))
            Case 8
                ' Any nonzero value turns Front AV on.
                If Message(21) = 0 Then
                    tempZone.FrontAVEnable(ChangedByEnum.Device) = False
                Else
                    tempZone.FrontAVEnable(ChangedByEnum.Device) = True
                End If
                Globals.Log("Russound Message: Set Front AV Enable in zone" & zone & " to " & tempZone.FrontAVEnable.Value)
        End Select
    End Sub
#End Region

End Class
End Namespace
