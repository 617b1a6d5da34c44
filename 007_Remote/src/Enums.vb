#Region "PressRelease enumeration"
''' <summary>
''' After KP_Setup = 0, members count up by position, so inserting a member renumbers every
''' later one. The digits are consecutive: KP_Zero is 14, so digit n is KP_Zero + n (KP_Five =
''' 19). Shifted digits follow the same pattern from KP_Shift_Zero = 24.
''' </summary>
Public Enum AVKeypadButtons

    ''' <summary>
    ''' An unassigned field of this type reads 0, which is KP_Setup, not KP_InvalidKey.
    ''' </summary>
    KP_InvalidKey = -1
    KP_Setup = 0
    KP_Previous
    KP_Next
    KP_Plus
    KP_Minus
    KP_SourceStep
    KP_PowerOnOff
    KP_Stop
    KP_Pause
    KP_Fav1
    KP_Fav2
    KP_Play
    KP_VolUp
    KP_VolDown
    KP_Zero
    KP_One
    KP_Two
    KP_Three
    KP_Four
    KP_Five
    KP_Six
    KP_Seven
    KP_Eight
    KP_Nine
    KP_Shift_Zero
    KP_Shift_One
    KP_Shift_Two
    KP_Shift_Three
    KP_Shift_Four
    KP_Shift_Five
    KP_Shift_Six
    KP_Shift_Seven
    KP_Shift_Eight
    KP_Shift_Nine
    KP_Rewind
    KP_FastForward
    KP_Forward
    KP_PlusTen
    KP_Enter
    KP_Repeat
    KP_Shuffle
    KP_Group
    KP_Disc
    KP_Mute
    KP_Input
    ''' <summary>
    ''' KP_Input1 to KP_Input8 are consecutive, so input n is KP_Input1 + n - 1.
    ''' </summary>
    KP_Input1
    KP_Input2
    KP_Input3
    KP_Input4
    KP_Input5
    KP_Input6
    KP_Input7
    KP_Input8
    KP_Menu
    KP_MenuUp
    KP_MenuRight
    KP_MenuDown
    KP_MenuLeft
    KP_MenuExit
    KP_MenuSelect
    KP_Guide
    KP_Info
    KP_ChannelUp
    KP_ChannelDown
    KP_LastChannel
    KP_Sleep
    KP_Record
End Enum

#End Region
#Region "Setting enums"

''' <summary>
''' Defines the type or model of controller used for audio distribution
''' </summary>
Public Enum ControllerTypeEnum
    NUVO_Concerto
    NUVO_Essentia
    Russound_CAV_6_6
    Russound_CAM_6_6
    Xantech_ZPR6810
    Xantech_MC44
    Xantech_MC88
    ''' <summary>
    ''' UnknownModel is not last, so new controller types go at the end to keep the numbers of
    ''' existing members unchanged.
    ''' </summary>
    UnknownModel
    NUVO_Grand_Concerto
    Russound_CAA66
    Russound_CAS44
    Nuvo_Simplese
    MultiSource_MediaPlayer
    LanraLorXLe
    LanraLorXLi
    NUVO_Essentia_E6G
    Russound_ACA_E5
    Russound_ACA_C5
    LanraLorDemo
    ChannelVision_ARIA
    DeviceProxySourceSetup
    LanraLorOEM
    NuvoOEM
    DigitalMediaPlayer
    LanraLor_HD
    LanraLor_STB
    ' named by 023's Remoting objects; no matrix driver reports them
    LanraLor
    Rio
    NUVONE
    rkNET
    rkNETe
    ChannelVision_dS
End Enum

''' <summary>
''' Defines the method/brand of communication we're using to control serial ports
''' </summary>
Public Enum CommunicationTypeEnum
    ''' <summary>
    ''' CommPort is 0, the value of an unassigned field of this type.
    ''' </summary>
    CommPort
    BarixSerialServer


End Enum

#End Region
#Region "License Settings"
''' <summary>
''' Defines the type of license we're using to register this version of our software
''' </summary>
''' <remarks>Expires: our program expires after the specified time. OR Limited: limited to x number of downloads.
''' Unlimited: self evident.</remarks>
Public Enum LicenseTypeEnum
    ''' <summary>
    ''' TimeLimited is 0, so any unassigned license type reads as TimeLimited.
    ''' </summary>
    TimeLimited
    UseLimited
    NotForResale
    Unlimited
End Enum

''' <summary>
''' Result codes of a license activation request
''' </summary>
Public Enum ActivationErrorEnum
    ''' <summary>
    ''' ActivationOK is 0, the value of an unassigned result field.
    ''' </summary>
    ActivationOK
    ActivationServerUnavailable
    ActivationCountExceeded
    InvalidSerialNumber
    ActivationKeyInvalid
    InvalidSystemID
    InvalidDeactivationSystemID
    SerialNumberNotAvailable
    SerialNumberNotFound
    SerialNumberNotActivated
    SerialNumberCannotBeActivated
    Unknown
    AnySerialNumberNotRequired
    GeneralServerError
End Enum


#End Region
#Region "Client to Media API"
''' <summary>
''' The values are distinct bits and may be combined with Or. Without a Flags attribute,
''' ToString of a combination prints the number.
''' </summary>
Public Enum MediaItemFeaturesEnum
    FavoriteSelectable = 1 ' True if favorite is selectable
    RecordSelectable = 2   ' True if record is selectable
    HiddenSelectable = 4
    Streamed = 8           ' the item is a stream (023 RemoteMusicPlayer/RemoteMusicQueue)
End Enum
#End Region

''' <summary>
''' One bit per day, from Sunday = 1 to Saturday = 64, the same bits as the matrix's Today().
''' </summary>
<Flags()> Public Enum DaysOfWeekEnum
    Sun = 1
    Mon = 2
    Tues = 4
    Wed = 8
    Thu = 16
    Fri = 32
    Sat = 64
End Enum
