''' <summary>
''' Three distinct values: None is 0, Mute 1, Page 2.
''' </summary>
Public Enum MutePageTypeEnum
    None = 0

    Mute = 1
    Page = 2

End Enum
