Imports System.IO
Imports LanraLor.Keypads.LanraLor
Imports Xunit

''' <summary>
''' The keypad hub driver's send queues: one command in flight per keypad, released by the
''' keypad's acknowledgement, resent when none comes and dropped after three resends. They run in
''' an AppDomain whose config sets the retry time (USBxRetryTime) to 1 s.
''' </summary>
Public Class KeypadHubQueueTests
    <Fact>
    Public Sub OneCommandPerKeypadIsInFlightUntilAcknowledgedOrRetriedOut()
        Dim folder As String = MediaTestFiles.NewFolder("keypadqueues")
        Dim config As String = Path.Combine(folder, "queues.config")
        File.WriteAllText(config, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings>" &
                                  "<add key=""USBxRetryTime"" value=""1000"" /></appSettings></configuration>")
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config}
        Dim domain As AppDomain = AppDomain.CreateDomain("KeypadHubQueueTests", Nothing, setup)
        Try
            Dim run As KeypadHubQueueRun = CType(domain.CreateInstanceAndUnwrap(GetType(KeypadHubQueueRun).Assembly.FullName, GetType(KeypadHubQueueRun).FullName), KeypadHubQueueRun)
            ' keypad 2 and the hub each get one command out; the second one for keypad 2 waits
            Assert.Equal("power,info", run.SendFirst())
            Assert.Equal("", run.NextCommand())
            ' an acknowledgement with another sequence number releases nothing; the right one does
            Assert.Equal("", run.Acknowledge(2, 99))
            Assert.Equal("clear", run.Acknowledge(2, 10))
            ' no acknowledgement: each command goes again after the retry time, three times, then
            ' it is dropped and its keypad's timeout is reported; a firmware update is not resent
            Assert.Equal("clear 3 times, firmware 0 times, timeouts 2,128", run.RetryUntilDropped())
        Finally
            AppDomain.Unload(domain)
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class

''' <summary>Drives the send queues inside the test's AppDomain.</summary>
Public Class KeypadHubQueueRun
    Inherits MarshalByRefObject

    Private ReadOnly Pool As New KeypadMessageQueue
    Private ReadOnly Queues As New USBxSendMessageQueues(Pool)
    Private ReadOnly TimedOut As New List(Of Integer)
    Private ReadOnly Names As New Dictionary(Of KeypadMessage, String)

    Public Sub New()
        AddHandler Queues.CommandTimeoutEvent, Sub(id) TimedOut.Add(id)
    End Sub

    Private Function Command(ByVal KeypadID As Byte, ByVal Cmd As Byte, ByVal Sequence As Byte) As KeypadMessage
        Return Pool.AllocKeypadMessage(New Byte() {&HAA, &H55, KeypadID, Cmd, Sequence, 1, 0}, 7)
    End Function

    Private Function Name(ByVal m As KeypadMessage) As String
        Return If(m Is Nothing, "", Names(m))
    End Function

    Public Function SendFirst() As String
        Dim power As KeypadMessage = Command(2, KeypadCommandEnum.DORDALIX_COMMAND_ZONE_POWER, 10)
        Dim clear As KeypadMessage = Command(2, KeypadCommandEnum.DORDALIX_COMMAND_LCD_CLEAR, 11)
        Dim info As KeypadMessage = Command(128, KeypadCommandEnum.DORDALIX_COMMAND_USBX_INFO_REQUEST, 12)
        Names.Add(power, "power") : Names.Add(clear, "clear") : Names.Add(info, "info")
        Queues.QueueCommand(power)
        Queues.QueueCommand(clear)
        Queues.QueueCommand(info)
        Return String.Join(",", {Name(Queues.GetNextCommand()), Name(Queues.GetNextCommand())}.OrderBy(Function(n) n.Length).Reverse)
    End Function

    Public Function NextCommand() As String
        Return Name(Queues.GetNextCommand())
    End Function

    Public Function Acknowledge(ByVal KeypadID As Byte, ByVal Sequence As Byte) As String
        Queues.ProcessCommandAcknowledge(Command(KeypadID, 6, Sequence))
        Return NextCommand()
    End Function

    Public Function RetryUntilDropped() As String
        Dim resent As Integer = 0
        Dim firmware As Integer = 0
        Dim until As Date = Now.AddSeconds(10)
        Dim update As KeypadMessage = Command(3, KeypadCommandEnum.DORDALIX_COMMAND_UPDATE_FIRMWARE, 13)
        Names.Add(update, "firmware") : Queues.QueueCommand(update)
        NextCommand()
        Do While TimedOut.Count < 2 AndAlso Now < until
            Threading.Thread.Sleep(50)
            Select Case NextCommand()
                Case "clear" : resent += 1
                Case "firmware" : firmware += 1
            End Select
        Loop
        Return "clear " & resent & " times, firmware " & firmware & " times, timeouts " & String.Join(",", TimedOut.OrderBy(Function(i) i))
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
