Namespace AVMatrixSwitch
    ''' <summary>
    ''' None is 0, so an unset source type reads as None; the numbers are positional, so new types
    ''' go at the end.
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
    ''' Single-bit flags combined with Or. For example, Display_Keypad_Message Or Multi_Line_Display
    ''' = &amp;H2001.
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
    End Enum
End Namespace
