Namespace AVMatrixSwitch

    ''' <summary>
    ''' A key pressed on a zone's keypad, with the source the zone was on.
    ''' </summary>
    Public Class KeypadEventArgs
        Inherits EventArgs
        Public Zone As Integer
        Public Source As Integer
        Public Key As Remote.AVKeypadButtons

        Public Sub New(ByVal Zone As Integer, ByVal Source As Integer, ByVal Key As Remote.AVKeypadButtons)
            Me.Zone = Zone
            Me.Source = Source
            Me.Key = Key
        End Sub
    End Class

End Namespace
