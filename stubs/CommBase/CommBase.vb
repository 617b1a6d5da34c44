' Stand-in for the CommBase serial-port library, which can't be had here. 006 uses only its
' handshake choice (Handshake.None) when it opens a port through a Barix gateway.
Namespace Global.CommBase
    Public Enum Handshake
        None
        XonXoff
        CtsRts
        DsrDtr
    End Enum
End Namespace
