' Builds the carriage-return-terminated text commands for the switch device from a fixed table of
' templates. NuvoCommands keeps one shared list of NuvoCommand entries, which is filled the first
' time any instance is constructed. Each entry pairs a command type with a template string and two
' parameter slots, and each slot has a kind and a zero-based character offset into the template.
' BuildCommand looks up the entry for the requested type and overwrites the placeholder characters
' at those offsets, or appends text when the offset is -1. Failures are logged rather than
' rethrown, so callers can receive Nothing or a partly built string.
Namespace AVMatrixSwitch


    Public Class NuvoCommands
        ''' <summary>
        ''' Shared across all instances, so the table is built once and then read by every
        ''' BuildCommand call, which scans it in the order entries were added.
        ''' </summary>
        Private Shared _commands As ArrayList

        ''' <summary>
        ''' Only the first construction fills the table; later instances find the list already
        ''' assigned and reuse it as it stands.
        ''' </summary>
        Public Sub New()
            If _commands Is Nothing Then
                _commands = New ArrayList()
                InitializeNuvoCommandList()
            End If
        End Sub

        ''' <summary>
        ''' Each entry passes the command type, the template, and then a kind and a start offset for
        ''' parameter 0 and for parameter 1. The placeholder characters in each template are as wide
        ''' as what their kind writes for an in-range value: one for Source and SingleDigit, two for
        ''' Zone and TwoDigit, and four for FourDigit. Because of this, filling parameter 0 leaves
        ''' the offset of parameter 1 valid. Offset -1 appears only with String and StringInQuotes
        ''' and means the text is appended at the end. NotUsed slots carry offset 0 and are skipped.
        ''' If two entries shared a type, only the earlier one would ever be found.
        ''' </summary>
        Private Sub InitializeNuvoCommandList()
            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.SysAllOff, "*ALLOFF", CommandParamTypes.NotUsed, 0, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.SysVersion, "*VER", CommandParamTypes.NotUsed, 0, _
            CommandParamTypes.NotUsed, 0))

            ' The VB literal holds *SCODE"0000" with the quotes inside the string. The four zeros
            ' start at index 7, so a code of 42 gives *SCODE"0042".
            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.SysChangeSecurityCode, "*SCODE""0000""", _
            CommandParamTypes.FourDigit, 7, _
            CommandParamTypes.NotUsed, 0))

            ' The source digit is at index 2 and the two-digit gain is at index 9, so source 3
            ' with gain 5 gives *S3INGAIN05.
            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.SourceSetInputGain, "*S0INGAIN00", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.TwoDigit, 9))

            ' The source digit is replaced first, and then the text is appended inside double
            ' quotes, so source 1 with Hello gives *S1STR"Hello". The permanent variant below
            ' works the same way on its longer template.
            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadDisplayStringTemp, "*S0STR", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.StringInQuotes, -1))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadDispayStringPerm, "*S0STR+", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.StringInQuotes, -1))

            ' Each keypad entry replaces only the source digit at index 2, and the rest of the
            ' template is sent unchanged; for example, source 4 gives *S4ZERO1.
            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadZero, "*S0ZERO1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadOne, "*S0ONE1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadTwo, "*S0TWO1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadThree, "*S0THREE1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadFour, "*S0FOUR1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadFive, "*S0FIVE1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadSix, "*S0SIX1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadSeven, "*S0SEVEN1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadEight, "*S0EIGHT1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadNine, "*S0NINE1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadNext, "*S0FFWD1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadPrevious, "*S0FRWD1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadForward, "*S0FWD1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadRewind, "*S0RWD1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadPause, "*S0PAUSE1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadStop, "*S0STOP1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadPlay, "*S0PLAY1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadPlus10, "*S0+TEN1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadEnter, "*S0ENTER1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadCont, "*S0CONT1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadShuffle, "*S0SHUF1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadGroup, "*S0GRP1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadDisc, "*S0DISC1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadHotZero, "*S0HZERO1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadHotOne, "*S0HONE1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadHotTwo, "*S0HTWO1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadHotThree, "*S0HTHREE1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadHotFour, "*S0HFOUR1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadHotFive, "*S0HFIVE1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadHotSix, "*S0HSIX1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadHotSeven, "*S0HSEVEN1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadHotEight, "*S0HEIGHT1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.KeypadHotNine, "*S0HNINE1", _
            CommandParamTypes.Source, 2, _
            CommandParamTypes.NotUsed, 0))

            ' Zone entries write the zone as two digits over the "00" at index 2, so zone 7 gives
            ' *Z07STATUS.
            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneStatus, "*Z00STATUS", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneSettings, "*Z00SETSR", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneAuxSettings, "*Z00SETAUX", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneOn, "*Z00ON", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneOff, "*Z00OFF", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            ' Parameter 0 is written before parameter 1. Zone 3 replaces indexes 2 and 3, giving
            ' *Z03SRC0, and then source 5 replaces index 7, giving *Z03SRC5. A source of 10 or
            ' more would write two characters here and lengthen the string.
            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneChangeSource, "*Z00SRC0", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.Source, 7))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneCycleSource, "*Z00SRC+", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            ' The volume is padded to two digits at index 7, so zone 12 with volume 40 gives
            ' *Z12VOL40.
            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneVolume, "*Z00VOL00", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.TwoDigit, 7))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneIncrementVolume, "*Z00VOL+", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneDecrementVolume, "*Z00VOL-", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneMuteToggle, "*Z00MUTE", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneMuteOn, "*Z00MTON", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneMuteOff, "*Z00MTOFF", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            ' The second value is appended as text without any formatting, so zone 1 with "+2"
            ' gives *Z01BASS+2.
            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneBass, "*Z00BASS", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.String, -1))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneTreble, "*Z00TREB", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.String, -1))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneBalanceCenter, "*Z00BALC", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.NotUsed, 0))

            ' The single digit at index 8 replaces the trailing 0, so zone 2 with value 3 gives
            ' *Z02BALL3.
            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneBalanceLeft, "*Z00BALL0", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.SingleDigit, 8))

            _commands.Add(New NuvoCommand( _
            NuvoCommandTypes.ZoneBalanceRight, "*Z00BALR0", _
            CommandParamTypes.Zone, 2, _
            CommandParamTypes.SingleDigit, 8))

            ' The two volume digits start at index 10, right after the ten characters *Z00MAXVOL,
            ' so zone 4 with 65 gives *Z04MAXVOL65.
            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneMaxVolume, "*Z00MAXVOL00", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.TwoDigit, 10))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneInitialVolume, "*Z00INIVOL00", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.TwoDigit, 10))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneLoudness, "*Z00LCOMP0", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.SingleDigit, 9))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneGroup, "*Z00G0", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.SingleDigit, 5))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneMaster, "*Z00MASTER0", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.SingleDigit, 10))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneDND, "*Z00DND0", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.SingleDigit, 7))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneLock, "*Z00LOCK0", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.SingleDigit, 8))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneAutoBlank, "*Z00ABLANK0", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.SingleDigit, 10))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneSetVolumeReset, "*Z00VRST0", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.SingleDigit, 8))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneSetNoIR, "*Z00NOIR0", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.SingleDigit, 8))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.ZoneSetSecureMaster, "*Z00SMAST0", _
           CommandParamTypes.Zone, 2, _
           CommandParamTypes.SingleDigit, 9))

            _commands.Add(New NuvoCommand( _
          NuvoCommandTypes.ZoneSetSecureAdvancedMenu, "*Z00SMENU0", _
          CommandParamTypes.Zone, 2, _
          CommandParamTypes.SingleDigit, 9))

            _commands.Add(New NuvoCommand( _
          NuvoCommandTypes.ZoneSetOpenSourceControl, "*Z00OPNSRC0", _
         CommandParamTypes.Zone, 2, _
         CommandParamTypes.SingleDigit, 10))

            ' The tuner letter overwrites the single character at offset 3, between the
            ' apostrophes. For example, tuner B gives "*T'B'VER".
            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerVersion, "*T'A'VER", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerStatus, "*T'A'STATUS", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerOn, "*T'A'ON", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerOff, "*T'A'OFF", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            ' The tuner letter goes at index 3 and the frequency text is appended afterwards, so
            ' tuner A with "1010" gives *T'A'AM1010.
            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerAMFreq, "*T'A'AM", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.String, -1))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerFMFreq, "*T'A'FM", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.String, -1))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerWXBand, "*T'A'WX0", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.SingleDigit, 7))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerAUXInput, "*T'A'AUX", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerXMFreq, "*T'A'XM", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.String, -1))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerSiriusFreq, "*T'A'SR", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.String, -1))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerPreset, "*T'A'PRESET", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.String, -1))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerChangeToAM, "*T'A'SRCAM", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerChangeToDAB, "*T'A'SRCDAB", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerChangeToFM, "*T'A'SRCFM", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerChangeToWX, "*T'A'SRCWX", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerChangeToXM, "*T'A'SRCXM", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerChangeToSirius, "*T'A'SRCSR", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerMono, "*T'A'MONO", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerStereo, "*T'A'STEREO", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerStep, "*T'A'TUNE", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.String, -1))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerSeek, "*T'A'SEEK", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.String, -1))

            _commands.Add(New NuvoCommand( _
           NuvoCommandTypes.TunerScan, "*T'A'SCAN", _
           CommandParamTypes.Tuner, 3, _
           CommandParamTypes.NotUsed, 0))

            ' Only the source digit at index 2 is filled in; the template has no second parameter.
            _commands.Add(New NuvoCommand( _
          NuvoCommandTypes.FindSourceName, "*S0NAME", _
          CommandParamTypes.Source, 2, _
          CommandParamTypes.NotUsed, 0))

            _commands.Add(New NuvoCommand( _
          NuvoCommandTypes.FindZoneName, "*Z00NAME", _
          CommandParamTypes.Zone, 2, _
          CommandParamTypes.NotUsed, 0))

        End Sub
        ''' <summary>
        ''' p1 and p2 fill parameter slots 0 and 1. Numeric kinds convert with CInt, so a value that
        ''' cannot be converted throws, and by VB conversion rules Nothing becomes 0. On success the
        ''' result ends in a carriage return. If the type has no entry the result is Nothing, and if
        ''' formatting fails partway through the result is the template as edited so far, without
        ''' the carriage return. In both failure cases the message is logged.
        ''' </summary>
        Friend Function BuildCommand(ByVal type As NuvoCommandTypes, ByVal p1 As Object, ByVal p2 As Object) As [String]
            Dim cmd As NuvoCommand = Nothing

            ' New Object(2) creates three elements, indexes 0 to 2. Index 2 is never assigned and
            ' stays Nothing, so reading it in the loop below does not go out of range.
            Dim params As Object() = New Object(2) {}
            Dim cs As [String] = Nothing
            params(0) = p1
            params(1) = p2
            Try
                ' The scan stops at the first entry whose type matches; if none matches, cmd stays
                ' Nothing.
                For Each candidate As NuvoCommand In _commands
                    If candidate.CommandType = type Then
                        cmd = candidate
                        Exit For
                    End If
                Next

                If cmd IsNot Nothing Then
                    Dim formatedCmd As [String]
                    cs = cmd.Template

                    Dim parameterIndex As Integer
                    ' Slots are applied in index order to the same string, so a replacement that
                    ' changes length shifts every later offset by the difference. For example, a
                    ' value of 10 in a one-character slot pushes later placeholders one character
                    ' to the right. Index 2 is also visited, and its kind is whatever the third
                    ' slot of the entry holds.
                    For parameterIndex = 0 To 2
                        Select Case cmd.ParamType(parameterIndex)
                            Case CommandParamTypes.NotUsed
                                Exit Select
                            ' Only the security-code entry uses this kind. "D4" pads to at least
                            ' four digits, so 7 becomes "0007", but a value above 9999 writes more
                            ' than the four characters it removes.
                            Case CommandParamTypes.FourDigit
                                formatedCmd = CInt(params(parameterIndex)).ToString("D4")
                                cs = cs.Remove(cmd.ParamOffset(parameterIndex), 4)
                                cs = cs.Insert(cmd.ParamOffset(parameterIndex), formatedCmd)
                                Exit Select
                            ' No padding is applied here: 5 becomes "5", and 12 becomes "12",
                            ' which takes the place of a single character and lengthens the
                            ' string.
                            Case CommandParamTypes.Source, CommandParamTypes.SingleDigit
                                cs = cs.Remove(cmd.ParamOffset(parameterIndex), 1)
                                cs = cs.Insert(cmd.ParamOffset(parameterIndex), CInt(params(parameterIndex)).ToString())
                                Exit Select
                            ' Appended text is allowed only at offset -1. An entry that gives this
                            ' kind a fixed offset throws, the error is logged, and the caller
                            ' receives the template as edited so far.
                            Case CommandParamTypes.[String]
                                If cmd.ParamOffset(parameterIndex) = -1 Then
                                    cs = cs & params(parameterIndex)
                                Else
                                    Throw New Exception("Unexpected string insertion in BuildCommand")
                                End If
                                Exit Select
                            ' The value is wrapped in double quotes as given, and any quote
                            ' characters inside it are sent unchanged.
                            Case CommandParamTypes.StringInQuotes
                                If cmd.ParamOffset(parameterIndex) = -1 Then
                                    cs = cs & """" & params(parameterIndex) & """"
                                Else
                                    Throw New Exception("Unexpected string insertion in BuildCommand")
                                End If
                                Exit Select
                            ' This replaces one placeholder character with the text of the value,
                            ' such as the tuner letter "A" or "B".
                            Case CommandParamTypes.PlusMinus, CommandParamTypes.Tuner
                                cs = cs.Remove(cmd.ParamOffset(parameterIndex), 1)
                                cs = cs.Insert(cmd.ParamOffset(parameterIndex), CStr(params(parameterIndex)))
                                Exit Select
                            ' "D2" gives at least two digits, so zone 3 becomes "03", while 100
                            ' becomes "100" in place of two characters.
                            Case CommandParamTypes.Zone, CommandParamTypes.TwoDigit
                                formatedCmd = CInt(params(parameterIndex)).ToString("D2")
                                cs = cs.Remove(cmd.ParamOffset(parameterIndex), 2)
                                cs = cs.Insert(cmd.ParamOffset(parameterIndex), formatedCmd)
                                Exit Select
                            ' Kinds not listed above leave the string unchanged.
                            Case Else
                                Exit Select

                        End Select

                    Next
                    ' The carriage return ends each command, and it is added only after every slot
                    ' has been processed without an exception.
                    cs += ControlChars.Cr
                Else
                    ' Throwing here sends an unknown type to the shared logging below, and cs is
                    ' still Nothing when it is returned.
                    Throw New Exception("Unexpected Command in BuildCommand()")
                End If
            Catch ex As Exception
                ' The exception is not rethrown, so callers must check the returned string rather
                ' than expect an exception.
                ApplicationGlobals.Globals.Log(ex.Message)
            End Try
            ' The result is the finished command, Nothing for an unknown type, or the partly
            ' edited template if a step threw.
            Return cs
        End Function

    End Class

    ''' <summary>
    ''' Holds one table entry: its command type, its template and two parameter slots. All of these
    ''' are set only by the constructor and exposed read-only.
    ''' </summary>
    Friend Class NuvoCommand
        Private Const MAX_NUVO_PARAMETERS As Integer = 2
        ''' <summary>
        ''' offset1 and offset2 are zero-based indexes into cmd where each placeholder starts, and
        ''' -1 means the value is appended to the end.
        ''' </summary>
        Public Sub New(ByVal type As NuvoCommandTypes, ByVal cmd As [String], ByVal p1 As CommandParamTypes, ByVal offset1 As Integer, _
        ByVal p2 As CommandParamTypes, ByVal offset2 As Integer)
            _CmdType = type
            _Command = cmd

            _ParamType(0) = p1
            _ParamType(1) = p2

            _ParamOffset(0) = offset1
            _ParamOffset(1) = offset2

        End Sub

        Public ReadOnly Property CommandType() As NuvoCommandTypes
            Get
                Return _CmdType
            End Get
        End Property

        Private _CmdType As NuvoCommandTypes

        Public ReadOnly Property Template() As [String]
            Get
                Return _Command
            End Get
        End Property
        Private _Command As [String]

        ''' <summary>
        ''' Because this is the Default property, entry(i) is the same as entry.ParamType(i). An
        ''' index above 2 throws IndexOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property ParamType(ByVal index As Integer) As CommandParamTypes
            Get
                Return _ParamType(index)
            End Get
        End Property
        ''' <summary>
        ''' The array has three elements. The constructor sets indexes 0 and 1, and index 2 keeps
        ''' the enum's default value.
        ''' </summary>
        Private _ParamType(2) As CommandParamTypes

        Public ReadOnly Property ParamOffset(ByVal index As Integer) As Integer
            Get
                Return _ParamOffset(index)
            End Get
        End Property
        ''' <summary>
        ''' The constructor fills indexes 0 and 1, and index 2 stays 0.
        ''' </summary>
        Private _ParamOffset(2) As Integer

    End Class
End Namespace
