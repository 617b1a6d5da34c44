''' <summary>
''' Event data of SelectMusicControl: the tab letter or filter text the event is about (Nothing
''' when none), and whether a PageBack found nothing to go back to.
''' </summary>
Public Class SelectMusicEventArgs
    Inherits EventArgs
    Public Sub New(ByVal Argument As String)
        Me.Argument = Argument
    End Sub
    Public ReadOnly Argument As String
    Public ReturnToHomePage As Boolean
End Class
