''' <summary>
''' Keypad choices numbered 0 to 3 in declaration order, with UNO_S2 first.
''' </summary>
Public Enum RussoundKeypadEnum
    UNO_S2
    UNO_S1
    BOTH_UNO_S1_S2
    KPL
End Enum
