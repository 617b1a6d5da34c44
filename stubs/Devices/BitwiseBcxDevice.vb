' Stand-in for a Bitwise BCX controller, which can't be had here. A plain device on 127.0.0.1:
' it answers the UDP discovery command on the discovery port with its description (sent as a
' broadcast on the loopback network, where the discovery listener hears it), and on its TCP
' port it answers macro name and state (user variable) requests and logs every command it is
' sent. Its macros and variables are those it is given.
Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class BitwiseBcxDevice
    Implements IDisposable

    Private ReadOnly Udp As UdpClient
    Private ReadOnly Tcp As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly _Commands As New List(Of String)
    Private ReadOnly States As New Dictionary(Of Integer, Integer)
    Private ReadOnly DiscoveryPort As Integer
    Public ReadOnly Name As String
    Public ReadOnly MACAddress As String
    Public ReadOnly Macros As String()

    Public Sub New(ByVal name As String, ByVal macAddress As String, ByVal discoveryPort As Integer, ByVal ParamArray macros As String())
        Me.Name = name
        Me.MACAddress = macAddress
        Me.Macros = macros
        Me.DiscoveryPort = discoveryPort
        Tcp.Start()
        AcceptNext()
        Udp = New UdpClient()
        Udp.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        Udp.EnableBroadcast = True
        Udp.Client.Bind(New IPEndPoint(IPAddress.Loopback, discoveryPort))
        Udp.BeginReceive(AddressOf Discovered, Nothing)
    End Sub

    Public ReadOnly Property TcpPort() As Integer
        Get
            Return CType(Tcp.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>The TCP commands received so far, in order, without the closing CR.</summary>
    Public Function Commands() As String()
        SyncLock _Commands
            Return _Commands.ToArray()
        End SyncLock
    End Function

    Private Sub Discovered(ByVal ar As IAsyncResult)
        Dim from As IPEndPoint = Nothing
        Dim data As Byte()
        Try
            data = Udp.EndReceive(ar, from)
        Catch ex As Exception
            Return ' closed
        End Try
        If Encoding.ASCII.GetString(data).StartsWith("bwc:discover:") Then
            ' bws:discover:name:mac:ip:tcp port:udp in:udp out:firmware:build date:type:hardware:description:
            Dim reply As String = String.Format("bws:discover:{0}:{1}:127.0.0.1:{2}:{3}:{3}:1.0:2010-01-01:BCX:1:stand-in:", Name, MACAddress, TcpPort, DiscoveryPort)
            Dim b As Byte() = Encoding.ASCII.GetBytes(reply)
            Udp.Send(b, b.Length, New IPEndPoint(IPAddress.Parse("127.255.255.255"), DiscoveryPort))
        End If
        Try
            Udp.BeginReceive(AddressOf Discovered, Nothing)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AcceptNext()
        Tcp.BeginAcceptTcpClient(Sub(ar)
                                     Dim client As TcpClient
                                     Try
                                         client = Tcp.EndAcceptTcpClient(ar)
                                     Catch ex As Exception
                                         Return ' stopped
                                     End Try
                                     AcceptNext()
                                     Dim t As New Threading.Thread(Sub() Serve(client))
                                     t.IsBackground = True
                                     t.Start()
                                 End Sub, Nothing)
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Dim pending As New StringBuilder
        Dim buf(1023) As Byte
        Try
            Using client
                Dim s As NetworkStream = client.GetStream()
                Do
                    Dim n As Integer = s.Read(buf, 0, buf.Length)
                    If n <= 0 Then Exit Do
                    pending.Append(Encoding.ASCII.GetString(buf, 0, n))
                    Dim text As String = pending.ToString()
                    Dim cr As Integer = text.IndexOf(vbCr)
                    While cr >= 0
                        Dim reply As String = Answer(text.Substring(0, cr))
                        If reply IsNot Nothing Then
                            Dim r As Byte() = Encoding.ASCII.GetBytes(reply & vbCr)
                            s.Write(r, 0, r.Length)
                        End If
                        text = text.Substring(cr + 1)
                        cr = text.IndexOf(vbCr)
                    End While
                    pending.Clear().Append(text)
                Loop
            End Using
        Catch ex As Exception
            ' the controller's client closed the connection
        End Try
    End Sub

    Private Function Answer(ByVal cmd As String) As String
        SyncLock _Commands
            _Commands.Add(cmd)
        End SyncLock
        Dim f As String() = cmd.Split(":"c)
        If cmd.StartsWith("bwc:get:macro:") Then
            Dim i As Integer = CInt(f(3))
            If i >= 1 AndAlso i <= Macros.Length Then Return String.Format("bwr:macro:{0}:2:{1}:", i, Macros(i - 1))
            Return "NAK:"
        ElseIf cmd.StartsWith("bwc:set:state:") Then
            SyncLock States
                States(CInt(f(3))) = CInt(f(4))
            End SyncLock
            Return String.Format("bwr:set:state:{0}:{1}:", f(3), f(4))
        ElseIf cmd.StartsWith("bwc:get:state:") Then
            Dim v As Integer
            SyncLock States
                States.TryGetValue(CInt(f(3)), v)
            End SyncLock
            Return String.Format("bwr:get:state:{0}:{1}:", f(3), v)
        End If
        Return Nothing ' bwc:macro:n: runs the macro and has no reply
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Udp.Close()
        Tcp.Stop()
    End Sub
End Class
