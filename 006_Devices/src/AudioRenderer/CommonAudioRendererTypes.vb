Namespace AudioRenderer
    ''' <summary>
    ''' Enum for the types of metadata from the different 'drivers' (for ex - .NET framework for WMPlayer, etc.). 
    ''' </summary>
    Public Enum MetaDataEncodedByEnum
        wma           '.defined by the .Net framework
        icy           '.is stream data
    End Enum

    Public Enum SoundDeviceError
        ''' <summary>
        ''' Starts at 1, so 0 is not a named error; the rest follow in order up to Query at 14.
        ''' </summary>
        SNDDEV_ERROR_Open = 1
        SNDDEV_ERROR_Close
        SNDDEV_ERROR_GetCaps
        SNDDEV_ERROR_PrepareHeader
        SNDDEV_ERROR_UnprepareHeader
        SNDDEV_ERROR_Reset
        SNDDEV_ERROR_Restart
        SNDDEV_ERROR_GetPosition
        SNDDEV_ERROR_Write
        SNDDEV_ERROR_Pause
        SNDDEV_ERROR_Stop
        SNDDEV_ERROR_Start
        SNDDEV_ERROR_AddBuffer
        SNDDEV_ERROR_Query
    End Enum
    ''' <summary>
    ''' Each value is a whole multiple of &amp;H1000000, so the pair number sits in bits 24 and up;
    ''' for example, Rear is 4 * &amp;H1000000.
    ''' </summary>
    Public Enum SpeakerPairEnum
        IgnoreSpeakerConfig = &H0
        OUT1_Speaker_Front = &H1000000
        OUT2_Speaker_Side = &H2000000
        OUT3_Speaker_CenLFE = &H3000000
        OUT4_Speaker_Rear = &H4000000
    End Enum
    Public Enum AudioSpeakersEnum
        ''' <summary>
        ''' Speakers_Ignore is -1, so Speakers_1_And_2 is 0 and each later pair adds 1, giving
        ''' Speakers_7_And_8 the value 3.
        ''' </summary>
        Speakers_Ignore = -1
        Speakers_1_And_2
        Speakers_3_And_4
        Speakers_5_And_6
        Speakers_7_And_8
    End Enum

    ''' <summary>
    ''' Enum to define the possible Audio Player Status
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum PlayerStatus
        NOT_INITIALIZED
        STOPPED
        PLAYING
        PAUSED
        COMPLETED
        ERROR_CONDITION
    End Enum
End Namespace
