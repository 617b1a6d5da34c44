#Region "Imports"
Imports System
Imports System.IO
Imports System.IO.Ports
Imports XMLHelper
Imports ApplicationGlobals.Globals

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Timers

Namespace AudioRenderer
#End Region

    Public Class ASyncReceiveStateInfo

        Public Exstreamer As ExStreamerPlayer
        Public CurrSocket As Socket
        Public BufferSize As Integer
        Public Buffer As Byte()

    End Class

    ''' <summary>
    ''' ExStreamer player
    ''' </summary>
    Public Class ExStreamerPlayer
        Inherits AudioPlayer

#Region "Declarations"

        Private _Name As String
        Private _StreamerSocket As Socket
        Private _CommandSocket As Socket
        Private _TargetEndPoint As IPEndPoint
        Private _TargetIP As IPAddress
        Private _TargetHost As String
        Private _TargetStreamerPort As Integer
        Private _TargetCommandPort As Integer
        Private _StreamSecsCount As Integer
        ''' <summary>
        ''' This holds the byte count from the last file Send in PlaySong.
        ''' </summary>
        Private _StreamByteCount As Integer
        Private _BackgroundTimer As System.Timers.Timer
        Private _PlaySongTime As Integer
        Private _TotalPlaySongTime As Integer

        'Command Socket Receive Data and Match
        Private Const RECEIVE_BUFFER_SIZE As Integer = 1024    'allocate a 1K byte buffer to reeive streamer status reports
        'Create the 6 character sequence to find a match.  It is  < B Y T E >
        Private StringMatch() As Byte = {60, 66, 89, 84, 69, 62}
        Private StringMatchLength As Integer = StringMatch.Length       'String match length

        'ExStreamer Commands
        Private PlayCommand() As Byte = {99, 61, 49, 0}
        ''' <summary>
        ''' Like PlayCommand, each command ends with a 0 byte, the same way SetVolume builds its own
        ''' command.
        ''' </summary>
        Private StopCommand() As Byte = {99, 61, 50, 0}
        Private PauseCommand() As Byte = {99, 61, 51, 0}
        Private FlushBufferCommand() As Byte = {99, 61, 52, 52, 0}

        'Feedback options
        Private ResetFeedback() As Byte = {99, 61, 52, 54, 0}
        Private SendFeedbackInSecs() As Byte = {99, 61, 54, 53, 0}
        Private SendFeedbackInBytes() As Byte = {99, 61, 54, 54, 0}

        Private _LastSongTitle As String
        Private _LastSongFileSize As Integer

#End Region

        ''' <summary>
        ''' Creates a new ExStreamer player instance.
        ''' </summary>
        ''' <param name="Name">Name of Remote Player</param>
        Public Sub New(ByVal Name As String)
            MyBase.New(Name)
            ' One tick per second. _PlaySongTime counts whole seconds, and the timer repeats until
            ' stopped.
            _BackgroundTimer = New System.Timers.Timer(1000)
            AddHandler _BackgroundTimer.Elapsed, AddressOf Me.BackgroundTimer

        End Sub

        ''' <summary>
        ''' Creates a new ExStreamer player instance. 
        ''' </summary>
        ''' <param name="Name">Name of Remote Player</param>
        ''' <param name="TargetIPAddress">IP address of the target device</param>
        Public Sub New(ByVal Name As String, ByVal TargetIPAddress As System.Net.IPAddress)
            MyBase.New(Name)
            _TargetIP = TargetIPAddress
            _BackgroundTimer = New System.Timers.Timer(1000)
            AddHandler _BackgroundTimer.Elapsed, AddressOf Me.BackgroundTimer
            If TargetIPAddress.ToString.CompareTo("0.0.0.0") <> 0 Then
                If Not (Connect(_StreamerSocket, TargetIPAddress, _TargetStreamerPort)) Then
                    glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error: Unable to connect to the Streamer Socket on the Barix Exstreamer at IP Address: " & TargetIPAddress.ToString & " Port: " & _TargetStreamerPort)
                Else
                    ' The command socket is only tried once the streamer socket is up.
                    If Not (Connect(_CommandSocket, TargetIPAddress, _TargetCommandPort)) Then
                        glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error: Unable to connect to the Command Socket on the Barix Exstreamer at IP Address: " & TargetIPAddress.ToString & " Port: " & _TargetCommandPort)
                    End If
                End If
            Else
                glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error: Unable to connect to the Barix Exstreamer at IP Address: " & TargetIPAddress.ToString)
            End If

        End Sub

        ''' <summary>
        ''' Creates a new ExStreamer player instance. 
        ''' </summary>
        ''' <param name="Name">Name of Remote Player</param>
        ''' <param name="TargetHost">Hostname or IP address of the target device as a string</param>
        Public Sub New(ByVal Name As String, ByVal TargetHost As String)
            MyBase.New(Name)
            _TargetHost = TargetHost
            Dim host As IPHostEntry
            Dim ipList As IPAddress()
            Dim i As Integer
            Try
                ' A failed name lookup lands in the Catch and is logged with the host name instead
                ' of being thrown.
                host = Dns.GetHostEntry(TargetHost)
                ipList = host.AddressList
                i = 0
                _BackgroundTimer = New System.Timers.Timer(1000)
                AddHandler _BackgroundTimer.Elapsed, AddressOf Me.BackgroundTimer
                For i = 0 To ipList.Length - 1
                    If (Connect(_StreamerSocket, ipList(i), _TargetStreamerPort)) Then
                        _TargetIP = ipList(i)
                        If Not (Connect(_CommandSocket, _TargetIP, _TargetCommandPort)) Then
                            glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error: Unable to connect to the Command Socket on the Barix Exstreamer at IP Address: " & TargetIPAddress.ToString & " Port: " & _TargetCommandPort)
                        End If
                        Exit For
                    End If
                Next
                If _StreamerSocket Is Nothing OrElse Not _StreamerSocket.Connected Then
                    glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error: Unable to connect to the Streamer Socket on the Barix Exstreamer at " & TargetHost & " Port: " & _TargetStreamerPort)
                End If

            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Error: Connecting to Barix Exstreamer at " & TargetHost)
            End Try

        End Sub

        Public Function Connect(ByRef Sock As Socket, ByVal TargetIPAddress As System.Net.IPAddress, ByVal Port As Integer) As Boolean
            Dim NewSock As Socket = Nothing
            Try

                If TargetIPAddress.ToString.CompareTo("0.0.0.0") <> 0 Then
                    _TargetEndPoint = New IPEndPoint(TargetIPAddress, Port)
                    NewSock = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                    Sock = NewSock
                    Sock.Connect(_TargetEndPoint)
                    Return (Sock.Connected)
                End If
            Catch ex As Exception
                If NewSock IsNot Nothing Then NewSock.Close()
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Error: Socket Connect: " & ex.ToString)
            End Try
            Return (False)
        End Function


        Public Property TargetIPAddress() As System.Net.IPAddress
            Get
                Return _TargetIP
            End Get
            Set(ByVal value As System.Net.IPAddress)
                _TargetIP = value
            End Set
        End Property
        Public Property TargetStreamerPort() As Integer
            Get
                Return _TargetStreamerPort
            End Get
            Set(ByVal value As Integer)
                _TargetStreamerPort = value
            End Set
        End Property
        Public Property TargetCommandPort() As Integer
            Get
                Return _TargetCommandPort
            End Get
            Set(ByVal value As Integer)
                _TargetCommandPort = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as 0 to 100 here, but sent to the device in steps of 5.
        ''' </summary>
        Overrides Property Volume() As Integer
            Get
                Return (_Volume)
            End Get
            Set(ByVal Value As Integer)
                ' Clamping keeps SetVolume's result between v=0 and v=20.
                If Value < 0 Then Value = 0
                If Value > 100 Then Value = 100
                ' Stored before sending, so the getter returns the requested level even if the
                ' send fails and is only logged.
                _Volume = Value
                SetVolume(Value)
            End Set
        End Property

        ''' <summary>
        ''' Builds an ASCII command of "v=" plus one or two digits and a 0 byte. VB array bounds are
        ''' upper indexes, so VolumeCmd(5) holds six bytes.
        ''' </summary>
        Sub SetVolume(ByVal Volume As Integer)
            Dim VolumeCmd(5) As Byte 'v=00 to v=20
            Dim Index As Integer = 0
            ' Divide by 5 to get 0 to 20. For example, 37 becomes 7.4 and rounds to 7, giving
            ' "v=7". 55 becomes 11, giving "v=11".
            Volume = CInt(Math.Round(Volume / 5, 0))
            If Volume >= 10 Then
                ' Adding 48 turns a digit value into its ASCII character. When called through
                ' Volume the tens digit is only ever 1 or 2.
                VolumeCmd(2) = Volume \ 10 + 48
                Index = 1
            Else
                ' A single digit needs one byte less. Preserve keeps nothing useful yet, since
                ' bytes are filled below.
                ReDim Preserve VolumeCmd(4)
            End If
            VolumeCmd(0) = 118 'v
            VolumeCmd(1) = 61  '=
            ' Index shifts the units digit right by one when a tens digit was written.
            VolumeCmd(2 + Index) = Volume Mod 10 + 48
            VolumeCmd(3 + Index) = 0
            SendExstreamerCommand(VolumeCmd)
        End Sub

        Sub Reconnect()
            Dim TimerWasRunning As Boolean = _BackgroundTimer.Enabled
            ' This also stops the timer, so no seconds are counted while reconnecting.
            CloseSockets()  'Make sure the current socket is closed.
            If Not (Connect(_StreamerSocket, _TargetIP, _TargetStreamerPort)) Then
                ' Cleared so Connected() reports False.
                _StreamerSocket = Nothing
                ' No log when no address is configured.
                If Not (_TargetIP.ToString.CompareTo("0.0.0.0") = 0) Then
                    glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error: Unable to connect to the Streamer Socket on the Barix Exstreamer at IP Address: " & TargetIPAddress.ToString & " Port: " & _TargetStreamerPort)
                End If
            Else
                If Not (Connect(_CommandSocket, _TargetIP, _TargetCommandPort)) Then
                    _CommandSocket = Nothing
                    glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error: Unable to connect to the Command Socket on the Barix Exstreamer at IP Address: " & TargetIPAddress.ToString & " Port: " & _TargetCommandPort)
                End If
            End If
            ' Restarted if it was running, even when a connection failed.
            If TimerWasRunning Then _BackgroundTimer.Start()
        End Sub


        Function Connected() As Boolean
            If _StreamerSocket Is Nothing Then Return (False)
            If Not (_StreamerSocket.Connected) Then Return (False)
            If _CommandSocket Is Nothing Then Return (False)
            If Not (_CommandSocket.Connected) Then Return (False)
            'We should be connected as long as we are conneceted to both sockets,
            'but there is no guarantee. This should be checked via the Background timer.
            Return (True)
        End Function

        Sub CloseSockets()
            ' Stopped first so play time does not keep advancing while sockets go down.
            _BackgroundTimer.Stop()
            'Close Driver Command Socket connection
            If Not (_StreamerSocket Is Nothing) Then
                ' A socket that exists but has dropped is closed as well, without a shutdown.
                If (_StreamerSocket.Connected) Then
                    _StreamerSocket.Shutdown(SocketShutdown.Both)
                End If
                _StreamerSocket.Close()
                _StreamerSocket = Nothing
            End If

            If Not (_CommandSocket Is Nothing) Then
                If (_CommandSocket.Connected) Then
                    _CommandSocket.Shutdown(SocketShutdown.Both)
                End If
                _CommandSocket.Close()
                _CommandSocket = Nothing
            End If

        End Sub

        Overrides Sub Close()
            ' Stop and flush go out over the command socket, so they must be sent before the
            ' sockets close.
            PlayStop()
            CloseSockets()
        End Sub

        Overrides Sub Dispose()
            Close()
            MyBase.Dispose()
        End Sub

        ''' <summary>
        ''' Plays a server file stored on a file server.
        ''' </summary>
        ''' <param name="AudioFile">File on the server to be played</param>
        Overrides Sub PlaySong(ByVal AudioFile As String, ByVal Duration As Integer, ByVal EnableMetaDataSync As Boolean)
            Dim fs As System.IO.FileStream = Nothing
            Try
                ' The device is stopped and its buffer flushed before new audio is sent.
                PlayStop()
                fs = System.IO.File.OpenRead(AudioFile)
                Dim r As BinaryReader = New BinaryReader(fs)   ' Read the file as a stream of bytes into an array
                If Not (fs Is Nothing) Then
                    ' CInt fails for files over Integer.MaxValue bytes. The Catch then reports the
                    ' song as completed.
                    Dim b(CType(fs.Length, Integer)) As Byte
                    b = r.ReadBytes(CInt(fs.Length))
                    ' A missing streamer socket is skipped, and a fresh one is made below.
                    If _StreamerSocket IsNot Nothing AndAlso _StreamerSocket.Connected Then
                        _StreamerSocket.Shutdown(SocketShutdown.Both)
                        _StreamerSocket.Close()
                    End If
                    ' A fresh streamer connection is made for every song.
                    If (Connect(_StreamerSocket, _TargetIP, _TargetStreamerPort)) Then
                        ' The whole file goes in one Send. The count is the bytes the socket
                        ' accepted.
                        _StreamByteCount = _StreamerSocket.Send(b)
                        _PlaySongTime = 0
                        ' Duration is in seconds, the same unit as the one-second ticks.
                        _TotalPlaySongTime = Duration
                        _BackgroundTimer.Start()
                    Else
                        Throw New IOException("Unable to connect to the Streamer Socket on the Barix Exstreamer")
                    End If
                    fs.Close()
                End If
                ' On success, completion comes later from the timer, not from this method.
                MyBase.PlaySong(AudioFile, Duration, EnableMetaDataSync)
                Exit Sub
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Exception in Exstreamer Play Song: " & ex.ToString)
                If fs IsNot Nothing Then fs.Close()
            End Try
            ' Only reached after an exception, so the playlist can move on instead of stalling.
            Me.PlayCompleted()
        End Sub

        Sub SendExstreamerCommand(ByVal cmd() As Byte)
            Try
                ' True here means a new connection is needed, because the socket is missing or has
                ' dropped.
                Dim Connected As Boolean = False
                If _CommandSocket Is Nothing Then
                    Connected = True
                Else
                    If Not (_CommandSocket.Connected) Then
                        _CommandSocket.Close()
                        Connected = True
                    End If
                End If
                If (Connected) Then
                    If (Connect(_CommandSocket, _TargetIP, _TargetCommandPort)) Then
                        _CommandSocket.Send(cmd)
                    Else
                        glbAppTracer.TraceEvent(TraceEventType.Error, 202, "No socket available in SendExstreamerSocket")
                    End If
                Else
                    _CommandSocket.Send(cmd)
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Exception in SendExstreamerCommand: " & ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread. For example, a Duration of 180 completes on the 180th
        ''' tick, about three minutes after Start. A Duration of 0 or less completes on the first
        ''' tick.
        ''' </summary>
        Sub BackgroundTimer(ByVal sender As Object, ByVal e As ElapsedEventArgs)
            _PlaySongTime += 1
            If _PlaySongTime >= _TotalPlaySongTime Then 'end of the song, move to the next song
                PlayCompleted()
            End If
        End Sub
        Sub BackgroundTimer2(ByVal sender As Object, ByVal e As ElapsedEventArgs)
            Dim StringMatchIndex As Integer      'used to hold our position in the match string
            Dim i As Integer, j As Integer
            Dim StartOfSecs As Boolean
            Dim StreamSecsString As String
            Dim ReceivedByteCount As Integer
            Dim ByteBuffer(512) As Byte
            Static lastCount As Integer
            Static resetStateCounter As Integer = 2

            _PlaySongTime += 1
            If _CommandSocket.Available Then  'if there is data in the input buffer coming from the streamer
                ReceivedByteCount = _CommandSocket.Receive(ByteBuffer, 512, SocketFlags.None) 'Retreive the data
                'We want to look for transitions on our match string.
                For i = 0 To ReceivedByteCount - 1
                    'First see if we are in sync
                    If ByteBuffer(i) = StringMatch(StringMatchIndex) Then 'we got a match on the current character
                        StartOfSecs = True
                        StringMatchIndex += 1   'move to the next character
                        If StringMatchIndex = StringMatchLength Then  'we found a match!
                            StringMatchIndex = 0
                            'Now let's look for the end of the secs...   End char is <
                            StartOfSecs = False
                            For j = i To ReceivedByteCount - 1  'Find start of secs
                                If ByteBuffer(j) = 60 Then  'We found our break in the stream
                                    StartOfSecs = True
                                    Exit For   'stop scanning
                                End If
                            Next
                            If StartOfSecs Then 'we found a valid section count
                                StreamSecsString = System.Text.Encoding.ASCII.GetString(ByteBuffer, i + 1, j - (i + 1))
                                If CInt(StreamSecsString) = _StreamByteCount Then 'We are at the end of the file
                                    lastCount = 0
                                    PlayCompleted()
                                    Exit Sub
                                Else  'This is not the last value. Lets check other conditions
                                    If CInt(StreamSecsString) = lastCount Then  'we have a stale timer
                                        'continue reseting the state indefinately as long as it does note reach the end of file.
                                        If lastCount <> 0 Then   'We do not want to reset before playback starts
                                            If resetStateCounter > 0 Then  'Count down 2 iterations
                                                resetStateCounter -= 1
                                            Else
                                                lastCount = 0
                                                PlayCompleted()
                                                Exit Sub
                                            End If
                                        End If
                                    Else 'We have a new count value, so let's initialize the reset counter
                                        resetStateCounter = 2
                                    End If
                                    lastCount = CInt(StreamSecsString)
                                End If
                            End If   'Found complete match string, parsed secs
                        End If   'Not at last character in match string
                    Else  'restart... no match on character
                        StartOfSecs = False
                        StringMatchIndex = 0
                    End If
                Next
            End If    'chars found in rx buffer
        End Sub

        Public Overrides Sub PlayCompleted()
            ' Stopped before raising completion so later ticks cannot report the same song again.
            _BackgroundTimer.Stop()
            MyBase.PlayCompleted()
        End Sub

        Public Overrides Function GetPosition() As Integer
            ' This is seconds counted locally by the timer, not a position read from the device.
            Return (_PlaySongTime)
        End Function

        Overrides Sub PlayPause()
            ' Stopping the timer freezes the position while paused.
            _BackgroundTimer.Stop()
            SendExstreamerCommand(PauseCommand)
        End Sub

        Overrides Sub PlayResume()
            ' Status reports queued during the pause are discarded before playback resumes.
            FlushRxBuffer()
            SendExstreamerCommand(PlayCommand)
            ' The count carries on from the paused value, because it is not reset here.
            _BackgroundTimer.Start()
        End Sub

        ''' <summary>
        ''' Reads and discards whatever the command socket already holds. Any nonzero Available
        ''' counts as True. It does not wait for data still in transit. A missing socket is logged.
        ''' </summary>
        Private Sub FlushRxBuffer()
            Dim i As Integer
            Dim RxData(512) As Byte
            Try
                While (_CommandSocket.Available)
                    i = Math.Min(i, 512)
                    _CommandSocket.Receive(RxData)
                End While
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Error in FlushRxBuffer: " & ex.ToString)
            End Try
        End Sub

        Overrides Sub PlayStop()
            ' Order matters: timer off and position zeroed, then stop, then flush the device
            ' buffer, then drop any status replies.
            _BackgroundTimer.Stop()
            _PlaySongTime = 0
            SendExstreamerCommand(StopCommand)
            SendExstreamerCommand(FlushBufferCommand)
            FlushRxBuffer()
        End Sub

        Overrides Function SetPosition(ByVal NewPosition As Integer) As Integer
            Dim Position As Integer
            Return (Position)
        End Function

        Overrides Property Balance() As Integer
            Get
                Dim x As Integer
                Return (x)
            End Get
            Set(ByVal Value As Integer)
            End Set
        End Property


    End Class
End Namespace
Namespace MediaPlayer

#Region "Event Handlers"

    Public Class MediaPlayerErrorEventArgs : Inherits EventArgs
        Public errCode As Integer
        Public errMessage As String
        Public MediaItem As Devices.WMPInterface.MediaItemBase

        Public Sub New(ByVal code As Integer, ByVal reason As String, ByVal item As Devices.WMPInterface.MediaItemBase)
            errCode = code
            errMessage = reason
            MediaItem = item
        End Sub
    End Class

    Public Class MediaPlayerSongCompletedEventArgs : Inherits EventArgs
        Public MediaItem As Devices.WMPInterface.MediaItemBase

        Public Sub New(ByVal item As Devices.WMPInterface.MediaItemBase)
            MediaItem = item
        End Sub
    End Class

    Public Class MediaPlayerChangeEventArgs : Inherits EventArgs

        Public StatusChanged As MediaPlayerStateChangeEnum

        Public Sub New(ByVal Reason As MediaPlayerStateChangeEnum)
            StatusChanged = Reason
        End Sub
    End Class

#End Region
End Namespace
