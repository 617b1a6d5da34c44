Imports Remote
Imports Devices.BaseObjects
Imports RadioLibrary.Radio
Imports System.Timers
Imports ApplicationGlobals.Globals

Namespace AVMatrixSwitch
''' <summary>
''' Onkyo T-4555 driver. Commands are ASCII "!", a unit digit, a three-letter code and data, then
''' CR. Replies use the same three-letter codes and end with EOF.
''' </summary>
Public Class AVSource_ONKYO_T4555
    Inherits AVSource_Tuner_RS232

    Public OnkyoReceiver As PropertyBoolean
    Private SiriusLock As Boolean
    Private DABMultiplexID As String
    Private DABMultiplexName As String
    Private DABBitRateAndStereo As String
    Private DABBitErrorRate As String

    Private HDRadioChannelProgram As Integer
    Private HDRadioChannelProgramMask As Integer
    Private HDBlendMode As String
    Private IsHDStation As Boolean

    Private WithEvents DelayedGetTunerStatus As System.Timers.Timer

    ' These should be defined to equal the serial protocol being written to pad buffers correctly and such.
    Private Const StartOfMessage As Integer = &H21 '!
    Private Const EndOfMessage As Integer = &H1A 'EOF
    Private Const MaximumMessageSize As Integer = 256
    Public Sub New(ByVal Parent As BaseObject)
        MyBase.New(Parent, "ONKYO T-4555 Tuner", "Onkyo T-4555 Tuner" & AVSource.InstanceCount)
        ''' Put any constructor specific logic here for this module.
        OnkyoReceiver = New PropertyBoolean(Me, "Receiver", False, ReadWritePropertyEnum.ReadWriteProperty)
        ' Ten-second timer that triggers the first status query.
        DelayedGetTunerStatus = New System.Timers.Timer(10000)

        BaudRate.Value = 9600
        TunerTypesConfigured = MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM
        TunerControls = TunerCapabilitiesEnum.PowerOnOff Or TunerCapabilitiesEnum.DirectTuneAMFM Or TunerCapabilitiesEnum.SelectPresets Or TunerCapabilitiesEnum.[Step] Or TunerCapabilitiesEnum.[Step] Or TunerCapabilitiesEnum.Bands Or TunerCapabilitiesEnum.TunerStatus Or TunerCapabilitiesEnum.SavePresets Or TunerCapabilitiesEnum.SelectPresets Or TunerCapabilitiesEnum.SelectPresets
    End Sub
    Public Overrides Sub Init()
        If Not Me.Initialized Then
            MyBase.Init()
            ' One-shot: status is polled once after the first Init, not repeatedly. Elapsed runs
            ' on a thread-pool thread, not the UI thread.
            DelayedGetTunerStatus.AutoReset = False
            DelayedGetTunerStatus.Start()
        End If
    End Sub
    Private Sub DelayedGetTunerStatus_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles DelayedGetTunerStatus.Elapsed
        GetTunerStatus()
    End Sub

    Friend Sub SendCommand(ByVal command As String)
        Dim msg() As Byte
        ' The second character of the prefix follows the Receiver property. ProcessRxMessage
        ' accepts replies with either prefix.
        If OnkyoReceiver.Value Then
            ' Commands end with a carriage return, while replies are framed by '!' and the EOF
            ' byte (&H1A).
            msg = System.Text.Encoding.ASCII.GetBytes("!1" + command + vbCr)
        Else
            msg = System.Text.Encoding.ASCII.GetBytes("!6" + command + vbCr)
        End If
        EnqueueMessage(New QueueElement(msg, msg.Length, True))
    End Sub
    ''' <summary>
    ''' Every reply is logged before parsing. Any parse failure is caught and logged with both the
    ''' raw bytes and the trimmed string.
    ''' </summary>
    Public Overrides Sub ProcessRxMessage(ByVal Message() As Byte, ByVal size As Integer, ByVal ID As Integer)
        Dim str As String = Nothing
        Dim Cmd As String
        Dim Data As String
        Dim temp As Integer
        Dim Station As RadioStation
        Try
            str = System.Text.Encoding.ASCII.GetString(Message, 0, size)
            Log(str)
            If str.StartsWith("!6") Or str.StartsWith("!1") Then
                ' Drops the two-byte "!1"/"!6" prefix and the final character, so the last byte
                ' received is assumed to be a trailing terminator. For example, "!1TUN08790" plus
                ' one trailing byte becomes "TUN08790", giving Cmd "TUN" and Data "08790". A reply
                ' shorter than five characters throws, and the catch below logs it.
                str = str.Substring(2, str.Length - 3)
                Cmd = str.Substring(0, 3)
                Data = str.Substring(3)
                Select Case Cmd
                    Case "PWR"
                        ' Data such as "01" is read as 1 (on). Any other number means off.
                        If CInt(Data) = 1 Then
                            Power(ChangedByEnum.Device) = True
                        Else
                            Power(ChangedByEnum.Device) = False
                        End If
                    Case "SLI"
                        ' A band change means the current station is no longer a known preset, so
                        ' the preset IDs are cleared before the band is updated.
                        StationPresetBankID.Value = 0
                        StationPresetID.Value = 0
                        temp = CInt(Data)
                        Select Case temp
                            ' The reply carries the decimal digits the command sent, and CInt
                            ' reads them as decimal. So &H18 is 24 (FM), &H19 is 25 (AM), &H1F is
                            ' 31, &H20 is 32 and &H21 is 33, matching SetTunerBand. Codes not
                            ' listed leave the band unchanged.
                            Case &H18
                                StationBand(ChangedByEnum.Device) = MediaItemTypeEnum.FM
                            Case &H19
                                StationBand(ChangedByEnum.Device) = MediaItemTypeEnum.AM
                            Case &H1F
                                StationBand(ChangedByEnum.Device) = MediaItemTypeEnum.Other
                            Case &H20
                                StationBand(ChangedByEnum.Device) = MediaItemTypeEnum.DAB
                            Case &H21
                                StationBand(ChangedByEnum.Device) = MediaItemTypeEnum.Sirius
                        End Select
                    Case "PRS" 'preset station
                        If Not glbRadioDB Is Nothing Then
                            ' The preset record is built from the station properties currently
                            ' shown, not from data in this reply. The bank is always 1, and the
                            ' preset IDs are only set when glbRadioDB exists.
                            Station = New RadioStation()
                            With Station
                                .RadioType = StationBand.Value
                                .Setting = StationSetting.Value
                                .Description = StationDescription.Value
                                .PresetBankID = 1
                                ' The preset number arrives as hex, e.g. "0A" is preset 10.
                                ' TuneToPreset sends it in the same form.
                                .PresetID = GetIntFromHex(Data)
                                .Category = StationCategory.Value
                                StationPresetBankID.Value = .PresetBankID
                                StationPresetID.Value = .PresetID
                            End With
                            glbRadioDB.NotifyTunerPreset(Station)
                        End If
                    Case "TUN"
                        If StationBand.Value = MediaItemTypeEnum.FM Then
                            ' FM frequencies come as five digits with two implied decimals, e.g.
                            ' "08790" becomes "087.90" and then "87.90" after TrimStart. This
                            ' relies on StationBand already holding FM, so the SLI reply must be
                            ' processed before the TUN reply.
                            InitTunerSettings((Data.Substring(0, 3) + "." + Data.Substring(3, 2)).TrimStart("0"), MediaItemTypeEnum.FM)
                        Else
                            ' Other bands use the digits as they are, minus leading zeros, e.g. AM
                            ' "00810" becomes "810".
                            InitTunerSettings(Data.TrimStart("0"), StationBand.Value)
                        End If
                    Case "HAT", "XAT", "SAT" 'sirius song title, xm station category code, dab radio artist name
                        StationArtist.Value = Data
                    Case "HCN"
                    Case "XCN", "SCN", "DSN"  'sirius (station name?), xm Channel Name, dab (station name), hd radio (artist?)
                        StationDescription.Value = Data
                    Case "HTI", "XTI", "STI" 'sirius & xm Text Information, dab (song title)
                        StationTitle.Value = Data
                    Case "HDS" 'Sirius Info Display
                        '01: Display “Sirius Info” 
                        '02: Display “XM Info” 
                        '03: Display “Preview Info” 
                        '04: Display “Artist name” 
                        '05: Display “Song Title” 
                        '06: Display “ARTIST NAME” 
                        '07: Display “SONG TITLE” 
                        '08: Display “NO INFORMATION” 
                        '09: Display the Satellite name 
                        '10: Display “CHANNEL TRAFFIC INFO” 
                    Case "HPR"
                        HDRadioChannelProgram = CInt(Data)
                    Case "HBL"
                        ' Numeric text is normalised, so "01" is stored as "1". Text that CInt
                        ' cannot parse throws, and the catch logs it.
                        HDBlendMode = CStr(CInt(Data))

                        '"on": The player is set in Tuner mode. BLEND MODE is on. 
                        '"off": The player is set in Tuner mode. BLEND MODE is off. 
                        '"hd": An HD Radio tuner is connected to the player, and the 
                        'player is in HD Radio mode. In this mode, even if blend mode 
                        'is set to on or off, BLEND MODE is automatically set to  
                        'FM1 (analog) when the received frequency changes. In other 
                        'words, BLEND MODE only recalls the previous station 
                        'received in HD Radio mode. 
                        '"lost": The HD Radio transaction failed. After “LOST” is 
                        'displayed, “FM (analog)” will be displayed.
                    Case "HTS" 'HD Radio is digital station
                        ' Data is three two-digit fields: digital flag (01 = HD), program number
                        ' and program mask. For example, "010201" means HD, program 2, mask 1.
                        If CInt(Data.Substring(0, 2)) = 1 Then
                            IsHDStation = True
                        Else
                            IsHDStation = False
                        End If
                        HDRadioChannelProgram = CInt(Data.Substring(2, 2))
                        HDRadioChannelProgramMask = CInt(Data.Substring(4, 2))
                    Case "XCT", "SCT", "DPT" 'XM Channel Category codes, SCT is S1, S2, S3, S4, etc. by type, XCT is AdultType, TalkType, DeadType, etc. by category Type
                        StationCategory.Value = Data
                        'XM Category Type Codes named GenreID and XMCat/Mux1 labels from radio database
                        '0 N/A-B/C N/A-B/C
                        '1 Pop M-S Pop M-S
                        '2 Rock M-S Rock M-S
                        '3 Hip-Hop M-S Hip-Hop M-S
                        '4 Latin
                        '5 Dance (Electronica) M-S Latin
                        '6 Soul M-S R&B M-S
                        '7 Rhythm and Blues M-S Reggae M-S
                        '8 Reggae M-S D Adult Standards M-S
                        '9 Jazz M-S D Jazz M-S
                        '10 Country M-S Soft Rock M-S
                        '11 World M-S D New Age M-S
                        '12 Blues M-S Blues M-S
                        '13 Alternative M-S M Alternative M-S
                        '14 Classical D D Classics M-S
                        '15 New Age M-S D World M-S
                        '16 Relaxation D D Soft D
                        '17 Inspirational D Inspirational D
                        '18 Love & Romance D D Oldies M-S
                        '19 Classic Hits M-S Classic Hits M-S
                        '20 60’s M-S 60’s M-S
                        '21 70’s M-S 70’s M-S
                        '22 80’s M-S 80’s M-S
                        '23 Metal M-S M Metal M-S
                        '24 Stations Of The World M D World M
                        '25 Melodies & Standards M-S M Adult Hits M-S
                        '26 Kids & Family M-S M Kids’ Stations M-S
                        '27 Comedy/Talk M-S M Public & College M-S
                        '28 News/Information M-S M News/Talk M-S
                        '29 Sports M-S M Sports M-S
                        '30 Public & College M-S M Jazzy Gold D
                        '31 Old/New Discovery M M Old/New Disc. D
                        '32 Sinatra Radio J/P Sinatra Radio J/P
                        '33 Best of the Broadway D D Broadway (J) D
                        '34 Opera D D Opera (J) D
                        '35 Big Band D D Big Band D
                        '36 Gospel D
                        '37 Vocal D
                        '38 Traditional D
                        '39 Light D
                        '40 Light D
                        '41 Lounge D
                        '42 Instrumental D
                        '43 Polka D
                        '44 Christian D Christian M
                        '45 The Family Channel M Family D
                        '46 Broadway M Broadway M-S
                        '47 WIP M Americana M
                        '48 K-POP J K-POP J
                        '49 J-POP J J-POP J
                        '50 Relax J Relax J
                        '51 ENGLISH J Special J
                        '52 Talk D Rhythm D
                        '53 News D News D
                        '54 Sports D Sports D
                        '55 Howard Stern M Howard Stern M
                        '56 AdultAlternative M-S AdultAlternative M-S
                        '57 Rock & Roll M-S Rock & Roll M-S
                        '58 Easy Listening M-S Easy Listening M-S
                        '59 Italian M-S Italian M-S
                        '60 Signal M Signal M
                        '61 Sports Talk M Sports Talk M
                        '62 Blue Collar Comedy M Blue Collar Comedy M
                        '63 Bluegrass
                        ' M-S Bluegrass M
                        '64 Mexican Regional M-S Mexican Regional M
                        '65 Netherlands (Dutch) I/P Netherlands (Dutch) I/P
                        '66 XM Nashville M Nashville M
                        '67 Extreme D Extreme D
                        '68 Hard Rock D Hard Rock D
                        '69 Hits M-S M Hits M-S
                        '70 Classic Rock M-S Classic Rock M-S
                        '71 Metal M M Metal D
                        '72 Oldies M Oldies M
                        '73 Hear the U.S.A. M Hear the U.S.A. M
                        '74 Alternative Xtra M-S Alternative Xtra M-S
                        '75 Talk M Talk M
                        '76 Stations of the World D D Stations of the World D
                        '77 Extreme M Extreme M
                        '78 Rhythm Revolution M-S Rhythm Revolution M-S
                        '79 Hits Xtra D Hits Xtra D
                        '80 Comedy D Comedy D
                        '81 News & Talk D News & Talk D
                        '82 XM Ch 82 D Retro D
                        '83 XM Ch 83 D Coast D
                        '84 XM Ch 84 D Laughs D
                        '85 XM Ch 85 D Gospel D
                        '86 Hank’s Place M Hank’s Place M
                        '87 B.B. King’s Bluesville M B.B. King’s Bluesville M
                        '88 XM Ch 88 D Pop Rock D
                        '89 Fresh Preview D Fresh Preview M
                        '90 Country Hits D X Country D
                        '91 Traffic and Weather M Traffic and Weather M
                        '92 Oldies/Classic Hits D Then D
                        '93 Caribbean D Caribbean D
                        '94 Outlaw Country D Outlaw Country M
                        '95 Roots D Roots D
                        '96 The Fridge M
                        '97 Laughs M
                        '98 Comedy M
                        '99 Funny in Spanish M
                        '4096 The Church (Xtra) M The Church (Xtra) M
                        '4097 The Rock and Roll Show (Xtra) M The Rock and Roll Show (Xtra) M
                        '4098 Faith M Faith M
                        '4100 Most Requested Rock (Xtra) M Most Requested Rock (Xtra) M
                        '4104 The Edge (Xtra) M The Edge (Xtra) M
                        '4106 Explicit Rap and Hip-Hop M Explicit Rap and Hip-Hop D
                        '4112 The Britz M
                        '4113 XTRA M
                        '4114 The Lotus Effect (Xtra) M The Lotus Effect (Xtra) M
                        '4115 Decades M Decades M
                        '4117 Manic Radio M Manic Radio M
                        '4120 Howard 101 M
                        '4123 Sopranos Radio M

                        '###################################################################
                        'HD Radio
                        '[ 00 ] OTHER
                        '[ 01 ] NEWS
                        '[ 02 ] TALK
                        '[ 03 ] SPORTS
                        '[ 04 ] SPORTS TALK
                        '[ 05 ] WEATHER
                        '[ 06 ] ALTERNATIVE
                        '[ 07 ] AOR United Kingdom
                        '[ 08 ] PUBLIC RADIO
                        '[ 09 ] COLLEGE RADIO
                        '[ 10 ] CLASSICAL MUSIC
                        '[ 11 ] RELIGIOUS MUSIC
                        '[ 12 ] RELIGIOUS TALK
                        '[ 13] PERSONALITY
                        '[ 14 ] PUBLIC
                        '[ 15 ] NOT-FOR-PROFIT_ 
                        '[ 16 ] SPANISH_ 
                        '[ 17 ] SPANISH TALK_ 
                        '[ 18 ] OLDIES 
                        '[ 19 ] VARIETY 
                        '[ 20 ] JAZZ DANCE 
                        '[ 21 ] COUNTRY_ 
                        '[ 22 ] NATIONAL_ 
                        '[ 23 ] REGIONAL 
                        '[ 24 ] LOCAL_ 
                        '[ 25 ] INTERNATIONAL_ 
                        '[ 26 ] ETHNIC_ 
                        '[ 27 ] BLUES_ 
                        '[ 28 ] GOSPEL_ 
                        '[ 29 ] CONTEMPORARY_ 
                        '[ 30 ] CONTEMPORARY 
                        '[ 31 ] JAZZ 
                        '[ 32 ] HEAVY METAL_ 
                        '[ 33 ] FOLK_ 
                        '[ 34 ] LATIN_ 
                        '[ 35 ] POP_ 
                        '[ 36 ] DANCE 
                        '[ 37 ] SOFT_ 
                        '[ 38 ] OLDIES_ROCK_ 
                        '[ 39 ] OLDIES_POP 
                        '[ 40 ] OLDIES_URBAN 
                        '[ 41 ] NEW AGE_ 
                        '[ 42 ] INSTRUMENTAL_ 
                        '[ 43 ] AMERICAN_ 
                        '[ 44 ] ROCK_ 
                        '[ 45 ] URBAN_ 
                        '[ 46 ] CONTEMPORARY URBAN 
                        '[ 47 ] ROCK CLASSICS_

                        ' DAB specific codes
                        '00	News	News
                        '01	Current Affairs	Current affairs
                        '02	Information	Information
                        '03	Sport	Sport
                        '04	Education	Education
                        '05	Drama	Drama
                        '06	Arts	Arts
                        '07	Science	Science
                        '08	Talk	Talk
                        '09	Pop Music	Pop Music
                        '10	Rock Music	Rock music
                        '11	Easy Listening	Easy Listening
                        '12	Light Classical	Instrumental and vocal
                        '13	Classical	Serious classical music
                        '14	Other Music	Music which doesn’t fit into any other category
                        '15	Weather	Weather/Meteorology
                        '16	Finance/Business	Finance/Business
                        '17	Children's	Children's programmes
                        '18	Social Affairs	Social Affairs
                        '19	Religion	Religion
                        '20	Phone-in	Phone-in
                        '21	Travel	Travel/Touring
                        '22	Leisure	Leisure/hobby
                        '23	Jazz & Blues	Jazz music and Blues
                        '24	Country Music	Country Music
                        '25	National Music	National Music
                        '26	Oldies Music	Oldies Music
                        '27	Folk Music	Folk Music
                        '28	Documentary	Documentary
                        '29	Alarm Test	Alarm Test
                        '30	Alarm ---	Alarm – call !

                        ' Dabs
                        '------------------ e.g. "1 B R A M O F F" 
                        '------------------ The DAB multiple name is displayed. 
                        'XXX kbps STEREO 
                        '------------------ e.g. “192 kbps STEREO” 
                        '------------------ The DAB bit rate and stereo mode are displayed. 
                        'XX %BIT ERR
                    Case "DMN" 'DAB multiplex name
                        DABMultiplexName = Data
                    Case "DBR" 'DAB bit rate
                        DABBitRateAndStereo = Data
                    Case "DER" 'DAB bit error rate
                        DABBitErrorRate = Data
                    Case Else
                End Select
            End If
        Catch ex As Exception
            Log("Exception in ProcessRxMessage: Msg = " + System.Text.Encoding.ASCII.GetString(Message, 0, size) + " Str = " + str)
        End Try
    End Sub
    ''' <summary>
    ''' Applies a newly tuned station. Track-level text and the preset IDs are cleared because a
    ''' tuned frequency is not tied to a preset.
    ''' </summary>
    Public Sub InitTunerSettings(ByVal station As String, ByVal radioType As MediaItemTypeEnum)
        StationBand(ChangedByEnum.Device) = radioType
        StationAlbum(ChangedByEnum.Device) = ""
        StationArtist(ChangedByEnum.Device) = ""
        StationChannelInfo(ChangedByEnum.Device) = ""
        StationTitle(ChangedByEnum.Device) = ""
        StationPresetBankID.Value = 0
        StationPresetID.Value = 0
        StationSetting(ChangedByEnum.Device) = station
        ' Without a radio database, the description, artwork and category keep their previous
        ' values.
        If Not glbRadioDB Is Nothing Then
            Dim staObj As RadioStation = glbRadioDB.GetStationBySetting(radioType, station)
            If Not staObj Is Nothing Then
                StationDescription(ChangedByEnum.Device) = staObj.Description
                StationArtworkID(ChangedByEnum.Device) = staObj.LogoURL
                StationCategory(ChangedByEnum.Device) = staObj.Category
            Else
                StationDescription(ChangedByEnum.Device) = ""
                StationArtworkID(ChangedByEnum.Device) = ""
                StationCategory(ChangedByEnum.Device) = "Other"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Both queries are queued together. SLI is first, so the band is known when the TUN reply is
    ''' parsed.
    ''' </summary>
    Public Overrides Sub GetTunerStatus()
        SendCommand("SLIQSTN")
        SendCommand("TUNQSTN")
    End Sub
    Public Overrides Sub ProgramPreset(ByVal BankID As Integer, ByVal PresetID As Integer)
    End Sub
    Public Overrides Sub TunerStep(ByVal up As Boolean)
        If up Then
            SendCommand("TUNUP")
        Else
            SendCommand("TUNDOWN")
        End If
    End Sub
    Public Function GetIntFromHex(ByVal hex As String) As Integer
        Return CInt("&H" + hex)
    End Function
    ''' <summary>
    ''' Always at least two uppercase hex digits, e.g. 10 gives "0A" and 300 gives "12C".
    ''' </summary>
    Public Function GetHexFromInt(ByVal num As Integer) As String
        Return String.Format("{0:X2}", num)
    End Function
    Public Overrides Sub TuneToPreset(ByVal BankID As Integer, ByVal PresetID As Integer)
        SendCommand("PRS" + GetHexFromInt(PresetID))
    End Sub
    ''' <summary>
    ''' Turns a display frequency into exactly padSize digits. "87.9" gains a trailing "0" to become
    ''' "87.90", then its digits "8790" are left-padded to "08790". "1060" becomes "01060". A value
    ''' with no decimal point gets no decimal digits added, so "87" becomes "00087". Digits beyond
    ''' padSize are cut from the right.
    ''' </summary>
    Public Function TrimAndPadStation(ByVal station As String, ByVal padSize As Integer) As String
        Dim idx As Integer = station.IndexOf("."c)
        If idx <> -1 Then
            ' Appends a zero only when a single digit follows the point. "87.9" (point at 2,
            ' length 4) becomes "87.90"; "87.95" is left as it is.
            If station.Length <= idx + 2 Then
                station = station & "0"
            End If
        End If

        If Not station Is Nothing Then
            ' VB array bounds are inclusive, so this holds Max(length, padSize) + 1 chars, enough
            ' for every digit that may be copied.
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
            ' Keeps at most padSize digits, counted from the left.
            result = New String(daBuffer, 0, Math.Min(padSize, ub))

            ' Loops only while fewer than padSize digits were found, adding one leading zero per
            ' missing digit.
            For x = ub To padSize - 1
                result = "0" & result
            Next

            Return result
        Else
            Return Nothing
        End If
    End Function
    Public Overrides Sub TuneToStation(ByVal station As String)
        ' The device expects five digits, e.g. "87.9" is sent as "TUN08790".
        SendCommand("TUN" + TrimAndPadStation(station, 5))
    End Sub
    Public Overrides Sub TuneToStation(ByVal station As String, ByVal mode As TunerModeTypes)
        TuneToStation(station)
    End Sub
    ''' <summary>
    ''' Bands not listed send nothing.
    ''' </summary>
    Public Overrides Sub SetTunerBand(ByVal band As Remote.MediaItemTypeEnum)
        Select Case band
            Case MediaItemTypeEnum.AM
                SendCommand("SLI25")
            Case MediaItemTypeEnum.FM
                SendCommand("SLI24")
            Case MediaItemTypeEnum.Other
                SendCommand("SLI31")
            Case MediaItemTypeEnum.DAB
                SendCommand("SLI32")
            Case MediaItemTypeEnum.Sirius
                SendCommand("SLI33")
        End Select
    End Sub

    Public Overrides Sub SetTunerMode(ByVal mode As TunerModeTypes)
    End Sub
    Public Overrides Sub SetTunerPower(ByVal power As Boolean)
        If power Then
            SendCommand("PWR01")
        Else
            SendCommand("PWR00")
        End If
    End Sub
    Public Overrides Sub TunerScan(ByVal Start As Boolean)
    End Sub
    Public Overrides Sub TunerSeek(ByVal up As Boolean)
    End Sub
    Public Overrides Function IsEndOfMessage(ByVal RxByte As Byte, ByVal Message() As Byte, ByVal Size As Byte) As Boolean
        If RxByte = EndOfMessage Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function IsStartOfMessage(ByVal RxByte As Byte) As Boolean
        If RxByte = StartOfMessage Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function MaxMessageSize() As Integer
        Return MaximumMessageSize
    End Function
End Class
End Namespace
