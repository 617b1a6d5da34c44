' Bridges a line-based text protocol, carried over a serial or other link, to the zone, source and
' tuner control service. Incoming lines arrive at ReceivedCommandHandler, which splits each into a
' command word and three-letter parameter codes, calls the service for each listed zone, and
' usually echoes the uppercased command back through SendResponse. Zone, zone-group and
' media-player events from the rest of the system are turned into unsolicited status lines through
' the same reply builders. Open must run first, because it stores the device and service the
' handlers use and starts the heartbeat timer, whose "*OK" keepalive is pushed back each time an
' echo reply goes out. Zone and source numbers on the wire are 1-based while the service uses
' 0-based IDs, so parsers subtract one and reply builders add one.
Imports BelnoVio
Imports Devices.MediaPlayer
Imports System.Configuration


Public Class SerialAPI
    ''' <summary>
    ''' Link that raises MessageReceivedEvent for incoming commands and carries every outgoing line;
    ''' it is set only by Open.
    ''' </summary>
    Private SerDevice As CommInterface
    ''' <summary>
    ''' Service that the zone, source, tuner and now-playing reads and writes go through; also set
    ''' in Open.
    ''' </summary>
    Private svc As BelnoVio.SystemSvc
    ''' <summary>
    ''' When False, SendResponse drops the command echoes, but query replies, event-driven status
    ''' lines and heartbeats still go out because they call SendMessage directly.
    ''' </summary>
    Private _EnableResponses As Boolean = True
    ''' <summary>
    ''' Starts True, but no timer exists until Open assigns the property; Close drops the timer
    ''' without clearing this flag.
    ''' </summary>
    Private _EnableHeartBeat As Boolean = True
    Private _EnableMetaData As Boolean = True
    ''' <summary>
    ''' Nothing before Open and whenever heartbeats are off, which is how the setter and Close
    ''' decide whether there is a handler to detach.
    ''' </summary>
    Private HeartBeatTimer As System.Timers.Timer = Nothing
    Private MSMgr As New Remote.MusicServices.MSManager

    Private Const MajorVersion As String = "01"
    Private Const MinorVersion As String = "40"

    ''' <summary>
    ''' Does nothing, not even subscribe, when Device is Nothing. Handlers are added without
    ''' checking for earlier ones, so calling Open twice without Close makes each event reach its
    ''' handler twice and produce duplicate status lines.
    ''' </summary>
    Public Sub Open(ByVal Device As CommInterface, ByVal Service As BelnoVio.SystemSvc)
        If Device IsNot Nothing Then
            Me.SerDevice = Device
            Me.svc = Service
            AddHandler Me.SerDevice.MessageReceivedEvent, AddressOf ReceivedCommandHandler

            AddHandler AVMatrixSwitch.AVZone.NotifyZonePropertyChanged, AddressOf ZonePropertyChangedHandler
            AddHandler AVMatrixSwitch.MultiZoneGroup.NotifyZoneGroupPropertyChanged, AddressOf ZoneGroupPropertyChangedHandler
            AddHandler MediaPlayer.Player.MediaPlayerStatusChange, AddressOf MediaPlayerStatusChangedHandler

            'Enable heartbeat timer for serial devices by default. Is overriden below if cofiguration exists.
            Dim EnableHB As Boolean = True
            ' The setting must parse with CBool, so "True", "False" or a number works; any other
            ' text throws out of Open after the handlers are already attached.
            If ConfigurationManager.AppSettings("CSIEnableHeartBeat") IsNot Nothing Then
                EnableHB = CBool(ConfigurationManager.AppSettings("CSIEnableHeartBeat"))
            End If
            ' Assigned through the property rather than the field so the timer is actually built;
            ' SerDevice must already be stored here because the setter reads its Type.
            Me.EnableHeartBeat = EnableHB
        End If
    End Sub

    ''' <summary>
    ''' Read only by MediaPlayerStatusChangedHandler and set by the METADATA command; explicit
    ''' NPINFO queries answer regardless of it.
    ''' </summary>
    Public Property EnableMetaData() As Boolean
        Get
            Return _EnableMetaData
        End Get
        Set(ByVal value As Boolean)
            _EnableMetaData = value
        End Set
    End Property

    Private Sub MediaPlayerStatusChangedHandler(ByVal sender As AVMatrixSwitch.AVSource, ByVal e As MediaPlayerChangeEventArgs)
        Try
            ' Only a playing-status change is reported, and only while metadata is enabled. Any
            ' failure is swallowed so it does not reach the player that raised the event.
            If Me.EnableMetaData Then
                If e.StatusChanged = MediaPlayerStateChangeEnum.PlayingStatusChange Then
                    ' The reply goes through SendMessage, not SendResponse, so it is sent even
                    ' with echoes disabled and does not restart the heartbeat countdown.
                    Dim nowPlayingItem As NowPlayingMediaItem2 = svc.GetCurrentSongBySource3(sender)
                    Me.SendNowPlayingInfo(sender.SourceID.Value, nowPlayingItem)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Works without a prior Open: with no device nothing is detached, and the timer block is
    ''' skipped when no timer exists. SerDevice and the enable flags keep their values, so a later
    ''' Open re-subscribes and, if heartbeats are enabled, builds a new timer.
    ''' </summary>
    Public Sub Close()
        If Me.SerDevice IsNot Nothing Then
            RemoveHandler Me.SerDevice.MessageReceivedEvent, AddressOf ReceivedCommandHandler
            RemoveHandler AVMatrixSwitch.AVZone.NotifyZonePropertyChanged, AddressOf ZonePropertyChangedHandler
            RemoveHandler AVMatrixSwitch.MultiZoneGroup.NotifyZoneGroupPropertyChanged, AddressOf ZoneGroupPropertyChangedHandler
            RemoveHandler MediaPlayer.Player.MediaPlayerStatusChange, AddressOf MediaPlayerStatusChangedHandler
        End If

        If HeartBeatTimer IsNot Nothing Then
            HeartBeatTimer.Stop()
            RemoveHandler HeartBeatTimer.Elapsed, AddressOf HeartBeatTimerElapsedTimer
            HeartBeatTimer = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Switched by the ECHO command; SendResponse is the only place it is checked.
    ''' </summary>
    Public Property EnableResponses() As Boolean
        Get
            Return _EnableResponses
        End Get
        Set(ByVal value As Boolean)
            _EnableResponses = value
        End Set
    End Property

    Public Property EnableHeartBeat() As Boolean
        Get
            Return _EnableHeartBeat
        End Get
        Set(ByVal value As Boolean)
            ' Enabling keeps an existing timer rather than replacing it, so repeated
            ' HEARTBEAT,HBTON commands do not stack Elapsed handlers.
            If value Then
                If HeartBeatTimer Is Nothing Then
                    ' Interval in milliseconds: 60000, one minute, on a serial link and 1000, one
                    ' second, on any other interface type. This reads SerDevice, so the setter
                    ' throws if Open has not stored a device.
                    If Me.SerDevice.Type = CommInterfaceType.Serial Then
                        HeartBeatTimer = New Timers.Timer(60000)
                    Else
                        HeartBeatTimer = New Timers.Timer(1000)
                    End If

                    ' AutoReset keeps it firing every interval; Elapsed is raised on a thread-pool
                    ' thread, so a keepalive can go out while a command is being handled.
                    HeartBeatTimer.AutoReset = True
                    AddHandler HeartBeatTimer.Elapsed, AddressOf HeartBeatTimerElapsedTimer
                    HeartBeatTimer.Start()
                End If
            Else
                ' Stopping, detaching and dropping the timer means a later enable builds a fresh
                ' one with the interval for the current link type.
                If HeartBeatTimer IsNot Nothing Then
                    HeartBeatTimer.Stop()
                    RemoveHandler HeartBeatTimer.Elapsed, AddressOf HeartBeatTimerElapsedTimer
                    HeartBeatTimer = Nothing
                End If
            End If

            ' Stored last, after the timer is in its new state; the Elapsed handler and
            ' SendResponse read it back.
            _EnableHeartBeat = value
        End Set
    End Property


    ''' <summary>
    ''' Skips changes that came in over the serial port, since the command path already answers
    ''' those with its own echo. For the four listed properties it sends a ZINFO line, where
    ''' GetZoneInfo reports the group by its position among groups rather than by its ID.
    ''' </summary>
    Public Sub ZoneGroupPropertyChangedHandler(ByVal sender As Devices.AVMatrixSwitch.MultiZoneGroup, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
        Dim MyChangeBy As BaseObjects.ChangedByEnum = e.ChangeBy
        ' Lowercasing lets the Select below match property names whatever case the event uses.
        Dim MyPropertyName As String = e.PropertyName.ToLower

        If MyChangeBy = BaseObjects.ChangedByEnum.SerialPort Then
            Exit Sub
        End If

        Select Case MyPropertyName
            Case "power", "toggle mute", "volume", "input source"
                Me.GetZoneInfo(sender.ZoneGroupID.Value)
        End Select
    End Sub

    ''' <summary>
    ''' Same serial-port filter as the group handler. Basic state goes out as ZINFO, the DND,
    ''' master, lock and party flags as ZEXINFO, and a "volumeadjusted" change as a relative VOLCHG
    ''' line using e.NewValue as the step.
    ''' </summary>
    Public Sub ZonePropertyChangedHandler(ByVal sender As Devices.AVMatrixSwitch.AVZone, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
        Dim MyChangeBy As BaseObjects.ChangedByEnum = e.ChangeBy
        Dim MyPropertyName As String = e.PropertyName.ToLower

        If MyChangeBy = BaseObjects.ChangedByEnum.SerialPort Then
            Exit Sub
        End If

        Select Case MyPropertyName
            Case "power", "toggle mute", "volume", "input source"
                Me.GetZoneInfo(sender.ZoneID.Value)
            Case "dnd", "master", "lock", "enable party mode"
                Me.GetExZoneInfo(sender.ZoneID.Value)
            Case "volumeadjusted"
                Me.SendVolumeLevelAdjust(sender.ZoneID.Value, e.NewValue)
        End Select
    End Sub
    ''' <summary>
    ''' Sends "*OK" followed by a carriage return each time the timer fires; while echoes are on,
    ''' SendResponse restarts the timer, so this happens only after a full interval with no echo
    ''' reply.
    ''' </summary>
    Public Sub HeartBeatTimerElapsedTimer(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If (Me.EnableHeartBeat) Then
            If SerDevice IsNot Nothing Then
                SerDevice.SendMessage("*OK" & vbCr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used for command echoes only. With echoes off nothing is sent and the countdown is not
    ''' restarted either, so keepalives keep a steady rhythm.
    ''' </summary>
    Private Sub SendResponse(ByVal message As String)

        If Me.EnableResponses Then
            If Me.EnableHeartBeat Then
                If Me.HeartBeatTimer IsNot Nothing Then
                    ' Reset Heartbeat timer
                    Me.HeartBeatTimer.Enabled = False
                    Me.HeartBeatTimer.Enabled = True
                End If
            End If

            SerDevice.SendMessage(message)
        End If
    End Sub
    ''' <summary>
    ''' Expects one framing character at each end, for example "*POWER,ZON1,ZON2,PWRON" followed by
    ''' a carriage return. The first comma field is the command word; every later field is a
    ''' three-letter code plus value, and all are read before the command runs, so their order does
    ''' not matter and a repeated code keeps its last value, except ZON and ZGP, which accumulate.
    ''' Any exception ends the method silently: zones changed before the failure stay changed and no
    ''' reply is sent.
    ''' </summary>
    Public Sub ReceivedCommandHandler(ByVal command As String)
        Dim Delay As Integer
        Dim ZoneIDs As New List(Of Integer)
        ' -1 for SourceID means no SRC field was given, which the transport and tuner commands
        ' test before widening the zone list; the booleans default to False, so POWER without PWR
        ' turns the zones off.
        Dim SourceID As Integer = -1
        Dim GroupIndex As Integer = -1
        Dim GroupZoneID As Integer = -1
        Dim PowerOn As Boolean = False
        Dim VolumeLevel As Integer = -1
        Dim VolumeAdjust As Integer = 0
        Dim RepeatRoutine As Boolean = False
        Dim SetPartyMode As Boolean = False
        Dim ValueSet As Boolean = False
        Dim PresetName As String = Nothing
        Dim AddAll As Boolean = False
        ' These locals share names with class properties; inside this method the bare names mean
        ' the locals, so the properties are written as Me.EnableHeartBeat and the like.
        Dim EnableHeartBeat As Boolean = False
        Dim EnableEcho As Boolean = False
        Dim EnableMetaData As Boolean = False

        Dim MasterMode As Boolean = False
        Dim KeyPad As Boolean = False
        Dim RelThenTogMute As Boolean = False
        Dim SongName As String = Nothing
        Dim ToggleAll As Boolean = False
        Dim Band As String = Nothing
        Dim Freq As String = Nothing
        Dim SeekUp As Boolean = True
        Dim ScanOn As Boolean = False

        Try
            'Strip Out beginning and ending characters
            Dim FullCommand As String = command.Substring(1, command.Length - 2).ToUpper
            ' A plain comma split, so a comma inside a quoted name breaks it into two fields.
            Dim FullCommandParts() As String = FullCommand.Split(CChar(","))

            'Loop through the parameters
            Dim ParameterIndex As Integer
            ' Starting at 1 skips the command word; with no parameters the loop does not run.
            For ParameterIndex = 1 To FullCommandParts.Length - 1
                ' A field shorter than three characters, including an empty one from ",,", makes
                ' Substring throw and the whole command is dropped.
                Select Case FullCommandParts(ParameterIndex).Substring(0, 3).ToUpper
                    Case "ZON"
                        ' Subtracting 1 from the text converts the digits to a number first:
                        ' "ZON12" queues internal zone 11, and letters in the value throw.
                        ZoneIDs.Add(CInt(FullCommandParts(ParameterIndex).Substring(3) - 1))
                    Case "ZGP"
                        ' "ZGP2" gives index 1, the second zone group in service order; an index
                        ' past the last group returns -1 and nothing is queued.
                        GroupIndex = CInt(FullCommandParts(ParameterIndex).Substring(3) - 1)
                        GroupZoneID = GetGroupZoneIDByIndex(GroupIndex)
                        If GroupZoneID <> -1 Then
                            ' The queued ID is the group's ZoneID plus 1000, so a group whose
                            ' ZoneID is 1000 is queued as 2000.
                            ZoneIDs.Add(GroupZoneID + 1000)
                        End If
                    Case "BND"
                        ' Surrounding double quotes are trimmed, so BND"FM" and BNDFM both give
                        ' "FM".
                        Band = FullCommandParts(ParameterIndex).Substring(3).Trim(CChar(""""))
                    Case "FRQ"
                        Freq = FullCommandParts(ParameterIndex).Substring(3).Trim(CChar(""""))
                    Case "STP", "SEK"
                        ' Anything other than exactly "DN", including an empty value, leaves
                        ' SeekUp True.
                        If FullCommandParts(ParameterIndex).Substring(3) = "DN" Then
                            SeekUp = False
                        End If
                    Case "SCN"
                        ScanOn = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))

                    ' All the ON/OFF fields go through GetBoolean, so only "ON" yields True and
                    ' any other text, such as "OFF" or "1", yields False.
                    Case "ECO"
                        EnableEcho = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))
                    Case "HBT"
                        EnableHeartBeat = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))
                    Case "MDT"
                        EnableMetaData = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))
                    Case "ALL"
                        PowerOn = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))
                    Case "PWR"
                        ValueSet = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))
                    Case "DEL"
                        ' Passed straight to SetAllZonesPower, and 0 when the field is absent.
                        Delay = CInt(FullCommandParts(ParameterIndex).Substring(3))

                    Case "SRC"
                        ' "SRC3" becomes internal source 2.
                        SourceID = CInt(FullCommandParts(ParameterIndex).Substring(3) - 1)

                    Case "VOL"
                        ' Used as given, without the 1-based shift that zone and source numbers
                        ' get.
                        VolumeLevel = CInt(FullCommandParts(ParameterIndex).Substring(3))
                    Case "VO+"
                        ' "VO+5" gives +5; for "VO-5" the text is negated before conversion,
                        ' giving -5.
                        VolumeAdjust = CInt(FullCommandParts(ParameterIndex).Substring(3))
                    Case "VO-"
                        VolumeAdjust = CInt(-FullCommandParts(ParameterIndex).Substring(3))

                    Case "NAM"
                        PresetName = FullCommandParts(ParameterIndex).Substring(3).Trim(CChar(""""))
                    Case "MUT"
                        RelThenTogMute = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))
                    Case "DND"
                        RepeatRoutine = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))

                    Case "PTY"
                        SetPartyMode = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))
                    Case "MST"
                        MasterMode = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))
                    Case "LCK"
                        KeyPad = GetBoolean(FullCommandParts(ParameterIndex).Substring(3))
                    Case "TOG"
                        ' TOG takes no value; its presence makes each per-zone command flip the
                        ' zone's current state instead of using its ON/OFF field.
                        ToggleAll = True

                    Case "PLY"
                        ' Skips "PLY" and the opening quote and drops the last character, so
                        ' PLY"ABC" gives ABC.
                        SongName = FullCommandParts(ParameterIndex).Substring(4, FullCommandParts(ParameterIndex).Length - 5)
                    Case "ADD"
                        ' Like TOG, a flag with no value; PLAYMUSIC passes it through CInt, where
                        ' True becomes -1 in VB.
                        AddAll = True
                End Select
            Next

            ' Dispatch on the command word; an unrecognised word matches no case and gets no
            ' reply.
            Select Case FullCommandParts(0)
                Case "ALLZONES"
                    svc.SetAllZonesPower(PowerOn, Delay)
                    SendResponse("*" & FullCommand & vbCr)
                Case "POWER"
                    ' Toggling reads each zone's state from the service just before writing it, so
                    ' zones listed together that start in opposite states end in opposite states.
                    For Each i As Integer In ZoneIDs
                        If ToggleAll Then
                            svc.SetZonePower(i, Not svc.GetZoneInfo(i).Power)
                        Else
                            svc.SetZonePower(i, ValueSet)
                        End If
                    Next
                    SendResponse("*" & FullCommand & vbCr)
                Case "HEARTBEAT"
                    ' Applied before the echo, so HEARTBEAT,HBTOFF is still echoed when echoes are
                    ' on but restarts no timer, since none is left.
                    Me.EnableHeartBeat = EnableHeartBeat
                    SendResponse("*" & FullCommand & vbCr)
                Case "ECHO"
                    ' Applied before the echo: ECHO,ECOOFF gets no reply and ECHO,ECOON gets one.
                    Me.EnableResponses = EnableEcho
                    SendResponse("*" & FullCommand & vbCr)
                Case "SRCCHG"
                    For Each i As Integer In ZoneIDs
                        svc.SetZoneSource(i, SourceID)
                    Next
                    SendResponse("*" & FullCommand & vbCr)
                Case "VOLUME"
                    For Each i As Integer In ZoneIDs
                        svc.SetZoneVolume(i, VolumeLevel)
                    Next
                    SendResponse("*" & FullCommand & vbCr)
                Case "VOLCHG"
                    For Each i As Integer In ZoneIDs
                        svc.AdjustZoneVolume(i, VolumeAdjust)
                    Next
                    SendResponse("*" & FullCommand & vbCr)
                Case "MUTE"
                    For Each i As Integer In ZoneIDs
                        If ToggleAll Then
                            svc.SetZoneMute(i, Not svc.GetZoneInfo(i).Mute)
                        Else
                            svc.SetZoneMute(i, RelThenTogMute)
                        End If
                    Next
                    SendResponse("*" & FullCommand & vbCr)
                Case "DND"
                    For Each i As Integer In ZoneIDs
                        If ToggleAll Then
                            svc.SetZoneDND(i, Not svc.GetZoneInfo(i).DND)
                        Else
                            svc.SetZoneDND(i, RepeatRoutine)
                        End If
                    Next
                    SendResponse("*" & FullCommand & vbCr)
                Case "PARTY"
                    For Each i As Integer In ZoneIDs
                        If ToggleAll Then
                            svc.SetZonePartyMode(i, Not svc.GetZoneInfo(i).PartyMode)
                        Else
                            svc.SetZonePartyMode(i, SetPartyMode)
                        End If
                    Next
                    SendResponse("*" & FullCommand & vbCr)
                Case "METADATA"
                    Me.EnableMetaData = EnableMetaData
                    SendResponse("*" & FullCommand & vbCr)
                Case "MASTER"
                    For Each i As Integer In ZoneIDs
                        If ToggleAll Then
                            svc.SetZoneMasterMode(i, Not svc.GetZoneInfo(i).MasterMode)
                        Else
                            svc.SetZoneMasterMode(i, MasterMode)
                        End If
                    Next
                    SendResponse("*" & FullCommand & vbCr)
                Case "LOCK"
                    For Each i As Integer In ZoneIDs
                        If ToggleAll Then
                            svc.SetZoneKeypadLock(i, Not svc.GetZoneInfo(i).KeypadLock)
                        Else
                            svc.SetZoneKeypadLock(i, KeyPad)
                        End If
                    Next
                    SendResponse("*" & FullCommand & vbCr)
                Case "SYSINFO"
                    ' The query commands from here through VERSION answer with their own lines
                    ' through SendMessage and never echo, so they reply even with echoes off.
                    Me.GetSystemInfo()
                Case "ZINFO"
                    ' Each queued zone gets its own ZINFO line; a group queued through ZGP goes
                    ' through the group-position branch of GetZoneInfo.
                    For Each i As Integer In ZoneIDs
                        GetZoneInfo(i)
                    Next
                Case "ZEXINFO"
                    For Each i As Integer In ZoneIDs
                        GetExZoneInfo(i)
                    Next
                Case "ZNAME"
                    For Each i As Integer In ZoneIDs
                        Me.GetZoneName(i)
                    Next
                Case "SNAME"
                    Me.GetSourceName(SourceID)
                Case "VERSION"
                    SerDevice.SendMessage("*VERSION,MAJ01,MIN40,NAM""LanraLor Serial Interface""" & vbCr)
                Case "PLAYMUSIC"
                    Dim media As MediaItem2
                    ' Names are compared ignoring case, which matters because PresetName arrived
                    ' uppercased. For each matching playlist entry only the first queued zone is
                    ' started, since Exit For leaves the zone loop at once; with no ZON nothing
                    ' plays, yet the echo still goes out.
                    Dim Playlist As MediaItem2 = svc.GetLanraLorPlaylistCollection()
                    If Playlist.MediaItems IsNot Nothing Then
                        For Each media In Playlist.MediaItems
                            If String.Compare(media.Name, PresetName, True) = 0 Then
                                For Each i As Integer In ZoneIDs
                                    svc.PlayMediaCollectionOrItem2(i, media.ID, Nothing, CInt(AddAll))
                                    Exit For
                                Next
                            End If
                        Next
                    End If
                    SendResponse("*" & FullCommand & vbCr)
                Case "SRCPLAY"

                    ' With SRC given, every plain zone currently on that source is appended after
                    ' any ZON zones, without duplicates.
                    If SourceID <> -1 Then
                        Me.AddZonesForSources(ZoneIDs, SourceID)
                    End If
                    For Each i As Integer In ZoneIDs
                        ' Play, stop and next-track act on every zone in the list, whereas pause
                        ' and previous-track below act on the first entry only.
                        svc.PlaySong(i)
                    Next

                    SendResponse("*" & FullCommand & vbCr)

                Case "SRCSTOP"

                    If SourceID <> -1 Then
                        Me.AddZonesForSources(ZoneIDs, SourceID)
                    End If

                    For Each i As Integer In ZoneIDs
                        svc.StopSong(i)
                    Next

                    SendResponse("*" & FullCommand & vbCr)

                Case "SRCPAUSE"

                    If SourceID <> -1 Then
                        Me.AddZonesForSources(ZoneIDs, SourceID)
                    End If

                    For Each i As Integer In ZoneIDs
                        ' With both ZON and SRC given, the first entry is the first ZON zone,
                        ' because source zones are appended after it.
                        svc.PauseSong(i)
                        Exit For
                    Next

                    SendResponse("*" & FullCommand & vbCr)

                Case "SRCNEXTTRK"

                    If SourceID <> -1 Then
                        Me.AddZonesForSources(ZoneIDs, SourceID)
                    End If

                    For Each i As Integer In ZoneIDs
                        svc.NextSong(i)
                    Next

                    SendResponse("*" & FullCommand & vbCr)

                Case "SRCPREVTRK"

                    If SourceID <> -1 Then
                        Me.AddZonesForSources(ZoneIDs, SourceID)
                    End If

                    For Each i As Integer In ZoneIDs
                        svc.PreviousSong(i)
                        Exit For
                    Next

                    SendResponse("*" & FullCommand & vbCr)

                ' Saves only the zones queued by ZON and ZGP; SRC is not read here.
                Case "SAVE"
                    Me.SavePreset(ZoneIDs, PresetName)
                    SendResponse("*" & FullCommand & vbCr)
                Case "RESTORE"
                    ' Restores every zone stored in the file, whatever ZON fields came with the
                    ' command.
                    Me.RestorePreset(PresetName)
                    SendResponse("*" & FullCommand & vbCr)
                Case "NPINFO"
                    For Each i As Integer In ZoneIDs
                        ' Only the first queued zone is reported, and the reply carries that
                        ' zone's source number, not its zone number.
                        SendNowPlayingInfoByZone(i)
                        Exit For
                    Next
                Case "TUNERTUNE"

                    If SourceID <> -1 Then
                        Me.AddZonesForSources(ZoneIDs, SourceID)
                    End If

                    For Each i As Integer In ZoneIDs
                        ' Band lookup and the tuner call happen for the first zone only. A band of
                        ' 0, meaning the source lacks the named band or is not a tuner, skips the
                        ' call silently, and none of the TUNER commands sends an echo.
                        Dim bandint As Integer = Me.GetBand(Band, SourceID)
                        If bandint <> 0 Then
                            svc.TunerDirect2(i, bandint, Freq)
                        End If
                        Exit For
                    Next

                Case "TUNERBAND"

                    If SourceID <> -1 Then
                        Me.AddZonesForSources(ZoneIDs, SourceID)
                    End If

                    For Each i As Integer In ZoneIDs
                        Dim bandint As Integer = Me.GetBand(Band, SourceID)
                        If bandint <> 0 Then
                            svc.TunerBand2(i, bandint)
                        End If
                        Exit For
                    Next

                Case "TUNERSEEK"
                    If SourceID <> -1 Then
                        Me.AddZonesForSources(ZoneIDs, SourceID)
                    End If

                    For Each i As Integer In ZoneIDs
                        ' Seek, step and scan usually come without BND, in which case GetBand
                        ' falls back to the band the source is currently on.
                        Dim bandint As Integer = Me.GetBand(Band, SourceID)
                        If bandint <> 0 Then
                            svc.TunerSeek2(i, bandint, SeekUp)
                        End If
                        Exit For
                    Next

                Case "TUNERSTEP"

                    If SourceID <> -1 Then
                        Me.AddZonesForSources(ZoneIDs, SourceID)
                    End If

                    For Each i As Integer In ZoneIDs
                        Dim bandint As Integer = Me.GetBand(Band, SourceID)
                        If bandint <> 0 Then
                            svc.TunerStep2(i, bandint, SeekUp)
                        End If
                        Exit For
                    Next

                Case "TUNERSCAN"

                    If SourceID <> -1 Then
                        Me.AddZonesForSources(ZoneIDs, SourceID)
                    End If

                    For Each i As Integer In ZoneIDs
                        Dim bandint As Integer = Me.GetBand(Band, SourceID)
                        If bandint <> 0 Then
                            svc.TunerScan2(i, bandint, ScanOn)
                        End If
                        Exit For
                    Next

            End Select

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the StationBand value of the source at index SourceID in the current matrix, or 0
    ''' when there is no matrix or that source is not a tuner device.
    ''' </summary>
    Private Function GetCurrentBand(ByVal SourceID As Integer) As Integer
        Dim tunersource As AVMatrixSwitch.AVSource
        If Not AVMatrixSwitch.CurrentMatrix.Matrix Is Nothing Then
            tunersource = AVMatrixSwitch.CurrentMatrix.Matrix.Sources(SourceID)
            If tunersource.IsTunerDevice Then
                Return CType(tunersource, AVMatrixSwitch.AVSource_Tuner).StationBand.Value
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Maps a band name to a bit value (am 1, fm 2, xm 8, sirius 16, dab 32) and returns it only if
    ''' the source has that bit in MediaTypesSupported. Example: "FM" with MediaTypesSupported 3
    ''' gives 3 And 2 = 2, so 2 is returned; with 1 it gives 0 and the method returns 0. A missing
    ''' or unrecognised name falls back to GetCurrentBand.
    ''' </summary>
    Private Function GetBand(ByVal Band As String, ByVal SourceID As Integer) As Integer
        Dim IntegerBand As Integer = 0
        Dim Source As SourceInfo

        If Band IsNot Nothing Then
            Select Case Band.ToLower
                Case "am"
                    IntegerBand = 1
                Case "fm"
                    IntegerBand = 2
                Case "dab"
                    IntegerBand = 32
                Case "sirius"
                    IntegerBand = 16
                Case "xm"
                    IntegerBand = 8
            End Select

        End If

        If IntegerBand <> 0 Then
            'if we want to set a tuner
            'first make sure the source is a tuner
            Source = svc.GetSourceInfo(SourceID)
            ' The source must exist and its Type must equal 2; otherwise 0 is returned even though
            ' a band was named, with no fallback to the current band.
            If Not Source Is Nothing AndAlso Source.Type = 2 Then
                If (Source.MediaTypesSupported And IntegerBand) = IntegerBand Then
                    Return IntegerBand
                End If
            End If
            Return 0

        End If

        'otherwise, for the tunerseek, tunerstep, and tunerscan
        'In this case, we are just seeking, stepping, and scanning, not changing bands
        'so we need to look at the current playing band, to determine what band to send
        Return GetCurrentBand(SourceID)
    End Function

    ''' <summary>
    ''' Changes ZoneList in place, so the caller's list grows. Entries with ZoneID 1000 or more are
    ''' never added, even when they are on the source.
    ''' </summary>
    Private Sub AddZonesForSources(ByVal ZoneList As List(Of Integer), ByVal SourceID As Integer)
        For Each zoneinfo As BelnoVio.ZoneInfo In svc.GetAllZonesInfo()
            If zoneinfo.ZoneID < 1000 AndAlso zoneinfo.SourceID = SourceID Then
                If Not ZoneList.Contains(zoneinfo.ZoneID) Then
                    ZoneList.Add(zoneinfo.ZoneID)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Linear search by ZoneID; Nothing when absent, which SavePreset uses to leave out unknown
    ''' zones.
    ''' </summary>
    Private Function FindZone(ByVal Zones As List(Of BelnoVio.ZoneInfo), ByVal ZoneID As Integer) As BelnoVio.ZoneInfo
        For Each z As BelnoVio.ZoneInfo In Zones
            If z.ZoneID = ZoneID Then
                Return z
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds "*NPINFO,SRCn,STSs" followed by four quoted LIN fields from the item's DisplayXML.
    ''' Each "line" element anywhere in it fills the next slot, its child elements joined with " -
    ''' ", so a line with children "Song" and "Artist" gives "Song - Artist". Only the first four of
    ''' the seven slots are sent; an eighth line that has children overflows the array and the catch
    ''' drops the whole message. With no item the status is Stopped and every line is empty.
    ''' </summary>
    Private Sub SendNowPlayingInfo(ByVal SourceID As Integer, ByVal npItem As BelnoVio.NowPlayingMediaItem2)
        Try
            Dim NowPlayingLine() As String = {"", "", "", "", "", "", ""}
            Dim nowPlayingStatus As Remote.NowPlayingStatusEnum = Remote.NowPlayingStatusEnum.Stopped

            If Not npItem Is Nothing Then
                nowPlayingStatus = CType(npItem.Status, Remote.NowPlayingStatusEnum)
                If Not npItem.MediaItem Is Nothing Then
                    If Not npItem.MediaItem.DisplayXML Is Nothing Then
                        Dim SongInfo As XDocument = XDocument.Parse(npItem.MediaItem.DisplayXML)
                        Dim i As Integer = 0
                        For Each line As XElement In SongInfo.Descendants("line")
                            For Each part As XElement In line.Elements
                                If NowPlayingLine(i).Length = 0 Then
                                    NowPlayingLine(i) = part.Value
                                Else
                                    NowPlayingLine(i) &= " - " & part.Value
                                End If
                            Next
                            i += 1
                        Next
                    End If
                End If
            End If

            Dim message As New System.Text.StringBuilder("*NPINFO")
            message.Append(",SRC")
            ' SourceID is 0-based here, hence the +1.
            message.Append(SourceID + 1)
            message.Append(",STS")
            message.Append(CInt(nowPlayingStatus))

            For i As Integer = 1 To 4
                message.Append(",LIN").Append(i)

                ' Embedded double quotes are escaped as \" so they cannot end the quoted field
                ' early.
                message.Append("""").Append(NowPlayingLine(i - 1).Replace("""", "\""")).Append("""")
            Next
            message.Append(vbCr)

            SerDevice.SendMessage(message.ToString)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Has no Try of its own; exceptions from the service lookups reach the catch in
    ''' ReceivedCommandHandler.
    ''' </summary>
    Private Sub SendNowPlayingInfoByZone(ByVal ZoneID As Integer)
        Dim NowPlaying As BelnoVio.NowPlayingMediaItem2
        NowPlaying = svc.GetCurrentSong3(ZoneID)
        SendNowPlayingInfo(svc.GetZoneInfo(ZoneID).SourceID, NowPlaying)
    End Sub

    ''' <summary>
    ''' A fixed folder under the all-users application-data directory; SavePreset creates it on
    ''' demand.
    ''' </summary>
    Private Function GetPresetFolder() As String
        Return My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Presets"
    End Function

    Private Function GetPresetPath(ByVal PresetName As String) As String
        ' GetFullPath resolves ".." segments, so a name that climbs out of the folder fails the
        ' prefix test below and throws. The trailing separator in that test stops a sibling folder
        ' such as "Presets2" from passing as inside "Presets".
        Dim PresetFolder As String = System.IO.Path.GetFullPath(Me.GetPresetFolder).TrimEnd("\"c)
        ' Example: the name "KITCHEN" resolves to the file KITCHEN.xml inside Presets; since names
        ' arrive uppercased, saved files are named in upper case.
        Dim PresetPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(PresetFolder, PresetName & ".xml"))
        If Not PresetPath.StartsWith(PresetFolder & System.IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Invalid preset name: " & PresetName)
        End If
        Return PresetPath
    End Function

    ''' <summary>
    ''' Writes one Preset element holding a Zone element per known zone, with the service's raw
    ''' 0-based IDs and current power, source, mute and volume. An empty or missing name saves
    ''' nothing, and a file of the same name is overwritten by XDocument.Save. Failures, including a
    ''' name rejected by GetPresetPath, are logged rather than raised, so the caller still echoes
    ''' the command.
    ''' </summary>
    Private Sub SavePreset(ByVal ZoneIDs As List(Of Integer), ByVal PresetName As String)
        Try
            Dim AllZoneInfo As List(Of BelnoVio.ZoneInfo) = svc.GetAllZonesInfo
            ' The folder is created even when the name then turns out empty.
            If Not System.IO.Directory.Exists(Me.GetPresetFolder) Then
                System.IO.Directory.CreateDirectory(Me.GetPresetFolder)
            End If

            If Not PresetName Is Nothing AndAlso PresetName.Length > 0 Then
                Dim XMLDoc As New XDocument
                Dim XMLPreset As New XElement("Preset")
                XMLDoc.Add(XMLPreset)
                For Each iZone As Integer In ZoneIDs
                    Dim XMLZone As New XElement("Zone")
                    Dim MyZoneInfo As BelnoVio.ZoneInfo = Me.FindZone(AllZoneInfo, iZone)
                    If MyZoneInfo IsNot Nothing Then
                        XMLZone.Add(New XAttribute("ZoneID", iZone))
                        XMLZone.Add(New XAttribute("Power", MyZoneInfo.Power))
                        XMLZone.Add(New XAttribute("SourceID", MyZoneInfo.SourceID))
                        XMLZone.Add(New XAttribute("Mute", MyZoneInfo.Mute))
                        XMLZone.Add(New XAttribute("Volume", MyZoneInfo.Volume))
                        XMLPreset.Add(XMLZone)
                    End If
                Next
                XMLDoc.Save(GetPresetPath(PresetName))
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("Error saving preset (" & PresetName & "): " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Replays each Zone element through the service. A missing file is skipped without logging; a
    ''' missing or malformed attribute throws, and the catch stops processing with earlier zones
    ''' already restored.
    ''' </summary>
    Private Sub RestorePreset(ByVal PresetName As String)
        Try
            If Not PresetName Is Nothing Then
                Dim PresetPath As String = Me.GetPresetPath(PresetName)
                If System.IO.File.Exists(PresetPath) Then
                    Dim PresetDoc As XDocument = XDocument.Load(PresetPath)
                    Dim PresetPower As Boolean
                    Dim PresetMute As Boolean
                    Dim PresetVolume As Integer
                    Dim PresetSourceID As Integer
                    Dim PresetZoneID As Integer
                    For Each zoneNode As XElement In PresetDoc.Descendants("Zone")
                        ' Stored IDs are used as they are, with no 1-based shift, because
                        ' SavePreset wrote the internal values.
                        PresetZoneID = CInt(zoneNode.@ZoneID)
                        PresetPower = CBool(zoneNode.@Power)
                        PresetMute = CBool(zoneNode.@Mute)
                        PresetSourceID = CInt(zoneNode.@SourceID)
                        PresetVolume = CInt(zoneNode.@Volume)
                        ' Zones being powered on are switched on first and then given source,
                        ' volume and mute; zones being powered off get those settings first and
                        ' are switched off last.
                        If PresetPower Then
                            svc.SetZonePower(PresetZoneID, PresetPower)
                            svc.SetZoneSource(PresetZoneID, PresetSourceID)
                            svc.SetZoneVolume(PresetZoneID, PresetVolume)
                            svc.SetZoneMute(PresetZoneID, PresetMute)
                        Else
                            svc.SetZoneSource(PresetZoneID, PresetSourceID)
                            svc.SetZoneVolume(PresetZoneID, PresetVolume)
                            svc.SetZoneMute(PresetZoneID, PresetMute)
                            svc.SetZonePower(PresetZoneID, PresetPower)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("Error parsing preset to restore (" & PresetName & ") : " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of GetGroupZoneIDByIndex: the 0-based position of the given group among entries with
    ''' ZoneID 1000 or more, in GetAllZonesInfo order.
    ''' </summary>
    Private Function GetIndexByZoneGroupID(ByVal ZoneGroupID As Integer) As Integer
        Dim CurrentIndex As Integer = 0
        Dim AllZoneInfo As System.Collections.Generic.List(Of BelnoVio.ZoneInfo) = svc.GetAllZonesInfo
        For Each z As BelnoVio.ZoneInfo In AllZoneInfo
            If z.ZoneID >= 1000 Then
                If z.ZoneID = ZoneGroupID Then
                    Return CurrentIndex
                Else
                    CurrentIndex += 1
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Counts only entries with ZoneID of 1000 or more, so Index 0 is the first group in
    ''' GetAllZonesInfo order. Returns -1 when there are fewer groups, and the ZGP parser then adds
    ''' nothing.
    ''' </summary>
    Private Function GetGroupZoneIDByIndex(ByVal Index As Integer) As Integer
        ' Example: if groups with IDs 1000 and 1003 appear in that order, Index 1 returns 1003 and
        ' Index 2 returns -1.
        Dim CurrentIndex As Integer = 0
        Dim AllZoneInfo As System.Collections.Generic.List(Of BelnoVio.ZoneInfo) = svc.GetAllZonesInfo
        For Each z As BelnoVio.ZoneInfo In AllZoneInfo
            If z.ZoneID >= 1000 Then
                If Index = CurrentIndex Then
                    Return z.ZoneID
                Else
                    CurrentIndex += 1
                End If
            End If
        Next

        Return -1
    End Function
    ''' <summary>
    ''' Replies "*SNAME,SRCn,NAM" with the quoted source name, where n is the 0-based SourceID plus
    ''' one.
    ''' </summary>
    Private Sub GetSourceName(ByVal SourceID As Integer)
        Dim message As New System.Text.StringBuilder
        Dim sourceInfo As SourceInfo = svc.GetSourceInfo(SourceID)

        message.Append("*SNAME,SRC")
        message.Append(SourceID + 1)
        message.Append(",NAM""")
        message.Append(sourceInfo.Name)
        message.Append("""")
        message.Append(vbCr)

        SerDevice.SendMessage(message.ToString)
    End Sub

    ''' <summary>
    ''' Same reply form for zones, "*ZNAME,ZONn,NAM" plus the quoted name, numbered by ZoneID plus
    ''' one.
    ''' </summary>
    Private Sub GetZoneName(ByVal ZoneID As Integer)
        Dim message As New System.Text.StringBuilder
        Dim zoneInfo As ZoneInfo = svc.GetZoneInfo(ZoneID)

        message.Append("*ZNAME,ZON")
        message.Append(ZoneID + 1)
        message.Append(",NAM""")
        message.Append(zoneInfo.Name)
        message.Append("""")
        message.Append(vbCr)

        SerDevice.SendMessage(message.ToString)
    End Sub

    ''' <summary>
    ''' Sends five ON/OFF flags in a fixed order, for example
    ''' "*ZEXINFO,ZON2,HIDOFF,DNDON,PTYOFF,LCKOFF,MSTOFF". Unlike GetZoneInfo it always numbers by
    ''' ZoneID plus one, with no group-position mapping.
    ''' </summary>
    Private Sub GetExZoneInfo(ByVal ZoneID As Integer)
        Dim message As New System.Text.StringBuilder
        Dim zoneInfo As ZoneInfo = svc.GetZoneInfo(ZoneID)
        message.Append("*ZEXINFO,ZON")
        message.Append(ZoneID + 1)
        If zoneInfo.Hidden Then
            message.Append(",HIDON")
        Else
            message.Append(",HIDOFF")
        End If
        If zoneInfo.DND Then
            message.Append(",DNDON")
        Else
            message.Append(",DNDOFF")
        End If
        If zoneInfo.PartyMode Then
            message.Append(",PTYON")
        Else
            message.Append(",PTYOFF")
        End If
        If zoneInfo.KeypadLock Then
            message.Append(",LCKON")
        Else
            message.Append(",LCKOFF")
        End If
        If zoneInfo.MasterMode Then
            message.Append(",MSTON")
        Else
            message.Append(",MSTOFF")
        End If

        message.Append(vbCr)

        SerDevice.SendMessage(message.ToString)
    End Sub

    ''' <summary>
    ''' Positive steps get an explicit plus while zero and negative steps go out as the number
    ''' itself, so 3 gives "VO+3", -3 gives "VO-3" and 0 gives "VO0", matching the VO+ and VO- codes
    ''' the parser accepts.
    ''' </summary>
    Private Sub SendVolumeLevelAdjust(ByVal ZoneID As Integer, ByVal VolumeAdjustment As Integer)
        If VolumeAdjustment > 0 Then
            SerDevice.SendMessage(String.Format("*VOLCHG,ZON{0},VO+{1}", ZoneID + 1, VolumeAdjustment) & vbCr)
        Else
            SerDevice.SendMessage(String.Format("*VOLCHG,ZON{0},VO{1}", ZoneID + 1, VolumeAdjustment) & vbCr)
        End If
    End Sub

    ''' <summary>
    ''' Example: internal zone 2, powered on, on source 1, at volume 40, unmuted, gives
    ''' "*ZINFO,ZON3,PWRON,SRC2,VOL40,MUTOFF"; the volume is sent as stored.
    ''' </summary>
    Private Sub GetZoneInfo(ByVal ZoneID As Integer)
        Dim message As New System.Text.StringBuilder
        Dim zoneInfo As ZoneInfo = svc.GetZoneInfo(ZoneID)

        message.Append("*ZINFO,ZON")

        'Send the index not the ZoneGroupID for Zone Groups.
        If ZoneID >= 1000 Then
            ' A group with ID 1003 that is the second group in the service's list is reported as
            ' ZON2.
            message.Append(GetIndexByZoneGroupID(ZoneID) + 1)
        Else
            message.Append(ZoneID + 1)
        End If


        If zoneInfo.Power Then
            message.Append(",PWRON,SRC")
        Else
            message.Append(",PWROFF,SRC")
        End If
        message.Append(zoneInfo.SourceID + 1)
        message.Append(",VOL")
        message.Append(zoneInfo.Volume)

        If zoneInfo.Mute Then
            message.Append(",MUTON")
        Else
            message.Append(",MUTOFF")
        End If

        message.Append(vbCr)

        SerDevice.SendMessage(message.ToString)
    End Sub

    ''' <summary>
    ''' Counts are sent as reported, unshifted. Each flag tests one bit of ControllerFeatures, with
    ''' 8 giving DND, 4 party, 16 lock and 2 master; features 10 (8 + 2) gives DNDON, PTYOFF,
    ''' LCKOFF, MSTON.
    ''' </summary>
    Private Sub GetSystemInfo()
        Dim message As System.Text.StringBuilder
        Dim systemInfo As SystemInfo = svc.GetSystemInfo

        message = New System.Text.StringBuilder
        message.Append("*SYSINFO")
        message.Append(",ZON")
        message.Append(systemInfo.NumberOfZones)
        message.Append(",ZGP")
        message.Append(systemInfo.NumberOfZoneGroups)
        message.Append(",SRC")
        message.Append(systemInfo.NumberOfSources)
        If (systemInfo.ControllerFeatures And 8) = 8 Then
            message.Append(",DNDON")
        Else
            message.Append(",DNDOFF")
        End If
        If (systemInfo.ControllerFeatures And 4) = 4 Then
            message.Append(",PTYON")
        Else
            message.Append(",PTYOFF")
        End If
        If (systemInfo.ControllerFeatures And 16) = 16 Then
            message.Append(",LCKON")
        Else
            message.Append(",LCKOFF")
        End If
        If (systemInfo.ControllerFeatures And 2) = 2 Then
            message.Append(",MSTON")
        Else
            message.Append(",MSTOFF")
        End If
        message.Append(vbCr)
        SerDevice.SendMessage(message.ToString)
    End Sub

    ''' <summary>
    ''' Exact, case-sensitive match; the parser can rely on it because the whole command was
    ''' uppercased first.
    ''' </summary>
    Private Function GetBoolean(ByVal OnOff As String) As Boolean
        If OnOff = "ON" Then
            Return True
        End If
        Return False
    End Function

End Class
