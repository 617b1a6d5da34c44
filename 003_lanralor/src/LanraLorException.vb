''' <summary>
''' Carries an integer error code alongside an optional message, so callers can branch on the code.
''' The code is fixed at construction and exposed read-only.
''' </summary>
Public Class LanraLorException
    Inherits Exception
    Private _ErrorCode As Integer
    Public Sub New(ByVal errorCode As Integer)
        MyBase.new()
        _ErrorCode = errorCode
    End Sub
    Public Sub New(ByVal errorCode As Integer, ByVal message As String)
        MyBase.New(message)
        _ErrorCode = errorCode
    End Sub
    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return _ErrorCode
        End Get
    End Property
End Class
