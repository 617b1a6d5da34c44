' Stand-in for the client of the online activation server, which can't be had here. It never
' reaches a server and refuses every request: the server is unavailable.

''' <summary>
''' Activates and deactivates a serial number for a system ID; here every request is refused.
''' </summary>
Public Class AWSActivationService
    Public Function ActivateSerialNumber(ByVal SerialNumber As String, ByVal SystemID As String) As ActivationErrors
        Return ActivationErrors.ActivationServerUnavailable
    End Function

    Public Function DeactivateSerialNumber(ByVal SerialNumber As String, ByVal SystemID As String) As ActivationErrors
        Return ActivationErrors.ActivationServerUnavailable
    End Function
End Class
