' Declares the abstract serial port that concrete ports implement, with events for received bytes
' and receive errors. It also provides a factory that picks the implementation from application
' settings.
Imports System.Management
Imports System.IO.Ports
Imports System.Configuration
Imports System.Net.Sockets

Imports Devices.SerialInterface

Namespace SerialInterface

Public MustInherit Class SerialPortBase

    Public Event RxByte(ByVal ByteReceived As Byte)
    Public Event RxException(ByVal message As String)

    Public MustOverride Property BaudRate() As Integer
    Public MustOverride Property COMPort() As Integer
    Public MustOverride Property DataBits() As Integer
    Public MustOverride Property Handshake() As Handshake
    Public MustOverride Property Parity() As Parity
    Public MustOverride Property StopBits() As StopBits
    Public MustOverride Function Online() As Boolean
    Public MustOverride Function SendCommand(ByVal Command As String) As Boolean
    Public MustOverride Function SendCommand(ByVal Buffer As Byte(), ByVal Count As Integer) As Boolean
    Public MustOverride Sub Flush()
    Public MustOverride Function Open() As Boolean
    Public MustOverride Sub Close()

    Public Sub New(ByVal COMPort As Integer, ByVal Baud As Integer, ByVal HS As Handshake)
    End Sub

    ''' <summary>
    ''' Derived classes call this to raise RxByte, because an event can only be raised from the
    ''' class that declares it.
    ''' </summary>
    Public Overridable Sub RxByteReceived(ByVal ByteReceived As Byte)
        RaiseEvent RxByte(ByteReceived)
    End Sub

    Public Overridable Sub RxExceptionRaised(ByVal Message As String)
        RaiseEvent RxException(Message)
    End Sub

    Public Shared Function GetSerialPort(ByVal COMPort As Integer, ByVal Baud As Integer, ByVal HS As Handshake) As SerialPortBase
        'default is the DotNet implementation. user can override by setting the UseDotNetSerialPort setting to "false" or 0
        If ConfigurationManager.AppSettings("UseDotNetSerialPort") IsNot Nothing Then
            ' The setting is converted to a Boolean, so "false" or "0" select OriginalSerialPort.
            ' "true" or any non-zero number keep the default, and text that cannot be converted
            ' raises InvalidCastException.
            If Not CType(ConfigurationManager.AppSettings("UseDotNetSerialPort"), Boolean) Then
                Return New OriginalSerialPort(COMPort, Baud, HS)
            End If
        End If

        ' Reached when the setting is absent or converts to True.
        Return New DotNetSerialPort(COMPort, Baud, HS)
    End Function

End Class

End Namespace
