' Holds a shared helper that tests whether a string has any characters.
Imports System
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports Devices
Imports Remote
Imports Devices.AVMatrixSwitch

Imports System.Net.Sockets


Module Helper

    ''' <summary>
    ''' Returns True for any non-empty string, so " " returns True.
    ''' </summary>
    Public Function StringNotNullEmptyOrBlank(ByVal str As String) As Boolean
        If String.IsNullOrEmpty(str) Then
            Return False
        Else
            If str.Length > 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

End Module
