' Holds process-wide state and a small logging path. Log writes each message to debug output and,
' once OpenTraceLogFile has opened trace.log, also appends it to that file under TraceFileLock.
' The typed overload also forwards the message to the AppTracer trace source. A 10-second timer
' flushes the file in the background, and CloseTraceLogFile stops the timer and closes the file.
Imports System.Diagnostics
Imports System.Configuration
Imports System.Timers
Imports System.IO

Public Module Globals
    ' Global Flags
    Public glbAppSetupRequired As Boolean = False
    Public glbSetupChanged As Boolean = False

    ' Global Tracers 
    Public glbCommTracer As New TraceSource("CommTracer")
    Public glbAppTracer As New TraceSource("AppTracer")

    ' Global Objects
    Public glbUpgradeVersionInformation = Nothing
    Public glbRadioDB = Nothing
    Public glbRefreshKeypadTimer As System.Timers.Timer
    Public glbRefreshKeypadInterval As Integer = 300
    Public glbLanraLorVersion As String
    Public glbMigratedConfigSettings As MigratedConfigSettings = Nothing
    Public glbDefaultPostCommandDelay As Integer = 100
    Public glbWCFSvc = Nothing
    Public glbDisableIPhoneDevices As Boolean = False
    Public glbBitwiseEventMgr = Nothing
    Public glbBitwiseSvc = Nothing
    Public glbLanraLorUUID As String = Nothing
    Public glbSessionID As String = Nothing

    ' Map name to a unique string identifier

    Private MapNames As SortedList(Of String, String) = New SortedList(Of String, String)

    ''' <summary>
    ''' The first call for a name such as "Kitchen" stores a new GUID string, and every later call
    ''' for "Kitchen" returns that same string. Any other name gets its own GUID, and the mapping is
    ''' kept in memory for the life of the process.
    ''' </summary>
    Public Function MapNameToUniqueID(ByVal Name As String) As String
        If MapNames.ContainsKey(Name) Then
            Return MapNames.Item(Name)
        Else
            Dim GUID As String = System.Guid.NewGuid().ToString()
            MapNames.Add(Name, GUID)
            Return GUID
        End If
    End Function

    ' Determine if the process is 64-bit 

    Public Function is64Bit() As Boolean
        ' IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one; for 4 the function ends
        ' without Return and yields the Boolean default, False.
        If IntPtr.Size = 8 Then
            Return True
        Else
        End If

    End Function

    ' Determine if the OS is Vista or later

    Public Function IsVista() As Boolean
        ' Windows Vista reports major version 6, so 6.x and higher count as Vista or later.
        If Environment.OSVersion.Version.Major >= 6 Then
            Return True
        Else
            Return False
        End If

    End Function

    ' Available logging options
   
    Public Enum AppEventEnum
        ''' <summary>
        ''' Values are grouped by hundreds (lifecycle, errors, assertions, warnings, information)
        ''' and are passed as the event ID to glbAppTracer in Log.
        ''' </summary>
        AE_Starting = 100
        AE_Initialized = 101
        AE_Closing = 102
        AE_Stopped = 103

        AE_Exception = 200
        AE_Error = 201
        AE_AudioPlayerError = 202
        AE_CoverArtCachingError = 203
        AE_CommError = 204

        AE_AssertionFailed = 300

        AE_Warning = 400

        AE_Information = 500

        ' Events named by the part of the program they come from.
        SoftwareApp = 1000
        Remote = 1001
        WCFRemote = 1002
        MusicService = 1003
        RadioTimeError = 1004
        WMLibrary = 1005
        LanraLorHardwareInfo = 1006
    End Enum

    ' App Trace Log ' 

    Private FlushTraceFile As System.Timers.Timer = Nothing
    Private TraceFile As StreamWriter = Nothing
    Private TraceFileLock As New Object

    Public Sub OpenTraceLogFile()
        If ConfigurationManager.AppSettings("EnableTraceLog") IsNot Nothing Then
            If CBool(ConfigurationManager.AppSettings("EnableTraceLog")) = True Then
                Try

                    ' CreateText replaces any earlier trace.log; if creating the file throws,
                    ' TraceFile stays Nothing and Log writes only to debug output.
                    Dim LogFilePath As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\trace.log"
                    TraceFile = File.CreateText(LogFilePath)
                    TraceFile.WriteLine("Trace log file opened on " + Date.Now.ToShortDateString + " at " + Date.Now.ToShortTimeString)
                    ' 10000 ms is 10 seconds, so buffered lines reach disk without a flush on
                    ' every write.
                    FlushTraceFile = New System.Timers.Timer(10000)
                    AddHandler FlushTraceFile.Elapsed, AddressOf FlushFile
                    FlushTraceFile.AutoReset = True
                    FlushTraceFile.Start()

                Catch Ex As Exception

                End Try

            End If

        End If

    End Sub

    Public Sub CloseTraceLogFile()
        If TraceFile IsNot Nothing Then
            Try
                ' The timer is stopped before the writer is closed so that periodic flushes cease.
                If FlushTraceFile IsNot Nothing Then
                    FlushTraceFile.Stop()
                End If
                TraceFile.Flush()
                TraceFile.Close()
                TraceFile = Nothing
            Catch Ex As Exception

            End Try
        End If
    End Sub

    Public Sub FlushFile(Sender As Object, e As ElapsedEventArgs)
        Try
            ' Elapsed fires on a thread-pool thread, so this takes the same lock as Log to avoid
            ' flushing in the middle of a write.
            SyncLock TraceFileLock
                If TraceFile IsNot Nothing Then
                    TraceFile.Flush()
                End If
            End SyncLock
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Log(ByVal Message As String)
        Debug.WriteLine(Message)

        If TraceFile IsNot Nothing Then
            Try
                SyncLock TraceFileLock
                    ' The "o" format gives an ISO 8601 round-trip timestamp with fractional
                    ' seconds.
                    TraceFile.WriteLine(String.Format("{0} : {1}", Now.ToString("o"), Message))
                End SyncLock
            Catch ex As Exception

            End Try
        End If

    End Sub

    Public Sub Log(ByVal EventType As System.Diagnostics.TraceEventType, ByVal EventID As AppEventEnum, ByVal EventMessage As String)
        Debug.WriteLine(System.Enum.GetName(EventType.GetType, EventType) + ": " + EventMessage)
        If TraceFile IsNot Nothing Then
            Try
                SyncLock TraceFileLock
                    ' The line is prefixed with the TraceEventType name, as in "Warning: ...", and
                    ' unlike the one-argument overload it carries no timestamp.
                    TraceFile.WriteLine(System.Enum.GetName(EventType.GetType, EventType) + ": " + EventMessage)
                End SyncLock
            Catch ex As Exception

            End Try
        End If

        ' This runs whether or not the trace file is open.
        glbAppTracer.TraceEvent(EventType, EventID, EventMessage)

    End Sub


End Module

''' <summary>
''' Holds settings values with their defaults, reachable through glbMigratedConfigSettings.
''' </summary>
Public Class MigratedConfigSettings
    Public SyncEnable As Boolean = False
    Public SyncAggregate As Boolean = True
    Public SyncFolder As String

    Public SHOUTcastMinBitRate As Integer = 32
    Public SHOUTcastMinListenerCount As Integer = 10
    Public SHOUTcastSortByPopularity As Boolean = True

End Class
