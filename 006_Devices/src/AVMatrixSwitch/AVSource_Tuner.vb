' Models a tuner input on an AV matrix switch as an abstract class, plus two concrete branches:
' one that talks to a tuner module over a serial link and one that sends every tuner command
' through its matrix object. The base class keeps tuner state in properties that are not saved to
' config. It turns property changes that did not come from the device into abstract Set calls, and
' it merges the configured bands with the bands the module supports. The serial branch opens
' either a local port or the BarixPort network link, then splits traffic over three paths. The
' port's RxByte event frames bytes into a receive queue, one thread passes each framed message to
' ProcessRxMessage, and another thread drains the send queue that EnqueueMessage fills. The matrix
' branch passes each call to prvMatrix and turns one-based bank and preset numbers into zero-based
' ones.
Imports System.Threading
Imports Devices.BaseObjects
Imports Devices.AVMatrixSwitch
Imports Devices.SerialInterface
Imports Remote

Namespace AVMatrixSwitch
    ''' <summary>
    ''' Abstract tuner source that owns the station and band properties and the configured band set;
    ''' subclasses supply the transport through the MustOverride members.
    ''' </summary>
    Public MustInherit Class AVSource_Tuner
        Inherits AVSource
        Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
            ' In VB, field initializers run right after MyBase.New, so Power, the Station
            ' properties and MonoOrStereo already exist when their Persist flags are set below.
            MyBase.New(Parent, Type, Name)
            ' Keep tuner state properties from being persisted to config xml file
            Power.Persist = False
            StationSetting.Persist = False
            StationDescription.Persist = False
            StationChannelInfo.Persist = False
            StationTitle.Persist = False
            StationArtist.Persist = False
            StationAlbum.Persist = False
            StationCategory.Persist = False
            StationBand.Persist = False
            StationPresetBankID.Persist = False
            StationPresetID.Persist = False
            MonoOrStereo.Persist = False
            StationArtworkID.Persist = False
            ' One object-level handler sees every property change on this source and sends the
            ' relevant ones on to the tuner.
            AddHandler NotifyPropertyChanged, AddressOf TunerPropertyChangedHandler
        End Sub
        Public Overrides Sub Init()
            ' The guard makes a second Init call do nothing.
            If Not Initialized Then
                MyBase.Init()
            End If
        End Sub
        Public Sub TunerPropertyChangedHandler(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)

            ' Changes that arrive before initialization are ignored, so values loaded at startup
            ' send no commands to the hardware.
            If Initialized Then
                ' Values the device itself reported are skipped, so a status update from the tuner
                ' is not sent straight back to it as a command.
                If (e.ChangeBy <> ChangedByEnum.Device) Then
                    Select Case e.PropertyName
                        Case "Tuner Power"
                            SetTunerPower(CBool(e.NewValue))

                        Case "Station Band"
                            ' The property is stored as an Integer, so it passes through CInt
                            ' before being cast to the band enum.
                            SetTunerBand(CType(CInt(e.NewValue), MediaItemTypeEnum))

                        Case "Enable XM"
                            ' Each Enable case sets or clears one bit in _TunerTypesConfigured.
                            ' For example, turning Enable XM off clears only the XM bit and leaves
                            ' AM and FM as they were.
                            If CBool(e.NewValue) Then
                                _TunerTypesConfigured = _TunerTypesConfigured Or MediaItemTypeEnum.XM
                            Else
                                _TunerTypesConfigured = _TunerTypesConfigured And Not MediaItemTypeEnum.XM
                            End If

                        Case "Enable Sirius"
                            If CBool(e.NewValue) Then
                                _TunerTypesConfigured = _TunerTypesConfigured Or MediaItemTypeEnum.Sirius
                            Else
                                _TunerTypesConfigured = _TunerTypesConfigured And Not MediaItemTypeEnum.Sirius
                            End If

                        Case "Enable DAB"
                            If CBool(e.NewValue) Then
                                _TunerTypesConfigured = _TunerTypesConfigured Or MediaItemTypeEnum.DAB
                            Else
                                _TunerTypesConfigured = _TunerTypesConfigured And Not MediaItemTypeEnum.DAB
                            End If
                    End Select
                End If
            End If
        End Sub
#Region " Properties "
        ''' <summary>
        ''' Capability flags for the module. The stored value is returned unchanged unless RDS must
        ''' be hidden.
        ''' </summary>
        Public Property TunerControls() As TunerCapabilitiesEnum
            Get
                ' make sure we do not return RDS if RDS is disabled
                If (CBool(_TunerControls And TunerCapabilitiesEnum.RDS)) Then
                    ' With _TunerControls holding RDS plus other flags and EnableRDS off, the
                    ' getter returns the same flags with only the RDS bit removed, and the stored
                    ' field is left untouched.
                    If Not EnableRDS.Value Then
                        Return _TunerControls And Not TunerCapabilitiesEnum.RDS
                    End If
                End If
                Return _TunerControls
            End Get
            Set(ByVal value As TunerCapabilitiesEnum)
                _TunerControls = value
            End Set
        End Property
        ' The user table assigns which tuner types are available to a matrix input.
        ' A tuner type can only be supported if it is enabled in the user table 
        ' AND the tuner module supports that type.
        Public Property TunerTypesConfigured() As MediaItemTypeEnum
            Get
                ' first we add all tuner types configured in the property 'TunerTypesConfigured'
                ' then we check if that tuner type is enabled in that user table and
                ' by the tuner module.
                Dim TempVal As MediaItemTypeEnum = CType(_TunerTypesConfigured, MediaItemTypeEnum)

                ' Each optional band is OR-ed in only when its Enable property is on and the
                ' module's capabilities carry the matching Optional flag. The getter only adds
                ' bits, so any band already set in the field is returned as it is.
                If EnableDAB.Value And CBool(_TunerControls And TunerCapabilitiesEnum.DABOptional) Then
                    TempVal = TempVal Or MediaItemTypeEnum.DAB
                End If

                ' Example: the field holds AM|FM, EnableXM is True and _TunerControls includes
                ' XMOptional, so the result is AM|FM|XM. If EnableXM were False, the result would
                ' stay AM|FM.
                If EnableXM.Value And CBool(_TunerControls And TunerCapabilitiesEnum.XMOptional) Then
                    TempVal = TempVal Or MediaItemTypeEnum.XM
                End If

                If EnableSirius.Value And CBool(_TunerControls And TunerCapabilitiesEnum.SiriusOptional) Then
                    TempVal = TempVal Or MediaItemTypeEnum.Sirius
                End If

                Return TempVal
            End Get
            Set(ByVal value As MediaItemTypeEnum)
                ' The value is stored as a plain Integer. The getter casts it back and adds the
                ' optional bands.
                _TunerTypesConfigured = CInt(value)
            End Set
        End Property

        ''' <summary>
        ''' XM, DAB, Sirius and AMFM all test bits of the merged TunerTypesConfigured getter, not
        ''' the raw field, so the Enable properties and module capabilities both count.
        ''' </summary>
        Public ReadOnly Property XM() As Boolean
            Get
                If CBool(TunerTypesConfigured And MediaItemTypeEnum.XM) Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property DAB() As Boolean
            Get
                If CBool(TunerTypesConfigured And MediaItemTypeEnum.DAB) Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property Sirius() As Boolean
            Get
                If CBool(TunerTypesConfigured And MediaItemTypeEnum.Sirius) Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property AMFM() As Boolean
            Get
                ' True when either the AM bit or the FM bit is set. One band alone is enough.
                If CBool((TunerTypesConfigured And MediaItemTypeEnum.AM) _
                    Or (TunerTypesConfigured And MediaItemTypeEnum.FM)) Then
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Maps a source type to a fixed capability flag set. Each integer literal is converted to
        ''' TunerCapabilitiesEnum on return.
        ''' </summary>
        Public Shared Function TunerCapabilities(ByVal TunerType As SourceTypeEnum) As TunerCapabilitiesEnum

            Select Case TunerType
                Case SourceTypeEnum.Tuner_AMFM_Sirius_DAB
                    Return 25071
                Case SourceTypeEnum.Tuner_AMFM_Sirius_DAB_2
                    Return 25010
                ' Both Sirius source variants share a single capability set.
                Case SourceTypeEnum.Tuner_AMFM_Sirius,
                    SourceTypeEnum.Tuner_AMFM_Sirius_2
                    Return 9903
                Case SourceTypeEnum.Tuner_AMFM_RDS
                    Return 703
                Case SourceTypeEnum.Tuner_AMFM_DAB
                    Return 17071
                Case SourceTypeEnum.Tuner_XM_2
                    Return 1184
                Case SourceTypeEnum.Tuner_AMFM_XM_Sirius_DAB
                    Return 32674
                Case SourceTypeEnum.Tuner_AMFM
                    Return 950
                Case SourceTypeEnum.Tuner_Sirius
                    Return 1440
                Case SourceTypeEnum.Tuner_XM
                    Return 1440
            End Select

            ' Any source type not listed falls through to here, is logged, and gets no
            ' capabilities (0).
            ApplicationGlobals.Globals.Log("Capabilities for unknown tuner type was requested")
            Return 0 ' for all unlisted or unknown types, return nothing
        End Function

        ''' <summary>
        ''' Gives the bands a source type can carry. The _2 variants return the same sets as their
        ''' base types.
        ''' </summary>
        Public Shared Function TunerTypesSupported(ByVal TunerType As SourceTypeEnum) As MediaItemTypeEnum
            Select Case TunerType
                Case SourceTypeEnum.Tuner_AMFM_Sirius_DAB
                    Return MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM Or MediaItemTypeEnum.Sirius Or MediaItemTypeEnum.DAB

                Case SourceTypeEnum.Tuner_AMFM_Sirius_DAB_2
                    Return MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM Or MediaItemTypeEnum.Sirius Or MediaItemTypeEnum.DAB

                Case SourceTypeEnum.Tuner_AMFM_RDS
                    Return MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM

                Case SourceTypeEnum.Tuner_AMFM_Sirius,
                    SourceTypeEnum.Tuner_AMFM_Sirius_2
                    Return MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM Or MediaItemTypeEnum.Sirius

                Case SourceTypeEnum.Tuner_AMFM_DAB
                    Return MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM Or MediaItemTypeEnum.DAB

                Case SourceTypeEnum.Tuner_XM_2
                    Return MediaItemTypeEnum.XM

                Case SourceTypeEnum.Tuner_AMFM_XM_Sirius_DAB
                    Return MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM Or MediaItemTypeEnum.XM Or MediaItemTypeEnum.Sirius Or MediaItemTypeEnum.DAB

                Case SourceTypeEnum.Tuner_AMFM
                    Return MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM

                Case SourceTypeEnum.Tuner_Sirius
                    Return MediaItemTypeEnum.Sirius

                Case SourceTypeEnum.Tuner_XM
                    Return MediaItemTypeEnum.XM
            End Select

            ' Unknown types are logged and get an empty band set (0), so XM, DAB, Sirius and AMFM
            ' would all read False from this source.
            ApplicationGlobals.Globals.Log("TunerTypesSupported() was requested for unknown tuner type")
            Return 0
        End Function

#End Region

#Region " Public Interface (Abstract) "
        ''' <summary>
        ''' Transport-specific operations that subclasses must implement. The property handler above
        ''' calls SetTunerPower and SetTunerBand.
        ''' </summary>
        Public MustOverride Sub SetTunerPower(power As Boolean)
        Public MustOverride Sub SetTunerMode(mode As TunerModeTypes)
        Public MustOverride Sub SetTunerBand(band As MediaItemTypeEnum)
        Public MustOverride Sub TunerStep(up As Boolean)
        Public MustOverride Sub TunerSeek(up As Boolean)

        Public MustOverride Sub TunerScan(Start As Boolean)

        Public MustOverride Sub TuneToPreset(BankID As Integer, presetID As Integer)
        Public MustOverride Sub ProgramPreset(BankID As Integer, presetID As Integer)

        Public MustOverride Sub TuneToStation(station As String)
        Public MustOverride Sub TuneToStation(station As String, mode As TunerModeTypes)
        Public MustOverride Sub GetTunerStatus()

#End Region

        ''' <summary>
        ''' Power defaults to on. The Station properties below start empty or zero and hold what the
        ''' tuner last reported or was told.
        ''' </summary>
        Public Power As New PropertyBoolean(Me, "Tuner Power", True, ReadWritePropertyEnum.ReadWriteProperty)

        Public StationSetting As New PropertyString(Me, "Station Setting", "", ReadWritePropertyEnum.ReadWriteProperty)
        Public StationDescription As New PropertyString(Me, "Station Description", "", ReadWritePropertyEnum.ReadWriteProperty)
        Public StationChannelInfo As New PropertyString(Me, "Station Channel Info", "", ReadWritePropertyEnum.ReadWriteProperty)
        Public StationTitle As New PropertyString(Me, "Station Title", "", ReadWritePropertyEnum.ReadWriteProperty)
        Public StationArtist As New PropertyString(Me, "Station Artist", "", ReadWritePropertyEnum.ReadWriteProperty)
        Public StationAlbum As New PropertyString(Me, "Station Album", "", ReadWritePropertyEnum.ReadWriteProperty)
        Public StationCategory As New PropertyString(Me, "Station Category", "", ReadWritePropertyEnum.ReadWriteProperty)
        Public StationBand As New PropertyInteger(Me, "Station Band", 2, ReadWritePropertyEnum.ReadWriteProperty)
        Public StationPresetBankID As New PropertyInteger(Me, "Station Preset Bank", 0, ReadWritePropertyEnum.ReadWriteProperty)
        Public StationPresetID As New PropertyInteger(Me, "Station Preset", 0, ReadWritePropertyEnum.ReadWriteProperty)
        Public StationArtworkID As New PropertyString(Me, "Station Artwork", "", ReadWritePropertyEnum.ReadWriteProperty)

        ''' <summary>
        ''' TuneToStation(String) in the matrix-driven subclass reads this value as the tuning mode.
        ''' </summary>
        Public MonoOrStereo As New PropertyInteger(Me, "Mono or Stereo", 1, ReadWritePropertyEnum.ReadWriteProperty)
        ' these properties are coming from the User Table - Audio Sources.
        Public EnableDAB As New PropertyBoolean(Me, "Enable DAB", False, ReadWritePropertyEnum.ReadWriteProperty)
        Public EnableXM As New PropertyBoolean(Me, "Enable XM", False, ReadWritePropertyEnum.ReadWriteProperty)
        Public EnableSirius As New PropertyBoolean(Me, "Enable Sirius", False, ReadWritePropertyEnum.ReadWriteProperty)
        Public EnableRDS As New PropertyBoolean(Me, "Enable RDS", True, ReadWritePropertyEnum.ReadWriteProperty)

        ''' <summary>
        ''' Configured bands as raw MediaItemTypeEnum bits. It is changed by the setter and by the
        ''' Enable property cases in the handler.
        ''' </summary>
        Private _TunerTypesConfigured As Integer
        Private _TunerControls As TunerCapabilitiesEnum
        ''' <summary>
        ''' Friend so subclasses in this assembly can read it. The matrix subclass sets it whenever
        ''' a scan starts or stops.
        ''' </summary>
        Friend _InScanMode As Boolean

    End Class
    ''' <summary>
    ''' Serial-link tuner. Subclasses define message framing and parsing through the four
    ''' MustOverride members in the Serial Port region, and send by way of EnqueueMessage.
    ''' </summary>
    Public MustInherit Class AVSource_Tuner_RS232
        Inherits AVSource_Tuner
        ''' <summary>
        ''' When BarixPort is True, traffic goes over the network link at BarixIPAddress. When it is
        ''' False, it uses the local port numbered by Port. BaudRate applies to both.
        ''' </summary>
        Public BarixPort As New PropertyBoolean(Me, "Barix Serial Port", False, ReadWritePropertyEnum.ReadWriteProperty)
        Public Port As New PropertyInteger(Me, "SerialPort", 1, ReadWritePropertyEnum.ReadWriteProperty)
        Public BarixIPAddress As New PropertyString(Me, "Barix IP Address", "0.0.0.0", ReadWritePropertyEnum.ReadWriteProperty)
        ''' <summary>
        ''' Read-only status, set to "Open" or "Closed" by the open and close routines and never
        ''' saved to config.
        ''' </summary>
        Public PortStatus As New PropertyString(Me, "SerialPortStatus", "Closed", ReadWritePropertyEnum.ReadOnlyProperty)
        Public BaudRate As New PropertyInteger(Me, "Baud", 38400, ReadWritePropertyEnum.ReadWriteProperty)

        Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
            MyBase.New(Parent, Type, Name)
            PortStatus.Persist = False
            ' Both queues are synchronized wrappers and are also locked on SyncRoot wherever they
            ' are used, because the port event and two worker threads reach them concurrently.
            SendMessageQueue = Collections.Queue.Synchronized(New Collections.Queue)
            ReceiveMessageQueue = Collections.Queue.Synchronized(New Collections.Queue)
            prvMaxMessageSize = MaxMessageSize()
            ' ReDim takes an upper bound, so the buffer holds MaxMessageSize plus one bytes. A
            ' maximum of 100 gives indices 0 to 100.
            ReDim RxByteArray(prvMaxMessageSize)
            ' Only a change to Port reopens the link here. Changing the baud rate or the Barix
            ' settings takes effect on the next open.
            AddHandler Port.NotifyPropertyChanged, AddressOf SerialPortChangedEventHandler
        End Sub
        Public Overrides Sub Init()
            If Not Initialized Then
                MyBase.Init()
                ' OpenSerialPort does nothing unless Initialized is set, so it is called only
                ' after the base Init.
                OpenSerialPort()
            End If
        End Sub
        Public Overrides Sub Close()
            ' The port and both threads are shut down before the base class closes.
            CloseSerialPort()
            MyBase.Close()
        End Sub

#Region "Serial Port"
        Public MustOverride Function IsStartOfMessage(ByVal RxByte As Byte) As Boolean
        Public MustOverride Function IsEndOfMessage(ByVal RxByte As Byte, ByVal Message() As Byte, ByVal Size As Byte) As Boolean
        Public MustOverride Function MaxMessageSize() As Integer
        Public MustOverride Sub ProcessRxMessage(ByVal Message() As Byte, ByVal MessageSize As Integer, ByVal MessageID As Integer)

        Private SendMessageThread As Thread
        Private SendMessageQueue As Collections.Queue
        Private ReceiveMessageThread As Thread
        Private ReceiveMessageQueue As Collections.Queue

        Private SerPort As SerialPortBase
        Private BarixSerPort As BarixSerialPort
        Private RxByteArray() As Byte
        Private prvMaxMessageSize As Integer

        'this will close the serial port and then re open the serial port
        Public Sub SerialPortChangedEventHandler(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
            OpenSerialPort()
        End Sub

        Private Sub CloseSerialPort()
            Try
                If Not SerPort Is Nothing Then
                    ' The receive handler is detached first, so no more bytes reach ProcessRxByte
                    ' while the port is closing.
                    RemoveHandler SerPort.RxByte, AddressOf ProcessRxByte

                    If SerPort.Online Then
                        SerPort.Flush()
                        SerPort.Close()
                        SerPort = Nothing
                        PortStatus.Value = "Closed"
                    End If

                End If

                ' Each port kind is checked on its own, so whichever object exists is closed even
                ' if BarixPort changed since it was opened.
                If Not (BarixSerPort Is Nothing) Then
                    RemoveHandler BarixSerPort.RxByte, AddressOf ProcessRxByte

                    BarixSerPort.Dispose()
                    BarixSerPort = Nothing
                    PortStatus.Value = "Closed"

                End If

            Catch ex As Exception
                ApplicationGlobals.Globals.Log("Exception in CloserSerialPort().ClosePort: " & ex.ToString)
            End Try

            ' Stopping the threads has its own Try, so the worker threads are still stopped even
            ' if closing the port threw.
            Try
                StopThreads()
            Catch ex As Exception
                ApplicationGlobals.Globals.Log("Exception in CloserSerialPort().StopThreads: " & ex.ToString)
            End Try
        End Sub

        'this will close the serial port and then re open the serial port
        Private Function OpenSerialPort() As Boolean
            Dim openStatus As Boolean = False

            If Initialized Then
                Try
                    ' Closing first makes every call a full reopen. The old port, its handler and
                    ' both threads are released before new ones are made.
                    CloseSerialPort()

                    'If we are doing a serial port via the barix module then the code here has to be different.
                    If BarixPort.Value Then
                        BarixSerPort = New BarixSerialPort(System.Net.IPAddress.Parse(BarixIPAddress.Value), BaudRate.Value)
                        AddHandler BarixSerPort.RxByte, AddressOf ProcessRxByte
                        openStatus = BarixSerPort.Open()
                    Else
                        SerPort = SerialPortBase.GetSerialPort(Port.GetValue, BaudRate.Value, System.IO.Ports.Handshake.None)
                        AddHandler SerPort.RxByte, AddressOf ProcessRxByte
                        ' Both branches wire ProcessRxByte before Open, so no early bytes are
                        ' missed.
                        openStatus = SerPort.Open()
                    End If

                    ' Threads start only after a successful open. A failed open leaves PortStatus
                    ' "Closed" and no workers running.
                    If openStatus Then
                        PortStatus.Value = "Open"
                        StartThreads()
                    End If

                Catch ex As Exception
                    ' IPAddress.Parse throws on a malformed address. The handler lands here,
                    ' logs the failure, resets the address when the Barix link is in use, and
                    ' returns False with PortStatus left "Closed" and no threads started.
                    ApplicationGlobals.Globals.Log("Exception in OpenSerialPort(): " & ex.ToString)
                    If BarixPort.Value Then
                        BarixIPAddress.Value = "0.0.0.0"
                    End If
                End Try
            End If

            ' Returns whether the open succeeded. The callers shown here ignore the result.
            Return openStatus
        End Function

        ''' <summary>
        ''' Checks only the port kind chosen by the current BarixPort value, and returns False when
        ''' that object is Nothing.
        ''' </summary>
        Private Function SerialPortOnline() As Boolean

            If BarixPort.Value Then
                If Not (BarixSerPort Is Nothing) Then
                    Return BarixSerPort.Online
                End If
            Else
                If Not (SerPort Is Nothing) Then
                    Return SerPort.Online()
                End If
            End If

            Return False

        End Function

        Private Sub ReOpenSerialPort(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
            If Initialized Then
                OpenSerialPort()
            End If
        End Sub

        Private Sub SetBarixSerialPort(ByVal IPAddress As String)
            BarixIPAddress.Value = IPAddress
            BarixPort.Value = True
        End Sub

        'This will stop the comm port threads
        Private Sub StopThreads()
            ' Waits up to 11 checks of 20 ms (about 220 ms) for the send thread to end. If it is
            ' still alive, it is aborted and joined for up to 100 ms.
            Try
                If (Not (Me.SendMessageThread Is Nothing)) Then
                    For i As Integer = 0 To 10 Step 1
                        If (Not (SendMessageThread.IsAlive)) Then
                            Exit For
                        Else
                            Threading.Thread.Sleep(20)
                        End If
                    Next

                    If (SendMessageThread.IsAlive) Then
                        SendMessageThread.Abort()
                        SendMessageThread.Join(100)
                    End If

                End If
            Catch ex As Exception
                ApplicationGlobals.Globals.Log("Exception in AVSource_Tuner_RS232.StopThreads(): " & ex.ToString)
            Finally
                ' Cleared in Finally so the next StartThreads always creates a new thread, even if
                ' the abort threw.
                SendMessageThread = Nothing
            End Try

            Try
                If (Not (Me.ReceiveMessageThread Is Nothing)) Then
                    ' This loop checks IsAlive up to 11 times with no sleep before aborting the
                    ' receive thread and joining it for up to 100 ms.
                    For i As Integer = 0 To 10 Step 1
                        If (Not (ReceiveMessageThread.IsAlive)) Then
                            Exit For
                        End If
                    Next

                    If (ReceiveMessageThread.IsAlive) Then
                        ReceiveMessageThread.Abort()
                        ReceiveMessageThread.Join(100)
                    End If

                End If
            Catch ex As Exception
                ApplicationGlobals.Globals.Log("Exception in AVSource_Tuner_RS232.StopThreads(): " & ex.ToString)
            Finally
                ReceiveMessageThread = Nothing
            End Try
        End Sub

        Private Sub SerialPortSendCommand(ByVal cmd() As Byte, ByVal bytes As Integer)
            If BarixPort.Value Then
                ' The null-conditional calls send nothing when the selected port object is
                ' Nothing.
                BarixSerPort?.SendCommand(cmd, bytes)
            Else
                SerPort?.SendCommand(cmd, bytes)
            End If
        End Sub

        Private Sub StartThreads()
            ' Called only from OpenSerialPort after a successful open, and always after
            ' StopThreads has cleared both thread fields.
            SendMessageThread = New Thread(AddressOf ProcessSendMessageQueue)
            SendMessageThread.Name = "Tuner Process Send Message Thread"
            SendMessageThread.Start()
            Threading.Thread.Sleep(10)

            ReceiveMessageThread = New Thread(AddressOf ProcessReceiveMessageQueue)
            ReceiveMessageThread.Name = "Tuner Process Receive Message Thread"
            ReceiveMessageThread.Start()
            Threading.Thread.Sleep(10)
        End Sub

        ''' <summary>
        ''' Friend entry point that subclasses use to queue an outgoing command. The send thread
        ''' picks it up.
        ''' </summary>
        Friend Sub EnqueueMessage(ByVal elem As QueueElement)
            SyncLock SendMessageQueue.SyncRoot
                SendMessageQueue.Enqueue(elem)
            End SyncLock
        End Sub

        Private Sub ProcessSendMessageQueue()
            While True

                ' While the link is offline, queued commands wait. Nothing is dropped.
                If SerialPortOnline() Then
                    If SendMessageQueue.Count > 0 Then
                        Dim q As QueueElement
                        Dim i As Integer

                        SyncLock SendMessageQueue.SyncRoot
                            ' At most one message is sent per pass, and each pass ends with a 100
                            ' ms sleep, so sending is capped at about ten commands per second.
                            q = CType(SendMessageQueue.Dequeue, QueueElement)
                        End SyncLock

                        ' The ID and each byte are logged as two-digit hex. An ID of 5 appears as
                        ' "05" and a byte of 255 as "FF".
                        ApplicationGlobals.Globals.Log("Tuner Command (ID " & q.ID.ToString("X2") & "): ")

                        For i = 0 To q.Size - 1
                            ApplicationGlobals.Globals.Log(q.Message(i).ToString("X2") & " ")
                        Next
                        ApplicationGlobals.Globals.Log(vbCrLf)
                        SerialPortSendCommand(q.Message, q.Size)
                    End If
                End If
                Threading.Thread.Sleep(100)
            End While
        End Sub

        ' Most Russound tuner modules talk at low baud rates and if the user asks things like artist and album text beginning the tuner has to respond w thousands of characters.
        ' So, we need a fast receiver routine that only does the minimum processing and let another thread process the incoming queue. If we do heavy handed processing of
        ' messages in here we can get a queue overrun because the module ignores the hardware handshake and keeps sending and we can not unload the queue fast enough. We would get
        ' partial image of action a message in the queue and the rx process would get confused.
        Public Enum RxMessageStateEnum
            StartOfMessage
            BodyOfMessage
        End Enum

        ''' <summary>
        ''' Runs on the port's receive event and only frames bytes; parsing is left to the receive
        ''' thread. The Static locals keep the byte count and framing state from one byte to the
        ''' next within this instance.
        ''' </summary>
        Public Sub ProcessRxByte(ByVal RxByte As Byte)
            Static RxByteCount As Integer = 0
            Static RxMessageState As RxMessageStateEnum = RxMessageStateEnum.StartOfMessage
            Try
                Select Case RxMessageState
                    Case RxMessageStateEnum.StartOfMessage   ' look for start of message
                        ' Bytes that arrive before a start byte are discarded. A start byte is
                        ' stored at index 0 and the count becomes 1.
                        If IsStartOfMessage(RxByte) Then
                            RxByteArray(0) = RxByte
                            RxByteCount = 1
                            RxMessageState = RxMessageStateEnum.BodyOfMessage
                        End If
                    Case RxMessageStateEnum.BodyOfMessage
                        RxByteArray(RxByteCount) = RxByte
                        RxByteCount = RxByteCount + 1

                        ' look for end of message, or buffer over run.
                        If IsEndOfMessage(RxByte, RxByteArray, CByte(RxByteCount)) Then
                            SyncLock ReceiveMessageQueue.SyncRoot
                                ' Each complete message is queued together with its length, so
                                ' ProcessRxMessage receives the size as well as the bytes.
                                ReceiveMessageQueue.Enqueue(New QueueElement(RxByteArray, RxByteCount, False))
                            End SyncLock
                            RxMessageState = RxMessageStateEnum.StartOfMessage
                        ElseIf RxByteCount >= RxByteArray.Length Then
                            RxMessageState = RxMessageStateEnum.StartOfMessage
                        End If
                End Select
            Catch ex As Exception
                ApplicationGlobals.Globals.Log(ex.Message)
            End Try
        End Sub

        Private Sub ProcessReceiveMessageQueue()
            While True
                ' Messages are handled one at a time, in arrival order. The thread sleeps 50 ms
                ' only when the queue is empty.
                If ReceiveMessageQueue.Count > 0 Then
                    Dim q As QueueElement
                    SyncLock ReceiveMessageQueue.SyncRoot
                        q = CType(ReceiveMessageQueue.Dequeue, QueueElement)
                    End SyncLock
                    ProcessRxMessage(q.Message, q.Size, q.ID)
                Else
                    Threading.Thread.Sleep(50)
                End If
            End While
        End Sub
#End Region

    End Class
    ''' <summary>
    ''' Tuner that has no link of its own. Every command is sent to prvMatrix, cast to
    ''' Russound_CAV_6_6, with this source's SourceID.
    ''' </summary>
    Public MustInherit Class AVSource_Russound_Tuner

        Inherits AVSource_Tuner
        Const PresetsPerBank As Integer = 6
        ' Most Russound tuner modules talk at low baud rates, and if the user asks things like artist and album text at the beginning the tuner has to respond with thousands of characters.
        ' So, we need a fast receiver routine that only does the minimum processing and let another thread process the incoming queue. If we do heavy handed processing of
        ' messages in here we can get a queue overrun, because the module ignores the hardware handshake and keeps sending and we can not unload the queue fast enough. We would get
        ' partial image of action a message in the queue and the rx process would get confused.

#Region " GUI Control "

        'Construction Deletion Initialization
        Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
            MyBase.New(Parent, Type, Name)
        End Sub

        Public Overrides Sub Init()
            If Not Initialized Then
                MyBase.Init()
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Empty: this tuner has no status request to send.
        ''' </summary>
        Public Overrides Sub GetTunerStatus()
        End Sub

        Public Overrides Sub ProgramPreset(BankID As Integer, presetID As Integer)
            ' Bank and preset numbers come in one-based and are passed on zero-based, so bank 1,
            ' preset 3 becomes 0, 2.
            CType(prvMatrix, Russound_CAV_6_6).TunerSavePreset(SourceID.Value, BankID - 1, presetID - 1)

        End Sub

        Public Overrides Sub TunerStep(up As Boolean)
            ' Up and down map to the matrix's Up and Down search modes.
            If up Then Call CType(prvMatrix, Russound_CAV_6_6).TunerScanSeekStart(SourceID.Value, Russound_CAV_6_6.TunerSearchMode.Up) Else Call CType(prvMatrix, Russound_CAV_6_6).TunerScanSeekStart(SourceID.Value, Russound_CAV_6_6.TunerSearchMode.Down)
        End Sub
        Public Overrides Sub TuneToPreset(ByVal BankID As Integer, ByVal PresetID As Integer)
            CType(prvMatrix, Russound_CAV_6_6).TunerSelectPreset(SourceID.Value,
                                                                 BankID - 1,
                                                                 PresetID - 1)
        End Sub
        Public Overrides Sub TuneToStation(ByVal station As String)
            ' Falls back to the stored MonoOrStereo value as the mode.
            TuneToStation(station, MonoOrStereo.Value)
        End Sub
        Public Overrides Sub SetTunerBand(ByVal band As MediaItemTypeEnum)
            CType(prvMatrix, Russound_CAV_6_6).TunerSelectBand(Me.SourceID.Value, band)
        End Sub
        Public Overrides Sub SetTunerMode(ByVal mode As TunerModeTypes)
            CType(prvMatrix, Russound_CAV_6_6).TunerSelectStereoMono(Me.SourceID.Value, mode)
        End Sub
        Public Overrides Sub SetTunerPower(ByVal power As Boolean)
            CType(prvMatrix, Russound_CAV_6_6).TunerPowerOnOff(SourceID.Value, power)
        End Sub
        Public Overrides Sub TuneToStation(ByVal station As String, ByVal mode As TunerModeTypes)
            ' The XM flag from the merged band set is passed along with the station string. The
            ' stereo or mono mode is sent as a second command after tuning.
            CType(prvMatrix, Russound_CAV_6_6).TunerDirectTune(XM, SourceID.Value, station)
            CType(prvMatrix, Russound_CAV_6_6).TunerSelectStereoMono(SourceID.Value, mode)
        End Sub
        Public Overrides Sub TunerScan(ByVal Start As Boolean)
            ' The scan flag is recorded before the start or stop command is sent.
            _InScanMode = Start
            If Start Then
                CType(prvMatrix, Russound_CAV_6_6).TunerScanSeekStart(SourceID.Value, Russound_CAV_6_6.TunerSearchMode.Scan)
            Else
                CType(prvMatrix, Russound_CAV_6_6).TunerScanSeekStop(SourceID.Value)
            End If
        End Sub
        Public Overrides Sub TunerSeek(ByVal up As Boolean)
            ' Starts a search on the matrix in Seek mode.
            CType(prvMatrix, Russound_CAV_6_6).TunerScanSeekStart(SourceID.Value, Russound_CAV_6_6.TunerSearchMode.Seek)
        End Sub

    End Class
End Namespace
