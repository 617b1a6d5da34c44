' Drives an audio matrix over a 9600-baud serial link by sending ASCII text commands and parsing
' its text replies. Changes from the program arrive in ChangeProperty, which maps each property
' name to a command method. Each command method builds a "*Znn..." string, with the zone number
' one-based and padded to two digits, and hands its ASCII bytes to the inherited send queue.
' ProcessRxByte splits incoming bytes into '#'-led messages ended by a carriage return and puts
' them on the receive queue. ProcessRxMessage handles system-wide replies itself and passes zone
' replies to ProcessZoneResponse, which stores the parsed values in the zone objects as device
' changes.
Imports Devices.BaseObjects
Imports Devices.Common.AudioConstants
Imports Devices.Common.VideoConstants
Imports ApplicationGlobals

Namespace AVMatrixSwitch
''' <summary>
''' Zone and source indexes are zero-based in every method and one-based only in the command text;
''' parsed replies are converted back by subtracting one.
''' </summary>
Public Class NUVO_Essentia
    Inherits AVMatrixSwitchBase

#Region " Declarations "

    Private Const MAX_NUVO_CONTROLLERS As Integer = 2
    Private Const MAX_NUVO_ZONES_PER_CONTROLLER As Integer = 6
    Private Const MAX_NUVO_SOURCES As Integer = 6

    ''' <summary>
    ''' ASCII '#', which begins every reply; ProcessRxByte discards bytes that arrive before a '#'
    ''' has started a frame.
    ''' </summary>
    Const StartOfMessage As Integer = &H23
    Const EndOfMessageCR As Integer = &HD
    ''' <summary>
    ''' A line feed after the carriage return is ignored, so CR and CR LF endings frame the same
    ''' way.
    ''' </summary>
    Const EndOfMessageLF As Integer = &HA

#End Region

#Region "Constructor"


    Public Sub New(ByVal Parent As BaseObject)
        MyBase.New(Parent, "NUVO Essentia Matrix", "NUVO")
        NewCommon()
    End Sub
    Public Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
        MyBase.New(Parent, Type, Name)
        NewCommon()
    End Sub

    ''' <summary>
    ''' Shared by both constructors: the defaults describe one controller with six zones and six
    ''' sources, and the controller count can be raised to two.
    ''' </summary>
    Sub NewCommon()
        ManufacturerModel.Value = MatrixTypes.NUVO_Essentia
        NumberOfSources.Value = 6
        ZonesPerController = 6
        NumberOfZones.Value = 6
        NumberOfControllers.Value = 1
        NumberOfControllers.MaxRange = 2
        NumberOfControllers.MinRange = 1

        BaudRate = 9600
        Capabilities = MatrixCapabilityFlags.No_Party_Mode_Settings
    End Sub


    ''' <summary>
    ''' Once initialized, repeat calls return at once, so the ranges are not reset and the version
    ''' query is not queued again.
    ''' </summary>
    Public Overrides Sub Init()
        If Initialized Then Exit Sub
        MyBase.Init()
        ' Program volume runs 0..79; ZoneVolume maps it onto the device's inverted 0..78 scale.
        VolumeRangeMin = 0
        VolumeRangeMax = 79
        VolumeRangeStep = 1
        EQRangeMin = -8
        EQRangeMax = 8
        EQRangeStep = 1
        ' The gain range has zero width, so 0 is its only valid value.
        GainRangeMin = 0
        GainRangeMax = 0
        GainRangeStep = 1
        ' Queues the *VER query so that its reply fills Version soon after start-up.
        SysGetVersion()
    End Sub

#End Region

#Region "Public Shared"

    Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
        Get
            Return 6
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

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Acts only on program-originated changes after initialization, so values written from device
    ''' replies with ChangedByEnum.Device are never sent back out as commands. Value arrives as a
    ''' string and is converted implicitly to the Boolean or Integer each command method takes.
    ''' </summary>
    Public Overrides Sub ChangeProperty(ByVal Zone As Integer, ByVal Prop As String, ByVal Value As String, ByVal By As ChangedByEnum)

        If Initialized And By = ChangedByEnum.Program Then
            Select Case Prop

                Case "All Off"
                    ZonesAllOff()

                Case "All On"
                    Dim i As Integer
                    For i = 0 To NumberOfZones.Value - 1
                        ZonePower(i, True)
                        ' Pauses 200 ms per zone, so powering six zones blocks the caller for
                        ' about 1.2 s.
                        Threading.Thread.Sleep(200)
                    Next

                Case "All Mute"
                    ZonesAllMute(Value)

                ' Balance has no device command and is accepted without effect.
                Case "Balance"

                Case "Bass"
                    ZoneBass(Zone, Value)

                Case "Group On"
                    GroupOn(Zone)

                Case "Group Off"
                    GroupOff(Zone)

                Case "Input Source"
                    Connect(Value, Zone, AVFlags.AudioAndVideo)

                Case "Lock"
                    ZoneLock(Zone, Value)

                Case "Power"
                    ZonePower(Zone, Value)

                Case "Toggle Mute"
                    ' Sends the opposite of the mute state last recorded for the zone, so the
                    ' toggle relies on that state matching the device.
                    If Zones(Zone).Mute.Value Then
                        ZoneMute(Zone, False)
                    Else
                        ZoneMute(Zone, True)
                    End If


                Case "Treble"
                    ZoneTreble(Zone, Value)

                Case "VersionInfo"
                    SysGetVersion()

                Case "Volume"
                    ZoneVolume(Zone, Value)

                Case "Volume Reset"
                    ZoneResetVolume(Zone, Value)

                Case Else
            End Select
        End If
    End Sub

#End Region

#Region "Command Functions"

    ''' <summary>
    ''' Every command is plain ASCII text queued with its full byte length; nothing is written to
    ''' the port here.
    ''' </summary>
    Sub QueueCommand(ByVal command As String)
        Dim Cmd As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
        EnqueueMessage(New QueueElement(Cmd, Cmd.Length, True))
    End Sub

    Sub SysGetVersion()
        QueueCommand("*VER" + vbCr)
    End Sub

    Sub ZonesAllMute(ByVal muteOn As Boolean)
        If muteOn Then
            QueueCommand("*ALLMON" + vbCr)
        Else
            QueueCommand("*ALLMOFF" + vbCr)
        End If
    End Sub

    Sub ZonesAllOff()
        QueueCommand("*ALLOFF" + vbCr)
    End Sub

    Sub ZoneStatus(ByVal zoneID As Integer)
        ' Queues two status queries for one zone; the '#Znn' replies are parsed by
        ' ProcessZoneResponse.
        QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "CONSR" + vbCr)
        QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "SETSR" + vbCr)
    End Sub

    Sub ZonePower(ByVal ZoneID As Integer, ByVal Power As Boolean)
        If Power Then
            QueueCommand("*Z" + PadNumber(ZoneID + 1, 2) + "ON" + vbCr)
        Else
            QueueCommand("*Z" + PadNumber(ZoneID + 1, 2) + "OFF" + vbCr)
        End If
    End Sub

    Sub ZoneSource(ByVal zoneID As Integer, ByVal sourceID As Integer)
        ' The source number is written without padding, e.g. zone 0 with source 2 gives "*Z01SRC3"
        ' followed by CR.
        QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "SRC" + CStr(sourceID + 1) + vbCr)
    End Sub

    ''' <summary>
    ''' Volume 0 mutes instead of setting a level. Other values are inverted as 78 - volume and
    ''' clamped to 0..78, e.g. 30 gives VOL48, and the maximum of 79 gives -1, which is clamped to
    ''' VOL00.
    ''' </summary>
    Sub ZoneVolume(ByVal zoneID As Integer, ByVal volume As Integer)
        Dim newVolume As Integer
        If volume = 0 Then
            ZoneMute(zoneID, True)
        Else
            newVolume = 78 - volume
            If newVolume < 0 Then
                newVolume = 0
            ElseIf newVolume > 78 Then
                newVolume = 78
            End If
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "VOL" + PadNumber(newVolume, 2) + vbCr)
        End If
    End Sub

    Sub ZoneVolumeIncrement(ByVal zoneID As Integer)
        QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "VOL+" + vbCr)
    End Sub

    Sub ZoneVolumeDecrement(ByVal zoneID As Integer)
        QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "VOL-" + vbCr)
    End Sub

    Sub ZoneMute(ByVal zoneID As Integer, ByVal muteOn As Boolean)
        If muteOn Then
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "MTON" + vbCr)
        Else
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "MTOFF" + vbCr)
        End If
    End Sub

    Sub ZoneLock(ByVal zoneID As Integer, ByVal lock As Boolean)
        If lock Then
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "LKON" + vbCr)
        Else
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "LKOFF" + vbCr)
        End If
    End Sub

    Sub ZoneBass(ByVal zoneID As Integer, ByVal bass As Integer)
        ' The branch picks the sign and the magnitude is padded to two digits: -3 gives "BASS-03"
        ' and 0 gives "BASS+00".
        If bass >= 0 Then
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "BASS+" + PadNumber(bass, 2) + vbCr)
        Else
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "BASS-" + PadNumber(0 - bass, 2) + vbCr)
        End If
    End Sub

    Sub ZoneTreble(ByVal zoneID As Integer, ByVal treble As Integer)
        ' Same sign handling as ZoneBass, e.g. 5 gives "TREB+05" and -2 gives "TREB-02".
        If treble >= 0 Then
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "TREB+" + PadNumber(treble, 2) + vbCr)
        Else
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "TREB-" + PadNumber(0 - treble, 2) + vbCr)
        End If
    End Sub

    Sub ZoneResetVolume(ByVal zoneID As Integer, ByVal resetVol As Boolean)
        If resetVol Then
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "VRSTON" + vbCr)
        Else
            QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "VRSTOFF" + vbCr)
        End If
    End Sub

    Sub GroupOn(ByVal zoneID As Integer)
        QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "GRPON" + vbCr)
    End Sub

    Sub GroupOff(ByVal zoneID As Integer)
        QueueCommand("*Z" + PadNumber(zoneID + 1, 2) + "GRPOFF" + vbCr)
    End Sub

    ''' <summary>
    ''' A refresh only queues the two status queries; the zone values change later, when the replies
    ''' are parsed.
    ''' </summary>
    Public Overrides Sub RefreshZoneInformation(ByVal zoneID As Integer)
        ZoneStatus(zoneID)
    End Sub

#End Region

#Region "NUVO Specific Functions"


    ''' <summary>
    ''' Left-pads with zeros up to NumDecimals characters. 3 with width 2 gives "03"; 12 stays "12"
    ''' because the loop starts at the current length. Longer values are never truncated, and a
    ''' minus sign counts toward the width.
    ''' </summary>
    Function PadNumber(ByVal value As Integer, ByVal NumDecimals As Integer) As String
        Dim ResultString As String = CStr(value)
        For valueDecimals As Integer = ResultString.Length To (NumDecimals - 1)
            ResultString = "0" + ResultString
        Next

        Return ResultString
    End Function

#End Region

#Region "Queue Functions"

    ''' <summary>
    ''' Holding the queue's SyncRoot keeps enqueues from different threads from interleaving with
    ''' any code that takes the same lock to dequeue.
    ''' </summary>
    Public Sub EnqueueMessage(ByVal elem As QueueElement)
        SyncLock SendMessageQueue.SyncRoot
            SendMessageQueue.Enqueue(elem)
        End SyncLock
    End Sub

#End Region

    Public Overrides Function CreateSource(ByVal Parent As BaseDevice) As AVSource
        Return New AVSource(Parent)
    End Function

    ''' <summary>
    ''' Zones must be NUVOZone instances because ProcessZoneResponse casts each zone to that type.
    ''' </summary>
    Public Overrides Function CreateZone(ByVal Parent As BaseDevice) As AVZone
        Return New NUVOZone(Parent)
    End Function

    ''' <summary>
    ''' The flags are ignored; a connection is only a source selection for the zone.
    ''' </summary>
    Public Overrides Sub MakeConnection(ByVal source As Integer, ByVal zone As Integer, ByVal flags As AVFlags)
        ZoneSource(zone, source)
    End Sub

    Public Overrides Sub ProcessRxByte(ByVal RxByte As Byte)
        ' Static locals keep the partial frame between calls, which arrive one byte at a time. The
        ' buffer holds 101 bytes; a longer frame throws, and the Catch below logs it.
        Static Message(100) As Byte, MessageSize As New Integer

        Try
            Select Case RxByte
                Case StartOfMessage
                    ' A '#' always restarts the frame and drops any unfinished one.
                    MessageSize = 0
                    Message(MessageSize) = RxByte
                    MessageSize += 1

                Case EndOfMessageLF
                    ' Do Nothing

                Case EndOfMessageCR
                    ' Enqueue the message
                    SyncLock ReceiveMessageQueue.SyncRoot
                        ' The frame is queued together with its length; it includes the '#' but
                        ' not the CR, so the text reads e.g. "#ALLOFF".
                        ReceiveMessageQueue.Enqueue(New QueueElement(Message, MessageSize, False))
                    End SyncLock

                Case Else
                    ' A size of zero means no '#' has been seen yet, so stray bytes are dropped.
                    If MessageSize <> 0 Then
                        Message(MessageSize) = RxByte
                        MessageSize += 1
                    End If
            End Select

        Catch ex As Exception
            Globals.Log(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Exact whole-message matches handle the system-wide replies first; any other message is
    ''' routed by the byte that follows '#'.
    ''' </summary>
    Public Overrides Sub ProcessRxMessage(ByVal Message() As Byte, ByVal MessageSize As Integer, ByVal ID As Integer)
        Dim messageString As String = System.Text.Encoding.ASCII.GetString(Message, 0, MessageSize)
        Dim i, j, k As Integer

        Try
            Select Case messageString
                ' A plain acknowledgement needs no state change.
                Case "#OK"
                ' Sys Pwr On / Off
                Case "#ALLMON"
                    ' Copies the broadcast reply into every configured zone as a device change.
                    For i = 0 To NumberOfZones.Value - 1
                        Zones(i).Mute.SetValue(ChangedByEnum.Device) = True
                    Next

                Case "#ALLMOFF"
                    For j = 0 To NumberOfZones.Value - 1
                        Zones(j).Mute.SetValue(ChangedByEnum.Device) = False
                    Next

                Case "#ALLOFF"
                    For k = 0 To NumberOfZones.Value - 1
                        Zones(k).Power.SetValue(ChangedByEnum.Device) = False
                    Next

                ' The volume-step broadcasts and ALLHLD are recognized but change nothing.
                Case "#ALLV+"

                Case "#ALLV-"

                Case "ALLHLD"

                Case Else
                    ' E replies are ignored. O replies become Version with the leading '#' and the
                    ' final character removed. Z replies go to ProcessZoneResponse, and anything
                    ' else is logged.
                    Select Case Message(1)
                        Case Asc("E")
                            ' *** Error Response

                        Case Asc("O")
                            ' *** Version Response
                            Version.SetValue(ChangedByEnum.Device) = messageString.Substring(1, messageString.Length - 2)
                            Globals.Log("Received from Essentia or Simplese: " & messageString)

                        Case Asc("Z")
                            ' *** Z Response
                            ProcessZoneResponse(messageString)

                        Case Else
                            ' *** Unexpected message
                            Globals.Log(System.Diagnostics.TraceEventType.Information, Globals.AppEventEnum.AE_Information, "Received unhandled message from Essentia or Simplese: " & messageString)
                    End Select
            End Select
        Catch
            ' Any exception from the handlers above, such as a failed conversion, is logged in the
            ' same way as an unknown message.
            Globals.Log(System.Diagnostics.TraceEventType.Information, Globals.AppEventEnum.AE_Information, "Received unhandled message from Essentia or Simplese: " & messageString)
        End Try
    End Sub

    ''' <summary>
    ''' Parses one zone reply made of comma-separated fields, each led by a two-letter code, into
    ''' the matching zone properties.
    ''' </summary>
    Public Sub ProcessZoneResponse(ByVal message As String)
        ' '"#Z01MT0"p0/r
        Dim i As Integer, responses() As String, ZoneID As Integer
        Try
            ' Characters 2 and 3 hold the one-based zone number, so "#Z01..." gives zone 0. A
            ' non-numeric or out-of-range zone throws and is logged by the Catch.
            ZoneID = CInt(message.Substring(2, 2)) - 1

            responses = message.Split(New Char() {","c})

            ' The "#Znn" prefix is stripped so the first field starts with its two-letter code like
            ' the rest; Split always gives at least one field.
            responses(0) = responses(0).Substring(4)

            With DirectCast(Zones(ZoneID), NUVOZone)
                ' Fields are applied in order, and codes not listed below are skipped.
                For i = 0 To responses.Length - 1
                    Select Case responses(i).Substring(0, 2)
                        Case "BA" ' *** Bass
                            ' The sign is at index 4 and the digits start at index 5, the same
                            ' layout ZoneBass sends, e.g. "BASS-03" gives -3.
                            If responses(i).Chars(4) = "-" Then
                                .Bass.SetValue(ChangedByEnum.Device) = -CInt(responses(i).Substring(5))
                            Else
                                .Bass.SetValue(ChangedByEnum.Device) = CInt(responses(i).Substring(5))
                            End If

                        Case "GR" ' *** Group Response
                            ' A group field ends the loop, so fields after it in the same reply
                            ' are not applied.
                            Exit For

                        Case "LK" ' *** Lock Response
                            If responses(i).Chars(4) = "N"c Then
                                .Lock.SetValue(ChangedByEnum.Device) = True
                            Else
                                .Lock.SetValue(ChangedByEnum.Device) = False
                            End If

                        Case "OR" ' *** Party Mode Response
                            ' As with GR, fields after a party mode field are not applied.
                            Exit For

                        Case "PW" ' *** Power Response 
                            ' Index 4 tells on from off, e.g. "PWRON" has N there while "PWROFF"
                            ' has F.
                            If responses(i).Chars(4) = "N"c Then
                                .Power.SetValue(ChangedByEnum.Device) = True
                            Else
                                .Power.SetValue(ChangedByEnum.Device) = False
                            End If

                        Case "SR" ' *** Source Response
                            ' The digits after the three-letter code are the one-based source, so
                            ' "SRC3" gives source 2, the reverse of ZoneSource.
                            .Source.SetValue(ChangedByEnum.Device) = CInt(responses(i).Substring(3)) - 1

                        Case "TR" ' *** Treble Response
                            If responses(i).Chars(4) = "-" Then
                                .Treble.SetValue(ChangedByEnum.Device) = -CInt(responses(i).Substring(5))
                            Else
                                .Treble.SetValue(ChangedByEnum.Device) = CInt(responses(i).Substring(5))
                            End If

                        Case "VH" ' *** Volume Response

                        Case "VO" ' *** Volume Level Response
                            ' Inverts the device level with the same 78 - n rule that ZoneVolume
                            ' uses when sending.
                            .Volume.SetValue(ChangedByEnum.Device) = 78 - CInt(responses(i).Substring(4))

                        Case "VR" ' *** Volume Control Response
                            ' Only '1' at index 4 counts as enabled; any other character clears
                            ' VolumeReset.
                            If responses(i).Chars(4) = "1"c Then
                                .VolumeReset.SetValue(ChangedByEnum.Device) = True
                            Else
                                .VolumeReset.SetValue(ChangedByEnum.Device) = False
                            End If
                    End Select
                Next
            End With

        Catch
            ' Fields too short for Substring or Chars throw and land here; fields applied before
            ' the failure keep their new values.
            Globals.Log("Unexpected message from Essentia or Simplese controller: " & message)
        End Try
    End Sub

    ''' <summary>
    ''' Keypad text, digits and buttons are accepted but send nothing to this matrix.
    ''' </summary>
    Public Overrides Sub DisplayKeypadMessage(ByVal source As Integer, ByVal Message As String, ByVal DisplayLineNumber As Integer)

    End Sub

    Public Overrides Sub SendKeypadDigit(ByVal zone As Integer, ByVal digit As Integer)

    End Sub

    Public Overrides Sub SendKeypadMessage(ByVal zone As Integer, ByVal key As Global.Remote.AVKeypadButtons)

    End Sub

End Class
End Namespace
