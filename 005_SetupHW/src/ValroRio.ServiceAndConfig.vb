' Checks that the background service is running, loads every settings collection from CT into the
' form's fields, and fills the setup pages from them. LoadConfigFromLanraLor must succeed first,
' because the page updaters read ControllerSettings, SourceSettings, ZoneSettings,
' ZoneGroupSettings, PageSettings and LicenseSettings, which it assigns. When the controller type
' changes, the page initialisers run again, and some types then get default player sources and
' zone names. The zone, zone group and advanced pages take the selected list index, find the
' matching settings object and copy its values into controls, clamping some values so they fit the
' control ranges.
Imports Infragistics.Win.UltraWinTabControl
Imports Remote
Imports Remote.MusicServices

Partial Public Class ValroRio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when CT reports an initialized status, or when the status is not yet
    ''' initialized and the Wait dialog closes with any result other than Cancel. If the user
    ''' declines to start the service, the function does not return at once; the CT checks below
    ''' still run.
    ''' </summary>
    Public Function LanraLorServiceRunning() As Boolean
        Dim ctservice As ServiceProcess.ServiceController
        ctservice = New ServiceProcess.ServiceController("LanraLorSvc")

        Try
            If (Not (ctservice Is Nothing)) Then
                ' Mono has no service control manager (Status throws NotImplementedException), and
                ' there the service program runs on its own; the CT checks below find it.
                If (Environment.OSVersion.Platform <> PlatformID.Unix AndAlso ctservice.Status <> ServiceProcess.ServiceControllerStatus.Running) Then
                    If (MessageBox.Show("The LanraLor Windows Service must be running in order to run Setup.  Do you want to start the LanraLor Windows Service now?", "LanraLor Service Stopped", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK) Then
                        ctservice.Start()
                        ' The service is given 30 seconds to start. If it is not running by then,
                        ' WaitForStatus throws a TimeoutException and the Catch below shows it.
                        ctservice.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 0, 30))
                        ' This re-check returns False without a message, unlike the timeout path,
                        ' which reaches the Catch.
                        If (ctservice.Status <> ServiceProcess.ServiceControllerStatus.Running) Then
                            Return False
                        End If
                    End If
                End If

                ' This is reached when the service was already running, was just started, or the
                ' user declined to start it. If CT or its status is Nothing, control falls through
                ' to the final Return False without any message.
                If (Not (CT Is Nothing)) Then
                    ' GetLanraLorStatus is called twice: once for the Nothing check and once to
                    ' read Initialized.
                    If (Not (CT.GetLanraLorStatus() Is Nothing)) Then
                        If (Not (CT.GetLanraLorStatus().Initialized)) Then
                            Dim service_wait_form As Wait

                            service_wait_form = New Wait()
                            ' ShowDialog blocks until the Wait form closes. Its DialogResult alone
                            ' decides whether setup may go on.
                            service_wait_form.ShowDialog()
                            ' The result is read before Dispose so it is not lost with the form.
                            Dim waitResult As Windows.Forms.DialogResult = service_wait_form.DialogResult
                            service_wait_form.Dispose()

                            If (waitResult <> Windows.Forms.DialogResult.Cancel) Then
                                Return True
                            End If
                        Else
                            'everything looks good, routine completes
                            Return True
                        End If
                    End If
                End If
            Else
                MessageBox.Show("Unable to find the LanraLor Service.", "LanraLor Service not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ' Any exception from reading Status, starting the service or calling CT ends here, and
            ' the function then returns False.
            MessageBox.Show("LanraLor Service Error: " & ex.Message, "LanraLor Service Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        Return False
    End Function

    ''' <summary>
    ''' Copies every settings collection from CT into the form's fields, then builds the data
    ''' sources for the source, audio device, speaker and SHOUTcast filter lists. The bare Catch
    ''' turns any exception into False, and fields assigned before the failure keep their new
    ''' values. CT must not be Nothing.
    ''' </summary>
    Public Function LoadConfigFromLanraLor() As Boolean
        Try

            ControllerSettings = CT.GetControllerSettings()
            SourceSettings = CT.GetSourceSettings()
            ZoneSettings = CT.GetZoneSettings()
            ZoneGroupSettings = CT.GetZoneGroupSettings()
            ' A missing zone group list is replaced with an empty one, so later reads of
            ' ZoneGroupSettings.Count work. None of the other collections gets this treatment.
            If (ZoneGroupSettings Is Nothing) Then
                ZoneGroupSettings = New ArrayList
            End If
            LicenseSettings = CT.GetLicenseSettings()
            MusicServicesSettings = CT.GetMusicServicesSettings()
            ' If ControllerSettings is Nothing, this throws and the load returns False. Non-XLe
            ' controllers get a fresh PageSetting, so InitAdvancedPage always has an object to
            ' read.
            If (ControllerSettings.Type = ControllerTypeEnum.LanraLorXLe) Then
                PageSettings = CT.GetPageSettings()
            Else
                PageSettings = New PageSetting
            End If
            BrowserControlledDevices = CT.GetBrowserControlledDevices()

            Dim MSRCSources As ArrayList

            ' Each ListItem pairs a display name with a source type value; "None" uses 0. The
            ' browser entry is added only when devices exist, so its position in the list shifts
            ' the entries after it.
            MSRCSources = New ArrayList
            MSRCSources.Add(New ListItem("None", 0))
            MSRCSources.Add(New ListItem("Arcam T32 AM/DAB/FM/Sirius Tuner", SourceTypeEnum.ArcamT32))
            MSRCSources.Add(New ListItem("LanraLor Player", Remote.SourceTypeEnum.WindowsMediaPlayer))
            MSRCSources.Add(New ListItem("Barix Player", SourceTypeEnum.BarixEstreamerPlayer))
            If BrowserControlledDevices IsNot Nothing AndAlso BrowserControlledDevices.Count > 0 Then
                MSRCSources.Add(New ListItem("Browser Controlled Device", SourceTypeEnum.BrowserSource))
                ' The device combo is refilled only when devices exist; otherwise its old items
                ' stay.
                WebSourcesDeviceCB.Items.Clear()
                For Each device As BrowserDeviceInfo In BrowserControlledDevices
                    WebSourcesDeviceCB.Items.Add(device.Name)
                Next device
            End If
            MSRCSources.Add(New ListItem("Nuvo AM/FM/WX Tuner (T2/T2G)", SourceTypeEnum.NuvoAMFMTuner))
            MSRCSources.Add(New ListItem("Nuvo AM/FM Tuner (T2SR)", SourceTypeEnum.NuvoAMFM_T2SR))
            MSRCSources.Add(New ListItem("Nuvo AM/FM/Sirius Tuner (T2SR)", SourceTypeEnum.NuvoSirius_T2SR))
            MSRCSources.Add(New ListItem("Nuvo XM Tuner (T2/T2G)", SourceTypeEnum.NuvoXMTuner))
            MSRCSources.Add(New ListItem("Nuvo FM/DAB Tuner (T2DAB)", SourceTypeEnum.NuvoT2DAB))
            MSRCSources.Add(New ListItem("Onkyo T-4555 Tuner and Receivers (ISCP Ready)", SourceTypeEnum.Onkyo_T4555_Tuner))
            MSRCSources.Add(New ListItem("Russound AM/FM Tuner", Remote.SourceTypeEnum.RussoundAMFMTuner))
            MSRCSources.Add(New ListItem("Russound XM Tuner", Remote.SourceTypeEnum.RussoundXMTuner))
            MSRCSources.Add(New ListItem("Russound Sirius Tuner", Remote.SourceTypeEnum.RussoundSiriusTuner))
            MSRCSources.Add(New ListItem("Unknown", SourceTypeEnum.Unknown))

            ' With ValueMember "Index", SelectedValue returns the source type value rather than
            ' the display text.
            SourcesTypeCB.DataSource = MSRCSources
            SourcesTypeCB.DisplayMember = "Name"
            SourcesTypeCB.ValueMember = "Index"

            ' COM port numbers are limited to 1 through 32.
            SourcesCOMPortUDC.Minimum = 1
            SourcesCOMPortUDC.Maximum = 32


            Dim Devices As ArrayList


            ' The audio device names are plain strings. GetLanraLorXLSoundDevice and
            ' GetLanraLorXLHPSoundDevice later search them. If the call returns Nothing, the For
            ' Each throws and the load returns False.
            Devices = CT.GetAudioDevices()

            SourcesAudioCB.Items.Clear()
            For Each Device As String In Devices
                SourcesAudioCB.Items.Add(Device)
            Next

            With SourcesAudioSpeakersCB
                Dim speakerSelection As New ArrayList

                ' -1 stands for the default speaker choice and sits outside the speaker pair
                ' values.
                speakerSelection.Add(New ListItem("Default Speaker Selection", -1))
                speakerSelection.Add(New ListItem("Speakers 1&2 (Front Right/Left)", SoundDeviceSpeakersEnum.Speakers_1_And_2))
                speakerSelection.Add(New ListItem("Speakers 3&4 (Rear Surrounds)", SoundDeviceSpeakersEnum.Speakers_3_And_4))
                speakerSelection.Add(New ListItem("Speakers 5&6 (Center/LFE)", SoundDeviceSpeakersEnum.Speakers_5_And_6))
                speakerSelection.Add(New ListItem("Speakers 7&8 (Side Surrounds)", SoundDeviceSpeakersEnum.Speakers_7_And_8))
                .DataSource = speakerSelection
                .DisplayMember = "Name"
                .ValueMember = "Index"
            End With

            EnableDisableAdvancedTab()

            If Not MusicServicesSettings Is Nothing Then

                ' The loop is bounded by the max bit rate table but also indexes the min table, so
                ' the min table must be at least as long. The combo boxes are not cleared first,
                ' so each call appends the entries again.
                For MSitem As Integer = 0 To Me.MaxBitRateLookupTable.Length - 1
                    Me.SHOUTcastMaxBitrateFilterCB.Items.Add(Me.MaxBitRateLookupTable(MSitem))
                    Me.SHOUTcastMinBitrateFilterCB.Items.Add(Me.MinBitRateLookupTable(MSitem))
                Next

                For MSitem As Integer = 0 To Me.MinListenerCountLookupTable.Length - 1
                    Me.SHOUTcastListenerFilterCB.Items.Add(Me.MinListenerCountLookupTable(MSitem))
                Next

                ' The Last.fm tab is removed by key, and nothing in this code adds it back.
                If Not CT.IsLastFMEnabled() Then
                    'disable any other tabs that aren't enabled.
                    MusicServicesTabCtrl.TabPages.RemoveByKey("LastFMTab")
                End If

            End If


            Return True
        Catch
        End Try

        Return False

    End Function

    ''' <summary>
    ''' The form is disabled while the configuration loads, so the user cannot act on half-filled
    ''' pages. Exit is requested on failure, and the line after it still runs.
    ''' </summary>
    Private Sub ValroRio_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Enabled = False
        If (Not LoadLanraLorConfig()) Then
            System.Windows.Forms.Application.Exit()
        End If
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' The new type is written into ControllerSettings before the Init calls so they see it. The
    ''' Nothing guard skips changes that fire before the settings have loaded.
    ''' </summary>
    Private Sub ControllerTypeCB_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ControllerTypeCB.SelectedValueChanged
        Dim Tab As Infragistics.Win.UltraWinTabControl.UltraTab

        If Not ControllerSettings Is Nothing Then

            ControllerSettings.Type = Me.ControllerTypeCB.SelectedValue

            InitControllerPage()
            InitSourcesPage()
            InitZonesPage()
            InitZoneGroupsPage()

            ' For example, choosing LanraLorDemo renames zones that still have default names, sets
            ' up the player sources and shows the Advanced tab. DeviceProxySourceSetup sets up the
            ' players but hides that tab.
            Select Case ControllerSettings.Type
                Case ControllerTypeEnum.LanraLorDemo
                    SetupZonesForLanraLorDemo()
                    ' Demo gets only the four players, because the fifth headphone player inside
                    ' SetupSourcesForLanraLorXL is added only for LanraLorXLe.
                    SetupSourcesForLanraLorXL()

                    Tab = Me.MainSetupTabCtl.Tabs("Advanced")
                    Tab.Visible = True

                Case ControllerTypeEnum.LanraLorXLe
                    SetupSourcesForLanraLorXL()

                    Tab = Me.MainSetupTabCtl.Tabs("Advanced")
                    Tab.Visible = True

                Case ControllerTypeEnum.DeviceProxySourceSetup
                    SetupSourcesForLanraLorXL()

                    Tab = Me.MainSetupTabCtl.Tabs("Advanced")
                    Tab.Visible = False

                Case Else
                    Tab = Me.MainSetupTabCtl.Tabs("Advanced")
                    Tab.Visible = False
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Picks the device name for the XL players from the strings LoadConfigFromLanraLor put into
    ''' SourcesAudioCB. Example: for the items "Headphones LanraLor" and "Speakers LanraLor", it
    ''' returns the second.
    ''' </summary>
    Private Function GetLanraLorXLSoundDevice() As String
        For Each sounddevice As String In Me.SourcesAudioCB.Items
            ' An item starting with "Speakers" and containing "LanraLor" is preferred; otherwise
            ' the first item containing "LanraLor" is used. The match is case-sensitive.
            If sounddevice.StartsWith("Speakers") And sounddevice.Contains("LanraLor") Then
                Return sounddevice
            End If
        Next
        For Each sounddevice As String In Me.SourcesAudioCB.Items
            If sounddevice.Contains("LanraLor") Then
                Return sounddevice
            End If
        Next

        ' This is reached when no item contains "LanraLor". It throws ArgumentOutOfRangeException
        ' if the list is empty.
        Return Me.SourcesAudioCB.Items(0)
    End Function


    ''' <summary>
    ''' Example: for the items "Speakers LanraLor" and "Headphones LanraLor", it returns the second,
    ''' and for a list with only "Line In" it returns "Line In".
    ''' </summary>
    Private Function GetLanraLorXLHPSoundDevice() As String
        For Each sounddevice As String In Me.SourcesAudioCB.Items
            ' This works like GetLanraLorXLSoundDevice but prefers an item starting with
            ' "Headphones", with the same fallback to the first item.
            If sounddevice.StartsWith("Headphones") And sounddevice.Contains("LanraLor") Then
                Return sounddevice
            End If
        Next
        For Each sounddevice As String In Me.SourcesAudioCB.Items
            If sounddevice.Contains("LanraLor") Then
                Return sounddevice
            End If
        Next

        Return Me.SourcesAudioCB.Items(0)
    End Function

    ''' <summary>
    ''' Replaces zone names with demo room names only when every current name is still the default
    ''' "Zone1", "Zone2" and so on. If any name was edited, no name is changed.
    ''' </summary>
    Private Sub SetupZonesForLanraLorDemo()
        Dim ZoneName() As String
        Dim index As Integer

        'check to see if names are default, if not default don't change anything
        Dim setzones As Boolean
        setzones = False

        ' If ZoneSettings is empty, the loop does not run and setzones stays False, so renaming is
        ' attempted.
        For index = 0 To ZoneSettings.Count - 1
            ' The + binds tighter than &, so index 0 is compared with "Zone1", not "Zone01".
            If (String.Equals(CType(ZoneSettings(index), Remote.ZoneSettings).Name, "Zone" & index + 1) = False) Then
                setzones = True
                Exit For
            End If
        Next

        If (setzones = False) Then
            ' Renaming writes twelve entries, so ZoneSettings needs at least twelve zones whenever
            ' all names are default.
            ZoneName = New String() {"Kitchen", "Dining Rm", "Family Rm", "Living Rm", "Patio Down", "Pool", "Master", "Guest", "Office", "Studio", "Bedroom 1", "Bedroom 2"}

            For index = 0 To ZoneName.Length - 1
                CType(ZoneSettings(index), Remote.ZoneSettings).Name = ZoneName(index)
            Next
        End If

    End Sub
    Private Sub SetupSourcesForLanraLorXL()
        Dim ID As Integer
        Dim S As Remote.SourceSettings
        Dim SHP As Remote.SourceSettings


        For ID = 0 To 3
            ' Sources 0–3 become "Player 1" to "Player 4". A source that is already a
            ' WindowsMediaPlayer keeps its name, device and speakers. SourceSettings needs at least four entries.
            S = SourceSettings(ID)
            If (S.Type <> SourceTypeEnum.WindowsMediaPlayer) Then
                S.Type = SourceTypeEnum.WindowsMediaPlayer
                S.SoundDevice = GetLanraLorXLSoundDevice()
                ' The loop index is stored directly as the speaker value, so player n gets the
                ' value n-1.
                S.Speakers = ID
                S.EnableSpeakerSelection = True
                S.Name = "Player " & ID + 1
            End If
            S = Nothing
        Next

        ' Only LanraLorXLe on Windows major version 6 or later gets a fifth player at source index
        ' 4. SourceSettings then needs at least five entries.
        If ControllerSettings.Type = ControllerTypeEnum.LanraLorXLe Then
            'if vista and above then setup #5 as headphone player
            If IsVistaOrLater() Then
                SHP = SourceSettings(4)
                If (SHP.Type <> SourceTypeEnum.WindowsMediaPlayer) Then
                    SHP.Type = SourceTypeEnum.WindowsMediaPlayer
                    SHP.SoundDevice = GetLanraLorXLHPSoundDevice()
                    ' The headphone player ignores speaker pairs, so speaker selection is switched
                    ' off for it.
                    SHP.Speakers = SoundDeviceSpeakersEnum.Speakers_Ignore
                    SHP.EnableSpeakerSelection = False
                    SHP.Name = "Player 5"
                End If
                SHP = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Compares only the major version number; 6 and above counts as true.
    ''' </summary>
    Public Function IsVistaOrLater() As Boolean
        If (Environment.OSVersion.Version.Major >= 6) Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' The page source choices are the four source entries after the players: they start at index
    ''' 4, or at index 5 when index 4 holds the headphone player. SourceSettings needs at least
    ''' start plus four entries, so nine on major version 6 or later.
    ''' </summary>
    Private Sub InitAdvancedPage()
        Dim Item As Integer
        Dim PageSrcIdStartIdx As Integer = 4

        If IsVistaOrLater() Then
            PageSrcIdStartIdx = 5 ' skip headphone player for vista.
        End If

        PageSourceCB.Items.Clear()
        For Item = 0 To 3
            ' Each item stores the absolute source index as its value, not its position in the
            ' combo box.
            PageSourceCB.Items.Add(New ListItem(CType(SourceSettings(PageSrcIdStartIdx + Item), Remote.SourceSettings).Name, PageSrcIdStartIdx + Item))
        Next
        PageSourceCB.DisplayMember = "Name"
        ' Example with start 5: a PageSourceID of 7 selects combo index 2. A PageSourceID of 3
        ' falls outside 5 to 8, so the combo selects index 0 and PageSourceID is reset to 5.
        If (PageSettings.PageSourceID >= PageSrcIdStartIdx) And (PageSettings.PageSourceID < PageSrcIdStartIdx + 4) Then
            PageSourceCB.SelectedIndex = PageSettings.PageSourceID - PageSrcIdStartIdx
        Else
            PageSourceCB.SelectedIndex = 0
            PageSettings.PageSourceID = PageSrcIdStartIdx
        End If

        ' These stored values are used directly as combo indexes, so each must be below its
        ' combo's item count or the assignment throws.
        TriggerInSignalCB.SelectedIndex = PageSettings.TriggerInSignal
        SelectMutePageCB.SelectedIndex = PageSettings.MutePageType
        PageVolumeUseSettingRB.Checked = PageSettings.EnablePageVolume

    End Sub

    ''' <summary>
    ''' Shows the license owner, serial number, type and activation state. A license type not listed
    ''' in the Select leaves the type label unchanged.
    ''' </summary>
    Private Sub UpdateLicensePage()
        With Me.LicenseSettings
            LicenseNameTB.Text = .UserName
            LicenseSerialNumberTB.Text = .SerialNumber


            Select Case .LicenseType
                Case LicenseTypeEnum.NotForResale
                    LicenseTypeLbl.Text = "Not For Resale"
                Case LicenseTypeEnum.TimeLimited
                    LicenseTypeLbl.Text = "Evaluation License will expire in " & .LicenseRemaining & " days"
                Case LicenseTypeEnum.Unlimited
                    LicenseTypeLbl.Text = "Unlimited Use"
                Case LicenseTypeEnum.UseLimited
                    LicenseTypeLbl.Text = "Evaluation License will expire after " & .LicenseRemaining & " uses"
            End Select

            ' The two buttons are always opposites, so only the action that applies is offered.
            LicenseActivateBtn.Enabled = Not .IsActivated
            LicenseDeactivateBtn.Enabled = .IsActivated
            If .IsActivated Then
                LicenseStatusLbl.Text = "Serial number has been activated"
            Else
                LicenseStatusLbl.Text = "Serial number has not been activated"
            End If

        End With
    End Sub

    ''' <summary>
    ''' Splits all zones into the In and Out list boxes for the selected zone group by matching each
    ''' zone's ID against the group's zoneID entries. Example: group zones {2, 5} with zones 1 to 6
    ''' gives In = 2, 5 and Out = 1, 3, 4, 6.
    ''' </summary>
    Private Sub UpdateZoneGroupsPage()
        Dim Item As ZoneGroupInfo
        Dim Z As Remote.ZoneSettings
        Dim ZG As ZoneGroupItem

        Dim Found As Boolean

        ZoneGroupsInLB.Items.Clear()
        ZoneGroupsOutLB.Items.Clear()

        ' The upper bound guards against a list box that holds more entries than
        ' ZoneGroupSettings.
        If Me.ZoneGroupLB.SelectedIndex >= 0 And Me.ZoneGroupLB.SelectedIndex < Me.ZoneGroupSettings.Count Then
            Item = ZoneGroupSettings(Me.ZoneGroupLB.SelectedIndex)
            For Each Z In Me.ZoneSettings
                Found = False
                For Each ZG In Item.Zones
                    If (ZG.zoneID = Z.ID) Then
                        Found = True
                        Exit For
                    End If
                Next
                If Found Then
                    Me.ZoneGroupsInLB.Items.Add(New ListItem(Z.Name, Z.ID))
                Else
                    Me.ZoneGroupsOutLB.Items.Add(New ListItem(Z.Name, Z.ID))
                End If
            Next




            Me.ZoneGroupTB.ReadOnly = False
            Me.ZoneGroupTB.Text = Item.Name

            ' The In list was just cleared and refilled, so none of its entries is selected here,
            ' and the master and offset controls fall back to their reset values.
            UpdateZoneGroupItemPage()
        Else
            Me.ZoneGroupTB.Text = ""
            Me.ZoneGroupTB.ReadOnly = True
        End If

        ' Delete is enabled whenever any group exists, even if none is selected.
        If Me.ZoneGroupLB.Items.Count > 0 Then
            Me.ZoneGroupDeleteBtn.Enabled = True
        Else
            Me.ZoneGroupDeleteBtn.Enabled = False
        End If

        If CT.IsZoneGroupRecordingOptionAvailable Then
            Me.ZoneGroupRecordBtn.Enabled = True
        Else
            Me.ZoneGroupRecordBtn.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Loads the Master flag and volume offset of the zone selected in the In list. The ListItem
    ''' Index holds the zone ID that UpdateZoneGroupsPage stored.
    ''' </summary>
    Public Sub UpdateZoneGroupItemPage()
        Dim Item As ZoneGroupInfo
        Dim ZG As ZoneGroupItem
        Dim ZGI As ZoneGroupItem

        If Me.ZoneGroupLB.SelectedIndex >= 0 And Me.ZoneGroupLB.SelectedIndex < Me.ZoneGroupSettings.Count Then

            Item = ZoneGroupSettings(Me.ZoneGroupLB.SelectedIndex)

            If Me.ZoneGroupsInLB.SelectedIndex >= 0 Then
                For Each ZG In Item.Zones
                    If (ZG.zoneID = CType(Me.ZoneGroupsInLB.Items(Me.ZoneGroupsInLB.SelectedIndex), ListItem).Index) Then
                        ZGI = ZG

                        ' The change handlers are detached while the controls are set, so loading
                        ' values does not fire them.
                        RemoveHandler Me.ZoneGroupZoneMasterCB.CheckedChanged, AddressOf ZoneGroupZoneMasterCB_CheckedChanged
                        RemoveHandler Me.ZoneGroupZoneVolAdjustUDC.ValueChanged, AddressOf ZoneGroupZoneVolAdjustUDC_ValueChanged

                        Me.ZoneGroupZoneMasterCB.Checked = ZGI.Master
                        Me.ZoneGroupZoneVolAdjustUDC.Value = ZGI.VolumeOffset

                        AddHandler Me.ZoneGroupZoneMasterCB.CheckedChanged, AddressOf ZoneGroupZoneMasterCB_CheckedChanged
                        AddHandler Me.ZoneGroupZoneVolAdjustUDC.ValueChanged, AddressOf ZoneGroupZoneVolAdjustUDC_ValueChanged
                        ' Returning here skips the reset below. The reset runs with the handlers
                        ' attached, so those handlers do fire.
                        Return
                    End If
                Next
            End If

        End If
        Me.ZoneGroupZoneVolAdjustUDC.Value = 0
        Me.ZoneGroupZoneMasterCB.Checked = False

    End Sub

    ''' <summary>
    ''' Clamps value into the range minValue to maxValue. Example: (15, -10, 10) gives 10. If
    ''' minValue is greater than maxValue, maxValue wins: (0, 5, 3) gives 3.
    ''' </summary>
    Public Function GetValueInRange(ByVal value As Integer, ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
        If (value < minValue) Then
            value = minValue
        End If

        If (value > maxValue) Then
            value = maxValue
        End If

        Return value
    End Function
    ''' <summary>
    ''' Shows the selected zone's settings and shows each optional panel only when the controller's
    ''' feature flags include it. Clamping writes the clamped value back into the zone, so viewing a
    ''' zone can change its stored settings. With no valid selection, only ZoneNameTB.Enabled is
    ''' set.
    ''' </summary>
    Private Sub UpdateZonePage()
        Dim Z As Remote.ZoneSettings
        Dim features As ZoneFeatures

        If (ControllerSettings.Type = ControllerTypeEnum.LanraLorOEM Or ControllerSettings.Type = ControllerTypeEnum.NuvoOEM Or ControllerSettings.Type = ControllerTypeEnum.DigitalMediaPlayer) Then
            ZoneNameTB.Enabled = False
        Else
            ZoneNameTB.Enabled = True
        End If
        ' The feature flags are fetched before the selection check and are tested below with
        ' bitwise And. Any nonzero result counts as True.
        features = CType(CT.GetZoneFeatures(ControllerSettings.Type), ZoneFeatures)


        If Me.ZonesLB.SelectedIndex >= 0 And Me.ZonesLB.SelectedIndex < ZoneSettings.Count Then

            Z = Me.ZoneSettings(Me.ZonesLB.SelectedIndex)
            Me.ZoneNameTB.Text = Z.Name
            Me.ZoneHideCB.Checked = Z.Unused

            ' Example: flags EQSettings and MaxVolume show the EQ and max volume panels and hide
            ' the loudness, power-on and mute-page panels.
            If (features And ZoneFeatures.EQSettings) Then

                Z.Balance = GetValueInRange(Z.Balance, Me.BalanceTB.Minimum, Me.BalanceTB.Maximum)
                Z.Bass = GetValueInRange(Z.Bass, Me.BassTB.Minimum, Me.BassTB.Maximum)
                Z.Treble = GetValueInRange(Z.Treble, Me.TrebleTB.Minimum, Me.TrebleTB.Maximum)

                Me.BalanceTB.Value = Z.Balance
                Me.BalanceValueLbl.Text = Z.Balance
                Me.BassTB.Value = Z.Bass
                Me.BassValueLbl.Text = Z.Bass
                Me.TrebleTB.Value = Z.Treble
                Me.TrebleValueLbl.Text = Z.Treble

                ShowPanel(EqSettingsPnl)
            Else
                HidePanel(EqSettingsPnl)
            End If

            If (features And ZoneFeatures.Loudness) Then
                Me.ZoneLoudnessCB.Checked = Z.Loudness
                ShowPanel(LoudnessCompensationPnl)
            Else
                HidePanel(LoudnessCompensationPnl)
            End If

            If (features And ZoneFeatures.MaxVolume) Then
                Z.MaxVolume = GetValueInRange(Z.MaxVolume, Me.ZoneMaxVolumeUDC.Minimum, Me.ZoneMaxVolumeUDC.Maximum)
                Me.ZoneMaxVolumeUDC.Value = Z.MaxVolume
                ShowPanel(ZoneMaxVolumePnl)
            Else
                HidePanel(ZoneMaxVolumePnl)
            End If

            ' Either flag shows the power-on panel. When only PowerOnVolume is set, the reset box
            ' is forced checked and locked.
            If (features And (ZoneFeatures.ResetVolumeOnPower Or ZoneFeatures.PowerOnVolume)) Then

                If (features And ZoneFeatures.ResetVolumeOnPower) Then
                    Me.ZoneResetVolumeCB.Checked = Z.VolumeReset
                    Me.ZoneResetVolumeCB.Enabled = True
                Else
                    Me.ZoneResetVolumeCB.Checked = True
                    Me.ZoneResetVolumeCB.Enabled = False
                End If
                Z.PowerOnVolume = GetValueInRange(Z.PowerOnVolume, Me.ZonePowerOnVolumeUDC.Minimum, Me.ZonePowerOnVolumeUDC.Maximum)
                Me.ZonePowerOnVolumeUDC.Value = Z.PowerOnVolume

                ShowPanel(ZonePowerOnVolumePnl)
            Else
                HidePanel(ZonePowerOnVolumePnl)
            End If


            ' Either flag shows the page volume and mute controls together.
            If (features And (ZoneFeatures.PageVolume Or ZoneFeatures.EnableMutePage)) Then
                Z.PageVolume = GetValueInRange(Z.PageVolume, Me.ZonePageVolumeUDC.Minimum, Me.ZonePageVolumeUDC.Maximum)
                Me.ZonePageVolumeUDC.Value = Z.PageVolume
                Me.ZonePageMuteCB.Checked = Z.EnableMutePage
                ShowPanel(ZoneMutePagePnl)
            Else
                HidePanel(ZoneMutePagePnl)
            End If

            ShowPanel(AdvZoneSettingsPnl)
            Z = Nothing
        End If

    End Sub

    ''' <summary>
    ''' MSIndex names the music service tab whose settings are wanted.
    ''' </summary>
    Private Function GetMusicServiceConfig(ByVal MSIndex As MusicServicesTabEnum) As MSConfig

        ' Maps the tab to its service type. MyStations maps to iNetCustom and Windows to
        ' WindowsMedia. A tab not listed leaves servicetype at the enum's zero value, and that
        ' value is then searched for.
        Dim servicetype As MusicServiceTypeEnum

        'determine the music service type based on which tab is asked for.
        Select Case MSIndex
            Case MusicServicesTabEnum.iPod
                servicetype = MusicServiceTypeEnum.iPod
            Case MusicServicesTabEnum.iTunes
                servicetype = MusicServiceTypeEnum.iTunes
            Case MusicServicesTabEnum.MP3tunes
                servicetype = MusicServiceTypeEnum.MP3tunes
            Case MusicServicesTabEnum.MyStations
                servicetype = MusicServiceTypeEnum.iNetCustom
            Case MusicServicesTabEnum.RadioTime
                servicetype = MusicServiceTypeEnum.RadioTime
            Case MusicServicesTabEnum.SHOUTcast
                servicetype = MusicServiceTypeEnum.SHOUTcast
            Case MusicServicesTabEnum.Windows
                servicetype = MusicServiceTypeEnum.WindowsMedia
            Case MusicServicesTabEnum.lastFM
                servicetype = MusicServiceTypeEnum.LastFm
        End Select

        'search for the music service type in the list of settings
        If MusicServicesSettings IsNot Nothing Then
            ' Returns the first entry of the matching type. Every element is cast to MSConfig, so
            ' any other kind of element throws.
            For Each obj As MSConfig In MusicServicesSettings
                If obj.Type = servicetype Then
                    Return obj
                End If
            Next obj
        End If

        ' Nothing is returned when the settings list is Nothing or has no entry of that type.
        Return Nothing

    End Function

    ''' <summary>
    ''' When the box is hidden, its Checked state is left unchanged.
    ''' </summary>
    Private Sub UpdateScrobbleCheckBox(ByVal Control As CheckBox, ByVal Visible As Boolean, ByVal Checked As Boolean)
        If (Visible) Then
            Control.Visible = True
            Control.Checked = Checked
        Else
            Control.Visible = False
        End If
    End Sub

End Class
