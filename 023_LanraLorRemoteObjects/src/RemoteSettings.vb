Imports Remote
Imports Devices
Imports Devices.AVMatrixSwitch
Imports Devices.BaseObjects

''' <summary>
''' Server-side settings endpoint for remote clients. Because it is a MarshalByRefObject, calls made
''' through a remoting proxy run here in the server process, against the shared
''' CurrentMatrix.Matrix, the license objects and the application globals. Getters turn the device
''' objects (matrix, zones, sources, zone groups) into Remote.* transfer objects. Setters copy those
''' objects back onto the devices and then raise ConfigurationChanged with a value naming the area
''' that changed.
''' </summary>
Public Class RemoteSettings
    Inherits MarshalByRefObject
    Implements Remote.iSettings

    ''' <summary>
    ''' The event is Shared, so a handler attached to the class hears changes raised by any
    ''' instance. Each setter raises it after its writes, passing a ConfigurationChangeEnum value
    ''' for the area touched: application, controller, license, sources, zones or keypad.
    ''' </summary>
    Public Shared Event ConfigurationChanged(ByVal sender As Object, ByVal e As Remote.ConfigurationEventArgs)

    ''' <summary>
    ''' Reports the outcome as an ActivationErrorEnum code instead of throwing. The code is
    ''' InvalidSerialNumber when the serial fails the format check, AnySerialNumberNotRequired for
    ''' demo or invalid license types, whatever the activation service returns otherwise, and
    ''' GeneralServerError when any step throws.
    ''' </summary>
    Public Function ActivateApplication(ByVal SerialNumber As String) As Remote.ActivationErrorEnum Implements Remote.iSettings.ActivateApplication
        ' This is a Static local, so one activation service object is created on the first call
        ' and reused by later calls on this RemoteSettings instance.
        Static ActivationSvc As New LanraLor.ActivationServices.AWSActivationService
        Dim Err As Remote.ActivationErrorEnum
        ' SystemID supplies the machine identifier that is sent to the activation service together
        ' with the serial number.
        Dim sysID As New License.SystemID()
        Dim _license As New License.License()

        Try
            If (Global.License.SerialNumberClass.IsSerialNumberValid(SerialNumber)) Then
                ' The serial is stored on the License object before LicenseType is read, and the
                ' Select below branches on that type.
                _license.SerialNumber = SerialNumber
                Select Case _license.LicenseType
                    ' Demo and Invalid types return at once and never contact the activation
                    ' service.
                    Case Global.License.SerialNumberType.Demo, Global.License.SerialNumberType.Invalid
                        Err = Remote.ActivationErrorEnum.AnySerialNumberNotRequired
                    Case Else
                        Err = ActivationSvc.ActivateSerialNumber(SerialNumber, sysID.ID)
                        ' A zero result is treated as success. Only then is the shared server
                        ' status flagged as not expired, so a failed service call leaves
                        ' LicenseExpired as it was.
                        If (Err = 0) Then
                            _license.ActivationKey = _license.ActivationKey
                            RemoteServer._status.LicenseExpired = False

                        End If
                End Select
            Else
                Err = Remote.ActivationErrorEnum.InvalidSerialNumber
            End If
        Catch ex As Exception
            ' Any exception, including one from the service call, becomes GeneralServerError; the
            ' exception detail is not kept.
            Err = Remote.ActivationErrorEnum.GeneralServerError
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' Releases an activation. The serial is checked, the service is asked to deactivate it for
    ''' this machine's ID, and on a zero result the local activation key is cleared and the server
    ''' status is marked expired. Returns InvalidSerialNumber for a serial that fails the format
    ''' check and GeneralServerError on any exception.
    ''' </summary>
    Public Function DeActivateApplication(ByVal SerialNumber As String) As Remote.ActivationErrorEnum Implements Remote.iSettings.DeActivateApplication
        ' This Static local keeps one service object across calls on this instance, as
        ' ActivateApplication does.
        Static ActivationSvc As New ActivationServices.AWSActivationService()
        Dim Err As ActivationServices.ActivationErrors
        Dim sysID As New License.SystemID()
        Dim _license As New License.License()

        Try
            If (Global.License.SerialNumberClass.IsSerialNumberValid(SerialNumber)) Then
                Err = ActivationSvc.DeactivateSerialNumber(SerialNumber, sysID.ID)
                ' Only a zero result clears the stored key and flags the license as expired; other
                ' codes leave both untouched and are returned to the caller.
                If (Err = 0) Then
                    _license.ActivationKey = ""
                    RemoteServer._status.LicenseExpired = True
                End If
            Else
                Err = Remote.ActivationErrorEnum.InvalidSerialNumber
            End If
        Catch ex As Exception
            Err = Remote.ActivationErrorEnum.GeneralServerError
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' Builds one Remote.ZoneSettings per zone, for indexes 0 to NumberOfZones-1 in zone order, so
    ''' list position equals the zone index the Zone setter writes back to. matrix must not be
    ''' Nothing and Zones must hold at least NumberOfZones entries. Fields shared by all models are
    ''' copied first, then the Select on ManufacturerModel adds the fields of each model family.
    ''' </summary>
    Public Function GetZoneSettings(ByVal matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase) As ArrayList
        Dim ZoneelementList As New ArrayList
        Dim z As Remote.ZoneSettings
        Dim i As Integer

        For i = 0 To matrix.NumberOfZones.Value - 1
            z = New Remote.ZoneSettings(i)
            With matrix.Zones(i)
                z.ID = .ZoneID.Value
                z.Balance = .Balance.Value
                z.Bass = .Bass.Value
                z.Name = .DisplayName.Value
                z.Treble = .Treble.Value
                z.Unused = .Hide.Value
                z.FixedVolumeLevel = .FixedVolumeLevel.Value
                z.EnableFixedVolume = .EnableFixedVolume.Value
                ' The flag is cleared on every read, so a client must set it before the Zone
                ' setter will apply its BitwiseEvents list; an untouched round trip leaves bitwise
                ' events alone.
                z.BitwiseEventsChanged = False
                ' Bitwise events for this zone are attached only when the bitwise service global
                ' is set; otherwise BitwiseEvents keeps whatever the ZoneSettings constructor gave
                ' it.
                If Not ApplicationGlobals.Globals.glbBitwiseSvc Is Nothing Then z.BitwiseEvents = ApplicationGlobals.Globals.glbBitwiseEventMgr.GetBitwiseEventsByTypeAndZoneID(Remote.Bitwise.BitwiseEventTypeEnum.All, z.ID)
                ' Only the fields each model family supports are filled. ChannelVision_Aria and
                ' any model not listed return just the common fields above.
                Select Case matrix.ManufacturerModel.Value
                    Case MatrixTypes.LanraLorXLe_Matrix, MatrixTypes.LanraLorXLi_Matrix, MatrixTypes.LanraLorDemo_Matrix
                        ' DirectCast throws InvalidCastException unless every zone of these models
                        ' is a LanraLorXL_Zone or derives from it. Loudness and MaxVolume are read
                        ' through the AVZone type, and the rest through the XL zone.
                        With DirectCast(matrix.Zones(i), Devices.AVMatrixSwitch.LanraLorXL_Zone)
                            z.Loudness = CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).Loudness.Value
                            z.MaxVolume = CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).MaxVolume.Value
                            z.VolumeReset = .ResetVolumeOnPowerOn.Value
                            z.PowerOnVolume = .TurnOnVolume.Value
                            z.EnableMutePage = .EnableZonePageMute.Value
                            z.PageVolume = .PageVolume.Value
                        End With
                    Case MatrixTypes.Russound_CAV_6_6, MatrixTypes.Russound_CAM_6_6, MatrixTypes.Russound_CAA66, MatrixTypes.Russound_CAS44
                        ' The same zone class is used for all four Russound models, so CAA66 and
                        ' CAS44 zones must also be Russound_CAV_6_6_Zone instances or subclasses.
                        ' BackgroundColor becomes the keypad colour enum by numeric value.
                        With DirectCast(matrix.Zones(i), Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone)
                            z.KeypadLCDColor = CType(.BackgroundColor.Value, RussoundKeypadColorEnum)
                            z.Loudness = CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).Loudness.Value
                            z.PowerOnVolume = .TurnOnVolume.Value

                        End With
                    Case MatrixTypes.NUVO_Concerto, MatrixTypes.NUVO_Simplese, MatrixTypes.NUVO_Essentia
                        ' Concerto, Simplese and Essentia share NUVOZone, whose SourceGroup is
                        ' sent to clients as Group.
                        With DirectCast(matrix.Zones(i), Devices.AVMatrixSwitch.NUVOZone)
                            z.Loudness = CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).Loudness.Value
                            z.PowerOnVolume = .TurnOnVolume.Value
                            z.MaxVolume = CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).MaxVolume.Value
                            z.VolumeReset = .VolumeReset.Value
                            z.Group = .SourceGroup.Value
                        End With
                    Case MatrixTypes.NUVO_Grand_Concerto, MatrixTypes.NUVO_Essentia_E6G
                        ' Grand Concerto and Essentia E6G carry the largest set of fields: party
                        ' and page volume, slaving, allowed sources, display dimming and timing,
                        ' IR and exclusive source access.
                        With DirectCast(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone)
                            z.Loudness = CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).Loudness.Value
                            z.PowerOnVolume = .TurnOnVolume.Value
                            z.PartyVolume = .PartyVolume.Value
                            z.PageVolume = .PageVolume.Value
                            z.MaxVolume = CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).MaxVolume.Value
                            z.VolumeReset = .VolumeReset.Value
                            z.Group = .Group.Value
                            z.SlaveTo = .SlaveTo.Value
                            z.SourcesAllowed = .SourcesAllowed.Value
                            z.Brightness = .Brightness.Value
                            z.DimMode = .DimMode.Value
                            z.AutoDimDelay = .AutoDimDelay.Value
                            z.DisplayTime = .DisplayTime.Value
                            z.IR = .IR.Value
                            z.ExclusiveSource = .ExclusiveSourceAccess.Value
                        End With
                    Case MatrixTypes.ChannelVision_Aria
                    Case Else
                End Select
                ' Every zone is added, including those of models with no model-specific case, so
                ' the list length equals NumberOfZones.
                ZoneelementList.Add(z)
            End With
        Next
        Return ZoneelementList
    End Function

    ''' <summary>
    ''' Builds one Remote.SourceSettings per source, for indexes 0 to NumberOfSources-1 in source
    ''' order, so list position matches what the Source setter expects. matrix must not be Nothing.
    ''' </summary>
    Public Function GetSourceSettings(ByVal matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase) As ArrayList
        Dim s As Remote.SourceSettings
        Dim i As Integer
        ' Speaker selection defaults to True when the UseBassPlayer key is missing from the
        ' application config.
        Dim UseBassPlayer As Boolean = True
        Dim SourceList As New ArrayList

        ' CType from a string follows VB Boolean conversion: "True" or "False" in any case, or a
        ' number where zero is False. Any other text throws InvalidCastException, which is not
        ' caught here.
        If (Not System.Configuration.ConfigurationManager.AppSettings("UseBassPlayer") Is Nothing) Then UseBassPlayer = CType(System.Configuration.ConfigurationManager.AppSettings("UseBassPlayer"), Boolean)

        For i = 0 To matrix.NumberOfSources.Value - 1
            s = New Remote.SourceSettings(i)
            With matrix.Sources(i)
                s.ID = .SourceID.Value
                s.Name = .DisplayName.Value
                ' SourceType is converted to the remote enum by numeric value, so the two enums
                ' must share numbering for each source type.
                s.Type = CType(.SourceType.Value, Remote.SourceTypeEnum)
                ' Every source gets the same EnableSpeakerSelection value, taken from the config
                ' flag rather than from the source.
                s.EnableSpeakerSelection = UseBassPlayer
                s.SourceInputGain = .InputGain.Value
            End With
            Select Case matrix.Sources(i).SourceType.Value
                Case SourceTypeDef.BarixExstreamer
                    s.SerialPortIPAddress = CType(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_Exstreamer).IPAddress.Value
                ' Nuvo tuners take their capabilities and supported tuner types from static
                ' lookups by source type. The comm settings report either the Barix serial server
                ' address or the local COM port number, chosen by BarixPort; the other field stays
                ' at its default.
                Case SourceTypeDef.NuvoAMFMTuner, SourceTypeDef.NuvoXMTuner, SourceTypeDef.NuvoAMFM_T2SR, SourceTypeDef.NuvoSirius_T2SR, SourceTypeDef.NuvoDABTuner
                    With CType(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_NUVO_Tuner)
                        s.TunerCapabilities = Devices.AVMatrixSwitch.AVSource_Tuner.TunerCapabilities(matrix.Sources(i).SourceType.Value)
                        s.TunerID = CStr(.TunerID.Value)
                        If (.BarixPort.Value) Then
                            s.CommType = Remote.CommunicationTypeEnum.BarixSerialServer
                            s.SerialPortIPAddress = .BarixIPAddress.Value
                        Else
                            s.CommType = Remote.CommunicationTypeEnum.CommPort
                            s.SerialPortNumber = .Port.Value
                        End If
                    End With
                    s.TunerTypesSupported = Devices.AVMatrixSwitch.AVSource_Tuner.TunerTypesSupported(matrix.Sources(i).SourceType.Value)
                    ' The same source object is read again through AVSource_Tuner to get the DAB,
                    ' XM and Sirius switches.
                    With CType(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_Tuner)
                        s.EnableDAB = .EnableDAB.Value
                        s.EnableXM = .EnableXM.Value
                        s.EnableSirius = .EnableSirius.Value
                    End With
                ' Russound tuners report only their capabilities; no comm settings are sent for
                ' them.
                Case SourceTypeDef.RussoundAMFMTuner, SourceTypeDef.RussoundXMTuner, SourceTypeDef.RussoundSIRIUSTuner
                    s.TunerCapabilities = Devices.AVMatrixSwitch.AVSource_Tuner.TunerCapabilities(matrix.Sources(i).SourceType.Value)
                ' RS-232 tuners report their comm type the same way as Nuvo tuners, but have no
                ' TunerID. The Onkyo receiver option is read only for the Onkyo T4555 type,
                ' through its own subclass.
                Case SourceTypeDef.Onkyo_T4555, SourceTypeDef.ArcamT32, SourceTypeDef.Cambridge650T
                    With CType(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_Tuner_RS232)
                        s.TunerCapabilities = Devices.AVMatrixSwitch.AVSource_Tuner.TunerCapabilities(matrix.Sources(i).SourceType.Value)
                        If (.BarixPort.Value) Then
                            s.CommType = Remote.CommunicationTypeEnum.BarixSerialServer
                            s.SerialPortIPAddress = .BarixIPAddress.Value
                        Else
                            s.CommType = Remote.CommunicationTypeEnum.CommPort
                            s.SerialPortNumber = .Port.Value
                        End If
                        s.EnableDAB = .EnableDAB.Value
                        s.EnableXM = .EnableXM.Value
                        s.EnableSirius = .EnableSirius.Value

                        If (matrix.Sources(i).SourceType.Value = SourceTypeDef.Onkyo_T4555) Then
                            s.OnkyoReceiver = CType(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_ONKYO_T4555).OnkyoReceiver.Value
                        End If
                    End With
                ' WMP sources report their audio driver and speaker layout; the speaker value is
                ' converted to the remote enum by numeric value.
                Case SourceTypeDef.WMPDevice
                    With CType(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_WMP)
                        s.SoundDevice = .AudioDriver.Value
                        s.Speakers = CType(.AudioSpeakers.Value, Remote.SoundDeviceSpeakersEnum)
                    End With
                Case SourceTypeDef.BrowserSource
                    With CType(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_Browser)
                        s.BrowseControlledDeviceName = .DeviceName.Value
                        s.BrowseControlledStartPage = .StartPage.Value
                    End With
                ' Any other source type gets only the common fields.
                Case Else
            End Select
            SourceList.Add(s)
        Next
        Return SourceList
    End Function

    ''' <summary>
    ''' Each call builds a new License object and copies its fields into a LicenseSettings; nothing
    ''' is cached in this class.
    ''' </summary>
    Public Function GetLicenseSettings() As Remote.LicenseSettings
        Dim l As New Remote.LicenseSettings()
        Dim _license As New License.License()

        With _license
            ' CDate accepts a Date or a date string it can parse; any other value throws
            ' InvalidCastException.
            l.InstallDate = CDate(.InstallDate)
            l.IsActivated = .IsActivated()
            l.LicenseRemaining = .LicenseLeft
            l.LicenseType = .LicenseType
            l.SerialNumber = .SerialNumber
            l.UserName = .User
            l.Version = .Version
        End With
        Return l
    End Function

    Public Function GetApplicationSettings() As Remote.ApplicationSettings
        Dim a As New Remote.ApplicationSettings()
        With a

        End With

        Return a
    End Function

    ''' <summary>
    ''' matrix must not be Nothing, since every line dereferences it. Reports the Barix address or
    ''' the COM port, the linked unit count, the options that depend on the model, and the value
    ''' ranges MatrixInfo gives for that model.
    ''' </summary>
    Public Function GetControllerSettings(ByVal matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase) As Object
        Dim c As New Remote.ControllerSettings
        With c
            If (matrix.BarixPort.Value) Then
                .CommType = CommunicationTypeEnum.BarixSerialServer
                .SerialPortIPAddress = matrix.BarixIPAddress.Value
            Else
                .CommType = CommunicationTypeEnum.CommPort
                .SerialPortNumber = matrix.Port.Value
            End If
            .LinkedUnits = matrix.NumberOfControllers.Value
            ' This cast is by numeric value, so each MatrixTypes model maps to the
            ' ControllerTypeEnum member with the same number. ChangeOrCreateMatrix compares the
            ' two enums directly on the same basis.
            .Type = CType(matrix.ManufacturerModel.Value, Remote.ControllerTypeEnum)

            ' Keypad type is reported only for CAM and CAV models. CAA66 and CAS44 are always
            ' written as KPL by ChangeOrCreateMatrix, so nothing is read back for them.
            If (matrix.ManufacturerModel.Value = MatrixTypes.Russound_CAM_6_6) Or (matrix.ManufacturerModel.Value = MatrixTypes.Russound_CAV_6_6) Then
                .KeypadType = CType(DirectCast(matrix, Devices.AVMatrixSwitch.Russound_CAV_6_6).KeypadType.Value, RussoundKeypadEnum)
            End If

            If (matrix.ManufacturerModel.Value = MatrixTypes.NUVO_Essentia_E6G) Or (matrix.ManufacturerModel.Value = MatrixTypes.NUVO_Grand_Concerto) Then
                .EnableNuvoNetAdapter = CType(matrix, Devices.AVMatrixSwitch.NUVO_Grand_Concerto).EnableNuvoNetAdapter.Value
            End If
            ' The three ranges come from static MatrixInfo lookups keyed by model, not from the
            ' live matrix.
            .VolumeRange = Devices.AVMatrixSwitch.MatrixInfo.GetVolumeRange(matrix.ManufacturerModel.Value)
            .EQSettingsRange = Devices.AVMatrixSwitch.MatrixInfo.GetEQSettingsRange(matrix.ManufacturerModel.Value)
            .SourceGainRange = Devices.AVMatrixSwitch.MatrixInfo.GetSourceGainRange(matrix.ManufacturerModel.Value)
        End With

        Return c
    End Function

    ''' <summary>
    ''' Returns one snapshot of everything a client edits. When no matrix exists yet, one is created
    ''' from a default ControllerSettings. If that still gives Nothing, the Settings object comes
    ''' back with all its members at their defaults.
    ''' </summary>
    Public Function GetSettings() As Remote.Settings Implements Remote.iSettings.GetSettings
        Dim sets As New Remote.Settings()
        Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix

        If (matrix Is Nothing) Then matrix = ChangeOrCreateMatrix(New Remote.ControllerSettings())

        If (Not matrix Is Nothing) Then
            sets.License = GetLicenseSettings()
            sets.Application = GetApplicationSettings()
            sets.Zones = GetZoneSettings(matrix)
            sets.Sources = GetSourceSettings(matrix)
            sets.Controller = GetControllerSettings(matrix)
            ' MusicServices is read through the property, which builds a new MSManager on each
            ' access.
            sets.MusicServices = Me.MusicServices
        End If
        Return sets
    End Function

    ''' <summary>
    ''' A new AudioDevices object is built on each call, and its list is returned as it stands.
    ''' </summary>
    Public Function GetSoundDevices() As ArrayList Implements Remote.iSettings.GetSoundDevices
        Dim audio As New Devices.WMPInterface.AudioDevices
        Return audio.GetList
    End Function

    ''' <summary>
    ''' Brings the current matrix in line with the given controller settings. A matrix of a
    ''' different model is closed and removed from RootObj together with its children, and a new one
    ''' is built for the requested type. A matrix of the same model is kept and only reconfigured.
    ''' Returns the resulting matrix, or Nothing when the type has no matching class here.
    ''' </summary>
    Public Function ChangeOrCreateMatrix(ByVal matrixSettings As Remote.ControllerSettings) As Devices.AVMatrixSwitch.AVMatrixSwitchBase
        Dim newMatrix As Boolean = False

        Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix

        If Not (matrix Is Nothing) Then
            ' MatrixTypes and ControllerTypeEnum are compared by numeric value.
            If (matrix.ManufacturerModel.Value <> matrixSettings.Type) Then
                ' Close is called before the matrix and its children are taken out of RootObj. The
                ' local reference is then cleared, so the block below builds a replacement.
                matrix.Close()
                BaseGlobals.RootObj.RemoveObjectAndChildren(matrix)
                matrix = Nothing
            End If
        End If

        If (matrix Is Nothing) Then
            newMatrix = True
            Select Case matrixSettings.Type
                Case Remote.ControllerTypeEnum.NUVO_Concerto : matrix = New Devices.AVMatrixSwitch.NUVOMatrixSwitch(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.NUVO_Essentia : matrix = New Devices.AVMatrixSwitch.NUVO_Essentia(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.NUVO_Simplese : matrix = New Devices.AVMatrixSwitch.NUVO_Simplese(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.Russound_CAA66 : matrix = New Devices.AVMatrixSwitch.Russound_CAA66(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.Russound_CAS44 : matrix = New Devices.AVMatrixSwitch.Russound_CAS44(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.Russound_CAM_6_6 : matrix = New Devices.AVMatrixSwitch.Russound_CAM_6_6(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.Russound_CAV_6_6 : matrix = New Devices.AVMatrixSwitch.Russound_CAV_6_6(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.Russound_ACA_E5 : matrix = New Devices.AVMatrixSwitch.Russound_ACA_E5(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.Russound_ACA_C5 : matrix = New Devices.AVMatrixSwitch.Russound_ACA_C5(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.NUVO_Essentia_E6G : matrix = New Devices.AVMatrixSwitch.NUVO_Essentia_E6G(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.NUVO_Grand_Concerto : matrix = New Devices.AVMatrixSwitch.NUVO_Grand_Concerto(BaseGlobals.RootObj)
                ' ChannelVision_dS, rkNET and rkNETe have no matrix class here; they leave matrix
                ' as Nothing, and the method returns Nothing.
                Case Remote.ControllerTypeEnum.ChannelVision_dS
                Case Remote.ControllerTypeEnum.rkNET, Remote.ControllerTypeEnum.rkNETe
                Case Remote.ControllerTypeEnum.MultiSource_MediaPlayer
                    matrix = New Devices.AVMatrixSwitch.MultiSourceMediaPlayer(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.LanraLorXLe
                    matrix = New Devices.AVMatrixSwitch.LanraLorXLe(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.LanraLorXLi
                    matrix = New Devices.AVMatrixSwitch.LanraLorXLi(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.LanraLorDEMO
                    matrix = New Devices.AVMatrixSwitch.LanraLorDemo(BaseGlobals.RootObj)
                Case Remote.ControllerTypeEnum.ChannelVision_Aria
                    matrix = New Devices.AVMatrixSwitch.ChannelVision_Aria(BaseGlobals.RootObj)
                ' Any unlisted type also leaves matrix as Nothing.
                Case Else
            End Select
        End If

        If (Not matrix Is Nothing) Then
            matrix.NumberOfControllers.Value = matrixSettings.LinkedUnits
            ' The zone count is derived from the linked unit count. For example, 6 zones per
            ' controller with LinkedUnits 3 gives NumberOfZones 18. The previous zone count is
            ' overwritten whether the matrix is new or reused.
            matrix.NumberOfZones.Value = matrix.ZonesPerController * matrixSettings.LinkedUnits

            ' A CommType other than these two leaves the port settings as they were.
            Select Case matrixSettings.CommType
                Case Remote.CommunicationTypeEnum.BarixSerialServer
                    ' The Barix address is passed to SetBarixSerialPort before BarixPort is
                    ' switched on.
                    matrix.SetBarixSerialPort(matrixSettings.SerialPortIPAddress)
                    matrix.BarixPort.Value = True
                Case Remote.CommunicationTypeEnum.CommPort
                    matrix.Port.Value = matrixSettings.SerialPortNumber
                    matrix.BarixPort.Value = False
            End Select

            ' Branches on the model of the matrix just kept or created.
            Select Case matrix.ManufacturerModel.Value
                Case Remote.ControllerTypeEnum.NUVO_Essentia_E6G, Remote.ControllerTypeEnum.NUVO_Grand_Concerto
                    DirectCast(matrix, Devices.AVMatrixSwitch.NUVO_Grand_Concerto).EnableNuvoNetAdapter.Value = matrixSettings.EnableNuvoNetAdapter
                Case Remote.ControllerTypeEnum.Russound_CAV_6_6, Remote.ControllerTypeEnum.Russound_CAM_6_6
                    DirectCast(matrix, Devices.AVMatrixSwitch.Russound_CAV_6_6).KeypadType.Value = matrixSettings.KeypadType
                ' CAA66 and CAS44 are handled through the Russound_CAV_6_6 class, so their matrix
                ' classes must derive from it. Their keypad type is always set to KPL, whatever
                ' the settings say.
                Case Remote.ControllerTypeEnum.Russound_CAA66, Remote.ControllerTypeEnum.Russound_CAS44
                    DirectCast(matrix, Devices.AVMatrixSwitch.Russound_CAV_6_6).KeypadType.Value = Remote.RussoundKeypadEnum.KPL
            End Select

            ' Only a newly built matrix is initialised and published as CurrentMatrix.Matrix. A
            ' reused matrix is updated in place, and Init is not called again.
            If (newMatrix) Then
                matrix.Init()
                CurrentMatrix.Matrix = matrix
            End If
        End If
        Return matrix
    End Function

    Public Function IsAppSetupRequired() As Boolean Implements Remote.iSettings.IsAppSetupRequired
        ' The flag lives in the application globals; the Controller setter clears it once a matrix
        ' exists.
        Return ApplicationGlobals.Globals.glbAppSetupRequired
    End Function

    Public Function GetAppVersionInformation() As Remote.AppVersionInformation Implements Remote.iSettings.GetAppVersionInformation
        Return ApplicationGlobals.Globals.glbUpgradeVersionInformation
    End Function

    Public Property Application() As Remote.ApplicationSettings Implements Remote.iSettings.Application
        Get
            Return GetApplicationSettings()
        End Get
        Set(ByVal value As Remote.ApplicationSettings)
            RaiseEvent ConfigurationChanged(Me, New Remote.ConfigurationEventArgs(Remote.ConfigurationChangeEnum.ApplicationSettings))

        End Set
    End Property

    Public Property Controller() As Remote.ControllerSettings Implements Remote.iSettings.Controller
        Get
            ' GetControllerSettings dereferences its argument, so a current matrix must exist
            ' before this getter is read.
            Return GetControllerSettings(CurrentMatrix.Matrix)

        End Get
        Set(ByVal value As Remote.ControllerSettings)
            ' A change of controller type replaces the whole matrix, and the old child objects are
            ' removed from RootObj with it.
            Dim m As Devices.AVMatrixSwitch.AVMatrixSwitchBase = ChangeOrCreateMatrix(value)

            If Not (m Is Nothing) Then
                ' Setup counts as done once any matrix results. If the type has no matrix class,
                ' the flag keeps its old value, yet the change event below is still raised.
                ApplicationGlobals.Globals.glbAppSetupRequired = False
            End If

            RaiseEvent ConfigurationChanged(Me, New Remote.ConfigurationEventArgs(Remote.ConfigurationChangeEnum.ControllerSettings))

        End Set
    End Property

    Public Property License() As Remote.LicenseSettings Implements Remote.iSettings.License
        Get
            ' Returns a fresh copy built by GetLicenseSettings on each read.
            Return GetLicenseSettings()
        End Get
        Set(ByVal value As Remote.LicenseSettings)
            Dim lSettings As Remote.LicenseSettings = value
            Dim _license As New License.License()
            ' The setter takes only SerialNumber from the value; every other LicenseSettings field
            ' is ignored.
            _license.SerialNumber = lSettings.SerialNumber
            lSettings = Nothing
            RaiseEvent ConfigurationChanged(Me, New Remote.ConfigurationEventArgs(Remote.ConfigurationChangeEnum.LicenseSettings))
        End Set
    End Property

    Public Property Source() As ArrayList Implements Remote.iSettings.Source
        Get
            ' GetSourceSettings dereferences the matrix, so a current matrix must exist before
            ' this getter is read.
            Return GetSourceSettings(CurrentMatrix.Matrix)
        End Get
        Set(ByVal value As ArrayList)
            ' Writes back by position: item i of value goes to source i. If the matrix or value is
            ' Nothing, nothing is written, but the change event is still raised.
            Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix

            If Not (matrix Is Nothing) AndAlso Not (value Is Nothing) Then
                Dim i As Integer
                Dim sourceCount As Integer = matrix.NumberOfSources.Value
                ' The count is the smaller of the device's source count and the number of items
                ' supplied. For example, 6 sources and 4 items update sources 0 to 3 and leave 4
                ' and 5 as they were; extra items are ignored.
                If (value.Count < sourceCount) Then sourceCount = value.Count

                For i = 0 To sourceCount - 1
                    With matrix.Sources(i)
                        ' Each item must be a SourceSettings, or CType throws
                        ' InvalidCastException.
                        .DisplayName.Value = CType(value.Item(i), SourceSettings).Name
                        ' The casts in the Select below run against matrix.Sources(i) as it stands
                        ' after this write, and they throw InvalidCastException if it is not of
                        ' the expected class.
                        .SourceType.Value = CType(value.Item(i), SourceSettings).Type
                        .InputGain.Value = CType(value.Item(i), SourceSettings).SourceInputGain
                    End With
                    Select Case CType(value.Item(i), SourceSettings).Type
                        Case Remote.SourceTypeEnum.BarixEstreamerPlayer
                            DirectCast(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_Exstreamer).IPAddress.Value = CType(value.Item(i), SourceSettings).SerialPortIPAddress
                            ' Exstreamer sources get their source volume set to 100 every time
                            ' settings are written.
                            DirectCast(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource).SrcVolume.Value = 100
                        Case Remote.SourceTypeEnum.WindowsMediaPlayer
                            With DirectCast(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_WMP)
                                .AudioDriver.Value = CType(value.Item(i), SourceSettings).SoundDevice
                                .AudioSpeakers.Value = CType(value.Item(i), SourceSettings).Speakers
                                .EnableSpeakerSelection.Value = CType(value.Item(i), SourceSettings).EnableSpeakerSelection
                            End With
                        Case Remote.SourceTypeEnum.Onkyo_T4555_Tuner, Remote.SourceTypeEnum.ArcamT32, Remote.SourceTypeEnum.Cambridge650T

                            With DirectCast(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_Tuner_RS232)
                                ' Both the Barix address and the COM port are stored; BarixPort
                                ' then selects which one is used.
                                .BarixIPAddress.Value = CType(value.Item(i), SourceSettings).SerialPortIPAddress
                                .Port.Value = CType(value.Item(i), SourceSettings).SerialPortNumber

                                If (CType(value.Item(i), SourceSettings).CommType = Remote.CommunicationTypeEnum.BarixSerialServer) Then
                                    .BarixPort.Value = True
                                Else
                                    .BarixPort.Value = False
                                End If
                                .EnableSirius.Value = CType(value.Item(i), SourceSettings).EnableSirius
                                .EnableXM.Value = CType(value.Item(i), SourceSettings).EnableXM
                                .EnableDAB.Value = CType(value.Item(i), SourceSettings).EnableDAB
                                ' Only the Onkyo T4555 has the receiver option, and it is written
                                ' through that subclass.
                                If (CType(value.Item(i), SourceSettings).Type = SourceTypeEnum.Onkyo_T4555_Tuner) Then
                                    CType(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_ONKYO_T4555).OnkyoReceiver.Value = CType(value.Item(i), SourceSettings).OnkyoReceiver
                                End If
                            End With
                        Case Remote.SourceTypeEnum.NuvoAMFMTuner, Remote.SourceTypeEnum.NuvoXMTuner, Remote.SourceTypeEnum.NuvoAMFM_T2SR, Remote.SourceTypeEnum.NuvoSirius_T2SR, Remote.SourceTypeEnum.NuvoT2DAB
                            With DirectCast(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_NUVO_Tuner)
                                .BarixIPAddress.Value = CType(value.Item(i), SourceSettings).SerialPortIPAddress
                                .Port.Value = CType(value.Item(i), SourceSettings).SerialPortNumber
                                If (CType(value.Item(i), SourceSettings).CommType = Remote.CommunicationTypeEnum.BarixSerialServer) Then
                                    .BarixPort.Value = True
                                Else
                                    .BarixPort.Value = False
                                End If

                                ' CInt on the TunerID string throws when the text is not numeric.
                                ' GetSourceSettings produced it with CStr, so a value sent back
                                ' unchanged converts cleanly.
                                .TunerID.Value = CInt(CType(value.Item(i), SourceSettings).TunerID)
                                .EnableSirius.Value = CType(value.Item(i), SourceSettings).EnableSirius
                                .EnableXM.Value = CType(value.Item(i), SourceSettings).EnableXM
                                .EnableDAB.Value = CType(value.Item(i), SourceSettings).EnableDAB
                            End With
                        Case Remote.SourceTypeEnum.RussoundAMFMTuner, Remote.SourceTypeEnum.RussoundXMTuner, Remote.SourceTypeEnum.RussoundSiriusTuner ' nothing to do
                        Case Remote.SourceTypeEnum.BrowserSource
                            With DirectCast(matrix.Sources(i), Devices.AVMatrixSwitch.AVSource_Browser)
                                .DeviceName.Value = CType(value.Item(i), SourceSettings).BrowseControlledDeviceName
                                .StartPage.Value = CType(value.Item(i), SourceSettings).BrowseControlledStartPage
                            End With
                        Case Else
                    End Select
                Next
            End If

            RaiseEvent ConfigurationChanged(Me, New Remote.ConfigurationEventArgs(Remote.ConfigurationChangeEnum.SourceSettings))
        End Set
    End Property

    Public Property Zone() As ArrayList Implements Remote.iSettings.Zone
        Get
            ' GetZoneSettings dereferences the matrix, so a current matrix must exist before this
            ' getter is read.
            Return GetZoneSettings(CurrentMatrix.Matrix)
        End Get
        Set(ByVal value As ArrayList)
            Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix

            If Not (matrix Is Nothing) AndAlso Not (value Is Nothing) Then
                Dim i As Integer
                ' The limit is NumberOfControllers times ZonesPerController, capped by the item
                ' count. For example, 2 controllers with 6 zones each give 12; with 8 items, only
                ' zones 0 to 7 are written.
                Dim zoneCount As Integer = matrix.NumberOfControllers.Value * matrix.ZonesPerController
                If (value.Count < zoneCount) Then zoneCount = value.Count
                For i = 0 To zoneCount - 1
                    With matrix.Zones(i)
                        .DisplayName.Value = CType(value.Item(i), ZoneSettings).Name
                        .Hide.Value = CType(value.Item(i), ZoneSettings).Unused
                        .Balance.Value = CType(value.Item(i), ZoneSettings).Balance
                        .Bass.Value = CType(value.Item(i), ZoneSettings).Bass
                        .Treble.Value = CType(value.Item(i), ZoneSettings).Treble
                        .EnableFixedVolume.Value = CType(value.Item(i), ZoneSettings).EnableFixedVolume
                        .FixedVolumeLevel.Value = CType(value.Item(i), ZoneSettings).FixedVolumeLevel

                        ' Bitwise events are applied only when the service global is set and the
                        ' client marked this zone's list as changed. Each enabled event is added
                        ' or updated through the event manager, and each disabled one is removed.
                        If Not ApplicationGlobals.Globals.glbBitwiseSvc Is Nothing Then

                            If CType(value.Item(i), ZoneSettings).BitwiseEventsChanged Then
                                For Each evt As Remote.Bitwise.BitwiseEvent In CType(value.Item(i), ZoneSettings).BitwiseEvents
                                    If (evt.Enabled = True) Then
                                        ApplicationGlobals.Globals.glbBitwiseEventMgr.AddOrUpdateBitwiseEvent(evt)
                                    Else
                                        ApplicationGlobals.Globals.glbBitwiseEventMgr.RemoveBitwiseEvent(evt)
                                    End If
                                Next
                            End If
                        End If
                        ' These model-specific writes mirror the fields GetZoneSettings reads for
                        ' each family. ChannelVision_Aria and other models take only the common
                        ' fields.
                        Select Case matrix.ManufacturerModel.Value
                            Case MatrixTypes.LanraLorXLe_Matrix, MatrixTypes.LanraLorXLi_Matrix, MatrixTypes.LanraLorDemo_Matrix
                                With DirectCast(matrix.Zones(i), Devices.AVMatrixSwitch.LanraLorXL_Zone)
                                    CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).Loudness.Value = CType(value.Item(i), ZoneSettings).Loudness
                                    CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).MaxVolume.Value = CType(value.Item(i), ZoneSettings).MaxVolume
                                    .ResetVolumeOnPowerOn.Value = CType(value.Item(i), ZoneSettings).VolumeReset
                                    .TurnOnVolume.Value = CType(value.Item(i), ZoneSettings).PowerOnVolume
                                    .EnableZonePageMute.Value = CType(value.Item(i), ZoneSettings).EnableMutePage
                                    .PageVolume.Value = CType(value.Item(i), ZoneSettings).PageVolume
                                End With
                            Case MatrixTypes.Russound_CAV_6_6, MatrixTypes.Russound_CAM_6_6, MatrixTypes.Russound_CAA66, MatrixTypes.Russound_CAS44
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).Loudness.Value = CType(value.Item(i), ZoneSettings).Loudness
                                ' KeypadLCDColor is stored into BackgroundColor by numeric value.
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).BackgroundColor.Value = CType(value.Item(i), ZoneSettings).KeypadLCDColor
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.Russound_CAV_6_6_Zone).TurnOnVolume.Value = CType(value.Item(i), ZoneSettings).PowerOnVolume
                            Case MatrixTypes.NUVO_Concerto, MatrixTypes.NUVO_Simplese, MatrixTypes.NUVO_Essentia
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).Loudness.Value = CType(value.Item(i), ZoneSettings).Loudness
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVOZone).TurnOnVolume.Value = CType(value.Item(i), ZoneSettings).PowerOnVolume
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).MaxVolume.Value = CType(value.Item(i), ZoneSettings).MaxVolume
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVOZone).VolumeReset.Value = CType(value.Item(i), ZoneSettings).VolumeReset
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVOZone).SourceGroup.Value = CType(value.Item(i), ZoneSettings).Group
                            Case MatrixTypes.NUVO_Grand_Concerto, MatrixTypes.NUVO_Essentia_E6G
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).Loudness.Value = CType(value.Item(i), ZoneSettings).Loudness
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).TurnOnVolume.Value = CType(value.Item(i), ZoneSettings).PowerOnVolume
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).PartyVolume.Value = CType(value.Item(i), ZoneSettings).PartyVolume
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).PageVolume.Value = CType(value.Item(i), ZoneSettings).PageVolume
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.AVZone).MaxVolume.Value = CType(value.Item(i), ZoneSettings).MaxVolume
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).VolumeReset.Value = CType(value.Item(i), ZoneSettings).VolumeReset
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).Group.Value = CType(value.Item(i), ZoneSettings).Group
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).SlaveTo.Value = CType(value.Item(i), ZoneSettings).SlaveTo
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).SourcesAllowed.Value = CType(value.Item(i), ZoneSettings).SourcesAllowed
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).Brightness.Value = CType(value.Item(i), ZoneSettings).Brightness
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).DimMode.Value = CType(value.Item(i), ZoneSettings).DimMode
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).AutoDimDelay.Value = CType(value.Item(i), ZoneSettings).AutoDimDelay
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).DisplayTime.Value = CType(value.Item(i), ZoneSettings).DisplayTime
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).IR.Value = CType(value.Item(i), ZoneSettings).IR
                                CType(matrix.Zones(i), Devices.AVMatrixSwitch.NUVO_Grand_Concerto_Zone).ExclusiveSourceAccess.Value = CType(value.Item(i), ZoneSettings).ExclusiveSource

                            Case MatrixTypes.ChannelVision_Aria
                            Case Else
                        End Select

                    End With
                Next
            End If
            RaiseEvent ConfigurationChanged(Me, New Remote.ConfigurationEventArgs(Remote.ConfigurationChangeEnum.ZoneSettings))
        End Set
    End Property

    ''' <summary>
    ''' Tells the client what to offer for a controller type, and needs no matrix of that type to
    ''' exist. Counts and ranges come from MatrixInfo. The selection flags start False and serial
    ''' communication starts as required, then the Select changes only what each type needs. For
    ''' example, rkNET turns on LanraLor keypad selection and drops the serial requirement, while
    ''' Aria only drops the serial requirement.
    ''' </summary>
    Public Function GetControllerInfo(ByVal type As Remote.ControllerTypeEnum) As Remote.ControllerInfo Implements Remote.iSettings.GetControllerInfo
        Dim info As New Remote.ControllerInfo(type)

        With info
            .NumberLinkedUnitsAvailable = Devices.AVMatrixSwitch.MatrixInfo.MaxNumberOfControllers(type)
            .NumberSources = Devices.AVMatrixSwitch.MatrixInfo.NumberOfSources(type)
            .NumberZonesPerUnit = Devices.AVMatrixSwitch.MatrixInfo.NumberOfZonesPerController(type)
            .VolumeRange = Devices.AVMatrixSwitch.MatrixInfo.GetVolumeRange(type)
            .EQSettingsRange = Devices.AVMatrixSwitch.MatrixInfo.GetEQSettingsRange(type)
            .SourceGainRange = Devices.AVMatrixSwitch.MatrixInfo.GetSourceGainRange(type)
            .EnableUNOKeypadSelection = False
            .EnableLanraLorKeypadSelection = False
            .EnableNuvoNetAdapterSelection = False
            .SerialCommunicationRequired = True

            Select Case type
                Case Remote.ControllerTypeEnum.Russound_CAM_6_6, Remote.ControllerTypeEnum.Russound_CAV_6_6
                    .EnableUNOKeypadSelection = True
                ' Types listed with an empty case keep all the defaults set above.
                Case ControllerTypeEnum.Russound_CAA66, ControllerTypeEnum.Russound_CAS44
                Case Remote.ControllerTypeEnum.NUVO_Essentia_E6G, Remote.ControllerTypeEnum.NUVO_Grand_Concerto
                    .EnableNuvoNetAdapterSelection = True
                Case ControllerTypeEnum.NUVO_Concerto
                Case ControllerTypeEnum.NUVO_Simplese
                Case ControllerTypeEnum.ChannelVision_Aria
                    .SerialCommunicationRequired = False
                Case ControllerTypeEnum.rkNET, ControllerTypeEnum.rkNETe
                    .EnableLanraLorKeypadSelection = True
                    .SerialCommunicationRequired = False
                Case ControllerTypeEnum.MultiSource_MediaPlayer, ControllerTypeEnum.LanraLorXLe, ControllerTypeEnum.LanraLorXLi, Remote.ControllerTypeEnum.LanraLorDEMO
                Case Else
            End Select
        End With

        Return info
    End Function

    ''' <summary>
    ''' Returns the zone features of a controller type. Members are added together, which combines
    ''' them as flags as long as each is a distinct bit. Types not listed, such as ChannelVision_dS,
    ''' rkNET and rkNETe, fall out of the Select and return the enum's default value of numeric
    ''' zero.
    ''' </summary>
    Public Function GetZoneFeatures(ByVal type As Remote.ControllerTypeEnum) As Remote.ZoneFeatures Implements Remote.iSettings.GetZoneFeatures
        Select Case type
            Case Remote.ControllerTypeEnum.LanraLorXLe, Remote.ControllerTypeEnum.LanraLorDEMO
                Return Remote.ZoneFeatures.Loudness + Remote.ZoneFeatures.EQSettings + Remote.ZoneFeatures.PowerOnVolume + Remote.ZoneFeatures.FixedVolume
            Case Remote.ControllerTypeEnum.LanraLorXLi
                Return Remote.ZoneFeatures.EQSettings + Remote.ZoneFeatures.Loudness + Remote.ZoneFeatures.FixedVolume
            Case Remote.ControllerTypeEnum.MultiSource_MediaPlayer
                Return Remote.ZoneFeatures.Loudness
            Case Remote.ControllerTypeEnum.NUVO_Simplese
                Return Remote.ZoneFeatures.Loudness
            Case Remote.ControllerTypeEnum.NUVO_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia, Remote.ControllerTypeEnum.NUVO_Grand_Concerto, Remote.ControllerTypeEnum.NUVO_Essentia_E6G
                Return Remote.ZoneFeatures.Loudness + Remote.ZoneFeatures.FixedVolume
            Case Remote.ControllerTypeEnum.Russound_CAA66, Remote.ControllerTypeEnum.Russound_CAS44
                Return Remote.ZoneFeatures.Loudness + Remote.ZoneFeatures.EQSettings + Remote.ZoneFeatures.FixedVolume
            Case Remote.ControllerTypeEnum.Russound_CAV_6_6, Remote.ControllerTypeEnum.Russound_CAM_6_6, Remote.ControllerTypeEnum.Russound_ACA_E5, Remote.ControllerTypeEnum.Russound_ACA_C5
                Return Remote.ZoneFeatures.Loudness + Remote.ZoneFeatures.EQSettings + Remote.ZoneFeatures.FixedVolume
            Case Remote.ControllerTypeEnum.ChannelVision_Aria
                Return Remote.ZoneFeatures.None
        End Select
    End Function

    ''' <summary>
    ''' Maps a device MultiZoneGroup to a Remote.ZoneGroupInfo: it copies the group's ID, mute,
    ''' name, power, source and volume, then adds one ZoneGroupItem per member with its volume
    ''' offset, zone ID and master flag. A Nothing argument gives Nothing back.
    ''' </summary>
    Private Function ConvertToZoneGroupInfo(ByVal mzg As Devices.AVMatrixSwitch.MultiZoneGroup) As Remote.ZoneGroupInfo
        Dim zoneInfo As Remote.ZoneGroupInfo = Nothing
        Dim zoneItem As Remote.ZoneGroupItem
        Dim mzgItem As Devices.AVMatrixSwitch.MultiZoneGroupItem

        If Not (mzg Is Nothing) Then
            zoneInfo = New Remote.ZoneGroupInfo
            With zoneInfo
                .ID = mzg.ZoneGroupID.Value
                .Mute = mzg.Mute.Value
                .Name = mzg.DisplayName.Value
                .Power = mzg.Power.Value
                .SourceID = mzg.Source.Value
                .Volume = mzg.Volume.Value
                For Each mzgItem In mzg.Zones
                    zoneItem = New Remote.ZoneGroupItem
                    zoneItem.VolumeOffset = mzgItem.VolumeAdjustment.Value
                    zoneItem.zoneID = mzgItem.ZoneID.Value
                    zoneItem.Master = mzgItem.Master.Value
                    .Zones.Add(zoneItem)
                Next
            End With
        End If
        Return zoneInfo
    End Function

    Public Property ZoneGroups() As ArrayList Implements Remote.iSettings.ZoneGroups
        Get
            ' Holds one ZoneGroupInfo per matrix group, in the matrix's list order; the list is
            ' empty when there is no matrix.
            Dim zoneGroupList As New ArrayList()
            Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix
            If Not (matrix Is Nothing) Then
                For Each mzg As Devices.AVMatrixSwitch.MultiZoneGroup In matrix.MultiZoneGroups
                    zoneGroupList.Add(ConvertToZoneGroupInfo(mzg))
                Next
            End If
            Return zoneGroupList
        End Get
        Set(ByVal value As ArrayList)
            ' Reconciles the matrix's groups with the supplied list by ID. Groups present in value
            ' are renamed and have their members rebuilt, groups missing from value are removed,
            ' and entries flagged as new are created afterwards. A Nothing value throws inside the
            ' Try and is swallowed, so nothing changes and no event is raised.
            Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix

            If Not (matrix Is Nothing) Then
                Try
                    Dim zg As ArrayList = matrix.MultiZoneGroups
                    ' Count is read once. i is the position in zg to read next and moves on only
                    ' when a group is kept, while i2 just counts passes. After a removal the same
                    ' position is read again, which reaches the next group as long as
                    ' RemoveZoneGroup takes the group out of the list zg refers to.
                    Dim Count As Integer = zg.Count
                    Dim i As Integer = 0
                    Dim mzg As Devices.AVMatrixSwitch.MultiZoneGroup

                    For i2 As Integer = 0 To Count - 1
                        mzg = DirectCast(zg.Item(i), Devices.AVMatrixSwitch.MultiZoneGroup)
                        Dim zgFound As Boolean = False
                        For Each zgs As Remote.ZoneGroupInfo In value
                            ' Matching is by ID alone, and the first entry with that ID is used.
                            If (zgs.ID = mzg.ZoneGroupID.Value) Then
                                mzg.DisplayName.Value = zgs.Name
                                ' Members are replaced wholesale: the first member is removed by
                                ' its zone ID until Zones is empty, then each supplied item is
                                ' added with its offset and master flag.
                                Do While mzg.Zones.Count > 0
                                    mzg.RemoveZoneFromZoneGroup(CType(mzg.Zones(0), Devices.AVMatrixSwitch.MultiZoneGroupItem).ZoneID.Value)
                                Loop
                                For Each zgi As Remote.ZoneGroupItem In zgs.Zones
                                    mzg.AddZoneToZoneGroup(zgi.zoneID, zgi.VolumeOffset, zgi.Master, False)
                                Next
                                zgFound = True
                                Exit For
                            End If
                        Next
                        If (zgFound = False) Then
                            matrix.RemoveZoneGroup(mzg.ZoneGroupID.Value)
                        Else
                            i = i + 1
                        End If
                    Next

                    For Each zgs As Remote.ZoneGroupInfo In value
                        ' Entries flagged as new each get a fresh group from AddZoneGroup, named
                        ' from the entry, and its members are added the same way as above.
                        If zgs.IsNewZoneGroup() Then
                            mzg = matrix.AddZoneGroup(zgs.Name)
                            For Each zgi As Remote.ZoneGroupItem In zgs.Zones
                                mzg.AddZoneToZoneGroup(zgi.zoneID, zgi.VolumeOffset, zgi.Master, False)
                            Next
                        End If
                    Next
                    ' The matrix is notified with ZoneSettings and the class event carries the
                    ' same value; zone group changes have no change kind of their own.
                    matrix.NotifyConfigChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
                    RaiseEvent ConfigurationChanged(Me, New Remote.ConfigurationEventArgs(Remote.ConfigurationChangeEnum.ZoneSettings))
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property PageSettings() As Remote.PageSetting Implements Remote.iSettings.PageSettings
        Get
            ' Page settings exist only for the LanraLorXLe model. With any other model, or with no
            ' matrix, the getter returns Nothing and the setter changes nothing.
            Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix
            If Not (matrix Is Nothing) Then
                If (matrix.ManufacturerModel.Value = Remote.ControllerTypeEnum.LanraLorXLe) Then
                    Dim s As New Remote.PageSetting
                    ' This assignment narrows from the base type without a cast and relies on the
                    ' model check above.
                    Dim bx As Devices.AVMatrixSwitch.LanraLorXLe = matrix

                    s.MutePageType = bx.ExtPageMuteEnabled.Value
                    s.TriggerInSignal = bx.ExtPageMuteTrigger.Value
                    s.PageSourceID = bx.ExtPageSourceID.Value
                    s.EnablePageVolume = bx.ResetVolumeOnPage.Value
                    Return s
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Remote.PageSetting)
            Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix
            If Not (matrix Is Nothing) Then
                If (matrix.ManufacturerModel.Value = Remote.ControllerTypeEnum.LanraLorXLe) Then
                    Dim bx As Devices.AVMatrixSwitch.LanraLorXLe = matrix

                    bx.ExtPageMuteEnabled.Value = value.MutePageType
                    bx.ExtPageMuteTrigger.Value = value.TriggerInSignal
                    bx.ExtPageSourceID.Value = value.PageSourceID
                    bx.ResetVolumeOnPage.Value = value.EnablePageVolume
                End If
            End If
        End Set
    End Property

    Public Function IsZoneGroupRecordAvailable() As Boolean Implements Remote.iSettings.IsZoneGroupRecordAvailable
        ' True as soon as any zone from 0 to NumberOfZones-1 has power on; False when there is no
        ' matrix or no zone is powered.
        Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix

        If Not (matrix Is Nothing) Then
            Dim i As Integer
            Dim z As Devices.AVMatrixSwitch.AVZone

            For i = 0 To matrix.NumberOfZones.Value - 1
                z = matrix.Zones(i)
                If (z.Power.Value) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Public Function RecordZoneGroup() As Boolean Implements Remote.iSettings.RecordZoneGroup
        ' Creates a group named "New Recorded Group" from all powered zones. The first powered
        ' zone sets the group volume, and each member's offset is its own volume minus that
        ' reference. For example, powered zones at 30 and 45 give a group volume of 30 with
        ' offsets 0 and 15. Every member is added with master False.
        Dim matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase = CurrentMatrix.Matrix

        If Not (matrix Is Nothing) Then
            If (IsZoneGroupRecordAvailable) Then
                ' -1 means no reference volume has been taken yet; the first powered zone replaces
                ' it.
                Dim volume As Integer = -1
                Dim newMz As Devices.AVMatrixSwitch.MultiZoneGroup = matrix.AddZoneGroup("New Recorded Group")
                If Not (newMz Is Nothing) Then
                    Dim i As Integer
                    Dim z As Devices.AVMatrixSwitch.AVZone
                    For i = 0 To matrix.NumberOfZones.Value - 1
                        z = matrix.Zones(i)
                        If (z.Power.Value) Then
                            If (volume = -1) Then
                                volume = z.Volume.Value
                                newMz.Volume.Value = z.Volume.Value
                            End If
                            If (z.Power.Value) Then newMz.AddZoneToZoneGroup(z.ZoneID.Value, z.Volume.Value - volume, False, False)
                        End If
                    Next
                    ' Returns True once the group exists. It returns False when there is no
                    ' matrix, no zone is powered, or AddZoneGroup gives Nothing.
                    Return True

                End If
            End If

        End If
        Return False
    End Function

    Public Property SyncSettings() As Remote.MusicSyncSettings Implements Remote.iSettings.SyncSettings
        Get
            ' Each read returns a new default MusicSyncSettings; this class stores no sync state.
            Dim sets As New Remote.MusicSyncSettings
            Return sets
        End Get
        Set(ByVal value As Remote.MusicSyncSettings)
            Try
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property KeypadDisplayTitle() As String Implements Remote.iSettings.KeypadDisplayTitle
        Get
            ' The title comes from the KeypadTitle app setting and falls back to "LanraLor" when
            ' that key is missing.
            If (Not System.Configuration.ConfigurationManager.AppSettings("KeypadTitle") Is Nothing) Then
                Return System.Configuration.ConfigurationManager.AppSettings("KeypadTitle")
            Else
                Return "LanraLor"
            End If
        End Get
        Set(ByVal value As String)
            ' A null or empty title is ignored. String.CompareTo is a culture-sensitive
            ' comparison, and a title equal to the current one writes nothing and raises no event.
            If Not String.IsNullOrEmpty(value) Then
                If (Me.KeypadDisplayTitle.CompareTo(value) <> 0) Then
                    UpdateAppSettings("KeypadTitle", value)
                    RaiseEvent ConfigurationChanged(Me, New Remote.ConfigurationEventArgs(Remote.ConfigurationChangeEnum.KeypadSettings))
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Rewrites one appSettings key in the executable's config file. Removing and then adding
    ''' replaces any old value, Save with Modified writes only what changed, and RefreshSection
    ''' makes the next ConfigurationManager.AppSettings read see the new value instead of the cached
    ''' one. Any exception, such as a read-only config file, is swallowed, so the caller still
    ''' raises its change event.
    ''' </summary>
    Private Sub UpdateAppSettings(ByVal key As String, ByVal value As String)
        Try
            Dim config As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
            If (Not config.AppSettings.Settings(key) Is Nothing) Then config.AppSettings.Settings.Remove(key)
            config.AppSettings.Settings.Add(key, value)
            config.Save(System.Configuration.ConfigurationSaveMode.Modified)
            System.Configuration.ConfigurationManager.RefreshSection("appSettings")
        Catch ex As Exception
        End Try
    End Sub

    Public Function GetTunerCapabilities(ByVal TunerType As Remote.SourceTypeEnum) As Integer Implements Remote.iSettings.GetTunerCapabilities
        ' A static lookup by source type that needs no matrix; GetSourceSettings fills
        ' TunerCapabilities from the same lookup.
        Return Devices.AVMatrixSwitch.AVSource_Tuner.TunerCapabilities(TunerType)
    End Function

    Public Function GetTunerTypeSupported(ByVal TunerType As Remote.SourceTypeEnum) As Integer Implements Remote.iSettings.GetTunerTypeSupported
        ' A static lookup by source type, the same one GetSourceSettings uses for Nuvo tuners.
        Return Devices.AVMatrixSwitch.AVSource_Tuner.TunerTypesSupported(TunerType)
    End Function

    Public Property MusicServices() As ArrayList Implements Remote.iSettings.MusicServices
        Get
            ' Each access builds a new MSManager; the getter returns its MusicServicesConfig list.
            Dim services As New Remote.MusicServices.MSManager()
            Return services.MusicServicesConfig

        End Get
        Set(ByVal value As ArrayList)
            Dim services As New Remote.MusicServices.MSManager()
            services.MusicServicesConfig = value
            ' After the config is stored, the LastFM service is looked up through the shared
            ' MSManager method. Its API key and secret are copied into the shared MusicInfo
            ' fields, and DirectCast requires its Config to be a LastFmConfig. With no LastFM
            ' service, those fields keep their previous values.
            Dim lfm As Remote.MusicServices.MSLastFm = Remote.MusicServices.MSManager.GetMusicServiceByType(Remote.MusicServices.MusicServiceTypeEnum.LastFM)
            If Not lfm Is Nothing Then
                LanraLor.MusicServices.MusicInfo.MusicInfo.LastFmAPIKey = DirectCast(lfm.Config, Remote.MusicServices.LastFmConfig).APIKey
                LanraLor.MusicServices.MusicInfo.MusicInfo.LastFmAPISecret = DirectCast(lfm.Config, Remote.MusicServices.LastFmConfig).APISecret
            End If

        End Set
    End Property

    Public Function GetMusicServiceSubscriptionLevel(ByVal Type As Remote.MusicServices.MusicServiceTypeEnum, ByVal UserName As String, ByVal Password As String) As Integer Implements Remote.iSettings.GetMusicServiceSubscriptionLevel
        ' Passes straight through to the shared MSManager method; no matrix or local state is
        ' involved.
        Return Remote.MusicServices.MSManager.GetMusicServiceSubscriptionLevel(Type, UserName, Password)
    End Function

    Public Function VerifyMusicServiceCredentials(ByVal Type As Remote.MusicServices.MusicServiceTypeEnum, ByVal UserName As String, ByVal Password As String, ByVal p1 As String, ByVal p2 As String) As Boolean Implements Remote.iSettings.VerifyMusicServiceCredentials
        Return Remote.MusicServices.MSManager.VerifyMusicServiceCredentials(Type, UserName, Password, p1, p2)
    End Function

    Public Sub DiscoverBCXDevices() Implements Remote.iSettings.DiscoverBCXDevices
        ' Discovery runs only when the bitwise service exists; otherwise the call does nothing.
        ' GetBCXDevices lists the result.
        If Not ApplicationGlobals.Globals.glbBitwiseSvc Is Nothing Then
            ApplicationGlobals.Globals.glbBitwiseSvc.Discover()
        End If
    End Sub

    Public Function IsBitwiseServiceAvailable() As Boolean Implements Remote.iSettings.IsBitwiseServiceAvailable
        ' True only when both the bitwise service and the event manager globals are set. Because
        ' the plain And operator is used, both checks are always evaluated.
        If Not (ApplicationGlobals.Globals.glbBitwiseSvc Is Nothing) And Not (ApplicationGlobals.Globals.glbBitwiseEventMgr Is Nothing) Then Return True
        Return False
    End Function

    Public Sub AddOrUpdateBitwiseEvent(ByVal bwEvent As Remote.Bitwise.BitwiseEvent) Implements Remote.iSettings.AddOrUpdateBitwiseEvent
        ' Without an event manager the event is silently dropped.
        If Not (ApplicationGlobals.Globals.glbBitwiseEventMgr Is Nothing) Then
            ApplicationGlobals.Globals.glbBitwiseEventMgr.AddOrUpdateBitwiseEvent(bwEvent)
        End If
    End Sub

    Public Function GetBCXDevices() As Remote.Bitwise.BCX() Implements Remote.iSettings.GetBCXDevices
        ' Returns Nothing rather than an empty array when the bitwise service is absent.
        If Not ApplicationGlobals.Globals.glbBitwiseSvc Is Nothing Then Return ApplicationGlobals.Globals.glbBitwiseSvc.GetAvailableBCX().ToArray()
        Return Nothing
    End Function

    Public Function GetBitwiseEventsByEventTypeAndSourceID(ByVal EventType As Remote.Bitwise.BitwiseEventTypeEnum, ByVal SourceID As Integer) As ArrayList Implements Remote.iSettings.GetBitwiseEventsByEventTypeAndSourceID
        ' Returns Nothing when the event manager is absent, so callers can tell that case from an
        ' empty list.
        If Not (ApplicationGlobals.Globals.glbBitwiseEventMgr Is Nothing) Then Return ApplicationGlobals.Globals.glbBitwiseEventMgr.GetBitwiseEventsByTypeAndSourceID(EventType, SourceID)
        Return Nothing
    End Function

    Public Function GetBitwiseEventsByEventTypeAndZoneID(ByVal EventType As Remote.Bitwise.BitwiseEventTypeEnum, ByVal ZoneID As Integer) As ArrayList Implements Remote.iSettings.GetBitwiseEventsByEventTypeAndZoneID
        ' Returns Nothing when the event manager is absent, as the source-based lookup does.
        If Not (ApplicationGlobals.Globals.glbBitwiseEventMgr Is Nothing) Then Return ApplicationGlobals.Globals.glbBitwiseEventMgr.GetBitwiseEventsByTypeAndZoneID(EventType, ZoneID)
        Return Nothing
    End Function

    Public Function GetBrowserControlledDevices() As ArrayList Implements Remote.iSettings.GetBrowserControlledDevices
        ' The typed list is copied into an ArrayList to match the interface; a Nothing list gives
        ' Nothing back.
        Dim deviceList As List(Of Remote.BrowserDeviceInfo) = Devices.AVMatrixSwitch.AVSource_Browser.GetAvailableDevices()
        If Not deviceList Is Nothing Then
            Dim al As ArrayList = New ArrayList
            For Each d As Remote.BrowserDeviceInfo In deviceList
                al.Add(d)
            Next
            Return al

        Else
            Return Nothing
        End If
    End Function

    Public Function IsLastFMAvailable() As Boolean Implements Remote.iSettings.IsLastFMAvailable
        ' Returns False when the EnableLastFM key is missing. A present value follows VB Boolean
        ' conversion, and text that cannot convert throws InvalidCastException.
        If (Not System.Configuration.ConfigurationManager.AppSettings("EnableLastFM") Is Nothing) Then
            Return CType(System.Configuration.ConfigurationManager.AppSettings("EnableLastFM"), Boolean)
        End If
        Return False
    End Function
End Class
