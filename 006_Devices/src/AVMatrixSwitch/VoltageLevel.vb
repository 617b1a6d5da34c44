' Gives the two states of a two-level signal fixed numbers: Low is 0 and High is 1.
Namespace AVMatrixSwitch
    Public Enum VoltageLevel
        Low = 0
        High = 1
    End Enum
End Namespace
