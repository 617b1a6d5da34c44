' Drives an audio/video matrix switch over a serial link, either a local port or a Barix network
' serial device, and keeps arrays of zone and source objects in step with the configured counts.
' Init builds the zones and sources and opens the port. It then starts two worker threads: one
' drains SendMessageQueue to the port, pacing each command by its post-command delay, and one
' hands queued received messages to the derived ProcessRxMessage. Handlers on the shared AVZone
' pre-change event enforce enabled-source masks, release source locks and pause or resume media
' players. A 40-second timer checks wake-up schedules once per minute. Close and Dispose detach
' the shared handlers and stop the port and threads before the base teardown.
Imports System.IO.Ports
Imports Devices.SerialInterface
Imports System.Timers
Imports ApplicationGlobals.Globals

Namespace AVMatrixSwitch
''' <summary>
''' Derived classes supply the model-specific protocol through the MustOverride members. This base
''' class owns the port, the threads, the zone and source arrays and the scheduling logic.
''' </summary>
Public MustInherit Class AVMatrixSwitchBase
	Inherits Devices.BaseObjects.BaseDevice

    ''' <summary>
    ''' Declared with upper bound 64, so there are 65 slots (0 through 64). Only indexes below
    ''' NumberOfSources are filled by CreateZonesAndSources and NumSourcesChanged.
    ''' </summary>
    Public Sources(64) As Devices.AVMatrixSwitch.AVSource
    ''' <summary>
    ''' Same 65-slot layout as Sources. The index of each zone equals its ZoneID, which is what
    ''' OwnsZone relies on to tell this matrix's zones from those of other instances.
    ''' </summary>
    Public Zones(64) As Devices.AVMatrixSwitch.AVZone
    ''' <summary>
    ''' Holds MultiZoneGroup objects. They are searched by ZoneGroupID, closed in Close and scanned
    ''' by the wake-up timer.
    ''' </summary>
    Public MultiZoneGroups As New ArrayList
    Public KeypadHubs As New ArrayList

    ''' <summary>
    ''' Multiplied by the new controller count in NumControllersChanged to give NumberOfZones, so it
    ''' must be set before NumberOfControllers changes.
    ''' </summary>
    Private _ZonesPerController As Integer
    ''' <summary>
    ''' The zone, group and source containers are passed as the parent to every created zone, group
    ''' and source. Init creates them only when they are still Nothing.
    ''' </summary>
    Friend ZoneContainer As AVZoneContainer
    Friend MultiZoneGroupContainer As MultiZoneGroupContainer
    Friend SourceContainer As AVSourceContainer

    ''' <summary>
    ''' These events are Shared, so a handler attached once receives them from every matrix
    ''' instance. The sender argument identifies which matrix raised them.
    ''' </summary>
    Public Shared Event DeviceSettingsChanged(ByVal sender As AVMatrixSwitchBase, ByVal e As Remote.ConfigurationEventArgs)
    Public Shared Event NotifyNumberOfZonesChanged(ByVal sender As AVMatrixSwitchBase, ByVal e As System.EventArgs)
    Public Shared Event NotifyKeypadEvent(ByVal sender As AVMatrixSwitchBase, ByVal e As KeypadEventArgs)
    Public Shared Event NotifyWakeupEvent(ByVal sender As AVMatrixSwitchBase, ByVal e As WakeupEventArgs)
    Public Shared Event NotifySleepEvent(ByVal sender As AVMatrixSwitchBase, ByVal e As SleepEventArgs)

    ''' <summary>
    ''' A change to this property runs NumControllersChanged, which recomputes NumberOfZones and in
    ''' turn creates or disposes zones.
    ''' </summary>
    Public NumberOfControllers As New BaseObjects.PropertyInteger(Me, "NumberOfControllers", 0, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
    ''' <summary>
    ''' Both counts are read-only to the UI. Their change handlers, attached in Init, grow or shrink
    ''' the Sources and Zones arrays.
    ''' </summary>
    Public NumberOfSources As New Devices.BaseObjects.PropertyInteger(Me, "Number of Sources", 0, BaseObjects.ReadWritePropertyEnum.ReadOnlyProperty)
    Public NumberOfZones As New Devices.BaseObjects.PropertyInteger(Me, "Number of Zones", 0, BaseObjects.ReadWritePropertyEnum.ReadOnlyProperty)

    Public ManufacturerModel As New BaseObjects.PropertyInteger(Me, "Manufacturer Model", 0, BaseObjects.ReadWritePropertyEnum.ReadOnlyProperty)
    ''' <summary>
    ''' The property is labeled "Notes" and holds free text; the constructor sets its help tip.
    ''' </summary>
    Public Version As New BaseObjects.PropertyString(Me, "Notes", "", Devices.BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)

    Public KeypadWidth As New BaseObjects.PropertyInteger(Me, "Keypad Width", 12, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)

    ' Serial port properties
    Public BarixPort As New BaseObjects.PropertyBoolean(Me, "Barix Serial Port", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
    ''' <summary>
    ''' Used only when BarixPort is False and passed to SerialPortBase.GetSerialPort.
    ''' UpdateSerialPortUI hides whichever of Port and BarixIPAddress does not apply.
    ''' </summary>
    Public Port As New BaseObjects.PropertyInteger(Me, "SerialPort", 1, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
    Public BarixIPAddress As New BaseObjects.PropertyString(Me, "Barix IP Address", "0.0.0.0", BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
    ''' <summary>
    ''' Set to "Open" or "Closed" by the port methods. The constructor marks it as not persisted, so
    ''' it always starts as "Closed".
    ''' </summary>
    Public PortStatus As New BaseObjects.PropertyString(Me, "SerialPortStatus", "Closed", BaseObjects.ReadWritePropertyEnum.ReadOnlyProperty)
    Public ZonesCustomSorted As New BaseObjects.PropertyBoolean(Me, "Zones Custom Sorted", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
    Public ZoneGroupTurnOnVolume As New BaseObjects.PropertyInteger(Me, "Zone Group Turn On Volume", 40, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)

    ''' <summary>
    ''' At most one of SerPort and BarixSerPort is in use at a time, chosen by BarixPort.
    ''' SerialPortOnline and SerialPortSendCommand follow the same choice.
    ''' </summary>
    Friend SerPort As SerialInterface.SerialPortBase
    Friend BarixSerPort As SerialInterface.BarixSerialPort
    ''' <summary>
    ''' The same rate is passed to both the local and the Barix port when they are opened.
    ''' </summary>
    Friend BaudRate As Integer = 19200

    ' Threads and Message Queues used to offload this processing
    Friend SendMessageThread As System.Threading.Thread
    ''' <summary>
    ''' Both queues are synchronized wrappers and are shared between the worker threads and whatever
    ''' code enqueues QueueElement items. Dequeues also take SyncRoot.
    ''' </summary>
    Friend SendMessageQueue As Queue = System.Collections.Queue.Synchronized(New Queue)
    Friend ReceiveMessageThread As System.Threading.Thread
    Friend ReceiveMessageQueue As Queue = System.Collections.Queue.Synchronized(New Queue)

    ''' <summary>
    ''' Set through the Capabilities property, which can add Display_Do_Not_Scroll from
    ''' configuration. Init reads No_SerialPort from it to decide whether to open a port.
    ''' </summary>
    Private _MatrixCapabilities As MatrixCapabilityFlags
    ''' <summary>
    ''' Default ranges returned by the overridable range properties. Derived classes can override
    ''' the properties or assign new values through them.
    ''' </summary>
    Private Range_EQ_Min As Integer = -10
    Private Range_EQ_Max As Integer = 10
    Private Range_EQ_Step As Integer = 1
    Private Range_Volume_Min As Integer = 0
    Private Range_Volume_Max As Integer = 100
    Private Range_Volume_Step As Integer = 2
    Private Range_Gain_Min As Integer = -14
    Private Range_Gain_Max As Integer = 0
    Private Range_Gain_Step As Integer = 1

    ''' <summary>
    ''' Set only in Close. Both worker loops test it after each pass and exit once it is True.
    ''' </summary>
    Private AppTerminating As Boolean = False

    ' Handle conversions between Index and MatrixSize bit field
    Private ConvertIndexToBit() As Integer = {1, 2, 4, 8, 16, 32, 64, 128, 256, 512, 1024, 2048, 4096, 8192, 16384, 32768}

    ''' <summary>
    ''' Shared by all matrix instances and starting at 1, so the first matrix named "X" becomes
    ''' "X-1" and the next "X-2". AddZoneGroup also uses its current value as a sort index.
    ''' </summary>
    Private Shared InstanceCounter As Integer = 1

    ''' <summary>
    ''' The MustOverride members form the hardware protocol. ProcessRxByte is attached to the port's
    ''' RxByte event, ProcessRxMessage is called by the receive thread, and MakeConnection is
    ''' reached through Connect after range checks.
    ''' </summary>
    Public MustOverride Sub MakeConnection(ByVal source As Integer, ByVal zone As Integer, ByVal flags As AVFlags)
    Public MustOverride Sub RefreshZoneInformation(ByVal zone As Integer)
    Public MustOverride Function CreateZone(ByVal Parent As Devices.BaseObjects.BaseDevice) As AVZone
    Public MustOverride Function CreateSource(ByVal Parent As Devices.BaseObjects.BaseDevice) As AVSource
    Public MustOverride Sub ProcessRxByte(ByVal RxByte As Byte)
    Public MustOverride Sub ProcessRxMessage(ByVal Message() As Byte, ByVal Size As Integer, ByVal ID As Integer)
    Public MustOverride Sub ChangeProperty(ByVal Zone As Integer, ByVal Prop As String, ByVal Value As String, ByVal By As Devices.BaseObjects.ChangedByEnum)
    Public MustOverride Sub SendKeypadMessage(ByVal zone As Integer, ByVal key As Remote.AVKeypadButtons)
    Public MustOverride Sub DisplayKeypadMessage(ByVal source As Integer, ByVal Message As String, ByVal DisplayLineNumber As Integer)
    Public MustOverride Sub SendKeypadDigit(ByVal zone As Integer, ByVal digit As Integer)

    ''' <summary>
    ''' Runs before Init, so no zones, sources, handlers or port exist yet. It only sets names,
    ''' labels and defaults.
    ''' </summary>
    Public Sub New(ByVal Parent As Devices.BaseObjects.BaseObject, ByVal Type As String, ByVal Name As String)
        ' Appends the shared counter to keep instance names distinct, then advances the counter.
        MyBase.New(Parent, Type, Name & "-" & InstanceCounter.ToString)
        InstanceCounter += 1

        TypeFamily = "AVMatrixSwitch"
        ' When the DefaultPostCommandDelayInMS setting is present it overwrites a process-wide
        ' global, so the last matrix constructed decides its value. CInt throws if the setting is
        ' not numeric.
        If System.Configuration.ConfigurationManager.AppSettings("DefaultPostCommandDelayInMS") IsNot Nothing Then
            glbDefaultPostCommandDelay = CInt(System.Configuration.ConfigurationManager.AppSettings("DefaultPostCommandDelayInMS"))
        End If

        ' Written as a Device change. Init later compares this value against
        ' MultiSource_MediaPlayer, so derived classes set their real model before Init.
        ManufacturerModel(BaseObjects.ChangedByEnum.Device) = CInt(MatrixTypes.UnknownModel)

        NumberOfControllers.UILabel = "Number of Units"
        NumberOfSources.UILabel = "Sources"
        NumberOfZones.UILabel = "Zones"

        Version.UIHelpTip = "Use to keep note of serial or version numbers of the hardware and/or software"

        Port.UILabel = "Serial Port"
        PortStatus.Persist = False
        PortStatus.UILabel = "Status"
    End Sub
    ''' <summary>
    ''' Guarded by Initialized, so a second call does nothing. Order matters: zones and sources are
    ''' created from the current counts before the count-change handlers are attached. This means
    ''' the initial build does not also run NumZonesChanged or NumSourcesChanged.
    ''' </summary>
    Public Overrides Sub Init()
        If Me.Initialized = False Then
            MyBase.Init()
            BaseObjects.BaseGlobals.RootObj.AddToCloseList(Me)

            ' The container checks let a derived class build its own containers first; in that
            ' case no default zones or sources are made here.
            If SourceContainer Is Nothing Then CreateZonesAndSources()
            If MultiZoneGroupContainer Is Nothing Then CreateDefaultZoneGroups()

            AddHandler NumberOfZones.NotifyPropertyChanged, AddressOf NumZonesChanged
            AddHandler NumberOfSources.NotifyPropertyChanged, AddressOf NumSourcesChanged

            ' Capabilities must already be set at this point. Without No_SerialPort, the port is
            ' opened now and reopened whenever Port, BarixPort or BarixIPAddress changes.
            If (Capabilities And MatrixCapabilityFlags.No_SerialPort) <> MatrixCapabilityFlags.No_SerialPort Then
                OpenSerialPort()

                AddHandler Port.NotifyPropertyChanged, AddressOf ReOpenSerialPort
                AddHandler BarixPort.NotifyPropertyChanged, AddressOf ReOpenSerialPort
                AddHandler BarixIPAddress.NotifyPropertyChanged, AddressOf ReOpenSerialPort

            End If

            AddHandler NumberOfControllers.NotifyPropertyChanged, AddressOf NumControllersChanged

            ' Auto pause/resume is skipped for the MultiSource_MediaPlayer model. Otherwise it is
            ' on unless the AutoPausePlaylist setting parses as False; a value that is not Boolean
            ' makes CType throw here.
            If ManufacturerModel.Value <> MatrixTypes.MultiSource_MediaPlayer Then
                Dim AutoPause As Boolean = True
                If System.Configuration.ConfigurationManager.AppSettings("AutoPausePlaylist") IsNot Nothing Then AutoPause = CType(System.Configuration.ConfigurationManager.AppSettings("AutoPausePlaylist"), Boolean)
                If AutoPause = True Then
                    ' PreNotifyZonePropertyChanged is a shared AVZone event. Every initialized
                    ' matrix therefore receives changes from every zone; its handlers skip the
                    ' zones of other matrices.
                    AddHandler AVZone.PreNotifyZonePropertyChanged, AddressOf AutoPauseResumePlayerHandler
                End If
            End If
            ' These two handlers are attached for every model and filter foreign zones through
            ' OwnsZone.
            AddHandler AVZone.PreNotifyZonePropertyChanged, AddressOf UnlockSourceForZoneHandler
            AddHandler AVZone.PreNotifyZonePropertyChanged, AddressOf SourceChangedHandler

            ' AutoReset keeps the 40-second timer firing repeatedly. Its Elapsed handler runs on a
            ' thread-pool thread, not on the caller's thread.
            WakeUpTimer.AutoReset = True
            WakeUpTimer.Start()

        End If
    End Sub
#Region " Sleep/Wakeup events "
    ''' <summary>
    ''' Raises the shared sleep event so any listener can veto by setting Cancel. It returns True
    ''' when nobody cancelled, meaning the zone may go to sleep.
    ''' </summary>
    Public Function NotifyAndHandleSleepEvent(ByVal ZoneID As Integer) As Boolean
        Dim e As New SleepEventArgs
        e.ZoneID = ZoneID
        RaiseEvent NotifySleepEvent(Me, e)
        Return Not e.Cancel
    End Function
#End Region

#Region " Notification methods "
    ''' <summary>
    ''' Defaults to SourceSettings when no change kind is passed. AddZoneGroup and RemoveZoneGroup
    ''' pass ZoneSettings instead.
    ''' </summary>
    Public Sub NotifyConfigChanged(Optional ByVal Change As Remote.ConfigurationChangeEnum = Remote.ConfigurationChangeEnum.SourceSettings)
        RaiseEvent DeviceSettingsChanged(Me, New Remote.ConfigurationEventArgs(Change))
    End Sub
#End Region

    ''' <summary>
    ''' True if at least one powered zone currently selects SourceID. Empty zone slots are skipped,
    ''' and zero zones gives False.
    ''' </summary>
    Public Function IsActiveSource(ByVal SourceID As Integer) As Boolean
        For ZoneCounter As Integer = 0 To NumberOfZones.Value - 1
            If Zones(ZoneCounter) IsNot Nothing Then
                If Zones(ZoneCounter).Power.Value = True And Zones(ZoneCounter).Source.Value = SourceID Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

#Region " Auto Play/Pause Player control handlers "
    ''' <summary>
    ''' Runs before the zone's Input Source change is published. e.OldValue is the source being
    ''' left; its lock is cleared only when this zone is the holder, so a lock set by another zone
    ''' stays in place.
    ''' </summary>
    Public Sub UnlockSourceForZoneHandler(ByVal z As Devices.AVMatrixSwitch.AVZone, ByVal e As BaseObjects.PropertyChangedEvent, ByRef Handled As Boolean)
        If Not OwnsZone(z) Then Return
        If e.PropertyName.CompareTo("Input Source") = 0 Then
            Dim Source As Devices.AVMatrixSwitch.AVSource = Sources(CInt(e.OldValue))
            ' Release the source/zone lock on the old source if the specified zone did it
            If Source.GetSourceLock = z.ZoneID.Value Then
                Source.SetSourceLock(z.ZoneID.Value, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changing Input Source re-evaluates every player as if the zone were on. A Power change
    ''' passes the new power state, so switching a zone off can pause players that no other powered
    ''' zone uses.
    ''' </summary>
    Public Sub AutoPauseResumePlayerHandler(ByVal z As Devices.AVMatrixSwitch.AVZone, ByVal e As BaseObjects.PropertyChangedEvent, ByRef Handled As Boolean)
        If Not OwnsZone(z) Then Return
        Select Case e.PropertyName
            Case "Input Source"
                Me.CheckAllPlayersAutoPauseResume(z.ZoneID.Value, True)
            Case "Power"
                Me.CheckAllPlayersAutoPauseResume(z.ZoneID.Value, CBool(e.NewValue))
        End Select
    End Sub

    ''' <summary>
    ''' Powers up a media-player source once if any powered zone already selects it; Exit For stops
    ''' after the first match. Non-player sources are ignored.
    ''' </summary>
    Public Sub AutoResumeOnStartup(ByVal SourceID As Integer)
        If Sources(SourceID).IsMediaPlayerDevice Then
            For ZoneCounter As Integer = 0 To Me.NumberOfZones.Value - 1
                If Me.Zones(ZoneCounter).Source.Value = SourceID And Me.Zones(ZoneCounter).Power.Value = True Then
                    Log(String.Format("Restarting source {0}", Me.Sources(SourceID).DisplayName.Value))
                    CType(Me.Sources(SourceID), Devices.AVMatrixSwitch.AVSource_AudioPlayer).PowerUp()
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts powered zones that select SourceID. When the zone is turning off, it is left out of
    ''' the count. With 0 the player is paused whatever ZoneTurnedOn is. With 1 and turning on, the
    ''' player is started. With 2 or more, nothing is called because the player is already shared.
    ''' For example, zones 3 and 5 both on the player and zone 3 turning off gives a count of 1, so
    ''' the player keeps running.
    ''' </summary>
    Public Sub CheckPlayerAutoPauseResume(ByVal SourceID As Integer, ByVal ZoneID As Integer, ByVal ZoneTurnedOn As Boolean)
        Dim iCount As Integer = 0
        If Sources(SourceID).IsMediaPlayerDevice Then
            ' Check if the player is used in other powered up zones
            For ZoneCounter As Integer = 0 To Me.NumberOfZones.Value - 1
                If Me.Zones(ZoneCounter).Source.Value = SourceID And Me.Zones(ZoneCounter).Power.Value = True Then
                    If ZoneTurnedOn Or Me.Zones(ZoneCounter).ZoneID.Value <> ZoneID Then
                        iCount += 1
                    End If
                End If
            Next
            ' A source reporting IsMediaPlayerDevice must be an AVSource_AudioPlayer, or this
            ' CType throws.
            Dim sPlayer As AVSource_AudioPlayer = CType(Sources(SourceID), AVSource_AudioPlayer)
            Select Case iCount
                Case 0
                    sPlayer.PowerDown()
                Case 1
                    If ZoneTurnedOn Then
                        sPlayer.PowerUp()
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Walks every source index below NumberOfSources; non-player sources return at once inside
    ''' CheckPlayerAutoPauseResume.
    ''' </summary>
    Public Sub CheckAllPlayersAutoPauseResume(ByVal ZoneID As Integer, ByVal Power As Boolean)
        For iSource As Integer = 0 To Me.NumberOfSources.Value - 1
            CheckPlayerAutoPauseResume(iSource, ZoneID, Power)
        Next
    End Sub

    ''' <summary>
    ''' Because AVZone.PreNotifyZonePropertyChanged is Shared, this check stops one matrix from
    ''' acting on another's zones. The zone's ID must be in range and the array slot at that ID must
    ''' be this very object.
    ''' </summary>
    Private Function OwnsZone(ByVal z As AVZone) As Boolean
        Dim id As Integer = z.ZoneID.Value
        Return id >= 0 AndAlso id < Me.NumberOfZones.Value AndAlso Zones(id) Is z
    End Function

    ''' <summary>
    ''' Removes the three shared-event handlers so a closed matrix no longer reacts to zone changes,
    ''' and stops and disposes the wake-up timer. Close and Dispose both call it.
    ''' </summary>
    Private Sub DetachSharedHandlers()
        RemoveHandler AVZone.PreNotifyZonePropertyChanged, AddressOf AutoPauseResumePlayerHandler
        RemoveHandler AVZone.PreNotifyZonePropertyChanged, AddressOf UnlockSourceForZoneHandler
        RemoveHandler AVZone.PreNotifyZonePropertyChanged, AddressOf SourceChangedHandler
        WakeUpTimer.Stop()
        WakeUpTimer.Dispose()
    End Sub

#End Region

#Region " Control of Serial Port IO "
    ''' <summary>
    ''' Detaches the receive handlers before closing so no bytes reach ProcessRxByte during
    ''' teardown. Port errors are logged, not raised, and StopThreads runs in its own Try so it runs
    ''' even when the close fails.
    ''' </summary>
    Public Sub CloseSerialPort()
        Try
            If Not SerPort Is Nothing Then
                RemoveHandler SerPort.RxByte, AddressOf ProcessRxByte
                RemoveHandler SerPort.RxException, AddressOf ProcessRxExceptionHandler
                ' When the local port is not online, only its handlers are removed: the object
                ' stays assigned and PortStatus is left as it was.
                If SerPort.Online Then

                    SerPort.Flush()
                    SerPort.Close()
                    SerPort = Nothing

                    PortStatus(BaseObjects.ChangedByEnum.Program) = "Closed"

                End If
            End If
            If Not BarixSerPort Is Nothing Then
                RemoveHandler BarixSerPort.RxByte, AddressOf ProcessRxByte
                BarixSerPort.Dispose()
                BarixSerPort = Nothing
                PortStatus(BaseObjects.ChangedByEnum.Program) = "Closed"
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("Exception in CloserSerialPort().ClosePort: " & ex.ToString)
        End Try
        Try
            StopThreads()
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("Exception in CloserSerialPort().StopThreads: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing and returns False unless Initialized is already set. Each call first closes any
    ''' current port and stops the worker threads, so it is also the reopen path. Any exception,
    ''' such as an unparsable BarixIPAddress, is swallowed and gives False.
    ''' </summary>
    Public Function OpenSerialPort() As Boolean
        Dim Success As Boolean = False

        If Initialized Then
            Try

                UpdateSerialPortUI()
                CloseSerialPort()

                If BarixPort.Value Then

                    ' IPAddress.Parse throws on text that is not an IP address; the empty Catch
                    ' below turns that into a False result.
                    BarixSerPort = New BarixSerialPort(System.Net.IPAddress.Parse(BarixIPAddress.Value), Me.BaudRate, CommBase.Handshake.None)
                    AddHandler BarixSerPort.RxByte, AddressOf ProcessRxByte
                    Success = BarixSerPort.Open()

                Else

                    ' Port.GetValue selects the port number. Unlike the Barix path, the local port
                    ' also reports receive errors through RxException.
                    SerPort = SerialPortBase.GetSerialPort(Port.GetValue, Me.BaudRate, Handshake.None)
                    AddHandler SerPort.RxByte, AddressOf ProcessRxByte
                    AddHandler SerPort.RxException, AddressOf ProcessRxExceptionHandler
                    Success = SerPort.Open()

                End If

                ' The threads start only after a successful open. A failed open leaves PortStatus
                ' "Closed" from the earlier close and no workers running.
                If Success Then

                    PortStatus(BaseObjects.ChangedByEnum.Program) = "Open"

                    ' Start the Process and Listening threads
                    StartThreads()

                End If

            Catch ex As Exception
            End Try

        End If
        Return Success
    End Function

    ''' <summary>
    ''' Traces the error and reopens the port, which also stops and restarts both worker threads.
    ''' </summary>
    Public Sub ProcessRxExceptionHandler(ByVal message As String)
        glbAppTracer.TraceEvent(TraceEventType.Error, 200, message)
        Me.OpenSerialPort()
    End Sub


    ''' <summary>
    ''' Follows BarixPort to pick which port to ask. A port object that was never created counts as
    ''' offline.
    ''' </summary>
    Public Function SerialPortOnline() As Boolean
        If BarixPort.Value = True Then
            If Not BarixSerPort Is Nothing Then
                Return BarixSerPort.Online
            End If
        Else
            If Not SerPort Is Nothing Then
                Return SerPort.Online
            End If
        End If
        Return False ' default to offline
    End Function

    ''' <summary>
    ''' The caller must ensure the chosen port object exists. Within the send thread, any exception
    ''' from here is caught and traced.
    ''' </summary>
    Public Sub SerialPortSendCommand(ByVal cmd() As Byte, ByVal bytes As Integer)
        If BarixPort.Value = True Then
            BarixSerPort.SendCommand(cmd, bytes)
        Else
            SerPort.SendCommand(cmd, bytes)
        End If
    End Sub

    ''' <summary>
    ''' Both threads are created as foreground threads, the .NET default. They run until
    ''' AppTerminating is set or StopThreads aborts them.
    ''' </summary>
    Public Sub StartThreads()
        SendMessageThread = New Threading.Thread(AddressOf ProcessSendMessageQueue)
        SendMessageThread.Name = "Matrix Send Message Thread"
        SendMessageThread.Start()
        System.Threading.Thread.Sleep(10)

        ReceiveMessageThread = New Threading.Thread(AddressOf ProcessReceiveMessageQueue)
        ReceiveMessageThread.Name = "Matrix Receive Message Thread"
        ReceiveMessageThread.Start()
        System.Threading.Thread.Sleep(10)
    End Sub

    Public Sub UpdateSerialPortUI()
        BarixIPAddress.Hidden = (Not BarixPort.Value)
        Port.Hidden = (BarixPort.Value)
    End Sub

    ''' <summary>
    ''' Shared handler for Port, BarixPort and BarixIPAddress changes, so changing any one of them
    ''' reopens the link with the current values.
    ''' </summary>
    Public Sub ReOpenSerialPort(ByVal sender As BaseObjects.BaseObject, ByVal e As BaseObjects.PropertyChangedEvent)
        If Initialized Then
            OpenSerialPort()
        End If
    End Sub

    ''' <summary>
    ''' The address is written with ChangedByEnum.Ignore. Setting BarixPort next is what can reach
    ''' ReOpenSerialPort through the change handler that Init attached.
    ''' </summary>
    Public Sub SetBarixSerialPort(ByVal IPAddress As String)
        ' Set the serial port to Barix using the specificied IPAddress
        BarixIPAddress.SetValue(BaseObjects.ChangedByEnum.Ignore) = IPAddress
        BarixPort.Value = True
    End Sub

    ''' <summary>
    ''' Each thread gets up to 11 checks spaced 20 ms apart, about 220 ms, to end on its own. A
    ''' thread still running is aborted and joined for up to 100 ms. The worker loops only leave on
    ''' AppTerminating, so outside Close a running thread normally reaches the Abort path.
    ''' </summary>
    Public Sub StopThreads()
        Try
            If Not SendMessageThread Is Nothing Then
                ' Give 200ms to try and shut down
                For i As Integer = 0 To 10
                    If Not SendMessageThread.IsAlive Then
                        Exit For
                    End If
                    System.Threading.Thread.Sleep(20)
                Next
                If SendMessageThread.IsAlive Then
                    SendMessageThread.Abort()
                    SendMessageThread.Join(100)
                End If
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("Exception in AVMatrixSwitchBase.StopThreads(): " & ex.ToString)
        Finally
            SendMessageThread = Nothing
        End Try

        Try
            If Not ReceiveMessageThread Is Nothing Then
                ' Give 200ms to try and shut down
                For i As Integer = 0 To 10
                    If Not ReceiveMessageThread.IsAlive Then
                        Exit For
                    End If
                    System.Threading.Thread.Sleep(20)
                Next
                If ReceiveMessageThread.IsAlive Then
                    ReceiveMessageThread.Abort()
                    ReceiveMessageThread.Join(100)
                End If
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("Exception in AVMatrixSwitchBase.StopThreads(): " & ex.ToString)
        Finally
            ReceiveMessageThread = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' With the port offline or the queue empty, it waits 100 ms per pass. After sending, it waits
    ''' the element's PostCommandDelay; a delay of 0 skips the sleep so the next queued command goes
    ''' out at once. Each command is logged as its ID followed by its bytes in two-digit hex, for
    ''' example ID 10 logs "0A".
    ''' </summary>
    Public Overridable Sub ProcessSendMessageQueue()

        Dim CommandDelay As Integer
        Dim NextCommand As QueueElement
        Do
            CommandDelay = 100
            If SerialPortOnline() Then
                If SendMessageQueue.Count > 0 Then
                    ' Get the next message to send to the Matrix Serial Port
                    SyncLock SendMessageQueue.SyncRoot
                        NextCommand = CType(SendMessageQueue.Dequeue, QueueElement)
                    End SyncLock

                    ApplicationGlobals.Globals.Log("Command (ID " & NextCommand.ID.ToString("X2") & "): ")

                    For i As Integer = 0 To NextCommand.Size - 1

                        ApplicationGlobals.Globals.Log(NextCommand.Message(i).ToString("X2") & " ")

                    Next
                    ApplicationGlobals.Globals.Log(vbCrLf)

                    Try
                        SerialPortSendCommand(NextCommand.Message, NextCommand.Size)
                    Catch ex As Exception
                        glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception: " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
                    End Try

                    CommandDelay = NextCommand.PostCommandDelay

                End If
            End If

            If CommandDelay <> 0 Then
                System.Threading.Thread.Sleep(CommandDelay)
            End If
        Loop While Not AppTerminating
    End Sub

    ''' <summary>
    ''' Delivers queued receive elements to the derived ProcessRxMessage one at a time, in queue
    ''' order. An exception from one message is traced and the loop continues. It sleeps 50 ms only
    ''' when the queue is empty.
    ''' </summary>
    Public Sub ProcessReceiveMessageQueue()
        Dim NextCommand As QueueElement
        Do
            If ReceiveMessageQueue.Count > 0 Then
                SyncLock ReceiveMessageQueue.SyncRoot
                    NextCommand = CType(ReceiveMessageQueue.Dequeue, QueueElement)
                End SyncLock
                Try
                    ProcessRxMessage(NextCommand.Message, NextCommand.Size, NextCommand.ID)
                Catch ex As Exception
                    glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception: " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
                End Try
            Else
                System.Threading.Thread.Sleep(50)
            End If
        Loop While Not AppTerminating
    End Sub
#End Region


#Region " Volume control range "
    ''' <summary>
    ''' Get/Set the Matrix capabilities
    ''' </summary>
    ''' <value>MatrixCapabilities</value>
    ''' <returns>Matrix Capabilities</returns>
    ''' <remarks></remarks>
    Public Property Capabilities() As MatrixCapabilityFlags
        Get
            Return _MatrixCapabilities
        End Get
        Set(ByVal value As MatrixCapabilityFlags)
            ' When the ScrollKeypadContent setting is present and False, Display_Do_Not_Scroll is
            ' forced into whatever flags are assigned. An absent setting leaves the flags
            ' unchanged.
            If System.Configuration.ConfigurationManager.AppSettings("ScrollKeypadContent") IsNot Nothing Then
                If CBool(System.Configuration.ConfigurationManager.AppSettings("ScrollKeypadContent")) = False Then
                    value = value Or MatrixCapabilityFlags.Display_Do_Not_Scroll
                End If
            End If
            _MatrixCapabilities = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the minimum volume value for the matrix
    ''' </summary>
    ''' <value>Minimum Volume Value</value>
    ''' <returns>Minimum volume value for the matrix, usually specified as a positive number such as 0</returns>
    ''' <remarks></remarks>
    Public Overridable Property VolumeRangeMin() As Integer
        Get
            Return Range_Volume_Min
        End Get
        Set(ByVal Value As Integer)
            ' Besides storing the minimum, it copies it to InputGain.MinRange of every existing
            ' source below NumberOfSources. Sources created later do not get it from here.
            Range_Volume_Min = Value

            ' Update the source gain range (default to volume range)
            For SourceID As Integer = 0 To Me.NumberOfSources.Value - 1
                If Sources(SourceID) IsNot Nothing Then
                    Sources(SourceID).InputGain.MinRange = Value
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the maximum volume value for the matrix
    ''' </summary>
    ''' <value>Maximum Volume Value</value>
    ''' <returns>Maximum volume value for the matrix, usually specified as a positive number such as 100</returns>
    ''' <remarks></remarks>
    Public Overridable Property VolumeRangeMax() As Integer
        Get
            Return Range_Volume_Max
        End Get
        Set(ByVal Value As Integer)
            ' Only stores the value. AdjustVolume clamps against MatrixInfo.GetVolumeRange for the
            ' model, not against this property.
            Range_Volume_Max = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the step value for the Matrix volume control (Used in Codeworks RS232 path)
    ''' </summary>
    ''' <value>Step value for the matrix</value>
    ''' <returns>The value defining the volume steps for the matrix</returns>
    ''' <remarks></remarks>
    Public Overridable Property VolumeRangeStep() As Integer
        Get
            Return Range_Volume_Step
        End Get
        Set(ByVal Value As Integer)
            ' Used by AdjustVolume as the multiplier per step. With the default of 2, one step up
            ' raises the volume by 2.
            Range_Volume_Step = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the minimum EQ value for the matrix
    ''' </summary>
    ''' <value>Minimum EQ Value</value>
    ''' <returns>Minimum EQ value for the matrix</returns>
    ''' <remarks></remarks>
    Public Overridable Property EQRangeMin() As Integer
        Get
            Return Range_EQ_Min
        End Get
        Set(ByVal Value As Integer)
            Range_EQ_Min = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the maximum EQ value for the matrix
    ''' </summary>
    ''' <value>Maximum EQ Value</value>
    ''' <returns>Maximum EQ value for the matrix</returns>
    ''' <remarks></remarks>
    Public Overridable Property EQRangeMax() As Integer
        Get
            Return Range_EQ_Max
        End Get
        Set(ByVal Value As Integer)
            Range_EQ_Max = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the step value for the Matrix EQ value (Used in Codeworks RS232 path)
    ''' </summary>
    ''' <value>Step value for the matrix</value>
    ''' <returns>The value defining the EQ steps for the matrix</returns>
    ''' <remarks></remarks>
    Public Overridable Property EQRangeStep() As Integer
        Get
            Return Range_EQ_Step
        End Get
        Set(ByVal Value As Integer)
            Range_EQ_Step = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the minimum gain value for the matrix
    ''' </summary>
    ''' <value>Minimum Volume Value</value>
    ''' <returns>Minimum volume value for the matrix, usually specified as a positive number such as 0</returns>
    ''' <remarks></remarks>
    Public Overridable Property GainRangeMin() As Integer
        Get
            Return Range_Gain_Min
        End Get
        Set(ByVal Value As Integer)
            Range_Gain_Min = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the maximum gain value for the matrix
    ''' </summary>
    ''' <value>Maximum gain Value</value>
    ''' <returns>Maximum volume value for the matrix, usually specified as a positive number such as 100</returns>
    ''' <remarks></remarks>
    Public Overridable Property GainRangeMax() As Integer
        Get
            Return Range_Gain_Max
        End Get
        Set(ByVal Value As Integer)
            Range_Gain_Max = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the step value for the Matrix Input Gain control (Used in Codeworks RS232 path)
    ''' </summary>
    ''' <value>Step value for the matrix</value>
    ''' <returns>The value defining the volume steps for the matrix</returns>
    ''' <remarks></remarks>
    Public Overridable Property GainRangeStep() As Integer
        Get
            Return Range_Gain_Step
        End Get
        Set(ByVal Value As Integer)
            Range_Gain_Step = Value
        End Set
    End Property
#End Region

#Region " Model-specific Variables "
    ''' <summary>
    ''' Zones follow controllers: for example, 2 controllers with ZonesPerController of 8 give 16
    ''' zones. Writing NumberOfZones then runs NumZonesChanged to create or dispose zones.
    ''' </summary>
    Private Sub NumControllersChanged(ByVal sender As Devices.BaseObjects.BaseObject, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
        Me.NumberOfZones.SetValue(BaseObjects.ChangedByEnum.Program) = CInt(e.NewValue) * Me.ZonesPerController
    End Sub

    ''' <summary>
    ''' Only the container is made here; groups are added later through AddZoneGroup.
    ''' </summary>
    Private Sub CreateDefaultZoneGroups()
        ' Create an instance of Zone Groups container for this matrix
        MultiZoneGroupContainer = New Devices.AVMatrixSwitch.MultiZoneGroupContainer(Me)
    End Sub

    ''' <summary>
    ''' Names are 1-based ("Source1", "Zone1") while IDs are the 0-based array index. Names and IDs
    ''' are set as Device changes before each object's Init runs.
    ''' </summary>
    Private Sub CreateZonesAndSources()
        ' Create an instance of Sources container for this matrix
        SourceContainer = New AVSourceContainer(Me)
        ' Populate the Matrix sources on startup
        For SourceCounter As Integer = 0 To NumberOfSources.Value - 1

            ' Create and initialize the Sources for this matrix
            Sources(SourceCounter) = CreateSource(SourceContainer)
            Sources(SourceCounter).Name = "Source" & (SourceCounter + 1)
            Sources(SourceCounter).DisplayName(BaseObjects.ChangedByEnum.Device) = "Source" & (SourceCounter + 1)

            Sources(SourceCounter).SourceID(BaseObjects.ChangedByEnum.Device) = SourceCounter
            Sources(SourceCounter).Init()

        Next

        ' Create an instance of Zones container for this matrix
        ZoneContainer = New Devices.AVMatrixSwitch.AVZoneContainer(Me)
        ' Populate the Matrix zones on startup
        For ZoneCounter As Integer = 0 To NumberOfZones.Value - 1

            ' Create and initialize the Zones for this matrix
            Zones(ZoneCounter) = CreateZone(ZoneContainer)
            Zones(ZoneCounter).Name = "Zone" & (ZoneCounter + 1)
            Zones(ZoneCounter).DisplayName(BaseObjects.ChangedByEnum.Device) = "Zone" & (ZoneCounter + 1)

            Zones(ZoneCounter).ZoneID(BaseObjects.ChangedByEnum.Device) = ZoneCounter
            Zones(ZoneCounter).Init()

        Next

    End Sub
    ''' <summary>
    ''' Growing creates zones from the old count up to the new one; shrinking disposes the trailing
    ''' zones. For example, going from 8 to 6 disposes zones 6 and 7 and leaves their slots holding
    ''' the disposed objects. Listeners are told in both cases.
    ''' </summary>
    Private Sub NumZonesChanged(ByVal sender As BaseObjects.BaseObject, ByVal e As BaseObjects.PropertyChangedEvent)
        Dim OldNumZones As Integer = CInt(e.OldValue)
        Dim NewNumZones As Integer = CInt(e.NewValue)
        Dim Loopy As Integer

        If OldNumZones > NewNumZones Then
            For Loopy = NewNumZones To OldNumZones - 1
                Zones(Loopy).Dispose()
            Next
        Else
            For Loopy = OldNumZones To NewNumZones - 1
                ' Create and initialize the Zones for this matrix

                Zones(Loopy) = CreateZone(Me.ZoneContainer)
                Zones(Loopy).Name = "Zone" & (Loopy + 1)
                ' The new zones get their display name and ID attributed to whoever changed the
                ' count, unlike the Device attribution used at startup.
                Zones(Loopy).DisplayName(e.ChangeBy) = "Zone" & (Loopy + 1)

                Zones(Loopy).ZoneID(e.ChangeBy) = Loopy
                Zones(Loopy).Init()
            Next
        End If

        RaiseEvent NotifyNumberOfZonesChanged(Me, New System.EventArgs)

    End Sub
    ''' <summary>
    ''' Mirrors NumZonesChanged for sources but raises no event afterward.
    ''' </summary>
    Private Sub NumSourcesChanged(ByVal sender As BaseObjects.BaseObject, ByVal e As BaseObjects.PropertyChangedEvent)
        Dim OldNumSources As Integer = CInt(e.OldValue)
        Dim NewNumSources As Integer = CInt(e.NewValue)
        Dim Loopy As Integer

        If OldNumSources > NewNumSources Then
            For Loopy = NewNumSources To OldNumSources - 1
                Sources(Loopy).Dispose()
            Next
        Else
            For Loopy = OldNumSources To NewNumSources - 1
                ' Create and initialize the Sources for this matrix

                Sources(Loopy) = CreateSource(Me.SourceContainer)
                Sources(Loopy).Name = "Source" & (Loopy + 1)
                Sources(Loopy).DisplayName(e.ChangeBy) = "Source" & (Loopy + 1)

                Sources(Loopy).SourceID(e.ChangeBy) = Loopy
                Sources(Loopy).Init()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Checks the zone's current source against its SourcesEnabled mask. For example, source 3 has
    ''' bit 8, and a mask of 5 gives 8 And 5 = 0, so the zone is moved to the first valid enabled
    ''' source. If none is valid, the source is left as is.
    ''' </summary>
    Public Sub ValidateEnabledSourcesForZone(ByVal ZoneID As Integer)
        ' Check that the zone has a valid source enabled for it
        Dim zone As AVZone = Zones(ZoneID)
        If (ConvertIndexToBit(zone.Source.Value) And zone.SourcesEnabled.Value) = 0 Then
            ' Source enabled is not valid, so choose the default (i.e. first)
            Dim SourceID As Integer = GetFirstValidSourceID(zone.SourcesEnabled.Value)
            If SourceID <> -1 Then
                zone.Source.Value = SourceID
            End If
        End If
        zone = Nothing
    End Sub

    ''' <summary>
    ''' Scans bits from index 0 upward and returns the lowest enabled index that is below
    ''' NumberOfSources and whose SourceType is not None. It returns -1 when the mask is 0 or no
    ''' enabled bit qualifies.
    ''' </summary>
    Private Function GetFirstValidSourceID(ByVal EnabledSources As Integer) As Integer

        For i As Integer = 0 To ConvertIndexToBit.Length - 1
            If (ConvertIndexToBit(i) And EnabledSources) <> 0 Then
                If i < NumberOfSources.Value Then
                    If Sources(i).SourceType.Value <> Remote.SourceTypeEnum.None Then
                        Return i
                    End If
                    ' Else - we have a source enabled that is off the end of the number of sources
                    ' which could happen if on a multi-controller AV Matrix, so reject it.
                End If
            End If
        Next i
        Return -1
    End Function

    ''' <summary>
    ''' Runs before an Input Source change is published. If the new source is not enabled, the zone
    ''' goes back to the old source when that one was enabled, or else to the first valid enabled
    ''' source.
    ''' </summary>
    Public Sub SourceChangedHandler(ByVal sender As Devices.AVMatrixSwitch.AVZone, ByVal e As BaseObjects.PropertyChangedEvent, ByRef handled As Boolean)
        If Not OwnsZone(sender) Then Return
        If (e.PropertyName.CompareTo("Input Source") = 0) Then

            ' The variable holds the bit of the requested source, for example 4 for source 2.
            Dim DisabledSourcesThatCanBeEnabled As Integer = ConvertIndexToBit(CInt(e.NewValue))

            ' Check if a source was disabled and should not have chagned
            If (sender.SourcesEnabled.Value And DisabledSourcesThatCanBeEnabled) = 0 Then
                ' We change to a source disabled if the old one was allowed otherwise one of the default sources is chosen
                If (ConvertIndexToBit(CInt(e.OldValue)) And sender.SourcesEnabled.Value) <> 0 Then
                    ' Worked case: SourcesEnabled 6 enables sources 1 and 2; a switch from 1 to 0
                    ' gives 1 And 6 = 0, while old bit 2 And 6 is not 0, so the zone is set back
                    ' to source 1.
                    sender.Source(BaseObjects.ChangedByEnum.Device) = CInt(e.OldValue)
                Else
                    ' Get a default source for this zone
                    Dim NewSource As Integer = GetFirstValidSourceID(sender.SourcesEnabled.Value)
                    If NewSource <> -1 Then
                        ' Handled is set only on this branch; the caller decides what a handled
                        ' pre-change means.
                        sender.Source.Value = NewSource
                        handled = True
                    Else
                        glbAppTracer.TraceEvent(TraceEventType.Error, 201, "No valid source enabled for ZoneID: {0}", sender.ZoneID.Value)
                    End If
                End If


            End If

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Out-of-range IDs are ignored silently. After the derived MakeConnection, a zone in DND mode
    ''' takes the source's lock, but only when no zone holds it, shown by GetSourceLock returning
    ''' -1.
    ''' </summary>
    Public Sub Connect(ByVal SourceID As Integer, ByVal ZoneID As Integer, ByVal flags As AVFlags)
        If (SourceID >= 0 And SourceID < NumberOfSources.GetValue) And _
           (ZoneID >= 0 And ZoneID < NumberOfZones.GetValue) Then

            MakeConnection(SourceID, ZoneID, flags)

            If Zones(ZoneID).DND.Value = True Then
                If Sources(SourceID).GetSourceLock = -1 Then
                    Sources(SourceID).SetSourceLock(ZoneID, True)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Detaches shared handlers before closing the port, so zone changes during teardown no longer
    ''' reach this matrix.
    ''' </summary>
    Public Overrides Sub Dispose()
        DetachSharedHandlers()
        Me.CloseSerialPort()
        MyBase.Dispose()
    End Sub

    Public Property ZonesPerController() As Integer
        Get
            Return _ZonesPerController
        End Get
        Set(ByVal Value As Integer)
            _ZonesPerController = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the source the zone currently selects. The zoneID must index a created zone.
    ''' </summary>
    Public Function GetSourceByZoneID(ByVal zoneID As Integer) As Devices.AVMatrixSwitch.AVSource
        Return Sources(Zones(zoneID).Source.Value)
    End Function

    Public Function GetAllZonesContainer() As AVZoneContainer
        Return Me.ZoneContainer
    End Function

#Region " Liquid Crystal Displays "
    ''' <summary>
    ''' Only raises the shared keypad event; derived classes override it to add model behaviour.
    ''' </summary>
    Public Overridable Sub ProcessKeypadEvent(ByVal zone As Integer, ByVal source As Integer, ByVal Key As Remote.AVKeypadButtons)
        ' Update the text on a keypad
        RaiseEvent NotifyKeypadEvent(Me, New KeypadEventArgs(zone, source, Key))
    End Sub

    ''' <summary>
    ''' Add this routine to Display the track progress on Player Icons
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="playerState"></param>
    ''' <param name="Duration"></param>
    ''' <param name="Progress"></param>
    ''' <remarks></remarks>
    Public Overridable Sub DisplayTrackProgress(ByVal source As Integer, ByVal playerState As PlayerStateEnum, ByVal Duration As Integer, ByVal Progress As Integer)

    End Sub

    Public Overridable Sub SetSourceInputGain(ByVal sourceID As Integer, ByVal gain As Integer)

    End Sub

    ''' <summary>
    ''' The step count is multiplied by VolumeRangeStep and the result clamped to the model's range.
    ''' For example, with volume 96, step 2 and an adjustment of +3, the result 102 is cut to the
    ''' range maximum, such as 100. Fixed-volume zones and out-of-range IDs are left alone, and the
    ''' property is written only when the value actually changes.
    ''' </summary>
    Public Overridable Sub AdjustVolume(ByVal ZoneID As Integer, ByVal AdjustVolumeBy As Integer)
        ' Adjust the volume in the specified zone by the specified increment
        If (ZoneID >= 0 And ZoneID < Me.NumberOfZones.Value) Then
            If Not Zones(ZoneID).EnableFixedVolume.Value Then
                Dim newVolume As Integer = Zones(ZoneID).Volume.Value + (AdjustVolumeBy * Me.VolumeRangeStep)
                If newVolume > MatrixInfo.GetVolumeRange(Me.ManufacturerModel.Value).MaxValue Then
                    newVolume = MatrixInfo.GetVolumeRange(Me.ManufacturerModel.Value).MaxValue
                ElseIf newVolume < MatrixInfo.GetVolumeRange(Me.ManufacturerModel.Value).MinValue Then
                    newVolume = MatrixInfo.GetVolumeRange(Me.ManufacturerModel.Value).MinValue
                End If
                If newVolume <> Zones(ZoneID).Volume.Value Then
                    Zones(ZoneID).Volume.Value = newVolume
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Locking succeeds when the zone's source is unlocked. Unlocking succeeds only for the zone
    ''' that holds the lock; for example, if zone 2 holds it and zone 4 asks to unlock, the result
    ''' is False. Locking a powered-off zone also powers it on and then waits 300 ms on the caller's
    ''' thread.
    ''' </summary>
    Public Function SetSourceDNDLock(ByVal zoneID As Integer, ByVal lock As Boolean) As Boolean
        Dim sourceToLock As Devices.AVMatrixSwitch.AVSource = Me.GetSourceByZoneID(zoneID)
        If sourceToLock.IsSourceLocked = False Or ((sourceToLock.GetSourceLock = zoneID) And lock = False) Then
            ' Lock out all but this zone
            sourceToLock.SetSourceLock(zoneID, lock)
            ' When the DND is enabled, ensure the system is turned on since it will not respond to any changes
            If lock = True And Zones(zoneID).Power.Value = False Then
                Zones(zoneID).Power.Value = True
                System.Threading.Thread.Sleep(300)
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds a group under the "Room Groups" location with the given name as both Name and
    ''' DisplayName, initializes it, and announces a ZoneSettings change. The sort index is the
    ''' shared instance counter's value at that moment.
    ''' </summary>
    Public Function AddZoneGroup(ByVal zoneGroupName As String) As MultiZoneGroup
        Dim newZonesGroup As MultiZoneGroup = Nothing
        Dim created As Boolean = False

        newZonesGroup = New MultiZoneGroup(Me.MultiZoneGroupContainer)
        newZonesGroup.Name = zoneGroupName
        newZonesGroup.Location.Value = "Room Groups"
        newZonesGroup.LocationSortIndex.Value = InstanceCounter
        newZonesGroup.DisplayName.Value = zoneGroupName
        newZonesGroup.Init()
        NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)

        Return newZonesGroup
    End Function

    ''' <summary>
    ''' Zones assigned to the group are set back to -1 before the group is closed and removed from
    ''' both the list and the container. Exit For is required because the For Each would throw on
    ''' its next step once the list it is enumerating has been changed. An unknown ID does nothing.
    ''' </summary>
    Public Sub RemoveZoneGroup(ByVal zoneGroupID As Integer)
        Dim removeZonesGroup As Devices.AVMatrixSwitch.MultiZoneGroup

        For Each removeZonesGroup In Me.MultiZoneGroups
            If removeZonesGroup.ZoneGroupID.Value = zoneGroupID Then
                For counter As Integer = 0 To Me.NumberOfZones.Value - 1
                    If Me.Zones(counter).ZoneGroupID.Value = removeZonesGroup.ZoneGroupID.Value Then
                        Me.Zones(counter).ZoneGroupID.Value = -1
                    End If
                Next
                removeZonesGroup.Close()
                Me.MultiZoneGroups.Remove(removeZonesGroup)
                Me.MultiZoneGroupContainer.RemoveChild(removeZonesGroup)
                NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Linear search of MultiZoneGroups; returns Nothing when no group has the ID.
    ''' </summary>
    Public Function GetZoneGroupByID(ByVal ID As Integer) As MultiZoneGroup
        Dim zgroup As Devices.AVMatrixSwitch.MultiZoneGroup
        For Each zgroup In MultiZoneGroups
            If zgroup.ZoneGroupID.Value = ID Then
                Return zgroup
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' AppTerminating is set first so both worker loops can exit on their own. Handlers are
    ''' detached before the port is closed. Then sources, groups and zones are closed in that order.
    ''' Errors from sources are ignored, while a failing group or zone close propagates.
    ''' </summary>
    Public Overrides Sub Close()
        Log("Closing Matrix: " & DisplayName.Value)
        AppTerminating = True
        DetachSharedHandlers()

        ' First Close the serial port
        Log("Closing Matrix Serial Ports")
        CloseSerialPort()

        ' Close Sources
        Log("Closing Matrix Sources")
        For SourceCounter As Integer = 0 To NumberOfSources.Value - 1
            Try
                Sources(SourceCounter).Close()
            Catch ex As Exception
                ' Ignore as some sources may not have been completely initialized
            End Try
        Next

        ' Close the Multi Zone Groups
        Log("Closing Matrix MultiZone Groups")
        For Each zgroup As MultiZoneGroup In MultiZoneGroups
            zgroup.Close()
        Next

        ' Close the zones
        Log("Closing Matrix Zones")
        For ZoneCounter As Integer = 0 To NumberOfZones.Value - 1
            Zones(ZoneCounter).Close()
        Next

        ' All back down the Heirarchy
        MyBase.Close()

        Log("Closed Matrix: " & DisplayName.Value)
    End Sub

    ''' <summary>
    ''' Maps the scheduler's day enum to System.DayOfWeek. Any other value throws; the wake-up timer
    ''' catches that and skips the schedule entry.
    ''' </summary>
    Public Function GetDayOfTheWeek(ByVal SchedulerDayOfTheWeek As Remote.DaysOfWeekEnum) As DayOfWeek
        Select Case SchedulerDayOfTheWeek
            Case Remote.DaysOfWeekEnum.Fri : Return DayOfWeek.Friday
            Case Remote.DaysOfWeekEnum.Mon : Return DayOfWeek.Monday
            Case Remote.DaysOfWeekEnum.Sat : Return DayOfWeek.Saturday
            Case Remote.DaysOfWeekEnum.Sun : Return DayOfWeek.Sunday
            Case Remote.DaysOfWeekEnum.Thu : Return DayOfWeek.Thursday
            Case Remote.DaysOfWeekEnum.Tues : Return DayOfWeek.Tuesday
            Case Remote.DaysOfWeekEnum.Wed : Return DayOfWeek.Wednesday
            Case Else
                Throw New Exception("Unexpected day of the week scheduled for wakeup")
        End Select
    End Function

    ''' <summary>
    ''' Returns today's bit in a Sunday-first mask: Sunday 1, Monday 2, and so on up to Saturday 64.
    ''' </summary>
    Public Function Today() As Integer
        Dim dow As DayOfWeek = Now.DayOfWeek
        Select Case dow
            Case DayOfWeek.Sunday : Return 1
            Case DayOfWeek.Monday : Return 2
            Case DayOfWeek.Tuesday : Return 4
            Case DayOfWeek.Wednesday : Return 8
            Case DayOfWeek.Thursday : Return 16
            Case DayOfWeek.Friday : Return 32
            Case DayOfWeek.Saturday : Return 64
        End Select
    End Function

    ''' <summary>
    ''' True when today's bit is set in the days mask. For example, a mask of 62 (Monday to Friday)
    ''' on Wednesday gives 8 And 62 = 8, so True; on Sunday it gives 1 And 62 = 0, so False.
    ''' </summary>
    Public Function DayOfWeekMatches(ByVal days As Integer) As Boolean
        If (Today() And days) = Today() Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 40 seconds is shorter than a minute, so every clock minute sees at least one tick; the
    ''' Elapsed handler then filters repeats.
    ''' </summary>
    Private WithEvents WakeUpTimer As New System.Timers.Timer(40000)

    Private Sub WakeUpTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles WakeUpTimer.Elapsed
        ' The static lastTime keeps the hour and minute last handled across ticks. Ticks at
        ' 10:00:05 and 10:00:45 match the same minute, so only the first runs the schedules.
        Static lastTime As Date = Nothing

        ' Schedules are compared against lastTime, which is captured once here, so all four passes
        ' below use the same minute.
        If lastTime.Hour <> Now.Hour Or lastTime.Minute <> Now.Minute Then
            lastTime = Now()
            For i As Integer = 0 To Me.NumberOfZones.Value - 1
                If Me.Zones(i).WakeupSchedule2 IsNot Nothing Then
                    For Each wakeupTime As Devices.AVMatrixSwitch.SchedulerItem2 In Me.Zones(i).WakeupSchedule2
                        ' Only zones that are powered down are woken up
                        If Me.Zones(i).Power.Value = False And wakeupTime.Enabled.Value = True Then
                            ' Time to wake it up
                            Try
                                ' WakeupSchedule2 entries do not power the zone themselves. A
                                ' matching day bit, hour and minute on a powered-off zone raises
                                ' NotifyWakeupEvent, and listeners act on it.
                                If Me.DayOfWeekMatches(wakeupTime.DaysOfTheWeek.Value) And _
                                      wakeupTime.StartHour.Value = lastTime.Hour And _
                                      wakeupTime.StartMinute.Value = lastTime.Minute Then
                                    Log("Raise Wakeup Event on Zone")
                                    Dim e2 As New WakeupEventArgs
                                    e2.ZoneID = Me.Zones(i).ZoneID.Value
                                    e2.Schedule = wakeupTime
                                    RaiseEvent NotifyWakeupEvent(Me, e2)
                                End If
                            Catch
                            End Try
                        End If
                    Next
                End If
            Next
            For i As Integer = 0 To MultiZoneGroups.Count - 1
                If MultiZoneGroups(i).WakeupSchedule2 IsNot Nothing Then
                    For Each wakeupTime As Devices.AVMatrixSwitch.SchedulerItem2 In MultiZoneGroups(i).WakeupSchedule2
                        ' Only groups that are powered down are woken up
                        If Not MultiZoneGroups(i).Power.Value AndAlso wakeupTime.Enabled.Value = True Then
                            ' Time to wake it up
                            Try
                                If Me.DayOfWeekMatches(wakeupTime.DaysOfTheWeek.Value) And _
                                    wakeupTime.StartHour.Value = lastTime.Hour And _
                                    wakeupTime.StartMinute.Value = lastTime.Minute Then
                                    Log("Raise Wakeup Event on MZG")
                                    Dim e2 As New WakeupEventArgs
                                    ' Group wake-ups reuse the ZoneID field, offset by 1000 from
                                    ' the group's ID; for example, group 3 is sent as 1003.
                                    e2.ZoneID = CType(MultiZoneGroups(i), MultiZoneGroup).ZoneGroupID.Value + 1000
                                    e2.Schedule = wakeupTime
                                    RaiseEvent NotifyWakeupEvent(Me, e2)
                                End If
                            Catch
                            End Try
                        End If
                    Next
                End If
            Next
            Dim DayOfTheWeek As Integer
            For Counter As Integer = 0 To Me.NumberOfZones.Value - 1
                ' If the zone has a wake up schedule and the unit is turned off, see if the unit needs to be woken up
                If Not Zones(Counter).WakeupSchedule Is Nothing Then
                    For Each wakeupTime As Devices.AVMatrixSwitch.SchedulerItem In Zones(Counter).WakeupSchedule
                        ' Only zones that are powered down are woken up
                        If Not Zones(Counter).Power.Value AndAlso wakeupTime.Enabled.Value = True Then
                            ' Time to wake it up
                            Try

                                ' The older WakeupSchedule entries hold one day each and power the
                                ' zone on directly. An unmappable day throws and is swallowed by
                                ' the empty Catch.
                                DayOfTheWeek = GetDayOfTheWeek(wakeupTime.DaysOfTheWeek.Value)
                                If DayOfTheWeek = lastTime.DayOfWeek And _
                                            wakeupTime.Hour.Value = lastTime.Hour And _
                                            wakeupTime.Minute.Value = lastTime.Minute Then
                                    Zones(Counter).Power.Value = True
                                End If
                            Catch
                            End Try
                        End If
                    Next
                End If
            Next
            For Counter As Integer = 0 To Me.MultiZoneGroups.Count - 1
                ' If the group has a wake up schedule, see if it needs to be woken up
                If Me.MultiZoneGroups(Counter).WakeupSchedule IsNot Nothing Then
                    For Each wakeupTime As Devices.AVMatrixSwitch.SchedulerItem In MultiZoneGroups(Counter).WakeupSchedule
                        If wakeupTime.Enabled.Value = True Then
                            ' Time to wake it up
                            DayOfTheWeek = wakeupTime.DaysOfTheWeek.Value Mod 7
                            If DayOfTheWeek = lastTime.DayOfWeek And _
                                        wakeupTime.Hour.Value = lastTime.Hour And _
                                        wakeupTime.Minute.Value = lastTime.Minute Then
                                Me.MultiZoneGroups(Counter).Power.Value = True
                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

End Class
End Namespace
