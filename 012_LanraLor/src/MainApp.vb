Imports LanraLor.RemoteObjects
Imports Remote.MusicServices
Imports LanraLor.Keypads
Imports ApplicationGlobals.Globals
Imports Microsoft.Win32

'In your AssemblyInfo.vb file change the version number AssemblyVersion to show the version for the next release

Partial Public Class MainApp
    Private RemoteMatrixObj As RemoteServer
    Private RemoteSettingsObj As RemoteSettings
    Private RemoteMLObj As RemoteMediaLibrary
    Private RemoteMQObj As RemoteMusicQueue
    Private RemoteMPObj As RemoteMusicPlayer
    Private RemoteRPObj As RemoteRadioPlayer
    Private RemoteTunerObj As RemoteTuner
    ''' <summary>
    ''' Starts unsignaled; RefreshLibraryEventHandler sets it to wake whichever thread waits on it,
    ''' and RebuildMediaLibraryFlag with RebuildMediaLibraryID tell that thread a library refresh
    ''' was asked for.
    ''' </summary>
    Private WaitToTerminate As New System.Threading.ManualResetEvent(False)
    Private SerRemoteAPIObj As Devices.SerialRemote.SerialAPI
    Private SerRemoteObj As Devices.SerialRemote.CommInterface
    Private CTKeypads As Keypads.LanraLor.ConfigureCTKeypads
    Private USBDeviceManagerObj As Devices.USBDeviceManager
    Private MusicServicesManager As MSManager
    Private NuvoNetConfig As NuvoNet.NUVONetConfig
    Private RussKeypad As Russound.RussoundKeypad
    Private ScrobbleMgr As Lastfm.Scrobbling.ScrobbleManager = Nothing

    ''' <summary>
    ''' SettingsChangedHandler starts this timer after a configuration change; FlushFile has the
    ''' signature of its Elapsed handler and writes pending changes to disk.
    ''' </summary>
    Private FlushTimer As New Timers.Timer
    ''' <summary>
    ''' Set when the radio database needs saving; FlushFile clears it once RadioDataBase.Save has
    ''' run.
    ''' </summary>
    Private RadioDBFileChanged As Boolean = False
    Private backgroundThread As System.Threading.Thread
    ''' <summary>
    ''' Written together with RebuildMediaLibraryID by RefreshLibraryEventHandler;
    ''' RefreshMediaLibrary reads the ID to choose what to refresh.
    ''' </summary>
    Private RebuildMediaLibraryFlag As Boolean = False
    Private RebuildMediaLibraryID As String
    Private AppTerminating As Boolean = False
    Private WCFHostThread As System.Threading.Thread
    Private WCFHost As ServiceModel.ServiceHost
    Private WCFSvc As BelnoVio.SystemSvc
    Const REMOTE_API_VERSION As String = "0.99"

    Private RemoteRegisteredChannel As System.Runtime.Remoting.Channels.Http.HttpChannel
    Private Const RadioStationURL As String = "http://downloads.example/other/radio/radiostations.xml"

    ''' <summary>
    ''' The order matters: the trace log opens first so every later step can log. The
    ''' unhandled-exception hook is attached before any threads start. Remoting objects are
    ''' published, then WCF, and only then does the main work move to MainCTThread. The short sleep
    ''' gives the new thread a moment to start before Open returns.
    ''' </summary>
    Public Sub Open()
        Dim AppD As AppDomain = AppDomain.CurrentDomain

        ApplicationGlobals.Globals.OpenTraceLogFile()
        AddHandler AppD.UnhandledException, AddressOf GlobalExceptionHandler

        PublishObjects()
        ' When the setting is missing the service is published anyway; when present it goes
        ' through CBool, so "False" turns WCF off and text CBool can't convert throws out of Open.
        If System.Configuration.ConfigurationManager.AppSettings("EnableWCFService") IsNot Nothing Then
            If CBool(System.Configuration.ConfigurationManager.AppSettings("EnableWCFService")) Then
                PublishWCFService()
            End If
        Else
            'Default behavior if not defined
            PublishWCFService()
        End If

        backgroundThread = New System.Threading.Thread(AddressOf Me.OpenInBackground)
        backgroundThread.Name = "MainCTThread"
        backgroundThread.Start()
        Threading.Thread.Sleep(10)
    End Sub

    ''' <summary>
    ''' Reads the install UUID from the registry, and if it is missing or can't be read, makes a new
    ''' GUID and tries to store it. Writing under HKEY_LOCAL_MACHINE usually needs elevated rights.
    ''' If that write fails silently, the new GUID serves only this run and a different one is made
    ''' next time. The result is also stored in glbLanraLorUUID.
    ''' </summary>
    Function LookupLanraLorUUID() As String
        Dim CTUUID As String = Nothing

        Try
            ' Registry.GetValue gives Nothing both when the key is absent and when the value is
            ' absent, so either case falls through to creating a GUID.
            CTUUID = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", "UUID", Nothing))
        Catch ex As Exception

        End Try

        Try
            If CTUUID Is Nothing Then
                If CTUUID Is Nothing Then
                    CTUUID = Guid.NewGuid.ToString()
                End If
                'Save new UUID
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", "UUID", CTUUID, RegistryValueKind.String)
            End If
        Catch ex As Exception

        End Try

        glbLanraLorUUID = CTUUID

        Return CTUUID
    End Function

    ''' <summary>
    ''' Does nothing but log when no matrix is configured. Otherwise it asks a fresh MSManager
    ''' whether a music service owns RebuildMediaLibraryID. If one does, only that service's library
    ''' is refreshed; any other ID, Nothing included, refreshes the radio database. Status goes out
    ''' as 0 before and 100 after.
    ''' </summary>
    Private Sub RefreshMediaLibrary()
        Dim CurrentMatrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase
        Dim ms As MSManager

        ApplicationGlobals.Globals.Log(TraceEventType.Start, AppEventEnum.Remote, "Refreshing LanraLor Library Started")

        'Need to make sure we have a matrix object before trying to create the MLObjects
        CurrentMatrix = Devices.AVMatrixSwitch.MatrixInfo.GetMatrix
        If CurrentMatrix IsNot Nothing Then
            AppStatusNotification.NotifyAppStatus.Update("Refreshing Media Library", 0)
            ms = New MSManager
            If ms.GetMusicServiceByLibID(RebuildMediaLibraryID) IsNot Nothing Then
                ms.RefreshMusicLibraryByLibraryID(RebuildMediaLibraryID)
            Else
                CType(glbRadioDB, RadioLibrary.Radio.RadioDataBase).Refresh()
            End If
            AppStatusNotification.NotifyAppStatus.Update("Refreshing Media Library", 100)
        End If

        ApplicationGlobals.Globals.Log(TraceEventType.Stop, AppEventEnum.Remote, "Refreshing LanraLor Library Completed")
    End Sub

    ''' <summary>
    ''' Only records the request and signals WaitToTerminate; the refresh itself happens on the
    ''' waiting thread. A second request before it is handled replaces the ID, so only the latest
    ''' library is refreshed.
    ''' </summary>
    Private Sub RefreshLibraryEventHandler(ByVal MediaLibraryID As String)
        RebuildMediaLibraryFlag = True
        RebuildMediaLibraryID = MediaLibraryID
        WaitToTerminate.Set()
    End Sub


    ''' <summary>
    ''' Opening the host runs on its own thread so Open isn't held up by it; failures are logged
    ''' there and never reach the caller.
    ''' </summary>
    Sub PublishWCFService()
        WCFHostThread = New System.Threading.Thread(AddressOf Me.PublishWCFServiceInBackGroundThread)
        WCFHostThread.Name = "WCFHostThread2"
        WCFHostThread.Start()
        Threading.Thread.Sleep(10)
    End Sub

    ''' <summary>
    ''' The host is built around one existing SystemSvc instance, also shared through glbWCFSvc, so
    ''' every call reaches the same object. Endpoints come from the application configuration; some
    ''' get a FlatWsdl behavior before the host opens.
    ''' </summary>
    Public Sub PublishWCFServiceInBackGroundThread()
        Try
            WCFSvc = New BelnoVio.SystemSvc
            glbWCFSvc = WCFSvc

            WCFHost = New System.ServiceModel.ServiceHost(WCFSvc)
            For Each ep As ServiceModel.Description.ServiceEndpoint In WCFHost.Description.Endpoints

                ' Major version below 6 means Windows before Vista. There, any endpoint whose name
                ' starts with "Basic" in any case gets the behavior, e.g. "BasicHttp". On Vista
                ' and later only an endpoint named exactly "Basic" does.
                If System.Environment.OSVersion.Version.Major < 6 Then
                    'musicID3 Code is not working on Windows 7 so disable basicHTTP so it is not advertised to the client.
                    If ep.Name.StartsWith("Basic", StringComparison.OrdinalIgnoreCase) Then
                        'Add ?wsdl to see this information in a browser.
                        ep.Behaviors.Add(New Thinktecture.ServiceModel.Extensions.Description.FlatWsdl)
                    End If
                Else
                    If ep.Name = "Basic" Then
                        ep.Behaviors.Add(New Thinktecture.ServiceModel.Extensions.Description.FlatWsdl)
                    End If
                End If
            Next
            ' Behaviors must be added before Open, because the host description can't change once
            ' the host is open.
            WCFHost.Open()

        Catch ce As ServiceModel.CommunicationException
            ApplicationGlobals.Globals.Log(TraceEventType.Error, AppEventEnum.WCFRemote, "Error opening WCF Host: " & ce.ToString)
            ' Abort rather than Close, since a host that failed to open may be faulted and Close
            ' could throw again.
            If WCFHost IsNot Nothing Then WCFHost.Abort()
        Catch ex As Exception
            ApplicationGlobals.Globals.Log(TraceEventType.Error, AppEventEnum.WCFRemote, "Error opening WCF Host: " & ex.ToString)
            If WCFHost IsNot Nothing Then WCFHost.Abort()
        End Try
    End Sub

    ''' <summary>
    ''' Creates the seven remote objects, then opens one HTTP channel on port 7007 unless the
    ''' httpChannel setting gives another. Each type is registered under its own .soap URI as a
    ''' Singleton, so every client shares one served instance. Registration is by type, so remoting
    ''' creates that instance itself; the fields hold the instances this class calls directly.
    ''' </summary>
    Sub PublishObjects()
        Try
            RemoteMatrixObj = New RemoteServer
            RemoteSettingsObj = New RemoteSettings
            RemoteMLObj = New RemoteMediaLibrary
            RemoteMQObj = New RemoteMusicQueue
            RemoteMPObj = New RemoteMusicPlayer
            RemoteRPObj = New RemoteRadioPlayer
            RemoteTunerObj = New RemoteTuner

            ' A non-numeric httpChannel value makes CInt throw; the catch below logs it and
            ' nothing after that point is registered.
            Dim httpPort As Integer = 7007
            If System.Configuration.ConfigurationManager.AppSettings("httpChannel") IsNot Nothing Then
                httpPort = CInt(System.Configuration.ConfigurationManager.AppSettings("httpChannel"))
            End If

            RemoteRegisteredChannel = New Runtime.Remoting.Channels.Http.HttpChannel(httpPort)

            ' The False argument registers the channel without requiring security on it.
            Runtime.Remoting.Channels.ChannelServices.RegisterChannel(RemoteRegisteredChannel, False)

            Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(RemoteMatrixObj.GetType, "RemoteMatrixObject.soap", Runtime.Remoting.WellKnownObjectMode.Singleton)
            Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(RemoteSettingsObj.GetType, "RemoteSettingsObject.soap", Runtime.Remoting.WellKnownObjectMode.Singleton)
            Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(RemoteMLObj.GetType, "RemoteMediaLibraryObject.soap", Runtime.Remoting.WellKnownObjectMode.Singleton)
            Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(RemoteMQObj.GetType, "RemoteMusicQueueObject.soap", Runtime.Remoting.WellKnownObjectMode.Singleton)
            Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(RemoteMPObj.GetType, "RemoteMusicPlayerObject.soap", Runtime.Remoting.WellKnownObjectMode.Singleton)
            Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(RemoteRPObj.GetType, "RemoteRadioPlayerObject.soap", Runtime.Remoting.WellKnownObjectMode.Singleton)
            Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(RemoteTunerObj.GetType, "RemoteTunerObject.soap", Runtime.Remoting.WellKnownObjectMode.Singleton)

            ' Virtual keypad presses from remoting clients and from WCF clients both end up in the
            ' same Keypad handler.
            AddHandler RemoteMatrixObj.VirtualKeypadPress, AddressOf LanraLor.Keypads.Base.Keypad.VirtualKeypadEventHandler
            AddHandler BelnoVio.SystemSvc.VirtualKeypadPress, AddressOf LanraLor.Keypads.Base.Keypad.VirtualKeypadEventHandler
        Catch ex As Exception
            ApplicationGlobals.Globals.Log(TraceEventType.Error, AppEventEnum.WCFRemote, "Publish Objects Error: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only logs; the handler can't stop the process from ending after an unhandled exception.
    ''' </summary>
    Sub GlobalExceptionHandler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim ex As Exception = CType(e.ExceptionObject, Exception)
        ApplicationGlobals.Globals.Log(TraceEventType.Error, AppEventEnum.SoftwareApp, "Unexpected LanraLor Error: " & ex.ToString)
    End Sub

    ''' <summary>
    ''' Each RemoveHandler before AddHandler keeps repeated calls, one per settings change, from
    ''' attaching the same handler twice. Nothing is wired while no matrix exists.
    ''' </summary>
    Sub SetupChangeHandlers()
        If Devices.AVMatrixSwitch.CurrentMatrix.Matrix IsNot Nothing Then
            RemoveHandler Devices.AVMatrixSwitch.AVSource.NotifySourceDeviceChanged, AddressOf Me.SourceChangedHandler
            AddHandler Devices.AVMatrixSwitch.AVSource.NotifySourceDeviceChanged, AddressOf Me.SourceChangedHandler
            RemoveHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.NotifyKeypadEvent, AddressOf LanraLor.Keypads.Base.Keypad.KeypadEventHandler
            AddHandler Devices.AVMatrixSwitch.AVMatrixSwitchBase.NotifyKeypadEvent, AddressOf LanraLor.Keypads.Base.Keypad.KeypadEventHandler
        End If
    End Sub

    ''' <summary>
    ''' Any change to a source device rebuilds the whole keypad list from the current matrix.
    ''' </summary>
    Sub SourceChangedHandler(ByVal sender As Devices.BaseObjects.BaseObject, ByVal e As Devices.AVMatrixSwitch.SourceDeviceChangedEvent)
        LanraLor.Keypads.Base.Keypad.BuildKeypadList(Devices.AVMatrixSwitch.CurrentMatrix.Matrix)
    End Sub

    ''' <summary>
    ''' Marks the setup dirty for FlushFile and starts the flush timer. It then re-runs
    ''' SetupChangeHandlers, because a matrix may exist now that did not at startup.
    ''' </summary>
    Sub SettingsChangedHandler(ByVal sender As Object, ByVal e As Remote.ConfigurationEventArgs)
        glbSetupChanged = True
        FlushTimer.Start()

        SetupChangeHandlers()
    End Sub

    ''' <summary>
    ''' Builds a new License object on each call, so the type read is current.
    ''' </summary>
    Public Function GetLicenseType() As Remote.LicenseTypeEnum
        Dim ul As New License.License
        Return ul.LicenseType
    End Function

    ''' <summary>
    ''' TimeLimited and UseLimited licenses fail once LicenseLeft reaches 0. NotForResale and
    ''' Unlimited fail only when not activated and LicenseLeft is 0, so an activated one passes with
    ''' 0 left. Any other type passes.
    ''' </summary>
    Public Function IsSoftwareLicenseValid() As Boolean
        Dim ul As New License.License

        Select Case ul.LicenseType
        Case Remote.LicenseTypeEnum.TimeLimited, Remote.LicenseTypeEnum.UseLimited
            If ul.LicenseLeft = 0 Then
                ApplicationGlobals.Globals.Log(TraceEventType.Error, AppEventEnum.SoftwareApp, "The evaluation period has expired.  Please contact www.vendor.example to purchase the software.")
                Return False
            End If
        Case Remote.LicenseTypeEnum.NotForResale, Remote.LicenseTypeEnum.Unlimited
            If Not ul.IsActivated Then
                If ul.LicenseLeft = 0 Then
                    ApplicationGlobals.Globals.Log(TraceEventType.Error, AppEventEnum.SoftwareApp, "To continue using LanraLor you must Activate your Software.")
                    Return False
                End If
            End If
        End Select


        Return True
    End Function

    ''' <summary>
    ''' Saves the XML configuration when glbSetupChanged is set. The radio database is saved without
    ''' a forced write and its flag is cleared so the next tick skips it.
    ''' </summary>
    Public Sub FlushFile(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs)
        If glbSetupChanged Then
            Devices.Config.XmlConfig.SaveXMLConfigurationToFile()
        End If
        If RadioDBFileChanged Then
            RadioLibrary.Radio.RadioDataBase.Save(False)
            RadioDBFileChanged = False
        End If

    End Sub

    ''' <summary>
    ''' Zones are indexed from 0 to NumberOfZones - 1; with zero zones the loop does not run, and
    ''' with no matrix nothing happens.
    ''' </summary>
    Public Sub RefreshAllZones()
        If Devices.AVMatrixSwitch.CurrentMatrix.Matrix IsNot Nothing Then
            For i As Integer = 0 To Devices.AVMatrixSwitch.CurrentMatrix.Matrix.NumberOfZones.Value - 1
                Devices.AVMatrixSwitch.CurrentMatrix.Matrix.Zones(i).Refresh()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the source list for an XL setup. Slots 0 to 3 become players 1 to 4 on the main
    ''' sound device, with speaker enum values 0 to 3. With the HP amp, external sources fill four
    ''' slots from index 4, or from index 5 on Vista, where slot 4 becomes Player 5 on the headphone
    ''' device. Without it, only slot 4 becomes "Ext Source 1". Writing the list back to Source
    ''' saves it.
    ''' </summary>
    Public Sub SetupDefaultLanraLorXLSources(ByVal type As Devices.AVMatrixSwitch.LanraLorXLTypeEnum)
        Dim sources As ArrayList = RemoteSettingsObj.GetSourceSettings(Devices.AVMatrixSwitch.CurrentMatrix.Matrix)
        If sources IsNot Nothing Then
            Dim Source As Remote.SourceSettings
            Dim startExtIndex As Integer

            For i As Integer = 0 To 3
                Source = CType(sources(i), Remote.SourceSettings)
                Source.Type = Remote.SourceTypeEnum.WindowsMediaPlayer
                Source.SoundDevice = GetLanraLorXLSoundDevice()
                ' The loop index is cast straight to the speaker enum, so Player 1 gets the enum's
                ' value 0, Player 2 value 1, and so on.
                Source.Speakers = CType(i, Remote.SoundDeviceSpeakersEnum)
                Source.EnableSpeakerSelection = True
                Source.Name = "Player " & (i + 1)
                Source = Nothing
            Next

            If type = Devices.AVMatrixSwitch.LanraLorXLTypeEnum.UsingHPAmp Then
                startExtIndex = 4

                If ApplicationGlobals.Globals.IsVista Then
                    startExtIndex += 1

                    'Setup Vista Free HP Out Player as Player 5
                    Dim Source5 As Remote.SourceSettings = CType(sources(4), Remote.SourceSettings)
                    Source5.Type = Remote.SourceTypeEnum.WindowsMediaPlayer
                    Source5.SoundDevice = GetLanraLorXLHPSoundDevice()
                    Source5.Speakers = Remote.SoundDeviceSpeakersEnum.Speakers_Ignore
                    Source5.EnableSpeakerSelection = False
                    Source5.Name = "Player 5"
                    Source5 = Nothing
                End If

                'Setup External Sources
                For i As Integer = 0 To 3
                    ' Example: Vista with HP amp gives startExtIndex 5, so Ext Source 1 to 4 land
                    ' in slots 5 to 8; before Vista they land in 4 to 7.
                    CType(sources(startExtIndex + i), Remote.SourceSettings).Type = Remote.SourceTypeEnum.None
                    CType(sources(startExtIndex + i), Remote.SourceSettings).Name = "Ext Source " & (i + 1)
                Next
            Else
                'Not Using an HP Out
                CType(sources(4), Remote.SourceSettings).Type = Remote.SourceTypeEnum.None
                CType(sources(4), Remote.SourceSettings).Name = "Ext Source 1"
            End If

            'Now Save
            RemoteSettingsObj.Source = sources
        End If
    End Sub

    ''' <summary>
    ''' On Vista, returns the first device starting with "Speakers" that contains "LanraLor".
    ''' Failing that, it falls back to the first device containing "LanraLor". Example: with
    ''' "Speakers (Onboard)" and "Line Out (LanraLor)" it returns the second. On earlier Windows it
    ''' wants a "DirectSound" LanraLor device instead.
    ''' </summary>
    Private Function GetLanraLorXLSoundDevice() As String
        Dim firstLanraLorDevice As String = Nothing
        'Determine Primary Audio Device
        For Each snd As String In RemoteSettingsObj.GetSoundDevices
            If ApplicationGlobals.Globals.IsVista Then
                If snd.StartsWith("Speakers") And snd.Contains("LanraLor") Then
                    Return snd
                End If
                If snd.Contains("LanraLor") AndAlso firstLanraLorDevice Is Nothing Then
                    firstLanraLorDevice = snd
                End If
            Else
                If snd.StartsWith("DirectSound") And snd.Contains("LanraLor") Then
                    'For XP the Primary one will be index 0.
                    Return snd
                End If
            End If
        Next

        ' firstLanraLorDevice is only ever filled on Vista, so before Vista this fallback is
        ' skipped.
        If firstLanraLorDevice IsNot Nothing Then
            Return firstLanraLorDevice
        End If

        ' Last resort is the first device of any kind; with no devices at all the source gets
        ' Nothing.
        If RemoteSettingsObj.GetSoundDevices.Count > 0 Then
            Return CStr(RemoteSettingsObj.GetSoundDevices(0))
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Takes the first device starting with "Headphones" that contains "LanraLor", on any Windows
    ''' version; otherwise it falls back to the first device listed, or Nothing when there are none.
    ''' </summary>
    Private Function GetLanraLorXLHPSoundDevice() As String
        'Determine Primary Audio Device
        For Each snd As String In RemoteSettingsObj.GetSoundDevices
            If snd.StartsWith("Headphones") And snd.Contains("LanraLor") Then
                Return snd
            End If
        Next

        If RemoteSettingsObj.GetSoundDevices.Count > 0 Then
            Return CStr(RemoteSettingsObj.GetSoundDevices(0))
        Else
            Return Nothing
        End If

    End Function

End Class
