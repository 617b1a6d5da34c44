' Carries per-socket receive state: a two-byte buffer, the socket, a queue of received bytes and
' shutdown flags.
Imports System.Net.Sockets

Namespace SerialInterface

    Public Class ASyncReceiveStateInfo
        Public CharBuffer As Byte() = New Byte(1) {}
        Public CurrSocket As Socket
        Public RxBytes As Queue
        Public Shutdown As Boolean
        Public Disposing As Boolean
    End Class

End Namespace
