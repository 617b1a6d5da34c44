Public Enum RussoundKeypadColorEnum
    ''' <summary>
    ''' None (0) is distinct from Amber, the built-in default.
    ''' </summary>
    None = 0
    Amber = 1       ' Built-in default
    Green = 2
End Enum
