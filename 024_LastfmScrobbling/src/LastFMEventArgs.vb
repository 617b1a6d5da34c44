''' <summary>
''' An exception that carries a numeric error code alongside its message text.
''' </summary>
Public Class LastFmEventArgs
    Inherits Exception

    Public ErrorCode As Integer

    Sub New(ByVal errCode As Integer, ByVal errMessage As String)
        MyBase.New(errMessage)
        ErrorCode = errCode
    End Sub

End Class
