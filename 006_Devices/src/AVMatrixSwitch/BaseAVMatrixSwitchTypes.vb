' Names the kinds of source a matrix switch can route and the bit flags that describe what a
' matrix driver supports. SourceTypeDef holds one value per source. MatrixCapabilityFlags values
' are single bits, combined with Or into one Integer and tested with And, and All gathers the
' feature bits.
Namespace AVMatrixSwitch
    ''' <summary>
    ''' Values are implicit, counting from 0 in declaration order (None = 0, Cambridge650T = 16,
    ''' BrowserSource = 17), so inserting a member anywhere but the end renumbers every member after
    ''' it, and any stored number would then name a different source.
    ''' </summary>
    Public Enum SourceTypeDef
        None
        RussoundAMFMTuner
        RussoundXMTuner
        NuvoAMFMTuner
        NuvoXMTuner
        XantechAMFMTuner
        WMPDevice
        BarixExstreamer
        CatalogedSource
        Other
        RussoundSIRIUSTuner
        NuvoAMFM_T2SR
        NuvoSirius_T2SR
        Onkyo_T4555
        NuvoDABTuner
        ArcamT32
        Cambridge650T
        BrowserSource
    End Enum

    ''' <summary>
    ''' Each member except None and KEYPAD_SUPPORT is a distinct power of two, so a driver's
    ''' capabilities fit in one value. Test a bit with (caps And flag) &lt;&gt; 0. For example,
    ''' Power Or Volume gives &amp;H18000, and And with Toggle_Mute (&amp;H20000) then yields 0.
    ''' </summary>
    Public Enum MatrixCapabilityFlags
        None                                = &H0
        Display_Keypad_Message              = &H1
        Display_Auto_Scroll                 = &H2
        Keypad_Echos_KeypadEvent            = &H4
        Keypad_DisplayTrackStatus           = &H8
        Display_Do_Not_Scroll               = &H10
        No_Party_Mode_Settings              = &H20
        No_SerialPort                       = &H40
        Do_Not_Display_AllZones             = &H80
        ConfigurableSourceInputGain         = &H100
        SupportRelativeVolumeControlOnly    = &H200
        Balance_Settings_Enabled            = &H400
        EQ_Settings_Enabled                 = &H800
        Loudness_Enabled                    = &H1000
        Multi_Line_Display                  = &H2000
        ' Feature bits named by the matrix drivers.
        MasterMute                          = &H4000
        Power                               = &H8000
        Volume                              = &H10000
        Toggle_Mute                         = &H20000
        SourceVolume                        = &H40000
        RNET_MATRIX_SWITCH                  = &H80000
        RS_232                              = &H100000
        PARTYMODE_SUPPORTED                 = &H200000
        ' The Russound RNET matrices' keypads show messages: the same bit as Display_Keypad_Message.
        KEYPAD_SUPPORT                      = Display_Keypad_Message
        ''' <summary>
        ''' No member holds &amp;H400000, because KEYPAD_SUPPORT reuses bit &amp;H1 instead of
        ''' taking the next free bit.
        ''' </summary>
        HIGHEND_MODEL                       = &H800000
        NUVO_GC                             = &H1000000
        IndependentSources                  = &H2000000
        IndependentZones                    = &H4000000
        FixedNumberOfSources                = &H8000000
        SingleOrSplitController             = &H10000000
        ''' <summary>
        ''' Every feature bit; the No_*, Do_Not_* and SupportRelativeVolumeControlOnly limits are
        ''' not part of it.
        ''' </summary>
        All = Display_Keypad_Message Or Display_Auto_Scroll Or Keypad_Echos_KeypadEvent Or Keypad_DisplayTrackStatus Or ConfigurableSourceInputGain Or Balance_Settings_Enabled Or EQ_Settings_Enabled Or Loudness_Enabled Or Multi_Line_Display Or MasterMute Or Power Or Volume Or Toggle_Mute Or SourceVolume Or RNET_MATRIX_SWITCH Or RS_232 Or PARTYMODE_SUPPORTED Or KEYPAD_SUPPORT Or HIGHEND_MODEL Or NUVO_GC Or IndependentSources Or IndependentZones Or FixedNumberOfSources Or SingleOrSplitController
    End Enum
End Namespace
