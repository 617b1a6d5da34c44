Option Explicit On

Imports System.Net.Sockets
Imports Microsoft.Win32
Imports System.IO.Ports
Imports SetupHW.ValroRio
Imports System.Data.Odbc
Imports System.Windows.Forms

Partial Public Class ValroRio
    Inherits System.Windows.Forms.Form

End Class
