Namespace AVMatrixSwitch

#Region "Enums"
    ''' <summary>
    ''' NotUsed is 0, so an unassigned parameter type means that no parameter is sent.
    ''' </summary>
    Friend Enum CommandParamTypes
        NotUsed             '.Source,Zones must precede each assignment (1..6)
        Source
        Zone
        Group               '.Strings of digits separated by commas. 11-16. For multiple groups, send separate strings.
        StringInQuotes
        [String]
        SingleDigit
        TwoDigit
        FourDigit
        Tuner
        PlusMinus           '.One placeholder character replaced by the value's text.
    End Enum
#End Region

End Namespace
