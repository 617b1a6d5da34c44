Imports System.Collections.Concurrent
Imports System.IO
Imports Xunit

''' <summary>
''' The hub's end of a pty pair (socat) whose other end is the port the driver opens. Frames are
''' AA 55, keypad ID, command, sequence number, count (payload + PEC), payload, PEC. The driver
''' does not check the PEC of what it receives, so the frames sent here carry 0 there. Every frame
''' read is acknowledged (command 6, the same sequence number) except those asked for.
''' </summary>
Friend NotInheritable Class HubEnd
    Implements IDisposable

    Private ReadOnly Socat As Process
    Private ReadOnly Reader, Writer As FileStream
    Private ReadOnly Received As New BlockingCollection(Of Integer)

    Public Sub New(ByVal portPath As String, ByVal devicePath As String)
        Socat = PtyPair.Start(portPath, devicePath)
        ' one stream each way: a read blocked on one thread must not meet a write from another
        Reader = New FileStream(devicePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        Writer = New FileStream(devicePath, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        Dim thread As New Threading.Thread(Sub()
                                               Try
                                                   Do
                                                       Received.Add(Reader.ReadByte())
                                                   Loop
                                               Catch ex As Exception
                                               End Try
                                           End Sub) With {.IsBackground = True}
        thread.Start()
    End Sub

    Private Function NextByte() As Byte
        Dim b As Integer
        Assert.True(Received.TryTake(b, 5000), "the driver sent nothing")
        Return CByte(b)
    End Function

    Private Function ReadFrame() As Byte()
        Dim frame As New List(Of Byte)
        Do Until frame.Count = 2 AndAlso frame(0) = &HAA AndAlso frame(1) = &H55
            frame.Add(NextByte())
            If frame.Count > 2 Then frame.RemoveAt(0)
        Loop
        For i As Integer = 1 To 4
            frame.Add(NextByte())
        Next
        For i As Integer = 1 To frame(5)
            frame.Add(NextByte())
        Next
        Return frame.ToArray()
    End Function

    ''' <summary>Reads frames, acknowledging each, until one with the command comes; that one is returned unacknowledged.</summary>
    Public Function Expect(ByVal command As Byte) As Byte()
        Do
            Dim frame As Byte() = ReadFrame()
            If frame(3) = command Then Return frame
            Acknowledge(frame)
        Loop
    End Function

    Public Sub Acknowledge(ByVal frame As Byte())
        Send(frame(2), 6, frame(4), 0, 0)
    End Sub

    Public Sub Send(ByVal keypad As Byte, ByVal command As Byte, ByVal sequence As Byte, ByVal ParamArray payload As Byte())
        Dim frame As Byte() = New Byte() {&HAA, &H55, keypad, command, sequence, CByte(payload.Length + 1)}.Concat(payload).Concat({CByte(0)}).ToArray()
        Writer.Write(frame, 0, frame.Length)
        Writer.Flush()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Reader.Dispose()
        Writer.Dispose()
        Socat.Kill()
        Socat.WaitForExit()
    End Sub
End Class

''' <summary>
''' The USB keypad hub driver (020) on a pty, the test playing the hub. The driver runs in a process
''' of its own (KeypadHubRun) started with the pty stand-in (stubs/PtyModemLines, built by .ci/run)
''' in LD_PRELOAD, since Mono's SerialPort opens a pty only with it; the process creates the hub as
''' ConfigureCTKeypads does for a hub it finds, in a folder of its own, and reports zone power.
''' </summary>
Public Class KeypadHubTests
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))

    Private Shared Function NextLine(ByVal run As Process) As String
        Dim line As Task(Of String) = run.StandardOutput.ReadLineAsync()
        Assert.True(line.Wait(10000), "the hub process wrote nothing")
        Return line.Result
    End Function

    Private Shared Function ScrollText(ByVal frame As Byte()) As String
        Return Text.Encoding.ASCII.GetString(frame, 6, frame(5) - 1)
    End Function

    ''' <summary>Starts the hub process with the test as the hub's end, runs the steps once it is open, then closes it.</summary>
    Private Shared Sub WithHub(ByVal steps As Action(Of HubEnd, Process))
        Dim library As String = Path.Combine(Root, "stubs", "PtyModemLines", "libptymodemlines.so")
        Assert.True(File.Exists(library), "the pty stand-in is not built (.ci/run builds it)")
        Dim folder As String = MediaTestFiles.NewFolder("keypadhub")
        Directory.CreateDirectory(Path.Combine(folder, "data"))
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Root, "tests", "KeypadHubRun", "bin", "Debug", "net48", "KeypadHubRun.exe") & """ 3") With
            {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        info.EnvironmentVariables("LD_PRELOAD") = library
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Try
            Using hub As New HubEnd(Path.Combine(folder, "ttyHub3"), Path.Combine(folder, "hub")), run As Process = Process.Start(info)
                Try
                    Assert.Equal("Open", NextLine(run))
                    steps(hub, run)
                Finally
                    run.StandardInput.WriteLine()
                    If Not run.WaitForExit(15000) Then run.Kill()
                End Try
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub TheHubGetsAnIDAddsAKeypadActsOnItsButtonAndResendsWhatIsNotAcknowledged()
        WithHub(Sub(hub, run)
                    ' after the resets, the hub-info request: the reply has no serial number (0), so the hub is given ID 1
                    Dim frame As Byte() = hub.Expect(9)
                    Assert.Equal(&H80, frame(2))
                    hub.Send(&H80, 9, frame(4), 1, 1, 0, 0, 0, 0)
                    frame = hub.Expect(12)
                    Assert.Equal(New Byte() {1, 0, 0, 0}, frame.Skip(6).Take(4).ToArray())
                    hub.Acknowledge(frame)

                    ' keypad 1 comes: it shows zone 1, which is off
                    hub.Send(1, 3, 1)
                    frame = hub.Expect(13)
                    Assert.Equal(New Byte() {1, 0}, {frame(2), frame(6)})
                    hub.Acknowledge(frame)

                    ' its power button switches zone 1 on: the keypad is powered and gets the zone's and the source's names
                    hub.Send(1, 1, 2, 1, 0, 0)
                    Assert.Equal("zone 0 power True", NextLine(run))
                    frame = hub.Expect(13)
                    Assert.Equal(New Byte() {1, 1}, {frame(2), frame(6)})
                    hub.Acknowledge(frame)
                    frame = hub.Expect(22)
                    Assert.Equal("Kitchen - Player 1", ScrollText(frame))
                    ' with no acknowledgement it goes again, with the same sequence number
                    Assert.Equal(frame, hub.Expect(22))
                    hub.Acknowledge(frame)

                    ' its power button again switches zone 1 off: the keypad is switched off and left blank, its display
                    ' cleared and its scroll line off, with no redraw after the key
                    hub.Send(1, 1, 3, 1, 0, 0)
                    Assert.Equal("zone 0 power False", NextLine(run))
                    frame = hub.Expect(13)
                    Assert.Equal(0, frame(6))
                    hub.Acknowledge(frame)
                    hub.Acknowledge(hub.Expect(23))
                    frame = hub.Expect(21)
                    Assert.Equal(0, frame(8))
                    hub.Acknowledge(frame)
                End Sub)
    End Sub

    <Fact>
    Public Sub OnAHubNotConfiguredYetKeypadTwoWorksZoneTwo()
        WithHub(Sub(hub, run)
                    ' keypad 2 comes to a hub that no configuration holds yet: its power button switches zone 2
                    hub.Send(2, 3, 1)
                    hub.Send(2, 1, 2, 1, 0, 0)
                    Assert.Equal("zone 1 power True", NextLine(run))
                    Dim frame As Byte() = hub.Expect(22)
                    Assert.Equal("Dining Rm - Player 1", ScrollText(frame))
                    hub.Acknowledge(frame)
                End Sub)
    End Sub

    <Fact>
    Public Sub AKeypadFollowsItsZoneSwitchedFromTheSystemService()
        WithHub(Sub(hub, run)
                    ' keypad 1 comes, its zone off; then zone 1 is switched on through the system service, as a
                    ' WCF client switches it: the keypad is powered
                    hub.Send(1, 3, 1)
                    hub.Acknowledge(hub.Expect(13))
                    run.StandardInput.WriteLine("SetZonePower 0 True")
                    Dim frame As Byte() = hub.Expect(13)
                    Assert.Equal(New Byte() {1, 1}, {frame(2), frame(6)})
                    hub.Acknowledge(frame)
                    ' its source changed there: the keypad is redrawn with the new source's name
                    run.StandardInput.WriteLine("SetZoneSource 0 2")
                    Do
                        frame = hub.Expect(22)
                        hub.Acknowledge(frame)
                    Loop Until ScrollText(frame) = "Kitchen - Player 3"
                End Sub)
    End Sub
End Class
