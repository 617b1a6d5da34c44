Imports System.IO
Imports Xunit

' The tests share machine-wide files (the album art cache, the trace log): they run one class at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class GlobalsTests
    <Fact>
    Public Sub LogWritesTheTraceLogWhenItIsEnabled()
        ApplicationGlobals.Globals.OpenTraceLogFile()
        ApplicationGlobals.Globals.Log("first message")
        ApplicationGlobals.Globals.CloseTraceLogFile()
        Dim logFile As String = FileIO.SpecialDirectories.AllUsersApplicationData & "\trace.log"
        Dim text As String = File.ReadAllText(logFile)
        Assert.Contains("Trace log file opened", text)
        Assert.Contains(" : first message", text)
    End Sub
End Class
