Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Devices.SerialRemote
Imports Xunit

''' <summary>
''' The control interface's TCP transport on 127.0.0.1, on the port its setting names, in an
''' AppDomain whose config sets that port: commands framed by "!" and CR reach the interface
''' whole, replies reach the client, and byte 04h ends the session.
''' </summary>
Public Class SerialRemoteTests
    Implements IDisposable

    Private ReadOnly Folder As String = MediaTestFiles.NewFolder("serialremote")
    Private ReadOnly Port As Integer
    Private ReadOnly _Domain As AppDomain
    Private ReadOnly Host As SerialRemoteHost

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim config As String = Path.Combine(Folder, "remote.config")
        File.WriteAllText(config,
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings>" &
            "<add key=""CSISocketsPort"" value=""" & Port & """ />" &
            "<add key=""CSIMessageDelay"" value=""10"" />" &
            "</appSettings></configuration>")
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config}
        _Domain = AppDomain.CreateDomain("SerialRemoteTests", Nothing, setup)
        Host = CType(_Domain.CreateInstanceAndUnwrap(GetType(SerialRemoteHost).Assembly.FullName, GetType(SerialRemoteHost).FullName), SerialRemoteHost)
        Host.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Close()
        AppDomain.Unload(_Domain)
        Directory.Delete(Folder, True)
    End Sub

    Private Shared Function ReadLine(ByVal s As NetworkStream) As String
        Dim sb As New System.Text.StringBuilder
        Do
            Dim b As Integer = s.ReadByte()
            If b < 0 OrElse b = 13 Then Return sb.ToString
            sb.Append(ChrW(b))
        Loop
    End Function

    <Fact>
    Public Sub FramedCommandsArriveWholeAndRepliesGoBackUntilTheSessionEnds()
        Using client As New TcpClient()
            ' the listener starts on its own thread
            For i As Integer = 1 To 50
                Try
                    client.Connect(IPAddress.Loopback, Port)
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            client.ReceiveTimeout = 5000
            Dim s As NetworkStream = client.GetStream()
            ' bytes outside a frame are dropped; a frame may come in pieces
            Dim first As Byte() = System.Text.Encoding.ASCII.GetBytes("xx!power,zon2,")
            s.Write(first, 0, first.Length)
            Threading.Thread.Sleep(50)
            Dim rest As Byte() = System.Text.Encoding.ASCII.GetBytes("pwron" & vbCr & "!VERSION" & vbCr)
            s.Write(rest, 0, rest.Length)
            Assert.Equal("*!power,zon2,pwron", ReadLine(s))
            Assert.Equal("*!VERSION", ReadLine(s))

            s.WriteByte(4)
            Assert.Equal(-1, s.ReadByte())
        End Using
        Assert.Equal({"!power,zon2,pwron" & vbCr, "!VERSION" & vbCr}, Host.Received)
    End Sub
End Class

''' <summary>
''' The TCP interface inside the test's AppDomain; it answers each command with "*" and the command.
''' </summary>
Public Class SerialRemoteHost
    Inherits MarshalByRefObject

    Private Device As SerialOverEtherInterface
    Private ReadOnly _Received As New List(Of String)

    Public Sub Start()
        Device = New SerialOverEtherInterface
        AddHandler Device.MessageReceivedEvent, Sub(m)
                                                    SyncLock _Received
                                                        _Received.Add(m)
                                                    End SyncLock
                                                    Device.SendMessage("*" & m)
                                                End Sub
        Device.Open()
    End Sub

    Public Function Received() As String()
        SyncLock _Received
            Return _Received.ToArray
        End SyncLock
    End Function

    Public Sub Close()
        Device.Close()
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
