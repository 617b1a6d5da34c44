Imports System
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports ApplicationGlobals
Imports System.Configuration

''' <summary>
''' Serves one TCP client at a time. Incoming bytes are framed into commands between
''' StartCommandChar and EndCommandChar, and replies queued by SendMessage are sent by a separate
''' thread.
''' </summary>
Public Class SerialOverEtherInterface
    Inherits CommInterface

    ''' <summary>
    ''' Pause in milliseconds after each pass of the send loop. A configured value of 0 falls back
    ''' to 50.
    ''' </summary>
    Private _MessageDelay As Integer = 50
    Private PortNumber As Integer = 23
    Private SendMessageThread As Thread
    Private ListenerThread As Thread
    ''' <summary>
    ''' Enqueue and Dequeue are both done under SyncRoot, so the caller of SendMessage and the send
    ''' thread never change the queue at the same time.
    ''' </summary>
    Private SendMessageQueue As Queue = Queue.Synchronized(New Queue)
    Private ReceiveMessageQueue As Queue = Queue.Synchronized(New Queue)


    ''' <summary>
    ''' Set by the listener thread for the current client and read by the send thread and
    ''' SendMessage. It keeps the last socket after that client goes away, so Connected is checked
    ''' before each use.
    ''' </summary>
    Private ClientSocket As Socket
    Private server As TcpListener = Nothing
    ''' <summary>
    ''' Set by Close. The send loop and the listener's per-client loop both test it to stop.
    ''' </summary>
    Private Closing As Boolean = False
    Private SocketSendTimeout As Integer = 1000

    Private Const StartCommandChar As Byte = &H21    'Start of header
    Private Const EndCommandChar As Byte = &HD  'End of header + packet
    Private Const EndSerialOverIPSession As Byte = &H4 'End of SerialOverIP Session

    ''' <summary>
    ''' Each setting is optional and parsed with CInt. A value that can't be parsed throws; the
    ''' exception is caught here and logged, and the log is closed, leaving any later settings at
    ''' their defaults.
    ''' </summary>
    Sub New()
        Try
            If Not ConfigurationManager.AppSettings("CSISocketsPort") Is Nothing Then _
                PortNumber = CInt(ConfigurationManager.AppSettings("CSISocketsPort"))
            If Not ConfigurationManager.AppSettings("CSIMessageDelay") Is Nothing Then _
                _MessageDelay = CInt(ConfigurationManager.AppSettings("CSIMessageDelay"))
            If Not ConfigurationManager.AppSettings("CSISocketTimeout") Is Nothing Then _
                SocketSendTimeout = CInt(ConfigurationManager.AppSettings("CSISocketTimeout"))

            WriteLog("Serial Over Ethernet Configuration")
            WriteLog("----------------------------------")
            WriteLog("Sockets Port: " + CStr(PortNumber))
            WriteLog("Send Timeout (in MS): " + CStr(SocketSendTimeout))
            WriteLog("")
        Catch ex As Exception
            WriteLog(ex.ToString())
            CloseLog()
        End Try
    End Sub

    Public Overrides Sub Close()
        ' Set first so both worker loops can see it and end on their own during the waits below.
        Closing = True

        Globals.Log("Closing Serial Over Ethernet")
        Globals.Log("Closing Socket")
        If server IsNot Nothing Then
            Try
                ' Stopping the listener makes a pending AcceptSocket throw a SocketException,
                ' which ends ListenForConnection.
                server.Stop()
            Catch ex As Exception
            End Try
        End If

        Globals.Log("Closing Send Thread in Serial Over Ethernet")
        Try
            ' Gives the thread up to 11 checks 20 ms apart, about 220 ms, to finish by itself
            ' before it is aborted.
            For i As Integer = 0 To 10
                If Not SendMessageThread.IsAlive Then Exit For
                Thread.Sleep(20)
            Next
            If SendMessageThread.IsAlive Then
                SendMessageThread.Abort()
                SendMessageThread.Join(100)
            End If
        Catch ex As Exception
            Globals.Log("Exception in SerialOverEthernetInterface.Close().SendMessageThread: " + ex.ToString())
        Finally
            SendMessageThread = Nothing
        End Try

        Try
            For i As Integer = 0 To 10
                If Not ListenerThread.IsAlive Then Exit For
                Thread.Sleep(20)
            Next
            If ListenerThread.IsAlive Then
                ListenerThread.Abort()
                ListenerThread.Join(100)
            End If
        Catch ex As Exception
            Globals.Log("Exception in SerialOverEthernetInterface.Close().ListenerThread: " + ex.ToString())
        Finally
            ListenerThread = Nothing
        End Try

        ' Closed only after both threads are stopped, since both write to the log.
        CloseLog()
        Globals.Log("Closed Serial Over Ethernet")
    End Sub

    Public Overrides Function Open() As Boolean
        SendMessageThread = New Thread(AddressOf ProcessSendMessageQueue)
        SendMessageThread.Name = "CSI Send Message Thread"
        SendMessageThread.Start()
        System.Threading.Thread.Sleep(10)

        ListenerThread = New Thread(AddressOf ListenForConnection)
        ListenerThread.Name = "CSI Receive Message Thread"
        ListenerThread.Start()
        System.Threading.Thread.Sleep(10)

        ' Returns True without waiting for the listener to bind, so a port already in use shows up
        ' only as a logged SocketException.
        Return True
    End Function

    Public Sub ListenForConnection()

        Try
            Dim serverResponse As Byte()
            Dim bytesReceived As Integer
            Try
                ' IPAddress.Any accepts connections on every local interface.
                server = New TcpListener(IPAddress.Any, PortNumber)
                server.Start()

                While (True)
                    WriteLog("Waiting for a connection")
                    ' Blocks until a client connects. That client is served until its connection
                    ' ends, then the loop waits for the next one.
                    ClientSocket = server.AcceptSocket()
                    WriteLog("Connected with " + ClientSocket.RemoteEndPoint.ToString())
                    Dim ClosedConnection As Boolean = False
                    Do
                        Try
                            If ClientSocket.Connected() Then
                                If ClientSocket.Available > 0 Then
                                    ' Visual Basic array bounds are inclusive, so this holds
                                    ' Available + 1 bytes. Only the count that Receive returns is
                                    ' parsed.
                                    serverResponse = New [Byte](ClientSocket.Available) {}
                                    bytesReceived = ClientSocket.Receive(serverResponse, serverResponse.Length, 0)
                                    Dim Index As Integer
                                    For Index = 0 To bytesReceived - 1
                                        ' ProcessNextByte returns False on the end-of-session
                                        ' byte, which drops the client; the remaining bytes of
                                        ' this read are not parsed.
                                        If Not ProcessNextByte(serverResponse(Index)) Then
                                            ClientSocket.Close()
                                            WriteLog("Closed Connection")
                                            ClosedConnection = True
                                            Exit For
                                        End If
                                    Next Index
                                Else
                                    ' Polls every 100 ms while no data is waiting, so Closing is
                                    ' noticed within about that time.
                                    System.Threading.Thread.Sleep(100)
                                End If
                            Else
                                ClientSocket.Close()
                                WriteLog("Closed Connection")
                                ClosedConnection = True
                            End If

                        Catch ex As SocketException
                            WriteLog("SocketException: " + ex.ToString())
                            ClientSocket.Close()
                            WriteLog("Closed Connection")
                            ClosedConnection = True
                        End Try

                    Loop While Not (ClosedConnection Or Closing)
                    If Closing Then
                        ClientSocket.Close()
                        Exit While
                    End If
                End While

            Catch ex As SocketException
                WriteLog("SocketException: " + ex.ToString())
                Exit Sub
            End Try

        Finally
            ' Runs on every way out, including the Exit Sub after a SocketException.
            server.Stop()
        End Try
    End Sub

    Public Sub ProcessReceiveMessageQueue()
        While True
            If ReceiveMessageQueue.Count > 0 Then
                Dim Message As String
                SyncLock ReceiveMessageQueue.SyncRoot
                    Message = CStr(ReceiveMessageQueue.Dequeue())
                End SyncLock
                WriteLog("Received Command: " + Message)
                ReceivedMessage(Message)
            Else
                System.Threading.Thread.Sleep(50)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Builds one command across calls. Bytes before a StartCommandChar are ignored, later bytes
    ''' are stored until EndCommandChar, and the whole frame, both markers included, is decoded as
    ''' ASCII and passed to ReceivedMessage. For example, 0x21, two letters, then 0x0D give a
    ''' four-character message.
    ''' </summary>
    Private Function ProcessNextByte(ByVal RxByte As Byte) As Boolean
        ' Static locals keep a partial command between calls and between socket reads.
        ' Buffer(1024) holds 1025 bytes.
        Static Buffer(1024) As Byte
        Static ByteCounter As Integer = 0

        If RxByte = EndSerialOverIPSession Then
            ByteCounter = 0
            WriteLog("End of session")
            Return False
        End If

        If ByteCounter = 0 Then
            If RxByte = StartCommandChar Then
                Buffer(ByteCounter) = RxByte
                ByteCounter = ByteCounter + 1
            End If

        ElseIf ByteCounter >= Buffer.Length Then
            ' Reached once 1025 bytes are stored with no EndCommandChar. The partial command and
            ' the current byte are dropped.
            ByteCounter = 0
            WriteLog("Buffer Overflow. Review your communications setup")

        ElseIf RxByte = EndCommandChar Then
            Buffer(ByteCounter) = RxByte
            ' ByteCounter + 1 includes the terminator just stored. The message is raised on the
            ' listener thread.
            Dim Message As String = Encoding.ASCII.GetString(Buffer, 0, ByteCounter + 1)
            ByteCounter = 0
            WriteLog("Received Command: " + Message)
            ReceivedMessage(Message)
        Else
            Buffer(ByteCounter) = RxByte
            ByteCounter = ByteCounter + 1
        End If

        Return True
    End Function

    Public Sub ProcessSendMessageQueue()
        Do
            If ClientSocket IsNot Nothing Then
                If ClientSocket.Connected() Then
                    ' At most one message goes out per pass, so with the default 50 ms delay the
                    ' rate is at most about 20 messages a second.
                    If SendMessageQueue.Count > 0 Then
                        Dim Message As String
                        SyncLock SendMessageQueue.SyncRoot
                            Message = CStr(SendMessageQueue.Dequeue())
                        End SyncLock
                        WriteLog("Sent Response: " + Message)
                        Try
                            ClientSocket.SendTimeout = SocketSendTimeout
                            ' ASCII encoding gives one byte per character, so Message.Length
                            ' equals the byte count. A failed send is only logged, and the message
                            ' is not queued again.
                            ClientSocket.Send(Encoding.ASCII.GetBytes(Message), Message.Length, 0)
                        Catch ex As Exception
                            WriteLog("Failed to send response: " + Message)
                        End Try

                    End If
                End If
            End If
            If _MessageDelay <> 0 Then
                Thread.Sleep(_MessageDelay)
            Else
                Thread.Sleep(50)
            End If

        Loop While Not Closing
    End Sub

    Public Overrides Function Type() As CommInterfaceType
        Return CommInterfaceType.SerialOverEthernet
    End Function

    ''' <summary>
    ''' Queues only while a client is connected. Otherwise it falls through, returns the default
    ''' False, and does not keep the message.
    ''' </summary>
    Public Overrides Function SendMessage(ByVal Message As String) As Boolean
        If ClientSocket IsNot Nothing Then
            If ClientSocket.Connected() Then
                SyncLock SendMessageQueue.SyncRoot
                    SendMessageQueue.Enqueue(Message)
                End SyncLock
                Return True
            End If
        End If
    End Function

End Class
