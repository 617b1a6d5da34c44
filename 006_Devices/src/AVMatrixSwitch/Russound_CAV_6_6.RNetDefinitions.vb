' Translates between this Russound matrix switch and RNET byte frames in both directions. Received
' frames are compacted by RemoveInvertBitsAndGetSize, their target is classified by
' GetMessageTargetSource, and zone-info and tuner-text frames are decoded into zone property
' updates and TunerDisplayEvent notifications. Outgoing keypad text and tuner commands are built
' as fixed-layout byte arrays, checksummed with CalcChecksum and handed to EnqueueMessage, which
' adds them to SendMessageQueue under its SyncRoot lock. Every tuner command first calls
' InitTunerCmd to reset its buffer from the RNET_TunerCMD template, so multi-step commands enqueue
' several frames in call order. Keypad keys are mapped between RNET and generic codes through the
' RNET2Generic table.
Imports Remote
Imports System.Text.RegularExpressions
Imports Devices.IR.IRDB
Imports Bass.Net
Imports Devices.AVDisplay
Imports Devices.AVMatrixSwitch
Imports Devices.BaseObjects
Imports ApplicationGlobals

Namespace AVMatrixSwitch
    Partial Public Class Russound_CAV_6_6
        Inherits AVMatrixSwitchBase

#Region "RNET Protocol"

#Region "RNET Definitions"


        ''' <summary>
        ''' Template frame that InitTunerCmd copies into each tuner command buffer. Those buffers
        ''' have 24 bytes, so this array may not be longer than that or CopyTo throws.
        ''' </summary>
        Private RNET_TunerCMD() As Byte

#Region "Events"
        Public Delegate Sub PeripheralEventEventHandler(ByVal sender As Russound_CAV_6_6, ByVal SourceID As Integer, ByVal EventCode As Integer)
        Public Delegate Sub PeripheralNowPlayingStateEventHandler(ByVal sender As Russound_CAV_6_6, ByVal SourceID As Integer, ByRef Message As String)
        Public Delegate Sub TunerDisplayEventEventHandler(ByVal sender As AVSource_Tuner, ByVal e As TunerNotificationEvent)

        ''' <summary>
        ''' Shared events fire for every switch instance, so a handler must tell instances apart by
        ''' sender. DisplayKeypadMessageList raises this one with the first text line.
        ''' </summary>
        Public Shared Event PeripheralNowPlayingState As PeripheralNowPlayingStateEventHandler
        ''' <summary>
        ''' Raised by ProcessTunerDirectMsg and ProcessTunerBroadcastMsg, and only for sources whose
        ''' type passes AVSource.IsTunerDevice. The sender is the AVSource, not the switch.
        ''' </summary>
        Public Shared Event TunerDisplayEvent As TunerDisplayEventEventHandler
#End Region

        ''' <summary>
        ''' RNET models that no MatrixTypes member names; ManufacturerModel holds a MatrixTypes
        ''' value, so these are numbered past its members.
        ''' </summary>
        Enum RNetMatrixRev As Integer
            RucusRNET1 = 100
            RNETALLCONTROLLERMODE = 101
            Russound_DSM_AVrnet_6 = 102
        End Enum

        ''' <summary>
        ''' The "Keypad Type" setting: the keypad model on the zones, which sets the keypad text width.
        ''' </summary>
        Enum KeypadTypeEnum As Integer
            kepTypeManual = 0
            kepTypeKP121 = 1
            kepTypeKP123 = 2
            Generic = 3
        End Enum

        ''' <summary>
        ''' Values are implicit and count up from 0 in declared order, so inserting a member shifts
        ''' the number of every member after it.
        ''' </summary>
        Enum MsgType As Integer
            RNET_KEYPAD_MSG             'Used to signal a keypad message has been received
            RNET_REMOTECONTROL_MSG      'Used to signal a remote keycode message has been received
            RNET_ZONEINFO_MSG           'Used to signal a zone volume and setup message has been received
            RNET_ZONEONOFF_MSG          'Used to signal a zone on/off message has been received
            RNET_PARTYMODE_MSG          'Used to signal a party mode change message has been received
            RNET_ALLZONESONOFF_MSG      'Used to signal an all zones on/off message has been received
            RNET_ZONEPARAM_MSG          'Used to signal a zone parameter change message has been received
            RNET_LOCALRENDER_MSG        'Used to signal a source local rendering message has been received
            RNET_PROCESS_VIRTUAL_KEYPAD_MSG 'Used to signal a source send keypad msg update on RNET
            RNET_TUNER_DIRECT_MSG       'Used to signal a tuner information directed to a specific source
            RNET_TUNER_BROADCAST_MSG    'Used to signal a tuner information broadcasted to all sources 
            RNET_TUNER_BROADCAST2_MSG    'Used to signal a tuner information broadcasted to all sources 
            RNET_SPECIALSTATUS_MSG      'Specials status message
            RNET_KEYPAD_EVENT           'Used to signal a keypad key press event
            RNET_PERIPHERAL_EVENT_MSG   'Used to signal a peripheral event
        End Enum

        Enum MessageTypeDefinitions As Integer
            RNET_SetData = 0
            RNET_RequestData = 1
            RNET_Handshake = 2
            RNET_Event = 5
        End Enum

        ''' <summary>
        ''' Result of GetMessageTargetSource. It classifies the address bytes of a frame.
        ''' </summary>
        Enum MessageAppliesTo As Integer
            SpecificDevice = 0
            RNETPeripheralDevice = 1
            ThirdPartyControlDevice = 2
            AllDevicesInZone = 3
            AllDevicesUsingSource = 4
            AllDevicesInNetwork = 5
        End Enum

        ''' <summary>
        ''' TunerScanSeekStart maps each member to its own command byte. The enum's numeric values
        ''' are never sent.
        ''' </summary>
        Public Enum TunerSearchMode As Integer
            Scan
            Seek 'seek music
            Up
            Down
        End Enum
        Public Enum TunerMusicMode As Integer
            Stereo
            Mono
        End Enum

        Public Enum XMSearchDirection As Integer
            Up
            Down
        End Enum

        ''' <summary>
        ''' XMTunerCategorySelection sends the member's value unchanged as the command byte, so
        ''' these numbers are the codes on the wire.
        ''' </summary>
        Public Enum XMCategories As Integer
            Decades = 1
            Country = 2
            Hits = 3
            Religious = 4
            Rock = 5
            Urban = 6
            Jazz_Blues = 7
            Dance = 8
            Latin = 9
            World = 10
            Classical = 11
            Kids = 12
            News = 13
            Sports = 14
            Comedy = 15
            Talk_Entertainment = 16
            Traffic_Weather = 17
        End Enum
#End Region

        ''' <summary>
        ''' Pairs a two-dimensional frame buffer with its MsgType. Size is the length of the first
        ''' dimension only, not the total element count.
        ''' </summary>
        Public Class RNETMessage
            Friend Size As Integer
            Friend MessageArray(,) As Byte
            Friend MessageType As MsgType
            ''' <summary>
            ''' Keeps a reference to the caller's array rather than a copy, so later writes to that
            ''' array show through MessageArray.
            ''' </summary>
            Public Sub New(ByRef msg(,) As Byte, ByVal e As MsgType)
                Size = msg.GetLength(0)
                MessageArray = msg
                MessageType = e
            End Sub
        End Class

        ''' <summary>
        ''' Reads a zone-info frame at fixed byte offsets and writes each value into the matching
        ''' zone object with ChangedByEnum.Device, logging every change. The frame must hold at
        ''' least 31 bytes.
        ''' </summary>
        Public Sub ProcessZoneInfoMsg(ByVal Message() As Byte)
            Dim zone As Integer
            Dim ctrl As Russound_CAV_6_6_Zone

            ' Decode multfied ZoneInfo response message and update 
            ' appropriate zone object to match physical device 
            If ManufacturerModel.Value = MatrixTypes.Russound_CAA66 Or ManufacturerModel.Value = MatrixTypes.Russound_CAV_6_6 Then
                ' For these two models, byte 1 gives the controller and byte 2 the zone within it.
                ' With 6 zones per controller, bytes 1 and 3 give zone 6*1+3 = 9.
                zone = MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value) * Message(1) + Message(2)
            Else
                ' Other models take the controller from byte 4 and the zone within it from byte
                ' 12.
                zone = MatrixInfo.NumberOfZonesPerController(ManufacturerModel.Value) * Message(4) + Message(12)
            End If
            ' CreateZone builds Russound_CAV_6_6_Zone objects, which lets this cast succeed. A
            ' zone index past the end of Zones throws.
            ctrl = DirectCast(Zones(zone), Russound_CAV_6_6_Zone)

            ' Any nonzero byte counts as on. The same test is used for loudness, shared source and
            ' do-not-disturb.
            If Message(20) = 0 Then
                ctrl.Power.SetValue(ChangedByEnum.Device) = False
            Else
                ctrl.Power.SetValue(ChangedByEnum.Device) = True
            End If
            Globals.Log("Russound Message: Set power in zone" & zone & " to " & ctrl.Power.Value)

            ctrl.Source.SetValue(ChangedByEnum.Device) = Message(21)
            Globals.Log("Russound Message: Set source in zone" & zone & " to " & ctrl.Source.Value)

            ' The raw volume is doubled, so a raw 25 becomes 50.
            ctrl.Volume.SetValue(ChangedByEnum.Device) = Message(22) * 2
            Globals.Log("Russound Message: Set volume in zone" & zone & " to " & ctrl.Volume.Value)

            ' Bass is sent with an offset of 10, so raw 10 means 0 and raw 13 means +3. Treble and
            ' balance use the same offset.
            ctrl.Bass.SetValue(ChangedByEnum.Device) = Message(23) - 10
            Globals.Log("Russound Message: Set Bass in zone" & zone & " to " & ctrl.Bass.Value)

            ctrl.Treble.SetValue(ChangedByEnum.Device) = Message(24) - 10
            Globals.Log("Russound Message: Set Treble in zone" & zone & " to " & ctrl.Treble.Value)

            If Message(25) = 0 Then
                ctrl.Loudness.SetValue(ChangedByEnum.Device) = False
            Else
                ctrl.Loudness.SetValue(ChangedByEnum.Device) = True
            End If
            Globals.Log("Russound Message: Set loudness in zone" & zone & " to " & ctrl.Loudness.Value)

            ctrl.Balance.SetValue(ChangedByEnum.Device) = Message(26) - 10
            Globals.Log("Russound Message: Set Balance in zone" & zone & " to " & ctrl.Balance.Value)


            If Message(28) = 0 Then
                ctrl.SharedSource.SetValue(ChangedByEnum.Device) = False
            Else
                ctrl.SharedSource.SetValue(ChangedByEnum.Device) = True
            End If
            Globals.Log("Russound Message: Set Shared Source in zone" & zone & " to " & ctrl.SharedSource.Value)

            ' 0 clears both flags, 1 marks a party member, and 2 marks the party master. Any other
            ' value leaves both PartyMode and Master unchanged.
            Select Case Message(29)
                Case 0
                    ctrl.PartyMode.SetValue(ChangedByEnum.Device) = False
                    ctrl.Master.SetValue(ChangedByEnum.Device) = False
                Case 1
                    ctrl.PartyMode.SetValue(ChangedByEnum.Device) = True
                    ctrl.Master.SetValue(ChangedByEnum.Device) = False
                Case 2
                    ctrl.PartyMode.SetValue(ChangedByEnum.Device) = True
                    ctrl.Master.SetValue(ChangedByEnum.Device) = True
            End Select


            ' Only PartyMode is logged. The Master change is not.
            Globals.Log("Russound Message: Set Party Mode in zone" & zone & " to " & ctrl.PartyMode.Value)

            If Message(30) = 0 Then
                ctrl.DND.SetValue(ChangedByEnum.Device) = False
            Else
                ctrl.DND.SetValue(ChangedByEnum.Device) = True
            End If
            Globals.Log("Russound Message: Set Do Not Disturb in zone" & zone & " to " & ctrl.DND.Value)

        End Sub

        ''' <summary>
        ''' Source ID comes from byte 6 and the text starts at byte 23. The event is raised with
        ''' type RNET_SOURCE_BROADCAST and field NotSpecific.
        ''' </summary>
        Public Sub ProcessTunerDirectMsg(ByVal Message() As Byte)
            Dim bMode As BroadcastMultiFieldEnum
            Dim flash As Integer
            Dim i As Integer
            Dim msg As String = Nothing
            Dim sourceid As Integer
            Dim msgSize As Integer
            ' Text length is the byte at RNET_TUNERCMD_SOURCE2_OFF minus 4. If that gives zero or
            ' less, the loop does not run and msg stays Nothing.
            msgSize = Message(RNET_TUNERCMD_SOURCE2_OFF) - 4

            ' Flash time is little-endian across bytes 21 and 22, so &H10 and &H01 give 16 + 256 =
            ' 272.
            flash = Message(21) + Message(22) * 256
            sourceid = Message(6)
            bMode = BroadcastMultiFieldEnum.NotSpecific
            ' Copying stops at the first zero byte or after msgSize bytes, whichever comes first.
            For i = 0 To msgSize - 1
                If Message(23 + i) <> 0 Then
                    msg &= Chr(Message(23 + i))
                Else
                    Exit For
                End If
            Next
            Globals.Log(String.Format("Russound Message: Direct Tuner Message from source{0} MessageType:{1} Message:{2}", sourceid, System.Enum.GetName(bMode.GetType(), bMode), msg))

            ' Only tuner sources raise TunerDisplayEvent. Messages for other source types are
            ' only logged.
            If Sources(sourceid) IsNot Nothing Then
                If AVSource.IsTunerDevice(Sources(sourceid).SourceType.Value) Then
                    RaiseEvent TunerDisplayEvent(Sources(sourceid), New TunerNotificationEvent(sourceid, RNET_SOURCE_BROADCAST, msg, bMode, flash))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Byte 20 carries both the source and the broadcast kind. The text is extracted the same
        ''' way as in ProcessTunerDirectMsg.
        ''' </summary>
        Public Sub ProcessTunerBroadcastMsg(ByVal Message() As Byte)
            Dim SourceID As Integer
            Dim bMode As BroadcastMultiFieldEnum
            Dim flash As Integer
            Dim i As Integer
            Dim msg As String = Nothing
            Dim msgsize As Integer
            msgsize = Message(RNET_TUNERCMD_SOURCE2_OFF) - 4

            ' The low nibble is the source and bits 4-5 are the broadcast kind, so &H23 gives
            ' source 3 and kind &H20.
            SourceID = Message(20) And &HF
            ' If the kind matches neither constant, bMode and flash keep their default of 0.
            Select Case Message(20) And &H30
                Case RNET_SOURCE_BROADCAST
                    bMode = Message(21) And &H3F
                    ' Byte 21 is used whole as the low byte of the flash time, including the field
                    ' bits taken above.
                    flash = Message(21) + Message(22) * 256
                Case RNET_MULTI_FIELD_BROADCAST
                    bMode = Message(21) And &H3F
                    ' In a multi-field broadcast, only byte 22 contributes, as the high byte of
                    ' the flash time.
                    flash = Message(22) * 256
            End Select

            For i = 0 To msgsize - 1
                If Message(23 + i) <> 0 Then
                    msg &= Chr(Message(23 + i))
                Else
                    Exit For
                End If
            Next
            Globals.Log(String.Format("Russound Message: Broadcast Tuner Message from source{0} MessageType:{1} Message:{2}", SourceID, System.Enum.GetName(bMode.GetType(), bMode), msg))

            If Sources(SourceID) IsNot Nothing Then
                If AVSource.IsTunerDevice(Sources(SourceID).SourceType.Value) Then
                    ' The broadcast-kind bits are passed on as the event's MessageType, so
                    ' subscribers can tell source broadcasts from multi-field ones.
                    RaiseEvent TunerDisplayEvent(Sources(SourceID), New TunerNotificationEvent(SourceID, Message(20) And &H30, msg, bMode, flash))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Compacts a received frame in place. Each &amp;HF1 escape byte is dropped and the byte
        ''' after it is inverted with XOR &amp;HFF. Copying stops at the first &amp;HF7, which is
        ''' written after the compacted data, and MessageSize counts bytes up to and including it.
        ''' For example, F0 01 F1 0F F7 becomes F0 01 F0 F7 with size 4. The array must contain
        ''' &amp;HF7, or indexing runs off its end.
        ''' </summary>
        Public Shared Sub RemoveInvertBitsAndGetSize(ByRef Message() As Byte, ByRef MessageSize As Integer)
            Dim i, k As Integer

            i = 0
            k = 0

            While Message(i) <> &HF7
                If Message(i) = &HF1 Then
                    i = i + 1
                    Message(i) = Message(i) Xor &HFF
                End If
                ' k never passes i, so the write position never overtakes bytes that have not been
                ' read yet.
                Message(k) = Message(i)
                i = i + 1
                k = k + 1
            End While
            Message(k) = &HF7
            MessageSize = k + 1
        End Sub
        '*********************************
        'New functions for message queue
        '*********************************
        ' Examine the RNET message and extract to whom this command is directed to 
        ' Depending on whether this is a request or set, decode the device to whome 
        ' the message is directed towards
        Public Function GetMessageTargetSource(ByRef Message() As Byte, ByVal Target As Boolean) As MessageAppliesTo
            ' Three consecutive address bytes are read: from offset 1 when Target is True,
            ' otherwise from offset 4.
            Dim k As Integer

            If Target Then
                k = 1
            Else
                k = 4
            End If
            ' Checks go in order and the first match wins. &H7F in the first byte means the whole
            ' network, whatever follows. For example, 00 00 7D yields AllDevicesInZone.
            If Message(k) = &H7F Then
                Return MessageAppliesTo.AllDevicesInNetwork
            End If
            If Message(k + 1) = &H7D Then
                Return MessageAppliesTo.RNETPeripheralDevice
            End If

            Select Case Message(k + 2)
                Case &H7D
                    Return MessageAppliesTo.AllDevicesInZone
                Case &H79
                    Return MessageAppliesTo.AllDevicesUsingSource
                Case &H70
                    Return MessageAppliesTo.ThirdPartyControlDevice
                Case Else
                    Return MessageAppliesTo.SpecificDevice
            End Select

        End Function

        Public Overrides Function CreateSource(ByVal Parent As BaseObjects.BaseDevice) As AVSource
            Return New AVSource(Parent)
        End Function

        ''' <summary>
        ''' Zone objects must be of this type, because ProcessZoneInfoMsg casts Zones entries to it.
        ''' </summary>
        Public Overrides Function CreateZone(ByVal Parent As BaseObjects.BaseDevice) As AVZone
            Return New Russound_CAV_6_6_Zone(Parent)
        End Function

        ''' <summary>
        ''' Builds one keypad text frame on the external keypad ID. The source number is OR-ed into
        ''' byte 18 and up to 12 characters go into bytes 21 to 32. The queued length of 36 covers
        ''' bytes 0 through 35, ending with the &amp;HF7 terminator.
        ''' </summary>
        Public Overrides Sub DisplayKeypadMessage(ByVal source As Integer, ByVal Message As String, ByVal DisplayLineNumber As Integer)
            Dim i As Integer
            Dim msg(36) As Byte

            msg(0) = &HF0
            msg(1) = &H7F
            msg(2) = &H0
            msg(3) = &H79
            msg(4) = &H0
            msg(5) = &H0
            msg(6) = Me.ExternalSourceKeypadID
            msg(7) = &H0
            msg(8) = &H2
            msg(9) = &H1
            msg(10) = &H1
            msg(11) = &H0
            msg(12) = &H0
            msg(13) = &H0
            msg(14) = &H1
            msg(15) = &H0
            msg(16) = &H10
            msg(17) = &H0
            msg(18) = &H10 Or source
            msg(19) = &H0
            msg(20) = &H0
            msg(21) = &H0
            msg(22) = &H0
            msg(23) = &H0
            msg(24) = &H0
            msg(25) = &H0
            msg(26) = &H0
            msg(27) = &H0
            msg(28) = &H0
            msg(29) = &H0
            msg(30) = &H0
            msg(31) = &H0
            msg(32) = &H0
            msg(33) = 0

            ' Text longer than 12 characters is cut off. Shorter text leaves the remaining bytes
            ' at zero.
            For i = 0 To Math.Min(Message.Length, 12) - 1
                msg(21 + i) = Asc(Message.Chars(i))
            Next
            ' CalcChecksum is given the first 33 bytes, and its result goes just before the
            ' terminator.
            msg(34) = CalcChecksum(msg, 33)
            msg(35) = &HF7
            EnqueueMessage(New QueueElement(msg, 36, True))
        End Sub

        '*****************************************
        'End of new functions for message queue
        '*****************************************
#End Region

#Region "Overrides"
        ''' <summary>
        ''' Every outgoing frame passes through here.
        ''' </summary>
        Public Sub EnqueueMessage(ByVal elem As QueueElement)
            If Me.ManufacturerModel.Value = MatrixTypes.Russound_CAV_6_6 Or Me.ManufacturerModel.Value = MatrixTypes.Russound_CAA66 Then
                ' Byte 7 of the frame decides this. DisplayKeypadMessage sets it to 0, so its
                ' frames do not get the forced acknowledgement wait.
                If elem.Message(7) = 1 Then
                    'The 6 versions only reply as master, the versions as slave (source option)
                    '   don't necessary reply to a specific command. Therefore if a reply is requested always
                    '   force an ACK since this is really a reply to our message.
                    elem.AckTimeout = 2500
                    elem.WaitForAck = True
                End If
            End If

            ' The lock on SyncRoot keeps concurrent callers from corrupting the queue. Code that
            ' dequeues must take the same lock.
            SyncLock SendMessageQueue.SyncRoot
                SendMessageQueue.Enqueue(elem)
            End SyncLock
        End Sub

        Public Sub TimeStampZone(ByVal zone As Integer)
            Zones(zone).LastCommandSent = Now
        End Sub

        ''' <summary>
        ''' A key missing from RNET2Generic reaches ProcessKeypadEvent as -1.
        ''' </summary>
        Public Sub ProcessRNETKeypadEvent(ByVal zone As Integer, ByVal source As Integer, ByVal Key As Russound_UNO_S2_Keys)
            MyBase.ProcessKeypadEvent(zone, source, MapRNETKeyToGenericKey(Key))
        End Sub

        ''' <summary>
        ''' One generic key may map to several RNET keys, and each is sent in table order. Codes
        ''' below 100 go out as plain keycodes, and 100 or above as RNET keypad messages. A key with
        ''' no mapping sends nothing.
        ''' </summary>
        Public Overrides Sub SendKeypadMessage(ByVal zone As Integer, ByVal key As AVKeypadButtons)
            Dim Keys As List(Of Russound_UNO_S2_Keys) = MapGenericToRNETKey(key)

            For Each k As Russound_UNO_S2_Keys In Keys
                If k < 100 Then
                    SendKeycode(zone, k)
                Else
                    SendRNETKeypadMessage(zone, k)
                End If
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Messages needs at least four elements. Element i is broadcast to the field code at
        ''' fields(i), and Nothing entries are skipped.
        ''' </summary>
        Public Sub DisplayKeypadMessageList(ByVal SourceID As Integer, ByVal Messages() As String)
            Dim i As Integer
            Dim fields() As Integer
            fields = New Integer() {6, 132, 129, 130}
            For i = 0 To 3
                If Messages(i) IsNot Nothing Then
                    If i = 0 Then
                        ' Messages(0) is passed ByRef before it is truncated, so a handler that
                        ' replaces the text changes what is sent.
                        RaiseEvent PeripheralNowPlayingState(Me, SourceID, Messages(0))
                    End If
                    ' Text is cut to 36 characters, and the cut is written back into the caller's
                    ' array.
                    If Messages(i).Length > 36 Then
                        Messages(i) = Messages(i).Substring(0, 36)
                    End If
                    SendRNETBroadcastMessage(SourceID, System.Text.Encoding.ASCII.GetBytes(Messages(i)), CType(fields(i), BroadcastMultiFieldEnum))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each row pairs an RNET key in column 0 with a generic key in column 1. Several rows may
        ''' share one generic key.
        ''' </summary>
        Private RNET2Generic(,) As Integer

        ''' <summary>
        ''' Linear search in which the first matching row wins. Returns -1 when no row matches.
        ''' </summary>
        Private Function MapRNETKeyToGenericKey(ByVal RNETKey As Russound_UNO_S2_Keys) As AVKeypadButtons
            Dim i As Integer
            For i = 0 To RNET2Generic.GetLength(0) - 1
                If RNET2Generic(i, 0) = RNETKey Then
                    Return RNET2Generic(i, 1)
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Collects every matching row in table order. The list is empty when there is no match.
        ''' </summary>
        Private Function MapGenericToRNETKey(ByVal Key As AVKeypadButtons) As List(Of Russound_UNO_S2_Keys)
            Dim i As Integer
            Dim l As New List(Of Russound_UNO_S2_Keys)
            For i = 0 To RNET2Generic.GetLength(0) - 1
                If RNET2Generic(i, 1) = Key Then
                    l.Add(CType(RNET2Generic(i, 0), Russound_UNO_S2_Keys))
                End If
            Next
            Return l
        End Function

        ''' <summary>
        ''' Overwrites the buffer with the template, then stamps the keypad ID and the source number
        ''' into it. Callers call this again before each frame, so a reused buffer never carries
        ''' over an earlier command byte or checksum. CByte throws for source IDs outside 0 to 255.
        ''' </summary>
        Public Sub InitTunerCmd(ByVal cmdBuffer() As Byte, ByVal sourceID As Integer)
            RNET_TunerCMD.CopyTo(cmdBuffer, 0)
            cmdBuffer(6) = Me.ExternalSourceKeypadID
            cmdBuffer(3) = CByte(sourceID)
            cmdBuffer(RNET_TUNERCMD_SOURCE2_OFF) = CByte(sourceID)
        End Sub

        ''' <summary>
        ''' All tuner frames share one layout: the command byte at offset 14 and a checksum over the
        ''' first 21 bytes stored at offset 21.
        ''' </summary>
        Public Sub TunerPowerOnOff(ByVal source As Integer, ByVal power As Boolean)
            Dim msg(24 - 1) As Byte
            InitTunerCmd(msg, source)
            If power Then
                msg(14) = 58
            Else
                msg(14) = 59
            End If
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))
        End Sub

        ''' <summary>
        ''' Enqueues the bank-selection frames first and then the preset frame, so they are sent in
        ''' that order.
        ''' </summary>
        Public Sub TunerSavePreset(ByVal source As Integer, ByVal bank As Integer, ByVal preset As Integer)
            TunerSelectBank(source, bank)
            TunerSetPreset(source, preset)
        End Sub
        ''' <summary>
        ''' Takes three arguments, so it resolves to the two-argument TunerSelectPreset overload
        ''' below instead of calling itself.
        ''' </summary>
        Public Sub TunerSelectPreset(ByVal source As Integer, ByVal bank As Integer, ByVal preset As Integer)
            TunerSelectBank(source, bank)
            TunerSelectPreset(source, preset)
        End Sub
        ''' <summary>
        ''' A mode outside the four listed leaves byte 14 at its template value.
        ''' </summary>
        Public Sub TunerScanSeekStart(ByVal source As Integer, ByVal mode As TunerSearchMode)
            Dim msg(24 - 1) As Byte
            InitTunerCmd(msg, source)
            Select Case mode
                Case TunerSearchMode.Down
                    msg(14) = 48
                Case TunerSearchMode.Scan
                    msg(14) = 70
                Case TunerSearchMode.Seek
                    msg(14) = 27
                Case TunerSearchMode.Up
                    msg(14) = 47
            End Select
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))
        End Sub
        ''' <summary>
        ''' Stops a scan or seek by sending the same frame as TunerPowerOnOff with power on.
        ''' </summary>
        Public Sub TunerScanSeekStop(ByVal source As Integer)
            TunerPowerOnOff(source, True)
        End Sub

        Public Sub TunerSetPreset(ByVal source As Integer, ByVal preset As Integer)
            Dim msg(24 - 1) As Byte
            InitTunerCmd(msg, source)
            ' The preset is added to a base of 60, so preset 3 sends 63.
            msg(14) = 60 + preset
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))
        End Sub

        ''' <summary>
        ''' Sends two frames: the select-bank command, then the bank number plus one. Bank 0 is sent
        ''' as 1.
        ''' </summary>
        Public Sub TunerSelectBank(ByVal source As Integer, ByVal Bank As Integer)
            Dim msg(24 - 1) As Byte
            InitTunerCmd(msg, source)
            msg(14) = &H15 ' 21 Select bank
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))

            InitTunerCmd(msg, source)
            msg(14) = Bank + 1 ' Bank Number
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))
        End Sub

        Public Sub TunerSelectPreset(ByVal source As Integer, ByVal preset As Integer)
            Dim msg(24 - 1) As Byte
            InitTunerCmd(msg, source)
            msg(14) = &H16 ' 22 select preset button
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))

            InitTunerCmd(msg, source)
            ' Presets are 1-based on the wire, so preset 4 is sent as 5.
            msg(14) = preset + 1 ' Preset Number
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))

        End Sub

        ''' <summary>
        ''' Bands other than FM and AM leave byte 14 at its template value.
        ''' </summary>
        Public Sub TunerSelectBand(ByVal source As Integer, ByVal Band As Remote.MediaItemTypeEnum)
            Dim msg(24 - 1) As Byte
            InitTunerCmd(msg, source)
            Select Case Band
                Case Remote.MediaItemTypeEnum.FM
                    msg(14) = &H4A 'select fm band direct
                Case Remote.MediaItemTypeEnum.AM
                    msg(14) = &H49 'select am band direct
            End Select

            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))
        End Sub
        Public Sub TunerSelectStereoMono(ByVal source As Integer, ByVal mode As TunerMusicMode)
            Dim msg(24 - 1) As Byte
            InitTunerCmd(msg, source)
            If mode = TunerMusicMode.Stereo Then
                msg(14) = &H33 ' 51-stereo
            Else
                msg(14) = &H34 ' 52-mono
            End If
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))
        End Sub


        Public Sub XMTunerCategorySelection(ByVal source As Integer, ByVal category As XMCategories)
            Dim msg(24 - 1) As Byte
            InitTunerCmd(msg, source)
            msg(14) = category
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))
        End Sub

        ''' <summary>
        ''' Down sends &amp;H59 and every other value sends &amp;H58.
        ''' </summary>
        Public Sub XMTunerCategoryChannelSelection(ByVal source As Integer, ByVal mode As XMSearchDirection)
            Dim msg(24 - 1) As Byte
            InitTunerCmd(msg, source)
            If mode = XMSearchDirection.Down Then
                msg(14) = &H59 '89
            Else
                msg(14) = &H58 '88
            End If
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))
        End Sub


        ''' <summary>
        ''' Sends the direct-tune command, then one frame per digit. XM accepts up to 3 digits and
        ''' other bands up to 4. Non-digit characters are skipped and digits past the limit are
        ''' ignored.
        ''' </summary>
        Public Sub TunerDirectTune(ByVal XM As Boolean, ByVal source As Integer, ByVal channel As String)
            Dim msg(24 - 1) As Byte
            Dim ChannelInString(5 - 1) As Byte
            Dim ZeroPaddingInString(5 - 1) As Byte
            Dim NumDigits, pad As Integer

            InitTunerCmd(msg, source)
            msg(14) = &H17 'select the tunes Direct channel
            msg(21) = CalcChecksum(msg, 21)
            EnqueueMessage(New QueueElement(msg, 24 - 1, True))

            If XM Then
                NumDigits = 3
            Else
                NumDigits = 4
            End If
            pad = 0
            Dim i As Integer = 0
            While (pad < NumDigits) And (i < channel.Length)
                ' Digit 0 is encoded as 10 and digits 1 to 9 as themselves. FM "101.1" gives 1,
                ' 10, 1, 1, with the dot skipped.
                Select Case channel(i)
                    Case Chr(Asc("0"))
                        ChannelInString(pad) = 10
                        pad = pad + 1
                    Case Chr(Asc("1"))
                        ChannelInString(pad) = 1
                        pad = pad + 1
                    Case Chr(Asc("2"))
                        ChannelInString(pad) = 2
                        pad = pad + 1
                    Case Chr(Asc("3"))
                        ChannelInString(pad) = 3
                        pad = pad + 1
                    Case Chr(Asc("4"))
                        ChannelInString(pad) = 4
                        pad = pad + 1
                    Case Chr(Asc("5"))
                        ChannelInString(pad) = 5
                        pad = pad + 1
                    Case Chr(Asc("6"))
                        ChannelInString(pad) = 6
                        pad = pad + 1
                    Case Chr(Asc("7"))
                        ChannelInString(pad) = 7
                        pad = pad + 1
                    Case Chr(Asc("8"))
                        ChannelInString(pad) = 8
                        pad = pad + 1
                    Case Chr(Asc("9"))
                        ChannelInString(pad) = 9
                        pad = pad + 1
                End Select
                i = i + 1
            End While

            ' XM channels are left-padded to 3 digits with zero frames, so "25" is sent as 10, 2,
            ' 5. Other bands send only the digits found, so "88.5" is sent as 8, 8, 5.
            If XM Then
                For i = 0 To NumDigits - pad - 1
                    InitTunerCmd(msg, source)
                    msg(14) = &HA 'Add zero
                    msg(21) = CalcChecksum(msg, 21)
                    EnqueueMessage(New QueueElement(msg, 24 - 1, True))
                Next
            End If

            For i = 0 To pad - 1
                InitTunerCmd(msg, source)
                msg(14) = ChannelInString(i) 'Send each one of the channel info
                msg(21) = CalcChecksum(msg, 21)
                EnqueueMessage(New QueueElement(msg, 24 - 1, True))
            Next

        End Sub

        ''' <summary>
        ''' Uses the same digit encoding as TunerDirectTune: 0 is sent as keycode 10 and 1 to 9 as
        ''' themselves.
        ''' </summary>
        Public Overrides Sub SendKeypadDigit(ByVal zone As Integer, ByVal digit As Integer)
            Select Case digit
                Case 0
                    SendKeycode(zone, 10)
                Case Else
                    SendKeycode(zone, digit)
            End Select
        End Sub

    End Class

    ''' <summary>
    ''' Event data for TunerDisplayEvent: the display text, source number, broadcast-kind bits,
    ''' display field and flash time.
    ''' </summary>
    Public Class TunerNotificationEvent
        Inherits System.EventArgs

        Public MessageType As Integer
        Public DisplayField As BroadcastMultiFieldEnum
        Public DisplayMessage As String
        Public Source As Integer
        Public FlashTime As Integer

        Public Sub New(ByVal RNETSource As Integer, ByVal type As Integer, ByVal message As String, ByVal field As BroadcastMultiFieldEnum, ByVal flash As Integer)
            MessageType = type
            DisplayField = field
            DisplayMessage = message
            Source = RNETSource
            FlashTime = flash
        End Sub
    End Class

End Namespace
