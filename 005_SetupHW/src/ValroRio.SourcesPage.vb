' Builds the sources, zones, license and music-services pages of the ValroRio form: it loads
' stored settings objects into controls and writes control changes back into them.
' InitMusicServicesSettingsPage and UpdateSourcePage fill controls from a config object, and the
' change handlers write single fields back to the entry picked by SourcesLB or ZonesLB. SourcesLB
' and ZonesLB are used as direct indexes into SourceSettings and ZoneSettings, so each list's
' order must match its collection. Several source handlers call UpdateSourcePage again after
' storing a value, so the panels stay in step with the new setting. Assigning controls inside
' UpdateSourcePage can fire those same handlers while it runs.
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports Microsoft.Win32
Imports Remote
Imports Remote.MusicServices


Partial Public Class ValroRio
    Inherits System.Windows.Forms.Form

#Region "Music Services Page Methods"

    ''' <summary>
    ''' Fills only the controls of the selected music services tab, using the config returned for
    ''' that tab index, so it must run again each time the tab changes.
    ''' </summary>
    Private Sub InitMusicServicesSettingsPage()
        ' Tabs that show a per-service scrobble box get this value. It is True only when
        ' CT.IsLastFMEnabled() returns True and EnableLastFMScrobblingServiceCB is already checked
        ' at the moment this runs.
        Dim EnableScrobbling As Boolean = False
        If CT.IsLastFMEnabled() And EnableLastFMScrobblingServiceCB.Checked Then
            EnableScrobbling = True
        End If

        ' A Nothing result skips the whole page, and every control keeps what it showed before.
        Dim msc As MSConfig = GetMusicServiceConfig(MusicServicesTabCtrl.SelectedIndex)

        If msc IsNot Nothing Then
            ' The tab index is matched against MusicServicesTabEnum, so the tab order in
            ' MusicServicesTabCtrl must follow that enum.
            Select Case MusicServicesTabCtrl.SelectedIndex
                Case MusicServicesTabEnum.iPod
                    UpdateScrobbleCheckBox(EnableScrobbleIPodCB, EnableScrobbling, msc.EnableScrobbling)
                    EnableIPodCB.Checked = msc.Enabled
                Case MusicServicesTabEnum.iTunes
                    UpdateScrobbleCheckBox(EnableScrobbleITunesCB, EnableScrobbling, msc.EnableScrobbling)
                    EnableITunesCB.Checked = msc.Enabled
                    ' CType throws InvalidCastException if the config for this tab is not an
                    ' iTunesConfig. The same holds for each later cast to a service-specific
                    ' config.
                    Dim itc As iTunesConfig = CType(msc, iTunesConfig)
                    ' The two radio buttons are set as exact opposites, so one of them always
                    ' shows AggregateLibraries.
                    ITunesSingleLibRB.Checked = itc.AggregateLibraries
                    ITunesMultiLibRB.Checked = Not itc.AggregateLibraries
                    ITunesSyncFolderTB.Text = itc.SyncFolder
                Case MusicServicesTabEnum.LastFm
                    EnableLastFMCB.Checked = msc.Enabled
                    EnableScrobbleLastFMCB.Checked = msc.EnableScrobbling
                    Dim lfm As LastFmConfig = CType(msc, LastFmConfig)
                    ' This checkbox is set after EnableScrobbling was computed above, so the value
                    ' loaded here only affects the next call.
                    EnableLastFMScrobblingServiceCB.Checked = lfm.EnableScrobblingService
                    ' A Nothing field leaves the text box with whatever text it already had, which
                    ' may be text from an earlier load.
                    If lfm.Username IsNot Nothing Then LastFMUserNameTB.Text = lfm.Username
                    If lfm.Password IsNot Nothing Then LastFMPasswordTB.Text = lfm.Password
                    If lfm.APIKey IsNot Nothing Then LastFMAPIKeyTB.Text = lfm.APIKey
                    If lfm.APISecret IsNot Nothing Then LastFMSecretKeyTB.Text = lfm.APISecret
                    EnableLastFMRadioCB.Checked = lfm.EnableRadio
                    LastFMAssignToSourceCB.Checked = lfm.AssignToSource
                    ' The combo is rebuilt from SourceSettings in collection order, so an item's
                    ' index equals the source's index in SourceSettings. AssignedSourceID is
                    ' treated as that index.
                    LastFMSourceCB.Items.Clear()
                    For map As Integer = 0 To SourceSettings.Count - 1
                        Dim ss As SourceSettings = CType(SourceSettings(map), SourceSettings)
                        LastFMSourceCB.Items.Add(ss.Name)
                    Next
                    ' An ID outside 0 to Count-1 falls back to the first source. For example, ID 5
                    ' with three sources selects index 0.
                    If lfm.AssignedSourceID >= 0 And lfm.AssignedSourceID < LastFMSourceCB.Items.Count Then
                        LastFMSourceCB.SelectedIndex = lfm.AssignedSourceID
                    Else
                        LastFMSourceCB.SelectedIndex = 0
                    End If
                    LastFMSourceCB.Enabled = lfm.AssignToSource
                Case MusicServicesTabEnum.MyStations
                    EnableCustomINetCB.Checked = msc.Enabled
                    UpdateScrobbleCheckBox(EnableScrobbleCustomINetCB, EnableScrobbling, msc.EnableScrobbling)
                Case MusicServicesTabEnum.MP3tunes
                    EnableMP3tunesCB.Checked = msc.Enabled
                    UpdateScrobbleCheckBox(EnableScrobbleMP3tunesCB, EnableScrobbling, msc.EnableScrobbling)
                    Dim mp3 As MP3TunesConfig = CType(msc, MP3TunesConfig)
                    If mp3.Username IsNot Nothing Then MP3tunesUserNameTB.Text = mp3.Username
                    If mp3.Password IsNot Nothing Then MP3tunesPasswordTB.Text = mp3.Password
                Case MusicServicesTabEnum.RadioTime
                    EnableRadioTimeCB.Checked = msc.Enabled
                    UpdateScrobbleCheckBox(EnableScrobbleRadioTimeCB, EnableScrobbling, msc.EnableScrobbling)
                    Dim rti As RadioTimeConfig = CType(msc, RadioTimeConfig)
                    If rti.Username IsNot Nothing Then RadioTimeUserNameTB.Text = rti.Username
                    If rti.Password IsNot Nothing Then RadioTimePasswordTB.Text = rti.Password
                    If rti.ZipCode IsNot Nothing Then RadioTimeZipTB.Text = rti.ZipCode
                    If rti.Latitude IsNot Nothing Then RadioTimeLatTB.Text = rti.Latitude
                    If rti.Longitude IsNot Nothing Then RadioTimeLongTB.Text = rti.Longitude
                    ' A LocationInfo value outside these three cases leaves all three radio
                    ' buttons as they were.
                    Select Case rti.LocationInfo
                        Case RadioTimeLocationInfoEnum.AutoDetect
                            RadioTimeAutoDetectLocationRB.Checked = True
                            RadioTimeGeoLocationRB.Checked = False
                            RadioTimeZipRB.Checked = False
                        Case RadioTimeLocationInfoEnum.ByLatLong
                            RadioTimeAutoDetectLocationRB.Checked = False
                            RadioTimeGeoLocationRB.Checked = True
                            RadioTimeZipRB.Checked = False
                        Case RadioTimeLocationInfoEnum.ByZip
                            RadioTimeAutoDetectLocationRB.Checked = False
                            RadioTimeGeoLocationRB.Checked = False
                            RadioTimeZipRB.Checked = True
                    End Select
                Case MusicServicesTabEnum.SHOUTcast
                    EnableSHOUTcastCB.Checked = msc.Enabled
                    UpdateScrobbleCheckBox(EnableScrobbleSHOUTcastCB, EnableScrobbling, msc.EnableScrobbling)
                    Dim sc As SHOUTcastConfig = CType(msc, SHOUTcastConfig)
                    ' As with the location radios, an unmatched SortBy value leaves both sort
                    ' buttons unchanged.
                    Select Case sc.SortBy
                        Case SHOUTcastSortByEnum.ListenerCount
                            SHOUTcastSortyByListenerCountRB.Checked = True
                            SHOUTcastSortByNameRB.Checked = False
                        Case SHOUTcastSortByEnum.Name
                            SHOUTcastSortyByListenerCountRB.Checked = False
                            SHOUTcastSortByNameRB.Checked = True
                    End Select
                    ' The max filter rounds up and the min filters round down. A stored value
                    ' between two table entries therefore widens the filter rather than narrowing
                    ' it, and the result is used directly as the combo index.
                    SHOUTcastMaxBitrateFilterCB.SelectedIndex = LookupIndexInTable(sc.MaxBitRate, True, MaxBitRateConverterTable)
                    SHOUTcastMinBitrateFilterCB.SelectedIndex = LookupIndexInTable(sc.MinBitRate, False, MinBitRateConverterTable)
                    SHOUTcastListenerFilterCB.SelectedIndex = LookupIndexInTable(sc.MinListenerCount, False, MinListenerCountConverterTable)
                Case MusicServicesTabEnum.Windows
                    EnableWindowsCB.Checked = msc.Enabled
                    UpdateScrobbleCheckBox(EnableScrobbleWindowsCB, EnableScrobbling, msc.EnableScrobbling)
                    Dim wmc As WindowsMediaConfig = CType(msc, WindowsMediaConfig)
                    ' The playlist list is filled only while it is empty. Later visits to this tab
                    ' keep the user's current ticks and do not add duplicate entries, but
                    ' playlists added to wmc after the first fill are not shown.
                    If WindowsExcludePlaylistsCLB.Items.Count = 0 Then
                        If wmc.Playlists IsNot Nothing Then
                            For map As Integer = 0 To wmc.Playlists.Count - 1
                                Dim bFound As Boolean = False
                                If wmc.ExcludePlaylists IsNot Nothing Then
                                    For unmap As Integer = 0 To wmc.ExcludePlaylists.Count - 1
                                        ' Object.Equals compares by value for strings, so a
                                        ' playlist is ticked when an equal entry exists in
                                        ' ExcludePlaylists. This costs one scan of the exclude
                                        ' list per playlist.
                                        If Object.Equals(wmc.ExcludePlaylists(unmap), wmc.Playlists(map)) Then
                                            bFound = True
                                            Exit For
                                        End If
                                    Next
                                    ' The second argument is the initial check state, so excluded
                                    ' playlists appear ticked.
                                    WindowsExcludePlaylistsCLB.Items.Add(wmc.Playlists(map), bFound)
                                Else
                                    ' When ExcludePlaylists is Nothing, every playlist is listed
                                    ' unticked.
                                    WindowsExcludePlaylistsCLB.Items.Add(wmc.Playlists(map), False)
                                End If
                            Next
                        End If
                    End If
            End Select
        End If
    End Sub
#End Region

#Region "Misc Function Methods"
    ''' <summary>
    ''' Maps Value onto an index of an ascending threshold table. It finds the first entry greater
    ''' than Value and returns that index when rounding up, or the one before it when rounding down.
    ''' With Table {32, 64, 128}, Value 50 gives 1 up and 0 down, and Value 64 gives 2 up and 1
    ''' down, because an exact match is not "less than". Values below the first entry give 0 either
    ''' way.
    ''' </summary>
    Private Function LookupIndexInTable(ByVal Value As Integer, ByVal RoundUp As Boolean, ByVal Table() As Integer) As Integer
        For ndx As Integer = 0 To Table.Length - 1
            If Value < Table(ndx) Then
                If RoundUp Or ndx = 0 Then
                    Return ndx
                Else
                    Return ndx - 1
                End If
            End If
        Next
        ' Values at or above the last entry give the last index, for example 200 gives 2 in the
        ' table above. An empty table returns -1.
        Return Table.Length - 1
    End Function
#End Region

#Region "Sources Page Methods"
    ''' <summary>
    ''' Loads the source selected in SourcesLB into the controls and shows only the panels its type
    ''' uses. For each case listed below, the code sets the visibility of all seven source panels
    ''' plus the tuner options, so nothing from the previously shown type stays visible. A source
    ''' type that is not listed leaves the panels as they were.
    ''' </summary>
    Private Sub UpdateSourcePage()
        ' Any exception ends the update where it is and is reported to the user. Panels already
        ' shown or hidden keep that state.
        Try
            ' The gain range comes from the current controller type, not from the source, so every
            ' source on one controller gets the same gain limits.
            Dim cinfo As ControllerInfo = CT.GetControllerInfo(ControllerSettings.Type)
            ' With no selection, or an index beyond SourceSettings, nothing is loaded and the
            ' previous contents stay on screen.
            If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
                Dim ss As SourceSettings = CType(SourceSettings(SourcesLB.SelectedIndex), SourceSettings)
                SourcesNameTB.Text = ss.Name
                ' If this changes the combo's index, SourcesTypeCB_SelectedIndexChanged runs. It
                ' writes the same type back and calls this method again before this pass
                ' continues.
                SourcesTypeCB.SelectedValue = CInt(ss.Type)
                ' Equal min and max means the gain is not adjustable, so the panel is hidden and
                ' the stored gain is not shown.
                If cinfo.SourceGainRange.MinValue <> cinfo.SourceGainRange.MaxValue Then
                    SourceGainTB.Minimum = cinfo.SourceGainRange.MinValue
                    SourceGainTB.Maximum = cinfo.SourceGainRange.MaxValue
                    SourceGainTB.SmallChange = cinfo.SourceGainRange.StepValue
                    ' Minimum and Maximum are set before Value so that Value is checked against
                    ' the new range. A stored gain outside the range makes TrackBar throw
                    ' ArgumentOutOfRangeException, which ends this pass in the Catch.
                    SourceGainTB.Value = ss.SourceInputGain
                    SourceGainValueLbl.Text = "(" & ss.SourceInputGain & ")"
                    ShowPanel(SourceGainPnl)
                Else
                    HidePanel(SourceGainPnl)
                End If
                Select Case ss.Type
                    Case SourceTypeEnum.BarixEstreamerPlayer
                        SourcesBarixTB.Text = ss.SerialPortIPAddress
                        HidePanel(SourcesAudioPnl)
                        ShowPanel(SourcesBarixAudioPnl)
                        HidePanel(SourcesNuvoTunerIDPnl)
                        HidePanel(SourcesSerialPnl)
                        HidePanel(SpeakerConfigurationPnl)
                        HidePanel(OnkyoPnl)
                        HidePanel(WebSourcesPnl)
                        HideTunerTypeOptions()
                    Case SourceTypeEnum.None
                        HidePanel(SourcesAudioPnl)
                        HidePanel(SourcesBarixAudioPnl)
                        HidePanel(SourcesNuvoTunerIDPnl)
                        HidePanel(SourcesSerialPnl)
                        HidePanel(SpeakerConfigurationPnl)
                        HidePanel(OnkyoPnl)
                        HidePanel(WebSourcesPnl)
                        HideTunerTypeOptions()
                    Case SourceTypeEnum.NuvoAMFMTuner, SourceTypeEnum.NuvoXMTuner, SourceTypeEnum.NuvoAMFM_T2SR, SourceTypeEnum.NuvoSirius_T2SR, SourceTypeEnum.NuvoT2DAB
                        HidePanel(SourcesAudioPnl)
                        HidePanel(SpeakerConfigurationPnl)
                        HidePanel(SourcesBarixAudioPnl)
                        HidePanel(OnkyoPnl)
                        HidePanel(WebSourcesPnl)
                        ShowPanel(SourcesNuvoTunerIDPnl)
                        ' The comparison is case-insensitive against "0". Any other TunerID,
                        ' including Nothing, selects tuner B and hides the serial settings.
                        If String.Compare(ss.TunerID, "0", True) = 0 Then
                            ' Setting tuner A raises SourcesNuvoTunerARB_CheckedChanged, which
                            ' stores "0" and calls this method again.
                            SourcesNuvoTunerARB.Checked = True
                            SourcesNuvoTunerBRB.Checked = False
                            ShowPanel(SourcesSerialPnl)
                            ' Only tuner A shows the serial panel. Its fields are loaded here, and
                            ' each assignment can trigger its own change handler, which writes the
                            ' same value back.
                            SourcesBarixPortTB.Text = ss.SerialPortIPAddress
                            ' NumericUpDown throws ArgumentOutOfRangeException if SerialPortNumber
                            ' lies outside its Minimum and Maximum, and the Catch then reports it.
                            SourcesCOMPortUDC.Value = ss.SerialPortNumber
                            If ss.CommType = CommunicationTypeEnum.BarixSerialServer Then
                                SourcesBarixPortRB.Checked = True
                                SourcesCOMPortRB.Checked = False
                            Else
                                SourcesBarixPortRB.Checked = False
                                SourcesCOMPortRB.Checked = True
                            End If
                        Else
                            SourcesNuvoTunerARB.Checked = False
                            SourcesNuvoTunerBRB.Checked = True
                            HidePanel(SourcesSerialPnl)
                        End If
                        ' The Nuvo tuner types and the serial tuner types below pass their stored
                        ' band flags, so the band panels depend on the source type rather than on
                        ' the controller.
                        ShowTunerTypeOptions(ss.Type, ss.EnableDAB, ss.EnableSirius, ss.EnableXM)
                    Case SourceTypeEnum.ArcamT32, SourceTypeEnum.Cambridge650T, SourceTypeEnum.Onkyo_T4555_Tuner
                        SourcesBarixPortTB.Text = ss.SerialPortIPAddress
                        SourcesCOMPortUDC.Value = ss.SerialPortNumber
                        If ss.CommType = CommunicationTypeEnum.BarixSerialServer Then
                            SourcesBarixPortRB.Checked = True
                            SourcesCOMPortRB.Checked = False
                        Else
                            SourcesBarixPortRB.Checked = False
                            SourcesCOMPortRB.Checked = True
                        End If
                        ' OnkyoPnl applies only to the Onkyo tuner within this shared Arcam,
                        ' Cambridge and Onkyo branch.
                        If ss.Type = SourceTypeEnum.Onkyo_T4555_Tuner Then
                            ShowPanel(OnkyoPnl)
                            If ss.OnkyoReceiver Then
                                OnkyoReceiverRB.Checked = True
                            Else
                                OnkyoTunerRB.Checked = True
                            End If
                        Else
                            HidePanel(OnkyoPnl)
                        End If
                        ShowPanel(SourcesSerialPnl)
                        ShowTunerTypeOptions(ss.Type, ss.EnableDAB, ss.EnableSirius, ss.EnableXM)
                        HidePanel(SourcesAudioPnl)
                        HidePanel(SourcesBarixAudioPnl)
                        HidePanel(SpeakerConfigurationPnl)
                        HidePanel(SourcesNuvoTunerIDPnl)
                        HidePanel(WebSourcesPnl)
                    Case SourceTypeEnum.Analog, SourceTypeEnum.SPDIF, SourceTypeEnum.OpticalDrive
                        HidePanel(SourcesAudioPnl)
                        HidePanel(SpeakerConfigurationPnl)
                        HidePanel(SourcesBarixAudioPnl)
                        HidePanel(SourcesNuvoTunerIDPnl)
                        HidePanel(SourcesSerialPnl)
                        HidePanel(OnkyoPnl)
                        HidePanel(WebSourcesPnl)
                        HideTunerTypeOptions()
                    Case SourceTypeEnum.iPod
                        HidePanel(SourcesAudioPnl)
                        HidePanel(SpeakerConfigurationPnl)
                        HidePanel(SourcesBarixAudioPnl)
                        HidePanel(SourcesNuvoTunerIDPnl)
                        HidePanel(SourcesSerialPnl)
                        HidePanel(OnkyoPnl)
                        HidePanel(WebSourcesPnl)
                        HideTunerTypeOptions()
                    Case SourceTypeEnum.WindowsMediaPlayer
                        ' An empty sound device is filled with the first item in SourcesAudioCB
                        ' and stored in ss. Just viewing the source therefore sets a device, and
                        ' the combo needs at least one item for index 0.
                        If String.IsNullOrEmpty(ss.SoundDevice) Then
                            SourcesAudioCB.SelectedIndex = 0
                            ss.SoundDevice = CStr(SourcesAudioCB.SelectedItem)
                        Else
                            SourcesAudioCB.SelectedItem = ss.SoundDevice
                        End If
                        ' This assignment can fire SourcesAudioSpeakersCB_SelectedIndexChanged,
                        ' which stores Speakers again and applies the same show or hide rule as
                        ' the lines below.
                        SourcesAudioSpeakersCB.SelectedValue = CInt(ss.Speakers)
                        ' Speaker configuration is hidden on LanraLor controllers and for speaker
                        ' values below Speakers_1_And_2. SourcesAudioSpeakersCB_SelectedIndexChanged
                        ' repeats this rule, and the two must agree.
                        If IsLanraLorHardware() Or CType(ss.Speakers, Integer) < SoundDeviceSpeakersEnum.Speakers_1_And_2 Then
                            HidePanel(SpeakerConfigurationPnl)
                        Else
                            ShowPanel(SpeakerConfigurationPnl)
                        End If

                        ShowPanel(SourcesAudioPnl)
                        HidePanel(SourcesBarixAudioPnl)
                        HidePanel(SourcesNuvoTunerIDPnl)
                        HidePanel(SourcesSerialPnl)
                        HidePanel(OnkyoPnl)
                        HidePanel(WebSourcesPnl)
                        HideTunerTypeOptions()
                    Case SourceTypeEnum.BrowserSource
                        ' As with the sound device, an empty device name takes the first item in
                        ' WebSourcesDeviceCB and is written into ss.
                        ShowPanel(WebSourcesPnl)
                        If String.IsNullOrEmpty(ss.BrowseControlledDeviceName) Then
                            WebSourcesDeviceCB.SelectedIndex = 0
                            ss.BrowseControlledDeviceName = CStr(WebSourcesDeviceCB.SelectedItem)
                        Else
                            WebSourcesDeviceCB.SelectedItem = ss.BrowseControlledDeviceName
                        End If
                        ' Both lists are cleared first. Clearing also resets
                        ' WebSourcesStartPageCB.SelectedIndex to -1, which the check below relies
                        ' on. If no device matches by name, both lists stay empty.
                        WebSourcesOptionsLB.Items.Clear()
                        WebSourcesStartPageCB.Items.Clear()
                        For Each wbcd As BrowserDeviceInfo In BrowserControlledDevices
                            ' Device names are matched case-insensitively. If more than one device
                            ' matches, the lists hold the entries of all of them in turn.
                            If String.Compare(wbcd.Name, ss.BrowseControlledDeviceName, True) = 0 Then
                                For Each BDDO As BrowserDeviceDisplayOption In wbcd.DisplayOptions
                                    WebSourcesOptionsLB.Items.Add(BDDO.ScreenInfoFriendlyName)
                                Next
                                For nx As Integer = 0 To wbcd.DisplayPages.Count - 1
                                    WebSourcesStartPageCB.Items.Add(wbcd.DisplayPages(nx))
                                    ' The start page is matched with =, so the stored page must
                                    ' equal a listed page exactly to be selected.
                                    If wbcd.DisplayPages(nx) = ss.BrowseControlledStartPage Then
                                        WebSourcesStartPageCB.SelectedIndex = nx
                                    End If
                                Next
                                ' With no stored page matched, the first page is selected. A
                                ' matching device that lists no pages makes this assignment throw,
                                ' and the Catch then reports it.
                                If WebSourcesStartPageCB.SelectedIndex = -1 Then
                                    WebSourcesStartPageCB.SelectedIndex = 0
                                End If
                            End If
                        Next
                        HidePanel(SourcesAudioPnl)
                        HidePanel(SpeakerConfigurationPnl)
                        HidePanel(SourcesBarixAudioPnl)
                        HidePanel(SourcesNuvoTunerIDPnl)
                        HidePanel(SourcesSerialPnl)
                        HidePanel(OnkyoPnl)
                        HideTunerTypeOptions()
                End Select
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("The selected source could not be fully loaded: " & ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' True only for the LanraLor HD and STB controller types. The speaker configuration panel is
    ''' always hidden for these.
    ''' </summary>
    Private Function IsLanraLorHardware() As Boolean
        If ControllerSettings.Type = ControllerTypeEnum.LanraLor_HD Or ControllerSettings.Type = ControllerTypeEnum.LanraLor_STB Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows each band's enable checkbox only when the band appears in the mask from
    ''' CT.GetTunersSupported and its optional flag is set in the mask from CT.GetTunerCapabilities.
    ''' The checkbox is loaded from the stored flag only when it is shown. For example, with DAB in
    ''' the mask and DABOptional set, only the DAB panel appears, with EnableDABCB showing
    ''' EnableDAB.
    ''' </summary>
    Private Sub ShowTunerTypeOptions(ByVal TunerSourceType As SourceTypeEnum, ByVal EnableDAB As Boolean, ByVal EnableSirius As Boolean, ByVal EnableXM As Boolean)
        Dim tcs As TunerCapabilitiesEnum = CT.GetTunerCapabilities(TunerSourceType)
        Dim mtst As MediaItemTypeEnum = CT.GetTunersSupported(TunerSourceType)
        ' The masked value is compared against Unknown, which plays the role of the empty mask
        ' here.
        If (mtst And MediaItemTypeEnum.DAB) <> MediaItemTypeEnum.Unknown Then
            If (tcs And TunerCapabilitiesEnum.DABOptional) <> 0 Then
                EnableDABCB.Checked = EnableDAB
                EnableDABPnl.Visible = True
            Else
                EnableDABPnl.Visible = False
            End If
        Else
            EnableDABPnl.Visible = False
        End If
        ' A band that is supported but not marked optional is hidden rather than shown as a fixed
        ' setting.
        If (mtst And (MediaItemTypeEnum.XM Or MediaItemTypeEnum.Sirius)) <> MediaItemTypeEnum.Unknown Then
            If (tcs And TunerCapabilitiesEnum.SiriusOptional) <> 0 Then
                EnableSiriusCB.Checked = EnableSirius
                EnableSiriusPnl.Visible = True
            Else
                EnableSiriusPnl.Visible = False
            End If
        Else
            EnableSiriusPnl.Visible = False
        End If
        ' Sirius and XM are both gated on satellite (XM or Sirius) support and then told apart by
        ' their capability flags.
        If (mtst And (MediaItemTypeEnum.XM Or MediaItemTypeEnum.Sirius)) <> MediaItemTypeEnum.Unknown Then
            If (tcs And TunerCapabilitiesEnum.XMOptional) <> 0 Then
                EnableXMCB.Checked = EnableXM
                EnableXMPnl.Visible = True
            Else
                EnableXMPnl.Visible = False
            End If
        Else
            EnableXMPnl.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Every non-tuner source type in UpdateSourcePage calls this, so band options from a tuner
    ''' source shown earlier do not stay visible.
    ''' </summary>
    Private Sub HideTunerTypeOptions()
        EnableDABPnl.Visible = False
        EnableSiriusPnl.Visible = False
        EnableXMPnl.Visible = False
    End Sub

    ''' <summary>
    ''' Choosing another source only reloads the page. No field is written here.
    ''' </summary>
    Private Sub SourcesLB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcesLB.SelectedIndexChanged
        UpdateSourcePage()
    End Sub

    ''' <summary>
    ''' Writes each edit straight into the selected entry. It also fires when UpdateSourcePage loads
    ''' the name, which writes the same name back.
    ''' </summary>
    Private Sub SourcesNameTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcesNameTB.TextChanged
        If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
            Dim ss As SourceSettings = CType(SourceSettings(SourcesLB.SelectedIndex), SourceSettings)
            ss.Name = SourcesNameTB.Text
        End If
    End Sub

    ''' <summary>
    ''' The type is stored before the page is rebuilt, so UpdateSourcePage picks panels for the new
    ''' type.
    ''' </summary>
    Private Sub SourcesTypeCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcesTypeCB.SelectedIndexChanged
        If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
            Dim ss As SourceSettings = CType(SourceSettings(SourcesLB.SelectedIndex), SourceSettings)
            ss.Type = CType(SourcesTypeCB.SelectedValue, SourceTypeEnum)
            UpdateSourcePage()
        End If
    End Sub

    ''' <summary>
    ''' SelectedItem is converted with CStr, so a cleared selection stores Nothing as the device.
    ''' </summary>
    Private Sub SourcesAudioCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcesAudioCB.SelectedIndexChanged
        If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
            Dim ss As SourceSettings = CType(SourceSettings(SourcesLB.SelectedIndex), SourceSettings)
            ss.SoundDevice = CStr(SourcesAudioCB.SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' Stores the speaker layout and repeats the panel rule from the WindowsMediaPlayer branch of
    ''' UpdateSourcePage. If one of the two places changes, the other must change to match.
    ''' </summary>
    Private Sub SourcesAudioSpeakersCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcesAudioSpeakersCB.SelectedIndexChanged
        If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
            Dim ss As SourceSettings = CType(SourceSettings(SourcesLB.SelectedIndex), SourceSettings)
            ss.Speakers = CType(SourcesAudioSpeakersCB.SelectedValue, SoundDeviceSpeakersEnum)
            ' The combo's SelectedValue is compared directly with the enum member, so it must hold
            ' a value of that enum's numeric type.
            If IsLanraLorHardware() Or SourcesAudioSpeakersCB.SelectedValue < SoundDeviceSpeakersEnum.Speakers_1_And_2 Then
                HidePanel(SpeakerConfigurationPnl)
            Else
                ShowPanel(SpeakerConfigurationPnl)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the handler of the button being checked acts, because the other button's unchecking
    ''' also raises CheckedChanged. The page is rebuilt so the serial panel follows tuner A.
    ''' </summary>
    Private Sub SourcesNuvoTunerARB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcesNuvoTunerARB.CheckedChanged
        If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
            If SourcesNuvoTunerARB.Checked Then
                Dim ss As SourceSettings = CType(SourceSettings(SourcesLB.SelectedIndex), SourceSettings)
                ss.TunerID = "0"
                UpdateSourcePage()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the tuner A handler. It stores "1" and rebuilds the page, which hides the serial
    ''' panel.
    ''' </summary>
    Private Sub SourcesNuvoTunerBRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcesNuvoTunerBRB.CheckedChanged
        If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
            If SourcesNuvoTunerBRB.Checked Then
                Dim ss As SourceSettings = CType(SourceSettings(SourcesLB.SelectedIndex), SourceSettings)
                ss.TunerID = "1"
                UpdateSourcePage()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The two comm-type buttons are kept exclusive in code. Checking one clears the other, and the
    ''' cleared button's own handler does nothing because it is no longer checked.
    ''' </summary>
    Private Sub SourcesCOMPortRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcesCOMPortRB.CheckedChanged
        If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
            If SourcesCOMPortRB.Checked Then
                Dim ss As SourceSettings = CType(SourceSettings(SourcesLB.SelectedIndex), SourceSettings)
                ss.CommType = CommunicationTypeEnum.CommPort
                SourcesBarixPortRB.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the COM port handler. It stores BarixSerialServer, the only comm type
    ''' UpdateSourcePage treats as the Barix option.
    ''' </summary>
    Private Sub SourcesBarixPortRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcesBarixPortRB.CheckedChanged
        If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
            If SourcesBarixPortRB.Checked Then
                Dim ss As SourceSettings = CType(SourceSettings(SourcesLB.SelectedIndex), SourceSettings)
                ss.CommType = CommunicationTypeEnum.BarixSerialServer
                SourcesCOMPortRB.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' NumericUpDown.Value is a Decimal, and CInt converts it to the stored port number.
    ''' </summary>
    Private Sub SourcesCOMPortUDC_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcesCOMPortUDC.ValueChanged
        If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
            Dim ss As SourceSettings = CType(SourceSettings(SourcesLB.SelectedIndex), SourceSettings)
            ss.SerialPortNumber = CInt(SourcesCOMPortUDC.Value)
        End If
    End Sub

#End Region

#Region "Zones Page Methods"

    ''' <summary>
    ''' The zone handlers all use the same guard, so edits made while ZonesLB has no valid selection
    ''' are dropped.
    ''' </summary>
    Private Sub ZoneNameTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoneNameTB.TextChanged
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim zs As ZoneSettings = CType(ZoneSettings(ZonesLB.SelectedIndex), ZoneSettings)
            zs.Name = ZoneNameTB.Text
        End If
    End Sub

    Private Sub ZoneLoudnessCB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoneLoudnessCB.CheckedChanged
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim zs As ZoneSettings = CType(ZoneSettings(ZonesLB.SelectedIndex), ZoneSettings)
            zs.Loudness = ZoneLoudnessCB.Checked
        End If
    End Sub

    ''' <summary>
    ''' TrackBar raises Scroll only for user moves, not when Value is set in code. The stored
    ''' balance and its label therefore change only on user input, for example a move to -3 shows
    ''' "(-3)".
    ''' </summary>
    Private Sub BalanceTB_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BalanceTB.Scroll
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim zs As ZoneSettings = CType(ZoneSettings(ZonesLB.SelectedIndex), ZoneSettings)
            zs.Balance = BalanceTB.Value
            BalanceValueLbl.Text = "(" & BalanceTB.Value & ")"
        End If
    End Sub

    Private Sub BassTB_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BassTB.Scroll
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim zs As ZoneSettings = CType(ZoneSettings(ZonesLB.SelectedIndex), ZoneSettings)
            zs.Bass = BassTB.Value
            BassValueLbl.Text = "(" & BassTB.Value & ")"
        End If
    End Sub

    Private Sub TrebleTB_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrebleTB.Scroll
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim zs As ZoneSettings = CType(ZoneSettings(ZonesLB.SelectedIndex), ZoneSettings)
            zs.Treble = TrebleTB.Value
            TrebleValueLbl.Text = "(" & TrebleTB.Value & ")"
        End If
    End Sub

    ''' <summary>
    ''' Selecting a zone hands off to UpdateZonePage and writes nothing.
    ''' </summary>
    Private Sub ZonesLB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZonesLB.SelectedIndexChanged
        UpdateZonePage()
    End Sub

    ''' <summary>
    ''' The hide checkbox maps to the zone's Unused field.
    ''' </summary>
    Private Sub ZoneHideCB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoneHideCB.CheckedChanged
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim zs As ZoneSettings = CType(ZoneSettings(ZonesLB.SelectedIndex), ZoneSettings)
            zs.Unused = ZoneHideCB.Checked
        End If
    End Sub


#End Region

#Region "License Page Methods"
    ''' <summary>
    ''' Each keystroke updates LicenseSettings.SerialNumber, whether or not activation is ever run.
    ''' </summary>
    Private Sub LicenseSerialNumberTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LicenseSerialNumberTB.TextChanged
        LicenseSettings.SerialNumber = LicenseSerialNumberTB.Text
    End Sub

    ''' <summary>
    ''' Activation result, fresh license settings and a page refresh are handled in that order. The
    ''' error text is written after UpdateLicensePage, so it is the last text this handler puts into
    ''' LicenseStatusLbl.
    ''' </summary>
    Private Sub LicenseActivateBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LicenseActivateBtn.Click
        Dim err As ActivationErrorEnum = CT.ActivateLicense(LicenseSerialNumberTB.Text)
        LicenseSettings = CT.GetLicenseSettings()
        UpdateLicensePage()
        If err <> ActivationErrorEnum.ActivationOK Then
            DisplayActivationError(err)
        End If
    End Sub
    ''' <summary>
    ''' Turns an activation result into text in LicenseStatusLbl. Both the activate and deactivate
    ''' handlers call it only for results other than ActivationOK.
    ''' </summary>
    Public Sub DisplayActivationError(ByVal err As ActivationErrorEnum)
        Select Case err
            Case ActivationErrorEnum.InvalidSerialNumber
                LicenseStatusLbl.Text = "The serial number is not valid"
            Case ActivationErrorEnum.ActivationServerUnavailable
                LicenseStatusLbl.Text = "The activation server is currently not available.  Try again later."
            Case ActivationErrorEnum.ActivationCountExceeded
                LicenseStatusLbl.Text = "This serial number has already been activated"
            ' Unlisted codes show the enum's number, for example a value of 7 shows "Unknown
            ' activation error (7)". ActivationOK would also land here if it were passed in.
            Case Else
                LicenseStatusLbl.Text = "Unknown activation error (" & err & ")"
        End Select
    End Sub


    ''' <summary>
    ''' Same sequence as activation: call, reload LicenseSettings, refresh, then report any error so
    ''' it is not overwritten by the refresh.
    ''' </summary>
    Private Sub LicenseDeactivateBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LicenseDeactivateBtn.Click
        Dim err As ActivationErrorEnum = CT.DeActivateLicense(LicenseSerialNumberTB.Text)
        LicenseSettings = CT.GetLicenseSettings()
        UpdateLicensePage()
        If err <> ActivationErrorEnum.ActivationOK Then
            DisplayActivationError(err)
        End If
    End Sub

#End Region

#Region "Zones Page Methods"

    ''' <summary>
    ''' These volume handlers use the same ZonesLB guard as the zone handlers above.
    ''' </summary>
    Private Sub ZoneResetVolumeCB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoneResetVolumeCB.CheckedChanged
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim zs As ZoneSettings = CType(ZoneSettings(ZonesLB.SelectedIndex), ZoneSettings)
            zs.VolumeReset = ZoneResetVolumeCB.Checked
        End If
    End Sub


    ''' <summary>
    ''' CInt converts each NumericUpDown Decimal value to the integer volume stored on the zone.
    ''' </summary>
    Private Sub ZonePageVolumeUDC_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZonePageVolumeUDC.ValueChanged
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim zs As ZoneSettings = CType(ZoneSettings(ZonesLB.SelectedIndex), ZoneSettings)
            zs.PageVolume = CInt(ZonePageVolumeUDC.Value)
        End If
    End Sub

    Private Sub ZonePowerOnVolumeUDC_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZonePowerOnVolumeUDC.ValueChanged
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim zs As ZoneSettings = CType(ZoneSettings(ZonesLB.SelectedIndex), ZoneSettings)
            zs.PowerOnVolume = CInt(ZonePowerOnVolumeUDC.Value)
        End If
    End Sub


    Private Sub ZoneMaxVolumeUDC_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoneMaxVolumeUDC.ValueChanged
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim zs As ZoneSettings = CType(ZoneSettings(ZonesLB.SelectedIndex), ZoneSettings)
            zs.MaxVolume = CInt(ZoneMaxVolumeUDC.Value)
        End If
    End Sub

#End Region

End Class
