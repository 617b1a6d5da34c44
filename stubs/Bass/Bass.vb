' Stand-in for the BASS audio library (bass.dll) and its .NET wrapper (Un4seen.Bass, Bass.Net),
' which can't be had here. Only the members 006 calls. It is a plain sound device that makes no
' sound: a stream made from a file or a URL plays, pauses and stops, and its position runs with
' the clock (as 44.1 kHz 16-bit stereo bytes) up to the length the file's tags give (TagLibSharp);
' then the END sync fires. A URL stream is opened with one HTTP GET and has no end.
Imports System.Collections.Generic
Imports System.Diagnostics

Namespace Global.Un4seen.Bass

    Public Enum BASSActive
        BASS_ACTIVE_STOPPED = 0
        BASS_ACTIVE_PLAYING = 1
        BASS_ACTIVE_STALLED = 2
        BASS_ACTIVE_PAUSED = 3
    End Enum

    Public Enum BASSAttribute
        BASS_ATTRIB_FREQ = 1
        BASS_ATTRIB_VOL = 2
        BASS_ATTRIB_PAN = 3
    End Enum

    Public Enum BASSConfig
        BASS_CONFIG_BUFFER = 0
        BASS_CONFIG_NET_TIMEOUT = 11
        BASS_CONFIG_NET_BUFFER = 12
        BASS_CONFIG_NET_PREBUF = 15
        BASS_CONFIG_NET_AGENT = 16
        BASS_CONFIG_NET_PROXY = 17
        BASS_CONFIG_NET_PLAYLIST = 21
        BASS_CONFIG_UPDATETHREADS = 24
    End Enum

    Public Enum BASSError
        BASS_ERROR_UNKNOWN = -1
        BASS_OK = 0
        BASS_ERROR_FILEOPEN = 2
        BASS_ERROR_HANDLE = 5
        BASS_ERROR_FORMAT = 6
        BASS_ERROR_POSITION = 7
        BASS_ERROR_INIT = 8
        BASS_ERROR_ALREADY = 14
        BASS_ERROR_ILLPARAM = 20
        BASS_ERROR_DEVICE = 23
        BASS_ERROR_NOPLAY = 24
        BASS_ERROR_NONET = 32
        BASS_ERROR_FILEFORM = 41
    End Enum

    <Flags()> Public Enum BASSFlag
        BASS_DEFAULT = 0
        BASS_SPEAKER_FRONT = &H1000000
        BASS_SPEAKER_REAR = &H2000000
        BASS_SPEAKER_CENLFE = &H3000000
        BASS_SPEAKER_REAR2 = &H4000000
    End Enum

    <Flags()> Public Enum BASSInit
        BASS_DEVICE_DEFAULT = 0
        BASS_DEVICE_MONO = 2
        BASS_DEVICE_SPEAKERS = &H800
    End Enum

    Public Enum BASSSync
        BASS_SYNC_POS = 0
        BASS_SYNC_END = 2
        BASS_SYNC_META = 4
        BASS_SYNC_WMA_META = &H10004
    End Enum

    Public Delegate Sub SYNCPROC(ByVal handle As Integer, ByVal channel As Integer, ByVal data As Integer, ByVal user As IntPtr)
    Public Delegate Sub DOWNLOADPROC(ByVal buffer As IntPtr, ByVal length As Integer, ByVal user As IntPtr)

    Public Class BASS_DEVICEINFO
        Public name As String
        Public driver As String
        Public IsDefault As Boolean
        Public IsEnabled As Boolean
        Public IsInitialized As Boolean
    End Class

    Public Class BASS_INFO
        Public freq As Integer
        Public speakers As Integer
    End Class

    Public NotInheritable Class BassNet
        ''' <summary>The wrapper's registration call; the stand-in has nothing to unlock.</summary>
        Public Shared Sub Registration(ByVal email As String, ByVal registrationKey As String)
        End Sub
    End Class

    Public NotInheritable Class Bass
        ''' <summary>
        ''' Positions and lengths here are always counted as 44.1 kHz 16-bit stereo bytes, 176400
        ''' per second, whatever the file holds. BASS counts in the stream's own format, so 3 s is
        ''' 529200 bytes here but may be a different count there.
        ''' </summary>
        Private Const BytesPerSecond As Integer = 44100 * 4

        ''' <summary>One stream: where it came from, its length and its clock.</summary>
        Friend Class Channel
            Public Handle As Integer
            Public Device As Integer
            Public Source As String
            Public IsUrl As Boolean
            Public LengthSeconds As Double = -1 ' -1: no end (a URL)
            Public Headers As System.Net.WebHeaderCollection
            Public Clock As New Stopwatch
            Public Offset As Double
            Public Volume As Single = 1
            Public Ended As Boolean
            Public Syncs As New Dictionary(Of Integer, KeyValuePair(Of BASSSync, SYNCPROC))
            Public EndTimer As Threading.Timer
            Public SyncUser As New Dictionary(Of Integer, IntPtr)

            Public ReadOnly Property Seconds() As Double
                Get
                    Dim s As Double = Offset + Clock.Elapsed.TotalSeconds
                    If LengthSeconds >= 0 AndAlso s > LengthSeconds Then s = LengthSeconds
                    Return s
                End Get
            End Property
        End Class

        Private Shared ReadOnly Lock As New Object
        ''' <summary>
        ''' This stub has a fixed pair of devices, and their driver is always Nothing. BASS lists
        ''' the machine's actual output devices.
        ''' </summary>
        Private Shared ReadOnly Devices() As String = {"No sound", "Default"}
        Private Shared ReadOnly Inited As New HashSet(Of Integer)
        Private Shared ReadOnly Channels As New Dictionary(Of Integer, Channel)
        Private Shared NextHandle As Integer = &H10000
        Private Shared NetTimeout As Integer = 5000
        <ThreadStatic()> Private Shared CurrentDevice As Integer
        <ThreadStatic()> Private Shared LastError As BASSError

        Private Shared Function Fail(ByVal code As BASSError) As Boolean
            LastError = code
            Return False
        End Function

        Private Shared Function Ok() As Boolean
            LastError = BASSError.BASS_OK
            Return True
        End Function

        Public Shared Function BASS_ErrorGetCode() As BASSError
            Return LastError
        End Function

        Public Shared Function BASS_GetDeviceCount() As Integer
            Return Devices.Length
        End Function

        Public Shared Function BASS_GetDeviceInfo(ByVal device As Integer, ByVal info As BASS_DEVICEINFO) As Boolean
            If device < 0 OrElse device >= Devices.Length Then Return Fail(BASSError.BASS_ERROR_DEVICE)
            info.name = Devices(device)
            info.driver = Nothing
            info.IsDefault = (device = 1)
            info.IsEnabled = True
            SyncLock Lock
                info.IsInitialized = Inited.Contains(device)
            End SyncLock
            Return Ok()
        End Function

        Public Shared Function BASS_GetDeviceInfos() As BASS_DEVICEINFO()
            Dim list(Devices.Length - 1) As BASS_DEVICEINFO
            For i As Integer = 0 To Devices.Length - 1
                list(i) = New BASS_DEVICEINFO
                BASS_GetDeviceInfo(i, list(i))
            Next
            Return list
        End Function

        ''' <summary>The device to open: -1 is the default one (1).</summary>
        Public Shared Function BASS_Init(ByVal device As Integer, ByVal freq As Integer, ByVal flags As BASSInit, ByVal win As IntPtr, ByVal clsid As Guid) As Boolean
            ' freq, flags, win and clsid are ignored here, while BASS uses them to set up the
            ' output.
            If device = -1 Then device = 1
            If device < 0 OrElse device >= Devices.Length Then Return Fail(BASSError.BASS_ERROR_DEVICE)
            SyncLock Lock
                If Inited.Contains(device) Then Return Fail(BASSError.BASS_ERROR_ALREADY)
                Inited.Add(device)
            End SyncLock
            CurrentDevice = device
            Return Ok()
        End Function

        Public Shared Function BASS_SetDevice(ByVal device As Integer) As Boolean
            SyncLock Lock
                If Not Inited.Contains(device) Then Return Fail(BASSError.BASS_ERROR_INIT)
            End SyncLock
            CurrentDevice = device
            Return Ok()
        End Function

        ''' <summary>Frees the current device and every stream on it.</summary>
        Public Shared Function BASS_Free() As Boolean
            Dim gone As New List(Of Integer)
            SyncLock Lock
                If Not Inited.Remove(CurrentDevice) Then Return Fail(BASSError.BASS_ERROR_INIT)
                For Each c As Channel In Channels.Values
                    If c.Device = CurrentDevice Then gone.Add(c.Handle)
                Next
            End SyncLock
            For Each h As Integer In gone
                BASS_StreamFree(h)
            Next
            Return Ok()
        End Function

        Public Shared Function BASS_GetInfo() As BASS_INFO
            Dim info As New BASS_INFO
            ' These are fixed values whatever the device, and the call never fails even when no
            ' device is initialized, unlike BASS, which reports on the current device.
            info.freq = 44100
            info.speakers = 2
            Return info
        End Function

        Public Shared Function BASS_PluginLoadDirectory(ByVal dir As String) As Dictionary(Of Integer, String)
            ' No add-on can be loaded into the stand-in.
            Return Nothing
        End Function

        Public Shared Function BASS_SetConfig(ByVal opt As BASSConfig, ByVal newValue As Integer) As Boolean
            ' Only the network timeout is kept, and only URL streams use it; every other option is
            ' accepted and dropped, where BASS applies it.
            If opt = BASSConfig.BASS_CONFIG_NET_TIMEOUT Then NetTimeout = newValue
            Return Ok()
        End Function

        ''' <summary>
        ''' Boolean options are accepted and dropped, as is every pointer option below, unlike BASS.
        ''' </summary>
        Public Shared Function BASS_SetConfig(ByVal opt As BASSConfig, ByVal newValue As Boolean) As Boolean
            Return Ok()
        End Function

        Public Shared Function BASS_SetConfigPtr(ByVal opt As BASSConfig, ByVal newValue As IntPtr) As Boolean
            Return Ok()
        End Function

        Private Shared Function Add(ByVal c As Channel) As Integer
            SyncLock Lock
                NextHandle += 1
                c.Handle = NextHandle
                c.Device = CurrentDevice
                Channels.Add(c.Handle, c)
            End SyncLock
            LastError = BASSError.BASS_OK
            Return c.Handle
        End Function

        Private Shared Function DeviceReady() As Boolean
            SyncLock Lock
                If Not Inited.Contains(CurrentDevice) Then Return Fail(BASSError.BASS_ERROR_INIT)
            End SyncLock
            Return True
        End Function

        ''' <summary>A file stream: its length comes from the file's own header (TagLibSharp).</summary>
        Public Shared Function BASS_StreamCreateFile(ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As BASSFlag) As Integer
            If Not DeviceReady() Then Return 0
            If Not IO.File.Exists(file) Then
                LastError = BASSError.BASS_ERROR_FILEOPEN
                Return 0
            End If
            ' offset, length and flags are ignored and the audio is never decoded. Only the header
            ' TagLib reads sets the length, so any file TagLib can parse opens here.
            Dim c As New Channel With {.Source = file}
            Try
                Using f As TagLib.File = TagLib.File.Create(file)
                    c.LengthSeconds = f.Properties.Duration.TotalSeconds
                End Using
            Catch ex As Exception
                LastError = BASSError.BASS_ERROR_FILEFORM
                Return 0
            End Try
            Return Add(c)
        End Function

        ''' <summary>A URL stream: one GET must answer; it keeps the reply's headers (ICY tags).</summary>
        Public Shared Function BASS_StreamCreateURL(ByVal url As String, ByVal offset As Integer, ByVal flags As BASSFlag, ByVal proc As DOWNLOADPROC, ByVal user As IntPtr) As Integer
            If Not DeviceReady() Then Return 0
            Dim c As New Channel With {.Source = url, .IsUrl = True}
            Try
                Dim req As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(url), System.Net.HttpWebRequest)
                req.Timeout = NetTimeout
                req.Headers.Add("Icy-MetaData", "1")
                ' offset, flags, proc and user are ignored, so no DOWNLOADPROC is ever called. The
                ' reply is closed once its headers are read, while BASS keeps downloading and
                ' passes the data to proc.
                Using resp As System.Net.WebResponse = req.GetResponse()
                    c.Headers = resp.Headers
                End Using
            Catch ex As Exception
                LastError = BASSError.BASS_ERROR_FILEOPEN
                Return 0
            End Try
            Return Add(c)
        End Function

        Friend Shared Function GetChannel(ByVal handle As Integer) As Channel
            Dim c As Channel = Nothing
            SyncLock Lock
                Channels.TryGetValue(handle, c)
            End SyncLock
            If c Is Nothing Then LastError = BASSError.BASS_ERROR_HANDLE
            Return c
        End Function

        Public Shared Function BASS_StreamFree(ByVal handle As Integer) As Boolean
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return False
            StopClock(c)
            SyncLock Lock
                Channels.Remove(handle)
            End SyncLock
            Return Ok()
        End Function

        Private Shared Sub StopClock(ByVal c As Channel)
            SyncLock c
                c.Clock.Stop()
                If c.EndTimer IsNot Nothing Then c.EndTimer.Dispose() : c.EndTimer = Nothing
            End SyncLock
        End Sub

        ''' <summary>Starts or resumes the clock, and arms the END sync for when the length is reached.</summary>
        Public Shared Function BASS_ChannelPlay(ByVal handle As Integer, ByVal restart As Boolean) As Boolean
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return False
            SyncLock c
                If restart OrElse c.Ended Then c.Offset = 0 : c.Clock.Reset() : c.Ended = False
                c.Clock.Start()
                ArmEnd(c)
            End SyncLock
            Return Ok()
        End Function

        Private Shared Sub ArmEnd(ByVal c As Channel)
            If c.EndTimer IsNot Nothing Then c.EndTimer.Dispose() : c.EndTimer = Nothing
            If c.LengthSeconds < 0 Then Return
            Dim dueMs As Long = CLng(Math.Max(0, (c.LengthSeconds - c.Seconds) * 1000))
            c.EndTimer = New Threading.Timer(AddressOf Ended, c, dueMs, Threading.Timeout.Infinite)
        End Sub

        Private Shared Sub Ended(ByVal state As Object)
            Dim c As Channel = CType(state, Channel)
            Dim fire As New List(Of KeyValuePair(Of Integer, SYNCPROC))
            SyncLock c
                If Not c.Clock.IsRunning Then Return
                c.Offset = c.LengthSeconds
                c.Clock.Reset()
                c.Ended = True
                For Each s As KeyValuePair(Of Integer, KeyValuePair(Of BASSSync, SYNCPROC)) In c.Syncs
                    If s.Value.Key = BASSSync.BASS_SYNC_END Then fire.Add(New KeyValuePair(Of Integer, SYNCPROC)(s.Key, s.Value.Value))
                Next
            End SyncLock
            For Each f As KeyValuePair(Of Integer, SYNCPROC) In fire
                f.Value.Invoke(f.Key, c.Handle, 0, c.SyncUser(f.Key))
            Next
        End Sub

        Public Shared Function BASS_ChannelPause(ByVal handle As Integer) As Boolean
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return False
            SyncLock c
                If Not c.Clock.IsRunning Then Return Fail(BASSError.BASS_ERROR_NOPLAY)
            End SyncLock
            StopClock(c)
            Return Ok()
        End Function

        Public Shared Function BASS_ChannelStop(ByVal handle As Integer) As Boolean
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return False
            StopClock(c)
            SyncLock c
                c.Ended = True
            End SyncLock
            Return Ok()
        End Function

        Public Shared Function BASS_ChannelIsActive(ByVal handle As Integer) As BASSActive
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return BASSActive.BASS_ACTIVE_STOPPED
            SyncLock c
                If c.Clock.IsRunning Then Return BASSActive.BASS_ACTIVE_PLAYING
                If c.Ended OrElse c.Seconds = 0 Then Return BASSActive.BASS_ACTIVE_STOPPED
                Return BASSActive.BASS_ACTIVE_PAUSED
            End SyncLock
        End Function

        Public Shared Function BASS_ChannelGetPosition(ByVal handle As Integer) As Long
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return -1
            Return CLng(c.Seconds * BytesPerSecond)
        End Function

        Public Shared Function BASS_ChannelSetPosition(ByVal handle As Integer, ByVal pos As Long) As Boolean
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return False
            Dim s As Double = pos / BytesPerSecond
            If c.IsUrl OrElse s < 0 OrElse s > c.LengthSeconds Then Return Fail(BASSError.BASS_ERROR_POSITION)
            SyncLock c
                Dim running As Boolean = c.Clock.IsRunning
                c.Offset = s
                c.Clock.Reset()
                c.Ended = False
                If running Then c.Clock.Start() : ArmEnd(c)
            End SyncLock
            Return Ok()
        End Function

        Public Shared Function BASS_ChannelGetLength(ByVal handle As Integer) As Long
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing OrElse c.LengthSeconds < 0 Then Return -1
            Return CLng(c.LengthSeconds * BytesPerSecond)
        End Function

        Public Shared Function BASS_ChannelBytes2Seconds(ByVal handle As Integer, ByVal pos As Long) As Double
            If GetChannel(handle) Is Nothing Then Return -1
            Return pos / BytesPerSecond
        End Function

        Public Shared Function BASS_ChannelSeconds2Bytes(ByVal handle As Integer, ByVal pos As Double) As Long
            If GetChannel(handle) Is Nothing Then Return -1
            Return CLng(pos * BytesPerSecond)
        End Function

        ''' <summary>The device makes no sound, so the level of a playing stream is silence (0).</summary>
        Public Shared Function BASS_ChannelGetLevel(ByVal handle As Integer) As Integer
            If GetChannel(handle) Is Nothing Then Return -1
            Return 0
        End Function

        Public Shared Function BASS_ChannelSetAttribute(ByVal handle As Integer, ByVal attrib As BASSAttribute, ByVal value As Single) As Boolean
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return False
            ' Frequency and pan are accepted and dropped, and volume is only stored, since nothing
            ' is heard.
            If attrib = BASSAttribute.BASS_ATTRIB_VOL Then c.Volume = value
            Return Ok()
        End Function

        Public Shared Function BASS_ChannelGetAttribute(ByVal handle As Integer, ByVal attrib As BASSAttribute, ByRef value As Single) As Boolean
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return False
            If attrib = BASSAttribute.BASS_ATTRIB_VOL Then value = c.Volume
            Return Ok()
        End Function

        Public Shared Function BASS_ChannelSetSync(ByVal handle As Integer, ByVal type As BASSSync, ByVal param As Long, ByVal proc As SYNCPROC, ByVal user As IntPtr) As Integer
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return 0
            Dim id As Integer
            SyncLock Lock
                NextHandle += 1
                id = NextHandle
            End SyncLock
            SyncLock c
                ' param is ignored, and only END syncs ever fire (from Ended). POS, META and
                ' WMA_META syncs are stored but never called, unlike in BASS.
                c.Syncs.Add(id, New KeyValuePair(Of BASSSync, SYNCPROC)(type, proc))
                c.SyncUser.Add(id, user)
            End SyncLock
            LastError = BASSError.BASS_OK
            Return id
        End Function

        Public Shared Function BASS_ChannelRemoveSync(ByVal handle As Integer, ByVal sync As Integer) As Boolean
            Dim c As Channel = GetChannel(handle)
            If c Is Nothing Then Return False
            SyncLock c
                If Not c.Syncs.Remove(sync) Then Return Fail(BASSError.BASS_ERROR_HANDLE)
                c.SyncUser.Remove(sync)
            End SyncLock
            Return Ok()
        End Function
    End Class
End Namespace
