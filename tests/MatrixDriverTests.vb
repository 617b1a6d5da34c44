Imports System.Net
Imports System.Net.Sockets
Imports Devices.AVMatrixSwitch
Imports Devices.BaseObjects
Imports Xunit

''' <summary>
''' The device end of a Barix serial gateway: a TCP listener on 127.0.0.1 at the BarixSerialTcpPort
''' setting. It keeps what the driver sends and writes back what a test gives it.
''' </summary>
Friend NotInheritable Class GatewayEnd
    Implements IDisposable

    ''' <summary>
    ''' The listener is on loopback at the port the BarixSerialTcpPort setting gives. Client is the
    ''' one driver connection that Accept takes, and Received holds only the bytes of the last
    ''' ReadUntil.
    ''' </summary>
    Private ReadOnly Listener As TcpListener
    Private Client As TcpClient
    Private ReadOnly Received As New List(Of Byte)

    Public Sub New()
        Listener = New TcpListener(IPAddress.Loopback, CInt(System.Configuration.ConfigurationManager.AppSettings("BarixSerialTcpPort")))
        ' The port may still be held for a moment by a connection just closed; wait for it.
        Dim until As Date = Now.AddSeconds(10)
        Do
            ' Start throws a SocketException while the port is still taken. The exception filter
            ' retries every 200 ms until the ten seconds run out; after that the exception is no
            ' longer caught and the constructor fails.
            Try
                Listener.Start()
                Exit Do
            Catch ex As SocketException When Now < until
                Threading.Thread.Sleep(200)
            End Try
        Loop
    End Sub

    ''' <summary>Points the matrix at this end over the Barix TCP path, starts it and waits for it to connect.</summary>
    Public Sub Connect(ByVal matrix As AVMatrixSwitchBase)
        ' The Barix address and flag are set before Init, so Init opens the TCP path to this
        ' listener instead of a serial port. Accept then waits until that connection arrives.
        matrix.BarixIPAddress.Value = "127.0.0.1"
        matrix.BarixPort.Value = True
        matrix.Init()
        Accept()
    End Sub

    ''' <summary>Points the tuner at this end over the Barix TCP path on port 2 and waits for it to connect (a port change reopens it).</summary>
    Public Sub Connect(ByVal tuner As AVSource_Tuner_RS232)
        tuner.BarixIPAddress.Value = "127.0.0.1"
        tuner.BarixPort.Value = True
        tuner.Port.Value = 2
        Accept()
    End Sub

    ''' <summary>Waits for the driver to connect.</summary>
    Public Sub Accept()
        ' The accept is awaited for at most 5 s, so a driver that never connects fails the test
        ' instead of hanging it. The 4 s receive timeout makes each later read throw instead of
        ' blocking forever when the driver stays silent.
        Dim pending = Listener.AcceptTcpClientAsync()
        Assert.True(pending.Wait(5000), "the driver did not connect")
        Client = pending.Result
        Client.ReceiveTimeout = 4000
    End Sub

    ''' <summary>Reads until the bytes read end with the terminator, and returns them.</summary>
    Public Function ReadUntil(ByVal terminator As Byte) As Byte()
        ' Reads one byte at a time so that nothing past the terminator is taken from the stream,
        ' and the next call starts at the following frame. A Read that returns 0 (connection
        ' closed) fails the Assert. Received is cleared first, so the result holds only this
        ' frame, terminator included.
        Dim one(0) As Byte
        Received.Clear()
        Do
            Assert.Equal(1, Client.GetStream().Read(one, 0, 1))
            Received.Add(one(0))
        Loop Until one(0) = terminator
        Return Received.ToArray()
    End Function

    Public Function ReadLine() As String
        ' Lines end at carriage return (13), which is trimmed so callers compare the bare command
        ' text.
        Return Text.Encoding.ASCII.GetString(ReadUntil(13)).TrimEnd(ChrW(13))
    End Function

    ''' <summary>Reads lines until one starts with the prefix, and returns that line.</summary>
    Public Function ReadLineStartingWith(ByVal prefix As String) As String
        Dim line As String
        Do
            ' Lines before the wanted one are dropped, such as polls the driver sends on its own.
            ' If no matching line comes, the receive timeout ends the wait with an exception.
            line = ReadLine()
        Loop Until line.StartsWith(prefix)
        Return line
    End Function

    Public Function ReadBytes(ByVal count As Integer) As Byte()
        ' Reads exactly count bytes, one per Read call, for frames that have a fixed length and no
        ' terminator byte.
        Dim bytes(count - 1) As Byte
        For i As Integer = 0 To count - 1
            Assert.Equal(1, Client.GetStream().Read(bytes, i, 1))
        Next
        Return bytes
    End Function

    Public Sub Send(ByVal bytes() As Byte)
        Client.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    Public Sub Send(ByVal line As String)
        Send(Text.Encoding.ASCII.GetBytes(line))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The accepted client is closed before the listener stops. Client is Nothing if Accept
        ' never ran, so that case is skipped.
        If Client IsNot Nothing Then Client.Close()
        Listener.Stop()
    End Sub
End Class

''' <summary>The device end of a serial line: a socat pty pair linked at two paths.</summary>
Friend Module PtyPair
    ''' <summary>Starts socat and waits (5 s at most) for both links to be there.</summary>
    Public Function Start(ByVal onePath As String, ByVal otherPath As String) As Process
        ' socat creates two pseudo-terminals in raw mode with echo off and links them at the two
        ' paths, so bytes written at one path come out unchanged at the other.
        Dim socat As Process = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & onePath & " pty,raw,echo=0,link=" & otherPath) With {.UseShellExecute = False})
        ' Polls up to 100 × 50 ms = 5 s for both links. If they never appear, the process is still
        ' returned, and the caller's open of the path is what fails.
        For i As Integer = 1 To 100
            If IO.File.Exists(onePath) AndAlso IO.File.Exists(otherPath) Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Return socat
    End Function
End Module

''' <summary>
''' Every test here builds its driver under the shared BaseGlobals.RootObj. Because they are in one
''' named xUnit collection, they run one at a time rather than in parallel.
''' </summary>
<Collection("Devices object tree")>
Public Class MatrixDriverTests

    ''' <summary>
    ''' Device replies are applied asynchronously to the test, so tests poll every 20 ms for up to 5
    ''' s. The final Assert checks the condition once more, so a timeout fails the test and a
    ''' success just at the limit still passes.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(5)
        Do Until condition() OrElse Now > until
            Threading.Thread.Sleep(20)
        Loop
        Assert.True(condition())
    End Sub

    <Fact>
    Public Sub RussoundRnetFramesGoOutAndAZoneInfoFrameUpdatesTheZone()
        Using device As New GatewayEnd()
            Dim matrix As New Russound_CAV_6_6(BaseGlobals.RootObj)
            ' The Finally closes and disposes the driver before the Using disposes GatewayEnd, so
            ' the driver lets go of its connection before the listener stops.
            Try
                device.Connect(matrix)
                Dim zone As AVZone = matrix.Zones(1)

                zone.Power.Value = True
                ' Each frame is read up to its &HF7 end byte. The first 20 bytes are compared
                ' whole, and the byte after them must equal what the driver's own CalcChecksum
                ' gives for the frame.
                Dim frame() As Byte = device.ReadUntil(&HF7)
                Assert.Equal(New Byte() {&HF0, 0, 0, &H7F, 0, 1, &H70, 5, 2, 2, 0, 0, &HF1, &H23, 0, 1, 0, 1, 0, 1}, frame.Take(20).ToArray())
                Assert.Equal(matrix.CalcChecksum(frame, 19), frame(20))

                ' From here on only byte 13 and the value byte are checked. Zone volume 50 is
                ' expected on the wire as 25, half the zone level.
                zone.Volume.Value = 50
                frame = device.ReadUntil(&HF7)
                Assert.Equal(&H21, frame(13))
                Assert.Equal(25, frame(15))

                zone.Source.Value = 3
                frame = device.ReadUntil(&HF7)
                Assert.Equal(&H3E, frame(13))
                Assert.Equal(3, frame(17))

                zone.MuteToggle.Invoke(ChangedByEnum.Program)
                frame = device.ReadUntil(&HF7)
                Assert.Equal(&H40, frame(13))
                Assert.Equal(13, frame(17))

                ' Zone 4 (controller 0) reports: off, source 5, volume 30 (wire 15), bass +2, treble -1.
                Dim status(33) As Byte
                status(0) = &HF0 : status(2) = 4 : status(3) = &H70 : status(6) = &H7F
                status(9) = 4 : status(10) = 2 : status(12) = 4 : status(13) = 7 : status(16) = 1 : status(18) = &HC
                status(20) = 0 : status(21) = 5 : status(22) = 15 : status(23) = 12 : status(24) = 9 : status(26) = 10
                ' The checksum at byte 32 comes from the driver's own CalcChecksum, and &HF7 then
                ' closes the 34-byte frame.
                status(32) = matrix.CalcChecksum(status, 31)
                status(33) = &HF7
                ' Power is first set to True from the device side, so the report's "off" has to
                ' change it. Power turning False then proves the report was applied and not merely
                ' left at a default.
                matrix.Zones(4).Power.SetValue(ChangedByEnum.Device) = True
                device.Send(status)
                ' Volume 30 can only come from the report (wire 15, doubled), so it is the value
                ' waited on; the other fields are checked once it has arrived.
                WaitFor(Function() matrix.Zones(4).Volume.Value = 30)
                Assert.False(matrix.Zones(4).Power.Value)
                Assert.Equal(5, matrix.Zones(4).Source.Value)
                Assert.Equal(2, matrix.Zones(4).Bass.Value)
                Assert.Equal(-1, matrix.Zones(4).Treble.Value)
            Finally
                matrix.Close()
                matrix.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NuvoGrandConcertoSendsZoneCommandsAndAStatusLineUpdatesTheZone()
        Using device As New GatewayEnd()
            Dim matrix As New NUVO_Grand_Concerto(BaseGlobals.RootObj)
            Try
                device.Connect(matrix)
                ' The first line expected after connecting is the version query *VER; lines that
                ' do not start with *V are skipped.
                Assert.Equal("*VER", device.ReadLineStartingWith("*V"))
                Dim zone As AVZone = matrix.Zones(1)
                zone.Power.Value = True
                ' Zones are zero-based in the object and one-based on the wire, so Zones(1) is Z2.
                ' From here on ReadLine is used, so each change must produce exactly the one line
                ' expected next.
                Assert.Equal("*Z2ON", device.ReadLineStartingWith("*Z2"))
                zone.Volume.Value = 49
                ' Volume 49 goes out as VOL30, and a reported VOL29 comes back as 50. The level is
                ' inverted on the wire, and both pairs fit wire = 79 − volume.
                Assert.Equal("*Z2VOL30", device.ReadLine())
                zone.Source.Value = 3
                ' Source 3 goes out as SRC4: sources, like zones, are one-based on the wire.
                Assert.Equal("*Z2SRC4", device.ReadLine())
                zone.MuteToggle.Invoke(ChangedByEnum.Program)
                Assert.Equal("*Z2MUTE", device.ReadLine())

                ' The report is for zone 3 with SRC2, so Zones(2).Source is expected to be 1.
                device.Send("#Z3,ON,SRC2,VOL29" & vbCr)
                WaitFor(Function() matrix.Zones(2).Volume.Value = 50)
                Assert.True(matrix.Zones(2).Power.Value)
                Assert.Equal(1, matrix.Zones(2).Source.Value)
                ' What the device reported is not sent back to it.
                zone.Power.Value = False
                Assert.Equal("*Z2OFF", device.ReadLine())
            Finally
                matrix.Close()
                matrix.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ChannelVisionAriaSendsCheckedFramesAndAStatusFrameUpdatesTheZone()
        Using device As New GatewayEnd()
            Dim matrix As New ChannelVision_Aria(BaseGlobals.RootObj)
            Try
                device.Connect(matrix)
                ' Zone 3 reports: source 2, on, muted.
                device.Send("Z3S2P1M1" & vbCr)
                WaitFor(Function() matrix.Zones(2).Source.Value = 1)
                Assert.True(matrix.Zones(2).Power.Value)
                Assert.True(matrix.Zones(2).Mute.Value)

                Dim zone As AVZone = matrix.Zones(1)
                ' The frames for one zone, skipping the all-zone status polls ("A46ZA").
                Dim nextZoneFrame = Function() As String
                                        Dim frame() As Byte
                                        Do
                                            frame = device.ReadBytes(8)
                                        Loop While frame(4) = AscW("A"c)
                                        Dim sum As Integer = frame.Take(7).Sum(Function(b) CInt(b))
                                        ' The checksum is the low byte of the bitwise complement
                                        ' of the sum of the first 7 bytes; a sum of 300 (&H12C)
                                        ' gives &HD3.
                                        Assert.Equal(CByte((Not sum) And &HFF), frame(7))
                                        Return Text.Encoding.ASCII.GetString(frame, 0, 7)
                                    End Function
                zone.Power.Value = True
                Assert.Equal("A46Z2PL", nextZoneFrame())
                zone.Source.Value = 3
                ' Source 3 goes out as S4, again one-based.
                Assert.Equal("A46Z2S4", nextZoneFrame())
                zone.VolumeUp.Invoke(ChangedByEnum.Program)
                Assert.Equal("A46Z2V+", nextZoneFrame())
                zone.Mute.Value = True
                Assert.Equal("A46Z2MT", nextZoneFrame())
            Finally
                matrix.Close()
                matrix.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LanraLorXLiCallsReachTheCard()
        ' The driver's calls on the card are recorded here as text. The list is locked around each
        ' read, since the driver may append to it at the same time.
        Dim calls As List(Of String) = ZalteVex.CControllerClass.Calls
        Dim matrix As New LanraLorXLi(BaseGlobals.RootObj)
        Try
            matrix.Init()
            Dim zone As AVZone = matrix.Zones(1)
            SyncLock calls
                ' LanraLorXLTxWaitTime is 7 in the test settings; the read wait keeps its default 1.
                Assert.Contains("SetReadWriteDelays 1 7 1", calls)
                ' Clearing leaves only the calls caused by the zone changes below in the list.
                calls.Clear()
            End SyncLock
            zone.Power.Value = True
            zone.Volume.Value = 50
            zone.Source.Value = 2
            zone.Bass.Value = 3
            zone.Treble.Value = -2
            matrix.SetTriggerOutValues(0, 1)
            ' The wait is on the trigger-out, the last change made, before the list is read. The
            ' array is compared whole and in order, so each change must produce exactly one call,
            ' in the order the changes were made.
            WaitFor(Function() ZalteVex.CControllerClass.TriggerOuts.ContainsKey(0))
            SyncLock calls
                Assert.Equal(New String() {"SetZoneInfo 1 1 0 40 40", "SetVolume 1 1 50 50", "SetZoneInfo 1 1 2 50 50",
                                           "SetBass 1 1 3", "SetTreble 1 1 -2", "SetTriggerOut 1 0 1"}, calls.ToArray())
            End SyncLock
            Assert.Equal(1, ZalteVex.CControllerClass.TriggerOuts(0))
        Finally
            matrix.Close()
            matrix.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub OnkyoTunerSendsBandTuneStepAndPresetAndTakesTheReportedStation()
        Using device As New GatewayEnd()
            Dim matrix As New LanraLorDemo(BaseGlobals.RootObj)
            Try
                matrix.Init()
                ' Source 3 becomes the tuner, reached through the gateway.
                matrix.Sources(2).SourceType.Value = SourceTypeDef.Onkyo_T4555
                Dim tuner = CType(matrix.Sources(2), AVSource_ONKYO_T4555)
                device.Connect(tuner)
                tuner.StationBand.Value = Remote.MediaItemTypeEnum.AM
                ' Band AM goes out as SLI25; the SLI24 reported further down is taken as FM.
                Assert.Equal("!6SLI25", device.ReadLine())
                tuner.TuneToStation("91.5")
                ' A station goes out as its frequency times 100 in five digits: 91.5 gives 9150,
                ' padded to 09150.
                Assert.Equal("!6TUN09150", device.ReadLine())
                tuner.TunerStep(True)
                Assert.Equal("!6TUNUP", device.ReadLine())
                tuner.TuneToPreset(1, 10)
                ' Preset 10 goes out as two hex digits, 0A.
                Assert.Equal("!6PRS0A", device.ReadLine())
                tuner.Power.Value = False
                Assert.Equal("!6PWR00", device.ReadLine())

                ' Onkyo replies end in &H1A, not CR. The reported 09150 comes back as the setting
                ' "91.50", with two decimals.
                device.Send("!6SLI24" & ChrW(&H1A) & "!6TUN09150" & ChrW(&H1A))
                WaitFor(Function() tuner.StationSetting.Value = "91.50")
                Assert.Equal(Remote.MediaItemTypeEnum.FM, CType(tuner.StationBand.Value, Remote.MediaItemTypeEnum))
            Finally
                matrix.Close()
                matrix.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RussoundFramesGoOutOnASerialPort()
        ' A pty pair stands for the cable: the driver opens port 7 (SerialPortNameFormat), the test holds the other end.
        Dim portPath As String = String.Format(System.Configuration.ConfigurationManager.AppSettings("SerialPortNameFormat"), 7)
        Dim devicePath As String = portPath & ".device"
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(portPath))
        ' Links left from an earlier run are deleted, so PtyPair.Start waits for the new ones
        ' instead of returning at once.
        IO.File.Delete(portPath)
        IO.File.Delete(devicePath)
        Dim socat As Process = PtyPair.Start(portPath, devicePath)
        Dim matrix As New Russound_CAV_6_6(BaseGlobals.RootObj)
        Try
            ' A 1-byte buffer leaves the FileStream effectively unbuffered, so each ReadByte
            ' returns as soon as the driver has written that byte. The device end is open before
            ' the driver opens port 7.
            Using device As New IO.FileStream(devicePath, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite, 1)
                matrix.Port.Value = 7
                matrix.Init()
                Assert.Equal("Open", matrix.PortStatus.Value)
                matrix.Zones(8).Power.Value = True
                ' Exactly 22 bytes are read for the power frame. The first 20 are compared and the
                ' last must be the &HF7 end byte; byte 20 is not checked.
                Dim frame(21) As Byte
                For i As Integer = 0 To 21
                    frame(i) = CByte(device.ReadByte())
                Next
                Assert.Equal(New Byte() {&HF0, 1, 0, &H7F, 1, 2, &H70, 5, 2, 2, 0, 0, &HF1, &H23, 0, 1, 0, 2, 0, 1}, frame.Take(20).ToArray())
                Assert.Equal(&HF7, frame(21))
            End Using
        Finally
            ' The driver is closed first so it no longer holds the pty. socat is then killed and
            ' awaited, and its links are deleted so the next run starts without them.
            matrix.Close()
            matrix.Dispose()
            socat.Kill()
            socat.WaitForExit()
            IO.File.Delete(portPath)
            IO.File.Delete(devicePath)
        End Try
    End Sub

    <Fact>
    Public Sub RussoundAcaRestartsTheDeviceAndUsesItsOwnKeypadId()
        Using device As New GatewayEnd()
            Dim matrix As New Russound_ACA_E5(BaseGlobals.RootObj)
            Try
                device.Connect(matrix)
                ' The first frame after connecting is sent before any zone change. It is 21 bytes
                ' long with &H55 in byte 12, and its checksum sits in byte 19.
                Dim frame() As Byte = device.ReadUntil(&HF7)
                Assert.Equal(21, frame.Length)
                Assert.Equal(&H55, frame(12))
                Assert.Equal(matrix.CalcChecksum(frame, 18), frame(19))

                matrix.Zones(6).Power.Value = True
                frame = device.ReadUntil(&HF7)
                ' Byte 6 is &H71 here, where the CAV driver's frames carry &H70.
                Assert.Equal(New Byte() {&HF0, 0, 0, &H7F, 0, 6, &H71, 5, 2, 2, 0, 0, &HF1, &H23, 0, 1, 0, 6}, frame.Take(18).ToArray())

                ' Zone 7 reports to keypad 71: on, source 9, volume 40.
                Dim status(33) As Byte
                status(0) = &HF0 : status(3) = &H71 : status(6) = &H7F
                status(9) = 4 : status(10) = 2 : status(12) = 6 : status(13) = 7 : status(16) = 1 : status(18) = &HC
                status(20) = 1 : status(21) = 9 : status(22) = 20 : status(23) = 10 : status(24) = 10 : status(26) = 10
                status(32) = matrix.CalcChecksum(status, 31)
                status(33) = &HF7
                ' The report is addressed to &H71 in byte 3, this driver's own id. It carries
                ' volume 20 on the wire, which becomes 40.
                device.Send(status)
                WaitFor(Function() matrix.Zones(6).Source.Value = 9)
                Assert.Equal(40, matrix.Zones(6).Volume.Value)
            Finally
                matrix.Close()
                matrix.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NuvoAsciiSendsZoneCommandsAndAStatusLineUpdatesTheZone()
        Using device As New GatewayEnd()
            Dim matrix As New NUVOMatrixSwitch(BaseGlobals.RootObj)
            Try
                device.Connect(matrix)
                Dim zone As AVZone = matrix.Zones(1)
                zone.Power.Value = True
                ' This driver pads zone numbers to two digits, so Zones(1) is Z02.
                Assert.Equal("*Z02ON", device.ReadLineStartingWith("*Z02O"))
                zone.Volume.Value = 49
                ' Here 49 goes out as VOL29 and 78 as VOL00, and a reported VOL-28 gives 50. The
                ' pairs fit 78 − volume, with the reported value taken without its minus sign.
                Assert.Equal("*Z02VOL29", device.ReadLine())
                zone.Source.Value = 3
                Assert.Equal("*Z02SRC4", device.ReadLine())
                zone.MuteToggle.Invoke(ChangedByEnum.Program)
                Assert.Equal("*Z02MUTE", device.ReadLine())
                ' One step up from the top volume stays at the top (wire 00).
                zone.Volume.Value = 78
                Assert.Equal("*Z02VOL00", device.ReadLine())
                ' AdjustVolume at the top sends nothing. The next line read must be the MUTE from
                ' the toggle, so any VOL line here would fail the comparison.
                matrix.AdjustVolume(1, 1)
                zone.MuteToggle.Invoke(ChangedByEnum.Program)
                Assert.Equal("*Z02MUTE", device.ReadLine())

                ' SRC2 in the report sets Zones(2).Source to 1, and PWRON sets its power.
                device.Send("#Z03PWRON,SRC2,VOL-28" & vbCr)
                WaitFor(Function() matrix.Zones(2).Volume.Value = 50)
                Assert.True(matrix.Zones(2).Power.Value)
                Assert.Equal(1, matrix.Zones(2).Source.Value)

                ' A key pressed on zone 2's keypad (source 1) raises one keypad event: FFWD is Next.
                Dim keys As New List(Of Remote.AVKeypadButtons)
                ' NotifyKeypadEvent is shared by all matrices, so the handler keeps only events
                ' raised by this driver.
                Dim handler As AVMatrixSwitchBase.NotifyKeypadEventEventHandler = Sub(sender, e) If sender Is matrix Then keys.Add(e.Key)
                AddHandler AVMatrixSwitchBase.NotifyKeypadEvent, handler
                ' Both keys are sent at once. The order asserted below requires the events to be
                ' raised in the order the lines arrive.
                device.Send("#S1Z02FFWD" & vbCr & "#S1Z02PLAY" & vbCr)
                WaitFor(Function() keys.Count >= 2)
                RemoveHandler AVMatrixSwitchBase.NotifyKeypadEvent, handler
                Assert.Equal(New Remote.AVKeypadButtons() {Remote.AVKeypadButtons.KP_Next, Remote.AVKeypadButtons.KP_Play}, keys.ToArray())
            Finally
                matrix.Close()
                matrix.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NuvoTunerSendsBandTuneSeekAndPresetAndTakesTheReportedStation()
        Using device As New GatewayEnd()
            Dim matrix As New LanraLorDemo(BaseGlobals.RootObj)
            Try
                matrix.Init()
                ' The second tuner (B) is set up before the master.
                matrix.Sources(2).SourceType.Value = SourceTypeDef.NuvoAMFMTuner
                Dim tunerB = CType(matrix.Sources(2), AVSource_NUVO_AMFMTuner)
                tunerB.TunerID.Value = 1
                matrix.Sources(3).SourceType.Value = SourceTypeDef.NuvoAMFMTuner
                Dim tuner = CType(matrix.Sources(3), AVSource_NUVO_AMFMTuner)
                ' Only tuner A gets the Barix settings, and setting them makes it connect, which
                ' Accept waits for. Tuner B has none, so this one connection carries both tuners.
                tuner.BarixIPAddress.Value = "127.0.0.1"
                tuner.BarixPort.Value = True
                device.Accept()
                tuner.SetTunerBand(Remote.MediaItemTypeEnum.AM)
                tuner.TuneToStation("91.5")
                tuner.TunerSeek(True)
                tuner.TuneToPreset(1, 5)
                ' Here FM91.5 follows SRCAM with no band line. After the AM report below, the same
                ' tune is preceded by SRCFM.
                Assert.Equal(New String() {"*T'A'SRCAM", "*T'A'FM91.5", "*T'A'SEEK+", "*T'A'PRESET15"}, Enumerable.Range(0, 4).Select(Function(n) device.ReadLine()).ToArray())

                device.Send("#T'A'AM1010,ON" & vbCr)
                ' The report AM1010 sets the station setting to "1010" and the band to AM.
                WaitFor(Function() tuner.StationSetting.Value = "1010")
                Assert.Equal(Remote.MediaItemTypeEnum.AM, CType(tuner.StationBand.Value, Remote.MediaItemTypeEnum))
                ' An FM station tuned from AM goes out as an FM frequency.
                tuner.TuneToStation("91.5")
                Assert.Equal(New String() {"*T'A'SRCFM", "*T'A'FM91.5"}, Enumerable.Range(0, 2).Select(Function(n) device.ReadLine()).ToArray())

                ' Tuner B's replies reach it through the master, and it changes band by its own band.
                device.Send("#T'B'FM101.1" & vbCr)
                WaitFor(Function() tunerB.StationSetting.Value = "101.1")
                tunerB.SetTunerBand(Remote.MediaItemTypeEnum.AM)
                Assert.Equal("*T'B'SRCAM", device.ReadLine())
                ' In DAB mode a preset reply is taken at once, and the replying tuner's status is asked for.
                device.Send("#T'B'DAB" & vbCr & "#T'B'PRESET07" & vbCr)
                ' After DAB, PRESET07 sets StationPresetID to 7 straight away. The STATUS request
                ' that follows is addressed to tuner B, the tuner that replied.
                WaitFor(Function() tunerB.StationPresetID.Value = 7)
                Assert.Equal("*T'B'STATUS", device.ReadLine())
            Finally
                matrix.Close()
                matrix.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ArcamTunerTakesAnFMPresetReportedByTheDevice()
        ' The driver keeps presets in the shared radio database, so one is created if none exists;
        ' the test reads the preset back from it.
        If ApplicationGlobals.Globals.glbRadioDB Is Nothing Then ApplicationGlobals.Globals.glbRadioDB = New RadioLibrary.Radio.RadioDataBase
        Dim db As RadioLibrary.Radio.RadioDataBase = ApplicationGlobals.Globals.glbRadioDB
        Using device As New GatewayEnd()
            Dim matrix As New LanraLorDemo(BaseGlobals.RootObj)
            Try
                matrix.Init()
                matrix.Sources(2).SourceType.Value = SourceTypeDef.ArcamT32
                Dim tuner = CType(matrix.Sources(2), AVSource_Arcam_T32)
                device.Connect(tuner)
                ' Preset info for preset 9: FM (type 1) at 107.35.
                device.Send(New Byte() {&H21, 1, 27, 0, 4, 9, 1, 107, 35, &HD})
                ' The preset reported by the device is looked up as FM preset 9 and appears
                ' asynchronously, hence the wait.
                WaitFor(Function() db.GetStationByPreset(Remote.MediaItemTypeEnum.FM, 1, 9) IsNot Nothing)
                Assert.Equal("107.35", db.GetStationByPreset(Remote.MediaItemTypeEnum.FM, 1, 9).Setting)
            Finally
                matrix.Close()
                matrix.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NuvoEssentiaTakesSingleFieldZoneReplies()
        Using device As New GatewayEnd()
            Dim matrix As New NUVO_Essentia(BaseGlobals.RootObj)
            Try
                device.Connect(matrix)
                ' Each reply carries one field. The test waits on the source (SRC3 gives 2) and
                ' then checks power, which relies on the earlier PWRON line having been applied
                ' first.
                device.Send("#Z02PWRON" & vbCr & "#Z02SRC3" & vbCr)
                WaitFor(Function() matrix.Zones(1).Source.Value = 2)
                Assert.True(matrix.Zones(1).Power.Value)
            Finally
                matrix.Close()
                matrix.Dispose()
            End Try
        End Using
    End Sub

End Class
