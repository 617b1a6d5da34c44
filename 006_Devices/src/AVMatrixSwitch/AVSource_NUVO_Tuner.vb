' Drives a NUVO tuner through either a local serial port or a Barix network serial port, with two
' tuner sources able to share that one port. The source whose Tuner ID is 0 is the master. It owns
' the port and its send and receive threads, and any other ID makes a slave that hands its
' commands to the master. Commands are built as ASCII by the shared NuvoCommands object, queued,
' and written one at a time by the send thread while the port is online. Incoming bytes are framed
' by ProcessRxByte and queued, then parsed on the receive thread by ProcessRxMessage, which routes
' each reply to the master or its linked slave. Roles are set up at Init and again on every Tuner
' ID change, and a one-shot timer requests tuner status ten seconds after Init.
Imports System.Threading
Imports System.Timers
Imports System.Text
Imports Devices.SerialInterface
Imports Devices.BaseObjects
Imports Remote
Imports RadioLibrary.Radio
Imports ApplicationGlobals

Namespace AVMatrixSwitch
    Public MustInherit Class AVSource_NUVO_Tuner
        Inherits AVSource_Tuner

        ''' <summary>
        ''' When true, OpenSerialPort connects through a BarixSerialPort at BarixIPAddress instead
        ''' of the local port numbered by Port; changing it on the master triggers a reopen.
        ''' </summary>
        Public BarixPort As New BaseObjects.PropertyBoolean(Me, "Barix Serial Port", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
        Public Port As New BaseObjects.PropertyInteger(Me, "SerialPort", 1, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
        Public BarixIPAddress As New BaseObjects.PropertyString(Me, "Barix IP Address", "0.0.0.0", BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
        ''' <summary>
        ''' Reports "Open" once a port opens and "Closed" when CloseSerialPort releases one; the
        ''' user cannot edit it.
        ''' </summary>
        Public PortStatus As New BaseObjects.PropertyString(Me, "SerialPortStatus", "Closed", BaseObjects.ReadWritePropertyEnum.ReadOnlyProperty)
        Public TunerID As New BaseObjects.PropertyInteger(Me, "Tuner ID", 0, BaseObjects.ReadWritePropertyEnum.ReadOnlyProperty)
        Public BaudRate As New BaseObjects.PropertyInteger(Me, "Baud", 9600, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
        ''' <summary>
        ''' Selects the layout used to parse preset ("PR") replies in ProcessRxMessage: bank and
        ''' preset digits at different offsets and the description taken from the message's second
        ''' element.
        ''' </summary>
        Public isT2SR As Boolean = False
        ''' <summary>
        ''' A single delayed status request: AutoReset is set to False in Init, so Elapsed fires
        ''' once, ten seconds after Init, on a timer thread rather than the caller's.
        ''' </summary>
        Private WithEvents DelayedGetTunerStatus As New Timers.Timer(10000.0)
        Private SerPort As SerialPortBase
        Private BarixSerPort As Devices.SerialInterface.BarixSerialPort
        Private SendMessageThread As Thread
        Private SendMessageQueue As Queue
        Private ReceiveMessageThread As Thread
        Private ReceiveMessageQueue As Queue
        ''' <summary>
        ''' On a slave this points at its master; on a master it points at the slave that linked
        ''' last. Both the send forwarding and the reply routing depend on it.
        ''' </summary>
        Private _MasterRef As AVSource_NUVO_Tuner
        Private _TunerID As Integer = 0
        ''' <summary>
        ''' Set when a preset reply arrives outside DAB mode, then consumed by the next
        ''' AM/FM/XM/Sirius frequency element, which turns the saved preset fields below into a
        ''' notification.
        ''' </summary>
        Private PresetFound As Boolean = False
        Private SavedPresetBankID As Integer = 0
        Private SavedPresetID As Integer = 0
        Private SavedPresetDescription As String
        ''' <summary>
        ''' Shared by every instance and created by the first constructor call, so all NUVO tuners
        ''' build their command strings through the same object.
        ''' </summary>
        Private Shared Ncmd As NuvoCommands

        ''' <summary>
        ''' Also used in StopThreads as the pause in milliseconds between checks on the send thread.
        ''' </summary>
        Const PresetsPerBank = 20
        Const StartOfMessage = &H23
        Const EndOfMessage = &HD

        ''' <summary>
        ''' Only creates the message queues here; ports, threads and the master/slave link are set
        ''' up later in Init, because they depend on property values and on the other matrix
        ''' sources.
        ''' </summary>
        Public Sub New(ByVal Parent As BaseObjects.BaseObject, ByVal type As String, ByVal name As String)
            MyBase.New(Parent, type, name)
            If Ncmd Is Nothing Then
                Ncmd = New NuvoCommands
            End If
            ' Persist is turned off so the runtime open/closed status is not saved along with the
            ' configurable port settings.
            PortStatus.Persist = False
            ' The queues are wrapped as synchronized because producers (callers, the port's RxByte
            ' event) and consumers (the worker threads) run on different threads. The SyncLock
            ' blocks elsewhere additionally make each enqueue or dequeue a single locked step.
            SendMessageQueue = Queue.Synchronized(New Queue)
            ReceiveMessageQueue = Queue.Synchronized(New Queue)
        End Sub

#Region " Properties "

        ''' <summary>
        ''' Exposes the cross-link that ProcessRxMessage uses: on the master, replies that are not
        ''' tagged "A" go to this reference, which is the slave.
        ''' </summary>
        Friend ReadOnly Property MasterRef() As AVSource_NUVO_Tuner
            Get
                Return _MasterRef
            End Get
        End Property

#End Region

#Region " Methods "

#Region " Init "

        Public Overrides Sub Init()
            ' The Initialized guard makes Init run once. MyBase.Init runs first because
            ' OpenSerialPort only opens a port when Initialized is already true.
            If Not Initialized Then
                MyBase.Init()

                SetupTunerAsMasterOrSlave()
                ' The handler is attached after the first setup, so later Tuner ID edits rerun the
                ' whole master/slave setup, including closing or opening the port.
                AddHandler TunerID.NotifyPropertyChanged, AddressOf TunerIDChangedHandler

                DelayedGetTunerStatus.AutoReset = False
                DelayedGetTunerStatus.Start()
            End If
        End Sub
        ''' <summary>
        ''' Requests status once after the startup delay. The reply comes back through the receive
        ''' thread and fills the station properties.
        ''' </summary>
        Private Sub DelayedGetTunerStatus_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles DelayedGetTunerStatus.Elapsed
            GetTunerStatus()
        End Sub

        Public Sub TunerIDChangedHandler(ByVal sender As Devices.BaseObjects.BaseObject, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
            SetupTunerAsMasterOrSlave()
        End Sub

        ''' <summary>
        ''' Called at Init and again whenever Tuner ID changes. Handlers are removed before being
        ''' added so repeated changes never attach ReOpenSerialPort twice. A former master releases
        ''' its port before becoming a slave. Either role links to a tuner of the other role already
        ''' there, so the link does not depend on which tuner is set up first.
        ''' </summary>
        Private Sub SetupTunerAsMasterOrSlave()
            _MasterRef = Nothing
            _TunerID = TunerID.Value
            CloseSerialPort() ' Close the serial port and remove it from the list of items to be closed at the end of the app
            BaseGlobals.RootObj.RemoveFromCloseList(Me)
            RemoveHandler Port.NotifyPropertyChanged, AddressOf ReOpenSerialPort
            RemoveHandler BarixPort.NotifyPropertyChanged, AddressOf ReOpenSerialPort
            RemoveHandler BarixIPAddress.NotifyPropertyChanged, AddressOf ReOpenSerialPort
            ' In the master branch the port is opened before the reopen handlers are attached, so
            ' the setup itself does not trigger a second open. OpenSerialPort also calls
            ' UpdateSerialPortUI, which re-hides whichever of Port and BarixIPAddress the
            ' BarixPort setting does not use, overriding the two Hidden = False lines below.
            If TunerID.Value = 0 Then   ' This is the Master Tuner, show visible and open the serial port
                BarixPort.Hidden = False
                Port.Hidden = False
                BarixIPAddress.Hidden = False
                PortStatus.Hidden = False
                OpenSerialPort()    'Open the serial port since this is the master
                AddHandler Port.NotifyPropertyChanged, AddressOf ReOpenSerialPort  'If the serial port is changed then re-open the serial port
                AddHandler BarixPort.NotifyPropertyChanged, AddressOf ReOpenSerialPort
                AddHandler BarixIPAddress.NotifyPropertyChanged, AddressOf ReOpenSerialPort
                SetupMasterRef()
            Else
                ' A slave opens no port and starts no threads. Everything it sends goes through
                ' the master found here, and everything it receives arrives through the master's
                ' receive thread.
                SetupMasterRef()
                BarixPort.Hidden = True
                Port.Hidden = True
                BarixIPAddress.Hidden = True
                PortStatus.Hidden = True
            End If
        End Sub

        ''' <summary>
        ''' Searches the matrix sources for a NUVO tuner of the opposite role. If none is present,
        ''' _MasterRef stays Nothing: a slave's commands are then dropped in ProcessSendCommand, and
        ''' on a master, replies not tagged "A" are skipped in ProcessRxMessage.
        ''' </summary>
        Private Sub SetupMasterRef()
            Dim result As Boolean
            ' The role test below compares a source's Tuner ID with this tuner's own, so this
            ' tuner never matches itself even though it is in prvMatrix.Sources.
            For Each item As AVSource In prvMatrix.Sources
                If Not item Is Nothing Then
                    Select Case item.SourceType.Value
                        Case SourceTypeEnum.NuvoAMFMTuner, SourceTypeEnum.NuvoXMTuner, _
                            SourceTypeEnum.NuvoAMFM_T2SR, SourceTypeEnum.NuvoSirius_T2SR, SourceTypeEnum.NuvoT2DAB
                            ' A slave takes the first matching source with Tuner ID 0 as its
                            ' master, and a master takes the first with another ID as its slave.
                            ' The link is set both ways, so the master's MasterRef points at the
                            ' slave. Only one slave stays linked, whichever ran last.
                            If (DirectCast(item, AVSource_NUVO_Tuner).TunerID.Value = 0) <> (TunerID.Value = 0) Then
                                DirectCast(item, AVSource_NUVO_Tuner)._MasterRef = Me
                                _MasterRef = DirectCast(item, AVSource_NUVO_Tuner)
                                result = True
                                Exit Sub
                            End If
                    End Select
                End If
            Next
        End Sub

#End Region

#Region " Serial Port "

        ''' <summary>
        ''' Unhooks ProcessRxByte before closing, so no bytes are framed from a port that is going
        ''' away. The local port is flushed, closed and released only when it reports Online, while
        ''' a Barix port is always disposed.
        ''' </summary>
        Private Sub CloseSerialPort()
            Try
                If Not SerPort Is Nothing Then
                    RemoveHandler SerPort.RxByte, AddressOf ProcessRxByte
                    If SerPort.Online Then
                        SerPort.Flush()
                        SerPort.Close()
                        SerPort = Nothing
                        PortStatus.Value = "Closed"
                    End If
                End If

                If Not BarixSerPort Is Nothing Then
                    RemoveHandler BarixSerPort.RxByte, AddressOf ProcessRxByte
                    BarixSerPort.Dispose()
                    BarixSerPort = Nothing
                    PortStatus.Value = "Closed"
                End If
            Catch ex As Exception
                Globals.Log("Exception in CloserSerialPort().ClosePort: " & ex.ToString)
            End Try

            ' Stopping the threads is in its own Try, so a failure while closing the port does not
            ' leave the worker threads running.
            Try
                StopThreads()
            Catch ex As Exception
                Globals.Log("Exception in CloserSerialPort().StopThreads: " & ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Every open is a full restart: CloseSerialPort first drops any existing port and stops
        ''' both threads. The threads are started again only when the new port reports a successful
        ''' Open, so a failed open leaves the tuner with no workers.
        ''' </summary>
        Private Function OpenSerialPort() As Boolean
            Dim result = False
            If Initialized Then
                Try
                    UpdateSerialPortUI()
                    CloseSerialPort()
                    If BarixPort.Value Then
                        BarixSerPort = New BarixSerialPort(Net.IPAddress.Parse(BarixIPAddress.Value), BaudRate.Value, CommBase.Handshake.None)
                        AddHandler BarixSerPort.RxByte, AddressOf ProcessRxByte
                        result = BarixSerPort.Open
                    Else
                        SerPort = SerialPortBase.GetSerialPort(Port.GetValue, BaudRate.Value, IO.Ports.Handshake.None)
                        AddHandler SerPort.RxByte, AddressOf ProcessRxByte
                        result = SerPort.Open
                    End If

                    If result Then
                        PortStatus.Value = "Open"
                        StartThreads()
                    End If
                Catch ex As Exception
                    BarixIPAddress.Value = "0.0.0.0"
                End Try
            End If
            Return result
        End Function

        ''' <summary>
        ''' Follows the current BarixPort value, so if that flag changes, the check looks at the
        ''' other port object until a reopen creates it. When the matching object is Nothing, it
        ''' reports offline.
        ''' </summary>
        Private Function SerialPortOnline() As Boolean
            If BarixPort.Value Then
                If Not BarixSerPort Is Nothing Then Return BarixSerPort.Online
            Else
                If Not SerPort Is Nothing Then Return SerPort.Online
            End If
            Return False
        End Function

        ''' <summary>
        ''' Callers check SerialPortOnline first, but a close or reopen on another thread can clear
        ''' the port object after that check, and the command is then dropped.
        ''' </summary>
        Private Sub SerialPortSendCommand(ByVal cmd() As Byte, ByVal bytes As Integer)
            If BarixPort.Value Then
                BarixSerPort?.SendCommand(cmd, bytes)
            Else
                SerPort?.SendCommand(cmd, bytes)
            End If
        End Sub

#Region " Threads "

        ''' <summary>
        ''' The receive thread is started before the send thread, so replies to the first queued
        ''' command have a consumer waiting. Both threads loop forever and end only through
        ''' StopThreads.
        ''' </summary>
        Private Sub StartThreads()
            ReceiveMessageThread = New Thread(AddressOf ProcessReceiveMessageQueue)
            ReceiveMessageThread.Name = "NUVO Tuner Process Receive Message Thread"
            ReceiveMessageThread.Start()
            Thread.Sleep(10)

            SendMessageThread = New Thread(AddressOf ProcessSendMessageQueue)
            SendMessageThread.Name = "NUVO Tuner Process Send Message Thread"
            SendMessageThread.Start()
            Thread.Sleep(10)
        End Sub

#End Region

#Region " Serial Port UI and Handlers "

        ''' <summary>
        ''' Shows only the address field that applies: the Barix IP address when BarixPort is set,
        ''' otherwise the local port number.
        ''' </summary>
        Private Sub UpdateSerialPortUI()
            BarixIPAddress.Hidden = Not BarixPort.Value
            Port.Hidden = BarixPort.Value
        End Sub

        ''' <summary>
        ''' Attached only on the master, to Port, BarixPort and BarixIPAddress. Any of those changes
        ''' reopens the port with the new settings.
        ''' </summary>
        Private Sub ReOpenSerialPort(ByVal sender As BaseObjects.BaseObject, ByVal e As BaseObjects.PropertyChangedEvent)
            If Initialized Then
                OpenSerialPort()
            End If
        End Sub

        ''' <summary>
        ''' The address is stored before the flag is set, so the reopen caused by the BarixPort
        ''' change already parses the new address.
        ''' </summary>
        Private Sub SetBarixSerialPort(ByVal IPAddress As String)
            BarixIPAddress.Value = IPAddress
            BarixPort.Value = True
        End Sub

#End Region

        ''' <summary>
        ''' Each worker gets a short wait and is then aborted: up to 11 checks with a 20 ms sleep
        ''' for the send thread (about 220 ms), and 11 back-to-back checks with no sleep for the
        ''' receive thread. The worker loops have no exit of their own, so the Abort and the 100 ms
        ''' Join are what actually end them.
        ''' </summary>
        Private Sub StopThreads()
            Try
                If Not SendMessageThread Is Nothing Then
                    Dim cnt As Integer = 0
                    While (cnt <= 10)
                        If SendMessageThread.IsAlive Then
                            Thread.Sleep(PresetsPerBank)
                            cnt += 1
                        Else
                            Exit While
                        End If
                    End While
                    If SendMessageThread.IsAlive Then
                        SendMessageThread.Abort()
                        SendMessageThread.Join(100)
                    End If
                End If
            Catch ex As Exception
                Globals.Log("Exception in AVSource_Tuner_RS232.StopThreads(): " & ex.ToString)
            Finally
                ' The reference is cleared in Finally, so StartThreads always creates fresh
                ' threads even if the abort threw.
                SendMessageThread = Nothing
            End Try

            Try
                If Not ReceiveMessageThread Is Nothing Then
                    Dim cnt As Integer = 0
                    While (cnt <= 10)
                        If ReceiveMessageThread.IsAlive Then
                            cnt += 1
                        Else
                            Exit While
                        End If
                    End While
                    If ReceiveMessageThread.IsAlive Then
                        ReceiveMessageThread.Abort()
                        ReceiveMessageThread.Join(100)
                    End If
                End If
            Catch ex As Exception
                Globals.Log("Exception in AVSource_Tuner_RS232.StopThreads(): " & ex.ToString)
            Finally
                ReceiveMessageThread = Nothing
            End Try
        End Sub

#End Region

#Region " Send Commands "

        ''' <summary>
        ''' Entry point for every tuner command. The string from Ncmd is ASCII-encoded and wrapped
        ''' with its byte length, then routed by ProcessSendCommand so that a slave's commands reach
        ''' the master's queue.
        ''' </summary>
        Friend Sub SendCommand(ByVal type As NuvoCommandTypes, ByVal p1 As Object, ByVal p2 As Object)
            Dim cmd() As Byte = ASCIIEncoding.ASCII.GetBytes(Ncmd.BuildCommand(type, p1, p2))
            ProcessSendCommand(New QueueElement(cmd, cmd.Length, True))
        End Sub

        ''' <summary>
        ''' A master queues on its own queue. A slave calls the same method on _MasterRef, and since
        ''' that reference has Tuner ID 0 the element lands in the master's queue; the master never
        ''' forwards, so there is no loop. A slave with no master drops the command without error.
        ''' </summary>
        Private Sub ProcessSendCommand(ByVal elem As QueueElement)
            'Add the command to the queue to be sent...
            If TunerID.Value = 0 Then
                SyncLock SendMessageQueue.SyncRoot
                    SendMessageQueue.Enqueue(elem)
                End SyncLock
            ElseIf Not _MasterRef Is Nothing Then
                _MasterRef.ProcessSendCommand(elem)
            End If
        End Sub


        ''' <summary>
        ''' Sends at most one command per 100 ms poll, so a burst of ten commands takes about a
        ''' second to drain. While the port is offline, nothing is dequeued and commands pile up
        ''' until it comes back online.
        ''' </summary>
        Private Sub ProcessSendMessageQueue()
            Dim cmd As QueueElement
            While True
                If SerialPortOnline() Then
                    If SendMessageQueue.Count > 0 Then
                        'dequeue the command
                        SyncLock SendMessageQueue.SyncRoot
                            cmd = CType(SendMessageQueue.Dequeue, QueueElement)
                        End SyncLock
                        Globals.Log(System.Text.ASCIIEncoding.ASCII.GetString(cmd.Message, 0, cmd.Size))
                        SerialPortSendCommand(cmd.Message, cmd.Size)
                    End If

                End If
                Thread.Sleep(100)
            End While

        End Sub

        ''' <summary>
        ''' Same enqueue as the master branch of ProcessSendCommand, but with no role check or
        ''' forwarding to a master.
        ''' </summary>
        Private Sub EnqueueMessage(ByVal elem As QueueElement)
            SyncLock SendMessageQueue.SyncRoot
                SendMessageQueue.Enqueue(elem)
            End SyncLock
        End Sub

#End Region

#Region "Receive Commands"

        ''' <summary>
        ''' Runs on whatever thread the port raises RxByte on. It only frames bytes into messages
        ''' and queues them; all parsing happens later on the receive thread.
        ''' </summary>
        Public Sub ProcessRxByte(ByVal RxByte As Byte)
            ' Static locals keep the partial message between calls. New Byte(100) gives 101 slots,
            ' which sets the largest message that can be framed.
            Static Buffer As Byte() = New Byte(100) {}
            Static Size As Integer = 0

            Try
                Dim RxCharacter = RxByte
                Select Case RxCharacter
                    ' A start byte always starts a fresh message, throwing away any partial one,
                    ' and the start byte itself is kept in the buffer.
                    Case StartOfMessage
                        Size = 0
                        Buffer(Size) = RxByte
                        Size += 1
                    Case EndOfMessage
                        ' An end byte queues a message only when a start byte was seen (Size is
                        ' not 0). The end byte itself is not stored, so a reply arrives without
                        ' its terminator.
                        If Size <> 0 Then
                            SyncLock ReceiveMessageQueue.SyncRoot
                                ReceiveMessageQueue.Enqueue(New QueueElement(Buffer, Size, False))
                            End SyncLock
                        End If
                    Case Else
                        ' Bytes that arrive before any start byte are ignored. If a message fills
                        ' all 101 slots, Size goes back to 0 and the bytes after it are dropped
                        ' until the next start byte.
                        If Size <> 0 Then
                            Buffer(Size) = RxByte
                            Size += 1
                            If Size >= Buffer.Length Then
                                Size = 0
                            End If
                        End If
                End Select
            Catch ex As Exception
                Globals.Log(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Drains the queue without pausing while messages are waiting and sleeps 50 ms only when
        ''' it is empty, so a backlog of replies is parsed back to back.
        ''' </summary>
        Private Sub ProcessReceiveMessageQueue()
            Dim cmd As QueueElement
            While True
                If ReceiveMessageQueue.Count > 0 Then
                    'dequeue the command
                    SyncLock ReceiveMessageQueue.SyncRoot
                        cmd = CType(ReceiveMessageQueue.Dequeue, QueueElement)
                    End SyncLock
                    ProcessRxMessage(cmd.Message, cmd.Size, cmd.ID)
                Else
                    Thread.Sleep(50)
                End If
            End While
        End Sub

        ''' <summary>
        ''' Runs on the master's receive thread and handles replies for both tuners. The character
        ''' at index 3 decides the target, and after the first five characters are removed, the rest
        ''' is split on unquoted commas. Each element is then dispatched on its first two
        ''' characters.
        ''' </summary>
        Public Overridable Sub ProcessRxMessage(ByVal Message() As Byte, ByVal size As Integer, ByVal ID As Integer)
            Dim band As MediaItemTypeEnum
            Dim rxTuner As AVSource_NUVO_Tuner
            Dim temp As String = Nothing
            Try
                temp = System.Text.ASCIIEncoding.ASCII.GetString(Message, 0, size)
                Globals.Log(temp)
                If temp.Length > 3 Then
                    ' "A" at index 3 means the reply belongs to this tuner. Anything else goes to
                    ' MasterRef, which on the master is the linked slave. This mirrors
                    ' GetTunerStatus and the other commands, where the master sends "A" and a
                    ' slave sends "B".
                    rxTuner = If(temp.Substring(3, 1).CompareTo("A") = 0, Me, MasterRef)

                    If Not rxTuner Is Nothing Then
                        ' Strips the five leading characters, including the tuner letter, so that
                        ' each parsed element starts with its two-letter field code.
                        temp = temp.Remove(0, 5) 'Remove the tuner#
                        Dim elements As ArrayList = ParseResponseMessage(temp)
                        For Each str As String In elements
                            temp = str
                            Globals.Log(temp)
                            ' An element shorter than two characters makes Substring throw, and
                            ' the Catch below then logs the message and requests fresh status.
                            Select Case temp.Substring(0, 2)
                                Case "AL"   ' Station Album
                                    ' Each text field drops the length of its field word (for
                                    ' example "ALBUM".Length is 5) and then trims surrounding
                                    ' double quotes, so only the value is kept.
                                    rxTuner.StationAlbum.Value = temp.Substring("ALBUM".Length).Trim(""""c)
                                Case "AM"   ' Station Freq AM
                                    ' The band out-parameter of ParseFrequency is not used here;
                                    ' the two-letter code fixes the band passed to
                                    ' InitTunerSettings. InitTunerSettings runs first because it
                                    ' zeroes the preset IDs, which DelayedPresetNotification then
                                    ' restores from the saved values.
                                    InitTunerSettings(rxTuner, ParseFrequency(temp.Substring(2), band), MediaItemTypeEnum.AM)

                                    If rxTuner.PresetFound Then DelayedPresetNotification(rxTuner)
                                Case "AR"   ' Station Artist
                                    rxTuner.StationArtist.Value = temp.Substring("ARTIST".Length).Trim(""""c)
                                Case "CA"   ' Station Category
                                    rxTuner.StationCategory.Value = temp.Substring("CATEGORY".Length).Trim(""""c)
                                Case "CH" 'Station Channel Number, String, & Category
                                    rxTuner.StationChannelInfo.SetValue(ChangedByEnum.Device) = temp.Substring("CHANNEL".Length).Trim(""""c)
                                Case "CO"   ' Station Component
                                    rxTuner.StationArtist.Value = temp.Substring("COMPONENT".Length).Trim(""""c)
                                Case "DA"
                                    ' A DAB element carries no frequency, so the setting is
                                    ' cleared. It still switches StationBand to DAB, which the
                                    ' later PR case checks.
                                    InitTunerSettings(rxTuner, "", MediaItemTypeEnum.DAB)

                                Case "DI"
                                    ' Channel text under this code is applied only when the tuner
                                    ' is in XM mode; otherwise the element is ignored.
                                    If rxTuner.XM Then
                                        rxTuner.StationChannelInfo.SetValue(ChangedByEnum.Device) = temp.Substring("CHANNEL".Length).Trim(""""c)
                                    End If
                                Case "EN"   ' Show String
                                    rxTuner.StationAlbum.Value = temp.Substring("SERVICE".Length).Trim(""""c)
                                Case "FM"   ' Station Freq FM
                                    InitTunerSettings(rxTuner, ParseFrequency(temp.Substring(2), band), MediaItemTypeEnum.FM)
                                    If rxTuner.PresetFound Then DelayedPresetNotification(rxTuner)
                                Case "FR"   ' Station String
                                    rxTuner.StationDescription.SetValue(ChangedByEnum.Device) = temp.Substring("FREQUENCY".Length).Trim(""""c)
                                Case "OF"   ' Tuner Power Off
                                    rxTuner.Power.SetValue(ChangedByEnum.Device) = False
                                Case "ON"   ' Tuner Power On 
                                    rxTuner.Power.SetValue(ChangedByEnum.Device) = True
                                ' Outside DAB mode a preset reply only records the preset and sets
                                ' PresetFound. The status request below makes the tuner send its
                                ' frequency, and that later AM/FM/XM/SR element turns the saved
                                ' preset into a notification.
                                Case "PR"   ' Preset response
                                    ' T2SR layout: the description comes from elements(1), the
                                    ' message's second element, not from this one. The bank is the
                                    ' single digit at position 6 and the preset is the two digits
                                    ' at positions 7 and 8. A non-numeric digit makes CInt throw
                                    ' into the Catch.
                                    If isT2SR Then
                                        rxTuner.StationDescription.SetValue(ChangedByEnum.Device) = CStr(elements(1)).Trim(""""c)
                                        rxTuner.SavedPresetDescription = CStr(elements(1)).Trim(""""c)
                                        rxTuner.SavedPresetBankID = CInt(temp.Substring(6, 1))
                                        rxTuner.SavedPresetID = CInt(temp.Substring(7, 2))
                                    Else
                                        ' Standard layout: the description is whatever follows the
                                        ' first seven characters, the bank is always 1, and the
                                        ' preset is the two characters at positions 6 and 7.
                                        rxTuner.StationDescription.SetValue(ChangedByEnum.Device) = temp.Substring("PREsets".Length).Trim(""""c)
                                        rxTuner.SavedPresetBankID = 1
                                        rxTuner.SavedPresetID = CInt(temp.Substring(6, 2))
                                    End If
                                    ' A tuner in DAB mode (set by its last DAB element) reports no
                                    ' frequency to wait for, so its preset is notified at once.
                                    If rxTuner.StationBand.Value = MediaItemTypeEnum.DAB Then
                                        DelayedPresetNotification(rxTuner)
                                    Else
                                        rxTuner.PresetFound = True
                                    End If

                                    ' The channel info is cleared, and a status request is sent so
                                    ' the tuner reports its frequency; outside DAB mode that
                                    ' report completes the pending preset.
                                    rxTuner.StationChannelInfo.SetValue(ChangedByEnum.Device) = ""
                                    rxTuner.GetTunerStatus()
                                Case "RD" ' Station RadioText (RT) or Program Service (PS)

                                    ' A five-character prefix picks the RDS field. RadioText
                                    ' starts at index 5 and goes to StationTitle with the Device
                                    ' source; Program Service skips one more character and goes to
                                    ' StationChannelInfo.
                                    Select Case temp.Substring(0, 5)

                                        Case "RDSRT"
                                            rxTuner.StationTitle.SetValue(ChangedByEnum.Device) = temp.Substring(5).Trim(""""c)

                                        Case "RDSPS"
                                            rxTuner.StationChannelInfo.Value = temp.Substring(6).Trim(""""c)

                                    End Select

                                Case "TI"   ' Title
                                    rxTuner.StationTitle.Value = temp.Substring("TITLE".Length).Trim(""""c)

                                Case "WX" ' Station Freq WX
                                    InitTunerSettings(rxTuner, ParseFrequency(temp.Substring(2), band), MediaItemTypeEnum.WX)
                                Case "XM" ' Station Freq XM
                                    InitTunerSettings(rxTuner, ParseFrequency(temp.Substring(2), band), MediaItemTypeEnum.XM)
                                    If rxTuner.PresetFound Then DelayedPresetNotification(rxTuner)
                                Case "SR" ' Station Freq Sirius
                                    InitTunerSettings(rxTuner, ParseFrequency(temp.Substring(2), band), MediaItemTypeEnum.Sirius)
                                    If rxTuner.PresetFound Then DelayedPresetNotification(rxTuner)
                                Case Else
                                    ' Bare quoted text counts as a station description only in XM
                                    ' mode. Any other unknown element is logged with the whole
                                    ' original message.
                                    If rxTuner.XM And temp.StartsWith("""") Then
                                        rxTuner.StationDescription.SetValue(ChangedByEnum.Device) = temp.Trim(""""c)
                                    Else
                                        Globals.Log("Unhandled Message in ProcessRxMessage: " & ASCIIEncoding.ASCII.GetString(Message, 0, size))
                                    End If
                            End Select
                        Next
                    End If
                Else
                    ' Messages of three characters or fewer cannot carry a tuner letter and are
                    ' only logged.
                    Globals.Log("Exception in ProcessRxMessage: Msg = " & ASCIIEncoding.ASCII.GetString(Message, 0, size))
                End If
            Catch ex As Exception
                ' Any parse failure triggers a fresh status request, so the displayed station
                ' state is rebuilt from the tuner's next full reply.
                GetTunerStatus()
                Globals.Log("Exception in ProcessRxMessage: Msg = " & ASCIIEncoding.ASCII.GetString(Message, 0, size) & " Str = " & temp)
            End Try
        End Sub

        ''' <summary>
        ''' Applies a new band and frequency reported by the device. It clears every per-station
        ''' field and both preset IDs, then fills the description, artwork and category from the
        ''' radio database when it knows the station.
        ''' </summary>
        Public Sub InitTunerSettings(ByVal tuner As AVSource_NUVO_Tuner, ByVal station As String, ByVal radioType As MediaItemTypeEnum)
            With tuner
                .StationBand.SetValue(ChangedByEnum.Device) = radioType
                .StationAlbum.SetValue(ChangedByEnum.Device) = ""
                .StationArtist.SetValue(ChangedByEnum.Device) = ""
                .StationChannelInfo.SetValue(ChangedByEnum.Device) = ""
                .StationTitle.SetValue(ChangedByEnum.Device) = ""
                .StationPresetBankID.Value = 0
                .StationPresetID.Value = 0
                .StationSetting.SetValue(ChangedByEnum.Device) = station

                ' With no radio database loaded, the description, artwork and category keep their
                ' previous values. With a database but an unknown station, they are blanked and
                ' the category becomes "Other".
                If Not Globals.glbRadioDB Is Nothing Then
                    Dim stat = Globals.glbRadioDB.GetStationBySetting(radioType, station)
                    If Not stat Is Nothing Then
                        .StationDescription.SetValue(ChangedByEnum.Device) = stat.Description
                        .StationArtworkID.SetValue(ChangedByEnum.Device) = stat.LogoURL
                        .StationCategory.SetValue(ChangedByEnum.Device) = stat.Category
                    Else
                        .StationDescription.SetValue(ChangedByEnum.Device) = ""
                        .StationArtworkID.SetValue(ChangedByEnum.Device) = ""
                        .StationCategory.SetValue(ChangedByEnum.Device) = "Other"
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Completes a preset that was waiting for a frequency. It clears PresetFound so the next
        ''' frequency report does not notify again, copies the saved bank and preset into the
        ''' visible properties, and, when a radio database exists, reports the preset with the
        ''' current band and setting.
        ''' </summary>
        Public Sub DelayedPresetNotification(ByVal tuner As AVSource_NUVO_Tuner)
            tuner.PresetFound = False
            tuner.StationPresetBankID.Value = tuner.SavedPresetBankID
            tuner.StationPresetID.Value = tuner.SavedPresetID
            If Not Globals.glbRadioDB Is Nothing Then
                Dim newStation As New RadioStation
                With newStation
                    .RadioType = tuner.StationBand.Value
                    .Setting = tuner.StationSetting.Value
                    .Description = tuner.SavedPresetDescription
                    .PresetBankID = tuner.SavedPresetBankID
                    .PresetID = tuner.SavedPresetID
                End With
                Globals.glbRadioDB.NotifyTunerPreset(newStation)
            End If
        End Sub

        ''' <summary>
        ''' Parses the incoming message and returns an ArrayList containing the string elements of the message
        ''' </summary>
        Private Function ParseResponseMessage(ByVal message As String) As ArrayList
            ' Splits on commas outside double quotes and keeps the quotes, which callers trim. For
            ' example, FM101.5,"A,B" gives FM101.5 and "A,B". A trailing comma adds no empty last
            ' element, and an empty string gives an empty list.
            Dim FieldMarker As Integer
            Dim elements As New ArrayList
            Dim quoted As Boolean = False
            Dim chars = message.ToCharArray

            For i As Integer = 0 To chars.Length - 1

                Select Case chars(i)
                    Case """"c   ' Quote
                        quoted = Not quoted 'toggle
                    Case ","c   ' Delimiter Set Element
                        If quoted = False Then
                            elements.Add(New String(chars, FieldMarker, i - FieldMarker))
                            FieldMarker = i + 1
                        End If
                End Select

            Next

            ' Adds the text after the last unquoted comma, if there is any.
            If chars.Length > FieldMarker Then
                elements.Add(New String(chars, FieldMarker, chars.Length - (FieldMarker)))
            End If

            Return elements
        End Function

        ''' <summary>
        ''' Returns the leading frequency as a string and the detected band as a MediaItemTypeEnum
        ''' </summary>
        Private Function ParseFrequency(ByVal str As String, ByRef band As MediaItemTypeEnum) As String
            ' Reads the leading run of digits and dots and stops at the first other character.
            ' After a full loop, Index equals the length, so the whole string is returned. Input
            ' that starts with a non-digit gives an empty frequency.
            Dim Index As Int32
            Dim DigitCount As Integer

            If Not str Is Nothing Then
                Dim chars() As Char = str.ToCharArray

                Dim IsDecimal As Boolean = False
                For Index = 0 To str.Length - 1
                    If Char.IsDigit(chars(Index)) Then
                        DigitCount += 1
                    ElseIf chars(Index) = "."c Then
                        IsDecimal = True
                    Else
                        Exit For
                    End If
                Next

                Dim freq As String = str.Substring(0, Index)

                ' Set the Radio Band Info
                If XM And Not IsDecimal AndAlso (CInt(freq) < 300) Then
                    band = MediaItemTypeEnum.XM
                ElseIf Sirius And Not IsDecimal AndAlso (CInt(freq) < 300) Then
                    band = MediaItemTypeEnum.Sirius
                ElseIf DigitCount = 1 Then
                    band = MediaItemTypeEnum.WX
                ElseIf IsDecimal Then
                    band = MediaItemTypeEnum.FM
                Else
                    band = MediaItemTypeEnum.AM
                End If

                Return freq
            Else
                Return Nothing
            End If
        End Function

#End Region

#End Region

#Region " Overrides "

        ''' <summary>
        ''' The serial port and threads are released before the base close. On a slave,
        ''' CloseSerialPort finds no port or threads and has nothing to release.
        ''' </summary>
        Public Overrides Sub Close()
            CloseSerialPort()
            MyBase.Close()
        End Sub

        ''' <summary>
        ''' Master and slave query different tuner letters on the same port. The reply's letter is
        ''' what ProcessRxMessage uses to route it back to the right instance.
        ''' </summary>
        Public Overrides Sub GetTunerStatus()
            Dim tunerid As String
            If Me.TunerID.Value = 0 Then
                tunerid = "A"           'Master tuner always query A
            Else
                tunerid = "B"           'Slave tuner always query B
            End If
            SendCommand(NuvoCommandTypes.TunerStatus, tunerid, Nothing)
            Globals.Log("GetTunerStatus() called")
        End Sub

        Public Overrides Sub ProgramPreset(ByVal BankID As Integer, ByVal PresetID As Integer)
        End Sub

        Public Overrides Sub TunerStep(ByVal up As Boolean)
            Dim tunerid As String
            Dim dir As String
            If Me.TunerID.Value = 0 Then
                tunerid = "A"
            Else
                tunerid = "B"
            End If
            If up Then
                dir = "+"
            Else
                dir = "-"
            End If
            SendCommand(NuvoCommandTypes.TunerStep, tunerid, dir)
        End Sub

        Public Overrides Sub TuneToPreset(ByVal BankID As Integer, ByVal PresetID As Integer)
            Dim tunerid As String
            Dim PresetBankID As String
            If Me.TunerID.Value = 0 Then
                tunerid = "A"
            Else
                tunerid = "B"
            End If
            ' The bank and preset are joined with no padding: bank 1 and preset 5 give "15", and
            ' bank 1 and preset 12 give "112".
            PresetBankID = CStr(BankID) & CStr(PresetID)
            SendCommand(NuvoCommandTypes.TunerPreset, tunerid, PresetBankID)
        End Sub

        Public Overrides Sub TuneToStation(ByVal station As String)
            Dim tunerid As String
            If Me.TunerID.Value = 0 Then
                tunerid = "A"
            Else
                tunerid = "B"
            End If
            Dim band As MediaItemTypeEnum
            ' The band is inferred from the station text by ParseFrequency, so "101.5" is tuned as
            ' FM and "1530" as AM. A DAB band is never produced, and nothing is sent for it.
            Dim StationFreq As String = ParseFrequency(station, band)
            ' The band change is queued before the frequency, and the send thread keeps that order
            ' on the wire.
            SetTunerBand(band)
            Select Case band

                Case MediaItemTypeEnum.AM
                    SendCommand(NuvoCommandTypes.TunerAMFreq, tunerid, StationFreq)
                Case MediaItemTypeEnum.FM
                    SendCommand(NuvoCommandTypes.TunerFMFreq, tunerid, StationFreq)
                Case MediaItemTypeEnum.WX
                    SendCommand(NuvoCommandTypes.TunerWXBand, tunerid, StationFreq)
                Case MediaItemTypeEnum.XM
                    SendCommand(NuvoCommandTypes.TunerXMFreq, tunerid, StationFreq)
                Case MediaItemTypeEnum.Sirius
                    SendCommand(NuvoCommandTypes.TunerSiriusFreq, tunerid, StationFreq)
            End Select
        End Sub

        ''' <summary>
        ''' The mono or stereo command is queued ahead of the tuning commands.
        ''' </summary>
        Public Overrides Sub TuneToStation(ByVal station As String, ByVal mode As TunerModeTypes)
            SetTunerMode(mode)
            TuneToStation(station)
        End Sub

        Public Overrides Sub SetTunerBand(ByVal band As MediaItemTypeEnum)
            Dim tunerid As String
            If Me.TunerID.Value = 0 Then
                tunerid = "A"
            Else
                tunerid = "B"
            End If

            'Only change bands if we have to
            If StationBand.Value <> band Then
                Select Case band
                    Case MediaItemTypeEnum.AM
                        SendCommand(NuvoCommandTypes.TunerChangeToAM, tunerid, Nothing)
                    Case MediaItemTypeEnum.Sirius
                        SendCommand(NuvoCommandTypes.TunerChangeToSirius, tunerid, Nothing)
                    Case MediaItemTypeEnum.FM
                        SendCommand(NuvoCommandTypes.TunerChangeToFM, tunerid, Nothing)
                    Case MediaItemTypeEnum.WX
                        SendCommand(NuvoCommandTypes.TunerChangeToWX, tunerid, Nothing)
                    Case MediaItemTypeEnum.XM
                        SendCommand(NuvoCommandTypes.TunerChangeToXM, tunerid, Nothing)
                    Case MediaItemTypeEnum.DAB
                        SendCommand(NuvoCommandTypes.TunerChangeToDAB, tunerid, Nothing)
                End Select
            End If
        End Sub

        Public Overrides Sub SetTunerMode(ByVal mode As TunerModeTypes)
            Dim tunerid As String
            If Me.TunerID.Value = 0 Then
                tunerid = "A"
            Else
                tunerid = "B"
            End If
            ' Any mode other than Mono selects stereo.
            If mode = TunerModeTypes.Mono Then
                SendCommand(NuvoCommandTypes.TunerMono, tunerid, Nothing)
            Else
                SendCommand(NuvoCommandTypes.TunerStereo, tunerid, Nothing)
            End If
        End Sub

        Public Overrides Sub SetTunerPower(ByVal power As Boolean)
            Dim tunerid As String
            If Me.TunerID.Value = 0 Then
                tunerid = "A"
            Else
                tunerid = "B"
            End If
            If power Then
                SendCommand(NuvoCommandTypes.TunerOn, tunerid, Nothing)
            Else
                SendCommand(NuvoCommandTypes.TunerOff, tunerid, Nothing)
            End If
        End Sub

        Public Overrides Sub TunerScan(ByVal Start As Boolean)
            Dim tunerid As String
            If Me.TunerID.Value = 0 Then
                tunerid = "A"
            Else
                tunerid = "B"
            End If
            ' The same scan command is sent to start and to stop scanning; only _InScanMode
            ' records which one was meant.
            _InScanMode = Start
            SendCommand(NuvoCommandTypes.TunerScan, tunerid, Nothing)
        End Sub


        Public Overrides Sub TunerSeek(ByVal up As Boolean)
            Dim tunerid As String
            If Me.TunerID.Value = 0 Then
                tunerid = "A"
            Else
                tunerid = "B"
            End If
            Dim dir As String
            If up Then
                dir = "+"
            Else
                dir = "-"
            End If
            ' Seek and TunerStep use the same "+"/"-" direction argument and differ only in the
            ' command type.
            SendCommand(NuvoCommandTypes.TunerSeek, tunerid, dir)
        End Sub

#End Region

    End Class

End Namespace
