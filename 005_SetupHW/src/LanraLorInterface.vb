Imports Remote

''' <summary>
''' A client-side gateway that reaches a settings and status service through .NET Remoting over
''' HTTP. Every public member follows the same path: it builds a URL from My.Settings.MachineName
''' and My.Settings.HttpChannel, asks Activator.GetObject for a proxy to iSysInfo
''' (RemoteMatrixObject.soap) or iSettings (RemoteSettingsObject.soap), and makes one call on it. No
''' proxy is cached, so every call re-reads the settings and a changed machine name or port applies
''' from the next call on. The one piece of shared state is the process-wide "http" channel, which
''' the constructor and the methods in the region below register only when none exists yet. Most
''' reads swallow failures and return Nothing, 0 or False, while most writes rethrow, so callers
''' find out about failed saves but have to test read results themselves.
''' </summary>
Public Class LanraLorInterface
    Sub New()
        ' The channel is built on every construction, but it is only registered when no channel is
        ' yet known by the name "http". A second channel with the same name would make
        ' RegisterChannel throw, so the check lets many instances be created in one application
        ' domain.
        Dim chan As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, BinaryClientSinks.Create(), Nothing)
        If (System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing) Then
            ' The False argument registers the channel without requiring remoting security. The
            ' client sink provider comes from BinaryClientSinks.Create() and is used for every
            ' proxy created below.
            System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(chan, False)
        End If
    End Sub


    ''' <summary>
    ''' Replaces "localhost", matched without regard to case, with this computer's own name. For
    ''' example, "LocalHost" becomes the value of My.Computer.Name, while any other name such as
    ''' "server1" is returned unchanged. An empty or other name passes through untouched.
    ''' </summary>
    Private Function ConvertMachineName(ByVal name As String) As String
        If String.Compare(name, "localhost", True) = 0 Then
            name = My.Computer.Name
        End If
        Return name
    End Function


    ''' <summary>
    ''' Unlike every other member, this one talks to the iSysInfo object at RemoteMatrixObject.soap
    ''' rather than the settings object. Both share the same host and port.
    ''' </summary>
    Public Function GetLanraLorStatus() As AppStatus
        Try
            Dim loi As iSysInfo
            loi = Activator.GetObject(GetType(iSysInfo), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteMatrixObject.soap")
            ' This remote call is where network or server errors are raised, and the Catch below
            ' swallows them.
            Return loi.GetApplicationStatus()
        Catch e As Exception

        End Try
        ' Nothing means either that the call failed or that the server returned Nothing, and
        ' callers cannot tell these two cases apart.
        Return Nothing
    End Function

    ''' <summary>
    ''' Fetches one controller's description from the settings object by controller type, and
    ''' returns Nothing on any failure.
    ''' </summary>
    Public Function GetControllerInfo(ByVal type As ControllerTypeEnum) As ControllerInfo
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")

            Return iset.GetControllerInfo(type)
        Catch e As Exception

        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Asks the server which capabilities the given source type has. The capability enum value is
    ''' passed back as the server returns it.
    ''' </summary>
    Public Function GetTunerCapabilities(ByVal TunerType As Remote.SourceTypeEnum) As Remote.TunerCapabilitiesEnum
        Dim iset As iSettings
        Try
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.GetTunerCapabilities(TunerType)
        Catch e As Exception

        End Try
        ' For an enum return type, Nothing becomes the enum's zero value. A failed call therefore
        ' looks the same as the server reporting the member whose value is zero.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the media item types the server supports for the given source type. A failure yields
    ''' the enum's zero value, just as in GetTunerCapabilities.
    ''' </summary>
    Public Function GetTunersSupported(ByVal TunerType As Remote.SourceTypeEnum) As Remote.MediaItemTypeEnum
        Dim iset As iSettings
        Try

            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.GetTunerTypeSupported(TunerType)
        Catch e As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Passes the serial number to the server's activation call and returns its result code. If
    ''' anything throws, the function ends with no Return, so the caller gets the zero value of
    ''' ActivationErrorEnum.
    ''' </summary>
    Public Function ActivateLicense(ByVal SerialNumber As String) As ActivationErrorEnum
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.ActivateApplication(SerialNumber)
        Catch e As Exception
        End Try
    End Function


    ''' <summary>
    ''' This is the mirror of ActivateLicense, calling DeActivateApplication instead. On failure it
    ''' likewise ends without a Return and yields the zero value of the enum.
    ''' </summary>
    Public Function DeActivateLicense(ByVal SerialNumber As String) As ActivationErrorEnum
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.DeActivateApplication(SerialNumber)
        Catch e As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer the server reports for the controller type's zone features. The 0 used
    ''' on failure is the same value as a genuine zero answer.
    ''' </summary>
    Public Function GetZoneFeatures(ByVal type As ControllerTypeEnum) As Integer
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.GetZoneFeatures(type)
        Catch e As Exception
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Reads the server's Source list. Any failure is swallowed, so Nothing is returned for an
    ''' unreachable service.
    ''' </summary>
    Public Function GetSourceSettings() As ArrayList
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.Source
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reports whether the server says its IsLastFMAvailable service is available. False covers
    ''' both "not available" and "could not ask".
    ''' </summary>
    Public Function IsLastFMEnabled() As Boolean
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.IsLastFMAvailable()
        Catch e As Exception
        End Try
        Return False
    End Function


    ''' <summary>
    ''' The getter and setter handle errors differently: a failed read returns Nothing, but a failed
    ''' write is rethrown to the caller.
    ''' </summary>
    Public Property KeypadDisplayTitle() As String
        Get
            Try
                Dim iset As iSettings
                iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
                ' The parentheses after KeypadDisplayTitle read the remote property; it is not a
                ' method call.
                Return iset.KeypadDisplayTitle()
            Catch e As Exception

            End Try
            Return Nothing

        End Get
        Set(ByVal value As String)
            Try
                Dim iset As iSettings
                iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
                iset.KeypadDisplayTitle = value

            Catch e As Exception
                ' A bare Throw rethrows the original exception with its stack trace intact. The
                ' caller therefore sees the real remoting or server error.
                Throw
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Reads the server's Zone list and returns Nothing if the call throws.
    ''' </summary>
    Public Function GetZoneSettings() As ArrayList
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.Zone
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the server's ZoneGroups list. Failures return Nothing, while writes through
    ''' SetZoneGroupSettings rethrow.
    ''' </summary>
    Public Function GetZoneGroupSettings() As ArrayList
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.ZoneGroups
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces the server's whole ZoneGroups list with the one given; nothing is merged. Any error
    ''' is rethrown.
    ''' </summary>
    Public Sub SetZoneGroupSettings(ByVal ZoneGroups As ArrayList)
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            iset.ZoneGroups = ZoneGroups
        Catch e As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads the server's MusicServices list and returns Nothing on failure.
    ''' </summary>
    Public Function GetMusicServicesSettings() As ArrayList
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.MusicServices
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces the server's MusicServices list with the one given, rethrowing any error.
    ''' </summary>
    Public Sub SetMusicServicesSettings(ByVal MusicServices As ArrayList)
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            iset.MusicServices = MusicServices
        Catch e As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the service type, user name, password, p1 and p2 unchanged to the server's
    ''' credential check. False is returned both for rejected credentials and for a failed call.
    ''' </summary>
    Public Function VerifyMusicServiceCredentials(ByVal Type As Remote.MusicServices.MusicServiceTypeEnum, ByVal Username As String, ByVal Password As String, ByVal p1 As String, _
                ByVal p2 As String) As Boolean
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.VerifyMusicServiceCredentials(Type, Username, Password, p1, p2)
        Catch e As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the server's subscription level for the given account. On failure it returns 0,
    ''' which cannot be told apart from a level the server reports as 0.
    ''' </summary>
    Public Function GetMusicServiceSubscriptionLevel(ByVal Type As Remote.MusicServices.MusicServiceTypeEnum, ByVal Username As String, ByVal Password As String) As Integer
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.GetMusicServiceSubscriptionLevel(Type, Username, Password)
        Catch e As Exception
        End Try
        Return 0

    End Function

    ''' <summary>
    ''' Stores the page settings on the server and rethrows any error. GetPageSettings reads them
    ''' back.
    ''' </summary>
    Public Sub SetPageSettings(ByVal pageSettings As Remote.PageSetting)
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            iset.PageSettings = pageSettings
        Catch e As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Writes the server's SyncSettings and rethrows on failure. GetMusicSyncSettings reads the
    ''' same property.
    ''' </summary>
    Public Sub SetMusicSyncSettings(ByVal syncSettings As Remote.MusicSyncSettings)
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            iset.SyncSettings = syncSettings
        Catch e As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns the server's SyncSettings, or Nothing if the call throws.
    ''' </summary>
    Public Function GetMusicSyncSettings() As MusicSyncSettings
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.SyncSettings

        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the server's License property and returns Nothing on failure. SetLicenseSettings
    ''' writes the same property.
    ''' </summary>
    Public Function GetLicenseSettings() As LicenseSettings
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.License

        Catch e As Exception
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Returns whatever list the server's GetBrowserControlledDevices produces, or Nothing if the
    ''' call throws.
    ''' </summary>
    Public Function GetBrowserControlledDevices() As ArrayList
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.GetBrowserControlledDevices
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps onto the server's GetSoundDevices. Nothing is returned when the call fails.
    ''' </summary>
    Public Function GetAudioDevices() As ArrayList
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.GetSoundDevices
        Catch e As Exception
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Advanced zone settings count as enabled exactly when the server reports its Bitwise service
    ''' as available. Failure reads as disabled.
    ''' </summary>
    Public Function IsAdvancedZoneSettingsEnabled() As Boolean
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.IsBitwiseServiceAvailable()
        Catch e As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the server's BCX device array. Nothing means the call failed or the server returned
    ''' none.
    ''' </summary>
    Public Function GetBCXDevices() As Bitwise.BCX()
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.GetBCXDevices
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the server for events of one type tied to a single source ID, and returns Nothing on
    ''' any failure.
    ''' </summary>
    Public Function GetBitwiseEventsForSource(ByVal EventType As Bitwise.BitwiseEventTypeEnum, ByVal SourceID As Integer) As ArrayList
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.GetBitwiseEventsByEventTypeAndSourceID(EventType, SourceID)
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' This is the zone counterpart of GetBitwiseEventsForSource, filtering by zone ID instead of
    ''' source ID.
    ''' </summary>
    Public Function GetBitwiseEventsForZone(ByVal EventType As Bitwise.BitwiseEventTypeEnum, ByVal ZoneID As Integer) As ArrayList
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.GetBitwiseEventsByEventTypeAndZoneID(EventType, ZoneID)
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The server decides whether the event is added or updated. Errors are rethrown so a failed
    ''' save is not lost silently.
    ''' </summary>
    Public Sub AddOrUpdateBitwiseEvent(ByVal be As Bitwise.BitwiseEvent)
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            iset.AddOrUpdateBitwiseEvent(be)
        Catch e As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only starts discovery on the server and returns nothing. Errors are swallowed, so a failed
    ''' request cannot be seen from here; the results are read through GetBCXDevices.
    ''' </summary>
    Public Sub DiscoverBCXDevices()
        Try
            Dim iset As iSettings
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            iset.DiscoverBCXDevices()
        Catch e As Exception
        End Try
    End Sub

#Region "start server chan"


    ''' <summary>
    ''' The members in this region repeat the constructor's channel registration before connecting.
    ''' Because of the "http" name check, only the first registration in the application domain
    ''' takes effect.
    ''' </summary>
    Public Function GetControllerSettings() As ControllerSettings
        Dim graphic As iSettings
        Try
            ' Register the HttpRemoting channel
            Dim chan As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, BinaryClientSinks.Create(), Nothing)
            If (System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing) Then
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(chan, False)
            End If
            graphic = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return graphic.Controller
        Catch e As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Writes the whole ControllerSettings object to the server's Controller property, rethrowing
    ''' any error.
    ''' </summary>
    Public Sub SetControllerSettings(ByVal ControllerStg As ControllerSettings)
        Dim graph As iSettings
        Try
            Dim chan As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, BinaryClientSinks.Create(), Nothing)
            If (System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing) Then
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(chan, False)
            End If
            graph = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            graph.Controller = ControllerStg
        Catch e As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the server's Source list. GetSourceSettings reads it back, and errors here are
    ''' rethrown.
    ''' </summary>
    Public Sub SetSourceSettings(ByVal Sources As ArrayList)
        Dim graph As iSettings
        Try
            Dim chan As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, BinaryClientSinks.Create(), Nothing)
            If (System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing) Then
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(chan, False)
            End If
            graph = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            graph.Source = Sources
        Catch e As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the server's Zone list, rethrowing any error. GetZoneSettings is the matching read.
    ''' </summary>
    Public Sub SetZoneSettings(ByVal Zones As ArrayList)
        Dim graph As iSettings
        Try
            Dim chan As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, BinaryClientSinks.Create(), Nothing)
            If (System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing) Then
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(chan, False)
            End If
            graph = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            graph.Zone = Zones
        Catch e As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other setters in this region, this one swallows failures. A caller cannot tell
    ''' whether the license settings were stored.
    ''' </summary>
    Public Sub SetLicenseSettings(ByVal License As LicenseSettings)
        Dim graph As iSettings
        Try
            Dim chan As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, BinaryClientSinks.Create(), Nothing)
            If (System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing) Then
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(chan, False)
            End If
            graph = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            graph.License = License
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the server's PageSettings, registering the channel first if needed. Nothing is
    ''' returned on failure.
    ''' </summary>
    Public Function GetPageSettings() As PageSetting
        Dim graphic As iSettings
        Try
            ' Register the HttpRemoting channel
            Dim chan As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, BinaryClientSinks.Create(), Nothing)
            If (System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing) Then
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(chan, False)
            End If
            graphic = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return graphic.PageSettings
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reports whether the server offers zone-group recording. An unreachable server reads as
    ''' False.
    ''' </summary>
    Public Function IsZoneGroupRecordingOptionAvailable() As Boolean
        Dim iset As iSettings
        Try
            Dim chan As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, BinaryClientSinks.Create(), Nothing)
            If (System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing) Then
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(chan, False)
            End If
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.IsZoneGroupRecordAvailable()
        Catch e As Exception
        End Try
        Return False

    End Function


    ''' <summary>
    ''' Returns the server's result for RecordZoneGroup. False covers both a refusal by the server
    ''' and a failed call.
    ''' </summary>
    Public Function RecordZoneGroup() As Boolean
        Dim iset As iSettings
        Try
            Dim chan As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, BinaryClientSinks.Create(), Nothing)
            If (System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing) Then
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(chan, False)
            End If
            iset = Activator.GetObject(GetType(iSettings), "http://" + ConvertMachineName(My.Settings.MachineName) & ":" & My.Settings.HttpChannel & "/RemoteSettingsObject.soap")
            Return iset.RecordZoneGroup()
        Catch e As Exception
        End Try
        Return False
    End Function

#End Region


End Class
