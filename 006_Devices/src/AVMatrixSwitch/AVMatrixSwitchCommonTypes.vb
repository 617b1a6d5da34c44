Namespace AVMatrixSwitch
    ''' <summary>
    ''' These are not bit flags. AudioAndVideo is 2, while AudioOnly Or VideoOnly is 1, so compare
    ''' with equality, not And.
    ''' </summary>
    Public Enum AVFlags
        AudioOnly
        VideoOnly
        AudioAndVideo
    End Enum

    ''' <summary>
    ''' Value 5 is skipped, so casting 5 to this enum gives a value with no name.
    ''' </summary>
    Public Enum BroadcastMultiFieldEnum
        NotSpecific = 0
        SongTitle = 1
        Artist = 2
        Genre = 3
        Album_ServiceProgramData = 4
        ChannelNumber = 6
        ChannelName = 7
        AlbumDate_RDS_Data = 8
        ''' <summary>
        ''' The high nibble: a type holding all of it is &amp;HF0 or more, which RNET reserves for
        ''' framing, so it goes out escaped.
        ''' </summary>
        MultiFieldMask = &HF0
        ' The second display line, as DisplayKeypadMessageList sends it.
        Line2 = 130
    End Enum

    ''' <summary>
    ''' Declared out of numeric order (Short 1, Normal 3, Long 5), so compare or sort by value, not
    ''' by position.
    ''' </summary>
    Public Enum StatusMessageDisplayTimeEnum
        Normal = 3
        [Short] = 1
        [Long] = 5
    End Enum

    ''' <summary>
    ''' Single-bit values meant to combine. For example, RDS Or SeekUp Or SeekDown = &amp;HD. Test
    ''' each capability with And.
    ''' </summary>
    Public Enum TunerCapabilityTypes
        RDS = &H1
        Bands = &H2
        SeekUp = &H4
        SeekDown = &H8
        Scan = &H10
        [Step] = &H20
        QueryPresets = &H40
        SelectPresets = &H80
        SavePresets = &H100
        DirectTuneAMFM = &H200
        DirectTuneXMSirius = &H400
        DirectTuneDAB = &H800
        XMOptional = &H1000
        SiriusOptional = &H2000
        DABOptional = &H4000
    End Enum

    Public Enum TunerModeTypes
        Mono
        Stereo
    End Enum

    ''' <summary>
    ''' Powers of two, so fields can combine: EndTime Or Volume = 3, and all three together = 7.
    ''' </summary>
    Public Enum WakeupFieldsEnum
        EndTime = 1
        Volume = 2
        Playlist = 4
    End Enum

    ''' <summary>
    ''' For groups 1 to 3, each response code is its request code plus 3 (AMFM 2 -&gt; 5), while
    ''' SpecialCommand 8 pairs with 9.
    ''' </summary>
    Public Enum CA650TCommandEnum
        GeneralCommand = 1
        AMFMCommand = 2
        DABCommand = 3
        GeneralCommandResponse = 4
        AMFMCommandResponse = 5
        DABCommandResponse = 6
        ErrorResponse = 7
        SpecialCommand = 8      'NOTE:  This command is sent from the program only and inst recognized by the Cambridge device
        SpecialCommandResponse = 9
    End Enum

    Public Enum CA650TGeneralCommandEnum
        PowerCommand = 1            'Responses are 01 for On or FF for Standby
        TunerUp = 2
        TunerDown = 3
        BandSelect = 4              'Response is "AM" for AM or "FM" for FM mode
        SavePreset = 5
        GetPreset = 6               'Response is the preset number 1 thru 5
        SetNCT = 7
        SetBacklight = 8            'Response is the value of the backlight 0 - 15
        GetVersion = 9              'Indicates software version 1-4 digit numbers separated by periods.
                                    'Examples: 3.24.1.1, 3.24.1
    End Enum

    ''' <summary>
    ''' Only AutoTune is pinned to 1, so GetStation, GetStationName and GetPTY follow as 4, 5 and 6.
    ''' </summary>
    Public Enum CA650TAMFMCommandEnum
        AutoTune = 1
        AudioMode = 2               'Response is MO - Mono; S1 - Stereo 1; S2 - Stereo2
        DisplayInfoMode = 3         'Response is SV - Service; TX - Radio text; F1 - Station Freq.; 
                                    '  F2 - Audio Mode; F3 - PTY; PS - Sets all rows to display
                                    '  additional text as needed. You must decide how to parse 
                                    '  the four characters  in a row into displayed text.
                                    'NOTE: These labels are the same for FM stations only and each label
                                    '  is only recognized when that information is available.  Also, the
                                    '  Repeater Control Unit sends a single digit identifying each line
                                    '  for other devices in place of the one or two char. labels used by
                                    '  the radio to specify the line to place the text on.  The 0 digit
                                    '  specifies the second line and 1 thru 9 the third through eleventh
                                    '  lines respectively.  In this manner the Repeater Control Unit 
                                    '  outputs all the information recognized by the radio without 
                                    '  prioritizing the data.  You will need to select priority should 
                                    '  MORE THAN ONE LINE request status on a single match.   
        GetStation                  'Returns a 4 digit number string; {nnnn} where nnnn is in KHz.
        GetStationName              'Returns an 8 char. string if an FM station
        GetPTY                      'Returns the program type (string of variable length)
    End Enum

    ''' <summary>
    ''' DABDisplayInfoMode is 2, so GetProgramType, GetEnsemble and GetStationName take 3, 4 and 5.
    ''' </summary>
    Public Enum CA650TDABCommandEnum
        AutoScan = 1
        DABDisplayInfoMode = 2  'Response is SV - Service; DT - Dynamic radio text; PS - Sets all rows to display
                                '  additional text as needed. You must decide how to parse 
                                '  the four characters  in a row into displayed text.
                                'NOTE: Same notes as AMFM except it is single digit line #, DS identifies Dynamic text
        GetProgramType          'Returns a string identifying the program type.
        GetEnsemble             'Returns a string identifying the ensemble
        GetStationName          'Returns a string identifying the station name - 8 max. char.
    End Enum

    ''' <summary>
    ''' Starts at 1, so 0 is not an error code here.
    ''' </summary>
    Public Enum CA650TErrorEnum
        CommandGroupUnknown = 1
        CommandNumberNotInGroup = 2
        InvalidCommand = 3
        Busy = 4
    End Enum

    ''' <summary>
    ''' No explicit values: each member's number is its position from 0, so inserting a name shifts
    ''' every later command.
    ''' </summary>
    Friend Enum NuvoCommandTypes As Integer
        SysAllOff
        SysVersion
        SysChangeSecurityCode
        SourceSetInputGain
        KeypadDisplayStringTemp
        KeypadDispayStringPerm
        ''' <summary>
        ''' KeypadZero is 6 and the digits run on to KeypadNine at 15, so digit d is KeypadZero + d;
        ''' keep them contiguous.
        ''' </summary>
        KeypadZero
        KeypadOne
        KeypadTwo
        KeypadThree
        KeypadFour
        KeypadFive
        KeypadSix
        KeypadSeven
        KeypadEight
        KeypadNine
        KeypadNext
        KeypadPrevious
        KeypadForward
        KeypadRewind
        KeypadPause
        KeypadStop
        KeypadPlay
        KeypadPlus10
        KeypadEnter
        KeypadCont                  'From Essentia codes:  Continuous play mode.
        KeypadShuffle
        KeypadGroup                 'From Essentia codes:  Group play.
        KeypadDisc                  'From Essentia codes:  Changes Flac to (bitrate/samplerate (depth)).  
        ''' <summary>
        ''' KeypadHotZero is 29 and KeypadHotNine is 38, laid out contiguously in the same way as
        ''' the plain digits.
        ''' </summary>
        KeypadHotZero
        KeypadHotOne
        KeypadHotTwo
        KeypadHotThree
        KeypadHotFour
        KeypadHotFive
        KeypadHotSix
        KeypadHotSeven
        KeypadHotEight
        KeypadHotNine
        ZoneStatus
        ZoneSettings
        ZoneAuxSettings
        ZoneOn
        ZoneOff
        ZoneChangeSource
        ZoneCycleSource
        ZoneVolume
        ZoneIncrementVolume
        ZoneDecrementVolume
        ZoneMuteToggle
        ZoneMuteOn
        ZoneMuteOff
        ZoneBass
        ZoneTreble
        ZoneBalanceLeft
        ZoneBalanceRight
        ZoneBalanceCenter
        ZoneMaxVolume
        ZoneInitialVolume
        ZoneLoudness
        ZoneGroup
        ZoneMaster
        ZoneDND                     'Do not disturb
        ZoneLock                    'Also known as Service
        ZoneAutoBlank
        ZoneSetVolumeReset
        ZoneSetNoIR                 'Also known as Disable remote control via code
        ZoneSetSecureMaster
        ZoneSetSecureAdvancedMenu
        ZoneSetOpenSourceControl
        TunerVersion
        TunerStatus
        TunerOn
        TunerOff
        TunerAMFreq
        TunerFMFreq
        TunerWXBand
        TunerAUXInput
        TunerXMFreq
        TunerSiriusFreq
        TunerPreset
        TunerChangeToAM
        TunerChangeToDAB
        TunerChangeToFM
        TunerChangeToWX
        TunerChangeToXM
        TunerChangeToSirius
        TunerMono
        TunerStereo
        TunerStep
        TunerSeek
        TunerScan
        FindSourceName
        FindZoneName
    End Enum
End Namespace
