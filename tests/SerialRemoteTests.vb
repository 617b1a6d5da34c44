Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Devices.SerialRemote
Imports Xunit

''' <summary>
''' The serial/Ethernet control API as the service program joins it: SerialAPI over the TCP
''' interface (port from the CSISocketsPort setting, reached on 127.0.0.1) acting through the system
''' service on the zones of the LanraLor Demo matrix, all in an AppDomain of its own whose config
''' points ApplicationDataPath (License.xml) at a temp folder.
''' </summary>
<Collection("Music services")>
Public Class SerialRemoteTests
    Implements IDisposable

    Private ReadOnly Folder As String = MediaTestFiles.NewFolder("serialremote")
    ''' <summary>
    ''' Chosen once in the constructor and written into the config, so the service listens and the
    ''' client connects on the same number.
    ''' </summary>
    Private ReadOnly Port As Integer
    Private ReadOnly _Domain As AppDomain
    Private ReadOnly Host As SerialRemoteHost
    Private ReadOnly Client As New TcpClient()
    Private Stream As NetworkStream

    Public Sub New()
        ' A listener on port 0 gets a free loopback port from the system; stopping it at once
        ' leaves that port for the service to bind.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim config As String = Path.Combine(Folder, "remote.config")
        ' The new domain reads these settings because its ConfigurationFile is this file; the
        ' presence of the sockets-port key is what makes Start choose the TCP transport.
        Call <configuration><appSettings>
                 <add key="ApplicationDataPath" value=<%= Folder %>/>
                 <add key="CSISocketsPort" value=<%= CStr(Port) %>/>
                 <add key="CSIMessageDelay" value="10"/>
                 <add key="CSIEnableHeartBeat" value="false"/>
             </appSettings></configuration>.Save(config)
        ' the service's media libraries open the artwork cache files for themselves alone
        Devices.WMPInterface.AlbumArtworkCache.Close()
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config}
        _Domain = AppDomain.CreateDomain("SerialRemoteTests", Nothing, setup)
        ' The host derives from MarshalByRefObject, so this is a proxy and every call on Host runs
        ' inside the new domain with its own config and globals.
        Host = CType(_Domain.CreateInstanceAndUnwrap(GetType(SerialRemoteHost).Assembly.FullName, GetType(SerialRemoteHost).FullName), SerialRemoteHost)
        Host.Start()
        ' the listener starts on its own thread
        For i As Integer = 1 To 50
            ' Up to 50 tries 100 ms apart; the connection is refused until the listener's thread
            ' is up. If every try fails, GetStream below throws because the client never
            ' connected.
            Try
                Client.Connect(IPAddress.Loopback, Port)
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        ' Without this a missing reply would block ReadByte forever; after five seconds it throws
        ' instead.
        Client.ReceiveTimeout = 5000
        Stream = Client.GetStream()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Client.Close()
        Host.Close()
        MusicServicesDomain.Unload(_Domain)
        Directory.Delete(Folder, True)
    End Sub

    Private Sub Send(ByVal text As String)
        ' Characters outside ASCII go out as '?'; nothing is appended, so callers add the CR that
        ' ends a frame.
        Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(text)
        Stream.Write(bytes, 0, bytes.Length)
    End Sub

    Private Function ReadLine() As String
        Dim sb As New System.Text.StringBuilder
        Do
            Dim b As Integer = Stream.ReadByte()
            ' A CR (13) ends the line and is dropped; end of stream returns what was collected,
            ' possibly empty. Every other byte, LF included, becomes one character.
            If b < 0 OrElse b = 13 Then Return sb.ToString
            sb.Append(ChrW(b))
        Loop
    End Function

    ''' <summary>Sends a command and reads lines up to and including the first that starts with reply.</summary>
    Private Function Command(ByVal text As String, ByVal reply As String) As List(Of String)
        Send(text & vbCr)
        Dim lines As New List(Of String)
        ' Lines that don't start with reply, such as unprompted zone reports, stay in the list
        ' before the matching one, which is Last. A longer prefix such as "*ZINFO,ZON3,PWRON,SRC2"
        ' also skips reports of the same zone in an older state.
        Do
            lines.Add(ReadLine())
        Loop Until lines.Last.StartsWith(reply)
        Return lines
    End Function

    <Fact>
    Public Sub ZoneCommandsAreAcknowledgedActOnTheMatrixAndAreReported()
        ' bytes outside a frame are dropped; a frame may come in pieces; commands are uppercased
        Send("xx!power,zon3,")
        ' The pause lets the first piece arrive alone, so the server must join a frame split over
        ' two reads.
        Threading.Thread.Sleep(50)
        ' This piece plus Command's CR completes "!power,zon3,pwron", and the reply comes back
        ' upper-cased.
        Assert.Equal("*POWER,ZON3,PWRON", Command("pwron", "*POWER").Last)
        Command("!VOLUME,ZON3,VOL30", "*VOLUME,ZON3,VOL30")
        Command("!SRCCHG,ZON3,SRC2", "*SRCCHG,ZON3,SRC2")
        Assert.Equal("*ZINFO,ZON3,PWRON,SRC2,VOL30,MUTOFF", Command("!ZINFO,ZON3", "*ZINFO,ZON3,PWRON,SRC2").Last)
        ' Wire numbers are one-based, the service's IDs zero-based: ZON3 is zone 2 and SRC2 is
        ' source 1, hence {True, 1, 30}.
        Assert.Equal({True, 1, 30}, Host.Zone(2))

        Assert.Equal("*SYSINFO,ZON12,ZGP0,SRC9,DNDON,PTYOFF,LCKON,MSTOFF", Command("!SYSINFO", "*SYSINFO").Last)
        Assert.Equal("*ZNAME,ZON1,NAM""Kitchen""", Command("!ZNAME,ZON1", "*ZNAME").Last)
        Assert.Equal("*NPINFO,SRC2,STS" & CInt(Remote.NowPlayingStatusEnum.Stopped) & ",LIN1"""",LIN2"""",LIN3"""",LIN4""""",
                     Command("!NPINFO,ZON3", "*NPINFO").Last)

        ' a change made elsewhere is reported unprompted
        Host.SetVolume(4, 20)
        ' No command was sent, so the report is read as it comes: service zone 4 shows as ZON5,
        ' still off and on source 0 as SRC1.
        Assert.Equal("*ZINFO,ZON5,PWROFF,SRC1,VOL20,MUTOFF", ReadLine())

        ' byte 04h ends the session
        Stream.WriteByte(4)
        Assert.Equal(-1, Stream.ReadByte())
    End Sub

    <Fact>
    Public Sub APresetSavesZonesAndRestoresThem()
        ' "T" plus eight upper-case hex digits of a new GUID, so a preset file left by an earlier
        ' run is not reused.
        Dim name As String = "T" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper
        ' Several ZON fields apply one command to each zone listed: wire zones 2 and 4, service
        ' zones 1 and 3.
        Command("!POWER,ZON2,ZON4,PWRON", "*POWER")
        Command("!VOLUME,ZON2,ZON4,VOL40", "*VOLUME")
        Command("!SAVE,ZON2,ZON4,NAM""" & name & """", "*SAVE")
        Try
            Command("!VOLUME,ZON2,VOL10", "*VOLUME")
            Command("!POWER,ZON4,PWROFF", "*POWER")
            ' Restoring undoes both changes made after the save: zone 2's volume 10 and zone 4's
            ' power off.
            Command("!RESTORE,NAM""" & name & """", "*RESTORE")
            Assert.Equal({True, 0, 40}, Host.Zone(1))
            Assert.Equal({True, 0, 40}, Host.Zone(3))
        Finally
            Host.DeletePreset(name)
        End Try
    End Sub
End Class

''' <summary>
''' The same API over a serial line: a pty pair (socat) whose one end is the port the CSICommPort
''' and SerialPortNameFormat settings name; the test holds the other end.
''' </summary>
<Collection("Music services")>
Public Class SerialRemotePortTests
    <Fact>
    Public Sub CommandsOverTheSerialLineAreAcknowledged()
        Dim folder As String = MediaTestFiles.NewFolder("serialport")
        ' The service opens the ttyS3 end as its serial port; the test writes and reads the
        ' controller end.
        Dim socat As Process = PtyPair.Start(Path.Combine(folder, "controller"), Path.Combine(folder, "ttyS3"))
        Dim domain As AppDomain = Nothing
        Try
            Dim config As String = Path.Combine(folder, "remote.config")
            ' Without a sockets-port key Start picks the serial transport; port 3 substituted into
            ' the name format gives the ttyS3 link made above.
            Call <configuration><appSettings>
                     <add key="ApplicationDataPath" value=<%= folder %>/>
                     <add key="CSICommPort" value="3"/>
                     <add key="UseDotNetSerialPort" value="false"/>
                     <add key="SerialPortNameFormat" value=<%= Path.Combine(folder, "ttyS{0}") %>/>
                     <add key="CSIMessageDelay" value="10"/>
                     <add key="CSIEnableHeartBeat" value="false"/>
                 </appSettings></configuration>.Save(config)
            Devices.WMPInterface.AlbumArtworkCache.Close()
            domain = AppDomain.CreateDomain("SerialRemotePortTests", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
            Dim host As SerialRemoteHost = CType(domain.CreateInstanceAndUnwrap(GetType(SerialRemoteHost).Assembly.FullName, GetType(SerialRemoteHost).FullName), SerialRemoteHost)
            host.Start()
            Try
                ' A buffer size of 1 passes each written byte straight to the pty and reads one
                ' byte at a time.
                Using line As New FileStream(Path.Combine(folder, "controller"), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
                    Dim command As Byte() = System.Text.Encoding.ASCII.GetBytes("!power,zon6,pwron" & vbCr)
                    line.Write(command, 0, command.Length)
                    line.Flush()
                    Dim reply As New System.Text.StringBuilder
                    ' ReadByte blocks, so reading runs on a task that the test can stop waiting
                    ' for after five seconds, reporting what had arrived.
                    Dim read As Threading.Tasks.Task(Of String) = Threading.Tasks.Task.Run(
                        Function()
                            Do Until reply.ToString.EndsWith("*POWER,ZON6,PWRON" & vbCr)
                                reply.Append(ChrW(line.ReadByte()))
                            Loop
                            Return reply.ToString
                        End Function)
                    Assert.True(read.Wait(5000), "no acknowledgement: " & reply.ToString)
                    ' ZON6 on the wire is service zone 5; element 0 is its power.
                    Assert.True(CBool(host.Zone(5)(0)))
                End Using
            Finally
                host.Close()
            End Try
        Finally
            If domain IsNot Nothing Then MusicServicesDomain.Unload(domain)
            socat.Kill()
            socat.WaitForExit()
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class

''' <summary>The service's side: Demo matrix, system service, TCP interface and SerialAPI, as MainApp joins them.</summary>
Public Class SerialRemoteHost
    Inherits MarshalByRefObject

    Private Device As CommInterface
    Private Api As SerialAPI
    Private Svc As BelnoVio.SystemSvc

    Public Sub Start()
        ' These set this domain's globals: the Demo matrix becomes current before the service that
        ' acts on it is created.
        Dim demo As New Devices.AVMatrixSwitch.LanraLorDemo(Devices.BaseObjects.BaseGlobals.RootObj)
        demo.Init()
        Devices.AVMatrixSwitch.CurrentMatrix.Matrix = demo
        ApplicationGlobals.Globals.glbRadioDB = New RadioLibrary.Radio.RadioDataBase
        Svc = New BelnoVio.SystemSvc
        ' Until this is true the service's gate serves nothing, as SystemSvcLicenceTests shows.
        LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized = True
        ' the transport the settings name, as MainApp picks it
        If System.Configuration.ConfigurationManager.AppSettings("CSISocketsPort") IsNot Nothing Then
            Device = New SerialOverEtherInterface
        Else
            Device = New SerialInterface
        End If
        ' Only when the transport opens is the API attached to it and to the service.
        If Device.Open() Then
            Api = New SerialAPI
            Api.Open(Device, Svc)
        End If
    End Sub

    ''' <summary>Power, source and volume of a zone.</summary>
    Public Function Zone(ByVal id As Integer) As Object()
        ' Boxed values in the order power, source, volume, compared in the tests with arrays like
        ' {True, 1, 30}.
        Dim z As BelnoVio.ZoneInfo = Svc.GetZoneInfo(id)
        Return {z.Power, z.SourceID, z.Volume}
    End Function

    Public Sub SetVolume(ByVal id As Integer, ByVal volume As Integer)
        Svc.SetZoneVolume(id, volume)
    End Sub

    Public Sub DeletePreset(ByVal name As String)
        ' where SerialAPI keeps it
        File.Delete(CStr(GetType(SerialAPI).GetMethod("GetPresetPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Api, {name})))
    End Sub

    Public Sub Close()
        Api.Close()
        Device.Close()
        Svc.Close()
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        ' A Nothing lease never expires, so the test's proxy stays usable however long a test
        ' runs.
        Return Nothing
    End Function
End Class
