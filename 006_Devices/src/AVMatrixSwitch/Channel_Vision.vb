' Drives a six-zone, four-source audio matrix over a serial link by building fixed eight-byte
' ASCII command frames and decoding eight-byte status frames. SetPower, ToggleMute, SetSource and
' AdjustVolume all go through QueueCommand, which appends a checksum and enqueues the frame on
' SendMessageQueue. A background thread started in Init queues a global status request about once
' a second whenever that queue is empty, and Close stops it. ProcessRxByte assembles incoming
' bytes into frames on ReceiveMessageQueue, and ProcessRxMessage copies power, mute and source
' from each status frame into the zone objects, apart from the frames skipped through
' IgnoreStatusMsgCount.
Option Strict On
Option Explicit On

Imports Remote.Miscellaneous
Imports Remote.SPP
Imports Remote.Message
Imports Remote.Core
Imports FENDAVAN.Support
Imports Devices.BaseObjects
Imports ApplicationGlobals
Imports System.Threading

Imports System.Text


Namespace AVMatrixSwitch

    Public Class ChannelVision_Aria
        Inherits AVMatrixSwitchBase

        'Class definitions, for ChannelVision
        Private Const MAX_CV_CONTROLLERS As Integer = 1
        Private Const MAX_CV_SOURCES As Integer = 4
        Private Const MAX_CV_ZONES_PER_CONTROLLER As Integer = 6
        Private Const MAX_COMMAND_SIZE As Integer = 8
        Private Const RESET_VOLUME As Integer = 10

        'CheckStatusThread used to prevent overwhelming the device with status messages
        Dim CheckStatusThread As Thread = Nothing
        ''' <summary>
        ''' Set only by Close; the status loop checks it after each one-second sleep and exits once
        ''' it is True.
        ''' </summary>
        Dim AppTerminating As Boolean = False
        ''' <summary>
        ''' Number of upcoming received frames that ProcessRxMessage discards; SetPower, ToggleMute
        ''' and SetSource set it to 6, each discarded frame lowers it by one, and AdjustVolume
        ''' leaves it unchanged.
        ''' </summary>
        Dim IgnoreStatusMsgCount As Integer = 0

        ''' <summary>
        ''' A received byte equal to StartOfMessage restarts frame assembly and EndOfMessage closes
        ''' a frame; a complete frame holds eight bytes, including the start byte.
        ''' </summary>
        Private Const StartOfMessage As Byte = 90
        Private Const PreAmbleLength As Integer = 7
        Private Const EndOfMessage As Byte = 13

        'Startup configuration:
        '   Baud: 19200
        '   Protocol: RS232
        '   Available Sources: 1 - 4
        '   Available Zones: 1 - 6

        Public Sub New(ByVal Parent As BaseObjects.BaseObject)
            MyBase.New(Parent, "ChannelVision Aria", "CV")
            Capabilities = MatrixCapabilityFlags.SupportRelativeVolumeControlOnly
            ManufacturerModel(ChangedByEnum.Device) = 19
            NumberOfSources(ChangedByEnum.Device) = DefaultNumberOfSources
            ZonesPerController = DefaultNumberOfZonesPerController
            NumberOfZones(ChangedByEnum.Device) = DefaultNumberOfZonesPerController
            NumberOfControllers(ChangedByEnum.Device) = DefaultNumberOfControllers
            ' Setting both range limits to the default pins the controller count at one.
            NumberOfControllers.MaxRange = DefaultNumberOfControllers
            NumberOfControllers.MinRange = DefaultNumberOfControllers
            BaudRate = 19200
            VolumeRangeMin = 0
            ' AdjustVolume queues one step command per unit of change within this range.
            VolumeRangeMax = 40
            VolumeRangeStep = 1
        End Sub


        Public Overrides Sub Init()
            ' When Initialized is already True nothing runs, so a second status thread is not
            ' started.
            If Not Initialized Then

                MyBase.Init()

                'Start status checker thread
                CheckStatusThread = New Thread(AddressOf CheckStatus)
                ' The thread runs CheckStatus until Close sets AppTerminating.
                CheckStatusThread.Start()

                ' The ChannelVision Aria only supports relative volume control,
                ' so mark every zone accordingly.
                Thread.Sleep(RESET_VOLUME)
                For index As Integer = 0 To NumberOfZones.Value - 1
                    ' Zones are marked Relative with ChangedByEnum.Ignore rather than Device or
                    ' Program, and the loop expects Zones to hold NumberOfZones entries once
                    ' MyBase.Init has run.
                    Zones(index).VolumeControlType(ChangedByEnum.Ignore) = Remote.VolumeControlTypeEnum.Relative
                Next

            End If
        End Sub

        Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
            Get
                Return MAX_CV_ZONES_PER_CONTROLLER
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfControllers() As Integer
            Get
                Return MAX_CV_CONTROLLERS
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
            Get
                Return MAX_CV_SOURCES
            End Get
        End Property

        Public Overrides Sub Close()
            AppTerminating = True
            Try
                ' Ensure that the CheckStatusThread terminates
                If CheckStatusThread IsNot Nothing Then
                    ' First, give the thread time to finish if it is ever going to
                    ' because AppTerminating is set to true.
                    Dim count As Integer = 0
                    ' Waits in 20 ms steps for at most 101 checks, about two seconds, which covers
                    ' the one-second sleep the status loop finishes before it sees AppTerminating.
                    While CheckStatusThread.IsAlive AndAlso count <= 100
                        Thread.Sleep(20)
                        count = count + 1
                    End While
                    ' If the checkStatusThread is alive, then abort it and wait for it
                    If CheckStatusThread.IsAlive Then
                        ' Abort is reached only when the loop has not ended within the wait; Join
                        ' then waits up to 100 ms more.
                        CheckStatusThread.Abort()
                        CheckStatusThread.Join(100)
                    End If
                End If
            Catch ex As Exception
                Globals.Log("Exception in ChannelVisionAria.Close(): " + ex.ToString)
            Finally
                ' Cleared even after an exception, so a later Close skips the wait.
                CheckStatusThread = Nothing
            End Try
            MyBase.Close()
        End Sub

        'Turn on status checks
        Public Sub CheckStatus()
            Do
                'Only check status if there is nothing else to do.
                If SendMessageQueue.Count = 0 Then
                    GetAllZoneStatus()
                End If
                Thread.Sleep(1000)
            Loop Until (AppTerminating = True)
        End Sub

        Public Sub GetAllZoneStatus()
            QueueCommand(CVCommandEnum.GlobalStatus)
        End Sub

        Public Sub SetPower(ByVal ZoneID As Integer, ByVal Power As Boolean)
            IgnoreStatusMsgCount = 6

            ' Both branches queue the same command, so the Power argument does not change what is
            ' sent.
            If Power = True Then
                QueueCommand(CVCommandEnum.ZonePowerToggle, ZoneID)
            Else 'Turn Power off
                QueueCommand(CVCommandEnum.ZonePowerToggle, ZoneID)
            End If
        End Sub

        Public Sub ToggleMute(ByVal ZoneID As Integer)
            IgnoreStatusMsgCount = 6
            QueueCommand(CVCommandEnum.ZoneMute, ZoneID)
        End Sub

        Public Sub SetSource(ByVal ZoneID As Integer, ByVal SourceID As Integer)
            IgnoreStatusMsgCount = 6
            QueueCommand(CVCommandEnum.ZoneSelectSource, ZoneID, SourceID)
        End Sub

        Public Overrides Sub AdjustVolume(ByVal ZoneID As Integer, ByVal AdjustVolumeBy As Integer)
            If AdjustVolumeBy > 0 Then
                ' One command is queued per unit: an AdjustVolumeBy of -3 becomes three
                ' ZoneVolumeDown frames, and 0 queues nothing.
                For loop1 As Integer = 0 To AdjustVolumeBy - 1
                    QueueCommand(CVCommandEnum.ZoneVolumeUp, ZoneID)
                Next
            ElseIf AdjustVolumeBy < 0 Then
                AdjustVolumeBy = -AdjustVolumeBy
                For loop1 As Integer = 0 To AdjustVolumeBy - 1
                    QueueCommand(CVCommandEnum.ZoneVolumeDown, ZoneID)
                Next
            End If
        End Sub

        Public Sub QueueCommand(ByVal Command As CVCommandEnum, Optional ByVal ZoneID As Integer = -1, Optional ByVal SourceID As Integer = -1)
            ' Every frame is this prefix, then a zone digit or 'A', then two command characters,
            ' giving seven characters before the checksum.
            Dim TempString As String = "A46Z"
            Dim Element As QueueElement

            ' Enum values below 8 are treated as zone commands and get the one-based zone digit,
            ' so ZoneID 0 is sent as '1'; all other values use 'A'.
            If Command < 8 Then
                TempString &= CStr(ZoneID + 1)
            Else
                TempString &= "A"
            End If
            Select Case Command
                Case CVCommandEnum.GlobalZonePowerToggle
                    TempString &= "PA"
                Case CVCommandEnum.GlobalMute, CVCommandEnum.ZoneMute
                    TempString &= "MT"
                Case CVCommandEnum.GlobalSelectSource, CVCommandEnum.ZoneSelectSource
                    ' SourceID is zero-based, so source 0 is sent as 'S1'.
                    TempString &= "S" & CStr(SourceID + 1)
                Case CVCommandEnum.SourceToggleFixed, CVCommandEnum.ZoneSourceToggleFixed
                    TempString &= "SF"
                Case CVCommandEnum.GlobalVolumeDown, CVCommandEnum.ZoneVolumeDown
                    TempString &= "V-"
                Case CVCommandEnum.GlobalVolumeReset, CVCommandEnum.ZoneVolumeReset
                    TempString &= "VC"
                Case CVCommandEnum.GlobalVolumeUp, CVCommandEnum.ZoneVolumeUp
                    TempString &= "V+"
                Case CVCommandEnum.ZonePowerToggle, CVCommandEnum.ZoneAllPowerToggle
                    TempString &= "PL"
            End Select

            ' Size 8 covers the seven characters and the checksum byte, but not the ninth, zero
            ' byte that the buffer from CalcCommandChecksum also holds.
            Element = New QueueElement(CalcCommandChecksum(TempString), MAX_COMMAND_SIZE, True)
            Globals.Log(System.Text.Encoding.ASCII.GetString(Element.Message, 0, Element.Size))
            ' The queue is shared with the status thread, which reads its count, so enqueuing
            ' takes its SyncRoot.
            SyncLock SendMessageQueue.SyncRoot
                SendMessageQueue.Enqueue(Element)
            End SyncLock
        End Sub

        Private Function CalcCommandChecksum(ByVal Command As String) As Byte()
            Dim Buffer As Byte() = System.Text.Encoding.ASCII.GetBytes(Command)
            ' ReDim to MAX_COMMAND_SIZE gives nine bytes, indices 0 to 8; the checksum goes at
            ' index 7 and index 8 stays zero.
            ReDim Preserve Buffer(MAX_COMMAND_SIZE)
            Dim Sum As Integer
            ' Sums the seven command bytes, inverts the total and keeps the low eight bits. For
            ' "A46Z1V+" the sum is 65+52+54+90+49+86+43 = 439; Not 439 is -440, and -440 And &HFF
            ' is 72.
            For index As Integer = 0 To 6
                Sum += Buffer(index)
            Next

            Sum = Not Sum

            Buffer(MAX_COMMAND_SIZE - 1) = CByte(Sum And &HFF)
            Return Buffer
        End Function

        Public Overrides Sub ChangeProperty(ByVal ZoneID As Integer, ByVal Prop As String, ByVal Value As String, ByVal [By] As BaseObjects.ChangedByEnum)

            ' Only changes tagged Program are acted on after initialization; changes tagged
            ' Device, XML or Ignore fall through without action.
            If Initialized And ([By] = ChangedByEnum.Program) Then
                Dim index, loop1 As Integer

                Select Case Prop
                    Case "All Off"
                        ' Zones with DND set keep their power.
                        For index = 0 To NumberOfZones.Value - 1
                            If Zones(index).DND.Value = False Then
                                Zones(index).Power.Value = False
                            End If
                        Next
                    Case "All On"
                        For loop1 = 0 To NumberOfZones.Value - 1
                            Zones(loop1).Power.Value = True
                        Next
                    Case "DND"
                        SetSourceDNDLock(ZoneID, CBool(Value))
                    Case "Input Source"
                        Connect(CInt(Value), ZoneID, AVFlags.AudioAndVideo)
                    Case "Power"
                        SetPower(ZoneID, CBool(Value))
                    Case "Muted"
                        ' Value is not read, so each Muted change toggles the zone's mute.
                        ToggleMute(ZoneID)
                End Select

                ' Raised for any Prop, including names not matched above.
                NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
            End If
        End Sub

        Public Overrides Sub MakeConnection(ByVal SourceID As Integer, ByVal ZoneID As Integer, ByVal flags As AVFlags)
            ' The flags argument is not used.
            SetSource(ZoneID, SourceID)
        End Sub

        Public Overrides Sub ProcessRxByte(ByVal RxByte As Byte)
            ' Static locals persist across calls, so one frame can arrive over many calls; only
            ' the first eight slots of the 101-byte array are ever written.
            Static ReceiveMessageArray(100) As Byte
            Static ReceiveMessageIndex As Integer = 0

            Try

                Select Case RxByte
                    Case StartOfMessage
                        ' A start byte restarts assembly even in the middle of a frame and drops
                        ' the partial bytes.
                        ReceiveMessageIndex = 0
                        ReceiveMessageArray(ReceiveMessageIndex) = RxByte
                        ReceiveMessageIndex += 1
                    Case EndOfMessage
                        ' Only a frame of exactly eight bytes is queued and shorter ones are
                        ' dropped; the same static array is passed each time.
                        If ReceiveMessageIndex = MAX_COMMAND_SIZE Then
                            SyncLock ReceiveMessageQueue.SyncRoot
                                ReceiveMessageQueue.Enqueue(New QueueElement(ReceiveMessageArray, ReceiveMessageIndex, False))
                            End SyncLock
                        End If
                        ReceiveMessageIndex = 0
                    Case Else
                        ' Bytes that arrive before any start byte are discarded, and a ninth byte
                        ' before EndOfMessage discards the whole frame.
                        If ReceiveMessageIndex <> 0 Then
                            If ReceiveMessageIndex < MAX_COMMAND_SIZE Then
                                ReceiveMessageArray(ReceiveMessageIndex) = RxByte
                                ReceiveMessageIndex += 1
                            Else
                                ReceiveMessageIndex = 0
                            End If
                        End If
                End Select

            Catch ex As Exception
                Globals.Log(ex.Message)
            End Try

        End Sub

        Public Overrides Sub ProcessRxMessage(ByVal Message() As Byte, ByVal Size As Integer, ByVal ID As Integer)

            Dim fullString As String = Nothing
            Dim ZoneId As Integer = Nothing
            Dim SourceId As Integer = Nothing
            Dim powerStatus As Integer = Nothing
            Dim muteStatus As Integer = Nothing
            Dim commandValueError As Boolean = False

            Try

                'LOGIC:
                'Status messages are ignored for a few cycles after a toggle command
                'so that the zone state is not reverted by a stale status reply.
                'Otherwise the status message is parsed by character index:
                '   1 = zone number (1 based)
                '   3 = source number (1 based)
                '   5 = power, 0 means POWER OFF, 1 means POWER ON
                '   7 = mute, 0 means mute off, 1 means mute on
                If IgnoreStatusMsgCount > 0 Then
                    Globals.Log("RxMessage: Status Ignored")
                    IgnoreStatusMsgCount = IgnoreStatusMsgCount - 1
                Else
                    ' Size is not used; exactly eight characters are decoded, which matches every
                    ' frame ProcessRxByte queues.
                    fullString = System.Text.Encoding.ASCII.GetString(Message, 0, MAX_COMMAND_SIZE)
                    Globals.Log("RxMessage: " + fullString)

                    ' Example: a frame whose characters 1, 3, 5 and 7 are '3', '2', '1' and '0'
                    ' gives zone 3, source 2, power on and mute off, which become zone index 2 and
                    ' source index 1 below. A non-digit character makes CInt throw, and the catch
                    ' traces the text.
                    ZoneId = CInt(fullString.Substring(1, 1))
                    SourceId = CInt(fullString.Substring(3, 1))
                    powerStatus = CInt(fullString.Substring(5, 1))
                    muteStatus = CInt(fullString.Substring(7, 1))

                    'if a response is received that has an invalid source or zone then it is ignored
                    If ((ZoneId < 1) Or ZoneId > NumberOfZones.Value Or SourceId < 1 Or SourceId > NumberOfSources.Value) Then
                        Exit Sub
                    Else
                        ZoneId = ZoneId - 1  'Zones and sources are zero based internally
                        SourceId = SourceId - 1
                    End If

                    'following routine handles power update events
                    If Zones(ZoneId).Power.Value = True AndAlso powerStatus = 0 Then
                        Zones(ZoneId).Power(ChangedByEnum.Device) = False
                    ElseIf Zones(ZoneId).Power.Value = False AndAlso powerStatus = 1 Then
                        Zones(ZoneId).Power(ChangedByEnum.Device) = True

                    End If

                    'followig routine handles mute status updates
                    If Zones(ZoneId).Mute.Value = True AndAlso muteStatus = 0 Then
                        Zones(ZoneId).Mute(ChangedByEnum.Device) = False
                    ElseIf Zones(ZoneId).Mute.Value = False AndAlso muteStatus = 1 Then
                        Zones(ZoneId).Mute(ChangedByEnum.Device) = True
                    End If

                    'followig routine handles Source status updates
                    If Not Zones(ZoneId).Source.Value = SourceId Then
                        Zones(ZoneId).Source(ChangedByEnum.Device) = SourceId
                    End If
                End If

                Exit Sub


            Catch ex As Exception
                Globals.glbCommTracer.TraceInformation("Received unhandled message from ChannelVision: " + fullString)
            End Try
        End Sub

        Public Overrides Function CreateSource(ByVal Parent As BaseDevice) As AVSource
            Return New AVSource(Parent)
        End Function

        Public Overrides Function CreateZone(ByVal Parent As BaseDevice) As AVZone
            ' Zones are created as ChannelVision_Zone, while sources use the plain AVSource.
            Return New ChannelVision_Zone(Parent)
        End Function

        ''' <summary>
        ''' These keypad and refresh overrides do nothing for this device.
        ''' </summary>
        Public Overrides Sub DisplayKeypadMessage(source As Integer, Message As String, DisplayLineNumber As Integer)
        End Sub

        Public Overrides Sub RefreshZoneInformation(zone As Integer)
        End Sub

        Public Overrides Sub SendKeypadDigit(zone As Integer, digit As Integer)
        End Sub

        Public Overrides Sub SendKeypadMessage(zone As Integer, key As Remote.AVKeypadButtons)
        End Sub

    End Class

    ''' <summary>
    ''' Adds only a display name to AVZone.
    ''' </summary>
    Public Class ChannelVision_Zone
        Inherits AVZone
        Sub New(ByVal parent As BaseDevice)
            MyBase.New(parent, "ChannelVision Zone")
        End Sub
    End Class
End Namespace
