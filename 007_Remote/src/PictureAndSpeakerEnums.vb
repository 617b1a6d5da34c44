''' <summary>
''' Orientation flags where All is both, and speaker pairs numbered 0-3 with Ignore at -1.
''' </summary>
Public Enum PictureFormatEnum
    Portrait = 1
    Landscape = 2
    All = 3     ' Logical OR of above
End Enum

Public Enum SoundDeviceSpeakersEnum
    Speakers_Ignore = -1
    Speakers_1_And_2 = 0
    Speakers_3_And_4 = 1
    Speakers_5_And_6 = 2
    Speakers_7_And_8 = 3

End Enum
