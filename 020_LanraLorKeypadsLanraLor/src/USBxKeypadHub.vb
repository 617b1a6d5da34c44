Imports Devices
Imports ApplicationGlobals
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Configuration
Imports System.Timers
Imports System.Text

Public Class USBxKeypadHub
    ' private members
    Private COMPort As Integer 'The COM port Number
    Private SerialPort As SerialPort ' The serial port object
    ''' <summary>
    ''' A 1-based keypad ID maps to index ID-1. The array has 7 slots, and index 6 is never
    ''' used.
    ''' </summary>
    Private _Keypads(6) As KeypadDevice ' Array that holds the keypad objects
    ''' <summary>
    ''' Every entry starts at -1, the unassigned marker, until the saved hub or AddKeypad's
    ''' default assigns a zone.
    ''' </summary>
    Private _Zones() As Integer = {-1, -1, -1, -1, -1, -1}
    Private KpMessageQueue As New KeypadMessageQueue ' memory pool of keypad messages
    Private CT As CTKeypadInterface
    Private CTKpHub As LanraLorKeypadHub ' Lanralor keypad hub container
    Private USBxFirmwareVersion As Byte '
    Private USBxHardwareVersion As Byte '
    Private USBxSerialNo As Integer '
    Private USBxSendQueues As USBxSendMessageQueues ' Contains the keypad messagequeue
    Private KpLogFS As System.IO.StreamWriter 'Keypad Log FileStream
    Public Event KeypadEvent(ByVal sender As Object, ByVal e As KeypadDeviceEventArgs)
    Public Shared Event ProcessMessageEvent(ByVal RxMessage As Boolean, ByVal msg As KeypadMessage)
    Public Shared Event NotifyUSBxIDEvent(ByVal kpHub As USBxKeypadHub)

    Public Status As USBxStatusEnum

    Public Sub New(ByVal CTi As CTKeypadInterface, ByVal SerialPort As Integer)
        CT = CTi
        COMPort = SerialPort
        Status = USBxStatusEnum.Initialized
        USBxSendQueues = New USBxSendMessageQueues(KpMessageQueue)
        AddHandler USBxSendQueues.CommandTimeoutEvent, AddressOf CommandTimeoutEventHandler
        ' Callers still lock SyncRoot when draining or refilling, so that multi-step
        ' operations stay together.
        ReceiveMessageQueue = Queue.Synchronized(New Queue) 'Queue that holds broadcast information on the user stack in fifo
    End Sub
#Region " Constants "
    Private Const USBxBaudRate As Integer = 115200
    Private Const SOFB1 As Integer = 170 '(0xAA)
    Private Const SOFB2 As Integer = 85 '(0x55)
    Private Const MAX_KEYPAD_ID As Byte = 6
    ''' <summary>
    ''' This keypad ID addresses the hub itself rather than a keypad.
    ''' </summary>
    Private Const USBX_KEYPAD_ID As Byte = &H80
    Private Const MAX_BUFFER_SIZE As Byte = 57 '= 65-8; // the hub has a limit of 64 characters in a buff
    Private Const MESSAGE_HDR_SIZE As Byte = 6 'Size of the message header including the Checksum Byte
    Private Const DEFAULT_COMMAND_TIMEOUT As Integer = 5 ' default timeout in seconds
    Private Const NO_SERIAL_NUM_ASSIGNED As Integer = 0
#End Region

#Region "Threading Related Entities"
    '---------------------------------
    Friend ReceiveMessageThread As Thread ' Thread that handles received messages
    Friend ReceiveMessageQueue As Queue ' Thread-safe queue that holds incoming messages
    Dim Closing As Boolean = False ' Indicates threads should shut down
#End Region

#Region "ReOpen Keypad Hub Related "
    '---------------------------------------------------------------------------------------
    Private Const MAX_RETRY_COUNT As Integer = 3 ' Max times to try to reopen usbxKeypad Hub
    Private ReopenRetryCount As Integer = MAX_RETRY_COUNT ' this is the count to retry opening the
    'comport 
    Private WaitReceiveMessage As AutoResetEvent
    Private WaitAcknowledge As Boolean
    '----------------------------------------------------------------------------------------
#End Region

    Private _SequenceNum As Integer = 119

    Public Property Port() As Integer
        Get
            Return COMPort
        End Get
        Set(ByVal Value As Integer)
            COMPort = Value
        End Set
    End Property

#Region " Properties "

    '*************************************************************************************************
    '*************************************************************************************************
    ' Checks to see if generic_keypad[addr] has been "assigned" or "allocated" yet.
    ' Return true if the generic_keypad is present or false otherwise
    '*************************************************************************************************
    '*************************************************************************************************
    Default Public ReadOnly Property IsZoneAssigned(ByVal KeypadID As Integer) As Boolean
        Get
            ' IDs outside 1 to 6 never count as assigned.
            If (KeypadID > 0 And KeypadID <= MAX_KEYPAD_ID) Then
                If Not _Zones(KeypadID - 1) = -1 Then  ' zone 0 is a valid zone.  -1 is invalid
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property Firmware() As String
        Get
            Return USBxFirmwareVersion
        End Get
    End Property

    Public Property Zone(ByVal KeypadID As Integer) As Integer
        Get
            If (KeypadID > 0 And KeypadID <= MAX_KEYPAD_ID) Then
                Return _Zones(KeypadID - 1)
            End If
            ' Out-of-range IDs read as -1, the same marker used for an unassigned zone.
            Return -1
        End Get
        Set(ByVal value As Integer)
            If (KeypadID > 0 And KeypadID <= MAX_KEYPAD_ID) Then
                _Zones(KeypadID - 1) = value
                If KeypadPresent(KeypadID) Then
                    ' Keeps an existing KeypadDevice in step with the stored zone.
                    Keypads(KeypadID).ZoneID = value
                End If
            End If
        End Set
    End Property


    Public Property Keypads(ByVal KeypadID As Integer) As KeypadDevice
        Get
            If (KeypadID > 0 And KeypadID <= MAX_KEYPAD_ID) Then
                Return _Keypads(KeypadID - 1)
            End If
            Return Nothing
        End Get
        Set(ByVal value As KeypadDevice)
            If (KeypadID > 0 And KeypadID <= MAX_KEYPAD_ID) Then
                _Keypads(KeypadID - 1) = value
            End If
        End Set
    End Property

    '* Checks to see if a keypad object with KeypadID is present
    '* Return true if the generic_keypad is present or false otherwise
    Public ReadOnly Property KeypadPresent(ByVal KeypadID As Integer) As Boolean
        Get
            If (KeypadID > 0 And KeypadID <= MAX_KEYPAD_ID) Then
                If Keypads(KeypadID) IsNot Nothing Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property USBxID() As Integer
        Get
            Return USBxSerialNo
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Any previous port is closed first, which blocks for 3 seconds if one existed. Failures
    ''' are swallowed, and Status shows the outcome.
    ''' </summary>
    Public Sub Open()
        Try
            Close()
            ' This is set before opening so that if OpenSerialPort throws, the swallowed
            ' exception leaves the hub marked for reopening rather than Closed, which Close
            ' has just set.
            Status = USBxStatusEnum.ReOpenRequired
            SerialPort = My.Computer.Ports.OpenSerialPort(Devices.SerialInterface.DotNetSerialPort.PortName(COMPort), _
                                                    USBxBaudRate, _
                                                    Parity.None, 8, StopBits.One)
            If Not SerialPort Is Nothing Then
                StartThreads()
                ' The received bytes are read on the receive thread (ProcessReceiveMessageQueue).
                AddHandler SerialPort.ErrorReceived, AddressOf RxExceptionHandler
                If SerialPort.IsOpen Then
                    ' Serial port opened
                    ReopenRetryCount = MAX_RETRY_COUNT
                    If ConfigurationManager.AppSettings("EnableKeypadLog") IsNot Nothing _
                        AndAlso CBool(ConfigurationManager.AppSettings("EnableKeypadLog")) Then

                        Try
                            ' The log is overwritten on each open. A failure to create it is
                            ' ignored, and logging stays off.
                            KpLogFS = New StreamWriter(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Keypad.log", False, System.Text.Encoding.Default)
                            If KpLogFS IsNot Nothing Then
                                ' ProcessMessageEvent is Shared, so with more than one hub
                                ' logging, each logging instance receives the traffic of every
                                ' hub.
                                AddHandler ProcessMessageEvent, AddressOf LogMessage
                            End If
                        Catch ex As Exception

                        End Try
                    End If

                    Status = USBxStatusEnum.Open
                    ' Discards commands and replies left over from the previous session before
                    ' the keypads are reopened and reset.
                    RemoveAllKeypadMessagesFromQueue(True, True)
                    Dim i As Integer
                    For i = 1 To MAX_KEYPAD_ID
                        If KeypadPresent(i) Then
                            Keypads(i).Open(Zone(i))
                        End If
                    Next

                    ' The info request's reply drives serial number registration and zone
                    ' loading on the receive thread.
                    SendResetAllKeypads()
                    SendGetUSBxInfo()
                    Globals.Log("Opened USBxKeypadHub")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Close()

        Try
            If Not SerialPort Is Nothing Then
                'CTinterface closes Keypads first before closing USBXKeypadHub
                'So unless Keypads Close within 100 ms, its hard to cleanly close them
                'from the hub here
                ' If Keypad log file is open, close it
                If Not KpLogFS Is Nothing Then
                    RemoveHandler ProcessMessageEvent, AddressOf LogMessage
                    KpLogFS.Flush()
                    KpLogFS.Close()
                    KpLogFS = Nothing
                End If
                '
                Dim i As Integer
                For i = 1 To MAX_KEYPAD_ID
                    If KeypadPresent(i) Then
                        Keypads(i).Close()
                    End If
                Next

                ' Special case for USBxHub because CTkeypadinterface stops
                ' keypads before the USBxHUb is closed, causing the 
                ' receivemessagethread to get stuck. So to avoid that
                ' Sleep for 3 seconds to let keypadthreads close gracefully
                Thread.Sleep(3000)
                StopThreads()
                RemoveHandler SerialPort.ErrorReceived, AddressOf RxExceptionHandler
                SerialPort.Close()
            End If
        Catch ex As Exception
            Globals.Log("Error in USBxKeypadhub.Close(): " & ex.ToString)
        Finally
            ' Status ends as Closed even when closing fails.
            Status = USBxStatusEnum.Closed
            Globals.Log("Closed USBxKeypadHub")
        End Try
    End Sub

    Public Sub StartThreads()
        Closing = False
        ReceiveMessageThread = New Thread(AddressOf ProcessReceiveMessageQueue)
        ReceiveMessageThread.Name = "USBx Receive Message Thread"
        ReceiveMessageThread.Start()
        ' WaitReceiveMessage is created at the start of the new thread, and SendCommand and
        ' RxByteHandler call Set on it. This pause gives the thread a chance to create it
        ' before Open sends the reset and info commands.
        Thread.Sleep(10)
    End Sub

    Private Sub StopThreads()
        Closing = True
        Globals.Log("Closing ReceiveMessageThread in USBxKeypadHub.StopThreads")
        If Not ReceiveMessageThread Is Nothing Then
            Try
                Dim i As Integer
                ' Checks up to 11 times, 20 ms apart, for the loop to notice Closing before
                ' aborting it.
                For i = 0 To 10
                    If ReceiveMessageThread.IsAlive = False Then Exit For
                    Thread.Sleep(20)
                Next
                If ReceiveMessageThread.IsAlive Then
                    ReceiveMessageThread.Abort()
                    ReceiveMessageThread.Join(100)
                End If
            Catch ex As Exception
                Globals.Log("Exception in USBxKeypadHub.StopThreads(): " & ex.ToString)
            Finally
                ReceiveMessageThread = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only traces the timeout; nothing is resent and no keypad is removed here.
    ''' </summary>
    Private Sub CommandTimeoutEventHandler(ByVal KpID As Integer)
        Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Keypad timed out.  KeypadID:" & KpID)
    End Sub

    Private Sub RemoveAllKeypadMessagesFromQueue(ByVal SendQueue As Boolean, ByVal ReceiveQueue As Boolean)
        If ReceiveQueue Then
            SyncLock ReceiveMessageQueue.SyncRoot
                ReceiveMessageQueue.Clear()
            End SyncLock
        End If

        If SendQueue Then
            USBxSendQueues.ClearCommandQueue()
        End If
    End Sub

    Private Sub RemoveSpecificKeypadMessagesFromQueue( _
            ByVal KeypadID As Integer, _
            ByVal SendQueue As Boolean, ByVal ReceiveQueue As Boolean)

        Dim mQ As New Queue
        If ReceiveQueue Then

            ' put all the keypad messages back in the queue except the ones for the keypad ID
            Dim q As KeypadMessage
            ' The queue is drained under the lock and refilled one message at a time, so
            ' messages arriving meanwhile end up ahead of the kept ones.
            SyncLock ReceiveMessageQueue.SyncRoot
                While (ReceiveMessageQueue.Count > 0)
                    mQ.Enqueue(ReceiveMessageQueue.Dequeue())
                End While
            End SyncLock

            ' Data(2) is the keypad ID; messages for other keypads are kept in their original
            ' order.
            While (mQ.Count > 0)
                q = CType(mQ.Dequeue(), KeypadMessage)
                ' put message back in the queue, if it was not for the keypad;
                If (q.Data(2) <> KeypadID) Then
                    ' put message back in the queue, if it was not for the keypad;
                    ' because a KpID can have multile responses. 
                    '
                    SyncLock ReceiveMessageQueue.SyncRoot
                        ReceiveMessageQueue.Enqueue(q)
                    End SyncLock
                End If
            End While
        End If

        If (SendQueue) Then
            USBxSendQueues.ClearCommandQueue(KeypadID)
        End If
    End Sub

    ' Log send and receive messages, debug only
    ' Log messages onto a file
    Private Sub LogMessage(ByVal RxMessage As Boolean, ByVal Message As KeypadMessage)
        Try
            If KpLogFS IsNot Nothing Then
                Dim i As Integer
                Dim sb as New StringBuilder
                ' Each line holds the timer value, True for received or False for sent, then
                ' every byte in decimal, all comma separated.
                sb.Append(Message.RxOrTxTimer)
                sb.Append(",")
                sb.Append(RxMessage)
                For i = 0 To Message.Size - 1
                    sb.Append(",")
                    sb.Append(Message.Data(i))
                Next
                KpLogFS.WriteLine(sb)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the input is rejected; otherwise returns the message it has already
    ''' queued.
    ''' </summary>
    Public Function CreateKeypadMessage(ByVal KeypadID As Byte, ByVal Command As KeypadCommandEnum, _
        ByVal Data As Byte(), ByVal Offset As Integer, ByVal Size As Integer, _
        Optional ByVal CommandTimeout As Integer = DEFAULT_COMMAND_TIMEOUT) As KeypadMessage

        If ((KeypadID < 0) Or (KeypadID > MAX_KEYPAD_ID)) And _
            KeypadID <> USBX_KEYPAD_ID Then
            Return Nothing
        End If

        If Command < 0 _
            And Command <= 30 Then
            Return Nothing
        End If

        ' 57 payload bytes plus the 6 header bytes and the PEC make 64. A larger payload
        ' returns Nothing and nothing is queued.
        If Size > MAX_BUFFER_SIZE Then
            Return Nothing
        End If

        Dim KpMsg As KeypadMessage = KpMessageQueue.AllocKeypadMessage(Nothing, 0)
        KpMsg.Data(0) = 0
        KpMsg.Data(1) = 0
        KpMsg.Data(2) = KeypadID
        KpMsg.Data(3) = CByte(Command)
        KpMsg.Data(4) = CByte(_SequenceNum)
        ' This is a 7-bit counter shared by all outgoing commands; 127 + 1 wraps to 0.
        _SequenceNum = (_SequenceNum + 1) And &H7F ' mod 128
        ' Counts the payload plus the PEC byte but not the header, so the PEC always sits at
        ' index 5 + count.
        KpMsg.Data(5) = CByte(Size + 1)

        If Size > 0 Then
            Array.Copy(Data, Offset, KpMsg.Data, 6, Size)
        End If

        ' The PEC is computed while bytes 0 and 1 are still 0, and the start bytes are written
        ' only afterwards, so they are never part of the checksum input. Example: for Size 4
        ' the PEC covers bytes 0 to 9, is stored at index 10, and the frame is 11 bytes.
        KpMsg.Data(6 + Size) = GetPEC(KpMsg.Data, 6 + Size)
        KpMsg.Data(0) = SOFB1
        KpMsg.Data(1) = SOFB2
        KpMsg.Size = 6 + Size + 1
        SendCommand(KpMsg)
        Return KpMsg
    End Function

    Public Sub RemoveAllDrawingCommandsFromQueue(ByVal KeypadID As Integer)
        USBxSendQueues.RemoveAllDrawingCommandsFromQueue(KeypadID)
    End Sub

    ''' <summary>
    ''' Only queues the message and wakes the receive thread, which performs the actual write.
    ''' </summary>
    Public Sub SendCommand(ByVal kpMsg As KeypadMessage)
        USBxSendQueues.QueueCommand(kpMsg)
        WaitReceiveMessage.Set()
    End Sub

#End Region

#Region " Thread for processing received messages "

    Private Sub ProcessReceiveMessageQueue()
        Dim msg As KeypadMessage
        WaitReceiveMessage = New AutoResetEvent(False)
        Do
            Try
                ' One loop both receives and sends. Queued commands are written only when no
                ' received message is waiting, so replies are handled first. Each pass handles
                ' at most one received message, then waits up to 20 ms unless signalled and
                ' reads what came in on the port.
                If ReceiveMessageQueue.Count > 0 Then
                    SyncLock ReceiveMessageQueue.SyncRoot
                        msg = CType(ReceiveMessageQueue.Dequeue, KeypadMessage)
                    End SyncLock
                    RaiseEvent ProcessMessageEvent(True, msg)
                    Dim kpEvent = New KeypadDeviceEventArgs
                    Dim Seq_Num As Byte = msg.Data(4)
                    kpEvent.ID = msg.Data(2) ' Keypad ID
                    ' Every received message is offered as a possible acknowledgement before
                    ' its command is dispatched.
                    USBxSendQueues.ProcessCommandAcknowledge(msg)
                    Select Case msg.Data(3)
                        Case KeypadCommandEnum.DORDALIX_COMMAND_NEXT_PACKET
                            ' I think the way to acknowledge a data packet is by sending the next packet.....

                            '// Keypadhub is asking for the next data packet; do not ack this message
                            '// Ack the previous Data_Packet, by sending this one; so do not send an ack;  Close Enough!!!!'
                            If (msg.Data(6) <> 0) Then
                                ' When Data(6) is nonzero, the head of this keypad's send
                                ' queue is written straight to the port rather than through
                                ' GetNextCommand.
                                Dim qMsg As KeypadMessage = USBxSendQueues.PeekQueue(kpEvent.ID)
                                If Not qMsg Is Nothing Then
                                    SerialPort.Write(qMsg.Data, 0, qMsg.Size)
                                End If
                            End If

                            If msg.Data(7) = 1 Then ' message refers to screen data
                                kpEvent.Type = KeypadDeviceEventEnum.Refresh
                                kpEvent.RefreshLCD = True ' Pay attention to this
                                RaiseEvent KeypadEvent(Me, kpEvent)
                            End If
                            Exit Select
                        Case KeypadCommandEnum.DORDALIX_COMMAND_ADD_KEYPAD
                            AddKeypad(msg.Data(2)) ' addkeypad(KeypadID)
                            Exit Select
                        Case KeypadCommandEnum.DORDALIX_COMMAND_GET_KEYPAD_INFO
                            ' // Ack with KEYPAD_INFO struct
                            kpEvent.Type = KeypadDeviceEventEnum.KeypadInfo
                            kpEvent.KeypadInfo = New KeypadInfo
                            With kpEvent.KeypadInfo
                                ' Reply layout: firmware at 6, build date as 9 ASCII bytes at
                                ' 7 to 15, build time as 8 ASCII bytes at 17 to 24, hardware
                                ' at 30; byte 16 is skipped.
                                .BuildDate = System.Text.Encoding.ASCII.GetString(msg.Data, 7, 9)
                                .BuildTime = System.Text.Encoding.ASCII.GetString(msg.Data, 17, 8)
                                .FirmwareVersion = msg.Data(6) ' firmwareVerion
                                .HardwareVersion = msg.Data(30) ' hardwareVerion
                            End With
                            RaiseEvent KeypadEvent(Me, kpEvent)
                            Exit Select
                        ' Payload: button at 6, press type at 7, repeat rate at 8.
                        Case KeypadCommandEnum.DORDALIX_COMMAND_BUTTON_PRESS
                            ' // Ack BUTTON_PRESS struct
                            kpEvent.Button = CType(msg.Data(6), KeypadDeviceButtonEnum)
                            kpevent.PressType = CType(msg.Data(7), ButtonPressTypeEnum)
                            kpevent.PressRepeatRate = CType(msg.Data(8), RepeatRateEnum)
                            kpEvent.Type = KeypadDeviceEventEnum.ButtonPressEvent
                            RaiseEvent KeypadEvent(Me, kpEvent)
                            Exit Select
                        Case KeypadCommandEnum.DORDALIX_COMMAND_SET_ZONEID
                            ' // ack with no data
                            Exit Select
                        Case KeypadCommandEnum.DORDALIX_COMMAND_REMOVE_KEYPAD
                            ' This is the only received command answered with an explicit
                            ' acknowledgement, which echoes the received sequence number.
                            RemoveKeypad(kpEvent.ID)
                            ' // acknowlege with simple status byte
                            SendAcknowledge(kpEvent.ID, Seq_Num, AcknowledgeStatusEnum.Success)
                            Exit Select
                        Case KeypadCommandEnum.DORDALIX_COMMAND_USBX_INFO_REQUEST
                            USBxFirmwareVersion = msg.Data(6) ' firmwareVerion
                            USBxHardwareVersion = msg.Data(7)
                            ' The serial number is little-endian in bytes 8 to 11, the same
                            ' order SendSetUSBxSerialNo writes. Example: bytes 01 02 00 00
                            ' give 513. A top byte of &H80 or more gives a negative Integer.
                            USBxSerialNo = (CInt(msg.Data(11)) << 24) + (CInt(msg.Data(10)) << 16) + (CInt(msg.Data(9)) << 8) + msg.Data(8)

                            ' If there is no valid serialno, assign one
                            If USBxSerialNo = NO_SERIAL_NUM_ASSIGNED Then
                                ' The newly assigned number is used at once, before the hub
                                ' reports it back.
                                USBxSerialNo = AssignUSBxHubID()
                            End If

                            ' Try and find a Keypad Hub that exists in .SAV file
                            CTKpHub = LanraLorKeypadHub.FindKeypadHubByID(USBxSerialNo)
                            ' if the keypad hubs seriaNum does not exist in .sav file
                            ' it was probably deleted from the setup. In such
                            ' a case add the keypads to the hub and follow the existing
                            ' configuration, else assign keypad hub a new ID that has
                            ' not been used before.
                            If CTKpHub Is Nothing Then
                                ' USBx is not in the .sav file, so create a new one
                                CTKpHub = New LanraLorKeypadHub(Devices.AVMatrixSwitch.CurrentMatrix.Matrix)
                                CTKpHub.HubID.Value = USBxSerialNo
                                CTKpHub.Init()
                            Else
                                Dim i As Integer
                                For i = 1 To MAX_KEYPAD_ID
                                    Dim kp As LanraLorKeypad = CTKpHub.Keypads(i - 1)
                                    ' The Zone setter also updates any KeypadDevice already
                                    ' present, so saved zones take effect on open keypads
                                    ' immediately.
                                    Zone(i) = kp.ZoneID.Value
                                    kp = Nothing
                                Next
                            End If
                            kpEvent.Type = KeypadDeviceEventEnum.USBxAdded
                            kpEvent.USBxID = USBxSerialNo
                            RaiseEvent KeypadEvent(Me, kpEvent)
                            RaiseEvent NotifyUSBxIDEvent(Me)
                            Exit Select
                        Case KeypadCommandEnum.DORDALIX_COMMAND_RESET
                            ' // acknowlege with simple status byte
                            Exit Select
                        Case KeypadCommandEnum.DORDALIX_COMMAND_LCD_PROPERTY
                            kpEvent.Type = KeypadDeviceEventEnum.ScrollEvent
                            If msg.Data(6) = 1 Then
                                kpEvent.RefreshLCD = True
                            End If
                            RaiseEvent KeypadEvent(Me, kpEvent)
                            Exit Select
                        Case KeypadCommandEnum.DORDALIX_COMMAND_CUSTSCR_DYNAMIC_SELECT
                            ' Custom Screen Dynamic Select
                            kpEvent.RefreshLCD = True ' Pay attention to this
                            RaiseEvent KeypadEvent(Me, kpEvent)
                            Exit Select
                    End Select
                    If Not msg Is Nothing Then
                        ' Received messages return to the pool here; messages written in the
                        ' else branch are not freed by this loop.
                        KpMessageQueue.FreeKeypadMessage(msg)
                    End If
                Else
                    Dim m As KeypadMessage = Nothing
                    Do
                        m = USBxSendQueues.GetNextCommand()
                        If m IsNot Nothing Then
                            RaiseEvent ProcessMessageEvent(False, m)
                            ' Write to the keypadHub here directly
                            SerialPort.Write(m.Data, 0, m.Size)
                        End If
                    Loop While m IsNot Nothing
                End If
                WaitReceiveMessage.WaitOne(20, False)
                ' Mono's SerialPort raises no DataReceived event, so the bytes that came in are
                ' read here, on this thread.
                RxByteHandler(SerialPort, Nothing)
            Catch ex As Exception
                ' The loop keeps running after an error; only Status records that a reopen is
                ' needed.
                Status = USBxStatusEnum.ReOpenRequired
                Globals.Log("Exception in ProcessReceiveMessageQueue(): " & ex.Message)
            End Try
        Loop While Not Closing
    End Sub

#End Region

#Region " Receive Byte While openning Serial connection to the keypad hub "

    Private Enum MessageFormatEnum
        SOF_Byte1 = 0
        SOF_Byte2
        KEYPAD_NUM
        COMMAND
        SEQ_NUM
        NUM_BYTES
        DATA
        PEC
        COMPLETE
        LAST
    End Enum

    Private Sub RxByteHandler(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)
        Dim tempRxBuffer() As Byte
        ' These buffers and counters are Static, so a frame split across several reads is
        ' still reassembled. The parse state survives between calls and also across
        ' Close and Open.
        Static RxBuff(64) As Byte
        Static RxState As MessageFormatEnum = MessageFormatEnum.SOF_Byte1
        Dim i, j As Integer
        Dim b As Byte
        Static ndx As Integer
        Static TotalBytesRead As Integer
        Dim NewMessage As KeypadMessage

        ReDim tempRxBuffer(64)

        Try
            If SerialPort.BytesToRead > 0 Then
                ' max of buffer size - 1
                i = SerialPort.Read(tempRxBuffer, 0, Math.Min(SerialPort.BytesToRead, 63))
                TotalBytesRead += i
                For j = 0 To (i - 1)
                    b = tempRxBuffer(j)
                    Select Case RxState
                        Case MessageFormatEnum.SOF_Byte1
                            If b = SOFB1 Then
                                ' RxBuff(0) and RxBuff(1) hold 0 rather than the start bytes.
                                ' This matches how frames are checksummed on send, where bytes
                                ' 0 and 1 are zero when the PEC is taken.
                                RxBuff(0) = 0
                                RxState = MessageFormatEnum.SOF_Byte2
                            End If
                        Case MessageFormatEnum.SOF_Byte2
                            If b = SOFB2 Then
                                RxBuff(1) = 0
                                RxState = MessageFormatEnum.KEYPAD_NUM
                            Else
                                RxState = MessageFormatEnum.SOF_Byte1
                            End If
                        Case MessageFormatEnum.KEYPAD_NUM
                            ' Only keypads 1 to 6 and the hub ID are accepted. Any other byte
                            ' drops the frame and returns to hunting for the first start byte.
                            If (b > 0 And b <= MAX_KEYPAD_ID) _
                                        Or b = USBX_KEYPAD_ID Then
                                RxBuff(2) = b
                                RxState = MessageFormatEnum.COMMAND
                            Else
                                RxState = MessageFormatEnum.SOF_Byte1
                            End If
                        Case MessageFormatEnum.COMMAND
                            If (b >= 0 And _
                                        b <= 30) Then
                                RxBuff(3) = b
                                RxState = MessageFormatEnum.SEQ_NUM
                            Else
                                RxState = MessageFormatEnum.SOF_Byte1
                            End If
                        Case MessageFormatEnum.SEQ_NUM
                            RxBuff(4) = b
                            RxState = MessageFormatEnum.NUM_BYTES
                        Case MessageFormatEnum.NUM_BYTES
                            ' The count covers the data bytes plus the PEC, so 1 means no
                            ' data. The limit of 58 keeps the PEC index at most 6 + 57 = 63,
                            ' inside RxBuff. Example: a count of 3 puts data at 6 and 7 and
                            ' the PEC at 8.
                            If (b > 0 And b <= (64 - 6)) Then
                                RxBuff(5) = b
                                ndx = 0
                                If b = 1 Then
                                    RxState = MessageFormatEnum.PEC
                                Else
                                    RxState = MessageFormatEnum.DATA
                                End If
                            Else
                                RxState = MessageFormatEnum.SOF_Byte1
                            End If
                        Case MessageFormatEnum.DATA
                            RxBuff(ndx + 6) = b
                            ndx += 1
                            ' ndx stops one short of the count because the last counted byte
                            ' is the PEC, which the next state stores.
                            If ndx = (RxBuff(5) - 1) Then
                                RxState = MessageFormatEnum.PEC
                            End If
                        Case MessageFormatEnum.PEC
                            RxBuff(ndx + 6) = b ' The PEC is 1 byte after the data
                            RxState = MessageFormatEnum.SOF_Byte1 ' reset for next message
                            ' SEQ_NUM,Details.Data[5]
                            NewMessage = KpMessageQueue.AllocKeypadMessage(RxBuff, MESSAGE_HDR_SIZE + RxBuff(5) + 1)
                            ' DateTime ticks are 100-nanosecond units.
                            NewMessage.RxOrTxTimer = Now.Ticks 'miliseconds
                            SyncLock ReceiveMessageQueue.SyncRoot
                                ReceiveMessageQueue.Enqueue(NewMessage)
                            End SyncLock
                            WaitReceiveMessage.Set()
                    End Select
                Next
            End If
        Catch ex As Exception
            Status = USBxStatusEnum.ReOpenRequired
            Globals.Log("Exception in RxByteHandler(): " & ex.Message)
        End Try
    End Sub

#End Region

#Region " Message Functions "

    Public Function VerifyPEC(ByVal message As Byte()) As Boolean
        ' Message(5) counts data plus the PEC, so the PEC sits at index 5 + Message(5) and is
        ' checked against all bytes before it. Example: a count of 3 puts the PEC at 8,
        ' covering bytes 0 to 7.
        If (GetPEC(message, MESSAGE_HDR_SIZE + message(5) - 1) = message(MESSAGE_HDR_SIZE + message(5) - 1)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the XOR of the table entries for the first Size bytes of Message. The table is
    ''' Static, so it is built once.
    ''' </summary>
    Public Function GetPEC(ByVal Message As Byte(), ByVal Size As Integer) As Byte

        ' Begin PEC Calculater
        Static pectable() As Byte = New Byte(255) { _
            0, 7, 14, 9, 28, 27, 18, 21, 56, 63, 54, 49, 36, 35, 42, 45, _
            112, 119, 126, 121, 108, 107, 98, 101, 72, 79, 70, 65, 84, 83, 90, 93, _
            224, 231, 238, 233, 252, 251, 242, 245, 216, 223, 214, 209, 196, 195, 202, 205, _
            144, 151, 158, 153, 140, 139, 130, 133, 168, 175, 166, 161, 180, 179, 186, 189, _
            199, 192, 201, 206, 219, 220, 213, 210, 255, 248, 241, 246, 227, 228, 237, 234, _
            183, 176, 185, 190, 171, 172, 165, 162, 143, 136, 129, 134, 147, 148, 157, 154, _
            39, 32, 41, 46, 59, 60, 53, 50, 31, 24, 17, 22, 3, 4, 13, 10, _
            87, 80, 89, 94, 75, 76, 69, 66, 111, 104, 97, 102, 115, 116, 125, 122, _
            137, 142, 135, 128, 149, 146, 155, 156, 177, 182, 191, 184, 173, 170, 163, 164, _
            249, 254, 247, 240, 229, 226, 235, 236, 193, 198, 207, 200, 221, 218, 211, 212, _
            105, 110, 103, 96, 117, 114, 123, 124, 81, 86, 95, 88, 77, 74, 67, 68, _
            25, 30, 23, 16, 5, 2, 11, 12, 33, 38, 47, 40, 61, 58, 51, 52, _
            78, 73, 64, 71, 82, 85, 92, 91, 118, 113, 120, 127, 106, 109, 100, 99, _
            62, 57, 48, 55, 34, 37, 44, 43, 6, 1, 8, 15, 26, 29, 20, 19, _
            174, 169, 160, 167, 178, 181, 188, 187, 150, 145, 152, 159, 138, 141, 132, 131, _
            222, 217, 208, 215, 194, 197, 204, 203, 230, 225, 232, 239, 250, 253, 244, 243}
        ' End PEC Calculator

        Dim result As Byte = 0 ' #define PEC_REMAINDER	0
        Dim i As Integer

        For i = 0 To Size - 1
            result = result Xor pectable(Message(i))
        Next

        Return result
    End Function

#End Region

#Region " Retry open usbxkeypad hub "

    ''' <summary>
    ''' This is a one-shot delay of 5000 ms between a serial error and the next open attempt.
    ''' </summary>
    Private WithEvents RetryTimer As System.Timers.Timer = New System.Timers.Timer(DEFAULT_COMMAND_TIMEOUT * 1000)

    Public Sub RxExceptionHandler(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs)
        Globals.Log("Serial Error in USBxKeypadHub.  Error Type: " & System.Enum.GetName(e.EventType.GetType, e.EventType) & _
                    vbCrLf & "Message: " & e.ToString)

        ' Close blocks at least 3 seconds and sets Status to Closed, so the status is set back
        ' to ReOpenRequired afterwards.
        Close()
        Status = USBxStatusEnum.ReOpenRequired
        ' The budget drops by one per serial error and is restored only by a successful Open.
        ' After three errors without a successful open in between, no further retry is
        ' scheduled.
        If ReopenRetryCount > 0 Then ' can reopen if retry count is greater than zero
            ReopenRetryCount -= 1
            RetryTimer.AutoReset = False
            ' Stopping before starting restarts the full interval if a retry is already
            ' pending.
            RetryTimer.Stop()
            RetryTimer.Start()
        End If
    End Sub

    ' When this sub retries to open the USBxHub it will restart the retry time if it is not successful
    Private Sub RetryTimer_Elapsed(ByVal sender As Object, _
        ByVal e As System.Timers.ElapsedEventArgs) Handles RetryTimer.Elapsed
        ' The number shown is the count before this error's decrement, so the first retry logs
        ' (3).
        Globals.Log("Retrying to open USBxKeypadHub (" & CStr(ReopenRetryCount + 1) & ")")
        Open()
    End Sub

#End Region

#Region " Send Commands to Keypad "


    Public Sub SendGetKeypadInfo(ByVal KeypadID As Integer)
        CreateKeypadMessage(KeypadID, KeypadCommandEnum.DORDALIX_COMMAND_GET_KEYPAD_INFO, _
            Nothing, 0, 0, 5)
    End Sub

    Public Sub SendAcknowledge(ByVal KeypadID As Integer, ByVal SequenceNumber As Integer, _
        ByVal Status As AcknowledgeStatusEnum)
        ' A single Static message is reused for every acknowledgement and written directly to
        ' the port, bypassing both the send queue and the message pool. Within this class it
        ' is called only from the receive thread.
        Static Details As New KeypadMessage
        Details.Data(0) = 0
        Details.Data(1) = 0
        Details.Data(2) = KeypadID
        Details.Data(3) = 6
        Details.Data(4) = SequenceNumber
        ' Count 3 covers the status byte, one zero byte and the PEC. The PEC covers bytes 0 to
        ' 7, and the frame is 9 bytes.
        Details.Data(5) = 3
        Details.Data(6) = Status
        Details.Data(7) = 0
        Details.Data(8) = GetPEC(Details.Data, 8)
        Details.Size = 9
        ' This is logged before the start bytes are filled in, so the log shows 0 in the first
        ' two bytes, as it does for received frames.
        RaiseEvent ProcessMessageEvent(False, Details)
        Details.Data(0) = SOFB1
        Details.Data(1) = SOFB2
        SerialPort.Write(Details.Data, 0, Details.Size)
    End Sub

    Public Sub SendResetKeypad(ByVal KeypadID As Integer)
        CreateKeypadMessage(CByte(KeypadID), KeypadCommandEnum.DORDALIX_COMMAND_RESET, Nothing, 0, 0, 5)
    End Sub

    Public Sub SendResetAllKeypads()
        ' The broadcast reset goes to the hub itself. Each ID from 1 to 6 is then reset
        ' individually, whether or not a keypad is present.
        CreateKeypadMessage(USBX_KEYPAD_ID, KeypadCommandEnum.DORDALIX_COMMAND_RESET_ALL, _
            Nothing, 0, 0, 5)

        System.Threading.Thread.Sleep(20)
        Dim i As Integer
        For i = 1 To MAX_KEYPAD_ID
            SendResetKeypad(i)
        Next
    End Sub

    Public Sub SendFirmwareUpdateRequest(ByVal KeypadID As Integer, ByVal Checksum As Byte)
        Dim data(1) As Byte
        data(0) = Checksum
        CreateKeypadMessage(CByte(KeypadID), KeypadCommandEnum.DORDALIX_COMMAND_UPDATE_FIRMWARE, _
            data, 0, 1, 5)
    End Sub

    Public Sub SendFirmwareBlock(ByVal KeypadID As Integer, _
                                 ByVal FirmwareBlock As Byte(), ByVal Size As Integer)
    End Sub

    '/*************************************************************************************************
    '* Send LCD data to hub, Start of data
    '*************************************************************************************************/
    Public Sub SendLCDDataStart(ByVal KeypadID As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, _
                            ByVal Height As Integer, ByVal Data As Byte(), ByVal Offset As Integer, ByVal Size As Integer)

        ' max buff size = message_size - message_hdr_size - cmd.X,cmd.Y,cmd.Width,cmd.Height size

        Dim KpMsg As KeypadMessage = KpMessageQueue.AllocKeypadMessage(Nothing, 0)
        KpMsg.Data(0) = 0
        KpMsg.Data(1) = 0
        KpMsg.Data(2) = KeypadID
        KpMsg.Data(3) = KeypadCommandEnum.DORDALIX_COMMAND_LCD_START_DATA
        KpMsg.Data(4) = _SequenceNum
        _SequenceNum = (_SequenceNum + 1) Mod &H7F ' 127
        ' The count covers X, Y, Width, Height and the PEC. Example: for Size 10 the count is
        ' 15, the PEC is at index 20, and the frame is 21 bytes.
        KpMsg.Data(5) = (Size + 5) ' 5 for the X,Y,Width, and Height
        ' Visual Basic checks implicit narrowing to Byte by default, so values outside 0 to
        ' 255 raise OverflowException.
        KpMsg.Data(6) = X
        KpMsg.Data(7) = Y
        KpMsg.Data(8) = Width
        KpMsg.Data(9) = Height

        If Size > 0 Then
            Array.Copy(Data, Offset, KpMsg.Data, 10, Size)
        End If

        KpMsg.Data(10 + Size) = GetPEC(KpMsg.Data, 10 + Size)
        KpMsg.Data(0) = SOFB1
        KpMsg.Data(1) = SOFB2
        KpMsg.Size = 6 + Size + 5
        SendCommand(KpMsg)

    End Sub

    '/*************************************************************************************************
    '* Send scroll line info
    '*************************************************************************************************/
    Public Sub SendLCDScroll(ByVal KeypadID As Integer, ByVal Interval As Integer, _
                    ByVal Width As Integer, ByVal Enabled As Boolean)

        Dim Data(3) As Byte
        Data(0) = Interval
        Data(1) = Width
        If Enabled = True Then
            Data(2) = 1
        Else
            Data(2) = 0
        End If

        CreateKeypadMessage(CByte(KeypadID), KeypadCommandEnum.DORDALIX_COMMAND_LCD_SCROLL, _
            Data, 0, 3, 5)
    End Sub

    '/*************************************************************************************************
    '* Send buffer of data to hub for scroll line
    '*************************************************************************************************/
    Public Sub SendLCDScrollData(ByVal KeypadID As Integer, ByVal Data As Byte(), ByVal Size As Integer)
        CreateKeypadMessage(CByte(KeypadID), KeypadCommandEnum.DORDALIX_COMMAND_LCD_SCROLL_BUFFER, _
            Data, 0, Size, 5)
    End Sub

    '/*************************************************************************************************
    '* Clear an area of the LCD 
    '*************************************************************************************************/
    Public Sub SendLCDClear(ByVal keypadID As Integer, ByVal X As Integer, ByVal Y As Integer, _
            ByVal Width As Integer, ByVal Height As Integer)
        Dim Data(4) As Byte
        Data(0) = X
        Data(1) = Y
        Data(2) = Width
        Data(3) = Height
        CreateKeypadMessage(CByte(keypadID), KeypadCommandEnum.DORDALIX_COMMAND_LCD_CLEAR, _
            Data, 0, 4, 5)
    End Sub

    '/*************************************************************************************************
    '* Invert an area of the LCD 
    '*************************************************************************************************/
    Public Sub SendLCDInvert(ByVal keypadID As Integer, ByVal X As Integer, ByVal Y As Integer, _
            ByVal Width As Integer, ByVal Height As Integer)
        Dim Data(4) As Byte
        Data(0) = X
        Data(1) = Y
        Data(2) = Width
        Data(3) = Height
        CreateKeypadMessage(CByte(keypadID), KeypadCommandEnum.DORDALIX_COMMAND_LCD_SELECT, _
            Data, 0, 4, 5)
    End Sub


    '/*************************************************************************************************
    '* Power a zone on or off
    '*************************************************************************************************/
    Public Sub SendPower(ByVal keypadID As Integer, ByVal PowerOn As Boolean)
        Dim Data(1) As Byte
        If PowerOn = True Then
            Data(0) = 1
        Else
            Data(0) = 0
        End If
        CreateKeypadMessage(CByte(keypadID), KeypadCommandEnum.DORDALIX_COMMAND_ZONE_POWER, _
            Data, 0, 1, 5)
    End Sub

    ' This function is called when a new keypad connects to the hub
    ' the first time that USBxInfo is called. What happens is that
    ' the USBX tries to return its last known serialnum (when the hub
    ' previously collected info, an eeprom in the keypad hub stores
    ' the info). Presumably there is a new keypad Hub and we assign
    ' a serial number it to it using this function.

    ' the next getKeypad info on the keypadhub will then actually
    ' return the newly assigned ID. 
    Public Sub SendGetUSBxInfo()
        ' With no data the offset is never used, since nothing is copied when Size is 0.
        CreateKeypadMessage(USBX_KEYPAD_ID, KeypadCommandEnum.DORDALIX_COMMAND_USBX_INFO_REQUEST, _
            Nothing, 5, 0, 5) ' since this is a MANAGEMENT_CMD timeout should be 5 for now
    End Sub

    Public Function AssignUSBxHubID() As Integer
        Dim NextHubID As Integer = ConfigureCTKeypads.GetNextAvailableHubID
        SendSetUSBxSerialNo(NextHubID)
        'Do Not Add Keypad Hub here
        Return NextHubID
    End Function

    Public Sub SendSetUSBxSerialNo(ByVal SerialNumber As UInt32)
        Dim Data(4) As Byte
        ' Bytes go out little-endian, matching how the info reply is parsed. Example:
        ' &H01020304 is sent as 04 03 02 01. The shift binds tighter than And here.
        Data(0) = CByte(SerialNumber And &HFF)
        Data(1) = CByte(SerialNumber >> 8 And &HFF)
        Data(2) = CByte(SerialNumber >> 16 And &HFF)
        Data(3) = CByte(SerialNumber >> 24 And &HFF)
        CreateKeypadMessage(CByte(USBX_KEYPAD_ID), KeypadCommandEnum.DORDALIX_COMMAND_SET_USBX_SERIAL_NUMBER, _
            Data, 0, 4, 5)
    End Sub

#End Region

#Region " Add Keypad to Keypad Object Array "

    Public Sub AddKeypad(ByVal KeypadID As Integer)
        If Not KeypadPresent(KeypadID) Then
            Keypads(KeypadID) = New KeypadDevice(Me, CT, KeypadID)
            ' Me(KeypadID) is the default property IsZoneAssigned.
            If Not Me(KeypadID) Then ' zone id not assigned
                If KeypadID <= CT.GetSystemInfo.NumberOfZones Then ' keypadid within number of zones
                    ' The default mapping sends keypad N to zone N-1, but only while N does
                    ' not exceed the system's zone count.
                    Zone(KeypadID) = KeypadID - 1
                    Keypads(KeypadID).ZoneID = KeypadID - 1
                End If
            End If
            ' if zone id is assigned for given keypad, then open keypad
            If Me(KeypadID) Then
                Keypads(KeypadID).Open(Zone(KeypadID))
            End If
        Else
            ' A keypad that announces itself again is not recreated; only PowerKeypad is
            ' called.
            Keypads(KeypadID).PowerKeypad(CT(Zone(KeypadID)))
        End If
    End Sub

    Public Sub RemoveKeypad(ByVal KeypadID As Integer)
        If KeypadPresent(KeypadID) = True Then
            ' The keypad is closed before its reference is dropped.
            Keypads(KeypadID).Close()
            Keypads(KeypadID) = Nothing
        End If
    End Sub

#End Region

End Class
