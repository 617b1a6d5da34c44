''' <summary>
''' Event data of MusicQueue.PageBack: whether there was nothing to go back to.
''' </summary>
Public Class MusicControlEventArgs
    Inherits EventArgs
    Public ReturnToHomePage As Boolean
End Class
