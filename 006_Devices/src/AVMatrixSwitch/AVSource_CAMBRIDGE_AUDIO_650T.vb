' Drives a serial tuner over an ASCII protocol. Each command is built as '#', a one-digit group, a
' comma, a two-digit number, a comma, optional text data and a carriage return, then queued with
' EnqueueMessage. IsStartOfMessage, IsEndOfMessage and MaxMessageSize describe how replies are
' framed: they start with '#', end with a carriage return and hold at most 39 bytes.
' ProcessRxMessage reads the group and number of a reply from fixed byte positions and updates the
' band, the power state or SoftwareVersion. The tuner-control overrides turn band, power, step and
' preset requests into SendCommand calls.
Imports Remote
Imports Devices.BaseObjects
Imports ApplicationGlobals.Globals

Namespace AVMatrixSwitch
Public Class AVSource_CAMBRIDGE_AUDIO_650T
    Inherits AVSource_Tuner_RS232

    ''' <summary>
    ''' Set from the group 4, number 9 reply in ProcessRxMessage; it is not read anywhere in this
    ''' class.
    ''' </summary>
    Private SoftwareVersion As String

#Region "Serial Message Processing"
    ''' <summary>
    ''' Used as the upper bound of the send buffer, so SendCommand's array holds 40 bytes (indices 0
    ''' to 39).
    ''' </summary>
    Private Const MAX_PACKET_SIZE As Integer = 39

    Private Const PACKET_HEADER_BYTE As Byte = &H23 '#
    Private Const PACKET_FOOTER_BYTE As Byte = &HD '\r

    Private Const AsciiComma As Byte = 44
    Private Const AsciiZero As Byte = 48

    ''' <summary>
    ''' Writes Cmd as ASCII decimal digits starting at Index. Two-digit output puts tens at Index
    ''' and units at Index+1, so 7 becomes "07" and 12 becomes "12". It only works for 0 to 99, and
    ''' any NumberBytes other than 1 or 2 writes nothing.
    ''' </summary>
    Private Sub SetCommandBytes(ByVal CmdPacket() As Byte, ByVal Cmd As Integer, ByVal NumberBytes As Integer, ByVal Index As Integer)
        Select Case NumberBytes
            Case 1
                SetCommandByte(CmdPacket, Cmd, Index)
            Case 2
                SetCommandByte(CmdPacket, (Cmd Mod 10), Index + 1)
                If Cmd >= 10 Then
                    SetCommandByte(CmdPacket, (Cmd \ 10), Index)
                Else
                    SetCommandByte(CmdPacket, 0, Index)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Converts a value from 0 to 9 into its ASCII digit by adding '0'. Values that push the sum
    ''' past 255 make CByte throw.
    ''' </summary>
    Private Sub SetCommandByte(ByVal CmdPacket() As Byte, ByVal Cmd As Integer, ByVal Index As Integer)
        CmdPacket(Index) = CByte(AsciiZero + Cmd)
    End Sub
    ''' <summary>
    ''' Example: group 1, number 4, data "1" builds "#1,04,1" plus CR, 8 bytes in all. The data
    ''' starts at index 6 and the footer follows it, so data longer than 33 characters would index
    ''' past the 40-byte buffer.
    ''' </summary>
    Friend Sub SendCommand(ByVal cmdGroup As CA650TCommandEnum, ByVal cmdNumber As Integer, ByVal cmdData As String)
        Dim msg(MAX_PACKET_SIZE) As Byte
        Dim msgLength As Integer
        Dim idx As Integer
        Dim msgData() As Byte

        msg(0) = PACKET_HEADER_BYTE 'header
        SetCommandByte(msg, cmdGroup, 1)
        msg(2) = AsciiComma 'commas
        SetCommandBytes(msg, cmdNumber, 2, 3)
        msg(5) = AsciiComma 'commas
        ' With no data the packet is just the 7-byte header plus the footer. msgLength makes sure
        ' only the bytes that were filled are queued, not the whole buffer.
        If Not cmdData Is Nothing Then
            msgData = System.Text.Encoding.ASCII.GetBytes(cmdData) 'command data
            For idx = 0 To cmdData.Length - 1
                msg(6 + idx) = msgData(idx)
            Next
            msg(6 + cmdData.Length) = PACKET_FOOTER_BYTE
            msgLength = 7 + cmdData.Length
        Else
            msg(6) = PACKET_FOOTER_BYTE
            msgLength = 7
        End If


        EnqueueMessage(New QueueElement(msg, msgLength, True))
    End Sub
    ''' <summary>
    ''' Any exception here is caught and logged, with the whole message as ASCII text. That includes
    ''' a byte below '0' making the Byte subtraction overflow, and a reply shorter than the indexes
    ''' read below.
    ''' </summary>
    Public Overrides Sub ProcessRxMessage(ByVal Message() As Byte, ByVal size As Integer, ByVal ID As Integer)
        Dim cmdGroup, cmdNumber, cmdData As Integer
        Try
            '# PAA,PP,AAA \r
            'TR = terminal return
            '    P Indicates Products
            '        N=exclude command from Terminal return
            '            PN = Null return
            '            PM = Match return

            '(return Y or N)
            '        Y=include command in Terminal return
            '            PY = Power – STR
            '            PA = Power – PRE-AMP

            '(Default is N so users will not normally see the command acknowledgement they have sent)
            '    AA is a 2-digit decimal (integer) number in the range 01 to 99 and represents a specific command function. See table 1.0.
            '        PP is a 2-digit decimal (integer) number in the range 01 to 99 and represents augment or select numbers. See tables 2.0 & 3.0.
            '    AAA is a three digit message where any digit can be populated with 0-9 or a-z (lower case only). This represents augment or select numbers

            cmdGroup = CByte(Message(1) - AsciiZero)
            ' Bytes 3 and 4 are the tens and units digits. For example "#4,09," gives group 4,
            ' number 9.
            cmdNumber = CByte(Message(3) - AsciiZero) * 10 + CByte(Message(4) - AsciiZero)

            Select Case cmdGroup
                Case 4
                    '# PNAA,PP \r
                    Select Case cmdNumber
                        Case 4
                            ' The digit at byte 6 uses the same codes that SetTunerBand sends: 0
                            ' is FM, 1 is AM, 2 is Sirius. Any other digit leaves the band
                            ' unchanged.
                            Select Case CByte(Message(6) - AsciiZero)
                                Case 0
                                    StationBand.Value = MediaItemTypeEnum.FM
                                Case 1
                                    StationBand.Value = MediaItemTypeEnum.AM
                                Case 2
                                    StationBand.Value = MediaItemTypeEnum.Sirius
                            End Select
                        Case 9
                            ' Takes everything from byte 6 up to the last byte, leaving that last
                            ' byte out. The numbered cases below that have no body are recognised
                            ' but ignored.
                            SoftwareVersion = System.Text.Encoding.ASCII.GetString(Message, 6, size - 7)
                        Case 6
                        Case 1
                            ' Only an ASCII '0' means off; any other data byte counts as on. This
                            ' matches the "0"/"1" data sent by SetTunerPower.
                            If Message(6) = AsciiZero Then
                                Power(ChangedByEnum.Device) = False
                            Else
                                Power(ChangedByEnum.Device) = True
                            End If
                        Case 5
                        Case 8
                        Case 7
                        Case 3
                        Case 2
                    End Select
                Case 5
                    '# PNNAA,PP \r
                    Select Case cmdNumber
                        Case 2
                        Case 1
                        Case 3
                        Case 6
                        Case 4
                        Case 5
                    End Select
                Case 6
                    '# PNNAA,PP \r
                    Select Case cmdNumber
                        Case 1
                        Case 2
                        Case 4
                        Case 3
                        Case 5
                    End Select
                Case 7
                    '# PNNAA,PP \r
                    Select Case cmdNumber
                        Case 4
                        Case 1
                        Case 2
                        Case 3
                    End Select
            End Select
        Catch ex As Exception
            Log("Exception in ProcessRxMessage: Msg = " + System.Text.Encoding.ASCII.GetString(Message, 0, size))
        End Try
    End Sub

#End Region

#Region "Module Overrides"
    Public Sub New(ByVal Parent As BaseObject)
        ' The instance count is appended to the second name so that each tuner object gets a
        ' distinct identifier.
        MyBase.New(Parent, "Cambridge Audio 650T", "Cambridge Audio 650T" & AVSource.InstanceCount)
        ''' Put any constructor specific logic here for this module.
        TunerTypesConfigured = MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM
        TunerControls = TunerCapabilitiesEnum.PowerOnOff Or TunerCapabilitiesEnum.DirectTuneAMFM Or TunerCapabilitiesEnum.LookBack Or TunerCapabilitiesEnum.LookBack Or TunerCapabilitiesEnum.SelectPresets Or TunerCapabilitiesEnum.[Step] Or TunerCapabilitiesEnum.[Step] Or TunerCapabilitiesEnum.Bands Or TunerCapabilitiesEnum.TunerStatus
        BaudRate.Value = 9600
    End Sub
    Public Overrides Sub Init()
        ' The Initialized guard makes sure the base setup and the status queries run only once,
        ' even if Init is called again.
        If Not Me.Initialized Then
            MyBase.Init()
            GetTunerStatus()
        End If
    End Sub
    Public Overrides Sub Close()
        MyBase.Close()
        ''' Put any closing of the RX thread or socket in its derived implementation
    End Sub

#End Region

#Region "Module Specific Interface Commands"
    ''' <summary>
    ''' Queues six queries one after another. Their replies come back later, one at a time, through
    ''' ProcessRxMessage.
    ''' </summary>
    Public Overrides Sub GetTunerStatus()
        SendCommand(CA650TCommandEnum.AMFMCommand, 4, Nothing) 'request tuner band mode
        SendCommand(CA650TCommandEnum.AMFMCommand, 5, Nothing) 'request tuner frequency
        SendCommand(CA650TCommandEnum.AMFMCommand, 6, Nothing) 'request station name
        SendCommand(CA650TCommandEnum.DABCommand, 4, Nothing) 'request station artist
        SendCommand(CA650TCommandEnum.DABCommand, 3, Nothing) 'request tuner title
        SendCommand(CA650TCommandEnum.DABCommand, 5, Nothing) 'request tuner category
    End Sub
    Public Overrides Sub ProgramPreset(ByVal BankID As Integer, ByVal PresetID As Integer)
    End Sub
    Public Overrides Sub TunerStep(ByVal up As Boolean)
        If up Then
            SendCommand(CA650TCommandEnum.GeneralCommand, 2, Nothing) 'up a channel/step one
        Else
            SendCommand(CA650TCommandEnum.GeneralCommand, 3, Nothing) 'down a channel/step one
        End If
    End Sub
    Public Overrides Sub TuneToPreset(ByVal BankID As Integer, ByVal PresetID As Integer)
        ' PresetID is converted implicitly to the command's text data, so preset 5 is sent as the
        ' data "5".
        SendCommand(CA650TCommandEnum.GeneralCommand, 6, PresetID)
    End Sub
    ''' <summary>
    ''' Keeps only the digits, cut to padSize and padded on the left with zeros. If there is a dot
    ''' with fewer than two characters after it, "0" is appended first. For example, "88.1" becomes
    ''' "88.10", then "8810", then "08810" with padSize 5.
    ''' </summary>
    Public Function TrimAndPadStation(ByVal station As String, ByVal padSize As Integer) As String
        Dim idx As Integer = station.IndexOf("."c)
        If idx <> -1 Then
            ' True when one or no characters follow the dot. "101.1" (length 5, dot at 3) gets a
            ' "0", while "101.15" does not.
            If station.Length <= idx + 2 Then
                station = station & "0"
            End If
        End If

        If Not station Is Nothing Then
            Dim daBuffer() As Char = New Char(Math.Max(station.Length, padSize)) {}

            Dim ub As Integer
            Dim x As Integer
            Dim result As String
            For x = 0 To station.Length - 1
                If Char.IsDigit(station.Chars(x)) Then
                    daBuffer(ub) = station.Chars(x)
                    ub = ub + 1
                End If
            Next
            ' If there are more digits than padSize, only the first padSize digits are kept.
            result = New String(daBuffer, 0, Math.Min(padSize, ub))

            ' This runs only when fewer than padSize digits were found. Each missing digit adds
            ' one leading zero.
            For x = ub To padSize - 1
                result = "0" & result
            Next

            Return result
        Else
            Return Nothing
        End If
    End Function
    Public Overrides Sub TuneToStation(ByVal station As String)
    End Sub
    Public Overrides Sub TuneToStation(ByVal station As String, ByVal mode As TunerModeTypes)
        TuneToStation(station)
    End Sub
    Public Overrides Sub SetTunerBand(ByVal band As Remote.MediaItemTypeEnum)
        ' Bands other than AM, FM and Sirius send nothing.
        Select Case band
            Case MediaItemTypeEnum.AM
                SendCommand(CA650TCommandEnum.GeneralCommand, 4, "1")
            Case MediaItemTypeEnum.FM
                SendCommand(CA650TCommandEnum.GeneralCommand, 4, "0")
            Case MediaItemTypeEnum.Sirius
                SendCommand(CA650TCommandEnum.GeneralCommand, 4, "2")
        End Select
    End Sub

    Public Overrides Sub SetTunerMode(ByVal mode As TunerModeTypes)
    End Sub
    Public Overrides Sub SetTunerPower(ByVal power As Boolean)
        If power Then
            SendCommand(CA650TCommandEnum.GeneralCommand, 1, "1")
        Else
            SendCommand(CA650TCommandEnum.GeneralCommand, 1, "0")
        End If
    End Sub
    Public Overrides Sub TunerScan(ByVal Start As Boolean)
    End Sub
    Public Overrides Sub TunerSeek(ByVal up As Boolean)
    End Sub
#End Region

#Region "Message Infrastructure for Specific Types of AV Devices with serial Rx"
    Public Overrides Function IsEndOfMessage(ByVal RxByte As Byte, ByVal Message() As Byte, ByVal Size As Byte) As Boolean
        ' A carriage return closes the frame, which is the same byte SendCommand uses as its
        ' footer.
        If RxByte = PACKET_FOOTER_BYTE Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function IsStartOfMessage(ByVal RxByte As Byte) As Boolean
        If RxByte = PACKET_HEADER_BYTE Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function MaxMessageSize() As Integer
        Return MAX_PACKET_SIZE
    End Function

#End Region

End Class
End Namespace
