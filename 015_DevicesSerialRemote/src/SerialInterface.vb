' Drives a serial link that frames incoming bytes into commands and sends outgoing messages
' through a background thread. The constructor loads port settings from application configuration.
' Open builds the port from those settings, subscribes to its byte event and starts one send
' thread and one receive thread, and CloseSerialPort undoes this in reverse. RxByteEventHandler
' assembles incoming bytes into '!'-to-CR frames and puts them on ReceiveMessageQueue, which the
' receive thread passes to ReceivedMessage; SendMessage only enqueues, and the send thread writes
' one message per delay. Both threads loop until AppTerminating is set, so StartThreads must clear
' it and StopThreads sets it.
Imports System.Text
Imports System.IO.Ports
Imports Remote
Imports System.Threading
Imports LanraLor
Imports System.Configuration
Imports Devices.SerialInterface

Public Enum CommInterfaceType
    Serial
    SerialOverEthernet
End Enum

Public Class SerialInterface
    Inherits CommInterface

    Private _CommPort As Integer = 1
    Private _BaudRate As Integer = 19200
    Private _DataBits As Integer = 8
    Private _StopBits As StopBits = StopBits.One
    Private _Parity As Parity = Parity.None
    Private _Handshake As Handshake = Handshake.None
    ''' <summary>
    ''' Pause in milliseconds after each send-loop pass. A configured 0 falls back to 50 ms, so
    ''' output is capped at about one message per delay; 50 ms gives roughly 20 messages per second.
    ''' </summary>
    Private _MessageDelay As Integer = 50

    Dim SerialPort As SerialPortBase
    Dim SendMessageThread As Thread
    Dim ReceiveMessageThread As Thread
    Dim SendMessageQueue As Queue = Queue.Synchronized(New Queue)
    Dim ReceiveMessageQueue As Queue = Queue.Synchronized(New Queue)

    Dim AppTerminating As Boolean = False
    Private Const StartCommandChar As Byte = &H21 '!
    Private Const EndCommandChar As Byte = &HD '<CR>

    Public Sub New()
        ' Each setting keeps its default when its key is absent. Text values are matched
        ' case-insensitively, and an unrecognised value also leaves the default. A non-numeric
        ' value makes CInt throw, which skips the remaining keys and the configuration log and
        ' goes to the Catch.
        Try
            ' get configuration settings 
            If Not ConfigurationManager.AppSettings("CSIMessageDelay") Is Nothing Then _MessageDelay = CInt(ConfigurationManager.AppSettings("CSIMessageDelay"))
            If Not ConfigurationManager.AppSettings("CSICommPort") Is Nothing Then _CommPort = CInt(ConfigurationManager.AppSettings("CSICommPort"))
            If Not ConfigurationManager.AppSettings("CSIBaudRate") Is Nothing Then _BaudRate = CInt(ConfigurationManager.AppSettings("CSIBaudRate"))
            If Not ConfigurationManager.AppSettings("CSIDataBits") Is Nothing Then _DataBits = CInt(ConfigurationManager.AppSettings("CSIDataBits"))
            If Not ConfigurationManager.AppSettings("CSIStopBits") Is Nothing Then
                Select Case ConfigurationManager.AppSettings("CSIStopBits").ToLower
                    Case "one"
                        _StopBits = StopBits.One
                    Case "onepointfive"
                        _StopBits = StopBits.OnePointFive
                    Case "two"
                        _StopBits = StopBits.Two
                End Select
            End If
            If Not ConfigurationManager.AppSettings("CSIParity") Is Nothing Then
                Select Case ConfigurationManager.AppSettings("CSIParity").ToLower
                    Case "even"
                        _Parity = Parity.Even
                    Case "mark"
                        _Parity = Parity.Mark
                    Case "none"
                        _Parity = Parity.None
                    Case "odd"
                        _Parity = Parity.Odd
                    Case "space"
                        _Parity = Parity.Space
                End Select
            End If
            If Not ConfigurationManager.AppSettings("CSIHandshake") Is Nothing Then
                Select Case ConfigurationManager.AppSettings("CSIHandshake").ToLower
                    Case "rts"
                        _Handshake = Handshake.RequestToSend
                    Case "none"
                        _Handshake = Handshake.None
                    Case "xonxoff"
                        _Handshake = Handshake.XOnXOff
                End Select
            End If
            WriteLog("Serial Port Configuration")
            WriteLog("-------------------------")
            WriteLog("Comm Port: " & CommPort)
            WriteLog("Baud Rate: " & BaudRate)
            ' Enum values are logged as their numbers, not their names.
            WriteLog("Number of Stop Bits: " & CInt(StopBits))
            WriteLog("Number of Data Bits: " & DataBits)
            WriteLog("Parity: " & CInt(Parity))
            WriteLog("Handshake: " & CInt(HandShake))
            WriteLog("")

        Catch ex As Exception
            WriteLog(ex.ToString)
            CloseLog()
        End Try
    End Sub

    Public Overrides Sub Close()
        CloseSerialPort()
        CloseLog()
    End Sub

    Public Sub CloseSerialPort()
        Try
            If Not SerialPort Is Nothing Then
                ' The handler is detached before the threads stop, so no new frames are queued
                ' during shutdown.
                RemoveHandler SerialPort.RxByte, AddressOf RxByteEventHandler
                StopThreads()
                ' flush the serial port
                If SerialPort.Online Then
                    SerialPort.Flush()
                End If
                SerialPort.Close()
                SerialPort = Nothing
            End If
        Catch ex As Exception
        Finally
            ' Runs even when a step above throws, so a failed close still leaves the object ready
            ' for a fresh Open; the exception itself is discarded.
            SerialPort = Nothing
        End Try
    End Sub

    Public Overrides Function Open() As Boolean
        Try
            If Not SerialPort Is Nothing Then CloseSerialPort()
            ' Port settings are read only here, so changes to DataBits, Parity or StopBits take
            ' effect at the next Open.
            SerialPort = SerialPortBase.GetSerialPort(CommPort, BaudRate, HandShake)
            SerialPort.DataBits = DataBits
            SerialPort.Parity = Parity
            SerialPort.StopBits = StopBits
            If SerialPort.Open() Then
                AddHandler SerialPort.RxByte, AddressOf RxByteEventHandler
                ' The queues are emptied only after a successful open, which drops anything left
                ' from an earlier session before the threads start.
                SendMessageQueue.Clear()
                ReceiveMessageQueue.Clear()
                StartThreads()
                Return True
            End If
        Catch ex As Exception
            If Not SerialPort Is Nothing Then CloseSerialPort()
        End Try
        Return False
    End Function

    Public Sub StartThreads()
        ' Must be cleared first: both loops test the flag only after each pass, so a leftover True
        ' would end each thread after one iteration.
        AppTerminating = False
        ' start the threads
        SendMessageThread = New Thread(AddressOf ProcessSendMessageQueue)
        SendMessageThread.Name = "CSI Send Message Thread"
        SendMessageThread.Start()
        Thread.Sleep(10)
        ReceiveMessageThread = New Thread(AddressOf ProcessReceiveMessageQueue)
        ReceiveMessageThread.Name = "CSI Receive Message Thread"
        ReceiveMessageThread.Start()
        Thread.Sleep(10)
    End Sub

    Public Sub StopThreads()
        AppTerminating = True

        ' close the send message thread
        ApplicationGlobals.Globals.Log("Closing SendMessageThread in SerialInterface.StopThreads")
        If Not SendMessageThread Is Nothing Then
            Try
                ' Polls up to 11 times at 20 ms (about 220 ms) for the loop to notice
                ' AppTerminating, then forces Abort and waits up to 100 ms more. The worst case is
                ' about 320 ms per thread.
                For i As Integer = 0 To 10
                    If Not SendMessageThread.IsAlive Then Exit For
                    Thread.Sleep(20)
                Next
                If SendMessageThread.IsAlive Then
                    SendMessageThread.Abort()
                    SendMessageThread.Join(100)
                End If
            Catch ex As Exception
                ApplicationGlobals.Globals.Log("Exception in SerialInterface.StopThreads(): " & ex.ToString)
            Finally
                SendMessageThread = Nothing
            End Try
        End If

        ' close the receive message thread
        ApplicationGlobals.Globals.Log("Closing ReceiveMessageThread in SerialInterface.StopThreads")
        If Not ReceiveMessageThread Is Nothing Then
            Try
                For i As Integer = 0 To 10
                    If Not ReceiveMessageThread.IsAlive Then Exit For
                    Thread.Sleep(20)
                Next
                If ReceiveMessageThread.IsAlive Then
                    ReceiveMessageThread.Abort()
                    ReceiveMessageThread.Join(100)
                End If
            Catch ex As Exception
                ApplicationGlobals.Globals.Log("Exception in SerialInterface.StopThreads(): " & ex.ToString)
            Finally
                ReceiveMessageThread = Nothing
            End Try
        End If
    End Sub

    Public Sub ProcessSendMessageQueue()
        Dim Message As String

        Do
            ' While the port is offline, messages stay in the queue rather than being dropped.
            If SerialPort.Online Then
                ' if there are messages, send the first message
                If SendMessageQueue.Count > 0 Then
                    SyncLock SendMessageQueue.SyncRoot
                        Message = CStr(SendMessageQueue.Dequeue())
                    End SyncLock
                    WriteLog("Sent Response: " & Message)
                    Try
                        ' ASCII encoding yields one byte per character, so Message.Length equals
                        ' the byte count. On failure the message is logged and dropped, not
                        ' requeued.
                        SerialPort.SendCommand(Encoding.ASCII.GetBytes(Message), Message.Length)
                    Catch ex As Exception
                        WriteLog("Failed to send response: " & Message)
                    End Try
                End If
            End If

            ' wait for a bit to allow commands to queue up
            If _MessageDelay <> 0 Then Thread.Sleep(_MessageDelay) Else Thread.Sleep(50)
        Loop Until AppTerminating
    End Sub

    Public Sub ProcessReceiveMessageQueue()
        Dim Message As String

        Do
            ' if there are messages, process the first message
            If ReceiveMessageQueue.Count > 0 Then
                SyncLock ReceiveMessageQueue.SyncRoot
                    Message = CStr(ReceiveMessageQueue.Dequeue())
                End SyncLock
                WriteLog("Received Command: " & Message)
                ReceivedMessage(Message)
            Else
                Thread.Sleep(50)
            End If
        Loop Until AppTerminating
    End Sub

    ''' <summary>
    ''' Frames a command byte by byte: bytes are ignored until '!', then stored until CR, and the
    ''' whole frame including both delimiters is queued. For input x ! A B CR, x is skipped and
    ''' "!AB" followed by CR is enqueued. A '!' inside a frame is stored as ordinary data.
    ''' </summary>
    Private Sub RxByteEventHandler(ByVal RxByte As Byte)
        ' Static locals keep a partial frame between events for this instance, and neither Close
        ' nor Open resets them. New Byte(512) holds 513 bytes, indexes 0 to 512.
        Static ReceiveBuffer() As Byte = New Byte(512) {}
        Static ReceiveBufferCount As Integer = 0

        If ReceiveBufferCount = 0 Then
            If RxByte = StartCommandChar Then
                ReceiveBuffer(ReceiveBufferCount) = RxByte
                ReceiveBufferCount += 1
            End If
        ElseIf ReceiveBufferCount >= ReceiveBuffer.Length Then
            ReceiveBufferCount = 0
            WriteLog("LanraLor Serial Interface Error: Buffer Overflow. Review your communications setup.")
        ElseIf RxByte = EndCommandChar Then
            ReceiveBuffer(ReceiveBufferCount) = RxByte
            ' The length is ReceiveBufferCount + 1 because the CR was just stored at index
            ' ReceiveBufferCount without incrementing it.
            Dim ReceivedCommand As String = Encoding.ASCII.GetString(ReceiveBuffer, 0, ReceiveBufferCount + 1)
            ReceiveBufferCount = 0
            ' save the command in the queue
            SyncLock ReceiveMessageQueue.SyncRoot
                ReceiveMessageQueue.Enqueue(ReceivedCommand)
            End SyncLock
        Else
            ReceiveBuffer(ReceiveBufferCount) = RxByte
            ReceiveBufferCount += 1
        End If
    End Sub

    ''' <summary>
    ''' True means only that the message was queued while a port object exists. Sending happens
    ''' later on the send thread, and a send failure is not reported back to the caller.
    ''' </summary>
    Public Overrides Function SendMessage(ByVal Message As String) As Boolean
        ' add the command to the queue
        If Not SerialPort Is Nothing Then
            SyncLock SendMessageQueue.SyncRoot
                SendMessageQueue.Enqueue(Message)
            End SyncLock
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Identifies this implementation as a direct serial link rather than serial over Ethernet.
    ''' </summary>
    Public Overrides Function [Type]() As CommInterfaceType
        [Type] = CommInterfaceType.Serial
    End Function

    ''' <summary>
    ''' CommPort, BaudRate and HandShake can only be set through configuration in the constructor.
    ''' </summary>
    Public ReadOnly Property CommPort() As Integer
        Get
            CommPort = _CommPort
        End Get
    End Property

    Public ReadOnly Property BaudRate() As Integer
        Get
            BaudRate = _BaudRate
        End Get
    End Property

    Public Property DataBits() As Integer
        Get
            DataBits = _DataBits
        End Get
        Set(value As Integer)
            _DataBits = value
        End Set
    End Property

    Public Property StopBits() As StopBits
        Get
            StopBits = _StopBits
        End Get
        Set(value As StopBits)
            _StopBits = value
        End Set
    End Property

    Public Property Parity() As Parity
        Get
            Parity = _Parity
        End Get
        Set(value As Parity)
            _Parity = value
        End Set
    End Property

    Public ReadOnly Property HandShake() As Handshake
        Get
            HandShake = _Handshake
        End Get
    End Property
End Class
