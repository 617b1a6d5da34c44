' Event handlers for the music services, zone and web source pages of the ValroRio form, written
' so that each control change goes straight into the live settings objects rather than into a
' separate save step. Each music service handler first requires MusicServicesSettings to be set,
' so events raised before settings exist change nothing. It then fetches one service's
' configuration through GetMusicServiceConfig and casts it to that service's type. The verify
' buttons send the current text box values to CT.VerifyMusicServiceCredentials and report the
' result in a message box. The zone and web source handlers write into the ZoneSettings and
' SourceSettings entries picked by list selections, and ListItem pairs a name with an integer
' index.
Option Explicit On
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports Remote

Partial Public Class ValroRio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Passed to GetMusicServiceConfig to choose which service's configuration to return; the
    ''' members take the default values 0 to 7 in declared order, so reordering them changes the
    ''' number each name passes.
    ''' </summary>
    Private Enum MusicServicesTabEnum
        iPod
        iTunes
        MP3tunes
        MyStations
        RadioTime
        SHOUTcast
        Windows
        lastFM
    End Enum


    ''' <summary>
    ''' TextChanged fires on every edit, so the stored API key always matches the text box. CType
    ''' throws InvalidCastException if the returned configuration is not a LastFmConfig.
    ''' </summary>
    Private Sub LastFMAPIKeyTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LastFMAPIKeyTB.TextChanged
        If Not MusicServicesSettings Is Nothing Then
            ' GetMusicServiceConfig can return Nothing, as the check below allows; in that case
            ' the change is dropped without any message.
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.lastFM)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.LastFmConfig)
                    .APIKey = LastFMAPIKeyTB.Text
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same fetch-check-cast pattern as the API key handler; the check box state is copied as is,
    ''' so toggling twice leaves the original value.
    ''' </summary>
    Private Sub EnableLastFMScrobblingServiceCB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableLastFMScrobblingServiceCB.CheckedChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.lastFM)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.LastFmConfig)
                    .EnableScrobblingService = EnableLastFMScrobblingServiceCB.Checked
                End With
            End If
        End If
    End Sub

    Private Sub EnableLastFMRadioCB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableLastFMRadioCB.CheckedChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.lastFM)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.LastFmConfig)
                    .EnableRadio = EnableLastFMRadioCB.Checked
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' The MP3tunes user name and password are copied into MP3TunesConfig exactly as typed; no
    ''' trimming or validation happens here.
    ''' </summary>
    Private Sub MP3tunesUserNameTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MP3tunesUserNameTB.TextChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.MP3tunes)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.MP3TunesConfig)
                    .Username = MP3tunesUserNameTB.Text
                End With
            End If
        End If
    End Sub

    Private Sub MP3tunesPasswordTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MP3tunesPasswordTB.TextChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.MP3tunes)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.MP3TunesConfig)
                    .Password = MP3tunesPasswordTB.Text
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Verification reads the text boxes directly, not the stored configuration, so it works even
    ''' when MusicServicesSettings is Nothing; the last two arguments are passed as Nothing for this
    ''' service.
    ''' </summary>
    Private Sub MP3tunesVerifyAccountCMD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MP3tunesVerifyAccountCMD.Click
        If CT.VerifyMusicServiceCredentials(Remote.MusicServices.MusicServiceTypeEnum.MP3tunes, MP3tunesUserNameTB.Text, MP3tunesPasswordTB.Text, Nothing, Nothing) = True Then
            MessageBox.Show("Successfully verified your MP3tunes credentials", "Verify Credentials", MessageBoxButtons.OK)
        Else
            MessageBox.Show("Failed to verify your MP3tunes credentials.  Please check your username and password and try again.", "Verify Credentials", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End If
    End Sub

    ''' <summary>
    ''' RadioTime credentials follow the same pattern as MP3tunes, written into RadioTimeConfig on
    ''' each edit.
    ''' </summary>
    Private Sub RadioTimeUserNameTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioTimeUserNameTB.TextChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.RadioTime)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.RadioTimeConfig)
                    .Username = RadioTimeUserNameTB.Text
                End With
            End If
        End If
    End Sub

    Private Sub RadioTimePasswordTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioTimePasswordTB.TextChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.RadioTime)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.RadioTimeConfig)
                    .Password = RadioTimePasswordTB.Text
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the MP3tunes verify button, passing the RadioTime service type and the RadioTime
    ''' text boxes.
    ''' </summary>
    Private Sub RadioTimeVerifyAccountCMD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioTimeVerifyAccountCMD.Click
        If CT.VerifyMusicServiceCredentials(Remote.MusicServices.MusicServiceTypeEnum.RadioTime, RadioTimeUserNameTB.Text, RadioTimePasswordTB.Text, Nothing, Nothing) = True Then
            MessageBox.Show("Successfully verified your RadioTime credentials", "Verify Credentials", MessageBoxButtons.OK)
        Else
            MessageBox.Show("Failed to verify your RadioTime credentials.  Please check your username and password and try again.", "Verify Credentials", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End If
    End Sub

    ''' <summary>
    ''' The three location radio buttons share one group, and switching raises CheckedChanged on
    ''' both the old and the new button; only the newly checked one writes. For example, moving from
    ''' Zip to AutoDetect runs this handler with Checked False, which changes nothing, and the
    ''' AutoDetect handler writes AutoDetect.
    ''' </summary>
    Private Sub RadioTimeZipRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioTimeZipRB.CheckedChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.RadioTime)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.RadioTimeConfig)
                    If RadioTimeZipRB.Checked = True Then
                        .LocationInfo = MusicServices.RadioTimeLocationInfoEnum.ByZip
                    End If
                End With
            End If
        End If
    End Sub


    ''' <summary>
    ''' Writes AutoDetect only when this button becomes checked; its unchecked event is left to the
    ''' newly chosen button's handler.
    ''' </summary>
    Private Sub RadioTimeAutoDetectLocationRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioTimeAutoDetectLocationRB.CheckedChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.RadioTime)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.RadioTimeConfig)
                    If RadioTimeAutoDetectLocationRB.Checked = True Then
                        .LocationInfo = MusicServices.RadioTimeLocationInfoEnum.AutoDetect
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes ByLatLong only on becoming checked, so the final LocationInfo always reflects the
    ''' button left checked whatever order the two events arrive in.
    ''' </summary>
    Private Sub RadioTimeGeoLocationRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioTimeGeoLocationRB.CheckedChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.RadioTime)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.RadioTimeConfig)
                    If RadioTimeGeoLocationRB.Checked = True Then
                        .LocationInfo = MusicServices.RadioTimeLocationInfoEnum.ByLatLong
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' ZIP code, latitude and longitude are stored whatever LocationInfo currently is, so switching
    ''' location mode keeps previously typed values.
    ''' </summary>
    Private Sub RadioTimeZipTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioTimeZipTB.TextChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.RadioTime)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.RadioTimeConfig)
                    .ZipCode = RadioTimeZipTB.Text
                End With
            End If
        End If
    End Sub

    Private Sub RadioTimeLatTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioTimeLatTB.TextChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.RadioTime)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.RadioTimeConfig)
                    ' The text is assigned unchanged; any conversion depends on the Latitude
                    ' property's type.
                    .Latitude = RadioTimeLatTB.Text
                End With
            End If
        End If
    End Sub

    Private Sub RadioTimeLongTB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioTimeLongTB.TextChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.RadioTime)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.RadioTimeConfig)
                    ' Same as latitude: the raw text box contents go to Longitude on every edit.
                    .Longitude = RadioTimeLongTB.Text
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler covers both choices: unchecked means Name. Because of this, the other radio
    ''' button needs no handler of its own.
    ''' </summary>
    Private Sub SHOUTcastSortyByListenerCountRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SHOUTcastSortyByListenerCountRB.CheckedChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.SHOUTcast)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.SHOUTcastConfig)
                    ' Checking this button gives ListenerCount; choosing the other button unchecks
                    ' this one, which raises this handler with Checked False and gives Name.
                    If SHOUTcastSortyByListenerCountRB.Checked = True Then
                        .SortBy = MusicServices.SHOUTcastSortByEnum.ListenerCount
                    Else
                        .SortBy = MusicServices.SHOUTcastSortByEnum.Name
                    End If
                End With
            End If
        End If
    End Sub

    Private Sub SHOUTcastListenerFilterCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SHOUTcastListenerFilterCB.SelectedIndexChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.SHOUTcast)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.SHOUTcastConfig)
                    ' The combo box position is used as an index into
                    ' MinListenerCountConverterTable, so the items in SHOUTcastListenerFilterCB
                    ' must stay in the same order as the table entries.
                    .MinListenerCount = MinListenerCountConverterTable(SHOUTcastListenerFilterCB.SelectedIndex)
                End With
            End If
        End If
    End Sub

    Private Sub SHOUTcastMaxBitrateFilterCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SHOUTcastMaxBitrateFilterCB.SelectedIndexChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.SHOUTcast)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.SHOUTcastConfig)
                    ' The position in SHOUTcastMaxBitrateFilterCB indexes
                    ' MaxBitRateConverterTable, so the list order and the table order must match.
                    .MaxBitRate = MaxBitRateConverterTable(SHOUTcastMaxBitrateFilterCB.SelectedIndex)
                End With
            End If
        End If
    End Sub

    Private Sub SHOUTcastMinBitrateFilterCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SHOUTcastMinBitrateFilterCB.SelectedIndexChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.SHOUTcast)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.SHOUTcastConfig)
                    ' The position in SHOUTcastMinBitrateFilterCB indexes
                    ' MinBitRateConverterTable; no check here keeps the minimum below the maximum.
                    .MinBitRate = MinBitRateConverterTable(SHOUTcastMinBitrateFilterCB.SelectedIndex)
                End With
            End If
        End If
    End Sub


    ''' <summary>
    ''' ItemCheck fires before the item's state changes, so e.NewValue, not the list's current
    ''' state, gives the state being set. List positions are taken to line up with the entries of
    ''' .Playlists.
    ''' </summary>
    Private Sub WindowsExcludePlaylistsCLB_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles WindowsExcludePlaylistsCLB.ItemCheck
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.Windows)
            If Not MSconfigBase Is Nothing Then
                With CType(MSconfigBase, Remote.MusicServices.WindowsMediaConfig)
                    ' Indexes outside Playlists are ignored, so list items with no matching
                    ' playlist change nothing.
                    If e.Index >= 0 And (e.Index < .Playlists.Count) Then
                        ' e.NewValue is a CheckState converted to Boolean: Unchecked is False,
                        ' while Checked and Indeterminate are both True and both exclude the
                        ' playlist.
                        If e.NewValue Then
                            If .ExcludePlaylists Is Nothing Then
                                ' The exclude list is created on first use, so a configuration
                                ' that arrived without one still accepts exclusions.
                                .ExcludePlaylists = New ArrayList
                            End If
                            ' The Contains guard prevents duplicates. For example, checking item 2
                            ' twice adds Playlists(2) only once.
                            If Not .ExcludePlaylists.Contains(.Playlists.Item(e.Index)) Then
                                .ExcludePlaylists.Add(.Playlists.Item(e.Index))
                            End If
                        Else
                            If .ExcludePlaylists Is Nothing Then
                                ' Unchecking also creates an empty list when none exists, so after
                                ' any item change ExcludePlaylists is no longer Nothing.
                                .ExcludePlaylists = New ArrayList
                            End If
                            If .ExcludePlaylists.Contains(.Playlists.Item(e.Index)) Then
                                ' Removes the playlist so it is no longer excluded; the Contains
                                ' guard limits the call to playlists actually present.
                                .ExcludePlaylists.Remove(.Playlists.Item(e.Index))
                            End If
                        End If
                    End If
                End With
            End If
        End If
    End Sub


    Private Sub LastFMAssignToSourceCB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LastFMAssignToSourceCB.CheckedChanged
        If Not MusicServicesSettings Is Nothing Then
            ' The result is assigned straight to a LastFmConfig variable without CType, which
            ' relies on implicit narrowing conversion.
            Dim MSconfigBase As Remote.MusicServices.LastFmConfig = GetMusicServiceConfig(MusicServicesTabEnum.lastFM)
            If Not MSconfigBase Is Nothing Then
                MSconfigBase.AssignToSource = LastFMAssignToSourceCB.Checked
                ' The source picker is enabled only while assignment is on, so its enabled state
                ' follows the stored AssignToSource flag.
                LastFMSourceCB.Enabled = LastFMAssignToSourceCB.Checked
            End If
        End If
    End Sub

    Private Sub LastFMSourceCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LastFMSourceCB.SelectedIndexChanged
        If Not MusicServicesSettings Is Nothing Then
            Dim MSconfigBase As Remote.MusicServices.LastFmConfig = GetMusicServiceConfig(MusicServicesTabEnum.lastFM)
            If Not MSconfigBase Is Nothing Then
                ' The list position itself is stored as AssignedSourceID, so source IDs equal
                ' positions in LastFMSourceCB; a position of -1 with no selection is stored as is.
                MSconfigBase.AssignedSourceID = LastFMSourceCB.SelectedIndex
            End If
        End If
    End Sub

    Private Sub AdvZoneSettingsCMD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvZoneSettingsCMD.Click
        ' With no zone selected, SelectedIndex is -1 and nothing happens.
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            Dim ZoneInfo As Remote.ZoneSettings = ZoneSettings(ZonesLB.SelectedIndex)
            Dim AdvZoneSettings As AdvZoneSettings
            ' The dialog gets the zone's settings and the controller's volume range, and its
            ' bitwise events are preset from the zone before it is shown.
            AdvZoneSettings = New AdvZoneSettings(ZoneSettings(ZonesLB.SelectedIndex), ControllerSettings.VolumeRange)
            AdvZoneSettings.BitwiseEvents = ZoneInfo.BitwiseEvents
            If AdvZoneSettings.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The changed flag is set on every OK, even if the user edited nothing; Cancel
                ' leaves the zone untouched.
                ZoneInfo.BitwiseEventsChanged = True
                ZoneInfo.BitwiseEvents = AdvZoneSettings.GetBitwiseEvents
                ' Values are read from the dialog's controls after it closes; a form shown with
                ' ShowDialog is not disposed on close, so its controls are still readable.
                ZoneInfo.EnableFixedVolume = AdvZoneSettings.FixedVolEnableCB.Checked
                ZoneInfo.FixedVolumeLevel = AdvZoneSettings.FixedVolTB.Value
            End If
        End If
    End Sub

    Private Sub WebSourcesDeviceCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WebSourcesDeviceCB.SelectedIndexChanged
        If Not BrowserControlledDevices Is Nothing Then
            If WebSourcesDeviceCB.SelectedIndex >= 0 And WebSourcesDeviceCB.SelectedIndex < BrowserControlledDevices.Count Then
                ' Stores the chosen device name on the source selected in SourcesLB, so this
                ' handler requires a valid source selection.
                CType(SourceSettings(SourcesLB.SelectedIndex), Remote.SourceSettings).BrowseControlledDeviceName = WebSourcesDeviceCB.SelectedItem
                'change start page
                WebSourcesStartPageCB.Items.Clear()
                Dim DevicePages As Remote.BrowserDeviceInfo = BrowserControlledDevices(WebSourcesDeviceCB.SelectedIndex)
                ' Defaults to the first page when the source's stored start page is not among the
                ' device's pages. For example, pages A, B, C with B stored select index 1, while a
                ' stored D selects index 0.
                Dim FirstPageIndex As Integer = 0
                For Each Splash As Object In DevicePages.DisplayPages
                    WebSourcesStartPageCB.Items.Add(Splash)
                    ' The loop does not stop on a match, so if several pages equal the stored
                    ' start page, the last one is selected.
                    If CType(SourceSettings(SourcesLB.SelectedIndex), Remote.SourceSettings).BrowseControlledStartPage = Splash Then
                        FirstPageIndex = WebSourcesStartPageCB.Items.Count - 1
                    End If
                Next
                ' Setting SelectedIndex to 0 on an empty list would throw, so a device with no
                ' pages leaves nothing selected.
                If Not WebSourcesStartPageCB.Items.Count = 0 Then
                    ' Setting the index raises WebSourcesStartPageCB_SelectedIndexChanged, which
                    ' writes the page back, so a stored page the device does not offer is replaced
                    ' by the first page.
                    WebSourcesStartPageCB.SelectedIndex = FirstPageIndex
                End If
                'change allowed buttons
                WebSourcesOptionsLB.Items.Clear()
                ' The options list is rebuilt from the device's display options, showing only
                ' their friendly names.
                For Each DeviceDisplayOption As Remote.BrowserDeviceDisplayOption In CType(BrowserControlledDevices(WebSourcesDeviceCB.SelectedIndex), Remote.BrowserDeviceInfo).DisplayOptions
                    WebSourcesOptionsLB.Items.Add(DeviceDisplayOption.ScreenInfoFriendlyName)
                Next
            End If
        End If

    End Sub

    Private Sub WebSourcesStartPageCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WebSourcesStartPageCB.SelectedIndexChanged
        If Not BrowserControlledDevices Is Nothing Then
            ' Runs both on user selection and when the device handler sets the index, and requires
            ' a valid SourcesLB selection.
            CType(SourceSettings(SourcesLB.SelectedIndex), Remote.SourceSettings).BrowseControlledStartPage = WebSourcesStartPageCB.SelectedItem
        End If
    End Sub
End Class

''' <summary>
''' Pairs a display name with an integer index; the public fields and the properties expose the same
''' two values.
''' </summary>
Public Class ListItem
    Public _Name As String
    Public _Index As Integer

    Public Sub New(ByVal Name As String, ByVal Index As Integer)
        _Name = Name
        _Index = Index
    End Sub

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property
End Class
