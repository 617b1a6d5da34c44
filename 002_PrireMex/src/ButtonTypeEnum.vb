''' <summary>
''' How a Button behaves when clicked; the client script receives it as its integer value.
''' </summary>
Public Enum ButtonTypeEnum
    PushButton = 0
End Enum
