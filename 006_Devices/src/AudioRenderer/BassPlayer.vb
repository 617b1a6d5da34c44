' Plays local audio files and internet streams through the BASS library, with each instance bound
' to one output device and speaker pair. The shared Init runs once per process and loads add-on
' plugins and the network, buffer and output settings from the application configuration. PlaySong
' opens the device on first use, replaces any previous stream and starts it, and BASS callbacks
' then drive completion and metadata events through a polling timer. Players on the same device
' share one BASS device, tracked in shared lists under one lock. A shared timer can mark devices
' for a restart, which ReInitializeDevice performs before the next PlaySong reopens them.
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports System.ComponentModel
Imports LanraLor.Devices
Imports System.Threading
Imports System.IO
Imports System.Timers
Imports System.Configuration
Imports System.IntPtr
Imports Un4seen.Bass
Imports Un4seen.Bass.AddOn.Tags
Imports ApplicationGlobals


Namespace AudioRenderer
    ''' <summary>
    ''' One instance drives one stream on one BASS output device. Several instances may name the
    ''' same device and then share its BASS initialization, while each keeps its own stream, sync
    ''' callbacks and polling timer.
    ''' </summary>
    Public Class BassPlayer
        Inherits WindowsPlayer

        Private _Duration As Integer

        ''' <summary>
        ''' Polls the flags set by BASS callbacks. As a System.Timers.Timer with its default
        ''' AutoReset, it fires every interval on a thread-pool thread until stopped.
        ''' </summary>
        Private _Timer As New Timers.Timer

        ''' <summary>
        ''' Name resolved by the DriverName setter, which GetDeviceID matches as a prefix of the
        ''' BASS device names.
        ''' </summary>
        Private DeviceName As String
        ''' <summary>
        ''' Index of the BASS output device used by every BASS_Init and BASS_SetDevice call of this
        ''' player. It is 0 when no device matches.
        ''' </summary>
        Private DeviceID As Integer
        ''' <summary>
        ''' Speaker pair whose numeric value is OR'd into the stream creation flags in PlaySong.
        ''' </summary>
        Private Speaker As SpeakerPairEnum
        ''' <summary>
        ''' True after BASS_Init succeeded or reported the device as already initialized. Every
        ''' playback method refuses to act while it is False.
        ''' </summary>
        Private DeviceOpened As Boolean
        Private DeviceInfo As BASS_INFO
        ''' <summary>
        ''' Handle of the current BASS stream. 0 (Nothing for an Integer) means no stream is open,
        ''' and CloseStream and PlaySong test for that.
        ''' </summary>
        Private StreamHandle As Integer
        Private MixerStreamHandler As Integer
        ''' <summary>
        ''' Read by Init. When True, InitializeDevice adds BASS_DEVICE_SPEAKERS to the init flags.
        ''' </summary>
        Private Shared OverrideSpeakerCount As Boolean
        ''' <summary>
        ''' Plugins loaded from the add-on folder by Init, used here to log the loaded names.
        ''' </summary>
        Private Shared PluginTable As Dictionary(Of Integer, String)
        ''' <summary>
        ''' Hidden form created by Init, whose window handle is passed to every BASS_Init. The
        ''' shared field keeps it referenced for the process.
        ''' </summary>
        Private Shared dummyForm As Dummy
        Private Shared winHandle As IntPtr
        ''' <summary>
        ''' False until InitializeDevice finishes. It stays False when BASS_Init fails, so each
        ''' later PlaySong retries the open.
        ''' </summary>
        Private IsDeviceInitialized As Boolean = False
        ''' <summary>
        ''' Set for each song by PlaySong. While it is True, GetPosition and SetPosition skip
        ''' seeking and return 0.
        ''' </summary>
        Private internetStream As Boolean = False
        ''' <summary>
        ''' Last URL played, used in the completion log message.
        ''' </summary>
        Private internetURL As String
        ''' <summary>
        ''' The three sync delegates are held in fields for the player's lifetime because BASS keeps
        ''' only a native pointer to them. A delegate collected while its sync is still registered
        ''' would leave BASS calling freed code.
        ''' </summary>
        Private MetaTagSyncDelegMETA As SYNCPROC
        Private MetaTagSyncDelegWMA As SYNCPROC
        Private StreamFinishedSyncDeleg As SYNCPROC
        ''' <summary>
        ''' Handles returned by BASS_ChannelSetSync. CloseStream removes the meta and end syncs
        ''' before it frees the stream.
        ''' </summary>
        Private MetaTagSyncHandle As Integer = 0
        Private MetaTagSyncHandleWMA As Integer = 0
        Private StreamFinishedSyncHandle As Integer = 0
        ''' <summary>
        ''' Latest tag data for the stream. The object also serves as the lock shared by the tag
        ''' callbacks and the two readers at the end of the class, so a reader never sees a
        ''' half-filled tag set.
        ''' </summary>
        Private MetaDataInfo As New TAG_INFO
        ''' <summary>
        ''' Set on BASS callback threads and cleared by the timer or CloseStream. It is read without
        ''' a lock.
        ''' </summary>
        Private MetaDataInfoChanged As Boolean = False
        ''' <summary>
        ''' Set by the end-sync callback and consumed by TimerHandler.
        ''' </summary>
        Private StreamCompleted As Boolean = False
        ''' <summary>
        ''' Hours between forced driver restarts, from BassRestartDriverInterval. At -1, or any
        ''' value of 0 or less, no restart timer is created.
        ''' </summary>
        Private RestartDriverInterval As Integer = -1

        ''' <summary>
        ''' These defaults apply when the configuration omits a setting. Init overwrites them once
        ''' per process.
        ''' </summary>
        Private Shared BassUpdateThreadCount As Integer = 1
        Private Shared EnableBassStreamStatus As Boolean = False
        Private Shared IsBassModuleInitialized As Boolean = False
        ''' <summary>
        ''' Output sample rate passed to BASS_Init for every device.
        ''' </summary>
        Private Shared Frequency As Integer = 44100
        ''' <summary>
        ''' Maps each device ID to a restart-pending flag. InitializeDevice adds one entry per
        ''' device, the restart timer sets every entry to True, and ReInitializeDevice consumes
        ''' them. It is guarded by LockObj.
        ''' </summary>
        Private Shared RestartDeviceList As New SortedList(Of Integer, Boolean)
        ''' <summary>
        ''' Unmanaged ANSI copies of the proxy and user agent strings that BASS keeps using. Both
        ''' are zero until Init allocates them.
        ''' </summary>
        Private Shared ProxyPtr As IntPtr = IntPtr.Zero
        Private Shared UserAgentPtr As IntPtr = IntPtr.Zero
        ''' <summary>
        ''' Holds either the default init flag or BASS_DEVICE_MONO when MonoAudio is True. It is
        ''' combined into every BASS_Init.
        ''' </summary>
        Private Shared MonoOrStereo As BASSInit = BASSInit.BASS_DEVICE_DEFAULT
        ''' <summary>
        ''' Extra stream flags from the BassFlags setting, OR'd with the speaker flag each time a
        ''' stream is created.
        ''' </summary>
        Private Shared BassFlags As Integer = 0
        ''' <summary>
        ''' Shared by all players and created by the first constructor that reads a positive
        ''' interval.
        ''' </summary>
        Private Shared RestartDriverTimer As Timers.Timer = Nothing
        ''' <summary>
        ''' Serialises BASS_Init, the Players list and RestartDeviceList across players and timer
        ''' threads.
        ''' </summary>
        Private Shared LockObj As New Object
        ''' <summary>
        ''' Players that have run InitializeDevice and have not yet closed. Close uses this list to
        ''' tell whether another open player still needs the same device.
        ''' </summary>
        Private Shared Players As New List(Of BassPlayer)

        ''' <summary>
        ''' Raised on the polling timer's thread-pool thread, not on the caller's thread, after the
        ''' tag data has been refreshed. Handlers read the data through GetMetaDataFromStream or
        ''' GetPictFromStream.
        ''' </summary>
        Public Event NotifyMetaDataChangedEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        ''' <summary>
        ''' Event to notify Device Initializer to ReInit drivers
        ''' </summary>
        Public Shared Event ReInitializeDriverEvent(ByVal sender As Object, ByVal e As System.EventArgs)

        ''' <summary>
        ''' Resolves the device from the filter name, stores the speaker pair, and wires the polling
        ''' timer and sync delegates. It does not open the device; that waits for the first
        ''' PlaySong, which uses whatever shared settings Init has loaded by then.
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal AudioRendererFilter As String, ByVal SpeakerConfig As SpeakerPairEnum)
            MyBase.New(Name)
            ' Assigning through the DriverName setter also computes DeviceID.
            DriverName = AudioRendererFilter
            ' The SpeakerPairEnum value is reinterpreted by number as an AudioSpeakersEnum, then
            ' mapped back by the SpeakerPair setter. Any number that matches none of the four
            ' listed pairs ends as IgnoreSpeakerConfig.
            Me.SpeakerPair = CType(SpeakerConfig, AudioSpeakersEnum)

            AddHandler _Timer.Elapsed, AddressOf TimerHandler
            _Timer.Interval = 100

            ' The interval is in hours: a setting of 6 gives 6 * 1000 * 60 * 60 = 21,600,000 ms. A
            ' non-numeric value makes CInt throw out of the constructor.
            If ConfigurationManager.AppSettings("BassRestartDriverInterval") IsNot Nothing Then
                RestartDriverInterval = CInt(ConfigurationManager.AppSettings("BassRestartDriverInterval"))
                ' Only the first player to get here creates the shared timer. Players constructed
                ' later keep the first player's interval.
                If RestartDriverTimer Is Nothing AndAlso RestartDriverInterval > 0 Then
                    RestartDriverTimer = New System.Timers.Timer(RestartDriverInterval * 1000 * 60 * 60)
                    RestartDriverTimer.AutoReset = True
                    RestartDriverTimer.Start()
                    AddHandler RestartDriverTimer.Elapsed, AddressOf RestartDriverTimerElapsedHandler
                    Globals.Log(String.Format("BassPlayer.Init(): Driver will be restarted every {0} hours", RestartDriverInterval))
                End If
            End If
            Me.MetaTagSyncDelegMETA = New SYNCPROC(AddressOf Me.MetaTagChangedHandlerMETA)
            Me.MetaTagSyncDelegWMA = New SYNCPROC(AddressOf Me.MetaTagChangedHandlerWMA)
            Me.StreamFinishedSyncDeleg = New SYNCPROC(AddressOf Me.StreamFinishedHandler)
        End Sub

        ''' <summary>
        ''' Runs on a timer thread every RestartDriverInterval hours. It only marks every registered
        ''' device for restart and raises ReInitializeDriverEvent; each player frees its device
        ''' later, in ReInitializeDevice.
        ''' </summary>
        Private Sub RestartDriverTimerElapsedHandler(ByVal Sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            SyncLock LockObj
                ' The keys are copied to a list first. Assigning through the SortedList indexer
                ' while enumerating its Keys collection would invalidate the enumerator and throw.
                Dim KeyList As List(Of Integer) = RestartDeviceList.Keys.ToList
                For Each ID As Integer In KeyList
                    RestartDeviceList(ID) = True
                Next
            End SyncLock
            'Raise an event to notify the renderer to ReInit device
            RaiseEvent ReInitializeDriverEvent(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Frees the current stream and its syncs, with this player's device already selected by
        ''' the caller. With no stream open, it only clears the metadata flag, so a late tag change
        ''' from the old stream is never reported.
        ''' </summary>
        Public Sub CloseStream()
            If StreamHandle <> Nothing Then
                'Free any previous stream
                If MetaTagSyncHandle <> Nothing Then
                    Bass.BASS_ChannelRemoveSync(StreamHandle, MetaTagSyncHandle)
                End If
                Bass.BASS_ChannelRemoveSync(StreamHandle, StreamFinishedSyncHandle)
                Bass.BASS_ChannelStop(StreamHandle)
                Bass.BASS_StreamFree(StreamHandle)
                ' Resetting the handles to 0 makes a second call skip the BASS work.
                MetaTagSyncHandle = Nothing
                StreamFinishedSyncHandle = Nothing
                StreamHandle = Nothing
            End If
            MetaDataInfoChanged = False
        End Sub

        ''' <summary>
        ''' The getter returns the resolved device name, not the value that was set.
        ''' </summary>
        Public Overrides Property DriverName() As String
            Get
                Return DeviceName
            End Get
            Set(ByVal sDriverName As String)
                ' A name starting with "Default DirectSound" selects the BASS device flagged as
                ' the system default. If no device is flagged, DeviceName keeps its previous value
                ' (Nothing during construction, so GetDeviceID then returns 0).
                If sDriverName.StartsWith("Default DirectSound") = True Then
                    Dim i As Integer
                    Dim info As New BASS_DEVICEINFO
                    For i = 0 To Bass.BASS_GetDeviceCount - 1
                        If Bass.BASS_GetDeviceInfo(i, info) Then
                            If info.IsDefault = True Then
                                DeviceName = info.name
                                Exit For
                            End If
                        End If
                    Next
                ElseIf sDriverName.StartsWith("DirectSound: ") Then
                    ' Example: "DirectSound: Speakers" becomes "Speakers", which GetDeviceID then
                    ' matches as a prefix.
                    DeviceName = sDriverName.Substring("DirectSound: ".Length)
                Else
                    DeviceName = sDriverName
                End If
                ' The index is recomputed on every set. A device that is already open is not
                ' reopened.
                DeviceID = GetDeviceID()
            End Set
        End Property

        ''' <summary>
        ''' Finds the first BASS device whose name starts with DeviceName, compared
        ''' case-sensitively, and stores the index in DeviceID as well as returning it. Example:
        ''' "Speakers" matches a device named "Speakers (USB Audio)", unless an earlier device name
        ''' begins the same way.
        ''' </summary>
        Public Function GetDeviceID() As Integer
            Dim i As Integer
            Dim BassDevices() As BASS_DEVICEINFO
            Try
                If DeviceName IsNot Nothing AndAlso DeviceName.Length > 0 Then
                    BassDevices = Bass.BASS_GetDeviceInfos
                    For i = 0 To Bass.BASS_GetDeviceCount - 1
                        If BassDevices(i).name.StartsWith(DeviceName) Then
                            DeviceID = i
                            Return DeviceID
                        End If
                    Next
                    ' No name matched, so the system default output device is used.
                    For i = 0 To Bass.BASS_GetDeviceCount - 1
                        If BassDevices(i).IsDefault Then
                            DeviceID = i
                            Return DeviceID
                        End If
                    Next
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Error in Bass:GetDeviceID(): " & ex.Message)
            End Try
            ' Returns 0 when the name is empty, neither it nor a default device is found, or lookup
            ' fails. This is the same value as a match at index 0.
            Return 0
        End Function

        ''' <summary>
        ''' Sets up BASS for the whole process, once. The flag is set before the work starts, so a
        ''' second call does nothing even if the first stopped part-way. Each setting is optional. A
        ''' bad value is logged and the default kept, while an error outside the inner handlers ends
        ''' the setup silently at that point.
        ''' </summary>
        Public Shared Sub Init()
            If IsBassModuleInitialized = False Then
                IsBassModuleInitialized = True
                Try
                    Dim proxy As IntPtr = IntPtr.Zero
                    ' The hidden form supplies the window handle that InitializeDevice gives to
                    ' BASS_Init.
                    dummyForm = New Dummy
                    winHandle = dummyForm.Handle
                    BassNet.Registration("user@example.com", "REGISTRATION_KEY")
                    If ConfigurationManager.AppSettings("MonoAudio") IsNot Nothing Then
                        Try
                            Dim MonoAudio As Boolean = CBool(ConfigurationManager.AppSettings("MonoAudio"))
                            If MonoAudio = True Then
                                MonoOrStereo = BASSInit.BASS_DEVICE_MONO
                            End If
                        Catch ex As Exception
                            Globals.Log("Invalid parameter specified for MonoAudio")
                        End Try
                    End If
                    ' The plugin folder is a fixed folder under Program Files if it exists,
                    ' otherwise a Bass folder under the current directory. A BassAddOnFolder
                    ' setting overrides both.
                    Dim path As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles + "\DordaLix\LanraLor2\Bass"
                    If Directory.Exists(path) = False Then
                        path = My.Computer.FileSystem.CurrentDirectory + "\Bass"
                    End If
                    If ConfigurationManager.AppSettings("BassAddOnFolder") IsNot Nothing Then
                        path = ConfigurationManager.AppSettings("BassAddOnFolder")
                    End If
                    ' The result may be Nothing, so it is checked before the names are logged.
                    PluginTable = Bass.BASS_PluginLoadDirectory(path)
                    If PluginTable IsNot Nothing Then
                        glbAppTracer.TraceInformation("Total plugins found = " & PluginTable.Count.ToString & vbCrLf)
                        For Each S As String In PluginTable.Values
                            Globals.Log("Loaded plugin: " & S)
                        Next
                    End If
                    Bass.BASS_SetConfig(CType(65808, BASSConfig), 1780245940)
                    ' Lets BASS_StreamCreateURL open streams given as playlist URLs.
                    Bass.BASS_SetConfig(BASSConfig.BASS_CONFIG_NET_PLAYLIST, 1)
                    Bass.BASS_SetConfig(CType(65793, BASSConfig), False)
                    If ConfigurationManager.AppSettings("PlayerNetAgent") IsNot Nothing Then
                        Try
                            Dim UserAgent As String = CStr(ConfigurationManager.AppSettings("PlayerNetAgent"))
                            If UserAgent IsNot Nothing AndAlso UserAgent.Length > 0 Then
                                ' The ANSI copy is unmanaged memory that BASS keeps pointing at
                                ' for every player, so it is kept for the life of the process,
                                ' as is the proxy copy below.
                                UserAgentPtr = Marshal.StringToHGlobalAnsi(UserAgent)
                                Bass.BASS_SetConfigPtr(BASSConfig.BASS_CONFIG_NET_AGENT, UserAgentPtr)
                            End If
                        Catch ex As Exception
                            Globals.Log("Invalid parameter specified for PlayerNetAgent")
                        End Try
                    End If
                    If ConfigurationManager.AppSettings("PlayerPlaybackBufferInMS") IsNot Nothing Then
                        Try
                            Dim BufferSize As Integer = CInt(ConfigurationManager.AppSettings("PlayerPlaybackBufferInMS"))
                            ' For an Integer, <> Nothing means non-zero, so a setting of 0 leaves
                            ' the BASS default in place. The same test guards the three settings
                            ' that follow.
                            If BufferSize <> Nothing Then
                                Bass.BASS_SetConfig(BASSConfig.BASS_CONFIG_BUFFER, BufferSize)
                            End If
                        Catch ex As Exception
                            Globals.Log("Invalid parameter specified for PlayerPlaybackBufferInMS")
                        End Try
                    End If
                    If ConfigurationManager.AppSettings("PlayerNetBufferInMS") IsNot Nothing Then
                        Try
                            Dim BufferSize As Integer = CInt(ConfigurationManager.AppSettings("PlayerNetBufferInMS"))
                            If BufferSize <> Nothing Then
                                Bass.BASS_SetConfig(BASSConfig.BASS_CONFIG_NET_BUFFER, BufferSize)
                            End If
                        Catch ex As Exception
                            Globals.Log("Invalid parameter specified for PlayerNetBufferInMS")
                        End Try
                    End If
                    If ConfigurationManager.AppSettings("PlayerPreBufferPercent") IsNot Nothing Then
                        Try
                            Dim Percent As Integer = CInt(ConfigurationManager.AppSettings("PlayerPreBufferPercent"))
                            If Percent <> Nothing Then
                                Bass.BASS_SetConfig(BASSConfig.BASS_CONFIG_NET_PREBUF, Percent)
                            End If
                        Catch ex As Exception
                            Globals.Log("Invalid parameter specified for PlayerPreBufferPercent")
                        End Try
                    End If
                    If ConfigurationManager.AppSettings("PlayerNetTimeoutDelayInMS") IsNot Nothing Then
                        Try
                            Dim Timeout As Integer = CInt(ConfigurationManager.AppSettings("PlayerNetTimeoutDelayInMS"))
                            If Timeout <> Nothing Then
                                Bass.BASS_SetConfig(BASSConfig.BASS_CONFIG_NET_TIMEOUT, Timeout)
                            End If
                        Catch ex As Exception
                            Globals.Log("Invalid parameter specified for PlayerNetTimeoutDelayInMS")
                        End Try
                    End If
                    ' If DirectNetConnect is present at all, NetProxy is ignored, even when
                    ' DirectNetConnect is False. True passes a zero pointer as the proxy setting.
                    If ConfigurationManager.AppSettings("DirectNetConnect") IsNot Nothing Then
                        Try
                            Dim DirectConnect As Boolean = CBool(ConfigurationManager.AppSettings("DirectNetConnect"))
                            If DirectConnect = True Then
                                Bass.BASS_SetConfigPtr(BASSConfig.BASS_CONFIG_NET_PROXY, proxy)
                            End If
                        Catch ex As Exception
                            Globals.Log("Invalid parameter specified for DirectNetConnect")
                        End Try
                    ElseIf ConfigurationManager.AppSettings("NetProxy") IsNot Nothing Then
                        ' The proxy string is copied to unmanaged memory that stays allocated for
                        ' the process, the same as the user agent.
                        Dim ProxyString As String = CStr(ConfigurationManager.AppSettings("NetProxy"))
                        If ProxyString IsNot Nothing AndAlso ProxyString.Length > 0 Then
                            ProxyPtr = Marshal.StringToHGlobalAnsi(ProxyString)
                            Bass.BASS_SetConfigPtr(BASSConfig.BASS_CONFIG_NET_PROXY, ProxyPtr)
                        End If
                    End If
                    ' A bad value here is swallowed without a log entry.
                    If ConfigurationManager.AppSettings("BassUpdateThreadCount") IsNot Nothing Then
                        Try
                            BassUpdateThreadCount = CInt(ConfigurationManager.AppSettings("BassUpdateThreadCount"))
                            Bass.BASS_SetConfig(BASSConfig.BASS_CONFIG_UPDATETHREADS, BassUpdateThreadCount)
                        Catch ex As Exception

                        End Try
                    End If
                    If ConfigurationManager.AppSettings("OverrideSpeakerCount") IsNot Nothing Then
                        Try
                            OverrideSpeakerCount = CBool(ConfigurationManager.AppSettings("OverrideSpeakerCount"))
                        Catch ex As Exception
                            Globals.Log("Invalid parameter specified for OverrideSpeakerCount")
                        End Try
                    End If
                    ' This setting has no Try of its own. A non-numeric value is caught by the
                    ' outer handler, which logs nothing.
                    If ConfigurationManager.AppSettings("BassFlags") IsNot Nothing Then
                        BassFlags = CInt(ConfigurationManager.AppSettings("BassFlags"))
                    End If
                Catch ex As Exception
                End Try
                ' This runs outside the Try, so a non-numeric BassPlaybackFreq throws out of Init
                ' to its caller, and the module still stays marked as initialized.
                If ConfigurationManager.AppSettings("BassPlaybackFreq") IsNot Nothing Then
                    Frequency = CInt(ConfigurationManager.AppSettings("BassPlaybackFreq"))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Carries out a restart that the restart timer requested for this player's device. The
        ''' pending flag is tested and cleared under LockObj, so when several players share a device
        ''' only the first caller frees it. Nothing happens while the device is not open or no
        ''' restart is pending.
        ''' </summary>
        Public Sub ReInitializeDevice()
            If DeviceOpened = True Then
                Dim Restart As Boolean = False
                SyncLock LockObj
                    If RestartDeviceList.ContainsKey(DeviceID) AndAlso RestartDeviceList(DeviceID) = True Then
                        RestartDeviceList(DeviceID) = False
                        Restart = True
                    End If
                End SyncLock
                If Restart Then
                    ' BASS_Free acts on the current device, so the device is selected first. If
                    ' that selection fails, nothing is freed, but the player still marks itself
                    ' closed.
                    If Bass.BASS_SetDevice(DeviceID) Then
                        Bass.BASS_Free()
                    End If
                    DeviceOpened = False
                    IsDeviceInitialized = False 'This is done so that PlaySong will call InitializeDevice()
                    Globals.Log(String.Format("BassPlayer: Device {0} freed", DeviceID))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Opens this player's BASS device with the shared frequency and flags, registers it for
        ''' restarts and for Close, then reads the device info. It returns the BASS error code when
        ''' the open fails. On success it ends without a Return and so returns 0; PlaySong ignores
        ''' the value and checks DeviceOpened instead.
        ''' </summary>
        Private Function InitializeDevice() As Integer
            Dim AlreadyOpen As Boolean = False
            Globals.Log("Opening Device:" & DeviceID)
            ' The open and the check-and-add on the shared lists happen under one lock, so they
            ' cannot interleave with another player or with the restart timer.
            SyncLock LockObj
                If OverrideSpeakerCount Then
                    DeviceOpened = Bass.BASS_Init(DeviceID, Frequency, BASSInit.BASS_DEVICE_SPEAKERS Or MonoOrStereo, winHandle, Nothing)
                Else
                    DeviceOpened = Bass.BASS_Init(DeviceID, Frequency, MonoOrStereo, winHandle, Nothing)
                End If
                ' Each device ID gets a single entry, starting with no restart pending.
                If RestartDeviceList.ContainsKey(DeviceID) = False Then
                    RestartDeviceList.Add(DeviceID, False)
                End If
                If Not Players.Contains(Me) Then Players.Add(Me)
                If DeviceOpened = False AndAlso Bass.BASS_ErrorGetCode = BASSError.BASS_ERROR_ALREADY Then
                    'No error has occured - Device has already been initialized. This usually happens when opening another instance of the software
                    'And the previous instance was not shutdown properly
                    AlreadyOpen = True
                End If
            End SyncLock

            If DeviceOpened = True Then
                Globals.Log(String.Format("Opened Device:{0} successfully", DeviceID))
            ElseIf AlreadyOpen = True Then
                Globals.Log(String.Format("Device:{0} already open", DeviceID))
                DeviceOpened = True
            Else
                Globals.Log(GetBassError(String.Format("Opening Device:{0} failed", DeviceID)))
                ' No BASS call has run since BASS_Init failed, so the error code read here is
                ' still that failure. GetBassError only reads the code.
                Return Bass.BASS_ErrorGetCode
            End If

            ' Selecting the device also covers the already-open case, in which BASS_Init did
            ' nothing for this player.
            If Bass.BASS_SetDevice(DeviceID) = False Then
                Globals.Log(GetBassError(String.Format("Failed to set device:{0}", DeviceID)))
            End If

            ' BASS_GetInfo reports on the current device, which is why the device is selected
            ' first.
            DeviceInfo = Bass.BASS_GetInfo()
            IsDeviceInitialized = True
            Globals.Log(String.Format("BassPlayer: Device:{0} initialized", DeviceID))
        End Function

        ''' <summary>
        ''' Maps between the renderer's speaker numbering and SpeakerPairEnum. Any other value
        ''' becomes IgnoreSpeakerConfig when set and Speakers_Ignore when read. A change affects
        ''' only streams created afterwards.
        ''' </summary>
        Public Property SpeakerPair() As AudioSpeakersEnum
            Set(ByVal Value As AudioSpeakersEnum)
                Select Case Value
                    Case AudioSpeakersEnum.Speakers_1_And_2
                        Speaker = SpeakerPairEnum.OUT1_Speaker_Front
                    Case AudioSpeakersEnum.Speakers_3_And_4
                        Speaker = SpeakerPairEnum.OUT2_Speaker_Side
                    Case AudioSpeakersEnum.Speakers_5_And_6
                        Speaker = SpeakerPairEnum.OUT3_Speaker_CenLFE
                    Case AudioSpeakersEnum.Speakers_7_And_8
                        Speaker = SpeakerPairEnum.OUT4_Speaker_Rear
                    Case Else
                        Speaker = SpeakerPairEnum.IgnoreSpeakerConfig
                End Select
            End Set
            Get
                Select Case Speaker
                    Case SpeakerPairEnum.OUT2_Speaker_Side
                        Return AudioSpeakersEnum.Speakers_3_And_4
                    Case SpeakerPairEnum.OUT3_Speaker_CenLFE
                        Return AudioSpeakersEnum.Speakers_5_And_6
                    Case SpeakerPairEnum.OUT4_Speaker_Rear
                        Return AudioSpeakersEnum.Speakers_7_And_8
                    Case SpeakerPairEnum.OUT1_Speaker_Front
                        Return AudioSpeakersEnum.Speakers_1_And_2
                    Case Else
                        Return AudioSpeakersEnum.Speakers_Ignore
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Close runs before the base disposal, so the timer and the BASS stream or device are
        ''' released first.
        ''' </summary>
        Public Overrides Sub Dispose()
            Me.Close()
            MyBase.Dispose()
        End Sub

        Public Function IsNetStream(ByVal URLorFile As String) As Boolean
            ' The prefix checks ignore case. Anything else is opened as a local file.
            If URLorFile.StartsWith("http:", StringComparison.OrdinalIgnoreCase) Then
                Return True
            ElseIf URLorFile.StartsWith("https:", StringComparison.OrdinalIgnoreCase) Then
                Return True
            ElseIf URLorFile.StartsWith("ftp:", StringComparison.OrdinalIgnoreCase) Then
                Return True
            ElseIf URLorFile.StartsWith("mms:", StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' BASS end sync. It runs on a BASS thread, so it only sets a flag for TimerHandler to act
        ''' on.
        ''' </summary>
        Private Sub StreamFinishedHandler(ByVal handle As Integer, ByVal channel As Integer, ByVal data As Integer, ByVal user As IntPtr)
            StreamCompleted = True
        End Sub

        ''' <summary>
        ''' Runs on a BASS thread when a net stream sends new metadata. It clears the tag set, marks
        ''' it as icy and rereads the tags from the channel, and flags a change only when the read
        ''' succeeds. Because all of this happens under the lock, readers never see the cleared
        ''' state.
        ''' </summary>
        Private Sub MetaTagChangedHandlerMETA(ByVal handle As Integer, ByVal channel As Integer, ByVal data As Integer, ByVal user As IntPtr)
            SyncLock (MetaDataInfo)
                Me.InitializeTagInfo("icy")
                If BassTags.BASS_TAG_GetFromURL(channel, Me.MetaDataInfo) = True Then
                    MetaDataInfoChanged = True
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Works like the META handler, but for WMA metadata changes: it reads with
        ''' BASS_TAG_GetFromFile and marks the data as wma.
        ''' </summary>
        Private Sub MetaTagChangedHandlerWMA(ByVal handle As Integer, ByVal channel As Integer, ByVal data As Integer, ByVal user As IntPtr)
            SyncLock (MetaDataInfo)
                Me.InitializeTagInfo("wma")
                If BassTags.BASS_TAG_GetFromFile(channel, Me.MetaDataInfo) = True Then
                    MetaDataInfoChanged = True
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Resets the text fields, bitrate and duration, and sets the encoder marker that
        ''' GetMetaDataFromStream maps to MetaDataEncodedByEnum. Callers already hold the
        ''' MetaDataInfo lock.
        ''' </summary>
        Private Sub InitializeTagInfo(ByVal EncodedBy As String)
            With Me.MetaDataInfo
                .album = ""
                .albumartist = ""
                .artist = ""
                .bitrate = 0
                .bpm = ""
                .comment = ""
                .composer = ""
                .copyright = ""
                .duration = 0
                .encodedby = EncodedBy
                .filename = ""
                .genre = ""
                .publisher = ""
                .title = ""
                .track = ""
                .year = ""
            End With
        End Sub

        ''' <summary>
        ''' Plays one song on this player's device. The order matters: open the device if needed,
        ''' select it, free the old stream, create and start the new one, then register syncs and
        ''' start polling. Any failure is thrown into the local catch, logged, and reported through
        ''' PlayError with the BASS code captured at that step (0 when the device is not open).
        ''' Success returns before PlayError is reached.
        ''' </summary>
        Public Overrides Sub PlaySong(ByVal AudioFile As String, ByVal Duration As Integer, ByVal EnableMetaDataSync As Boolean)
            Dim BassErrorCode As Integer
            Dim BassErrorMessage As String = Nothing

            Try
                If IsDeviceInitialized = False Then
                    ' A failed open leaves IsDeviceInitialized False, so the next PlaySong tries
                    ' again.
                    InitializeDevice()
                End If
                If DeviceOpened Then
                    If Bass.BASS_SetDevice(DeviceID) Then
                        'Free any previous stream
                        CloseStream()
                        ' internetStream stays set for the whole song and turns GetPosition and
                        ' SetPosition off for net streams.
                        internetStream = Me.IsNetStream(AudioFile)
                        If internetStream Then
                            internetURL = AudioFile
                            ' The speaker pair's number is cast to BASSFlag and combined with
                            ' BassFlags, so the pair is applied per stream, not per device.
                            Me.StreamHandle = Bass.BASS_StreamCreateURL(AudioFile, 0, BassFlags Or CType(Me.Speaker, BASSFlag), Nothing, CType(Nothing, IntPtr))
                        Else
                            Me.StreamHandle = Bass.BASS_StreamCreateFile(AudioFile, 0, 0, BassFlags Or CType(Me.Speaker, BASSFlag))
                        End If
                        ' A failed create returns 0. The error code is read in the Else branch
                        ' before any other BASS call can replace it.
                        If Me.StreamHandle <> Nothing Then
                            StreamCompleted = False
                            If Bass.BASS_ChannelPlay(Me.StreamHandle, False) Then
                                ' Metadata syncs are set only for net streams, and only when the
                                ' caller asks for them. Otherwise MetaDataInfo keeps whatever was
                                ' last read.
                                If internetStream And EnableMetaDataSync Then
                                    Me.MetaTagSyncHandle = Bass.BASS_ChannelSetSync(Me.StreamHandle, BASSSync.BASS_SYNC_META, 0, Me.MetaTagSyncDelegMETA, CType(Nothing, IntPtr))
                                    Me.MetaTagSyncHandleWMA = Bass.BASS_ChannelSetSync(Me.StreamHandle, BASSSync.BASS_SYNC_WMA_META, 0, Me.MetaTagSyncDelegWMA, CType(Nothing, IntPtr))
                                End If
                                Me.StreamFinishedSyncHandle = Bass.BASS_ChannelSetSync(Me.StreamHandle, BASSSync.BASS_SYNC_END, 0, Me.StreamFinishedSyncDeleg, CType(Nothing, IntPtr))
                                ' The base class is told about the song only after playback has
                                ' actually started.
                                MyBase.PlaySong(AudioFile, Duration, EnableMetaDataSync)
                                ' Sync callbacks only set StreamCompleted or MetaDataInfoChanged.
                                ' The 100 ms timer turns those flags into PlayCompleted or
                                ' NotifyMetaDataChangedEvent on a timer thread, so both are
                                ' reported up to about 100 ms late. The flag is reset before
                                ' playback starts.
                                _Timer.Start()
                                Globals.Log(String.Format("Playing song: {0}", AudioFile))
                                Return
                            Else
                                BassErrorMessage = GetBassError("Error in BASS_ChannelPlay")
                                BassErrorCode = Bass.BASS_ErrorGetCode()
                                Throw New Exception(BassErrorMessage)
                            End If
                        Else
                            BassErrorMessage = GetBassError("Error in StreamCreateURL")
                            BassErrorCode = Bass.BASS_ErrorGetCode()
                            Throw New Exception(BassErrorMessage)
                        End If
                    Else
                        BassErrorMessage = GetBassError("Error setting current BASS Device")
                        BassErrorCode = Bass.BASS_ErrorGetCode()
                        Throw New Exception(BassErrorMessage)
                    End If
                Else
                    BassErrorMessage = "BASS Device not opened error"
                    Throw New Exception(BassErrorMessage)
                End If
            Catch ex As Exception
                Globals.Log(String.Format("PlaySong Exception: Url/Path: {0}, Bass Error Code: {1}", AudioFile, BassErrorCode))
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, ex.Message)
            End Try
            PlayError(BassErrorCode, BassErrorMessage)
        End Sub

        ''' <summary>
        ''' Formats Message with the last BASS error. Example: GetBassError("Opening Device:1
        ''' failed") yields "Error: Opening Device:1 failed - ", then the enum name, then the code
        ''' in parentheses; the name part is left out when the code has no BASSError member. It must
        ''' be called before another BASS call replaces the error code.
        ''' </summary>
        Private Function GetBassError(ByVal Message As String) As String
            Dim ErrorCode As BASSError = Bass.BASS_ErrorGetCode()
            Dim ErrorString As String = System.Enum.GetName((New BASSError).GetType, ErrorCode)
            If ErrorString IsNot Nothing Then
                Return String.Format("Error: {0} - {1} ({2})", Message, ErrorString, ErrorCode)
            Else
                Return String.Format("Error: {0} ({1})", Message, ErrorCode)
            End If
        End Function

        Private Enum WMPlayerEventStatus
            PlayerNormalOperation = 0
            PlayerCompleted = 1
            PlayerError = 2
            PlayerLicenseRenewalFailed = 3
        End Enum

        ''' <summary>
        ''' Resumes a paused stream. _Play repeats the device checks and restarts the polling timer.
        ''' </summary>
        Public Overrides Sub PlayResume()
            Try
                If Not DeviceOpened Then
                    Throw New Exception("Device not opened")
                Else
                    If Not Bass.BASS_SetDevice(DeviceID) Then
                        Throw New Exception(Me.GetBassError("Error setting device to use"))
                    Else
                        Me._Play()
                    End If
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Bass Error PlayResume: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Stops playback and frees the stream. The timer is stopped first so a completion or
        ''' metadata tick cannot act on the stream being freed, and no PlayCompleted is raised for a
        ''' stopped song.
        ''' </summary>
        Public Overrides Sub PlayStop()
            Try
                _Timer.Stop()
                If Not DeviceOpened Then
                    Throw New Exception("Device not opened")
                Else
                    If Not Bass.BASS_SetDevice(DeviceID) Then
                        Throw New Exception(Me.GetBassError("Error setting device to use"))
                    Else
                        Me.CloseStream()
                    End If
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Bass Error PlayStop: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Pauses without freeing the stream, so PlayResume continues from the same position. The
        ''' timer is stopped, so no events fire while paused.
        ''' </summary>
        Public Overrides Sub PlayPause()
            Try
                _Timer.Stop()
                If Not DeviceOpened Then
                    Throw New Exception("Device not opened")
                Else
                    If Not Bass.BASS_SetDevice(DeviceID) Then
                        Throw New Exception(Me.GetBassError("Error setting device to use"))
                    Else
                        Bass.BASS_ChannelPause(Me.StreamHandle)
                    End If
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Bass Error PlayPause: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' BASS_ChannelPlay with restart False continues from the current position. The timer
        ''' restarts only if the play call was reached, because a failed device check throws past
        ''' it.
        ''' </summary>
        Private Sub _Play()
            Try
                If Not DeviceOpened Then
                    Throw New Exception("Device not opened")
                Else
                    If Not Bass.BASS_SetDevice(DeviceID) Then
                        Throw New Exception(Me.GetBassError("Error setting device to use"))
                    Else
                        Bass.BASS_ChannelPlay(Me.StreamHandle, False)
                    End If
                End If
                _Timer.Start()
            Catch ex As Runtime.InteropServices.COMException
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "COMException in WMP _Play(): {0:X}, Error Message: {1}", ex.ErrorCode, ex.Message)
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Bass Error _Play(): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Called by TimerHandler after the end sync has fired. The stream is freed before the base
        ''' completion runs, and the base completion is skipped when the device is not open.
        ''' </summary>
        Public Overrides Sub PlayCompleted()
            Try
                If Not DeviceOpened Then
                    Throw New Exception("Device not opened")
                Else
                    If Not Bass.BASS_SetDevice(DeviceID) Then
                        Throw New Exception(Me.GetBassError("Error setting device to use"))
                    Else
                        Me.CloseStream()
                    End If
                    MyBase.PlayCompleted()
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Bass Error PlayCompleted(): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Stops polling and frees the stream before passing the error on. PlaySong calls it with
        ''' the BASS code of the failed step; TimerHandler calls it with 0.
        ''' </summary>
        Public Overrides Sub PlayError(ByVal ErrorCode As Integer, ByVal ErrorMessage As String)
            Try
                _Timer.Stop()
                If Not DeviceOpened Then
                    Throw New Exception("Device not opened")
                Else
                    If Not Bass.BASS_SetDevice(DeviceID) Then
                        Throw New Exception(Me.GetBassError("Error setting device to use"))
                    Else
                        Me.CloseStream()
                    End If
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "WMP Error PlayError(): " & ex.Message)
            End Try
            ' The base error handling also runs when the device is closed or cannot be selected.
            Try
                MyBase.PlayError(ErrorCode, ErrorMessage)
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "WMP Error PlayError(): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Runs every 100 ms on a thread-pool thread while a song plays. Completion is checked
        ''' first. If both flags are set in one tick, PlayCompleted runs and its CloseStream clears
        ''' the metadata flag, so that tag change is never reported.
        ''' </summary>
        Private Sub TimerHandler(ByVal sender As Object, ByVal e As ElapsedEventArgs)
            Try
                If StreamCompleted = True Then
                    Globals.Log(String.Format("Song Completed Event: {0}", internetURL))
                    _Timer.Stop()
                    Me.PlayCompleted()
                    StreamCompleted = False
                ElseIf MetaDataInfoChanged = True Then
                    Globals.Log(String.Format("MetaData Event: Song:{0}, Artist:{1}", MetaDataInfo.title, MetaDataInfo.artist))
                    ' The flag is cleared before the event is raised, so a tag change that arrives
                    ' while handlers run is reported on a later tick.
                    MetaDataInfoChanged = False
                    RaiseEvent NotifyMetaDataChangedEvent(Me, EventArgs.Empty)
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Bass.TimerHandler Exception: " & ex.Message)
                ' Any exception from the completion work or the event handlers becomes an error
                ' with code 0.
                PlayError(0, "Unexpected Error in BASS TimerHandler")
            End Try
        End Sub

        ''' <summary>
        ''' Stops and detaches the polling timer, then releases BASS resources under LockObj. Every
        ''' exception is swallowed, so Dispose, which calls Close, does not throw from here.
        ''' </summary>
        Public Overrides Sub Close()
            Try
                If Not _Timer Is Nothing Then
                    _Timer.Stop()
                End If
                RemoveHandler _Timer.Elapsed, AddressOf TimerHandler
                ' The BASS device behind this player's DeviceID is shared by every player on it,
                ' so it is freed only when no other open player uses it. Otherwise only this
                ' player's stream is freed.
                SyncLock LockObj
                    Players.Remove(Me)
                    ' Players.Remove runs first so this player is not counted among those still
                    ' using the device.
                    If Players.Exists(Function(p) p.DeviceOpened AndAlso p.DeviceID = DeviceID) Then
                        Me.CloseStream()
                    ElseIf Bass.BASS_SetDevice(DeviceID) Then
                        Bass.BASS_Free()
                    End If
                End SyncLock
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Returns the BASS level of the playing stream, which packs the left peak in the low 16
        ''' bits and the right peak in the high 16 bits. It returns 0 when the stream is paused,
        ''' stalled or stopped, or on any error.
        ''' </summary>
        Public Function GetMusicVolumeLevel() As Integer
            Try
                If DeviceOpened Then
                    If Bass.BASS_SetDevice(DeviceID) Then
                        Dim bActive As BASSActive = Bass.BASS_ChannelIsActive(StreamHandle)
                        If bActive = BASSActive.BASS_ACTIVE_PLAYING Then
                            Return Bass.BASS_ChannelGetLevel(StreamHandle)
                        End If
                    Else
                        Throw New Exception(GetBassError("Error setting device to use"))
                    End If
                Else
                    Throw New Exception("Device not opened")
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Bass Error GetMusicVolume: " & ex.ToString)
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Returns the playback position of a local file in whole seconds. Net streams, inactive
        ''' channels, a failed position read (-1) and errors all return 0. Example: at 44,100 Hz
        ''' 16-bit stereo (176,400 bytes per second), 2,222,640 bytes is 12.6 s, which CInt rounds
        ''' to 13.
        ''' </summary>
        Public Overrides Function GetPosition() As Integer
            Dim ActualPosition As Integer
            Try
                If Not internetStream Then
                    If DeviceOpened Then
                        If Bass.BASS_SetDevice(DeviceID) Then
                            Dim bActive As BASSActive = Bass.BASS_ChannelIsActive(StreamHandle)
                            If bActive = BASSActive.BASS_ACTIVE_PLAYING Or bActive = BASSActive.BASS_ACTIVE_STALLED Or bActive = BASSActive.BASS_ACTIVE_PAUSED Then
                                ' CInt throws for a byte position beyond Integer range, and the
                                ' catch turns that into 0.
                                Dim Stream_Position_Bytes As Integer = CInt(Bass.BASS_ChannelGetPosition(StreamHandle))
                                If Stream_Position_Bytes <> -1 Then
                                    Dim Stream_Position_Seconds As Single = Bass.BASS_ChannelBytes2Seconds(StreamHandle, Stream_Position_Bytes)
                                    If Stream_Position_Seconds >= 0 Then
                                        ActualPosition = CInt(Stream_Position_Seconds)
                                        Return ActualPosition
                                    End If
                                End If
                            End If
                        Else
                            Throw New Exception(GetBassError("Error setting device to use"))
                        End If
                    Else
                        Throw New Exception("Device not opened")
                    End If
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Bass Error GetPosition: " & ex.Message)
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Seeks a local file to NewPosition seconds and returns the position GetPosition reads
        ''' back, rounded to whole seconds. For net streams, a failed conversion or a rejected seek,
        ''' it reaches its end without a Return and returns 0. Device errors are logged, not thrown.
        ''' </summary>
        Public Overrides Function SetPosition(ByVal NewPosition As Integer) As Integer
            Dim Bytes As Integer
            Try
                If DeviceOpened Then
                    If Bass.BASS_SetDevice(DeviceID) Then
                        If Not internetStream Then
                            Bytes = CInt(Bass.BASS_ChannelSeconds2Bytes(StreamHandle, NewPosition))
                            If Bytes <> -1 Then
                                If Bass.BASS_ChannelSetPosition(StreamHandle, Bytes) Then
                                    Return GetPosition()
                                End If
                            End If
                        End If
                    Else
                        Throw New Exception(GetBassError("Error setting device to use"))
                    End If
                Else
                    Throw New Exception("Device not opened")
                End If
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "Bass Error GetPosition: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Volume is kept on a 0–100 scale and applied to the stream's BASS volume attribute as
        ''' 0.0–1.0; for example, 75 becomes 0.75.
        ''' </summary>
        Public Overrides Property Volume() As Integer
            Get
                Return _Volume
            End Get
            Set(ByVal NewVolume As Integer)
                If NewVolume < 0 Then
                    NewVolume = 0
                ElseIf NewVolume > 100 Then
                    NewVolume = 100
                End If
                _Volume = NewVolume
                ' The value is stored before the device checks, so it is kept even when the setter
                ' then throws. These exceptions are not caught here and reach the caller.
                If DeviceOpened Then
                    If Bass.BASS_SetDevice(DeviceID) Then
                        Dim bActive As BASSActive = Bass.BASS_ChannelIsActive(StreamHandle)
                        ' With no active stream, the value is only stored.
                        If bActive = BASSActive.BASS_ACTIVE_PLAYING Or bActive = BASSActive.BASS_ACTIVE_STALLED Or bActive = BASSActive.BASS_ACTIVE_PAUSED Then
                            Bass.BASS_ChannelSetAttribute(StreamHandle, BASSAttribute.BASS_ATTRIB_VOL, _Volume / 100.0F)
                        End If
                    Else
                        Throw New Exception(GetBassError("Error setting device to use"))
                    End If
                Else
                    Throw New Exception("Device not opened")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Clamped to -10..10 and stored. This class never sends the value to BASS.
        ''' </summary>
        Public Overrides Property Balance() As Integer
            Get
                Return _Balance
            End Get
            Set(ByVal NewBalance As Integer)
                If NewBalance < -10 Then
                    NewBalance = -10
                ElseIf NewBalance > 10 Then
                    NewBalance = 10
                End If
                _Balance = NewBalance
            End Set
        End Property

        ''' <summary>
        ''' Returns the picture at index from the current tag data, or Nothing when index is not
        ''' below PictureCount or the read fails. It reads under the MetaDataInfo lock, so a tag
        ''' callback cannot replace the data partway through.
        ''' </summary>
        Public Function GetPictFromStream(ByVal index As Integer) As MediaPict
            Dim mp As MediaPict = Nothing
            Try
                SyncLock (MetaDataInfo)
                    If MetaDataInfo.PictureCount > index Then
                        mp = New MediaPict
                        mp.Description = MetaDataInfo.PictureGetDescription(index)
                        mp.Picture = MetaDataInfo.PictureGetImage(index)
                        mp.Type = MetaDataInfo.PictureGetType(index)
                    End If
                End SyncLock
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "GetPictFromStream: " & ex.Message)
            End Try
            Return mp
        End Function


        ''' <summary>
        ''' Copies the current tag data into a new MediaMetaData under the MetaDataInfo lock, giving
        ''' callers a snapshot that later callbacks do not change. EncodedBy is set only for the icy
        ''' and wma markers; any other marker leaves the MediaMetaData default.
        ''' </summary>
        Public Function GetMetaDataFromStream() As MediaMetaData
            Dim mmd As MediaMetaData = Nothing
            Try
                SyncLock (MetaDataInfo)
                    mmd = New MediaMetaData
                    With MetaDataInfo
                        mmd.Album = .album
                        mmd.AlbumArtist = .albumartist
                        mmd.Artist = .artist
                        mmd.Comment = .comment
                        mmd.composer = .composer
                        mmd.Duration = CSng(.duration)
                        mmd.Genre = .genre
                        mmd.Publisher = .publisher
                        mmd.Title = .title
                        mmd.Track = .track
                        mmd.Year = .year
                        mmd.PictureCount = .PictureCount
                        Select Case .encodedby
                            Case "icy" : mmd.EncodedBy = MetaDataEncodedByEnum.icy
                            Case "wma" : mmd.EncodedBy = MetaDataEncodedByEnum.wma
                        End Select
                    End With
                End SyncLock
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 202, "GetMetaDataFromStream: " & ex.Message)
            End Try
            Return mmd
        End Function

    End Class
End Namespace
