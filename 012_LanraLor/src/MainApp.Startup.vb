Imports LanraLor.RemoteObjects
Imports Remote.MusicServices
Imports LanraLor.Keypads
Imports ApplicationGlobals.Globals

Partial Public Class MainApp

    ''' <summary>
    ''' Loads the configuration and starts the matrix, the music services, the keypads and the
    ''' serial/Ethernet API, then waits until a library rebuild is asked for or the program closes.
    ''' </summary>
    Private Sub OpenInBackground()
        ' Any exception here is logged and skips the rest of startup, but the wait loop below
        ' still runs, so Close can still end this thread.
        Try
            glbLanraLorVersion = My.Application.Info.Version.ToString()
            glbSessionID = Guid.NewGuid.ToString()
            LookupLanraLorUUID()

            glbRefreshKeypadTimer = New Timers.Timer(glbRefreshKeypadInterval)
            AddHandler glbRefreshKeypadTimer.Elapsed, AddressOf LanraLor.Keypads.Base.Keypad.RefreshKeypadTimerElapsed

            Devices.Config.XmlConfig.LoadXMLConfigurationFromFile()
            Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = Devices.AVMatrixSwitch.CurrentMatrix.Matrix
            ' The configuration must be loaded before CurrentMatrix is read; with no matrix
            ' configured, setup is flagged as required, and the later steps still run with matrix
            ' as Nothing.
            glbAppSetupRequired = (matrix Is Nothing)

            glbBitwiseSvc = New Devices.BitwiseService
            glbBitwiseEventMgr = New Devices.BitwiseEventManager

            MusicServicesManager = New MSManager
            MusicServicesManager.LoadMusicServicesConfig()
            ScrobbleMgr = New Lastfm.Scrobbling.ScrobbleManager

            IsSoftwareLicenseValid()

            ' The keypads and the serial API work through the WCF service object.
            If WCFHostThread IsNot Nothing Then WCFHostThread.Join()
            ' The join waits for WCFHostThread to end, and a service object is created here only
            ' if WCFSvc is still Nothing after it.
            If WCFSvc Is Nothing Then
                WCFSvc = New BelnoVio.SystemSvc
                glbWCFSvc = WCFSvc
            End If

            LanraLor.Keypads.Base.Keypad.BuildKeypadList(matrix)
            SetupChangeHandlers()
            USBDeviceManagerObj = New Devices.USBDeviceManager
            CTKeypads = New Keypads.LanraLor.ConfigureCTKeypads
            CTKeypads.Open(WCFSvc)
            ' The handler is attached before Init, so any device change that Init reports already
            ' reaches CTKeypads.Refresh.
            AddHandler USBDeviceManagerObj.USBDeviceAddedOrRemovedEvent, AddressOf CTKeypads.Refresh
            USBDeviceManagerObj.Init()
            ' A Nothing matrix fails both TypeOf checks, so neither device-specific object is
            ' created.
            If TypeOf matrix Is Devices.AVMatrixSwitch.NUVO_Grand_Concerto Then
                NuvoNetConfig = New NuvoNet.NUVONetConfig
                NuvoNetConfig.Open(matrix)
            End If
            If TypeOf matrix Is Devices.AVMatrixSwitch.Russound_CAV_6_6 Then RussKeypad = New Russound.RussoundKeypad

            ' The serial/Ethernet API runs where the configuration names its TCP port or COM port.
            If System.Configuration.ConfigurationManager.AppSettings("CSISocketsPort") IsNot Nothing Then
                ' When both settings are present, the TCP interface is chosen and the COM port
                ' setting is ignored.
                SerRemoteObj = New Devices.SerialRemote.SerialOverEtherInterface
            ElseIf System.Configuration.ConfigurationManager.AppSettings("CSICommPort") IsNot Nothing Then
                SerRemoteObj = New Devices.SerialRemote.SerialInterface
            End If
            ' A failed Open leaves SerRemoteAPIObj as Nothing, which Close checks before closing
            ' it.
            If SerRemoteObj IsNot Nothing AndAlso SerRemoteObj.Open() Then
                SerRemoteAPIObj = New Devices.SerialRemote.SerialAPI
                SerRemoteAPIObj.Open(SerRemoteObj, WCFSvc)
            End If

            FlushTimer.Interval = 10000
            ' With AutoReset off, each Start gives at most one FlushFile call 10000 ms later, so
            ' changes are written after a delay rather than on every event.
            FlushTimer.AutoReset = False
            AddHandler FlushTimer.Elapsed, AddressOf FlushFile
            AddHandler RemoteSettings.ConfigurationChanged, AddressOf SettingsChangedHandler
            AddHandler RemoteServer.ConfigurationChanged, AddressOf SettingsChangedHandler
            AddHandler BelnoVio.SystemSvc.ConfigurationChanged, AddressOf SettingsChangedHandler
            AddHandler RemoteMediaLibrary.refreshLibraryEvent, AddressOf RefreshLibraryEventHandler
            AddHandler BelnoVio.MediaServicesNavigation.refreshLibraryEvent, AddressOf RefreshLibraryEventHandler
            AddHandler RadioLibrary.Radio.RadioDataBase.RadioDataBaseChangedEvent, AddressOf RadioDataBaseChangedHandler

            ' This is reached only if no step above threw an exception.
            AppStatusNotification.NotifyAppStatus.AppInitialized = True
            ApplicationGlobals.Globals.Log(TraceEventType.Information, AppEventEnum.SoftwareApp, "LanraLor started")
        Catch ex As Exception
            ApplicationGlobals.Globals.Log(TraceEventType.Error, AppEventEnum.SoftwareApp, "Error starting LanraLor: " & ex.ToString)
        End Try

        Do
            ' One event serves both shutdown and rebuild requests. It is reset before the flags
            ' are read, so a Set that arrives after the Reset wakes the next wait. The rebuild
            ' runs on this thread.
            WaitToTerminate.WaitOne()
            WaitToTerminate.Reset()
            If AppTerminating Then Exit Do
            If RebuildMediaLibraryFlag Then
                RebuildMediaLibraryFlag = False
                RefreshMediaLibrary()
            End If
        Loop
    End Sub

    Private Sub RadioDataBaseChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' This only marks the radio file and arms the one-shot timer; the write happens later in
        ' FlushFile.
        RadioDBFileChanged = True
        FlushTimer.Start()
    End Sub

    ''' <summary>
    ''' Stops what Open started, in the reverse order, and saves what changed.
    ''' </summary>
    Public Sub Close()
        ' The flag is set before the event, so the woken loop sees it and exits instead of waiting
        ' again.
        AppTerminating = True
        WaitToTerminate.Set()
        ' If a library rebuild takes longer than 10 seconds, Close goes on without the thread
        ' having ended.
        If backgroundThread IsNot Nothing Then backgroundThread.Join(10000)

        Try
            FlushTimer.Stop()
            ' The pending timer is cancelled and FlushFile is called directly, so unsaved changes
            ' are written now.
            FlushFile(Nothing, Nothing)
            ' The serial API is closed before its interface, and the matrix is closed after the
            ' objects that were opened with it.
            If SerRemoteAPIObj IsNot Nothing Then SerRemoteAPIObj.Close()
            If SerRemoteObj IsNot Nothing Then SerRemoteObj.Close()
            If RussKeypad IsNot Nothing Then RussKeypad.Close()
            If NuvoNetConfig IsNot Nothing Then NuvoNetConfig.Close()
            If CTKeypads IsNot Nothing Then CTKeypads.Close()
            If USBDeviceManagerObj IsNot Nothing Then USBDeviceManagerObj.Close()
            If glbRefreshKeypadTimer IsNot Nothing Then glbRefreshKeypadTimer.Stop()
            If ScrobbleMgr IsNot Nothing Then ScrobbleMgr.Close()
            ' This is called on the type, so it runs even if MusicServicesManager was never
            ' created.
            MSManager.Close()
            Devices.WMPInterface.MediaLibrary.Close()
            If glbBitwiseEventMgr IsNot Nothing Then glbBitwiseEventMgr.Close()
            If glbBitwiseSvc IsNot Nothing Then glbBitwiseSvc.Close()
            Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = Devices.AVMatrixSwitch.CurrentMatrix.Matrix
            If matrix IsNot Nothing Then
                matrix.Close()
                ' The controller is shut down only for this matrix family, and only after
                ' matrix.Close.
                If TypeOf matrix Is Devices.AVMatrixSwitch.LanraLorXLBase Then Devices.AVMatrixSwitch.LanraLorXLBase.ShutdownController()
            End If
            If WCFHost IsNot Nothing Then WCFHost.Close()
            If RemoteRegisteredChannel IsNot Nothing Then Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(RemoteRegisteredChannel)
        Catch ex As Exception
            ' One failing step skips the remaining Close steps, but the stop message and the
            ' closing of the trace file still happen.
            ApplicationGlobals.Globals.Log(TraceEventType.Error, AppEventEnum.SoftwareApp, "Error closing LanraLor: " & ex.ToString)
        End Try

        ApplicationGlobals.Globals.Log(TraceEventType.Stop, AppEventEnum.SoftwareApp, "LanraLor stopped")
        ' The trace file is closed last, so every message logged above is written to it.
        ApplicationGlobals.Globals.CloseTraceLogFile()
    End Sub

End Class
