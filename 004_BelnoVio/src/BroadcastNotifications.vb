' Collects notification events from system-change callbacks and a keep-alive timer into a
' synchronized queue. A background thread drains that queue, groups the events into XML packets
' capped at a byte length, and multicasts each packet as a UTF-8 UDP datagram. The group address
' and port come from app settings, or the address is generated and saved. When only keep-alive
' events arrive, the last packet built is sent again, so listeners still hear something during
' quiet periods. RampVolume steps a zone's or group's volume once a second, and
' CTNotificationEvent carries one event's category, ID and sorted properties.
Imports System.Xml.Linq
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Timers
Imports System.Configuration
Imports Devices.AVMatrixSwitch

''' <summary>
''' A class for broadcasting events to LanraLor clients
''' </summary>
''' <remarks></remarks>
Public Class NotificationManager 
    Const MaxResendCount As Integer = 3
    Private EventQ As Queue
    ''' <summary>
    ''' Holds only the first three octets; the constructor appends a random fourth octet unless the
    ''' setting supplies a full address.
    ''' </summary>
    Private MulticastGroupIPAddress As String = "232.2.3"
    Private PortNumber As Integer = 6784
    Private MulticastEndPoint As IPEndPoint
    Private ProcessEventQueueThread As Thread = Nothing
    Private LastItemSent As XElement = Nothing
    ''' <summary>
    ''' Single-shot 3-second timer restarted by ProcessEvents after each send, so it elapses only
    ''' after 3 seconds with no packet sent; its handler then queues a KeepAlive event.
    ''' </summary>
    Private WithEvents KeepAliveTimer As New System.Timers.Timer(3000)
    ''' <summary>
    ''' Set by Close; the processing loop checks it at the end of each pass and exits when it is
    ''' True.
    ''' </summary>
    Private appTerminating As Boolean = False
    ' The most a UDP datagram over IPv4 carries.
    Private MaxEventPacketLength As Integer = 65507
    ''' <summary>
    ''' Shared counter stamped on each new packet as its ID attribute; it wraps to 0 after 999999.
    ''' </summary>
    Public Shared PacketID As Integer = 0

    Public Sub New()
        '****************************************************
        'Create a random IP address between 232.2.3.[0-255]
        '****************************************************
        Dim rand As New Random()
        ' Masking with &HFF keeps the low 8 bits, so newval is 0 to 255; for example, 1000 And
        ' &HFF gives 232.
        Dim newval As Integer = rand.Next() And &HFF

        Try
            MulticastGroupIPAddress = MulticastGroupIPAddress & "." & newval
            ' A stored address takes precedence over the random one; if none is stored, the random
            ' one is written to the config so later runs use the same group.
            If (Not ConfigurationManager.AppSettings("MulticastGroupIPAddress") Is Nothing) Then
                MulticastGroupIPAddress = ConfigurationManager.AppSettings("MulticastGroupIPAddress")
            Else
                SaveAppSetting("MulticastGroupIPAddress", MulticastGroupIPAddress)
            End If
            If (Not ConfigurationManager.AppSettings("MulticastGroupPortNumber") Is Nothing) Then
                ' Settings are strings converted implicitly to Integer; a value that doesn't
                ' convert throws into the Catch below, and MulticastEndPoint is then not set.
                PortNumber = ConfigurationManager.AppSettings("MulticastGroupPortNumber")
            End If
            If (Not ConfigurationManager.AppSettings("MaxEventPacketLength") Is Nothing) Then
                MaxEventPacketLength = ConfigurationManager.AppSettings("MaxEventPacketLength")
            End If

            MulticastEndPoint = New IPEndPoint(IPAddress.Parse(MulticastGroupIPAddress), PortNumber)
        Catch ex As Exception
            Debug.WriteLine("Exception in NotificationManager::New(): " + ex.ToString())
        End Try

        ' Enqueues arrive from the system-change event and the timer thread while the worker
        ' dequeues, so the queue is synchronized and callers also lock SyncRoot.
        Me.EventQ = Queue.Synchronized(New Queue)

        AddHandler SystemEvents.NotifySystemChanged, AddressOf AddSystemEventHandler

        Me.ProcessEventQueueThread = New Thread(AddressOf ProcessEvents)
        Me.ProcessEventQueueThread.Name = "SystemEventsProcess"
        Me.ProcessEventQueueThread.Start()
        Thread.Sleep(10)
        KeepAliveTimer.AutoReset = False
        KeepAliveTimer.Start()
    End Sub

    Private Sub SaveAppSetting(ByVal Key As String, ByVal Value As String)
        Try
            ' Opens the executable's own config file, updates or adds the key, saves it, and
            ' refreshes the cached section so AppSettings returns the new value; failures are only
            ' logged.
            Dim xmlDoc As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            If Not (xmlDoc Is Nothing) Then
                If Not (xmlDoc.AppSettings.Settings(Key) Is Nothing) Then
                    xmlDoc.AppSettings.Settings(Key).Value = Value
                Else
                    xmlDoc.AppSettings.Settings.Add(Key, Value)
                End If
                xmlDoc.Save()
                ConfigurationManager.RefreshSection("AppSettings")
            End If
        Catch ex As Exception
            Debug.WriteLine("Exception in SaveAppSetting: " + ex.ToString())
        End Try
    End Sub

    Public Sub Close()
        Try
            ' Setting the flag first lets the worker leave its loop on its own; the loop below
            ' polls up to 11 times at 20 ms, about 220 ms, before aborting the thread.
            appTerminating = True
            KeepAliveTimer.Stop()
            If (Not ProcessEventQueueThread Is Nothing) Then
                Dim i As Integer = 0
                While i <= 10
                    If (Not ProcessEventQueueThread.IsAlive) Then Exit While
                    Thread.Sleep(20)
                    i = i + 1
                End While
                If (ProcessEventQueueThread.IsAlive) Then
                    ProcessEventQueueThread.Abort()
                    ProcessEventQueueThread.Join(100)
                End If
                ProcessEventQueueThread = Nothing
            End If
        Catch ex As Exception
            Debug.WriteLine("Exception in NotificationManager.Close(): " + ex.ToString())
        End Try
    End Sub

    Public Function GetIPMulticastGroupInfo() As IPMulticastGroupInfo
        Dim ipmulticastinfo As New IPMulticastGroupInfo()
        ipmulticastinfo.IPAddress = MulticastGroupIPAddress
        ipmulticastinfo.PortNumber = PortNumber
        Return ipmulticastinfo
    End Function

    ''' <summary>
    ''' Called by NotifySystemChanged and by the keep-alive timer; a Nothing event is ignored.
    ''' </summary>
    Public Sub AddSystemEventHandler(ByVal evt As CTNotificationEvent)
        If (Not evt Is Nothing) Then
            SyncLock EventQ.SyncRoot
                EventQ.Enqueue(evt)
            End SyncLock
        End If
    End Sub


    ''' <summary>
    ''' Runs on a background thread waiting for events to be added to the incoming event queue. Once dequeued, events
    ''' are combined into a super packet and then broadcast
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessEvents()

        ' tempQ persists across loop passes: events left over when a packet fills stay here and
        ' are handled first on the next pass, without the 100 ms sleep.
        Dim tempQ As New Queue
        Dim superSet As XElement
        Dim evt As CTNotificationEvent
        Dim eventSet As XElement

        Do

            ' Moves everything queued so far into the local queue under the lock, so producers are
            ' blocked only briefly.
            SyncLock EventQ.SyncRoot
                While (EventQ.Count > 0)
                    tempQ.Enqueue(EventQ.Dequeue())
                End While
            End SyncLock

            If (tempQ.Count > 0) Then

                'Create a new deserialized super packet
                superSet = New XElement("CT")

                'Combine like zone, source and app notifications into a single set. Don't combine KeepAlive events
                While (tempQ.Count > 0)
                    ' Peek rather than Dequeue: the event is removed only once it is known to fit,
                    ' otherwise it stays for the next packet.
                    evt = tempQ.Peek()
                    If (evt.Category <> LanraLorCategoryEnum.KeepAlive) Then
                        ' Category picks the element name; any category not listed here, zone
                        ' events included, becomes ZoneEvent.
                        Select Case evt.Category
                            Case LanraLorCategoryEnum.Source
                                eventSet = New XElement("SourceEvent")
                            Case LanraLorCategoryEnum.MetaData
                                eventSet = New XElement("MetaDataEvent")
                            Case LanraLorCategoryEnum.AppStatus
                                eventSet = New XElement("AppEvent")
                            Case LanraLorCategoryEnum.SystemChanged
                                eventSet = New XElement("SysChangedEvent")
                            Case Else
                                eventSet = New XElement("ZoneEvent")
                        End Select
                        eventSet.Add(New XAttribute("ID", evt.SourceOrZoneID))
                        Dim Entry As DictionaryEntry
                        ' PropertyList is a SortedList, so child elements come out in key order;
                        ' each key must form a valid XML name or XElement throws.
                        For Each Entry In evt.PropertyList
                            'Add the new entry to the last XElement item that was added in the super packet set
                            eventSet.Add(New XElement(Entry.Key.ToString(), Entry.Value))
                        Next

                        ' The limit is compared against the UTF-8 bytes of the packet as it is sent,
                        ' with the event being added and the packet ID. An event too long even for
                        ' an empty packet goes out in a packet of its own.
                        If Encoding.UTF8.GetByteCount(New XElement(superSet.Name, New XAttribute("ID", PacketID), superSet.Elements(), eventSet).ToString()) <= Me.MaxEventPacketLength OrElse Not superSet.HasElements Then
                            ' Example with the default limit of 65507: if the packet holds 65000
                            ' bytes and this event would bring it to 65600, the loop exits, the
                            ' 65000-byte packet is sent, and the event waits for the next one.
                            tempQ.Dequeue()
                            'Add the the super packet of events
                            superSet.Add(eventSet)
                        Else 'Send it and start a new one
                            ' Leaves the event in tempQ; superSet is broadcast below and a fresh
                            ' packet is started on the next pass.
                            Exit While
                        End If
                        'Save this in case we have to resend it
                        Me.LastItemSent = superSet
                    Else
                        tempQ.Dequeue() 'Drop KeepAlive event
                    End If
                End While

                ' No descendants means every event this pass was KeepAlive, so the last real
                ' packet is resent instead of an empty one; if no packet has been built yet,
                ' nothing is sent.
                If superSet.Descendants().Count > 0 Then
                    superSet.Add(New XAttribute("ID", PacketID))
                    ' Example: 999999 + 1 gives 0.
                    PacketID = ((PacketID + 1) Mod 1000000)
                    Me.BroadcastEvent(superSet)
                Else
                    If Not Me.LastItemSent Is Nothing Then
                        Me.BroadcastEvent(Me.LastItemSent)
                    End If
                End If

                ' Stop then Start restarts the single-shot keep-alive countdown from 3 seconds
                ' after every pass that sent or resent.
                Me.KeepAliveTimer.Stop()
                Me.KeepAliveTimer.Start()

            Else
                Thread.Sleep(100)
            End If

        Loop While Me.appTerminating = False

    End Sub

    Private Sub BroadcastEvent(ByVal evt As XElement)
        ' Static local: one UdpClient is created on the first call and reused by later calls on
        ' this instance; a failed send is logged and the packet is not retried.
        Static UdpSockSender As New UdpClient()
        Try
            'Send the datagram containing an XElement's UTF8 encoded byte representation and port number to be used for a response
            Dim dgramBuff() As Byte = System.Text.Encoding.UTF8.GetBytes(evt.ToString())
            UdpSockSender.Send(dgramBuff, dgramBuff.Length, MulticastEndPoint)

        Catch ex As Exception
            Debug.WriteLine("Exception in BroadcastEvent(): " + ex.ToString())
        End Try
    End Sub

    Private Sub KeepAliveTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles KeepAliveTimer.Elapsed
        ' Zone 0 with no properties; ProcessEvents drops it and resends the last packet instead.
        Dim ev As New CTNotificationEvent(0, LanraLorCategoryEnum.KeepAlive)
        Me.AddSystemEventHandler(ev)
    End Sub

End Class

''' <summary>
''' Ramps one zone or multi-zone group from a start volume to an end volume in one-second steps,
''' tracking each active ramp in a shared list so Close can end them all.
''' </summary>
Public Class RampVolume
    ''' <summary>
    ''' IDs below 1000 are zone indexes; IDs from 1000 up are a group's ZoneGroupID plus 1000, so
    ''' 1003 selects group 3.
    ''' </summary>
    Private Const ZoneGroupOffset As Integer = 1000
    ''' <summary>
    ''' Ramp lengths in seconds, which equal timer ticks; read from config only when the first
    ''' instance creates the shared list.
    ''' </summary>
    Private Shared RampUpTime As Integer = 30
    Private Shared RampDownTime As Integer = 30
    Private Shared RampVolumeList As List(Of RampVolume)
    Private RampTime As Integer
    Private Iteration As Integer
    Private VolumeAtStart As Integer
    Private VolumeAtEnd As Integer
    Private SleepMode As Boolean
    Private IsZoneGroup As Boolean
    Private z As AVZone
    Private mzg As MultiZoneGroup
    Private WithEvents RampTimer As New System.Timers.Timer(1000)
    ''' <summary>
    ''' Sleep selects RampDownTime and, at the end, power-off with the start volume restored;
    ''' otherwise RampUpTime is used. The first step comes one second after construction.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal StartVolume As Integer, ByVal EndVolume As Integer, Optional ByVal Sleep As Boolean = False)
        If (RampVolumeList Is Nothing) Then
            RampVolumeList = New List(Of RampVolume)()
            If Not ConfigurationManager.AppSettings("RampUpTime") Is Nothing Then
                RampUpTime = ConfigurationManager.AppSettings("RampUpTime")
            End If
            If Not ConfigurationManager.AppSettings("RampDownTime") Is Nothing Then
                RampDownTime = ConfigurationManager.AppSettings("RampDownTime")
            End If
        End If

        RampVolumeList.Add(Me)
        VolumeAtStart = StartVolume
        VolumeAtEnd = EndVolume
        SleepMode = Sleep
        If SleepMode Then
            RampTime = RampDownTime
        Else
            RampTime = RampUpTime
        End If
        'Check if we're dealing with a multizone group or a single zone
        If ID < ZoneGroupOffset Then
            z = Zone(ID)
        Else
            mzg = ZoneGroup(ID)
            IsZoneGroup = True
        End If
        RampTimer.AutoReset = True
        RampTimer.Start()
    End Sub

    Private ReadOnly Property Zone(ByVal ID As Integer) As AVZone
        Get
            ' An ID outside 0 to NumberOfZones - 1 gives Nothing.
            If (ID >= 0 And ID < CurrentMatrix.Matrix.NumberOfZones.Value) Then
                Return CurrentMatrix.Matrix.Zones(ID)
            End If
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property ZoneGroup(ByVal ID As Integer) As MultiZoneGroup
        Get
            Dim mz As MultiZoneGroup
            For Each mz In CurrentMatrix.Matrix.MultiZoneGroups
                ' Linear scan; the first group whose ZoneGroupID plus 1000 matches is returned,
                ' and no match gives Nothing.
                If (mz.ZoneGroupID.Value + ZoneGroupOffset) = ID Then
                    Return mz
                End If
            Next
            Return Nothing
        End Get
    End Property



    Private Sub RampTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles RampTimer.Elapsed
        'Perform the volume up or down based on time and volume difference
        Iteration += 1
        ' Linear interpolation: start 10, end 40, RampTime 30 gives 11 at tick 1 and 40 at tick
        ' 30. The / is floating division rounded on assignment, so start 0, end 10 gives 0.33,
        ' stored as 0, then 0.67, stored as 1.
        Dim Volume As Integer = (((VolumeAtEnd - VolumeAtStart) * Iteration) / RampTime) + VolumeAtStart
        If IsZoneGroup Then
            If mzg.Power.Value = True Then
                mzg.Volume.Value = Volume
            Else
                ' A target switched off mid-ramp ends the ramp at once without setting its volume.
                Iteration = RampTime
            End If
        Else
            If z.Power.Value = True Then
                z.Volume.Value = Volume
            Else
                Iteration = RampTime
            End If
        End If

        ' Ends the ramp: stops the timer, drops it from the shared list and applies the sleep-mode
        ' shutoff.
        If Iteration >= RampTime Then
            Me.RampTimer.Stop()
            RampVolumeList.Remove(Me)
            ShutoffZoneAndResetVolume(Me)
        End If
    End Sub

    ''' <summary>
    ''' Only sleep ramps change anything: the target is powered off and its volume set back to the
    ''' start value, so a ramp from 30 to 0 leaves the zone off at 30.
    ''' </summary>
    Shared Sub ShutoffZoneAndResetVolume(ByVal rv As RampVolume)
        If rv.SleepMode Then
            If rv.IsZoneGroup = True Then
                rv.mzg.Power.Value = False
                rv.mzg.Volume.Value = rv.VolumeAtStart
            Else
                rv.z.Power.Value = False
                rv.z.Volume.Value = rv.VolumeAtStart
            End If
        End If
    End Sub

    Public Shared Sub Close()
        If Not RampVolumeList Is Nothing Then
            Dim rv As RampVolume
            ' Takes entries from the front until the list is empty, giving each the same end
            ' handling as a finished ramp, so sleep targets are switched off even when cut short.
            Do While RampVolumeList.Count > 0
                rv = RampVolumeList.Item(0)
                rv.RampTimer.Stop()
                RampVolumeList.Remove(rv)
                ShutoffZoneAndResetVolume(rv)
            Loop
        End If
    End Sub


End Class

''' <summary>
''' Carries one notification: its category, the source or zone ID it concerns, and key/value
''' properties that ProcessEvents turns into child elements.
''' </summary>
Public Class CTNotificationEvent
    ''' <summary>
    ''' Shared across all events; each event takes the current value as its EventID before it
    ''' advances, wrapping after 99999, so IDs run 0, 1, up to 99999, then 0.
    ''' </summary>
    Private Shared _EventInstanceID As Long = 0
    Private _EventID As Long
    Private _SourceOrZoneID As Integer
    Private _Category As LanraLorCategoryEnum
    Private _PropList As SortedList = New SortedList

    Public Sub New(ByVal ZoneOrSource As Integer, ByVal Cat As LanraLorCategoryEnum, ByVal Key As String, ByVal Value As Object)
        CommonNew(ZoneOrSource, Cat)
        Me.Add(Key, Value)
    End Sub
    Public Sub New(ByVal ZoneOrSource As Integer, ByVal Cat As LanraLorCategoryEnum)
        CommonNew(ZoneOrSource, Cat)
    End Sub
    Public Sub CommonNew(ByVal ZoneOrSource As Integer, ByVal Cat As LanraLorCategoryEnum)
        Me._EventID = Me._EventInstanceID
        Me._EventInstanceID = (Me._EventInstanceID + 1) Mod 100000
        Me._SourceOrZoneID = ZoneOrSource
        Me.Category = Cat
    End Sub

    Public Sub Add(ByVal Key As String, ByVal Value As Object)
        ' SortedList.Add throws on a Nothing or duplicate key, so each key can be added only once
        ' per event.
        Me._PropList.Add(Key, Value)
    End Sub

    Public Property Category() As LanraLorCategoryEnum
        Get
            Return _Category
        End Get
        Set(ByVal value As LanraLorCategoryEnum)
            _Category = value
        End Set
    End Property


    Public ReadOnly Property EventID() As Long
        Get
            Return _EventID
        End Get
    End Property

    Public ReadOnly Property PropertyList() As SortedList
        Get
            Return _PropList
        End Get
    End Property

    Public Property SourceOrZoneID() As Integer
        Get
            Return _SourceOrZoneID
        End Get
        Set(ByVal value As Integer)
            _SourceOrZoneID = value
        End Set
    End Property
End Class
