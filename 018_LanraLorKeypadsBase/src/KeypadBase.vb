' Keeps the text on matrix-switch zone keypads in step with media-player sources, and turns keypad
' button presses into playback or menu actions. BuildKeypadList makes one KeypadDisplayDevice for
' each qualifying source and wires the shared event handlers. A shared refresh timer then calls
' RefreshKeypadTimerElapsed, which for each keypad pushes one of four things to the matrix, in
' this priority: a short status message, the menu lines, fresh now-playing lines, or the next
' scroll frame. Presses arrive through KeypadEventHandler or VirtualKeypadEventHandler and drive a
' KeypadMenuController. That controller plays, pauses or skips through a shared service, or walks
' a menu tree while menus are active. The controller's display-message timer, its MenusActivated
' flag with a 10-second timeout, and its read-once RefreshMetaData flag are what each timer pass
' polls.
Imports Devices.AVMatrixSwitch
Imports Devices.AVMatrixSwitch.AVMatrixSwitchBase
Imports Devices.AVMatrixSwitch.NUVO_Grand_Concerto
Imports System.Timers
Imports BelnoVio.SystemSvc
Imports Devices.BaseObjects.Interfaces
Imports Remote
Imports BelnoVio

#If CONFIG = "Debug" Then
Imports System.Diagnostics

#End If

Public Module Keypad
    ''' <summary>
    ''' Set True when a key press reaches a media server and reset to False after each timer pass
    ''' that runs to completion.
    ''' </summary>
    Private keypadActivated As Boolean
    ''' <summary>
    ''' Holds KeypadDisplayDevice objects, one per source that passed BuildKeypadList's filters. It
    ''' is also the lock object for rebuilding the list and for the timer pass.
    ''' </summary>
    Public KeypadDisplayDevices As New ArrayList
    Private KeyPadHasFocus As Boolean = False

    ''' <summary>
    ''' Rebuilds the keypad list from scratch for the given matrix. The refresh timer is stopped
    ''' first and started again last, so no pass runs while the list is being rebuilt. If matrix is
    ''' Nothing, the list ends empty, but the handlers are still re-attached and the timer
    ''' restarted.
    ''' </summary>
    Public Sub BuildKeypadList(ByVal matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase)

        SyncLock KeypadDisplayDevices
            ApplicationGlobals.Globals.glbRefreshKeypadTimer.Stop()
            KeypadDisplayDevices.Clear()

            ' Handlers are removed before being added again, so repeated rebuilds leave one
            ' subscription each. Both events are accessed through the type name, so one handler
            ' serves every scroller and every zone.
            RemoveHandler ScrollDisplayMessage.ScrollComplete, AddressOf MessageDisplayCompletedHandler
            RemoveHandler Devices.AVMatrixSwitch.AVZone.NotifyZonePropertyChanged, AddressOf RefreshKeypadMetaDataHandler
            If Not matrix Is Nothing Then

                For k As Integer = 0 To matrix.NumberOfSources.Value - 1
                    ' The capability test is on the matrix, not the source, so a matrix without
                    ' Display_Keypad_Message gets no keypads at all.
                    If (matrix.Capabilities And MatrixCapabilityFlags.Display_Keypad_Message) = MatrixCapabilityFlags.Display_Keypad_Message Then
                        If matrix.Sources(k).IsWMPDevice Or matrix.Sources(k).IsExstreamerDevice Or matrix.Sources(k).IsCatalogedSource Then
                            Dim keypad As New KeypadDisplayDevice(matrix, k)
                            Dim scrollingDisplay As Boolean = False
                            ' Multi-line or track-status keypads get a scrolling display. Every
                            ' other keypad gets a non-scrolling one.
                            If (keypad.Matrix.Capabilities And MatrixCapabilityFlags.Multi_Line_Display) = MatrixCapabilityFlags.Multi_Line_Display Or (keypad.Matrix.Capabilities And MatrixCapabilityFlags.Keypad_DisplayTrackStatus) = MatrixCapabilityFlags.Keypad_DisplayTrackStatus Then scrollingDisplay = True
                            ' The last two arguments turn 1000 ms and 3000 ms into counts of
                            ' refresh-timer ticks. For example, with a 250 ms interval they become
                            ' 4 and 12.
                            keypad.ScrollMessage = New ScrollDisplayMessage(scrollingDisplay, "", matrix.KeypadWidth.Value, 2, 2, 1000 / ApplicationGlobals.Globals.glbRefreshKeypadInterval, 3000 / ApplicationGlobals.Globals.glbRefreshKeypadInterval)
                            ' The back-reference lets the shared ScrollComplete handler find the
                            ' keypad from the scroller that raised the event.
                            keypad.ScrollMessage.Tag = keypad
                            KeypadDisplayDevices.Add(keypad)
                        End If
                    End If

                Next
            End If
            AddHandler ScrollDisplayMessage.ScrollComplete, AddressOf MessageDisplayCompletedHandler
            AddHandler Devices.AVMatrixSwitch.AVZone.NotifyZonePropertyChanged, AddressOf RefreshKeypadMetaDataHandler
            ApplicationGlobals.Globals.glbRefreshKeypadTimer.Start()
        End SyncLock

    End Sub
    ''' <summary>
    ''' Runs on zone Power or Input Source changes and flags matching keypads for a forced redraw on
    ''' the next timer pass. For Input Source, the event's NewValue is used as the source ID, so the
    ''' keypad of the newly chosen source is the one flagged. For Power, the zone's current source
    ''' is used.
    ''' </summary>
    Public Sub RefreshKeypadMetaDataHandler(ByVal z As Devices.AVMatrixSwitch.AVZone, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
        Dim RecalcMetaDataRequired As Boolean = False

        Dim sourceID As Integer = z.Source.Value
        Select Case e.PropertyName
            Case "Power"
                RecalcMetaDataRequired = True
            Case "Input Source"
                sourceID = e.NewValue
                RecalcMetaDataRequired = True
        End Select
        If RecalcMetaDataRequired Then
            For Each keypad As KeypadDisplayDevice In KeypadDisplayDevices
                If keypad.SourceID = sourceID AndAlso Not keypad.MediaServer Is Nothing Then
                    keypad.MediaServer.RefreshMetaData = True
                    ApplicationGlobals.Globals.Log(String.Format("Refresh meta data enabled (PropertyName: {0}, SourceID: {1}", e.PropertyName, sourceID))
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Runs once per refresh tick. The timer is stopped on entry so passes cannot overlap, and it
    ''' is restarted at the end or in the Catch.
    ''' </summary>
    Public Sub RefreshKeypadTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' ' Using a timer to display the meta data for each zone because it provides a way
        '   to pause the display of the meta data when a keypad is being currently used (or has been used recently).
        '   It also provides a way to do other arbitary calculations without drastically affecting the performance
        '   of the applications.
        Try
            ApplicationGlobals.Globals.glbRefreshKeypadTimer.Stop()

            SyncLock KeypadDisplayDevices
                For Each keypad As KeypadDisplayDevice In KeypadDisplayDevices
                    ' Only WMP and Exstreamer sources are serviced here. Cataloged sources get a
                    ' keypad in BuildKeypadList but fall through to Case Else.
                    Select Case keypad.Source.SourceType.Value
                        Case SourceTypeDef.WMPDevice, SourceTypeDef.BarixExstreamer
                            '   Check to see if active (music is playing)
                            If Not keypad.MediaServer Is Nothing Then
                                If keypad.Matrix.IsActiveSource(keypad.SourceID) Then
                                    ' A status message wins over menus and metadata. It is resent
                                    ' only when DisplayMessageChanged reports that the four lines
                                    ' actually changed.
                                    If keypad.MediaServer.IsDisplayMessageActive() Then
                                        If DisplayMessageChanged(keypad) Then
                                            UpdateKeypadDisplay(keypad)
                                        End If
                                    Else
                                        If keypad.MediaServer.MenusActivated Then
                                            If DisplayMenuChanged(keypad) Then
                                                UpdateKeypadDisplay(keypad)
                                            End If
                                        Else
                                            ' Or, not OrElse, so both sides are always evaluated.
                                            ' GetMetaDataForSource runs on every tick, and reading
                                            ' RefreshMetaData clears that flag even when the first
                                            ' call already returned True.
                                            If keypad.MediaServer.GetMetaDataForSource(keypad.Message, keypad.Source) Or keypad.MediaServer.RefreshMetaData Then
                                                '   display only the first line
                                                '    but scroll any message that is too long
                                                ApplicationGlobals.Globals.Log("Refreshing meta data start.  Keypad Message Count = " & keypad.Message.Count)

                                                Select Case keypad.Message.Count
                                                    Case 0
                                                        keypad.DisplayMessages(0) = ""
                                                        keypad.DisplayMessages(1) = ""
                                                        keypad.DisplayMessages(2) = keypad.Source.DisplayName.Value
                                                        keypad.DisplayMessages(3) = ""
                                                    Case 1
                                                        keypad.DisplayMessages(0) = ""
                                                        keypad.DisplayMessages(1) = ""
                                                        keypad.DisplayMessages(2) = keypad.Message(0)
                                                        keypad.DisplayMessages(3) = ""
                                                    Case 2
                                                        keypad.DisplayMessages(0) = ""
                                                        keypad.DisplayMessages(1) = ""
                                                        keypad.DisplayMessages(2) = keypad.Message(0)
                                                        keypad.DisplayMessages(3) = keypad.Message(1)
                                                    Case 3
                                                        keypad.DisplayMessages(0) = ""
                                                        keypad.DisplayMessages(1) = keypad.Message(2)
                                                        keypad.DisplayMessages(2) = keypad.Message(0)
                                                        keypad.DisplayMessages(3) = keypad.Message(1)
                                                    Case Else
                                                        keypad.DisplayMessages(0) = keypad.Message(3)
                                                        keypad.DisplayMessages(1) = keypad.Message(2)
                                                        keypad.DisplayMessages(2) = keypad.Message(0)
                                                        keypad.DisplayMessages(3) = keypad.Message(1)
                                                End Select

                                                UpdateKeypadDisplay(keypad)

                                            Else
                                                ' Only matrices without Display_Auto_Scroll (whose
                                                ' keypads scroll themselves) scroll here. Text is sent only when the
                                                ' scroller reports a change, so unchanged frames are
                                                ' not resent.
                                                If (keypad.Matrix.Capabilities And MatrixCapabilityFlags.Display_Auto_Scroll) = 0 Then
                                                    If Not keypad.ScrollMessage Is Nothing Then
                                                        Dim s As String = keypad.ScrollMessage.Next()
                                                        If keypad.ScrollMessage.TextChanged Then
                                                            keypad.Matrix.DisplayKeypadMessage(keypad.SourceID, s, 1)
                                                        End If
                                                    End If
                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Case Else
                            'no music player assigned to this device
                    End Select

                Next
                ' The timer is restarted inside the lock, once every keypad has been handled.
                ApplicationGlobals.Globals.glbRefreshKeypadTimer.Start()
            End SyncLock
            keypadActivated = False
        Catch ex As Exception
            ' Any exception only writes its message to debug output. The timer is still restarted,
            ' so a failing keypad does not stop later refreshes.
            Diagnostics.Debug.WriteLine(ex.Message)
            ApplicationGlobals.Globals.glbRefreshKeypadTimer.Start()
        End Try
    End Sub
    Private Sub UpdateKeypadDisplay(ByVal keypad As KeypadDisplayDevice)
        Select Case keypad.Matrix.ManufacturerModel.Value
            Case MatrixTypes.NUVO_Grand_Concerto
                DirectCast(keypad.Matrix, NUVO_Grand_Concerto).DisplayKeypadMessageList(keypad.SourceID, keypad.DisplayMessages)
            Case MatrixTypes.Russound_MCA_C5
                DirectCast(keypad.Matrix, Russound_CAV_6_6).DisplayKeypadMessageList(keypad.SourceID, keypad.DisplayMessages)
            Case Else
                keypad.ScrollMessage.Text = keypad.DisplayMessages(2).Trim("*"c)
                keypad.CurrentMessageDisplayed = 2
                keypad.Matrix.DisplayKeypadMessage(keypad.SourceID, keypad.ScrollMessage.Next(), 1)
        End Select
    End Sub
    Private Function DisplayMessageChanged(ByVal Keypad As KeypadDisplayDevice) As Boolean
        DisplayMessageChanged = False
        For CurrentLine As Integer = 0 To 3
            If CurrentLine = 2 Then
                If Keypad.DisplayMessages(CurrentLine) <> Keypad.MediaServer.DisplayMessage Then
                    Keypad.DisplayMessages(CurrentLine) = Keypad.MediaServer.DisplayMessage
                    DisplayMessageChanged = True
                End If

            Else
                If Keypad.DisplayMessages(CurrentLine) <> "" Then
                    Keypad.DisplayMessages(CurrentLine) = ""
                    DisplayMessageChanged = True
                End If
            End If
        Next
    End Function
    Private Function DisplayMenuChanged(ByVal Keypad As KeypadDisplayDevice) As Boolean
        DisplayMenuChanged = False
        For CurrentLine As Integer = 0 To 2
            If Keypad.DisplayMessages(CurrentLine) <> Keypad.MediaServer.Peek(2 - CurrentLine) Then
                Keypad.DisplayMessages(CurrentLine) = Keypad.MediaServer.Peek(2 - CurrentLine)
                DisplayMenuChanged = True
            End If
        Next
        Keypad.DisplayMessages(3) = ""
    End Function
    ''' <summary>
    ''' Raised through the shared event when any scroller finishes a pass; the sender's Tag
    ''' identifies the keypad. While playing, the shown line rotates modulo DisplayMessagesCount
    ''' (4): 2, 3, 0, 1, 2. Blank lines are shown in turn too.
    ''' </summary>
    Public Sub MessageDisplayCompletedHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim keypad As KeypadDisplayDevice = DirectCast(DirectCast(sender, ScrollDisplayMessage).Tag, KeypadDisplayDevice)
        If Not keypad Is Nothing Then
            If keypad.MediaServer.IsPlaying Then
                keypad.CurrentMessageDisplayed = (keypad.CurrentMessageDisplayed + 1) Mod keypad.DisplayMessagesCount
                keypad.ScrollMessage.Text = keypad.DisplayMessages(keypad.CurrentMessageDisplayed).Trim("*"c)
                keypad.Matrix.DisplayKeypadMessage(keypad.SourceID, keypad.ScrollMessage.Text, 1)
            End If
        End If

    End Sub
    ''' <summary>
    ''' For the two Russound 6x6 models with KeypadType 1 or 2, FastForward becomes Menu and Rewind
    ''' becomes MenuExit. Every other key, and every other model, passes through unchanged.
    ''' </summary>
    Public Function TranslateKey(ByVal matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase, ByVal sourceID As Integer, ByVal key As Remote.AVKeypadButtons) As Remote.AVKeypadButtons

        Select Case matrix.ManufacturerModel.Value
            Case Devices.AVMatrixSwitch.MatrixTypes.Russound_CAV_6_6, Devices.AVMatrixSwitch.MatrixTypes.Russound_CAM_6_6
                If DirectCast(matrix, Devices.AVMatrixSwitch.Russound_CAV_6_6).KeypadType.Value = 1 Or DirectCast(matrix, Devices.AVMatrixSwitch.Russound_CAV_6_6).KeypadType.Value = 2 Then
                    Select Case key
                        Case AVKeypadButtons.KP_FastForward
                            Return AVKeypadButtons.KP_Menu
                        Case AVKeypadButtons.KP_Rewind
                            Return AVKeypadButtons.KP_MenuExit
                    End Select
                End If
        End Select

        Return key

    End Function
    ''' <summary>
    ''' Routes a press to the media server of the first keypad whose SourceID equals the event's
    ''' source. If no keypad with a media server matches, the press is ignored.
    ''' </summary>
    Public Sub KeypadEventHandler(ByVal sender As Devices.AVMatrixSwitch.AVMatrixSwitchBase, ByVal e As Devices.AVMatrixSwitch.KeypadEventArgs)

        ' translates the key presses from those on a standard keypad to the specific buttons needed for 
        '   navigating through the menus

        Dim mat As AVMatrixSwitchBase = sender
        Select Case mat.Sources(e.Source).SourceType.Value
            Case Devices.AVMatrixSwitch.SourceTypeDef.WMPDevice, Devices.AVMatrixSwitch.SourceTypeDef.BarixExstreamer
                Dim MediaServer As KeypadMenuController = Nothing
                For Each keypad As KeypadDisplayDevice In KeypadDisplayDevices
                    If keypad.SourceID = e.Source Then
                        MediaServer = keypad.MediaServer
                        Exit For
                    End If
                Next

                If Not MediaServer Is Nothing Then
                    ' The translated key overwrites e.Key, so the caller's argument object sees
                    ' the translated value.
                    e.Key = TranslateKey(mat, e.Source, e.Key)

                    keypadActivated = True
                    Select Case e.Key
                        Case AVKeypadButtons.KP_Forward, AVKeypadButtons.KP_FastForward
                            MediaServer.Forward()
                        Case AVKeypadButtons.KP_Rewind
                            MediaServer.Back()
                        ' When menus are inactive, Select toggles play and pause. Together with
                        ' TranslateKey, this makes FastForward on those Russound keypads a
                        ' play/pause toggle.
                        Case AVKeypadButtons.KP_Enter, AVKeypadButtons.KP_Menu
                            MediaServer.Select()
                        Case AVKeypadButtons.KP_MenuExit
                            MediaServer.Cancel()
                        Case AVKeypadButtons.KP_Previous, AVKeypadButtons.KP_MenuLeft
                            MediaServer.Previous()
                        Case AVKeypadButtons.KP_Next, AVKeypadButtons.KP_MenuRight
                            MediaServer.Next()
                        Case AVKeypadButtons.KP_Pause
                            MediaServer.Pause()
                        ' No action is taken for Play.
                        Case AVKeypadButtons.KP_Play
                            'Media Server treats play as a toggle
                    End Select
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Forwards virtual key presses only for matrices without Keypad_Echos_KeypadEvent, since those
    ''' that echo raise the press through KeypadEventHandler themselves. A fresh KeypadEventArgs is
    ''' built, so key translation does not change the caller's object.
    ''' </summary>
    Public Sub VirtualKeypadEventHandler(ByVal sender As Devices.BaseObjects.BaseObject, ByVal e As Devices.AVMatrixSwitch.KeypadEventArgs)
        ' if the device generates its own events then we do not want to generate
        '   keypad events from here.
        Dim Device As AVMatrixSwitchBase = sender
        If (Device.Capabilities And MatrixCapabilityFlags.Keypad_Echos_KeypadEvent) = 0 Then
            Dim ev As New Devices.AVMatrixSwitch.KeypadEventArgs(e.Zone, e.Source, e.Key)
            KeypadEventHandler(Device, ev)
        End If
    End Sub

End Module
''' <summary>
''' Holds the per-source keypad state shared between the timer pass, the key handler and the
''' scroll-complete handler.
''' </summary>
Public Class KeypadDisplayDevice
    Public MediaServer As KeypadMenuController
    Public Matrix As AVMatrixSwitchBase
    Public SourceID As Integer

    Public Source As Devices.AVMatrixSwitch.AVSource
    Public Persistent As Boolean
    Public Message As New List(Of String)
    Public MessageToScroll As String
    Public ScrolledPosition As Integer
    Public State As SongDisplayStateDef
    Public CountDown As Integer
    Public CountDownToStart As Integer
    Public ScrollCountDown As Integer
    Public ScrollMessage As ScrollDisplayMessage
    ''' <summary>
    ''' Declared before DisplayMessages, so it is already 4 when the array is sized. The array then
    ''' has upper bound 4 (five slots), but only indices 0 to 3 are used, and the rotation modulus
    ''' keeps index 4 unreached.
    ''' </summary>
    Public DisplayMessagesCount As Integer = 4
    Public DisplayMessages(DisplayMessagesCount) As String
    Public CurrentMessageDisplayed As Integer

    ''' <summary>
    ''' A KeypadMenuController is created only for media-player sources. For other sources
    ''' MediaServer stays Nothing, and both the timer pass and the key handler skip such keypads.
    ''' </summary>
    Public Sub New(ByVal Matrix As AVMatrixSwitchBase, ByVal Source As Integer)
        Me.Matrix = Matrix
        SourceID = Source
        State = SongDisplayStateDef.Ready
        Me.Source = Matrix.Sources(Source)
        If Matrix.Sources(Source).IsMediaPlayerDevice Then
            MediaServer = New KeypadMenuController(Me.Source)
        End If
    End Sub
End Class
Partial Public Class KeypadMenuController
    Inherits KeypadMenuSvc

    ''' <summary>
    ''' The cursor into the menu tree. Nothing means no menu is open, and Select then loads the
    ''' source's music menu.
    ''' </summary>
    Dim _CurrentMenuItem As KeypadMenuItem
    ''' <summary>
    ''' A one-shot timer whose Enabled state doubles as the "status message showing" flag. Two
    ''' Elapsed handlers are attached to it, the AddHandler in New and the Handles clause below, so
    ''' each expiry both disables it and requests a redraw.
    ''' </summary>
    Private WithEvents _DisplayMessageTimer As New System.Timers.Timer
    Dim _DisplayMessage As String

    Private _MenusActivated As Boolean
    ''' <summary>
    ''' A one-shot 10-second inactivity timeout. When it fires, Home closes the menus.
    ''' </summary>
    Private _MenusActivatedTimer As New System.Timers.Timer
    Private _src As Devices.AVMatrixSwitch.AVSource
    Private _RefreshMetaData As Boolean = False
    ''' <summary>
    ''' Shared by every controller, so all sources use one service instance for song queries and
    ''' playback commands.
    ''' </summary>
    Private Shared _svc As New BelnoVio.SystemSvc

    Public Sub New(ByVal Source As Devices.AVMatrixSwitch.AVSource)
        MyBase.New()
        _src = Source
        AddHandler _DisplayMessageTimer.Elapsed, AddressOf DisplayMessageElapsedTimerHandler
        With _MenusActivatedTimer
            .AutoReset = False
            .Interval = 10000
            AddHandler .Elapsed, AddressOf MenusActivatedElapsedTimerHandler
        End With
    End Sub

    ''' <summary>
    ''' Builds the lines to show, in this order of priority: the status message, the current menu
    ''' item's text, or now-playing data. Now-playing data is a "Paused..." line when paused, and
    ''' the source name when the status is something else or nothing is playing. MetaData is
    ''' replaced, and True returned, only when the lines differ or a playing song's metadata was
    ''' fetched. Unchanged lines, or any swallowed exception, leave the default False.
    ''' </summary>
    Function GetKeypadStatus(ByVal MetaData As List(Of String)) As Boolean
        ' Gets the meta data for the now playing song
        Dim newMetaData As New List(Of String)

        Try

            If IsDisplayMessageActive() Then
                newMetaData.Add(_DisplayMessage)
            ElseIf MenusActivated = False Then
                Dim nps As NowPlayingMediaItem2 = _svc.GetCurrentSongBySource2(_src)
                If Not nps Is Nothing Then
                    Select Case nps.Status
                        Case Remote.NowPlayingStatusEnum.Playing
                            If Not nps.MediaItem Is Nothing Then
                                If GetMetaDataForSource(newMetaData, _src) Then
                                    MetaData.Clear()
                                    MetaData.AddRange(newMetaData)
                                    Return True
                                End If
                            End If
                        Case Remote.NowPlayingStatusEnum.Paused
                            newMetaData.Add("Paused...")
                        Case Else
                            newMetaData.Add(_src.DisplayName.Value)
                    End Select

                Else
                    newMetaData.Add(_src.DisplayName.Value)

                End If
            Else
                newMetaData.Add(_CurrentMenuItem.Text)
            End If
            If Not ListsMatch(newMetaData, MetaData) Then
                MetaData.Clear()
                MetaData.AddRange(newMetaData)
                Return True
            End If


        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Shows a message for delaySecs seconds, e.g. 3 gives 3000 ms. Whether the timer was idle or
    ''' running, it ends up running with a fresh countdown, so a newer message replaces the older
    ''' one.
    ''' </summary>
    Private Sub SetupDisplayMessage(ByVal message As String, ByVal delaySecs As Integer)
        _DisplayMessage = message
        _DisplayMessageTimer.Interval = delaySecs * 1000
        _DisplayMessageTimer.AutoReset = False
        _DisplayMessageTimer.Enabled = True         ' this will start the timer
    End Sub
    ''' <summary>
    ''' Ends a status message early and flags the keypad for a metadata redraw.
    ''' </summary>
    Private Sub CancelDisplayMessage()
        _DisplayMessageTimer.Enabled = False
        _RefreshMetaData = True
    End Sub
    Function IsDisplayMessageActive() As Boolean
        Return _DisplayMessageTimer.Enabled
    End Function
    ReadOnly Property DisplayMessage() As String
        Get
            Return _DisplayMessage
        End Get
    End Property
    Private Sub DisplayMessageElapsedTimerHandler(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        _DisplayMessageTimer.Enabled = False
    End Sub
    ''' <summary>
    ''' Setting True restarts the 10-second timeout through Stop then Start, so each menu action
    ''' extends it. Setting False stops the timeout.
    ''' </summary>
    Property MenusActivated() As Boolean
        Get
            Return _MenusActivated
        End Get
        Set(ByVal value As Boolean)
            If value Then
                _MenusActivatedTimer.Stop()
                _MenusActivatedTimer.Start()
            Else
                _MenusActivatedTimer.Stop()
            End If
            _MenusActivated = value
        End Set
    End Property
    Private Sub RestartMenusActivatedTimer()
        _MenusActivatedTimer.Stop()
        _MenusActivatedTimer.Start()
    End Sub
    ''' <summary>
    ''' Runs on a timer thread when menus have been idle for 10 seconds. It clears the cursor and
    ''' deactivates the menus.
    ''' </summary>
    Private Sub MenusActivatedElapsedTimerHandler(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        Home()
    End Sub
    ''' <summary>
    ''' With menus closed, skips to the next track on media-player sources and shows "Next Song..."
    ''' for 3 seconds. With menus open, it resets the timeout and moves the cursor one item forward,
    ''' wrapping at the end.
    ''' </summary>
    Sub [Next]()
        If MenusActivated = False Then
            If _src.IsMediaPlayerDevice Then
                _svc.NextSong(_src)
                SetupDisplayMessage("Next Song...", 3)
            End If
        Else
            RestartMenusActivatedTimer()
            MoveNextPrevious(1)
        End If
    End Sub
    Sub Previous()
        If MenusActivated = False Then
            If _src.IsMediaPlayerDevice Then
                _svc.PreviousSong(_src)
                SetupDisplayMessage("Previous Song...", 3)
            End If
        Else
            RestartMenusActivatedTimer()
            MoveNextPrevious(-1)
        End If
    End Sub
    ''' <summary>
    ''' With menus open, takes two group steps back and then one forward, which lands on the first
    ''' item of the previous first-letter group. For example, with A1, A2, B1, B2, C1 and the cursor
    ''' on C1, the steps go C1 to B2 to A2 to B1.
    ''' </summary>
    Sub Back()
        If MenusActivated = False Then
            Previous()
        Else
            RestartMenusActivatedTimer()
            MoveNextPreviousGroup(-1)
            MoveNextPreviousGroup(-1)
            MoveNextPreviousGroup(1)
        End If
    End Sub
    ''' <summary>
    ''' With menus open, one group step forward jumps to the first item whose first letter differs,
    ''' e.g. from A1 to B1 in A1, A2, B1.
    ''' </summary>
    Sub Forward()
        If MenusActivated = False Then
            [Next]()
        Else
            RestartMenusActivatedTimer()
            MoveNextPreviousGroup(1)
        End If
    End Sub
    ''' <summary>
    ''' Walks Offset items forward, or back when Offset is negative, wrapping within the parent. For
    ''' example, Offset -2 runs the loop for i = -2 and -1, so two steps. It returns "" when there
    ''' is no cursor or a step yields Nothing.
    ''' </summary>
    Public Function Peek(ByVal Offset As Integer) As String
        ' returns the value of a menu item for display before moving on to the next
        '   menu item.  usually current line plus two more lines
        Dim ptr As KeypadMenuItem = _CurrentMenuItem

        If Offset > 0 Then
            For i As Integer = 0 To Offset - 1
                If Not ptr Is Nothing Then
                    ptr = GetNextItem(ptr)
                End If
            Next
        ElseIf Offset < 0 Then
            For i As Integer = Offset To -1
                If Not ptr Is Nothing Then
                    ptr = GetPrevItem(ptr)
                End If
            Next
        End If
        If Not ptr Is Nothing Then
            Return ptr.Text
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' From the root, or with no cursor, it enters the source's music menu at its first child
    ''' instead of stepping. Otherwise an offset of 1 goes forward and any other value goes back.
    ''' </summary>
    Private Sub MoveNextPrevious(ByVal offset As Integer)

        If MenusActivated Then
            If IsRoot(_CurrentMenuItem) Then
                _CurrentMenuItem = GetMusicMenuForSource(_src).FirstChild
            ElseIf offset = 1 Then
                _CurrentMenuItem = GetNextItem(_CurrentMenuItem)
            Else
                _CurrentMenuItem = GetPrevItem(_CurrentMenuItem)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Scans sibling items, wrapping round, until the first letter differs case-insensitively, or
    ''' until the scan comes back to the start. Coming back means every sibling shares one letter,
    ''' and then a plain single-item step is taken instead.
    ''' </summary>
    Private Sub MoveNextPreviousGroup(ByVal offset As Integer)
        If MenusActivated Then
            If IsRoot(_CurrentMenuItem) Then
                _CurrentMenuItem = GetMusicMenuForSource(_src).FirstChild
            Else
                Dim i As Char = _CurrentMenuItem.Text.Chars(0)
                Dim si As KeypadMenuItem
                If offset > 0 Then
                    '   Find the next group of like items (tree siblings)
                    si = GetNextItem(_CurrentMenuItem)
                    Do Until _CurrentMenuItem Is si OrElse Char.ToLower(i) <> Char.ToLower(si.Text.Chars(0))
                        si = GetNextItem(si)
                    Loop
                Else
                    '   Find the previous group of like items
                    si = GetPrevItem(_CurrentMenuItem)
                    Do Until _CurrentMenuItem Is si OrElse Char.ToLower(i) <> Char.ToLower(si.Text.Chars(0))
                        si = GetPrevItem(si)
                    Loop
                End If
                ' if there is only one item in the group, select the next item.
                If _CurrentMenuItem Is si Then
                    MoveNextPrevious(offset)

                Else
                    _CurrentMenuItem = si
                End If


            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears the cursor and closes the menus, which also flags a metadata redraw.
    ''' </summary>
    Public Sub Home()
        _CurrentMenuItem = Nothing
        DeactivateMenus()
    End Sub
    ''' <summary>
    ''' After the last sibling, wraps to the parent's first child. It returns Nothing only for an
    ''' item with no next sibling and no parent.
    ''' </summary>
    Function GetNextItem(ByVal mitem As KeypadMenuItem) As KeypadMenuItem
        If Not mitem.Next Is Nothing Then
            Return mitem.Next
        ElseIf Not mitem.Parent Is Nothing Then
            Return mitem.Parent.FirstChild
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Before the first sibling, wraps to the parent's last child. It returns Nothing only for an
    ''' item with no previous sibling and no parent.
    ''' </summary>
    Function GetPrevItem(ByVal mItem As KeypadMenuItem) As KeypadMenuItem
        If Not mItem.Previous Is Nothing Then
            Return mItem.Previous
        ElseIf Not mItem.Parent Is Nothing Then
            Return mItem.Parent.LastChild
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' With menus open, a missing cursor loads the source's music menu. A non-leaf item with a
    ''' MediaItem gets its children loaded before descending. An item with children moves the cursor
    ''' to the first child. A leaf is acted on, and the action's result keeps the menu, moves up to
    ''' the parent, or closes the menus. With menus closed, Select toggles playback.
    ''' </summary>
    Public Sub [Select]()

        If MenusActivated Then
            Dim mres As MenuActionEnum = MenuActionEnum.DisplayLastMenu
            If _CurrentMenuItem Is Nothing Then
                _CurrentMenuItem = GetMusicMenuForSource(_src)
            ElseIf Not _CurrentMenuItem.MediaItem Is Nothing AndAlso Not _CurrentMenuItem.IsLeafNode Then
                GetMusicMenuItems(_CurrentMenuItem, _CurrentMenuItem.MediaItem)
            End If
            If Not _CurrentMenuItem.FirstChild Is Nothing Then
                _CurrentMenuItem = _CurrentMenuItem.FirstChild
            Else
                mres = ProcessMenuSelection(_src, _CurrentMenuItem)
                Select Case mres
                    Case MenuActionEnum.DisplayLastMenu
                    Case MenuActionEnum.DisplayParentMenu
                        _CurrentMenuItem = _CurrentMenuItem.Parent
                    Case MenuActionEnum.HideMenu
                        DeactivateMenus()
                End Select
            End If
        Else
            If IsPlaying() Then
                Pause()
            Else
                Play()
            End If
        End If
    End Sub
    ''' <summary>
    ''' With menus open, moves up one level and resets the timeout, but closes the menus when there
    ''' is no parent or the parent is the root. With menus closed, it opens them: it clears the
    ''' cursor, activates the menus and calls Select, which loads the music menu and descends into
    ''' it.
    ''' </summary>
    Sub Cancel()
        ' Go up one level in the menu
        If MenusActivated Then
            If Not _CurrentMenuItem.Parent Is Nothing Then
                _CurrentMenuItem = _CurrentMenuItem.Parent
                If Not IsRoot(_CurrentMenuItem) Then
                    RestartMenusActivatedTimer()
                    Return
                End If
            End If
            Home()
        Else
            _CurrentMenuItem = Nothing
            MenusActivated = True
            [Select]()
        End If
    End Sub
    ''' <summary>
    ''' Queries the current status and then pauses or plays accordingly, so it acts as a toggle.
    ''' Home then closes any open menu and requests a redraw.
    ''' </summary>
    Public Sub Pause()
        If IsPlaying() Then
            _svc.PauseSong(_src)
        Else
            _svc.PlaySong(_src)
        End If
        Home()
    End Sub
    ''' <summary>
    ''' Shares Pause's toggle, so when called while a song is playing it pauses it.
    ''' </summary>
    Public Sub Play()
        Pause()
    End Sub
    ''' <summary>
    ''' True only when the service reports a current song for this source with status Playing.
    ''' </summary>
    Public Function IsPlaying() As Boolean
        Dim s As NowPlayingMediaItem2 = _svc.GetCurrentSongBySource2(_src)
        If Not s Is Nothing Then
            If s.Status = Remote.NowPlayingStatusEnum.Playing Then Return True
        End If
        Return False
    End Function
    Private Sub DeactivateMenus()
        MenusActivated = False
        _RefreshMetaData = True
    End Sub

    ''' <summary>
    ''' A read-once flag: the getter returns True at most once per set and clears it. That is why
    ''' the timer pass reads it on every tick with a non-short-circuit Or.
    ''' </summary>
    Property RefreshMetaData() As Boolean
        Get
            If _RefreshMetaData Then
                _RefreshMetaData = False
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            _RefreshMetaData = value
        End Set
    End Property

    ''' <summary>
    ''' A Nothing item counts as root, as does any item without a parent.
    ''' </summary>
    Private Function IsRoot(ByVal menu As KeypadMenuItem) As Boolean
        If Not menu Is Nothing Then
            If Not menu.Parent Is Nothing Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The DwellTime enum's numeric value is used as the number of seconds.
    ''' </summary>
    Public Overrides Sub DisplayStatusMessage(ZoneID As Integer, SourceID As Integer, Message As String, ShortMessage As String, DwellTime As Devices.AVMatrixSwitch.StatusMessageDisplayTimeEnum)
        SetupDisplayMessage(Message, DwellTime)
    End Sub

    ''' <summary>
    ''' The second Elapsed handler. It flags a redraw so the keypad returns to metadata once the
    ''' status message expires.
    ''' </summary>
    Private Sub _DisplayMessageTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _DisplayMessageTimer.Elapsed
        _RefreshMetaData = True
    End Sub
End Class
