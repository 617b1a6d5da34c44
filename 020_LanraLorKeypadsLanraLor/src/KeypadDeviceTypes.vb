''' <summary>
''' Command bytes of the keypad hub frames. The send queues also test the numbers: a received
''' NEXT_PACKET (2) or GET_KEYPAD_INFO reply (11) releases the command in flight, a sent RESET_ALL
''' (10) gets no reply of its own, UPDATE_FIRMWARE (7) and its data blocks (8) are not retried, and
''' 6 is the acknowledgement.
''' </summary>
Public Enum KeypadCommandEnum
    DORDALIX_COMMAND_RESET = 0
    DORDALIX_COMMAND_BUTTON_PRESS = 1
    DORDALIX_COMMAND_NEXT_PACKET = 2
    DORDALIX_COMMAND_ADD_KEYPAD = 3
    DORDALIX_COMMAND_REMOVE_KEYPAD = 4
    DORDALIX_COMMAND_SET_ZONEID = 5
    DORDALIX_COMMAND_UPDATE_FIRMWARE = 7
    DORDALIX_COMMAND_USBX_INFO_REQUEST = 9
    DORDALIX_COMMAND_RESET_ALL = 10
    DORDALIX_COMMAND_GET_KEYPAD_INFO = 11
    DORDALIX_COMMAND_SET_USBX_SERIAL_NUMBER = 12
    DORDALIX_COMMAND_ZONE_POWER = 13
    DORDALIX_COMMAND_LCD_PROPERTY = 14
    DORDALIX_COMMAND_CUSTSCR_DYNAMIC_SELECT = 15
    DORDALIX_COMMAND_LCD_START_DATA = 20
    DORDALIX_COMMAND_LCD_SCROLL = 21
    DORDALIX_COMMAND_LCD_SCROLL_BUFFER = 22
    DORDALIX_COMMAND_LCD_CLEAR = 23
    DORDALIX_COMMAND_LCD_SELECT = 24
End Enum

Public Enum USBxStatusEnum
    Initialized
    Open
    Closed
    ReOpenRequired
End Enum

Public Enum KeypadDeviceEventEnum
    Refresh
    KeypadInfo
    ButtonPressEvent
    USBxAdded
    ScrollEvent
End Enum

''' <summary>
''' Button codes in byte 6 of a BUTTON_PRESS frame.
''' </summary>
Public Enum KeypadDeviceButtonEnum
    None = 0
    Power = 1
    VolumeUp = 2
    VolumeDown = 3
    Mute = 4
    Source = 5
    Previous = 6
    PlayPause = 7
    [Next] = 8
End Enum

''' <summary>
''' Repeat rate of a held button, byte 8 of a BUTTON_PRESS frame.
''' </summary>
Public Enum RepeatRateEnum
    None = 0
    Slow = 1
    Fast = 2
End Enum

Public Class KeypadInfo
    Public BuildDate As String
    Public BuildTime As String
    Public FirmwareVersion As Byte
    Public HardwareVersion As Byte
End Class

Public Class KeypadDeviceEventArgs
    Inherits EventArgs
    Public ID As Integer
    Public Type As KeypadDeviceEventEnum
    Public RefreshLCD As Boolean
    Public KeypadInfo As KeypadInfo
    Public Button As KeypadDeviceButtonEnum
    Public PressType As ButtonPressTypeEnum
    Public PressRepeatRate As RepeatRateEnum
    Public USBxID As Integer
End Class

''' <summary>
''' One LCD keypad on a hub, bound to a zone. Its button presses act on the zone through the
''' keypad interface, and its display shows the zone state strip and a scrolled line with the
''' zone and source names; it follows its zone's power and redraws on the zone's other changes.
''' </summary>
Public Class KeypadDevice
    Public ReadOnly KeypadHub As USBxKeypadHub
    Public ReadOnly ID As Integer
    Public FontFamily As System.Drawing.FontFamily = System.Drawing.FontFamily.GenericSansSerif
    Public XSmallSizeFont As Single = 10
    Private _ZoneID As Integer = -1
    Private CT As CTKeypadInterface
    Private WithEvents ZoneEvents As CTKeypadInterface ' CT while the keypad is open
    Private ZoneState As KeypadZoneState
    Private Const LCD_WIDTH As Integer = 128
    Private Const SCROLL_INTERVAL As Integer = 5

    Public Sub New(ByVal Hub As USBxKeypadHub, ByVal CTi As CTKeypadInterface, ByVal KeypadID As Integer)
        KeypadHub = Hub
        CT = CTi
        ID = KeypadID
    End Sub

    Public Property ZoneID() As Integer
        Get
            Return _ZoneID
        End Get
        Set(ByVal value As Integer)
            _ZoneID = value
        End Set
    End Property

    Public Sub Open(ByVal Zone As Integer)
        ZoneID = Zone
        RemoveHandler KeypadHub.KeypadEvent, AddressOf KeypadEventHandler
        AddHandler KeypadHub.KeypadEvent, AddressOf KeypadEventHandler
        ZoneEvents = CT
        PowerKeypad(CT(ZoneID))
    End Sub

    Public Sub Close()
        RemoveHandler KeypadHub.KeypadEvent, AddressOf KeypadEventHandler
        ZoneEvents = Nothing
        KeypadHub.RemoveAllDrawingCommandsFromQueue(ID)
    End Sub

    Private Sub ZonePowerChanged(ByVal Zone As Integer, ByVal Power As Boolean) Handles ZoneEvents.PowerStateChangedEvent
        If Zone = ZoneID Then PowerKeypad(Power)
    End Sub

    Private Sub ZoneChanged(ByVal Zone As Integer, ByVal Value As Object) Handles ZoneEvents.MuteStateChangedEvent, ZoneEvents.VolumeChangedEvent, ZoneEvents.SourceChangedEvent
        ZoneStateChanged(Zone)
    End Sub

    Private Sub ZoneStateChanged(ByVal Zone As Integer) Handles ZoneEvents.ZoneStateChangedEvent
        If Zone = ZoneID Then Refresh()
    End Sub

    ''' <summary>
    ''' Switches the keypad's zone display on or off; a powered keypad is redrawn.
    ''' </summary>
    Public Sub PowerKeypad(ByVal PowerOn As Boolean)
        KeypadHub.SendPower(ID, PowerOn)
        If PowerOn Then
            Refresh()
        Else
            KeypadHub.SendLCDClear(ID, 0, 0, LCD_WIDTH, 64)
            KeypadHub.SendLCDScroll(ID, SCROLL_INTERVAL, LCD_WIDTH, False)
        End If
    End Sub

    ''' <summary>
    ''' Draws the state strip and sends the zone and source names as the scrolled line; a keypad
    ''' whose zone is off stays blank.
    ''' </summary>
    Public Sub Refresh()
        If Not CT(ZoneID) Then Exit Sub
        KeypadHub.RemoveAllDrawingCommandsFromQueue(ID)
        Try
            If ZoneState Is Nothing Then ZoneState = New KeypadZoneState(Me, CT)
            ZoneState.RenderZoneState()
        Catch ex As Exception
            ApplicationGlobals.Globals.Log("KeypadDevice.Refresh(): " & ex.Message)
        End Try
        Dim text As Byte() = System.Text.Encoding.ASCII.GetBytes(CT.GetZoneName(ZoneID) & " - " & CT.GetSourceName(ZoneID))
        KeypadHub.SendLCDScroll(ID, SCROLL_INTERVAL, LCD_WIDTH, True)
        KeypadHub.SendLCDScrollData(ID, text, Math.Min(text.Length, 57))
    End Sub

    Private Sub KeypadEventHandler(ByVal sender As Object, ByVal e As KeypadDeviceEventArgs)
        If e.ID <> ID OrElse ZoneID < 0 Then Exit Sub
        Select Case e.Type
            Case KeypadDeviceEventEnum.ButtonPressEvent
                Select Case e.Button
                    Case KeypadDeviceButtonEnum.Power
                        CT(ZoneID) = Not CT(ZoneID)
                    Case KeypadDeviceButtonEnum.VolumeUp
                        CT.AdjustVolume(ZoneID, True)
                    Case KeypadDeviceButtonEnum.VolumeDown
                        CT.AdjustVolume(ZoneID, False)
                    Case KeypadDeviceButtonEnum.Mute
                        CT.Mute(ZoneID) = Not CT.Mute(ZoneID)
                    Case KeypadDeviceButtonEnum.Source
                        CT.GetNextSource(ZoneID)
                    Case KeypadDeviceButtonEnum.Previous
                        CT.PreviousTrack(ZoneID)
                    Case KeypadDeviceButtonEnum.Next
                        CT.NextTrack(ZoneID)
                    Case KeypadDeviceButtonEnum.PlayPause
                        CT.PlaybackControl(ZoneID, PlayPauseStopEnum.Pause)
                End Select
                Refresh()
            Case KeypadDeviceEventEnum.Refresh, KeypadDeviceEventEnum.ScrollEvent
                If e.RefreshLCD Then Refresh()
        End Select
    End Sub
End Class

''' <summary>
''' Sends a region of a bitmap to a keypad LCD: each byte holds 8 vertical pixels (lit where the
''' pixel is bright), rows of 8 pixels are sent as LCD_START_DATA frames of at most 53 columns.
''' </summary>
Public Class KeypadRender
    Private Const MAX_COLUMNS As Integer = 53

    Public Shared Sub Render(ByVal Hub As USBxKeypadHub, ByVal KeypadID As Integer, ByVal Image As System.Drawing.Bitmap, ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer)
        For page As Integer = 0 To Height - 1 Step 8
            For col As Integer = 0 To Width - 1 Step MAX_COLUMNS
                Dim cols As Integer = Math.Min(MAX_COLUMNS, Width - col)
                Dim data(cols - 1) As Byte
                For c As Integer = 0 To cols - 1
                    Dim b As Integer = 0
                    For bit As Integer = 0 To 7
                        If page + bit < Height AndAlso Image.GetPixel(col + c, page + bit).GetBrightness() >= 0.5 Then
                            b = b Or (1 << bit)
                        End If
                    Next
                    data(c) = CByte(b)
                Next
                Hub.SendLCDDataStart(KeypadID, X + col, Y + page, cols, Math.Min(8, Height - page), data, 0, cols)
            Next
        Next
    End Sub
End Class
