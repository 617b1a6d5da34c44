''' <summary>
''' Two integer enums name image layout modes and image formats, numbered from zero in declaration
''' order.
''' </summary>
Public Enum ImageModeEnum As Integer
    Raw
    AspectFill
    AspectFit
    ScaleToFit
    TopLeft
    TopCenter
    TopRight
    CenterLeft
    Center
    CenterRight
    BottomLeft
    BottomCenter
    BottomRight
    MinAspectFit
End Enum

Public Enum ImageTypeEnum As Integer
    PNG
    JPG
End Enum
