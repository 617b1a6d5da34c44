' Connects the matrix switch's control-pad adapter to the system's media player sources, driving
' each pad's text lines, progress display, album art, browse menus and favorites. The constructor
' hooks the matrix's pre-processing events, so outgoing keypad text and progress are turned into
' adapter commands here. Incoming '#' replies are parsed in PreProcessRxMessageHandler and sent on
' to the button, menu, favorite, artwork and version handlers. Every outgoing command starts with
' '*', ends with a carriage return and is queued on the matrix, either singly or as a batch;
' source and zone numbers are 1-based on the wire and 0-based inside. Per-source line and artwork
' state lives in SourceKeypadContent, which the restart routine rebuilds, and the browse tree
' lives in the shared menu root, which UpdateTopMenuAndFavorites must fill before menu or favorite
' IDs can resolve. A restart reply from the adapter schedules a full ReInitializeAdapter after a
' delay, and Close detaches every handler.
Imports Devices.BaseObjects
Imports Devices.AvMatrixSwitch
Imports System.Configuration


Public Class NUVO_NetAdapter
    Inherits Base.KeypadMenuSvc


    ''' <summary>
    ''' The matrix switch whose serial link carries every adapter command; its event hooks are added
    ''' in New and removed in Close.
    ''' </summary>
    Private _Matrix As Devices.AvMatrixSwitch.NUVO_Grand_Concerto
    ''' <summary>
    ''' Version text from the '#VER' reply, holding everything after its first five characters.
    ''' </summary>
    Private NuvoNetAdapterVersion As String
    ''' <summary>
    ''' One entry per source, indexed by 0-based source ID, holding the four display lines and the
    ''' last fetched artwork bytes; handlers index it directly, so it must be rebuilt whenever the
    ''' source count may change.
    ''' </summary>
    Private SourceKeypadContent As New Generic.List(Of KeypadContent)
    ''' <summary>
    ''' One-shot delay before re-initializing after the adapter restarts; the 500 ms given here is
    ''' replaced by 5000 ms before each start.
    ''' </summary>
    Private WithEvents RestartDelayTimer As New System.Timers.Timer(500)
    ''' <summary>
    ''' Shared by every instance: the root of the browse tree last sent to the pads, against which
    ''' menu, button and favorite IDs are looked up.
    ''' </summary>
    Shared _NuvoKeypadMenus As Base.KeypadMenuItem = Nothing
    ''' <summary>
    ''' Shared system service used for playback control, artwork lookup and playlists.
    ''' </summary>
    Shared _svc As New BelnoVio.SystemSvc
    Private Const MAXMENUITEMS As Integer = 20    'Max number of items that the control pad can display at once
    ''' <summary>
    ''' Can be overridden in New from the matching application setting; it is passed as the queue
    ''' delay for display-line and progress commands.
    ''' </summary>
    Public PostCommandDelay As Integer = 30       'wait this many MS after sending a command before sending another

    ''' <summary>
    ''' The handlers are hooked first, so replies to the commands sent below, such as the version
    ''' reply, are already parsed here. Settings are read next, then the version request and the
    ''' forced restart are sent.
    ''' </summary>
    Sub New(ByVal Matrix As NUVO_Grand_Concerto)
        _Matrix = Matrix

        AddHandler _Matrix.PreProcessRxMessages, AddressOf PreProcessRxMessageHandler
        AddHandler _Matrix.PreProcessSendKeypadMessage, AddressOf DisplayKeypadMessageHandler
        AddHandler _Matrix.PreProcessSendKeypadMessageList, AddressOf DisplayKeypadMessageListHandler
        AddHandler _Matrix.PreProcessDisplayTrackProgress, AddressOf DisplayProgressHandler
        AddHandler _Matrix.CommandTimeout, AddressOf CommandTimeoutHandler
        ' These three events are reached through type names, so they are raised at type level and
        ' keep calling this instance until Close removes the handlers.
        AddHandler AVSource.NotifySourceDeviceChanged, AddressOf NotifySourcesChangedHandler
        AddHandler Remote.MusicServices.MSBase.MediaLibraryChangeEvent, AddressOf NotifyMenusChangedHandler
        AddHandler BelnoVio.CTPlaylists.NotifyCTPlaylistChanged, AddressOf FavoritesChangedHandler

        ' CInt throws on a non-numeric setting, so a bad value makes construction fail.
        If Not ConfigurationManager.AppSettings("NuvoPostCommandDelay") Is Nothing Then
            PostCommandDelay = CInt(ConfigurationManager.AppSettings("NuvoPostCommandDelay"))
        End If

        ' Ping suppression is sent only when the setting is present and parses as True; CBool
        ' throws on text it cannot read as a Boolean.
        If Not ConfigurationManager.AppSettings("DisableNuvoNetAdapterPing") Is Nothing Then
            If CBool(ConfigurationManager.AppSettings("DisableNuvoNetAdapterPing")) Then
                SendCommandResponse("*_DISABLEPING" & vbCr)
            End If
        End If

        ' The '#VER' reply is stored by PreProcessRxMessageHandler.
        SendCommandResponse("*VER" & vbCr)

        RestartNuvoNetAdapter()
    End Sub


    ''' <summary>
    ''' Sends the restart command, then gives every source an empty KeypadContent so later handlers
    ''' can index SourceKeypadContent by source ID. The adapter's restart reply later triggers
    ''' ReInitializeAdapter through RestartDelayTimer.
    ''' </summary>
    Private Sub RestartNuvoNetAdapter()
        'Send restart command to the control pad to force the control pad to restart                
        SendCommandResponse("*RESTART" & vbCr)

        'make sure we have a entry in the keypad content list for each source
        SourceKeypadContent.Clear()
        ' Sized from the matrix's current source count; entries for removed sources are dropped
        ' and every entry starts blank.
        For i As Integer = 0 To _Matrix.NumberOfSources.Value - 1
            SourceKeypadContent.Add(New KeypadContent)
        Next

        'Display initializing message on the control pad
        DisplayInitializing()
    End Sub

    ''' <summary>
    ''' Runs when a queued command times out. The serial port is closed before it is reopened so the
    ''' link starts fresh, then the adapter is restarted, which also rebuilds SourceKeypadContent.
    ''' </summary>
    Private Sub CommandTimeoutHandler()
        _Matrix.CloseSerialPort()
        _Matrix.OpenSerialPort()
        RestartNuvoNetAdapter()
    End Sub


    Private Sub DisplayInitializing()
        For SourceID As Integer = 0 To _Matrix.NumberOfSources.Value - 1
            If _Matrix.Sources(SourceID).IsMediaPlayerDevice Then
                _Matrix.DisplayKeypadMessage(SourceID, "", 1)
                _Matrix.DisplayKeypadMessage(SourceID, "", 2)

                Dim vc As New Custom.VendorCustomization
                Dim Settings As Custom.VendorSettings = vc.Settings

                ' The fixed default name is used when no vendor settings exist or their vendor
                ' name is empty; otherwise the name comes from the system info service.
                If Not Settings Is Nothing Then
                    If String.IsNullOrEmpty(Settings.VendorName) Then
                        _Matrix.DisplayKeypadMessage(SourceID, "LanraLor", 3)
                    Else
                        _Matrix.DisplayKeypadMessage(SourceID, _svc.GetSystemInfo.VendorName, 3)
                    End If
                Else
                    _Matrix.DisplayKeypadMessage(SourceID, "LanraLor", 3)
                End If
                _Matrix.DisplayKeypadMessage(SourceID, "", 4)

                'Display current source progress
                Dim Player As Devices.MediaPlayer.Player = DirectCast(_Matrix.Sources(SourceID), AVSource_AudioPlayer).Player
                _Matrix.DisplayTrackProgress(SourceID, Player.PlayerStatus, Player.Duration, Player.Progress)
                Player = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a comma-separated mask with one digit per source, 1 for a media player and 0
    ''' otherwise. Three sources where only the second is a player give '0,1,0', and zero sources
    ''' give an empty string.
    ''' </summary>
    Private Function GetSourcesForAdapter() As String
        'Get a string that can be passed to the Nuvo controlled to specify which sources are media players
        Dim SourcesForAdapter As String = ""
        For SourceID As Integer = 0 To _Matrix.NumberOfSources.Value - 1
            If _Matrix.Sources(SourceID).IsMediaPlayerDevice Then
                SourcesForAdapter &= "1"
            Else
                SourcesForAdapter &= "0"
            End If
            ' The comma goes only between entries, never after the last one.
            If SourceID < _Matrix.NumberOfSources.Value - 1 Then SourcesForAdapter &= ","
        Next
        Return SourcesForAdapter
    End Function

    ''' <summary>
    ''' Full resync: clears the command queue, sends the source mask, marks player sources for
    ''' adapter control, resends menus and favorites, refreshes each player's song info and display
    ''' lines, then rebuilds the keypad list.
    ''' </summary>
    Public Sub ReInitializeAdapter()
        _Matrix.ResetCommandQueue()

        'Send resources list
        SendCommandResponse("*SNUMBERS" & GetSourcesForAdapter() & vbCr)

        For SourceID As Integer = 0 To _Matrix.NumberOfSources.Value - 1
            If _Matrix.Sources(SourceID).IsMediaPlayerDevice Then
                _Matrix.SourceSetNuvoNet(SourceID, True)
            End If
        Next

        'send root menu and send favorites to all sources
        UpdateTopMenuAndFavorites()

        ' Song info is refreshed before RefreshKeypadDisplay resends the cached lines for that
        ' source.
        For SourceID As Integer = 0 To _Matrix.NumberOfSources.Value - 1
            If _Matrix.Sources(SourceID).IsMediaPlayerDevice Then
                DirectCast(_Matrix.Sources(SourceID), AVSource_AudioPlayer).Player.UpdateSongInfo()
                RefreshKeypadDisplay(SourceID)
            End If
        Next

        Base.Keypad.BuildKeypadList(_Matrix)

    End Sub

    ''' <summary>
    ''' The numbers don't grow with the dwell time: Long maps to 0, Short to 2, and every other
    ''' value, including Normal, maps to 1.
    ''' </summary>
    Private Function LookupDwellTime(ByVal dwell As StatusMessageDisplayTimeEnum) As Integer
        Select Case dwell
            Case StatusMessageDisplayTimeEnum.Short
                Return 2
            Case StatusMessageDisplayTimeEnum.Long
                Return 0
            Case Else
                Return 1    'default medium short dwell time
        End Select
    End Function

    ''' <summary>
    ''' Truncates to MaxLength characters, with -1 meaning no limit, then escapes double quotes and
    ''' asterisks with a backslash, since quotes delimit text fields and '*' starts a command.
    ''' Escaping comes after truncation, so the result can be longer than MaxLength: 'a*b' with a
    ''' limit of 2 becomes 'a\*'. Nothing is returned as Nothing.
    ''' </summary>
    Private Function EncodeNuvoText(ByVal Text As String, ByVal MaxLength As Integer) As String
        If Text IsNot Nothing Then
            'Truncate String
            If (MaxLength <> -1) Then
                If Text.Length > MaxLength Then Text = Text.Substring(0, MaxLength)
            End If

            Text = Text.Replace("""", "\""")
            Text = Text.Replace("*", "\*")
        End If
        Return Text
    End Function

    ''' <summary>
    ''' Sends a timed status message to one zone of one source. For source 0, zone 2 and Normal
    ''' dwell, the text Hi gives *S1Z3MSG"Hi",0,1. Only the full message is used, cut to 50
    ''' characters before escaping.
    ''' </summary>
    Overrides Sub DisplayStatusMessage(ByVal ZoneID As Integer, ByVal SourceID As Integer, ByVal Message As String,
                                       ByVal ShortMessage As String, ByVal DwellTime As StatusMessageDisplayTimeEnum)
        Message = EncodeNuvoText(Message, 50)
        SendCommandResponse("*S" & SourceID + 1 & "Z" & ZoneID + 1 & "MSG""" & Message & """,0," & LookupDwellTime(DwellTime) & vbCr)
    End Sub

    ''' <summary>
    ''' Sends the same command as DisplayStatusMessage and is used by the button handlers below;
    ''' msgHandled is never changed.
    ''' </summary>
    Private Sub DisplayStatusMessageHandler(ByVal zoneID As Integer, ByVal sourceID As Integer, ByVal msg As String,
        ByVal dwellTime As StatusMessageDisplayTimeEnum, ByRef msgHandled As Boolean)
        msg = EncodeNuvoText(msg, 50)
        SendCommandResponse("*S" & sourceID + 1 & "Z" & zoneID + 1 & "MSG""" & msg & """,0," & LookupDwellTime(dwellTime) & vbCr)
    End Sub

    ''' <summary>
    ''' Copies the first four entries of Messages into the source's cached lines and resends the
    ''' whole display, so Messages needs at least four elements. The ByRef flag reports the list as
    ''' handled.
    ''' </summary>
    Private Sub DisplayKeypadMessageListHandler(ByVal SourceID As Integer, ByVal Messages() As String, ByRef MessagesHandled As Boolean)
        With SourceKeypadContent(SourceID)
            For i As Integer = 0 To 3
                .Lines(i) = Messages(i)
            Next
            RefreshKeypadDisplay(SourceID)
        End With
        MessagesHandled = True
    End Sub

    Private Sub DisplayKeypadMessageHandler(ByVal sourceID As Integer, ByVal msg As String, ByVal line As Integer, ByRef msgHandled As Boolean)
        With SourceKeypadContent(sourceID)
            If msg IsNot Nothing Then .Lines(line - 1) = msg
            RefreshKeypadDisplay(sourceID)
        End With
        msgHandled = True
    End Sub

    ''' <summary>
    ''' Always resends all four cached lines in one DISPLINES command, queued with PostCommandDelay.
    ''' The first line is capped at 20 characters (MAXMENUITEMS) and the other three at 80.
    ''' </summary>
    Private Sub RefreshKeypadDisplay(ByVal sourceID As Integer)
        With SourceKeypadContent(sourceID)
            SendCommandResponse("*S" & sourceID + 1 & "DISPLINES0,0,0,""" & EncodeNuvoText(.Lines(0), MAXMENUITEMS) & """,""" & EncodeNuvoText(.Lines(1), 80) & """,""" & EncodeNuvoText(.Lines(2), 80) & """,""" & EncodeNuvoText(.Lines(3), 80) & """" & vbCr, PostCommandDelay)
        End With
    End Sub

    ''' <summary>
    ''' Turns player state into a DISPINFOTWO command: duration and album art ID in hex, progress in
    ''' decimal, a state code, status bits and a fixed feature set. The state code mixes in shuffle
    ''' and repeat only while playing, but the status bits get Shuffle and Repeat in every state. A
    ''' paused source with shuffle on sends state 3 with status Paused Or Shuffle.
    ''' </summary>
    Private Sub DisplayProgressHandler(ByVal sourceID As Integer, ByVal PlayerState As PlayerStateEnum, ByVal Duration As Integer, ByVal Progress As Integer,
                                       ByRef Handled As Boolean)
        Dim StateValue As Integer
        Dim NuvoStatus As NuvoMusicServerStatusEnum
        ' The same feature set is advertised for every source: volume, mute, shuffle/repeat and
        ' skip.
        Dim Features As NuvoMusicServerSupportedEnum = NuvoMusicServerSupportedEnum.VolumeUpDown Or NuvoMusicServerSupportedEnum.MuteToggle Or NuvoMusicServerSupportedEnum.Shuffle_Repeat_Functions Or NuvoMusicServerSupportedEnum.Skip_Forward_Back_Functions

        Select Case PlayerState
            Case PlayerStateEnum.Playing
                NuvoStatus = NuvoMusicServerStatusEnum.Playing
                Dim AudioSource As AVSource_AudioPlayer = DirectCast(_Matrix.Sources(sourceID), AVSource_AudioPlayer)
                ' RepeatEx values 1 and 2 both count as repeat, here and in the status bits below.
                If AudioSource.Shuffle.Value And (AudioSource.RepeatEx.Value = 1 Or AudioSource.RepeatEx.Value = 2) Then
                    StateValue = 8  'shuffle repeat 
                ElseIf AudioSource.RepeatEx.Value = 1 Or AudioSource.RepeatEx.Value = 2 Then
                    StateValue = 7  'repeat
                ElseIf AudioSource.Shuffle.Value Then
                    StateValue = 6  'shuffle
                Else
                    StateValue = 2  'playing
                End If
                AudioSource = Nothing
            Case PlayerStateEnum.Paused
                NuvoStatus = NuvoMusicServerStatusEnum.Paused
                StateValue = 3
            Case Else
                NuvoStatus = NuvoMusicServerStatusEnum.Stopped
                StateValue = 1
        End Select

        With DirectCast(_Matrix.Sources(sourceID), AVSource_AudioPlayer)
            If .Shuffle.Value Then
                NuvoStatus = NuvoStatus Or NuvoMusicServerStatusEnum.Shuffle
            End If
            If .RepeatEx.Value = 1 Or .RepeatEx.Value = 2 Then
                NuvoStatus = NuvoStatus Or NuvoMusicServerStatusEnum.Repeat
            End If
        End With

        ' Duration 245 goes out as 0xF5 while progress 60 stays 60. The command is queued with
        ' PostCommandDelay and the progress is reported as handled.
        SendCommandResponse("*S" & sourceID + 1 & "DISPINFOTWO" & ConvertToHex(Duration) & "," & Progress & "," & StateValue & "," & ConvertToHex(GetAlbumArtID(sourceID)) & ",2," & NuvoStatus & "," & Features & vbCr, PostCommandDelay)
        Handled = True
    End Sub

    ''' <summary>
    ''' Converts the player's artwork key to an integer through the service; the same ID goes into
    ''' progress commands and album-art replies. The source must be an audio player for the cast to
    ''' succeed.
    ''' </summary>
    Private Function GetAlbumArtID(ByVal SourceID As Integer) As Integer
        Return _svc.GetArtworkIDAsInteger(DirectCast(_Matrix.Sources(SourceID), AVSource_AudioPlayer).Player.AlbumCoverArtID)
    End Function

    ''' <summary>
    ''' Removes exactly the eight handlers added in New. Call it before discarding the adapter,
    ''' since the type-level events would otherwise keep calling into it.
    ''' </summary>
    Sub Close()
        RemoveHandler _Matrix.PreProcessRxMessages, AddressOf PreProcessRxMessageHandler
        RemoveHandler _Matrix.PreProcessSendKeypadMessage, AddressOf DisplayKeypadMessageHandler
        RemoveHandler _Matrix.PreProcessSendKeypadMessageList, AddressOf DisplayKeypadMessageListHandler
        RemoveHandler _Matrix.PreProcessDisplayTrackProgress, AddressOf DisplayProgressHandler
        RemoveHandler _Matrix.CommandTimeout, AddressOf CommandTimeoutHandler
        RemoveHandler AVSource.NotifySourceDeviceChanged, AddressOf NotifySourcesChangedHandler
        RemoveHandler Remote.MusicServices.MSBase.MediaLibraryChangeEvent, AddressOf NotifyMenusChangedHandler
        RemoveHandler BelnoVio.CTPlaylists.NotifyCTPlaylistChanged, AddressOf FavoritesChangedHandler
    End Sub

    ''' <summary>
    ''' Re-initializes only when the changed source was, or has become, a media player, since the
    ''' mask, menus and displays cover only those sources.
    ''' </summary>
    Sub NotifySourcesChangedHandler(ByVal sender As BaseObject, ByVal e As SourceDeviceChangedEvent)
        If Devices.AVMatrixSwitch.AVSource.IsMediaPlayerDevice(e.NewType) Or Devices.AVMatrixSwitch.AVSource.IsMediaPlayerDevice(e.OldType) Then
            ReInitializeAdapter()
            DisplayInitializing()
        End If
    End Sub

    ''' <summary>
    ''' A library change can alter the root menu and the favorites, so both are rebuilt and resent.
    ''' </summary>
    Sub NotifyMenusChangedHandler(ByVal Sender As Remote.MusicServices.MSBase, ByVal e As Remote.MusicServices.MediaLibraryChangeEventArgs)
        UpdateTopMenuAndFavorites()
    End Sub

    ''' <summary>
    ''' A group command is a plain ArrayList of command strings that SendGroupCommand hands to the
    ''' matrix as one batch.
    ''' </summary>
    Public Function NewGroupCommand() As ArrayList
        Return New ArrayList
    End Function

    Public Sub AddGroupCommand(ByVal command As String, ByVal CmdList As ArrayList)
        CmdList.Add(command)
    End Sub

    ''' <summary>
    ''' CommandDelay goes to the matrix queue with the whole batch; every caller here uses the
    ''' default of 0.
    ''' </summary>
    Public Sub SendGroupCommand(ByVal CmdList As ArrayList, Optional ByVal CommandDelay As Integer = 0)
        _Matrix.QueueNuvoCommands(CmdList, CommandDelay)
    End Sub

    ''' <summary>
    ''' Every single command goes through the matrix queue, with an optional delay in milliseconds
    ''' such as PostCommandDelay.
    ''' </summary>
    Public Sub SendCommandResponse(ByVal msg As String, Optional ByVal CommandDelay As Integer = 0)
        _Matrix.QueueNuvoCommand(msg, CommandDelay)
    End Sub

    ''' <summary>
    ''' Builds the root menu once, from the first media player source, and sends those same items to
    ''' every player source as a MENU count followed by one MI line per child. The tree is then
    ''' stored in the shared menu root and the favorites are resent; with no player sources, the
    ''' shared root becomes Nothing.
    ''' </summary>
    Public Sub UpdateTopMenuAndFavorites()
        Dim Menus As Base.KeypadMenuItem = Nothing

        For SourceID As Integer = 0 To _Matrix.NumberOfSources.Value - 1
            If _Matrix.Sources(SourceID).IsMediaPlayerDevice Then
                If Menus Is Nothing Then Menus = GetMusicMenuForSource(_Matrix.Sources(SourceID))

                Dim CmdList As ArrayList = NewGroupCommand()
                AddGroupCommand("*S" & SourceID + 1 & "MENU" & ConvertToHex(Menus.ChildCount) & vbCr, CmdList)

                Dim MenuItem As Base.KeypadMenuItem = Menus.FirstChild
                For MenuIndex As Integer = 0 To Menus.ChildCount - 1
                    Dim ChildCount As Integer = 0
                    ' The flag is 1 for any item with children and 0 for a leaf, not a real child
                    ' count.
                    If Not MenuItem.IsLeafNode Then ChildCount += 1
                    ' Each item goes out as its hex menu ID, the flag, 0 and its text cut to 40
                    ' characters; ID 26 with children gives MI0x1A,1,0.
                    AddGroupCommand("*S" & SourceID + 1 & "MI" & ConvertToHex(MenuItem.MenuID) & "," & ChildCount & ",0,""" & EncodeNuvoText(MenuItem.Text, 40) & """" & vbCr, CmdList)
                    MenuItem = MenuItem.Next
                Next

                SendGroupCommand(CmdList)

            End If
        Next

        _NuvoKeypadMenus = Menus

        RefreshNuvoFavorites()
    End Sub


    ''' <summary>
    ''' Sends at most 20 favorites (MAXMENUITEMS) as a FAVORITES header with the count and source
    ''' mask, then one FAVORITESITEM line per entry. The Exit Sub ends the loop after the first
    ''' media player source, so only that source's pad receives the list.
    ''' </summary>
    Private Sub RefreshNuvoFavorites()
        Dim NuvoFavorites As ArrayList = GetFavorites()

        For SourceID As Integer = 0 To _Matrix.NumberOfSources.Value - 1
            If _Matrix.Sources(SourceID).IsMediaPlayerDevice Then
                ' With 25 favorites only the first 20 go out; with none, a header with count 0 is
                ' still sent.
                Dim NuvoFavMenuItems As Integer = Math.Min(MAXMENUITEMS, NuvoFavorites.Count)
                Dim CmdList As ArrayList = NewGroupCommand()
                AddGroupCommand("*S" & SourceID + 1 & "FAVORITES" & NuvoFavMenuItems & "," & GetSourcesForAdapter() & vbCr, CmdList)
                For i As Integer = 0 To NuvoFavMenuItems - 1
                    ' Entries are read late-bound from the ArrayList; each one is a KeypadMenuItem
                    ' built by GetFavorites.
                    AddGroupCommand("*S" & SourceID + 1 & "FAVORITESITEM" & ConvertToHex(NuvoFavorites(i).MenuID) & ",0,0,""" & EncodeNuvoText(NuvoFavorites(i).Text, 40) & """" & vbCr, CmdList)
                Next
                SendGroupCommand(CmdList)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Wraps each playlist in the service's playlist collection as a parentless KeypadMenuItem
    ''' carrying the playlist name and media item. A missing collection or item list gives an empty
    ''' list, never Nothing.
    ''' </summary>
    Public Function GetFavorites() As ArrayList
        Dim Favorites As New ArrayList

        Dim rootplaylist As BelnoVio.MediaItem2 = _svc.GetLanraLorPlaylistCollection
        If rootplaylist IsNot Nothing Then
            If Not rootplaylist.MediaItems Is Nothing Then
                For Each Playlist As BelnoVio.MediaItem2 In rootplaylist.MediaItems
                    'turn media item 2 into a KeypadMenuItem
                    Favorites.Add(New LanraLor.Keypads.Base.KeypadMenuItem(Nothing, Playlist.Name, Playlist))
                Next
            End If
        End If

        Return Favorites
    End Function

    Sub FavoritesChangedHandler(ByVal Change As BelnoVio.CTPlaylistChangedEnum)
        RefreshNuvoFavorites()
    End Sub


    ''' <summary>
    ''' Formats as '0x' plus uppercase hex; 255 gives 0xFF, and -1 gives 0xFFFFFFFF because a
    ''' negative Integer prints as its 32-bit pattern.
    ''' </summary>
    Public Function ConvertToHex(ByVal num As Integer) As String
        Return String.Format("0x{0:X}", num)
    End Function

    ''' <summary>
    ''' Accepts decimal, or hex with a 0x prefix in either case, by rewriting the prefix to VB's
    ''' &amp;H form for CLng: '0x1F' becomes '&amp;H1F', which is 31. A null string throws.
    ''' </summary>
    Public Function ConvertStringToNumber(ByVal num As String) As Long
        If num.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
            num = "&H" & num.Substring(2)
        End If
        Return CLng(num)
    End Function

    ''' <summary>
    ''' Fires once, 5 seconds after the last restart reply, on a thread-pool thread, and runs the
    ''' same resync as a source-type change.
    ''' </summary>
    Private Sub RestartDelayTImer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles RestartDelayTimer.Elapsed
        ReInitializeAdapter()
        DisplayInitializing()
    End Sub


    '#Z00QUEUEREQ1,1,0
    '#Z01S0BUTTON4,1,0,0,0

    '#Z00MENUREQ2030,0,1,0
    Sub PreProcessRxMessageHandler(ByVal msg As String, ByRef msgHandled As Boolean)
        ' Parses one received '#' message and sets msgHandled only for messages acted on here. Any
        ' exception, such as an index or parse error from a malformed message, is logged with the
        ' raw text and does not propagate.
        Dim ZoneID, SourceID As Integer
        Try
            ' Stopping and restarting the one-shot timer means a burst of restart replies leads to
            ' a single re-initialization, 5 seconds after the last one.
            If msg.StartsWith("#RESTART""Bridge") Then
                msgHandled = True
                RestartDelayTimer.Stop()
                RestartDelayTimer.AutoReset = False
                RestartDelayTimer.Interval = 5000   'wait 5 seconds before restarting Nuvo Net Adapter

                RestartDelayTimer.Start()

            ElseIf msg.StartsWith("#PING") Then
                ' Answers the ping, then asks again for pings to be disabled.
                SendCommandResponse("*PING" & vbCr)
                SendCommandResponse("*_DISABLEPING" & vbCr)
                msgHandled = True

            Else
                ' Any other message shorter than two characters makes Substring throw and ends up
                ' in the log.
                Select Case msg.Substring(0, 2)
                    Case "#Z"
                        'Have to strip off the Preamble then handle based on message type
                        Dim packet As String = GetAndStripZoneIDAndSourceID(msg, ZoneID, SourceID)
                        ' Packets of 7 characters or fewer, and preambles that don't parse, are
                        ' dropped unhandled.
                        If packet Is Nothing OrElse packet.Length <= 7 Then
                            Exit Sub
                        End If

                        ' Only the first six characters are compared, so MENURE stands for MENUREQ
                        ' and MENUAC for MENUACTION; their params start after the full words, at 7
                        ' and 10.
                        Select Case packet.Substring(0, 6)
                            Case "BUTTON"
                                If packet.StartsWith("BUTTONTWO") Then Exit Sub  'don't handle event based button message
                                ' For 'BUTTON4,1,0,0,0' the params are button 4 (Next), action 1
                                ' (Down), menu ID 0, item ID 0 and index 0, which
                                ' ControlPadButtonHandler treats as a transport press.
                                Dim params As String() = packet.Substring(6).Split(","c)
                                'handle button
                                ControlPadButtonHandler(ZoneID, SourceID, CInt(params(0)), CInt(params(1)), ConvertStringToNumber(params(2)), ConvertStringToNumber(params(3)), CInt(ConvertStringToNumber(params(4))))
                                msgHandled = True
                            Case "MENURE"
                                ' Params are the menu ID (decimal or 0x hex), the up flag, the
                                ' location code 0 to 3 of MenuReqLocationEnum, and the item index.
                                Dim params As String() = packet.Substring(7).Split(","c)
                                'handle menu request
                                MenuRequestHandler(ZoneID, SourceID, ConvertStringToNumber(params(0)), CInt(params(1)), CType(CInt(params(2)), MenuReqLocationEnum), ConvertStringToNumber(params(3)))
                                msgHandled = True
                            Case "MENUAC"
                                Dim params As String() = packet.Substring(10).Split(","c)
                                'handle menu action
                                msgHandled = True
                        End Select

                    Case "#S"
                        ' Source messages carry a single 1-based source digit at index 2, with the
                        ' command name starting at index 3.
                        If msg.Substring(3).StartsWith("FAVORITE") Then
                            SourceID = CInt(msg.Substring(2, 1))
                            ' The favorite ID follows the 8-character word FAVORITE, so it starts
                            ' at index 11.
                            Dim FavoriteID As Integer = CInt(ConvertStringToNumber(msg.Substring(11)))
                            ' The ID is resolved in the shared browse tree; an unknown ID or a
                            ' non-player source is skipped but still marked handled.
                            Dim kpmitem As Base.KeypadMenuItem = _NuvoKeypadMenus.ItemByID(FavoriteID)
                            If kpmitem IsNot Nothing Then
                                If _Matrix.Sources(SourceID - 1).IsMediaPlayerDevice Then
                                    ProcessMenuSelection(_Matrix.Sources(SourceID - 1), kpmitem)
                                End If
                            End If
                            msgHandled = True
                        ElseIf msg.Substring(3).StartsWith("ALBUMARTREQ") Then
                            ' Width is params(1), height params(2) and background color params(4);
                            ' params(3) is not read.
                            Dim params As String() = msg.Split(","c)
                            ' The string digit minus 1 converts implicitly, so '#S2ALBUMARTREQ...'
                            ' gives source ID 1.
                            SourceID = CInt(msg.Substring(2, 1) - 1)

                            ' On success GetAlbumCoverArt caches the image bytes in
                            ' SourceKeypadContent, and the reply gives their art ID and byte
                            ' length in hex; otherwise 0,0 is sent.
                            If GetAlbumCoverArt(SourceID, ConvertStringToNumber(params(1)), ConvertStringToNumber(params(2)), ConvertStringToNumber(params(4))) Then
                                'Got the art work
                                With SourceKeypadContent(SourceID)
                                    SendCommandResponse("*S" & SourceID + 1 & "ALBUMARTAVAILABLE" & ConvertToHex(GetAlbumArtID(SourceID)) & "," & ConvertToHex(.Artwork.Length) & vbCr)
                                End With
                            Else
                                'Send NOT available message
                                SendCommandResponse("*S" & SourceID + 1 & "ALBUMARTAVAILABLE0,0" & vbCr)
                            End If
                            msgHandled = True
                        ElseIf msg.Substring(3).StartsWith("ALBUMARTFRAGREQ") Then
                            Dim base64 As String = Nothing
                            Dim params As String() = msg.Split(","c)
                            ' Fragments are cut from the bytes cached by the last successful
                            ' ALBUMARTREQ for this source.
                            SourceID = CInt(msg.Substring(2, 1) - 1)

                            Dim offset As Integer = ConvertStringToNumber(params(1))
                            Dim count As Integer = ConvertStringToNumber(params(2))
                            'is offset within bounds?
                            If SourceKeypadContent(SourceID).Artwork.Length >= offset + count Then
                                ' 100 bytes encode to 136 Base64 characters with no line breaks,
                                ' and the reply gives that character length, not the byte count.
                                base64 = Convert.ToBase64String(SourceKeypadContent(SourceID).Artwork, offset, count, Base64FormattingOptions.None)
                            End If
                            'send ALBUMARTFRAG
                            If Not base64 Is Nothing Then
                                SendCommandResponse("*S" & SourceID + 1 & "ALBUMARTFRAG" & ConvertToHex(GetAlbumArtID(SourceID)) & "," & ConvertToHex(offset) & "," & ConvertToHex(base64.Length) & "," & base64 & vbCr)
                            Else
                                SendCommandResponse("*S" & SourceID + 1 & "ALBUMARTFRAG0,0,0,0" & vbCr)
                            End If
                            msgHandled = True
                        End If

                    Case "#V"
                        If msg.StartsWith("#VER""NV-NNA") Then
                            ' Keeps everything after '#VER' and its quote, starting at the NV-NNA
                            ' text.
                            NuvoNetAdapterVersion = msg.Substring(5)
                            msgHandled = True
                        End If
                End Select
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("NUVO_NetAdapter: could not process message """ & msg & """: " & ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the current artwork key of a media player source, asks the service for an image at
    ''' the requested width, height and background color, and caches its bytes and art ID for the
    ''' fragment requests that follow. Returns False and leaves the cache unchanged when the source
    ''' is missing, isn't a player, has no player or key, or the service returns no artwork.
    ''' </summary>
    Public Function GetAlbumCoverArt(ByVal sourceID As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal BackColor As Integer) As Boolean
        Dim CurrentSongKey As String
        Dim AVSource As AVSource = _Matrix.Sources(sourceID)

        CurrentSongKey = Nothing

        If Not AVSource Is Nothing Then
            If AVSource.IsMediaPlayerDevice Then
                If Not DirectCast(AVSource, AVSource_AudioPlayer).Player Is Nothing Then
                    CurrentSongKey = DirectCast(AVSource, AVSource_AudioPlayer).Player.AlbumCoverArtID
                End If
            End If
        End If

        If Not CurrentSongKey Is Nothing Then
            Dim Artwork As BelnoVio.Artwork = _svc.GetArtwork2(CurrentSongKey, 1, Width, Height, 0, BackColor, 0, 0)
            If Not (Artwork Is Nothing) Then
                SourceKeypadContent(sourceID).ArtworkID = GetAlbumArtID(sourceID)
                SourceKeypadContent(sourceID).Artwork = Artwork.Data
                Return True
            End If
        End If

        Return False
    End Function


    ''' <summary>
    ''' Reads the '#Z' preamble: a zone of one or two digits, then 'S' and a one-digit source, all
    ''' 1-based on the wire and returned 0-based. '#Z12S3BUTTON...' gives zone 11, source 2 and
    ''' 'BUTTON...', and '#Z1S2MENUREQ...' gives zone 0, source 1. Any other layout, or a message of
    ''' 6 characters or fewer, returns Nothing.
    ''' </summary>
    Public Function GetAndStripZoneIDAndSourceID(ByVal msg As String, ByRef ZoneID As Integer, ByRef SourceID As Integer) As String
        If msg.Length > 6 Then
            If Char.IsDigit(msg(3)) Then
                If msg(4) = "S"c Then
                    'ZoneID is two digits
                    ZoneID = CInt(Val(msg(2))) * 10 + CInt(Val(msg(3))) - 1
                    SourceID = CInt(Val(msg(5))) - 1
                    Return msg.Substring(6)
                End If
            Else
                If msg(3) = "S"c Then
                    'ZoneID is a single digit
                    ZoneID = CInt(Val(msg(2))) - 1
                    SourceID = CInt(Val(msg(4))) - 1
                    Return msg.Substring(5)
                End If
            End If
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Values 0 to 3 match the location code in MENUREQ, which is cast to this enum.
    ''' </summary>
    Public Enum MenuReqLocationEnum
        FromStart
        FromEnd
        StartingWithIndex
        EndingWithIndex
    End Enum


    ''' <summary>
    ''' For a fresh request (up = 0), picks the parent menu and the first index to show from the
    ''' location code. For an up request, reopens the parent of menuID at that menu's own index, so
    ''' the pad returns to where it came from. Both paths send a window of up to 20 items through
    ''' SendMenuItems.
    ''' </summary>
    Public Sub MenuRequestHandler(ByVal zoneID As Integer, ByVal sourceID As Integer, ByVal menuID As Long, ByVal up As Integer, ByVal location As MenuReqLocationEnum, ByVal menuItemIndex As Long)
        Dim ItemIndex As Integer
        Dim NumberOfMenuItems As Integer = MAXMENUITEMS
        Dim Menu As Base.KeypadMenuItem 'Actual menu object received in MENUMODDATA command
        Dim Parent As Base.KeypadMenuItem

        Debug.WriteLine("ZoneID = " & zoneID & " sourceID = " & sourceID & " menuID = " & menuID & " up = " & up & " location = " & location.ToString & " menuItemIndex = " & menuItemIndex)

        If up = 0 Then
            ' The root menu is sent as -1, which goes out as 0xFFFFFFFF and comes back as 4294967295.
            If menuID = -1 Or menuID = &HFFFFFFFFL Then
                Parent = _NuvoKeypadMenus
            Else
                Parent = _NuvoKeypadMenus.ItemByID(menuID)
            End If
            Select Case location
                Case MenuReqLocationEnum.EndingWithIndex
                    'set the first item index based on the index of the last item to display
                    Dim LastIndex As Integer = CInt(menuItemIndex)
                    ' Ending with index 24 gives first index 5 and 20 items; ending with index 3
                    ' gives first index 0 and 4 items.
                    ItemIndex = Math.Max(0, LastIndex - MAXMENUITEMS + 1)             'First menu item index should be last menu item index - max number of menu items
                    NumberOfMenuItems = Math.Min(MAXMENUITEMS, LastIndex + 1)
                    Debug.WriteLine("MenuReq: Ending With Index = " & LastIndex & ",first Index = " & ItemIndex & ", number menu items = " & NumberOfMenuItems)
                Case MenuReqLocationEnum.FromEnd
                    ' With 30 children the window starts at 10; with 20 or fewer it starts at 0.
                    ItemIndex = Math.Max(0, Parent.ChildCount - MAXMENUITEMS)                       'Display from the end of the list
                Case MenuReqLocationEnum.FromStart
                    ItemIndex = 0                                                                   'Display from the start of the list (default to this because not sure what to do)
                Case MenuReqLocationEnum.StartingWithIndex
                    ' Clamped to the last child, so index 50 in a 12-item menu becomes 11.
                    ItemIndex = CInt(Math.Min(Parent.ChildCount - 1, menuItemIndex))                   'Display starting from the item index
                    Debug.WriteLine("MenuReq: Starting With Index = " & ItemIndex & ", number menu items = " & NumberOfMenuItems)
            End Select

            SendMenuItems(zoneID, sourceID, False, Parent, ItemIndex, MAXMENUITEMS)
        Else
            ' An unknown menuID leaves Menu as Nothing, and the resulting exception is caught and
            ' logged by PreProcessRxMessageHandler.
            Menu = _NuvoKeypadMenus.ItemByID(menuID)
            ItemIndex = Menu.ItemIndex
            Parent = Menu.Parent
            SendMenuItems(zoneID, sourceID, True, Parent, ItemIndex, MAXMENUITEMS)
        End If
    End Sub

    ''' <summary>
    ''' Values match the button code, the first BUTTON parameter; codes not listed here still arrive
    ''' as plain numbers and are ignored by the handlers.
    ''' </summary>
    Public Enum ButtonEnum
        OK = 1
        PlayPause = 2
        Prev = 3
        [Next] = 4
        PowerMute = 5
        Up = 7
        Down = 8
        ShuffleToggle = 44
        RepeatToggle = 45
    End Enum

    ''' <summary>
    ''' Second BUTTON parameter; the handlers act on Down and DownUp and ignore Up.
    ''' </summary>
    Public Enum ButtonActionEnum
        DownUp = 0
        Down = 1
        Up = 2
    End Enum

    ''' <summary>
    ''' A menuID of 0 means the press came with no open menu and is a transport command on the
    ''' source's player; any other menuID goes to processMenuRequest with the item ID. Exceptions,
    ''' for example from a source that is not an audio player, are swallowed without logging.
    ''' </summary>
    Public Sub ControlPadButtonHandler(ByVal zoneID As Integer, ByVal sourceID As Integer, ByVal button As ButtonEnum, ByVal action As ButtonActionEnum, ByVal menuID As Long, ByVal itemID As Long, ByVal itemIndex As Integer)
        Try
            If menuID = 0 Then
                ' Only Down and DownUp act, so a release after a press does not repeat the
                ' command.
                If (action = ButtonActionEnum.Down Or action = ButtonActionEnum.DownUp) Then
                    Dim AudioSource As AVSource_AudioPlayer = DirectCast(_Matrix.Sources(sourceID), AVSource_AudioPlayer)
                    Select Case button
                        Case ButtonEnum.Next
                            _svc.NextSong(AudioSource)
                            Dim Handled As Boolean
                            ' Normal maps to dwell code 1 in LookupDwellTime.
                            DisplayStatusMessageHandler(zoneID, sourceID, "Playing next song...", Devices.AVMatrixSwitch.StatusMessageDisplayTimeEnum.Normal, Handled)
                        Case ButtonEnum.OK
                            Exit Select
                        Case ButtonEnum.PlayPause
                            ' Play/pause toggles on the now-playing item: a stopped item starts
                            ' playing and any other status pauses; with no current item nothing
                            ' happens.
                            Dim MediaItem As BelnoVio.NowPlayingMediaItem2 = _svc.GetCurrentSongBySource2(AudioSource)
                            If Not MediaItem Is Nothing Then
                                If MediaItem.Status = Remote.NowPlayingStatusEnum.Stopped Then
                                    _svc.PlaySong(AudioSource)
                                    Dim Handled As Boolean
                                    DisplayStatusMessageHandler(zoneID, sourceID, "Playing song...", Devices.AVMatrixSwitch.StatusMessageDisplayTimeEnum.Normal, Handled)
                                Else
                                    _svc.PauseSong(AudioSource)
                                    Dim Handled As Boolean
                                    DisplayStatusMessageHandler(zoneID, sourceID, "Pausing...", Devices.AVMatrixSwitch.StatusMessageDisplayTimeEnum.Normal, Handled)
                                End If
                            End If
                        Case ButtonEnum.Prev
                            _svc.PreviousSong(AudioSource)
                            Dim Handled As Boolean
                            DisplayStatusMessageHandler(zoneID, sourceID, "Playing previous song...", Devices.AVMatrixSwitch.StatusMessageDisplayTimeEnum.Normal, Handled)
                        Case ButtonEnum.ShuffleToggle
                            ' Shuffle and repeat are set per zone through the service, based on
                            ' the source's current value.
                            If DirectCast(_Matrix.Sources(sourceID), AVSource_AudioPlayer).Shuffle.Value Then
                                Dim handled As Boolean
                                _svc.SetQueueShuffleMode(zoneID, False)
                                DisplayStatusMessageHandler(zoneID, sourceID, "Shuffle is off", Devices.AVMatrixSwitch.StatusMessageDisplayTimeEnum.Normal, handled)
                            Else
                                Dim handled As Boolean
                                _svc.SetQueueShuffleMode(zoneID, True)
                                DisplayStatusMessageHandler(zoneID, sourceID, "Shuffle is on", Devices.AVMatrixSwitch.StatusMessageDisplayTimeEnum.Normal, handled)
                            End If
                        Case ButtonEnum.RepeatToggle
                            Select Case DirectCast(_Matrix.Sources(sourceID), AVSource_AudioPlayer).RepeatEx.Value()
                                ' Repeat cycles from RepeatOff to RepeatOn to RepeatOnceOnly and
                                ' back to RepeatOff.
                                Case Devices.AVMatrixSwitch.RepeatModeEnum.RepeatOff
                                    Dim handled As Boolean
                                    _svc.SetQueueRepeatMode(zoneID, BelnoVio.RepeatModeEnum.RepeatOn)
                                    DisplayStatusMessageHandler(zoneID, sourceID, "Repeat is on", Devices.AVMatrixSwitch.StatusMessageDisplayTimeEnum.Normal, handled)
                                Case Devices.AVMatrixSwitch.RepeatModeEnum.RepeatOn
                                    Dim handled As Boolean
                                    _svc.SetQueueRepeatMode(zoneID, BelnoVio.RepeatModeEnum.RepeatOnceOnly)
                                    DisplayStatusMessageHandler(zoneID, sourceID, "Repeat once", Devices.AVMatrixSwitch.StatusMessageDisplayTimeEnum.Normal, handled)
                                Case Devices.AVMatrixSwitch.RepeatModeEnum.RepeatOnceOnly
                                    _svc.SetQueueRepeatMode(zoneID, BelnoVio.RepeatModeEnum.RepeatOff)
                                    Dim handled As Boolean
                                    DisplayStatusMessageHandler(zoneID, sourceID, "Repeat is off", Devices.AVMatrixSwitch.StatusMessageDisplayTimeEnum.Normal, handled)
                            End Select
                    End Select
                End If

            Else
                processMenuRequest(zoneID, sourceID, button, action, itemID)
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Looks the item up in the shared browse tree and does nothing for an unknown ID.
    ''' </summary>
    Public Sub processMenuRequest(ByVal ZoneID As Integer, ByVal SourceID As Integer, ByVal Button As ButtonEnum, ByVal Action As ButtonActionEnum, ByVal menuItemID As Long)
        If (Action = ButtonActionEnum.Down Or Action = ButtonActionEnum.DownUp) Then 'Bug with Nuvo requiring extra down presses. Actually need to only process on button up 
            'get KeypadMenuItem associated with music menu item
            'first check if play is pressed and if the KeypadMenuItem is treated as play
            Dim kpmItem As Base.KeypadMenuItem = _NuvoKeypadMenus.ItemByID(menuItemID)

            If Not kpmItem Is Nothing Then
                ' Play on an item that isn't playable, or whose music items come back Nothing,
                ' becomes OK, so it opens or selects the item instead of playing it.
                If Button = ButtonEnum.PlayPause Then
                    If Not kpmItem.Playable Then
                        Button = ButtonEnum.OK                                                 'Extra processing if button = PLAY, has to be after checking for MENUID = 0
                    ElseIf GetMusicMenuItems(kpmItem, kpmItem.MediaItem) Is Nothing Then
                        Button = ButtonEnum.OK
                    End If
                End If

                Select Case Button
                    Case ButtonEnum.PlayPause
                        ProcessPlayButtonPress(ZoneID, SourceID, kpmItem)
                    Case ButtonEnum.OK
                        ' A branch opens its children from index 0 as a fresh request.
                        If Not kpmItem.IsLeafNode Then
                            'condition with an ampty submenu will never be encountered because the sub menu is populated when the menu is initially created
                            SendMenuItems(ZoneID, SourceID, False, kpmItem, 0, MAXMENUITEMS)
                        Else
                            Select Case ProcessMenuSelection(ZoneID, SourceID, kpmItem)
                                ' For DisplayLastMenu and DisplayParentMenu the menu stays up for the
                                ' command that follows. Every other result closes the menu on
                                ' the keypad.
                                Case Base.MenuActionEnum.DisplayLastMenu, Base.MenuActionEnum.DisplayParentMenu
                                    'leave the old menu up until the MS command executes
                                Case Else
                                    MenuExit(ZoneID, SourceID)
                            End Select
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a placeholder menu for the given ID with no items, 0xFFFF as the parent index and an
    ''' empty title.
    ''' </summary>
    Public Sub DisplayMenuLoading(ByVal zoneID As Integer, ByVal SourceID As Integer, ByVal menuItemID As Long)
        SendCommandResponse("*S" & SourceID + 1 & "Z" & zoneID + 1 & "MENU" & ConvertToHex(menuItemID) & ",0,0,0xFFFF,0,0,0,""""" & vbCr) 'Doesn't need post delay
    End Sub

    ''' <summary>
    ''' An all-zero MENU command with an empty title closes the menu on that zone's pad.
    ''' </summary>
    Public Sub MenuExit(ByVal ZoneID As Integer, ByVal SourceID As Integer)
        SendCommandResponse("*S" & SourceID + 1 & "Z" & ZoneID + 1 & "MENU0,0,0,0,0,0,0,""""" & vbCr) 'Doesn't need post delay
    End Sub


    ''' <summary>
    ''' Bit flags for the second MENUITEM field; SendMenuItems sets HasSubMenu and DisplayCheckMark,
    ''' so a checked branch gets 9.
    ''' </summary>
    Enum ItemTypeEnum
        HasSubMenu = &H1                            'the menu item has a sub menu
        PlayIsDifferentThanSelect = &H2             'do we need this?
        DisabledMenuItem = &H4                      'display as disabled
        DisplayCheckMark = &H8                      'display as checked
        AdvancedMenuItem = &H10                     'do we need this?
    End Enum

    ''' <summary>
    ''' Runs the menu selection for the item on the source's device; any exception is swallowed.
    ''' </summary>
    Public Sub ProcessPlayButtonPress(ByVal ZoneID As Integer, ByVal SourceID As Integer, ByVal kpmItem As Base.KeypadMenuItem)
        Dim MusicMenuItem As New Remote.MediaLibrarySelection

        Try

            ProcessMenuSelection(_Matrix.Sources(SourceID), kpmItem)


        Catch ex As System.Exception

        End Try
    End Sub


    ''' <summary>
    ''' Sends a MENU header and up to MaxMenuItems MENUITEM lines for a window of parent's children,
    ''' loading the children first if there are none yet. The header carries the menu ID (-1 for the
    ''' root), child count, parent index, window start and item count; any exception is logged.
    ''' </summary>
    Public Sub SendMenuItems(ByVal ZoneID As Integer, ByVal SourceID As Integer, ByVal MenuUp As Boolean, ByVal parent As Base.KeypadMenuItem, ByVal FirstItemIndex As Integer, ByVal MaxMenuItems As Integer)
        Try
            If parent.FirstChild Is Nothing Then
                GetMusicMenuItems(parent, parent.MediaItem)
            End If

            Dim NumberOfMenuItems, NumberOfMenuItemsToSend As Integer
            Dim MenuStartIdx As Integer
            ' A deep window is used only when the menu is longer than a page and the first index
            ' is at least a page in. Going up then centres the item, so 45 children and index 30
            ' start at 20 and send 20 items.
            If ((parent.ChildCount > MaxMenuItems) And (FirstItemIndex >= MaxMenuItems)) Then
                If MenuUp Then
                    MenuStartIdx = CInt(FirstItemIndex - (MaxMenuItems / 2))                    'start at the middle of the screen
                Else
                    MenuStartIdx = FirstItemIndex
                End If

                NumberOfMenuItemsToSend = Math.Min(MaxMenuItems, parent.ChildCount - MenuStartIdx)

            Else    'parent.ChildCount <= MaxMenuItems Or FirstItemIndex < MaxMenuItems
                ' Otherwise the start is normally 0 and as many items as fit are sent; 12 children
                ' with first index 3 send all 12, starting from 0.
                MenuStartIdx = Math.Max(0, FirstItemIndex - MaxMenuItems)
                NumberOfMenuItems = FirstItemIndex
                NumberOfMenuItemsToSend = Math.Min(MaxMenuItems, parent.ChildCount)                 'message ends with the selected index or max number of items to display
            End If

            If MenuUp Then
                NumberOfMenuItems = FirstItemIndex
            Else
                NumberOfMenuItems = &HFFFF            'Since thi is the initial request, send an invalid parent index value
            End If

            'skip MenuStartIdx elements to get to the first needed
            Dim menuItem As Base.KeypadMenuItem = parent.FirstChild
            ' Children form a linked list, so reaching the start index means walking Next from the
            ' first child.
            For i As Integer = 0 To MenuStartIdx - 1
                menuItem = menuItem.Next
            Next


            Dim TotalMenuItems As Long
            ' The root goes out as -1, printed as 0xFFFFFFFF, which MenuRequestHandler recognizes
            ' when it comes back.
            If LanraLor.Keypads.Base.KeypadMenuItem.IsRoot(parent) Then
                TotalMenuItems = -1
            Else
                TotalMenuItems = parent.MenuID
            End If


            Dim cmdlist As ArrayList = NewGroupCommand()
            AddGroupCommand("*S" & SourceID + 1 & "Z" & ZoneID + 1 & "MENU" & ConvertToHex(TotalMenuItems) & ",0,0," & ConvertToHex(parent.ChildCount) & "," & ConvertToHex(NumberOfMenuItems) & "," & ConvertToHex(MenuStartIdx) & "," & NumberOfMenuItemsToSend & ",""" & EncodeNuvoText(parent.Text, 40) & """" & vbCr, cmdlist)

            If NumberOfMenuItemsToSend >= 0 Then
                For MenuSent As Integer = 0 To NumberOfMenuItemsToSend - 1
                    Dim MenuItemFlags As ItemTypeEnum = 0
                    If Not menuItem.IsLeafNode Then
                        MenuItemFlags = MenuItemFlags Or ItemTypeEnum.HasSubMenu
                    End If
                    If menuItem.IsChecked Then
                        MenuItemFlags = MenuItemFlags Or ItemTypeEnum.DisplayCheckMark
                    End If

                    ' Item IDs are in hex and texts are capped at 40 characters, the same as the
                    ' top-level MI lines.
                    AddGroupCommand("*S" & SourceID + 1 & "Z" & ZoneID + 1 & "MENUITEM" & ConvertToHex(menuItem.MenuID) & "," & MenuItemFlags & ",0,""" & EncodeNuvoText(menuItem.Text, 40) & """" & vbCr, cmdlist)
                    menuItem = menuItem.Next
                Next
            End If

            ' The header and items go out as one batch with no post delay.
            SendGroupCommand(cmdlist)
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("NUVO_NetAdapter: could not send menu items: " & ex.ToString())
        End Try
    End Sub

End Class
