' Drives a serial-controlled audio matrix switch. The public zone, source and system methods build
' ASCII text commands, turn them into bytes with the shared TextEncoder and hand them to
' EnqueueMessage, which adds them to the inherited SendMessageQueue. Received bytes arrive one at
' a time in ProcessRxByte, which frames them between '#' and carriage return and queues each frame
' on ReceiveMessageQueue. ProcessRxMessage then decodes a frame and routes it by its second
' character to the group, mute, source, version or zone parsers, which write values into Zones and
' Sources marked as changed by the device. Changes made by the program come in through
' ChangeProperty and go back out as commands. Init does its work only on the first call, and the
' InStandbyMode flag links the two directions: an all-off report sets it, and the next command
' sent is preceded by a lone carriage return.
Imports System
Imports System.Configuration
Imports System.Collections
Imports System.Threading
Imports System.Text
Imports Remote

Namespace AVMatrixSwitch
    '''<summary>
    ''' Class that implements the Nuvo Grand Concerto Matrix switch
    '''</summary>
    Public Class NUVO_Grand_Concerto
        Inherits AVMatrixSwitchBase

#Region "NuvoGC Specific Variables and Properties"

        ''' <summary>
        ''' Controller limit: NewCommon makes it the upper bound of NumberOfControllers, whose
        ''' default is 1, and DefaultNumberOfControllers reports it.
        ''' </summary>
        Const MAX_NUVO_CONTROLLERS As Integer = 2
        ''' <summary>
        ''' Zones per controller. The zone count used for discovery is this times
        ''' NumberOfControllers, so two controllers give zone indexes 0 to 15.
        ''' </summary>
        Const MAX_NUVO_ZONES_PER_CONTROLLER As Integer = 8
        ''' <summary>
        ''' Becomes NumberOfSources in NewCommon; incoming source ids are accepted only from 1 up to
        ''' NumberOfSources.
        ''' </summary>
        Const MAX_NUVO_SOURCES As Integer = 6

        ''' <summary>
        ''' Top of the device's volume scale, which runs the other way from the program's.
        ''' CalcNuvoVolume sends 79 minus the program volume, ProcessZoneSetting converts received
        ''' values back the same way, and Init makes it VolumeRangeMax.
        ''' </summary>
        Const GC_MAX_VOLUME_RANGE As Integer = 79

        ''' <summary>
        ''' Sent in quotes after LOCKOFF by ZoneLock whenever a zone is unlocked; SysSetSecurityCode
        ''' changes the code on the device but does not write this property.
        ''' </summary>
        Private SecurityCode As BaseObjects.PropertyString
        Public EnableNuvoNetAdapter As BaseObjects.PropertyBoolean

        ''' <summary>
        ''' Starts True so the very first command is preceded by a wakeup carriage return.
        ''' QueueNuvoCommand and QueueNuvoCommands clear it after queuing that wakeup, and an
        ''' #ALLOFF message sets it again.
        ''' </summary>
        Private InStandbyMode As Boolean = True

        ''' <summary>
        ''' Synchronized queue built in NewCommon; ResetCommandQueue empties it and the timeout
        ''' handler reads its count to decide whether a timeout is reported.
        ''' </summary>
        Private nvCommandQueue As Queue

        ''' <summary>
        ''' One-shot timer (AutoReset off, 10 seconds, set in NewCommon). When it elapses with
        ''' entries still in nvCommandQueue, the queue is cleared and CommandTimeout is raised;
        ''' Close stops it.
        ''' </summary>
        Private WithEvents CommandTimeoutTimer As System.Timers.Timer = Nothing

        Private MaxCharsPerLine() As Integer = New Integer() {20, 80, 80, 80}

#End Region

#Region "Constructor and Initialization"

        '''<summary>
        ''' Constructor
        '''</summary>
        '''<param name="Type"></param>
        Public Sub New(ByVal Parent As BaseObjects.BaseObject, ByVal Type As String)
            ' Both constructors create the same two settings and then call NewCommon; this one
            ' lets the caller choose the type text passed to the base class.
            MyBase.New(Parent, Type, "NUVO")

            SecurityCode = New BaseObjects.PropertyString(Me, "Security Code", "5555", BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            EnableNuvoNetAdapter = New BaseObjects.PropertyBoolean(Me, "NuvoNet Enabled", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            NewCommon()
        End Sub

        '''<summary>
        ''' Constructor
        '''</summary>
        '''<param name="Parent"></param>
        '''<remarks></remarks>
        Public Sub New(ByVal Parent As BaseObjects.BaseObject)
            ' Same setup as the other constructor, with a fixed type text.
            MyBase.New(Parent, "NUVO Grand Matrix", "NUVO")

            SecurityCode = New BaseObjects.PropertyString(Me, "Security Code", "5555", BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            EnableNuvoNetAdapter = New BaseObjects.PropertyBoolean(Me, "NuvoNet Enabled", False, BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)
            NewCommon()
        End Sub

        ''' <summary>
        ''' Setup shared by both constructors. It publishes the model value that QueueNuvoCommand
        ''' checks before sending a wakeup, sets defaults of one controller with eight zones and six
        ''' sources, and builds the command queue and timeout timer. It must run before Init,
        ''' because the discovery loop there reads ZonesPerController and NumberOfControllers.
        ''' </summary>
        Public Sub NewCommon()
            ' Add Settings
            MyBase.ManufacturerModel(BaseObjects.ChangedByEnum.Device) = MatrixTypes.NUVO_Grand_Concerto

            ' defaults for the Grand Concerto
            MyBase.NumberOfSources.SetValue(BaseObjects.ChangedByEnum.Device) = MAX_NUVO_SOURCES
            ' ZonesPerController is kept apart from NumberOfZones because discovery multiplies it
            ' by the controller count, while NumberOfZones starts at one controller's worth.
            Me.ZonesPerController = MAX_NUVO_ZONES_PER_CONTROLLER
            MyBase.NumberOfZones.SetValue(BaseObjects.ChangedByEnum.Device) = MAX_NUVO_ZONES_PER_CONTROLLER
            MyBase.NumberOfControllers.SetValue(BaseObjects.ChangedByEnum.Device) = 1
            MyBase.NumberOfControllers.MaxRange = MAX_NUVO_CONTROLLERS
            MyBase.NumberOfControllers.MinRange = 1
            MyBase.BaudRate = 57600
            Me.Capabilities = MatrixCapabilityFlags.NUVO_GC

            ' Queue.Synchronized wraps each call in a lock; ResetCommandQueue still takes SyncRoot
            ' explicitly around Clear.
            nvCommandQueue = Queue.Synchronized(New Queue())
            ' Interval of 10000 ms; with AutoReset False each Start yields at most one Elapsed
            ' event.
            Me.CommandTimeoutTimer = New System.Timers.Timer(10000)
            Me.CommandTimeoutTimer.AutoReset = False
        End Sub

        ''' <summary>
        ''' The order of steps matters. The encoder is chosen before SysGetVersion and the discovery
        ''' queue their first commands, because QueueNuvoCommand converts text with TextEncoder at
        ''' the moment it enqueues.
        ''' </summary>
        Public Overrides Sub Init()
            If Initialized = False Then
                MyBase.Init()
                ' TextEncoder is Shared, so a CodePage setting changes the encoding for every
                ' instance of this class, both for sending commands and for decoding replies.
                If System.Configuration.ConfigurationManager.AppSettings("CodePage") IsNot Nothing Then
                    ' A numeric setting is used as a code page number; anything else is looked up
                    ' as an encoding name.
                    Dim codePageNumber As Integer
                    If Integer.TryParse(System.Configuration.ConfigurationManager.AppSettings("CodePage"), codePageNumber) Then
                        TextEncoder = System.Text.Encoding.GetEncoding(codePageNumber)
                    Else
                        TextEncoder = System.Text.Encoding.GetEncoding(System.Configuration.ConfigurationManager.AppSettings("CodePage"))
                    End If
                End If

                ' Queues *VER; the reply is parsed in the V branch of ProcessRxMessage into the
                ' Version property.
                SysGetVersion()

                ' figure out which sources and zones have actual names
                Me.DiscoverSourceAndZoneNames()

                ' set device specific variables
                MyBase.VolumeRangeMin = 0
                ' The program works from 0 to 79 with 0 the quietest, the reverse of the device
                ' scale; ZoneVolume treats 0 as mute.
                MyBase.VolumeRangeMax = GC_MAX_VOLUME_RANGE
                MyBase.VolumeRangeStep = 1
                ' Bass and treble run from -18 to 18 in steps of 2, the same bounds that ZoneBass
                ' and ZoneTreble clamp to.
                MyBase.EQRangeMin = -18
                MyBase.EQRangeMax = 18
                MyBase.EQRangeStep = 2
                MyBase.GainRangeMin = 0
                MyBase.GainRangeMax = 14
                MyBase.GainRangeStep = 1
            End If
        End Sub

        Public Overrides Sub Close()
            If CommandTimeoutTimer IsNot Nothing Then CommandTimeoutTimer.Stop()
            MyBase.Close()
        End Sub

        ' for every zone and every source that the Nuvo has, send information requests
        ' for the name.  The responses are used to determine the available
        ' sources and zones.
        Public Sub DiscoverSourceAndZoneNames()
            Dim i As Integer

            ' send a request for all the zone names
            For i = 0 To ZonesPerController * Me.NumberOfControllers.Value - 1
                ZoneConfigurationStatus(i)
            Next

            ' send the request for each source name
            For i = 0 To NumberOfSources.Value - 1
                ' Indexes are 0-based here; SourceConfigurationStatus adds 1, so source 0 becomes
                ' *SCFG1STATUS?.
                SourceConfigurationStatus(i)
            Next
        End Sub

        ''' <summary>
        ''' These shared defaults can be read without an instance and return the same constants that
        ''' NewCommon applies.
        ''' </summary>
        Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
            Get
                Return MAX_NUVO_ZONES_PER_CONTROLLER
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfControllers() As Integer
            Get
                Return MAX_NUVO_CONTROLLERS
            End Get
        End Property

        Public Shared ReadOnly Property DefaultNumberOfSources() As Integer
            Get
                Return MAX_NUVO_SOURCES
            End Get
        End Property

        ''' <summary>
        ''' Turns a setting change made by the program into the matching device command. Changes
        ''' marked as coming from the device are ignored, so values that ProcessRxMessage writes are
        ''' not echoed back, and nothing happens before Init. Value is text, and each call relies on
        ''' Visual Basic's implicit conversion to the Integer, Boolean or enum parameter, so text
        ''' that can't convert throws. NotifyConfigChanged follows every property name, including
        ''' names that no case matches.
        ''' </summary>
        Public Overrides Sub ChangeProperty(ByVal Zone As Integer, ByVal Prop As String, ByVal Value As String, ByVal By As BaseObjects.ChangedByEnum)
            If Initialized And By = BaseObjects.ChangedByEnum.Program Then
                Dim i As Integer
                Select Case Prop
                    Case "All Off" : ZonesAllOff()
                    Case "All On"
                        ' Zones are powered one at a time with a 200 ms sleep between them, which
                        ' blocks the caller; with 8 zones this takes about 1.6 seconds.
                        For i = 0 To NumberOfZones.Value - 1
                            ZonePower(i, True)
                            Thread.Sleep(200)
                        Next i
                    Case "All Mute" : ZonesAllMute(Value)
                    Case "Balance" : ZoneBalance(Zone, Value)
                    Case "Bass" : ZoneBass(Zone, Value)
                    Case "Auto Dim Delay" : ZoneDisplayAutoDim(Zone, Value)
                    Case "Brightness" : ZoneDisplayBrightness(Zone, Value)
                    ' Two commands go out: the display-off dim mode first, then the requested
                    ' mode.
                    Case "Dim Mode" : ZoneDisplayDimMode(Zone, NuvoGrandDimModeEnum.DisplayOff) : ZoneDisplayDimMode(Zone, Value)
                    Case "Display Time" : ZoneDisplayTime(Zone, Value)
                    Case "DND" : ZoneDND(Zone, Value)
                    Case "Enable Zone" : ZoneEnable(Zone, Value)
                    ' CBool turns the text into True or False, which then widens to the Integer
                    ' parameter; ZoneExclusiveSourceAccess only tests for nonzero.
                    Case "Exclusive Source Access" : ZoneExclusiveSourceAccess(Zone, CBool(Value))
                    Case "Favorite" : ZoneFavorite(Zone, Value)
                    Case "Group" : ZoneAddToGroup(Zone, Value)
                    Case "Group Off" : GroupOff(Value)
                    ' Input Source goes through the base class's Connect for both audio and video
                    ' rather than calling ZoneSource directly.
                    Case "Input Source" : Connect(Value, Zone, AVFlags.AudioAndVideo)
                    Case "IR Mode" : ZoneIRMode(Zone, Value)
                    Case "Lock" : ZoneLock(Zone, Value)
                    Case "Loudness" : ZoneLoudness(Zone, Value)
                    Case "Master" : ZoneMaster(Zone, Value)
                    Case "Max Volume" : ZoneMaxVolume(Zone, Value)
                    Case "Name" : ZoneSetName(Zone, Value)
                    Case "Page Volume" : ZonePageVolume(Zone, Value)
                    Case "Party Volume" : ZonePartyVolume(Zone, Value)
                    Case "Power" : ZonePower(Zone, Value)
                    Case "Security Code" : SysSetSecurityCode(Value)
                    Case "Set Time" : SysSetTime()
                    Case "Slave To Zone" : ZoneSlaveTo(Zone, Value)
                    Case "Sources Allowed" : ZoneSources(Zone, Value)
                    Case "Toggle Mute" : ZoneMuteToggle(Zone)
                    Case "Treble" : ZoneTreble(Zone, Value)
                    Case "Turn On Volume" : ZoneInitVolume(Zone, Value)
                    Case "VersionInfo" : SysGetVersion()
                    Case "Volume" : ZoneVolume(Zone, Value)
                    Case "Volume Reset" : ZoneResetVolume(Zone, Value)
                End Select
                NotifyConfigChanged(Remote.ConfigurationChangeEnum.SourceSettings)
            End If
        End Sub

#End Region

#Region "General Purpose Commands"

        '''<summary>
        ''' Sends the command necessary to set the Track Progress information on the Keypad.  This command
        ''' is only displayed in the TopLine on the Grand Concerto
        '''</summary>
        Public Overrides Sub DisplayTrackProgress(ByVal source As Integer, ByVal playerState As PlayerStateEnum, ByVal Duration As Integer, ByVal Progress As Integer)
            ' The base class runs before the event, so its part is done even when a handler takes
            ' over the display.
            MyBase.DisplayTrackProgress(source, playerState, Duration, Progress)

            Dim bHandled As Boolean = False

            ' Check to see if anyone has overriden any captions for the current Track Progress Info before sending it
            RaiseEvent PreProcessDisplayTrackProgress(source, playerState, Duration, Progress, bHandled)

            ' When no handler set bHandled, a Playing state is refined from the source's player:
            ' shuffle with repeat gives PlayingAllShuffle, shuffle alone PlayingShuffle, repeat
            ' alone PlayingAll, and neither leaves Playing. RepeatOnceOnly counts as repeat.
            If Not bHandled Then
                If playerState = PlayerStateEnum.Playing Then
                    ' Sources(source) is converted to AVSource_AudioPlayer, so this path expects
                    ' an audio player source; a source of another type throws here.
                    Dim ap As AVSource_AudioPlayer = Sources(source)
                    If ap.Shuffle.Value Then
                        If ap.RepeatEx.Value = RepeatModeEnum.RepeatOnceOnly Or ap.RepeatEx.Value = RepeatModeEnum.RepeatOn Then
                            playerState = PlayerStateEnum.PlayingAllShuffle
                        Else
                            playerState = PlayerStateEnum.PlayingShuffle
                        End If
                    Else
                        If ap.RepeatEx.Value = RepeatModeEnum.RepeatOnceOnly Or ap.RepeatEx.Value = RepeatModeEnum.RepeatOn Then
                            playerState = PlayerStateEnum.PlayingAll
                        End If
                    End If
                    ap = Nothing
                End If
                ' Because + binds tighter than &, source + 1 is computed before concatenation and
                ' the id goes out 1-based. Source 0 with duration 240 and progress 30 produces
                ' *S1DISPINFO240,30, then the state's numeric value and a carriage return.
                QueueNuvoCommand("*S" & source + 1 & "DISPINFO" & Duration & "," & Progress & "," & CType(playerState, Int32) & vbCr)
            End If
        End Sub

        ''' <summary>
        ''' Returns True when no zone from 0 to NumberOfZones - 1 has Power set, including when
        ''' there are no zones; it stops at the first powered zone.
        ''' </summary>
        Public Function AreAllZonesOff() As Boolean
            Dim i As Integer
            For i = 0 To NumberOfZones.Value - 1
                If Zones(i).Power.Value Then
                    Return False
                End If
            Next
            Return True
        End Function

#End Region

#Region "Command Queue"

        ''' <summary>
        ''' Pairs a list of command strings with a delay meant to follow them. The string
        ''' constructor wraps a single command in a new one-item list.
        ''' </summary>
        Public Class nvCommandQueueElem

            ''' <summary>
            ''' The caller's list is stored as the same object, so later changes to it show through
            ''' CommandList.
            ''' </summary>
            Sub New(ByVal Commands As ArrayList, ByVal CommandDelay As Integer)
                _CommandList = Commands
                _PostCommandDelay = CommandDelay
            End Sub

            Sub New(ByVal Command As String, ByVal CommandDelay As Integer)
                _CommandList = New ArrayList
                _CommandList.Add(Command)
                _PostCommandDelay = CommandDelay
            End Sub

            Private _CommandList As New ArrayList
            Property CommandList() As ArrayList
                Get
                    Return _CommandList
                End Get
                Set(ByVal value As ArrayList)
                    _CommandList = value
                End Set
            End Property

            Private _PostCommandDelay As Integer
            Property PostCommandDelay() As Integer
                Get
                    Return _PostCommandDelay
                End Get
                Set(ByVal value As Integer)
                    _PostCommandDelay = value
                End Set
            End Property
        End Class

        '' handle NuVo Command Timeouts

        Public Event CommandTimeout()

        ''' <summary>
        ''' Stops the timer first, then empties nvCommandQueue under its SyncRoot. The timeout
        ''' handler calls it, and other callers can use it to drop pending entries.
        ''' </summary>
        Public Sub ResetCommandQueue()
            CommandTimeoutTimer.Stop()
            SyncLock nvCommandQueue.SyncRoot
                nvCommandQueue.Clear()
            End SyncLock
        End Sub

        ''' <summary>
        ''' A timeout is reported only when entries are still waiting, so an elapse on an empty
        ''' queue passes without effect. Otherwise the queue is cleared before CommandTimeout is
        ''' raised, so handlers see it empty.
        ''' </summary>
        Private Sub CommandTimeoutTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles CommandTimeoutTimer.Elapsed
            CommandTimeoutTimer.Stop()
            ' check to see if the timer elapsed before any messages were put in the queue
            If nvCommandQueue.Count > 0 Then
                ResetCommandQueue()
                RaiseEvent CommandTimeout()
            End If
        End Sub

#Region "Command Send"

        ''' <summary>
        ''' Converts one command to bytes and queues it. On this model, while InStandbyMode is set,
        ''' a single carriage-return byte is queued first with a post-command delay of
        ''' EndOfMessageLF (10), and the flag is then cleared, so only the first command after
        ''' standby gets a wakeup. The byte count comes from the encoded array rather than the
        ''' string length, because a multi-byte code page can make them differ.
        ''' </summary>
        Public Sub QueueNuvoCommand(ByVal command As String, Optional ByVal PostCommandDelay As Integer = 0)
            ' check to see if are in the Standby Mode
            ' if so, send a wakeup command to start things up
            If MyBase.ManufacturerModel.Value = MatrixTypes.NUVO_Grand_Concerto Then
                If InStandbyMode = True Then
                    Dim wakeupCommand() As Byte = {EndOfMessageCR}

                    EnqueueMessage(New QueueElement(wakeupCommand, 1, True, EndOfMessageLF))
                    InStandbyMode = False
                End If
            End If

            ' Enqueue and send the command
            Dim bytCommand As Byte() = TextEncoder.GetBytes(command)

            EnqueueMessage(New QueueElement(bytCommand, bytCommand.Length, True, PostCommandDelay))
        End Sub

        ''' <summary>
        ''' Queues a list of commands as consecutive elements after the same standby wakeup check as
        ''' QueueNuvoCommand. Each string is encoded separately so that each element's size is its
        ''' real byte count. An empty list queues nothing apart from a possible wakeup.
        ''' </summary>
        Public Sub QueueNuvoCommands(ByVal cmdList As ArrayList, Optional ByVal PostCommandDelay As Integer = 0)
            Dim bytCommand As Byte()
            Dim ar As New ArrayList

            ' check to see if we are in the Standy Mode
            ' if so, send a wakeup command to start things up
            If MyBase.ManufacturerModel.Value = MatrixTypes.NUVO_Grand_Concerto Then
                If InStandbyMode = True Then
                    Dim wakeupCommand() As Byte = {EndOfMessageCR}

                    EnqueueMessage(New QueueElement(wakeupCommand, 1, True, EndOfMessageLF))
                    InStandbyMode = False
                End If
            End If

            ' turn commands into a series of queue elements on an arraylist
            ' and then enqueue them

            ' Loop thru the list of commands and add them to the arraylist
            For i As Integer = 0 To cmdList.Count - 1

                ' Change to bytes so we get the correct byte count
                bytCommand = TextEncoder.GetBytes(cmdList(i))

                ' Only the last element carries PostCommandDelay. AndAlso treats the Integer delay
                ' as a Boolean, so any nonzero delay counts, and with the default 0 every element
                ' gets 0.
                If i = (cmdList.Count - 1) AndAlso PostCommandDelay Then
                    ' this is the last message - add the delay
                    ar.Add(New QueueElement(bytCommand, bytCommand.Length, True, PostCommandDelay))
                Else
                    ' Not the last message
                    ar.Add(New QueueElement(bytCommand, bytCommand.Length, True, 0))
                End If
            Next

            ' All elements are built first and then enqueued while holding a lock on Me, so two
            ' calls to this method can't interleave their lists; single commands from
            ' QueueNuvoCommand don't take this lock.
            SyncLock Me
                ' Loop thru the array and enqueue the messages
                For Each mem As QueueElement In ar
                    EnqueueMessage(mem)
                Next mem
            End SyncLock

        End Sub

#End Region

#End Region

#Region "System Commands"

        Public Sub SysGetVersion()
            QueueNuvoCommand("*VER" & vbCr)
        End Sub

        ''' <summary>
        ''' Only a 4-character code is sent, wrapped in double quotes; Nothing or any other length
        ''' is dropped without an error.
        ''' </summary>
        Public Sub SysSetSecurityCode(ByVal code As String)
            If code IsNot Nothing AndAlso code.Length = 4 Then
                QueueNuvoCommand("*CFGSCODE" & """" & code & """" & vbCr)
            End If
        End Sub

        ''' <summary>
        ''' Each field is written as a plain number with no zero padding, so 9:05 on the 3rd of a
        ''' month ends in ,3,9,5.
        ''' </summary>
        Public Sub SysSetTime()
            QueueNuvoCommand("*CFGTIME" & DateAndTime.Now.Year & "," & DateAndTime.Now.Month & "," & DateAndTime.Now.Day & "," & DateAndTime.Now.Hour & "," & DateAndTime.Now.Minute & vbCr)
        End Sub

#End Region

#Region "Zone Functionality"

#Region "Global Zone Functionality"

        ''' <summary>
        ''' A single global command covers all zones. Each zone's Mute property changes only when a
        ''' #MUTE message is received.
        ''' </summary>
        Public Sub ZonesAllMute(ByVal muteOn As Boolean)
            If muteOn Then
                QueueNuvoCommand("*MUTE1" & vbCr)
            Else
                QueueNuvoCommand("*MUTE0" & vbCr)
            End If
        End Sub

        ''' <summary>
        ''' No local state changes here. A received #ALLOFF message is what marks every zone off and
        ''' sets InStandbyMode.
        ''' </summary>
        Public Sub ZonesAllOff()
            QueueNuvoCommand("*ALLOFF" & vbCr)
        End Sub

#End Region

#Region "Source Specific Zone Functionality"

        ''' <summary>
        ''' Sends one keypad display line for a source, unless a PreProcessSendKeypadMessage handler
        ''' sets bHandled. line is 1-based and must be 1 to 4 because it indexes MaxCharsPerLine. A
        ''' Nothing message sends nothing and an empty one is sent as a single space. Text is
        ''' clipped first and escaped afterwards, so the quoted text can exceed the limit by the
        ''' added backslashes. Each command carries a post-command delay of 20.
        ''' </summary>
        Public Sub SourceSendMessageToKeypad(ByVal sourceID As Integer, ByVal message As String, ByVal line As Integer)
            Dim bHandled As Boolean = False

            ' check to see if anyone is attached to this event before sending message
            RaiseEvent PreProcessSendKeypadMessage(sourceID, message, line, bHandled)

            ' send the message on to the Nuvo if someone has not overriden the behavior
            If Not bHandled Then
                If message IsNot Nothing Then
                    If message.Length = 0 Then message = " "
                    message = EncodeNuvoText(message, MaxCharsPerLine(line - 1))
                    QueueNuvoCommand("*S" & sourceID + 1 & "DISPLINE" & line & ",""" & message & """" & vbCr, 20)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Blanks all four display lines by sending a single space to each, with the same delay of
        ''' 20 as a normal line.
        ''' </summary>
        Public Sub SourceClearKeypadMessage(ByVal sourceID As Integer)
            For i As Integer = 1 To 4
                QueueNuvoCommand("*S" & sourceID + 1 & "DISPLINE" & i & ",""" & " " & """" & vbCr, 20)
            Next
        End Sub

        ''' <summary>
        ''' This overload sends one MSG command with the text clipped to 20 characters and a fixed
        ''' ,0,2 suffix; it raises no handler event and takes no line number.
        ''' </summary>
        Public Sub SourceSendMessageToKeypad(ByVal sourceID As Integer, ByVal message As String)

            If message IsNot Nothing Then
                If message.Length = 0 Then message = " "
                message = EncodeNuvoText(message, 20)
                QueueNuvoCommand("*S" & sourceID + 1 & "MSG" & """" & message & """" & ",0,2" & vbCr)
            End If
        End Sub

        Public Sub SourceGetName(ByVal sourceID As Integer)
            ' source name is spread over three different commands on the Grand Concerto
            ' *S#NAME? returns the display name when used as a volume controller for FF Volume
            ' *S#PLISTNAME? returns the playlist name
            ' *S#DISP# used to return the left aligned source name in IR aware devices on left of the display
            ' The command going forward should be *S#MSG"message", #position, #display line
            QueueNuvoCommand("*S" & sourceID + 1 & "NAME?" & vbCr)
        End Sub

        ' Encode the text for Send
        Private Function EncodeNuvoText(ByVal Text As String, ByVal MaxLength As Integer) As String
            ' Nothing in gives Nothing out, and MaxLength -1 means no clipping. Clipping counts
            ' characters before escaping, and each double quote and asterisk is then prefixed with
            ' a backslash, so with MaxLength 3 the text ab"cd is cut to ab" and sent as ab\".
            If Text IsNot Nothing Then
                ' first clip the text to the correct length
                If MaxLength <> -1 Then
                    If Text.Length > MaxLength Then
                        Text = Text.Substring(0, MaxLength)
                    End If
                End If
                ' then escape all the special characters
                Text = Text.Replace("""", "\""")
                Text = Text.Replace("*", "\*")
            End If
            Return Text
        End Function

        ''' <summary>
        ''' A Nothing or empty name is skipped; otherwise the name is clipped to 20 characters and
        ''' escaped.
        ''' </summary>
        Public Sub SourceSetName(ByVal sourceID As Integer, ByVal SourceName As String)
            If SourceName IsNot Nothing Then
                If SourceName.Length > 0 Then
                    SourceName = EncodeNuvoText(SourceName, 20)
                    QueueNuvoCommand("*SCFG" & sourceID + 1 & "NAME""" & SourceName & """" & vbCr)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The same query that DiscoverSourceAndZoneNames sends for each source.
        ''' </summary>
        Public Sub SourceConfigurationStatus(ByVal sourceID As Integer)
            QueueNuvoCommand("*SCFG" & sourceID + 1 & "STATUS?" & vbCr)
        End Sub

        Public Sub SourceEnable(ByVal sourceID As Integer, ByVal EnableSource As Boolean)
            If EnableSource Then
                QueueNuvoCommand("*SCFG" & sourceID + 1 & "ENABLE1" & vbCr)
            Else
                QueueNuvoCommand("*SCFG" & sourceID + 1 & "ENABLE0" & vbCr)
            End If
        End Sub

        ''' <summary>
        ''' Gain goes out as given; the 0 to 14 range set in Init is not applied here.
        ''' </summary>
        Public Overrides Sub SetSourceInputGain(ByVal sourceID As Integer, ByVal Gain As Integer)
            QueueNuvoCommand("*SCFG" & sourceID + 1 & "GAIN" & Gain & vbCr)
        End Sub

        Public Sub SourceSetNuvoNet(ByVal sourceID As Integer, ByVal NuVoNetSource As Boolean)
            If NuVoNetSource Then
                QueueNuvoCommand("*SCFG" & sourceID + 1 & "NUVONET1" & vbCr)
            Else
                QueueNuvoCommand("*SCFG" & sourceID + 1 & "NUVONET0" & vbCr)
            End If
        End Sub

#End Region

#Region "Specific Zone Control"

#Region "Power, Volume, Balance, Bass, Treble, and Group Control"

        ''' <summary>
        ''' State query for one zone; RefreshZoneInformation sends it first.
        ''' </summary>
        Public Sub ZoneStatus(ByVal zoneID As Integer)
            QueueNuvoCommand("*Z" & zoneID + 1 & "STATUS?" & vbCr)
        End Sub

        Public Sub ZonePower(ByVal ZoneID As Integer, ByVal Power As Boolean)
            If Power Then
                QueueNuvoCommand("*Z" & ZoneID + 1 & "ON" & vbCr)
            Else
                QueueNuvoCommand("*Z" & ZoneID + 1 & "OFF" & vbCr)
            End If
        End Sub

        ''' <summary>
        ''' SourceBitMask is sent as a decimal number.
        ''' </summary>
        Public Sub ZoneSources(ByVal zoneID As Integer, ByVal SourceBitMask As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "SOURCES" & SourceBitMask & vbCr)
        End Sub

        ''' <summary>
        ''' Both ids are 0-based here and sent 1-based, so zone 2 with source 0 gives *Z3SRC1.
        ''' MakeConnection routes through this method.
        ''' </summary>
        Public Sub ZoneSource(ByVal zoneID As Integer, ByVal sourceID As Integer)
            QueueNuvoCommand("*Z" & zoneID + 1 & "SRC" & sourceID + 1 & vbCr)
        End Sub

        ''' <summary>
        ''' Volume 0 queues a mute-on command instead, and the method returns before any VOL command
        ''' is queued. Other values are inverted by CalcNuvoVolume, and mute is not switched off
        ''' here for a nonzero volume.
        ''' </summary>
        Public Sub ZoneVolume(ByVal zoneID As Integer, ByVal volume As Integer)
            If volume = 0 Then ' if volume is at minimum, mute is used
                ZoneMute(zoneID, True)
                Return
            End If
            QueueNuvoCommand("*Z" & zoneID + 1 & "VOL" & CalcNuvoVolume(volume) & vbCr)
        End Sub

        ''' <summary>
        ''' Maps a program volume to the device scale by subtracting it from 79 and clamping to
        ''' 0..79: 79 gives 0, 20 gives 59, 100 gives 0 (from -21), and -5 gives 79 (from 84). The
        ''' receiving side reverses this in ProcessZoneSetting.
        ''' </summary>
        Public Function CalcNuvoVolume(ByVal Volume As Integer) As Integer
            Dim nVol As Integer

            nVol = GC_MAX_VOLUME_RANGE - Volume      ' invert the volume into the range used by the NUVO
            If nVol < 0 Then  ' 0 is the minimum
                nVol = 0
            ElseIf nVol > GC_MAX_VOLUME_RANGE Then
                nVol = GC_MAX_VOLUME_RANGE
            End If
            Return nVol
        End Function

        ''' <summary>
        ''' Volume steps are relative; the local Volume value does not change here.
        ''' </summary>
        Public Sub ZoneVolumeIncrement(ByVal zoneID As Integer)
            QueueNuvoCommand("*Z" & zoneID + 1 & "VOL+" & vbCr)
        End Sub

        Public Sub ZoneVolumeDecrement(ByVal zoneID As Integer)
            QueueNuvoCommand("*Z" & zoneID + 1 & "VOL-" & vbCr)
        End Sub

        ''' <summary>
        ''' Sends MUTE with no ON or OFF suffix, unlike ZoneMute; the local Mute value is not
        ''' changed here.
        ''' </summary>
        Public Sub ZoneMuteToggle(ByVal zoneID As Integer)
            QueueNuvoCommand("*Z" & zoneID + 1 & "MUTE" & vbCr)
        End Sub

        Public Sub ZoneMute(ByVal zoneID As Integer, ByVal muteOn As Boolean)
            If muteOn Then
                QueueNuvoCommand("*Z" & zoneID + 1 & "MUTEON" & vbCr)
            Else
                QueueNuvoCommand("*Z" & zoneID + 1 & "MUTEOFF" & vbCr)
            End If
        End Sub

        ''' <summary>
        ''' SendKeypadMessage uses this method and the Prev and Next ones below for Play, Previous
        ''' and Next.
        ''' </summary>
        Public Sub ZoneButtonPressPlayPause(ByVal zoneID As Integer)
            QueueNuvoCommand("*Z" & zoneID + 1 & "PLAYPAUSE" & vbCr)
        End Sub

        Public Sub ZoneButtonPressPrev(ByVal zoneID As Integer)
            QueueNuvoCommand("*Z" & zoneID + 1 & "PREV" & vbCr)
        End Sub

        Public Sub ZoneButtonPressNext(ByVal zoneID As Integer)
            QueueNuvoCommand("*Z" & zoneID + 1 & "NEXT" & vbCr)
        End Sub

        ''' <summary>
        ''' Master on and off go out as PARTY1 and PARTY0; the local Master property is set
        ''' separately by SetupMasterZone.
        ''' </summary>
        Public Sub ZoneMaster(ByVal zoneID As Integer, ByVal Master As Boolean)
            If Master Then
                QueueNuvoCommand("*Z" & zoneID + 1 & "PARTY1" & vbCr)
            Else
                QueueNuvoCommand("*Z" & zoneID + 1 & "PARTY0" & vbCr)
            End If
        End Sub

        Public Sub ZoneDND(ByVal zoneID As Integer, ByVal DND As Boolean)
            If DND Then
                QueueNuvoCommand("*Z" & zoneID + 1 & "DNDON" & vbCr)
            Else
                QueueNuvoCommand("*Z" & zoneID + 1 & "DNDOFF" & vbCr)
            End If
        End Sub

        ''' <summary>
        ''' Locking needs no code, but unlocking sends the current SecurityCode value in quotes
        ''' right after LOCKOFF.
        ''' </summary>
        Public Sub ZoneLock(ByVal zoneID As Integer, ByVal lock As Boolean)
            If lock Then
                QueueNuvoCommand("*Z" & zoneID + 1 & "LOCKON" & vbCr)
            Else
                QueueNuvoCommand("*Z" & zoneID + 1 & "LOCKOFF" & """" & Me.SecurityCode.Value & """" & vbCr)
            End If
        End Sub

        Public Sub ZoneFavorite(ByVal zoneID As Integer, ByVal favorite As Integer)
            QueueNuvoCommand("*Z" & zoneID + 1 & "FAV" & favorite & vbCr)
        End Sub

#End Region

#Region "Configuration Commands"

        ''' <summary>
        ''' ZoneGetName and RefreshZoneInformation also use this query; its reply is routed through
        ''' the Z branch of ProcessRxMessage to ProcessZoneSetting.
        ''' </summary>
        Public Sub ZoneConfigurationStatus(ByVal zoneID As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "STATUS?" & vbCr)
        End Sub

        Public Sub ZoneEnable(ByVal zoneID As Integer, ByVal enable As Boolean)
            If enable Then
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "ENABLE1" & vbCr)
            Else
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "ENABLE0" & vbCr)
            End If
        End Sub

        Public Sub ZoneExclusiveSourceAccess(ByVal zoneID As Integer, ByVal ExclusiveSourceID As Integer)
            ' The setting is on/off: any nonzero value goes out as 1, zero as 0.
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "XSRC" & If(ExclusiveSourceID <> 0, "1", "0") & vbCr)
        End Sub

        ''' <summary>
        ''' There is no separate name query, so the configuration status query is sent instead.
        ''' </summary>
        Public Sub ZoneGetName(ByVal zoneID As Integer)
            Me.ZoneConfigurationStatus(zoneID)
        End Sub

        ''' <summary>
        ''' There is no Nothing check here. EncodeNuvoText passes Nothing through, and concatenation
        ''' treats it as empty, which gives NAME with an empty pair of quotes. Names are clipped to
        ''' 20 characters.
        ''' </summary>
        Public Sub ZoneSetName(ByVal zoneID As Integer, ByVal name As String)
            name = EncodeNuvoText(name, 20)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "NAME""" & name & """" & vbCr)
        End Sub

        ''' <summary>
        ''' SlaveZoneID is sent as given, without the +1 applied to zoneID.
        ''' </summary>
        Public Sub ZoneSlaveTo(ByVal zoneID As Integer, ByVal SlaveZoneID As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "SLAVETO" & SlaveZoneID & vbCr)
        End Sub

        ''' <summary>
        ''' groupID is sent as given; ProcessGroupOff only handles groups 1 to 4 when one goes off.
        ''' </summary>
        Public Sub ZoneAddToGroup(ByVal zoneID As Integer, ByVal groupID As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "GROUP" & groupID & vbCr)
        End Sub

        Public Sub ZoneEQStatus(ByVal zoneID As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "EQ?" & vbCr)
        End Sub

        ''' <summary>
        ''' Values outside -18..18 are clamped, so 25 becomes 18; odd values within range are not
        ''' rounded to the EQ step of 2.
        ''' </summary>
        Public Sub ZoneBass(ByVal zoneID As Integer, ByVal bass As Integer)
            If bass < -18 Then
                bass = -18
            ElseIf bass > 18 Then
                bass = 18
            End If

            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "BASS" & bass & vbCr)
        End Sub

        ''' <summary>
        ''' Clamped the same way as ZoneBass.
        ''' </summary>
        Public Sub ZoneTreble(ByVal zoneID As Integer, ByVal treble As Integer)
            If treble < -18 Then
                treble = -18
            ElseIf treble > 18 Then
                treble = 18
            End If

            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "TREB" & treble & vbCr)
        End Sub

        ''' <summary>
        ''' The sign picks the command: a positive value sends BALR, a negative one sends BALL with
        ''' the magnitude, and zero sends BALC. Each side is clamped to 18, so -25 becomes BALL18.
        ''' ProcessZoneSetting reads these back into the same signed value.
        ''' </summary>
        Public Sub ZoneBalance(ByVal zoneID As Integer, ByVal balance As Integer)
            If balance > 0 Then
                If balance > 18 Then
                    balance = 18
                End If
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "BALR" & balance & vbCr)
            ElseIf balance < 0 Then
                If balance < -18 Then
                    balance = -18
                End If
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "BALL" & -balance & vbCr)
            Else
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "BALC" & vbCr)
            End If
        End Sub

        Public Sub ZoneLoudness(ByVal zoneID As Integer, ByVal loudness As Boolean)
            If loudness Then
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "LOUDCMP1" & vbCr)
            Else
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "LOUDCMP0" & vbCr)
            End If
        End Sub

        Public Sub ZoneVolumeStatus(ByVal zoneID As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "VOL?" & vbCr)
        End Sub

        ''' <summary>
        ''' Max, turn-on, page and party volumes all go through CalcNuvoVolume without the mute rule
        ''' of ZoneVolume, so 0 is sent as 79.
        ''' </summary>
        Public Sub ZoneMaxVolume(ByVal zoneID As Integer, ByVal maxVol As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "MAXVOL" & CalcNuvoVolume(maxVol) & vbCr)
        End Sub

        Public Sub ZoneIRMode(ByVal zoneID As Integer, ByVal IrMode As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "IR" & IrMode & vbCr)
        End Sub

        Public Sub ZoneInitVolume(ByVal zoneID As Integer, ByVal initVol As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "INIVOL" & CalcNuvoVolume(initVol) & vbCr)
        End Sub

        Public Sub ZonePageVolume(ByVal zoneID As Integer, ByVal pageVol As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "PAGEVOL" & CalcNuvoVolume(pageVol) & vbCr)
        End Sub

        Public Sub ZonePartyVolume(ByVal zoneID As Integer, ByVal partyVol As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "PARTYVOL" & CalcNuvoVolume(partyVol) & vbCr)
        End Sub

        Public Sub ZoneResetVolume(ByVal zoneID As Integer, ByVal resetVol As Boolean)
            If resetVol Then
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "VOLRST1" & vbCr)
            Else
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "VOLRST0" & vbCr)
            End If
        End Sub

        Public Sub ZoneDisplayStatus(ByVal zoneID As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "DISP?" & vbCr)
        End Sub

        Public Sub ZoneDisplayBrightness(ByVal zoneID As Integer, ByVal brightness As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "BRIGHT" & brightness & vbCr)
        End Sub

        Public Sub ZoneDisplayAutoDim(ByVal zoneID As Integer, ByVal autoDim As Integer)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "AUTODIM" & autoDim & vbCr)
        End Sub

        ''' <summary>
        ''' The enum's numeric value is sent.
        ''' </summary>
        Public Sub ZoneDisplayDimMode(ByVal zoneID As Integer, ByVal dimMode As NuvoGrandDimModeEnum)
            QueueNuvoCommand("*ZCFG" & zoneID + 1 & "DIM" & CType(dimMode, Integer) & vbCr)
        End Sub

        Public Sub ZoneDisplayTime(ByVal zoneID As Integer, ByVal displayTime As Boolean)
            If displayTime Then
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "TIME1" & vbCr)
            Else
                QueueNuvoCommand("*ZCFG" & zoneID + 1 & "TIME0" & vbCr)
            End If
        End Sub

        ''' <summary>
        ''' The group id is sent as given; a received #G…OFF message is handled by ProcessGroupOff.
        ''' </summary>
        Public Sub GroupOff(ByVal groupID As Integer)
            QueueNuvoCommand("*G" & groupID & "OFF" & vbCr)
        End Sub

#End Region

        ''' <summary>
        ''' Queues five queries in a fixed order: status, volume, display, EQ, then configuration.
        ''' ProcessGroupOff calls this for each zone in the group that went off.
        ''' </summary>
        Public Overrides Sub RefreshZoneInformation(ByVal zoneID As Integer)
            Me.ZoneStatus(zoneID)
            ' update volume
            Me.ZoneVolumeStatus(zoneID)
            ' update display hw info
            Me.ZoneDisplayStatus(zoneID)
            ' update eq info
            Me.ZoneEQStatus(zoneID)
            ' update config info
            Me.ZoneConfigurationStatus(zoneID)
        End Sub

#End Region

        ''' <summary>
        ''' Marks zoneID as master and pushes its current source and volume to the other zones
        ''' through the two Update methods. Only local zone properties are set; no device command is
        ''' queued in this method.
        ''' </summary>
        Public Sub SetupMasterZone(ByVal zoneID As Integer)

            Dim master As NUVOZone = Me.Zones(zoneID)
            Dim source As Integer = master.Source.Value
            Dim volume As Integer = master.Volume.Value

            master.Master.Value = True
            UpdatePartyModeSources(zoneID, source)
            UpdatePartyModeVolume(zoneID, volume)
        End Sub

        ''' <summary>
        ''' Every other zone loses Master, but only zones that are powered and not in DND take the
        ''' source, and the zone passed in is skipped. With zone 0 as master, zone 1 powered and
        ''' zone 2 in DND, only zone 1 gets sourceID.
        ''' </summary>
        Public Sub UpdatePartyModeSources(ByVal zoneID As Integer, ByVal sourceID As Integer)
            Dim nvZ As NUVOZone
            Dim i As Integer

            For i = 0 To Me.NumberOfZones.Value - 1
                If i <> zoneID Then
                    nvZ = Me.Zones(i)
                    nvZ.Master.Value = False
                    If nvZ.Power.Value And Not nvZ.DND.Value Then nvZ.Source.Value = sourceID
                    nvZ = Nothing
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Uses the same filter as UpdatePartyModeSources but leaves Master alone.
        ''' </summary>
        Public Sub UpdatePartyModeVolume(ByVal zoneID As Integer, ByVal volume As Integer)
            Dim nvZ As NUVOZone
            Dim i As Integer

            For i = 0 To Me.NumberOfZones.Value - 1
                If i <> zoneID Then
                    nvZ = Me.Zones(i)
                    If nvZ.Power.Value And Not nvZ.DND.Value Then nvZ.Volume.Value = volume
                    nvZ = Nothing
                End If
            Next i
        End Sub
#End Region

#Region "Message Queue management"

        ''' <summary>
        ''' Every outgoing command in this class passes through here, the wakeup included. The bytes
        ''' are logged as ASCII regardless of TextEncoder, so non-ASCII characters appear as ? in
        ''' the log. The element is then added to SendMessageQueue under its SyncRoot.
        ''' </summary>
        Public Sub EnqueueMessage(ByVal elem As QueueElement)
            ApplicationGlobals.Globals.Log(System.Text.Encoding.ASCII.GetString(elem.Message, 0, elem.Size))

            SyncLock SendMessageQueue.SyncRoot
                SendMessageQueue.Enqueue(elem)
            End SyncLock

        End Sub

#End Region

#Region "Create Source and Zone methods"

        Public Overrides Function CreateSource(ByVal Parent As BaseObjects.BaseDevice) As AVSource
            Return New AVSource(Parent)
        End Function

        ''' <summary>
        ''' Zones are created with this class's own zone type, which the casts in ProcessZoneSetting
        ''' and ProcessGroupOff depend on for Group, DimMode and the other zone settings.
        ''' </summary>
        Public Overrides Function CreateZone(ByVal Parent As BaseObjects.BaseDevice) As AVZone
            Return New NUVO_Grand_Concerto_Zone(Parent)
        End Function

#End Region

#Region "MakeConnection"

        '''<summary>
        ''' Make the desired connection
        '''</summary>
        Public Overrides Sub MakeConnection(ByVal source As Integer, ByVal zone As Integer, ByVal flags As AVFlags)
            ' Only the zone's source is switched; the flags argument doesn't change the command
            ' that is sent.
            ZoneSource(zone, source)
        End Sub

#End Region

#Region "Process Received Messages"

        ''' <summary>
        ''' Shared by all instances. GetEncoding(0) gives the system's default code page, and Init
        ''' can replace it from the CodePage setting. It encodes outgoing commands and decodes
        ''' received frames.
        ''' </summary>
        Private Shared TextEncoder As System.Text.Encoding = System.Text.Encoding.GetEncoding(0)

        '''<summary>
        ''' Processes one byte received from the Switch
        '''</summary>
        '''<param name="RxByte">Byte received</param>
        Public Overrides Sub ProcessRxByte(ByVal RxByte As Byte)
            ' The framing state lives in Static locals, so it persists between calls on this
            ' instance. A '#' restarts the frame at index 0 and stores the '#', a carriage return
            ' queues the bytes gathered so far, and line feeds are dropped. Other bytes are stored
            ' only while a frame is open (Index not 0), so anything before the first '#' is
            ' ignored. The array has upper bound MaxMessageSize and so holds 513 bytes.
            Static SaveBuffer(MaxMessageSize) As Byte
            Static Index As Integer = 0


            Try
                Select Case RxByte
                    Case StartOfMessage ' beginning of message
                        Index = 0
                        SaveBuffer(Index) = RxByte
                        Index += 1

                    Case EndOfMessageLF
                        'nop

                    Case EndOfMessageCR  ' End of Message, process it.
                        ' Index is left unchanged here, so a byte other than '#' after the
                        ' carriage return is appended to the same frame; only a new '#' starts a
                        ' fresh one. SaveBuffer is passed along with the current count.
                        SyncLock ReceiveMessageQueue.SyncRoot
                            ReceiveMessageQueue.Enqueue(New QueueElement(SaveBuffer, Index, False))
                        End SyncLock
                    Case Else
                        If Index <> 0 Then
                            SaveBuffer(Index) = RxByte
                            Index += 1
                            ' When a frame reaches MaxMessageSize bytes without a carriage return,
                            ' Index drops to 0 and the rest is discarded until the next '#',
                            ' because bytes are kept only while Index is nonzero.
                            If Index >= MaxMessageSize Then
                                Index = 0
                            End If
                        End If

                End Select

            Catch ex As System.Exception
                ApplicationGlobals.Globals.Log(ex.Message)

            End Try
        End Sub

        ''' <summary>
        ''' ASCII codes: 35 is '#', 13 is carriage return and 10 is line feed. EndOfMessageLF also
        ''' serves as the post-command delay of the wakeup element.
        ''' </summary>
        Private Const StartOfMessage As Integer = 35
        Private Const EndOfMessageCR As Integer = 13
        Private Const EndOfMessageLF As Integer = 10
        Private Const MaxMessageSize As Integer = 512

        ''' <summary>
        ''' Keypad line width used for clipping when the ScrollKeypadContent setting is False.
        ''' </summary>
        Private Const GRAND_CONCERTO_MAX_WIDTH As Integer = 50

        '''<summary>
        ''' Processes a complete received message
        '''</summary>
        '''<param name="Message"></param>
        Public Overrides Sub ProcessRxMessage(ByVal Message As Byte(), ByVal MessageSize As Integer, ByVal ID As Integer)
            ' Decodes a frame with TextEncoder, logs it and offers it to PreProcessRxMessages
            ' handlers, which can claim it by setting msgHandled. Otherwise exact matches are
            ' checked first, and then the character after '#' selects a parser. Any exception,
            ' including one from a frame too short to have a second character, lands in the final
            ' Catch and is logged with the text.
            Dim msg As String = Nothing
            Dim msgHandled As Boolean = False

            Try
                msg = TextEncoder.GetString(Message, 0, MessageSize)
                ApplicationGlobals.Globals.Log("RxMessage: " + msg)

                RaiseEvent PreProcessRxMessages(msg, msgHandled)

                If Not (msgHandled) Then
                    Select Case msg
                        ' Plain acknowledgements; they cause no state change.
                        Case "#OK", "#TF200,1,1"
                            ' Don't need to do anything with the OK messages
                        Case "#ALLOFF"
                            ' An all-off report powers off every zone locally and puts the class
                            ' back in standby, so the next command is preceded by a wakeup.
                            For i As Integer = 0 To NumberOfZones.Value - 1
                                Zones(i).Power.SetValue(BaseObjects.ChangedByEnum.Device) = False
                            Next
                            InStandbyMode = True

                        Case Else
                            ' Grab the first char which tells you what type of message you received
                            Select Case msg.Chars(1)
                                Case "G"c ' Group Related Commands
                                    ' For a group message such as #G3OFF, the text from index 3
                                    ' must be exactly OFF, and the group number is the byte at
                                    ' index 2 minus 48 (ASCII '0'). Only one digit is read, giving
                                    ' 3 here.
                                    If msg.Substring(3).CompareTo("OFF") = 0 Then
                                        ' Received a message which says the group is off
                                        ProcessGroupOff(Message(2) - 48)
                                    End If
                                Case "M"c
                                    If msg.StartsWith("#MUTE") Then
                                        ' Received a message which says we need to turn the mute on or off
                                        Dim mute_tmp As Boolean = False

                                        ' The byte at index 5 is the character after #MUTE, and 49
                                        ' is '1'. Any other value leaves mute False, and the same
                                        ' value is written to every zone.
                                        If Message(5) = 49 Then      '" * mute = 1, indicated that the mute is on
                                            ' turn mute on
                                            mute_tmp = True
                                        End If
                                        For i As Integer = 0 To NumberOfZones.Value - 1
                                            Zones(i).Mute.SetValue(BaseObjects.ChangedByEnum.Device) = mute_tmp
                                        Next
                                    End If
                                ' P messages are accepted and ignored.
                                Case "P"c
                                Case "S"c ' Source Related Commands
                                    Dim source_id As Integer = 0
                                    Dim sourceStr As String = Nothing

                                    ' The source number is one ASCII digit: index 5 for #SCFG
                                    ' messages, whose setting text starts at index 7, and index 2
                                    ' otherwise, with text starting at index 3. For #S2NAME"CD",
                                    ' source_id is 2 and the text starts at NAME.
                                    If msg.StartsWith("#SCFG") Then
                                        source_id = Message(5) - 48
                                        sourceStr = msg.Substring(7)
                                    Else
                                        source_id = Message(2) - 48
                                        sourceStr = msg.Substring(3)
                                    End If

                                    ' If I was able to extract a source_id from the message then
                                    ' hand it to the source processing routine
                                    If source_id > 0 And source_id <= Me.NumberOfSources.Value Then
                                        ProcessSourceSetting(source_id - 1, sourceStr)
                                    Else
                                        ApplicationGlobals.Globals.Log("Received unhandled message from Grand Concerto: " & msg)
                                    End If
                                Case "V"c ' Request for Version Number
                                    If msg.StartsWith("#VER") Then
                                        ' Keeps the characters from index 5 up to but not
                                        ' including the last one, dropping #VER, the character
                                        ' after it and the final character, so #VER"abc" gives
                                        ' abc.
                                        Me.Version.SetValue(BaseObjects.ChangedByEnum.Device) = msg.Substring(5, msg.Length - 6)
                                    End If

                                Case "Z"c ' Zone Related Commands
                                    Dim source_id As Integer = -1
                                    Dim zone_id As Integer = -1
                                    Dim attributes() As String
                                    ' GetZoneAndParams fills zone_id and source_id by reference,
                                    ' and source_id stays -1 when no S part follows the zone
                                    ' number. With a source part the message is a button press and
                                    ' only the first attribute serves as the button name;
                                    ' otherwise every attribute is a zone setting. Both ids are
                                    ' passed on 0-based.
                                    attributes = GetZoneAndParams(zone_id, source_id, msg)

                                    If zone_id > 0 And zone_id <= Me.NumberOfZones.Value Then
                                        If source_id = -1 Then
                                            ' Zone Info
                                            ProcessZoneSetting(zone_id - 1, attributes)
                                        Else
                                            ' button press
                                            processButtonPress(zone_id - 1, source_id - 1, attributes(0))
                                        End If
                                    Else
                                        ApplicationGlobals.Globals.Log("Received unhandled message from Grand Concerto: " & msg)
                                    End If
                                Case Else
                                    ApplicationGlobals.Globals.Log("Received unhandled message from Grand Concerto: " & msg)
                            End Select
                    End Select
                End If
            Catch
                ApplicationGlobals.Globals.Log("Received unhandled message from Grand Concerto: " & msg)
            End Try


        End Sub

        ''' <summary>
        ''' Skips to the first digit, reads a one- or two-digit zone number, then an optional S
        ''' followed by one source digit, skips a single comma and splits the rest. #Z12S3PLAYPAUSE
        ''' gives zone 12, source 3 and {PLAYPAUSE}; #Z1,ON,SRC2 gives zone 1 with the source
        ''' untouched and {ON, SRC2}; #ZCFG3,VOL40 gives zone 3 and {VOL40}. A message ending right
        ''' after the zone digits makes Chars throw, which ProcessRxMessage's Catch logs.
        ''' </summary>
        Public Function GetZoneAndParams(ByRef zoneID As Integer, ByRef sourceID As Integer, ByVal message As String) As String()
            Dim idx As Integer = 0

            While Not Char.IsDigit(message.Chars(idx))
                idx += 1
            End While

            zoneID = Val(message.Chars(idx))
            If Char.IsDigit(message.Chars(idx + 1)) Then
                idx += 1
                zoneID = zoneID * 10 + Val(message.Chars(idx))
            End If

            idx += 1
            If message.Chars(idx) = "S"c Then
                ' An S that is not followed by a digit leaves idx on the S, so the S becomes part
                ' of the first attribute.
                If Char.IsDigit(message.Chars(idx + 1)) Then
                    sourceID = Val(message.Chars(idx + 1))
                    idx += 2
                End If
            End If

            If message.Chars(idx) = ","c Then
                idx += 1
            End If

            ' Every comma in the remaining text splits it, including commas inside a quoted name.
            Return message.Substring(idx).Split(",")
        End Function

        '''<summary>
        ''' Processes a Source group off command received in a message
        '''</summary>
        '''<param name="groupID"></param>
        Public Sub ProcessGroupOff(ByVal groupID As Integer)
            Dim i As Integer

            ' loop through the zones to see which zone triggered the group off command
            ' this is the easiest way to tell which are off since the Grand Concerto
            ' does not send a message to tell us which devices has changed
            If groupID > 0 And groupID <= 4 Then
                For i = 0 To Me.NumberOfZones.Value - 1
                    If CType(Zones(i), NUVO_Grand_Concerto_Zone).Group.Value = groupID Then
                        RefreshZoneInformation(i)
                    End If
                Next
            End If
        End Sub

        '''<summary>
        ''' Process Source Setting messages
        '''</summary>
        '''<param name="sourceID">0 based source number</param>
        Public Sub ProcessSourceSetting(ByVal sourceID As Integer, ByVal sourceStr As String)
            ' sourceStr is split on commas and each item is matched on its first three characters;
            ' items shorter than that are skipped. Numeric text such as the gain relies on
            ' implicit conversion, and any exception stops the loop and is logged once with the
            ' whole string.
            Try
                Dim allSources() As String = sourceStr.Split(",")
                Dim src As String

                For Each src In allSources
                    If src.Length >= 3 Then
                        Select Case src.Substring(0, 3)
                            Case "ACT"      ' activity state

                            Case "DIS" 'display message
                                ' Return leaves the whole method, so items after a DIS item are
                                ' not processed.
                                Return ' we dont display messages on the keypad menu - ignore this message

                            Case "NAM" 'name
                                ' Substring(4) drops the four-letter NAME tag and Trim removes the
                                ' surrounding quotes, so NAME"CD" gives CD.
                                Me.Sources(sourceID).DisplayName.Value = src.Substring(4).Trim(""""c)

                            Case "DUR"

                            Case "POS"

                            Case "STA"

                            Case "ENA" 'enable
                                ' sources are always enabled

                            Case "GAI" 'gain
                                ' GAIN4 stores 4; the text is converted implicitly to the
                                ' property's type.
                                Me.Sources(sourceID).InputGain.Value = src.Substring(4)

                            Case "NUV"

                            Case "SHO" 'short

                            Case "STR" ' string
                                ' STR+ and STR carry the same kind of text, and the tag length
                                ' decides where it starts. sourceID + 1 is passed because
                                ' ProcessDisplayStringMessage takes a 1-based source.
                                If src.StartsWith("STR+") Then
                                    ProcessDisplayStringMessage(sourceID + 1, src.Substring(4).Trim(""""c))
                                Else
                                    ProcessDisplayStringMessage(sourceID + 1, src.Substring(3).Trim(""""c))
                                End If

                            Case Else
                                ApplicationGlobals.Globals.Log("Unexpected source message received for Grand Concerto: " & sourceStr)
                        End Select
                    End If
                Next
            Catch
                ApplicationGlobals.Globals.Log("Error parsing Source Setting for Grand Concerto: " & sourceStr)
            End Try
        End Sub

        ''' <summary>
        ''' source is 1-based. Only tuner sources keep the text, storing it as StationChannelInfo;
        ''' other sources ignore it.
        ''' </summary>
        Public Sub ProcessDisplayStringMessage(ByVal source As Integer, ByVal message As String)
            If Me.Sources(source - 1).IsTunerDevice Then
                Dim src As AVSource_Tuner = Sources(source - 1)
                src.StationChannelInfo.Value = message
            End If
        End Sub

        ''' <summary>
        ''' Reads fixed positions: one digit at index 2 for the source, two digits at 4 and 5 for
        ''' the zone, and the key name from index 6 on; both ids become 0-based, and messages of 7
        ''' characters or fewer are ignored. The key passed on is the name's position in the table,
        ''' so characters "1", "03" and "PLAY" give source 0, zone 2 and key 11. The loop doesn't
        ''' stop at a match: every entry that prefixes the key text raises its own event.
        ''' </summary>
        Public Sub ParseKeypadPress(ByVal message As String)
            Static nvKeypadCommandStrings() As String = {"SETUP", "FRWD", "FFWD", "PLUS", "MINUS", "SOURCE", "POWER", "STOP", "PAUSE", "FAV1", "FAV2", "PLAY", "VOLUP", "VOLDN", "ZERO", _
                                                         "ONE", "TWO", "THREE", "FOUR", "FIVE", "SIX", "SEVEN", "EIGHT", "NINE", "HZERO", "HONE", "HTWO", "HTHREE", "HFOUR", "HFIVE", "HSIX", "HSEVEN", "HEIGHT", "HNINE", "RWD", _
                                                         "FFWD", "FWD", "+TEN", "ENT", "CONT", "SHUF", "GRP", "DISC", "MENU", "MUTE"}

            Dim cmdText As String
            Dim cmd As Integer
            If message.Length > 7 Then
                cmdText = message.Substring(6, message.Length - 6)
                For cmd = 0 To nvKeypadCommandStrings.Length - 1
                    If cmdText.StartsWith(nvKeypadCommandStrings(cmd)) Then
                        ProcessKeypadEvent(CInt(message.Substring(4, 2)) - 1, CInt(message.Substring(2, 1)) - 1, cmd)
                    End If
                Next
            End If
        End Sub

        '''<summary>
        ''' Process Zone Setting messages
        '''</summary>
        '''<param name="zoneID">0 based zone number</param>
        '''<param name="params"></param>
        Public Sub ProcessZoneSetting(ByVal zoneID As Integer, ByVal params() As String)
            ' Applies each attribute of a zone message to the zone, chosen first by its two
            ' leading letters and then by a fuller prefix. Values follow the tag directly, as in
            ' BASS-6 or GROUP2, and are written as changed by the device, so ChangeProperty does
            ' not send them back. One Try covers the loop, so an item that fails to parse, or is
            ' shorter than two characters, ends processing of the rest of the message.
            Dim zn As NUVO_Grand_Concerto_Zone
            Dim start As String
            Dim value As Integer
            Try
                zn = Zones(zoneID)
                For Each setting As String In params
                    start = setting.Substring(0, 2)
                    Select Case start
                        Case "AC" 'Active
                            If setting.StartsWith("ACTIVE") Then
                                ' ACTIVE and ENABLE both set Enabled; only a 0 right after the tag
                                ' means False.
                                If setting.Chars(6) = "0"c Then
                                    zn.Enabled.SetValue(BaseObjects.ChangedByEnum.Device) = False
                                Else
                                    zn.Enabled.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                End If
                            End If

                        Case "AU" 'AutoDim
                            If setting.StartsWith("AUTODIM") Then
                                zn.AutoDimDelay.SetValue(BaseObjects.ChangedByEnum.Device) = setting.Substring(7)
                            End If

                        Case "BA" 'Bass, Balance
                            Select Case setting.Substring(0, 4)
                                Case "BASS" 'Bass
                                    zn.Bass.SetValue(BaseObjects.ChangedByEnum.Device) = setting.Substring(4)
                                Case "BALL" 'Balance Left
                                    ' BALL holds a left offset stored as a negative value and BALR
                                    ' a right offset stored as positive: BALL6 gives -6, BALR4
                                    ' gives 4 and BALC gives 0.
                                    zn.Balance.SetValue(BaseObjects.ChangedByEnum.Device) = -CInt(setting.Substring(4))
                                Case "BALC" 'Balance Center
                                    zn.Balance.SetValue(BaseObjects.ChangedByEnum.Device) = 0
                                Case "BALR" 'Balance Right
                                    zn.Balance.SetValue(BaseObjects.ChangedByEnum.Device) = CInt(setting.Substring(4))
                            End Select

                        Case "BR" 'Brightness
                            If setting.StartsWith("BRIGHT") Then
                                zn.Brightness.SetValue(BaseObjects.ChangedByEnum.Device) = setting.Substring(6)
                            End If

                        Case "DI" 'Dimming
                            If setting.StartsWith("DIM") Then
                                zn.DimMode.SetValue(BaseObjects.ChangedByEnum.Device) = setting.Substring(3)
                            End If

                        Case "DN" 'DND
                            If setting.StartsWith("DND") Then
                                ' Any nonzero number means DND on.
                                value = setting.Substring(3)
                                If value <> 0 Then
                                    zn.DND.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                Else
                                    zn.DND.SetValue(BaseObjects.ChangedByEnum.Device) = False
                                End If
                            End If

                        Case "EN" 'Enable
                            If setting.StartsWith("ENABLE") Then
                                If setting.Chars(6) = "0"c Then
                                    zn.Enabled.SetValue(BaseObjects.ChangedByEnum.Device) = False
                                    ' A disabled zone is also hidden; enabling it again does not
                                    ' clear Hide.
                                    zn.Hide.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                Else
                                    zn.Enabled.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                End If
                            End If

                        Case "GR" 'Group
                            If setting.StartsWith("GROUP") Then
                                zn.Group.SetValue(BaseObjects.ChangedByEnum.Device) = setting.Substring(5)
                            End If

                        Case "IN" 'Init Volume
                            If setting.StartsWith("INIVOL") Then
                                ' Volume-type values are converted back from the device scale as
                                ' 79 minus the number, floored at 0, so INIVOL59 stores 20 and
                                ' INIVOL79 stores 0.
                                zn.TurnOnVolume.SetValue(BaseObjects.ChangedByEnum.Device) = Math.Max(0, GC_MAX_VOLUME_RANGE - setting.Substring(6))
                            End If

                        Case "IR" 'IR Filter
                            If setting.StartsWith("IR") Then
                                zn.IR.SetValue(BaseObjects.ChangedByEnum.Device) = setting.Substring(2)
                            End If

                        Case "LO" 'Lock
                            ' LOCKED is tested before LOCK because LOCKED1 also starts with LOCK
                            ' and would otherwise have its flag read at index 4, the E. LOUDCMP
                            ' has its own prefix and reads its flag at index 7.
                            If setting.StartsWith("LOCKED") Then
                                If setting.Chars(6) = "0"c Then
                                    zn.Lock.SetValue(BaseObjects.ChangedByEnum.Device) = False
                                Else
                                    zn.Lock.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                End If
                            ElseIf setting.StartsWith("LOUDCMP") Then
                                If setting.Chars(7) = "0"c Then
                                    zn.Loudness.SetValue(BaseObjects.ChangedByEnum.Device) = False
                                Else
                                    zn.Loudness.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                End If
                            ElseIf setting.StartsWith("LOCK") Then
                                If setting.Chars(4) = "0"c Then
                                    zn.Lock.SetValue(BaseObjects.ChangedByEnum.Device) = False
                                Else
                                    zn.Lock.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                End If
                            End If

                        Case "MA" 'Max Volume
                            If setting.StartsWith("MAXVOL") Then
                                zn.MaxVolume.SetValue(BaseObjects.ChangedByEnum.Device) = Math.Max(0, GC_MAX_VOLUME_RANGE - setting.Substring(6))
                            End If

                        Case "MU" 'Mute
                            If setting.StartsWith("MUTE") Then
                                ' Any item starting with MUTE sets Mute to True whatever follows
                                ' it; a later VOL item sets Mute from the volume instead.
                                zn.Mute.SetValue(BaseObjects.ChangedByEnum.Device) = True
                            End If

                        Case "NA" 'Name
                            If setting.StartsWith("NAME") Then
                                zn.DisplayName.SetValue(BaseObjects.ChangedByEnum.Device) = setting.Substring(4).Trim(""""c)
                            End If

                        Case "OF" 'Power Off
                            ' Power items are matched exactly, so OFF or ON with anything appended
                            ' is ignored.
                            If setting.CompareTo("OFF") = 0 Then
                                zn.Power.SetValue(BaseObjects.ChangedByEnum.Device) = False
                            End If

                        Case "ON" 'Power On
                            If setting.CompareTo("ON") = 0 Then
                                zn.Power.SetValue(BaseObjects.ChangedByEnum.Device) = True
                            End If

                        Case "PA" 'Party Volume, Page Volume
                            If setting.StartsWith("PARTYVOL") Then
                                zn.PartyVolume.SetValue(BaseObjects.ChangedByEnum.Device) = Math.Max(0, GC_MAX_VOLUME_RANGE - setting.Substring(8))
                            ElseIf setting.StartsWith("PAGEVOL") Then
                                zn.PageVolume.SetValue(BaseObjects.ChangedByEnum.Device) = Math.Max(0, GC_MAX_VOLUME_RANGE - setting.Substring(7))
                            End If

                        Case "SL" 'Slave To
                            If setting.StartsWith("SLAVETO") Then
                                zn.SlaveTo.SetValue(BaseObjects.ChangedByEnum.Device) = setting.Substring(7)
                            End If

                        Case "SO" 'Sources
                            If setting.StartsWith("SOURCES") Then
                                zn.SourcesAllowed.SetValue(BaseObjects.ChangedByEnum.Device) = setting.Substring(7)
                            End If

                        Case "SR" 'Source
                            If setting.StartsWith("SRC") Then
                                ' The source number is 1-based in the message and stored 0-based.
                                ' Out-of-range values are dropped, so with six sources SRC0 or
                                ' SRC9 changes nothing.
                                value = setting.Substring(3)
                                If value > 0 And value <= Me.NumberOfSources.Value Then
                                    zn.Source.SetValue(BaseObjects.ChangedByEnum.Device) = value - 1
                                End If
                            End If


                        Case "TI" 'Time
                            If setting.StartsWith("TIME") Then
                                If setting.Chars(4) = "0"c Then
                                    zn.DisplayTime.SetValue(BaseObjects.ChangedByEnum.Device) = False
                                Else
                                    zn.DisplayTime.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                End If
                            End If

                        Case "TR" 'Treble
                            If setting.StartsWith("TREB") Then
                                zn.Treble.SetValue(BaseObjects.ChangedByEnum.Device) = setting.Substring(4)
                            End If

                        Case "VO" 'Volume
                            ' VOLRST must be checked before VOL because it also starts with VOL.
                            If setting.StartsWith("VOLRST") Then
                                If setting.Chars(6) = "0"c Then
                                    zn.VolumeReset.SetValue(BaseObjects.ChangedByEnum.Device) = False
                                Else
                                    zn.VolumeReset.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                End If
                            ElseIf setting.StartsWith("VOL") Then
                                ' Volume is inverted like the other volume values and Mute is
                                ' derived from it: VOL79 gives 0 and mutes, while VOL59 gives 20
                                ' and unmutes. This matches ZoneVolume, which sends a mute instead
                                ' of a volume for 0.
                                zn.Volume.SetValue(BaseObjects.ChangedByEnum.Device) = Math.Max(0, GC_MAX_VOLUME_RANGE - setting.Substring(3))
                                If zn.Volume.Value = 0 Then
                                    zn.Mute.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                Else
                                    zn.Mute.SetValue(BaseObjects.ChangedByEnum.Device) = False
                                End If
                            End If
                        Case "XS" 'ExclusiveSource
                            If setting.StartsWith("XSRC") Then
                                If setting.Chars(4) = "0"c Then
                                    zn.ExclusiveSourceAccess.SetValue(BaseObjects.ChangedByEnum.Device) = False
                                Else
                                    zn.ExclusiveSourceAccess.SetValue(BaseObjects.ChangedByEnum.Device) = True
                                End If
                            End If

                        Case Else
                            ApplicationGlobals.Globals.Log("Unexpected zone setting for Grand Concerto: " & setting)
                    End Select

                Next
            Catch
                ApplicationGlobals.Globals.Log("Error processing zone setting for Grand Concerto")
            End Try
        End Sub

#End Region

#Region "Virtual keypad processing"

        ''' <summary>
        ''' Each PreProcess event passes a ByRef flag; a handler that sets it to True stops the
        ''' default handling of that message, line list, keypad line or track progress.
        ''' </summary>
        Public Event PreProcessRxMessages(ByVal msg As String, ByRef msgHandled As Boolean)
        Public Event PreProcessSendKeypadMessage(ByVal sourceID As Integer, ByVal msg As String, ByVal line As Integer, ByRef msgHandled As Boolean)
        Public Event PreProcessSendKeypadMessageList(ByVal sourceID As Integer, ByVal Messages() As String, ByRef msgHandled As Boolean)
        Public Event PreProcessDisplayTrackProgress(ByVal SourceID As Integer, ByVal playerState As PlayerStateEnum, ByVal Duration As Integer, ByVal Progress As Integer, ByRef Handled As Boolean)

        '''<summary>
        ''' Sends the keypad button press on to the switch
        '''</summary>
        Public Overrides Sub SendKeypadMessage(ByVal zone As Integer, ByVal key As Remote.AVKeypadButtons)
            Dim sourceID As Integer
            sourceID = Zones(zone).Source.Value + 1

            ' Only Next, Play and Previous are forwarded; other keys are ignored.
            Select Case key
                Case Remote.AVKeypadButtons.KP_Next
                    ZoneButtonPressNext(zone)
                Case Remote.AVKeypadButtons.KP_Play
                    ZoneButtonPressPlayPause(zone)
                Case Remote.AVKeypadButtons.KP_Previous
                    ZoneButtonPressPrev(zone)
            End Select
        End Sub

        Public Sub DisplayKeypadMessageList(ByVal SourceID As Integer, ByVal Messages() As String)
            Dim i As Integer

            ' check all the strings to see if any are too long
            ' if so clip the strings
            If ConfigurationManager.AppSettings("ScrollKeypadContent") IsNot Nothing Then
                ' CType turns the setting text into a Boolean, accepting True, False or numeric
                ' text; any other text throws.
                If Not CType(ConfigurationManager.AppSettings("ScrollKeypadContent"), Boolean) Then
                    For i = 0 To 3
                        If Messages(i) IsNot Nothing AndAlso Messages(i).Length > GRAND_CONCERTO_MAX_WIDTH Then Messages(i) = Messages(i).Substring(0, GRAND_CONCERTO_MAX_WIDTH)
                    Next
                End If
            End If

            Dim bHandled As Boolean = False

            ' Check to see if anyone has overriden any captions for the current Display Text before sending them to be displayed
            RaiseEvent PreProcessSendKeypadMessageList(SourceID, Messages, bHandled)

            If Not bHandled Then
                For i = 0 To 3
                    If Messages(i) IsNot Nothing Then SourceSendMessageToKeypad(SourceID, Messages(i), i + 1)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Single-line form of the same clipping, with no list event; the line-level event in
        ''' SourceSendMessageToKeypad still runs.
        ''' </summary>
        Public Overrides Sub DisplayKeypadMessage(ByVal source As Integer, ByVal Message As String, ByVal DisplayLineNumber As Integer)
            If ConfigurationManager.AppSettings("ScrollKeypadContent") IsNot Nothing Then
                If Not CType(ConfigurationManager.AppSettings("ScrollKeypadContent"), Boolean) Then
                    If Message.Length > GRAND_CONCERTO_MAX_WIDTH Then Message = Message.Substring(0, GRAND_CONCERTO_MAX_WIDTH)
                End If
            End If
            SourceSendMessageToKeypad(source, Message, DisplayLineNumber)
        End Sub

        '''<summary>
        ''' Process the keypad based on the remote control key pressed
        '''</summary>
        '''<param name="zone">Zone being changed</param>
        Public Overrides Sub ProcessKeypadEvent(ByVal zone As Integer, ByVal source As Integer, ByVal Key As Remote.AVKeypadButtons)
            ' first verify what source is at what keypad.  Make sure the keypad is related to this source.
            ' we cant blindly display half of the info onto the keypad from one source, then switching to another
            ' source without it knowing since the keypad information does not take a source parameter with it

            MyBase.ProcessKeypadEvent(zone, source, Key)
        End Sub

        ' handles button presses that are applicable based on source so keypad mimics source buttons
        Public Sub processButtonPress(ByVal zoneID As Integer, ByVal sourceID As Integer, ByVal buttonName As String)
            ' Maps a button name from a zone message to a keypad key: PREV, NEXT and PLAYPAUSE
            ' give Previous, Next and Play, and their H-prefixed forms give Rewind, FastForward
            ' and Stop. Unknown names keep -1 and raise nothing. zoneID and sourceID arrive
            ' 0-based from ProcessRxMessage.
            Dim nvButtonID As Global.Remote.AVKeypadButtons = -1
            Select Case buttonName
                Case "PREV"
                    nvButtonID = Remote.AVKeypadButtons.KP_Previous
                Case "HPREV"
                    nvButtonID = Remote.AVKeypadButtons.KP_Rewind
                Case "NEXT"
                    nvButtonID = Remote.AVKeypadButtons.KP_Next
                Case "HNEXT"
                    nvButtonID = Remote.AVKeypadButtons.KP_FastForward
                Case "PLAYPAUSE"
                    nvButtonID = Remote.AVKeypadButtons.KP_Play
                Case "HPLAYPAUSE"
                    nvButtonID = Remote.AVKeypadButtons.KP_Stop
            End Select

            If nvButtonID <> -1 Then
                ' Goes through this class's ProcessKeypadEvent, which hands straight on to the
                ' base class.
                ProcessKeypadEvent(zoneID, sourceID, nvButtonID)
            End If

            ' if the current remote automatically displays the right source commands, then maybe
            ' another way to do things would be to send another input event in addition to the button event
            ' with a special source index.  Then the remote handles the switch and puts up the right commands
        End Sub

        Public Overrides Sub SendKeypadDigit(ByVal zone As Integer, ByVal digit As Integer)
            'We do nothing for this matrix
        End Sub

#End Region

    End Class

End Namespace
