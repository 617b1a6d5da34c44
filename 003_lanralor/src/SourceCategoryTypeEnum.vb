''' <summary>
''' Distinct bits 1, 2, 4, 8 let categories combine with Or; none equals zero.
''' </summary>
Public Enum SourceCategoryTypeEnum As Integer
    MediaPlayerType = 1 << 0
    TunerType = 1 << 1 ' TunerType devices are devices can pick up over the air. i.e. AM/FM Tuners and VHF/UHF TV Tuners
    ExternalDeviceType = 1 << 2 ' i.e. Cablebox or Satterite box
    BrowserControlledDeviceType = 1 << 3 ' i.e. Tivo, Media Center or Internet TV devices that require the use an on screen remote over an exisitng HDTV TV.
End Enum
