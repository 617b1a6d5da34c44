' Drives the pages of a multi-page setup form. The Init methods read the capabilities that
' CT.GetControllerInfo reports for the chosen controller type. They use these to set control
' ranges, show or hide panels, and grow or trim the shared SourceSettings and ZoneSettings lists
' to the sizes the controller supports. UpdateSummaryPage then reads the same shared settings
' objects and writes a plain-text report into SummaryRTB. Order matters: InitControllerPage clamps
' ControllerSettings.LinkedUnits, InitZonesPage sizes zones from that value, and the summary
' indexes sources and zones by the model's counts. If the summary runs on lists that were never
' sized, its indexing fails and the report is left unchanged.
Imports Remote

Partial Public Class ValroRio
    Inherits Form

    ''' <summary>
    ''' Builds the report one line at a time in an ArrayList and writes it to SummaryRTB only at the
    ''' very end. If GetControllerInfo returns Nothing, or any step throws, the Catch absorbs the
    ''' exception and the text box keeps whatever it showed before. Sections appear in a fixed
    ''' order: controller, sources, zones, zone groups, music services, then advanced paging
    ''' settings.
    ''' </summary>
    Public Sub UpdateSummaryPage()
        Dim ResultsList As New ArrayList

        Try
            ResultsList.Add("Controller Configuration Information:")

            Dim controllerModel As ControllerInfo
            ' The type label comes straight from the enum, separately from the model lookup below.
            ' An unlisted type prints "Not Supported", but the rest of the report still depends on
            ' GetControllerInfo returning a model for that type.
            Select Case ControllerSettings.Type
                Case Remote.ControllerTypeEnum.LanraLorDemo
                    ResultsList.Add("Controller Type: LanraLor Demo (Simulates XLe Hardware)")
                Case Remote.ControllerTypeEnum.LanraLorXLe
                    ResultsList.Add("Controller Type: DordaLix LanraLor XLe")
                Case Remote.ControllerTypeEnum.LanraLorXLi
                    ResultsList.Add("Controller Type: DordaLix LanraLor XLi")
                Case Remote.ControllerTypeEnum.ChannelVision_ARIA
                    ResultsList.Add("Controller Type: Channel Vision ARIA")
                Case Remote.ControllerTypeEnum.MultiSource_MediaPlayer
                    ResultsList.Add("Controller Type: Multi-Source Music Player")
                Case Remote.ControllerTypeEnum.NUVO_Concerto
                    ResultsList.Add("Controller Type: Nuvo Concerto")
                Case Remote.ControllerTypeEnum.NUVO_Essentia
                    ResultsList.Add("Controller Type: Nuvo Essentia E6D (Older Model)")
                Case Remote.ControllerTypeEnum.NUVO_Essentia_E6G
                    ResultsList.Add("Controller Type: Nuvo Essentia E6G (New Model)")
                Case Remote.ControllerTypeEnum.NUVO_Grand_Concerto
                    ResultsList.Add("Controller Type: Nuvo Grand Concerto")
                Case Remote.ControllerTypeEnum.Nuvo_Simplese
                    ResultsList.Add("Controller Type: Nuvo Simplese")
                Case Remote.ControllerTypeEnum.Russound_CAA66
                    ResultsList.Add("Controller Type: Russound CAA 6.6")
                Case Remote.ControllerTypeEnum.Russound_CAM_6_6
                    ResultsList.Add("Controller Type: Russound CAM/X/T 6.6")
                Case Remote.ControllerTypeEnum.Russound_CAS44
                    ResultsList.Add("Controller Type: Russound CAS 4.4")
                Case Remote.ControllerTypeEnum.Russound_CAV_6_6
                    ResultsList.Add("Controller Type: Russound CAV 6.6")
                Case Remote.ControllerTypeEnum.Russound_ACA_E5
                    ResultsList.Add("Controller Type: Russound ACA-E5")
                Case Remote.ControllerTypeEnum.Russound_ACA_C5
                    ResultsList.Add("Controller Type: Russound MCA-C5")
                Case Else
                    ResultsList.Add("Controller Type: Not Supported")
            End Select

            ' The model gives the source and zone counts and the feature switches used for the
            ' rest of the report. When it is Nothing, SummaryRTB is never assigned, so nothing at
            ' all is shown.
            controllerModel = CT.GetControllerInfo(ControllerSettings.Type)
            If Not controllerModel Is Nothing Then
                With controllerModel

                    ' The linked-unit line is shown only for controllers that can chain units; a
                    ' model allowing just 1 unit omits the line entirely.
                    If .NumberLinkedUnitsAvailable > 1 Then
                        ResultsList.Add("Number of linked units: " & ControllerSettings.LinkedUnits)

                    End If
                    If .SerialCommunicationRequired Then
                        ' Any communication type other than CommPort is reported as a Barix serial
                        ' server.
                        If ControllerSettings.CommType = CommunicationTypeEnum.CommPort Then
                            ResultsList.Add("Serial Communication Type: PC COM: Port")
                            ResultsList.Add("PC COM: Port: " & ControllerSettings.SerialPortNumber)
                        Else
                            ResultsList.Add("Serial Communication Type: Barix Exstreamer Serial Server")
                            ResultsList.Add("Barix Exstreamer Serial Server IP Address: " & ControllerSettings.SerialPortIPAddress)
                        End If
                    End If
                    ' The adapter line appears only when the model allows the option to be chosen,
                    ' so other controllers show no adapter state even if the stored flag is set.
                    If .EnableNuvoNetAdapterSelection Then
                        If ControllerSettings.EnableNuvoNetAdapter Then
                            ResultsList.Add("NuvoNet Adapter Enabled")
                        Else
                            ResultsList.Add("NuvoNet Adapter Disabled")
                        End If
                    End If

                    'Russound Keypads
                    If .EnableUNOKeypadSelection Then
                        ' A KeypadType value other than these three adds no keypad line.
                        Select Case ControllerSettings.KeypadType
                            Case RussoundKeypadEnum.BOTH_UNO_S1_S2
                                ResultsList.Add("Russound Keypad Type: Mix of UNO-S1 and UNO-S2")
                            Case RussoundKeypadEnum.UNO_S1
                                ResultsList.Add("Russound Keypad Type: UNO S1")
                            Case RussoundKeypadEnum.UNO_S2
                                ResultsList.Add("Russound Keypad Type: UNO S2")
                        End Select
                    End If

                    If .EnableLanraLorKeypadSelection Then
                        ' Reads the title from the text box itself, not from a settings object, so
                        ' the report shows whatever is typed there at the moment.
                        ResultsList.Add("Title to display on LanraLor keypads: " & KeypadTitleTB.Text)

                    End If

                    'Sources
                    ResultsList.Add("")
                    ResultsList.Add("Source Configuration Information:")
                    ' The loop bound is the model's source count, not SourceSettings.Count.
                    ' InitSourcesPage must already have sized the list to that count; otherwise
                    ' Item throws, and the whole summary is abandoned by the Catch.
                    For Cnt As Integer = 0 To controllerModel.NumberSources - 1
                        Dim tmpSource As SourceSettings
                        tmpSource = SourceSettings.Item(Cnt)
                        ' A source type with no Case here adds no line, so the numbered lines can
                        ' skip a number. Numbering is 1-based: index 0 prints as "Source1".
                        Select Case tmpSource.Type
                            Case SourceTypeEnum.BarixEstreamerPlayer
                                ResultsList.Add("Source" & Cnt + 1 & ": Name=" & tmpSource.Name & ", Type=Barix Exstreamer, IP Address=" & tmpSource.SerialPortIPAddress)

                            Case SourceTypeEnum.None
                                ResultsList.Add("Source" & Cnt + 1 & ": Name=" & tmpSource.Name & ", Type=No Source Available")

                            ' These three receiver types share one format: a model label, then a
                            ' list of tuner bands, then the connection details. For example, with
                            ' DAB and Sirius enabled and XM disabled, the band text is "AM/FM
                            ' Tuner, DAB Tuner, Sirius Tuner".
                            Case SourceTypeEnum.ArcamT32, SourceTypeEnum.Onkyo_T4555_Tuner, SourceTypeEnum.Cambridge650T
                                ' The outer Case admits only these three types, and each of them
                                ' sets a label in the inner Select.
                                Dim sourceDesc As String = Nothing
                                Select Case tmpSource.Type
                                    Case SourceTypeEnum.ArcamT32
                                        sourceDesc = ", Type=Arcam T32 "
                                    Case SourceTypeEnum.Cambridge650T
                                        sourceDesc = ", Type=Cambridge Audio 650T "
                                    Case SourceTypeEnum.Onkyo_T4555_Tuner
                                        ' For this type the OnkyoReceiver flag changes only the
                                        ' label, not the bands or connection details.
                                        If tmpSource.OnkyoReceiver Then
                                            sourceDesc = ", Type=Onkyo Receiver "
                                        Else
                                            sourceDesc = ", Type=Onkyo Tuner "
                                        End If
                                End Select
                                Dim tunerDesc As String = "AM/FM Tuner"
                                If tmpSource.EnableDAB Then tunerDesc &= ", DAB Tuner"
                                If tmpSource.EnableXM Then tunerDesc &= ", XM Tuner"
                                If tmpSource.EnableSirius Then tunerDesc &= ", Sirius Tuner"
                                ' Any CommType other than CommPort is shown with the IP address
                                ' rather than a port number.
                                If tmpSource.CommType = CommunicationTypeEnum.CommPort Then
                                    ResultsList.Add("Source" & Cnt + 1 & ": Name=" & tmpSource.Name & sourceDesc & tunerDesc & ", PC COM: Port=" & tmpSource.SerialPortNumber)
                                Else
                                    ResultsList.Add("Source" & Cnt + 1 & ": Name=" & tmpSource.Name & sourceDesc & tunerDesc & ", Barix Exstreamer Serial Server IP Address=" & tmpSource.SerialPortIPAddress)
                                End If

                            Case SourceTypeEnum.NuvoAMFMTuner, SourceTypeEnum.NuvoAMFM_T2SR, SourceTypeEnum.NuvoXMTuner, SourceTypeEnum.NuvoSirius_T2SR, SourceTypeEnum.NuvoT2DAB
                                Dim tunerDesc As String
                                Select Case tmpSource.Type
                                    ' NuvoXMTuner is not in this list, so it falls to Case Else
                                    ' and is always described as "XM Tuner", whatever its DAB or
                                    ' Sirius flags.
                                    Case SourceTypeEnum.NuvoAMFMTuner, SourceTypeEnum.NuvoAMFM_T2SR, SourceTypeEnum.NuvoSirius_T2SR, SourceTypeEnum.NuvoT2DAB
                                        tunerDesc = "AM/FM Tuner"
                                        If tmpSource.EnableDAB Then tunerDesc &= ", DAB Tuner"
                                        If tmpSource.EnableSirius Then tunerDesc &= ", Sirius Tuner"
                                    Case Else
                                        tunerDesc = "XM Tuner"
                                End Select
                                ' The comparison ignores case, so a TunerID of "a" or "A" gets
                                ' connection details. Any other ID, such as "B", ends the line
                                ' after the tuner type.
                                If String.Compare(tmpSource.TunerID, "A", True) = 0 Then
                                    If tmpSource.CommType = CommunicationTypeEnum.CommPort Then
                                        ResultsList.Add("Source" & Cnt + 1 & ": Name=" & tmpSource.Name & ", Tuner ID=" & tmpSource.TunerID & ", Type=Nuvo " & tunerDesc & ", PC COM: Port=" & tmpSource.SerialPortNumber)
                                    Else
                                        ResultsList.Add("Source" & Cnt + 1 & ": Name=" & tmpSource.Name & ", Tuner ID=" & tmpSource.TunerID & ", Type=Nuvo " & tunerDesc & ", Barix Exstreamer Serial Server IP Address=" & tmpSource.SerialPortIPAddress)
                                    End If
                                Else
                                    ResultsList.Add("Source" & Cnt + 1 & ": Name=" & tmpSource.Name & ", Tuner ID=" & tmpSource.TunerID & ", Type=Nuvo " & tunerDesc)
                                End If

                            Case SourceTypeEnum.RussoundAMFMTuner, SourceTypeEnum.RussoundXMTuner, SourceTypeEnum.RussoundSiriusTuner
                                Dim tunerDesc As String
                                ' The DAB, XM and Sirius flags are not read here. The label
                                ' depends only on the type, and RussoundXMTuner reaches Case Else.
                                Select Case tmpSource.Type
                                    Case SourceTypeEnum.RussoundAMFMTuner
                                        tunerDesc = "AM/FM Tuner"
                                    Case SourceTypeEnum.RussoundSiriusTuner
                                        tunerDesc = "Sirius Tuner"
                                    Case Else
                                        tunerDesc = "XM Tuner"
                                End Select
                                ResultsList.Add("Source" & Cnt + 1 & ": Name=" & tmpSource.Name & ", Type=Russound " & tunerDesc)

                            ' This type is reported without its name, as unsupported.
                            Case SourceTypeEnum.UPnPMSInputFeed
                                ResultsList.Add("Source" & Cnt + 1 & ": Source Type is not supported")
                            Case SourceTypeEnum.WindowsMediaPlayer
                                Dim speakerSelection As String
                                ' Any Speakers value outside the four listed pairs is reported as
                                ' the default selection.
                                Select Case tmpSource.Speakers
                                    Case SoundDeviceSpeakersEnum.Speakers_1_And_2
                                        speakerSelection = "Speakers 1&2 (Front Right/Left)"
                                    Case SoundDeviceSpeakersEnum.Speakers_3_And_4
                                        speakerSelection = "Speakers 3&4 (Rear Surrounds)"
                                    Case SoundDeviceSpeakersEnum.Speakers_5_And_6
                                        speakerSelection = "Speakers 5&6 (Center/LFE)"
                                    Case SoundDeviceSpeakersEnum.Speakers_7_And_8
                                        speakerSelection = "Speakers 7&8 (Side Surrounds)"
                                    Case Else
                                        speakerSelection = "Default Speaker Selection"
                                End Select
                                ResultsList.Add("Source" & Cnt + 1 & ": Name=" & tmpSource.Name & ", Type=LanraLor Music Player, Audio Device=" & tmpSource.SoundDevice & ", Speakers=" & speakerSelection)

                            Case SourceTypeEnum.BrowserSource
                                ' Uses String.Format instead of concatenation, but keeps the same
                                ' "SourceN: Name=" prefix and 1-based number as the other
                                ' branches.
                                ResultsList.Add(String.Format("Source{0}: Name={1}, Type=Browser Controlled Device, Device Name={2}, Start Page={3}", Cnt + 1, tmpSource.Name, tmpSource.BrowseControlledDeviceName, tmpSource.BrowseControlledStartPage))

                        End Select
                        tmpSource = Nothing
                    Next

                    'Zones
                    ResultsList.Add("")
                    ResultsList.Add("Zone Configuration Information:")
                    ' The features value is a set of bit flags. Each test below masks out one bit
                    ' with And, so any mix of zone options can be shown.
                    Dim features As ZoneFeatures = CT.GetZoneFeatures(ControllerSettings.Type)
                    ' The zone count is units times zones per unit; for example, 2 linked units
                    ' with 6 zones each give Zone1 through Zone12. This relies on InitZonesPage
                    ' having sized ZoneSettings to the same product.
                    For Cnt As Integer = 0 To ControllerSettings.LinkedUnits * controllerModel.NumberZonesPerUnit - 1
                        Dim tmpZone As ZoneSettings
                        tmpZone = ZoneSettings.Item(Cnt)
                        Dim zoneDesc As String = "Zone" & Cnt + 1 & ": Name=" & tmpZone.Name

                        ' The EQSettings flag alone controls whether balance, bass and treble are
                        ' reported; the three are never shown separately.
                        If (features And ZoneFeatures.EQSettings) <> 0 Then
                            zoneDesc &= ", Balance=" & tmpZone.Balance & ", Bass=" & tmpZone.Bass & ", Treble=" & tmpZone.Treble
                        End If
                        If (features And ZoneFeatures.Loudness) <> 0 Then
                            If tmpZone.Loudness Then
                                zoneDesc &= ", Loudness is enabled"
                            Else
                                zoneDesc &= ", Loudness is disabled"
                            End If
                        End If
                        If (features And ZoneFeatures.PowerOnVolume) <> 0 Then
                            zoneDesc &= ", Initial Volume=" & tmpZone.PowerOnVolume
                        End If
                        If (features And ZoneFeatures.ResetVolumeOnPower) <> 0 Then
                            If tmpZone.VolumeReset Then
                                zoneDesc &= ", Set initial volume when powered on"
                            Else
                                zoneDesc &= ", Do not reset volume when powered on"
                            End If
                        End If
                        If (features And ZoneFeatures.MaxVolume) <> 0 Then
                            zoneDesc &= ", Maximum Volume=" & tmpZone.MaxVolume
                        End If
                        If (features And ZoneFeatures.PageVolume) <> 0 Then
                            zoneDesc &= ", Paging Volume=" & tmpZone.PageVolume
                        End If
                        If (features And ZoneFeatures.PartyVolume) <> 0 Then
                            zoneDesc &= ", Party Mode Volume=" & tmpZone.PartyVolume
                        End If
                        If (features And ZoneFeatures.EnableMutePage) <> 0 Then
                            If tmpZone.EnableMutePage Then
                                zoneDesc &= ", Zone Muting/Page enabled"
                            Else
                                zoneDesc &= ", Zone Mute/age disabled"
                            End If
                        End If
                        ' Unlike the feature-gated items above, the fixed-volume and bitwise items
                        ' depend only on the zone's own flags, not on the controller's features.
                        If tmpZone.EnableFixedVolume Then
                            zoneDesc &= ", Fixed Volume Output Enabled, Fixed Output Volume=" & tmpZone.FixedVolumeLevel
                        End If
                        If tmpZone.BitwiseEventsChanged Then
                            zoneDesc &= ", Bitwise Controls Settings changed"

                        End If
                        ResultsList.Add(zoneDesc)

                        tmpZone = Nothing
                    Next

                    'Zone Groups
                    ResultsList.Add("")
                    ResultsList.Add("Zone Group Configuration Information:")
                    ' An empty group collection produces the single "No zone groups defined." line
                    ' instead of any group lines.
                    If ZoneGroupSettings.Count <> 0 Then
                        For Each grp As ZoneGroupInfo In ZoneGroupSettings
                            ResultsList.Add("Zone Group Name: " & grp.Name)
                            For Each item As ZoneGroupItem In grp.Zones
                                ' zoneID is used directly as a 0-based index into ZoneSettings. An
                                ' ID past the end of the list throws and abandons the whole
                                ' report.
                                ResultsList.Add("     Zones in Group: " & CType(ZoneSettings(item.zoneID), ZoneSettings).Name & ", Volume Adjustment=" _
                                    & item.VolumeOffset & ", Master=" & item.Master)
                            Next
                        Next
                    Else
                        ResultsList.Add("No zone groups defined.")
                    End If

                    'Music Services configuration
                    ResultsList.Add("")
                    ResultsList.Add("Music Services Information:")
                    ' Prints one line per configured music service, in list order, whatever the
                    ' controller type.
                    For Cnt As Integer = 0 To Me.MusicServicesSettings.Count - 1
                        Dim serviceName As MusicServices.MSConfig = Me.MusicServicesSettings.Item(Cnt)
                        If serviceName.Enabled Then
                            ResultsList.Add(serviceName.Name & ": Enabled")
                        Else
                            ResultsList.Add(serviceName.Name & ": Disabled")
                        End If
                        serviceName = Nothing
                    Next


                    'Advanced configuration settings
                    If ControllerSettings.Type = ControllerTypeEnum.LanraLorXLe Then
                        ResultsList.Add("")
                        ResultsList.Add("Advanced Configuration Information:")
                        Select Case PageSettings.MutePageType
                            Case MutePageTypeEnum.Mute
                                ResultsList.Add("LanraLor XLe is configured for Muting")
                                ' Any TriggerInSignal value other than LowToHigh is reported as
                                ' High to Low, in both the mute and the page branches.
                                If PageSettings.TriggerInSignal = TriggerSignalEnum.TriggerLowToHigh Then
                                    ResultsList.Add("Mute when trigger signal goes from Low to High")
                                Else
                                    ResultsList.Add("Mute when trigger signal goes from High to Low")
                                End If
                            Case MutePageTypeEnum.Page
                                ResultsList.Add("LanraLor XLe is configured for Paging")
                                If PageSettings.TriggerInSignal = TriggerSignalEnum.TriggerLowToHigh Then
                                    ResultsList.Add("Page when trigger signal goes from Low to High")
                                Else
                                    ResultsList.Add("Page when trigger signal goes from High to Low")
                                End If
                                ' PageSourceID is used as an index into SourceSettings, so it must
                                ' fall within the current source count.
                                ResultsList.Add("Page External Source: " & CType(SourceSettings(PageSettings.PageSourceID), SourceSettings).Name)
                                If PageSettings.EnablePageVolume Then
                                    ResultsList.Add("Paging volume will be set to the Page Volume setting for each zone")
                                Else
                                    ResultsList.Add("Paging volume is set to the current zone volume")
                                End If
                            Case Else
                                ResultsList.Add("LanraLor XLe is not configured for muting or paging")
                        End Select
                    End If

                    'Output Summary to RichTextBox
                    SummaryRTB.Lines = ResultsList.ToArray(Type.GetType("System.String", True, True))
                End With

            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Loads the controller page from ControllerSettings and the model's capabilities. It also
    ''' changes the settings: LinkedUnits is clamped to what the model allows. Any exception ends
    ''' the method quietly, leaving the remaining controls as they were.
    ''' </summary>
    Public Sub InitControllerPage()
        Try
            Dim model As ControllerInfo = CT.GetControllerInfo(ControllerSettings.Type)
            With Me.ControllerSettings
                ' The combo box is given the enum's integer value, so its value member must hold
                ' integers for the match to work.
                Me.ControllerTypeCB.SelectedValue = CInt(.Type)
                ' Clamping comes first so that later pages see a legal count; for example, a saved
                ' value of 4 with a model that allows 2 becomes 2. InitZonesPage later sizes
                ' ZoneSettings from this value.
                .LinkedUnits = Math.Min(model.NumberLinkedUnitsAvailable, .LinkedUnits)
                Me.ControllerUnitsUDC.Value = .LinkedUnits
                Me.ControllerUnitsUDC.Maximum = model.NumberLinkedUnitsAvailable
                If model.SerialCommunicationRequired Then
                    Me.ShowPanel(Me.ControllerSerialPortPnl)
                    Me.ControllerBarixPortTB.Text = .SerialPortIPAddress
                    Me.ControllerCOMPortUDC.Value = .SerialPortNumber
                    ' Only BarixSerialServer selects the IP option; every other CommType ticks the
                    ' COM-port button.
                    If .CommType = CommunicationTypeEnum.BarixSerialServer Then
                        Me.ControllerBarixPortRB.Checked = True
                        Me.ControllerCOMPortRB.Checked = False
                    Else
                        Me.ControllerBarixPortRB.Checked = False
                        Me.ControllerCOMPortRB.Checked = True
                    End If
                Else
                    Me.HidePanel(Me.ControllerSerialPortPnl)
                End If
                If model.EnableNuvoNetAdapterSelection Then
                    Me.ShowPanel(Me.ControllerNuvoNetAdapterPnl)
                    Me.ControllerNuvoNetAdapterPnl.Visible = True
                    Me.ControllerNuvoNetAdapterCB.Checked = .EnableNuvoNetAdapter
                Else
                    Me.HidePanel(Me.ControllerNuvoNetAdapterPnl)
                End If


                If model.EnableUNOKeypadSelection Then
                    Me.ShowPanel(Me.ControllerKeypadPnl)
                    ' A KeypadType value outside these three leaves all three radio buttons as
                    ' they were.
                    Select Case .KeypadType
                        Case RussoundKeypadEnum.UNO_S1
                            Me.ControllerUNOS1RB.Checked = True
                            Me.ControllerUNOS2RB.Checked = False
                            Me.ControllerUNOS1andS2RB.Checked = False
                        Case RussoundKeypadEnum.UNO_S2
                            Me.ControllerUNOS1RB.Checked = False
                            Me.ControllerUNOS2RB.Checked = True
                            Me.ControllerUNOS1andS2RB.Checked = False
                        Case RussoundKeypadEnum.BOTH_UNO_S1_S2
                            Me.ControllerUNOS1RB.Checked = False
                            Me.ControllerUNOS2RB.Checked = False
                            Me.ControllerUNOS1andS2RB.Checked = True
                    End Select
                Else
                    Me.HidePanel(Me.ControllerKeypadPnl)
                End If

                If model.EnableLanraLorKeypadSelection Then
                    Me.ShowPanel(Me.KeypadTitlePnl)
                Else
                    Me.HidePanel(Me.KeypadTitlePnl)
                End If

                ' The explanation panel is shown only for the demo type; every other type hides
                ' it.
                If .Type = ControllerTypeEnum.LanraLorDemo Then
                    Me.ShowPanel(Me.DemoExplainPnl)
                Else
                    Me.HidePanel(Me.DemoExplainPnl)
                End If
            End With

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Grows or trims SourceSettings so its length equals the model's source count. New entries are
    ''' built with their index. Trimming removes from the end, so existing leading sources keep
    ''' their settings; for example, 8 stored with a model of 6 removes indices 7 and then 6. If
    ''' SourceSettings is Nothing, the page is left untouched.
    ''' </summary>
    Public Sub InitSourcesPage()

        Try
            Dim cnt As Integer
            Dim model As ControllerInfo = CT.GetControllerInfo(ControllerSettings.Type)
            If Not SourceSettings Is Nothing Then
                If model.NumberSources > SourceSettings.Count Then
                    For cnt = SourceSettings.Count To model.NumberSources - 1
                        SourceSettings.Add(New SourceSettings(cnt))
                    Next
                ElseIf model.NumberSources < SourceSettings.Count Then
                    While SourceSettings.Count > model.NumberSources
                        SourceSettings.RemoveAt(SourceSettings.Count - 1)
                    End While
                End If
                ' The list box is rebuilt from scratch with "Source1" to "SourceN". When N is 0,
                ' selecting index 0 throws, and the Catch ends the method.
                Me.SourcesLB.Items.Clear()
                For cnt = 1 To SourceSettings.Count
                    Me.SourcesLB.Items.Add("Source" & cnt)
                Next
                SourcesLB.SelectedIndex = 0
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets the zone-group volume-offset range symmetric around zero at half the model's maximum
    ''' volume; for example, a maximum of 40 gives -20 to 20. The division is floating-point, so an
    ''' odd maximum such as 41 gives 20.5.
    ''' </summary>
    Public Sub InitZoneGroupsPage()
        Try
            Dim model As ControllerInfo = CT.GetControllerInfo(ControllerSettings.Type)
            ZoneGroupZoneVolAdjustUDC.Maximum = model.VolumeRange.MaxValue / 2
            ZoneGroupZoneVolAdjustUDC.Minimum = -ZoneGroupZoneVolAdjustUDC.Maximum

            ' The BindingSource is created only on the first call. Later calls reuse it, and it
            ' stays bound to the ZoneGroupSettings object it was given then.
            If ZoneGroupBinding Is Nothing Then
                ZoneGroupBinding = New BindingSource
                ZoneGroupBinding.DataSource = ZoneGroupSettings
                Me.ZoneGroupLB.DataSource = ZoneGroupBinding
            End If
            ' All three list boxes show each item's Name property; this is reapplied on every
            ' call.
            Me.ZoneGroupLB.DisplayMember = "Name"
            Me.ZoneGroupsInLB.DisplayMember = "Name"
            Me.ZoneGroupsOutLB.DisplayMember = "Name"

            ' Selects the first group only when one exists; an empty group list leaves the
            ' selection unset.
            If Me.ZoneGroupLB.Items.Count > 0 Then
                Me.ZoneGroupLB.SelectedIndex = 0
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sizes ZoneSettings to zones per unit times LinkedUnits, adding or removing at the end in the
    ''' same way as the sources page. It then sets the slider and up-down ranges from the model. It
    ''' should run after InitControllerPage has clamped LinkedUnits. Existing zones keep their
    ''' stored MaxVolume even if the new model's range is smaller.
    ''' </summary>
    Public Sub InitZonesPage()
        Try
            Dim cnt As Integer
            Dim model As ControllerInfo = CT.GetControllerInfo(ControllerSettings.Type)
            If Not ZoneSettings Is Nothing Then
                If model.NumberZonesPerUnit * ControllerSettings.LinkedUnits > ZoneSettings.Count Then
                    For cnt = ZoneSettings.Count To model.NumberZonesPerUnit * ControllerSettings.LinkedUnits - 1
                        Dim zone As New ZoneSettings(cnt)
                        ' Each new zone starts with its maximum volume at the top of the model's
                        ' range, so it is not capped until the user lowers it.
                        zone.MaxVolume = model.VolumeRange.MaxValue
                        ZoneSettings.Add(zone)
                    Next
                ElseIf model.NumberZonesPerUnit * ControllerSettings.LinkedUnits < ZoneSettings.Count Then
                    While ZoneSettings.Count > model.NumberZonesPerUnit * ControllerSettings.LinkedUnits
                        ZoneSettings.RemoveAt(ZoneSettings.Count - 1)
                    End While
                End If
                Me.ZonesLB.Items.Clear()
                For cnt = 1 To ZoneSettings.Count
                    Me.ZonesLB.Items.Add("Zone" & cnt)
                Next
                ' With a zone count of 0, this selection throws. The Catch then skips the range
                ' setup below.
                ZonesLB.SelectedIndex = 0
                ' Balance, bass and treble share the model's EQ range. The step size serves as
                ' both the keyboard step and the tick spacing.
                Me.BalanceTB.Minimum = model.EQSettingsRange.MinValue
                Me.BalanceTB.Maximum = model.EQSettingsRange.MaxValue
                Me.BalanceTB.SmallChange = model.EQSettingsRange.StepValue
                Me.BalanceTB.TickFrequency = model.EQSettingsRange.StepValue
                Me.BassTB.Minimum = model.EQSettingsRange.MinValue
                Me.BassTB.Maximum = model.EQSettingsRange.MaxValue
                Me.BassTB.SmallChange = model.EQSettingsRange.StepValue
                Me.BassTB.TickFrequency = model.EQSettingsRange.StepValue
                Me.TrebleTB.Minimum = model.EQSettingsRange.MinValue
                Me.TrebleTB.Maximum = model.EQSettingsRange.MaxValue
                Me.TrebleTB.SmallChange = model.EQSettingsRange.StepValue
                Me.TrebleTB.TickFrequency = model.EQSettingsRange.StepValue


                ' The maximum, paging and power-on volume controls all use the model's volume
                ' range and step.
                Me.ZoneMaxVolumeUDC.Minimum = model.VolumeRange.MinValue
                Me.ZoneMaxVolumeUDC.Maximum = model.VolumeRange.MaxValue
                Me.ZoneMaxVolumeUDC.Increment = model.VolumeRange.StepValue
                Me.ZonePageVolumeUDC.Minimum = model.VolumeRange.MinValue
                Me.ZonePageVolumeUDC.Maximum = model.VolumeRange.MaxValue
                Me.ZonePageVolumeUDC.Increment = model.VolumeRange.StepValue
                Me.ZonePowerOnVolumeUDC.Minimum = model.VolumeRange.MinValue
                Me.ZonePowerOnVolumeUDC.Maximum = model.VolumeRange.MaxValue
                Me.ZonePowerOnVolumeUDC.Increment = model.VolumeRange.StepValue
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Looks up a library path in the registry under the first key. If that value exists, the
    ''' result is only whether the file is on disk, and the second key is not tried even when the
    ''' file is missing. The second key is read only when the first value is absent. If neither
    ''' value exists, the result is False.
    ''' </summary>
    Public Function IsiTunesInstalled() As Boolean
        'Try to locate iTunes mobile device library
        Dim achDevice64bitPath As String
        Dim achDevice32bitPath As String
        Dim bFound As Boolean

        ' Registry.GetValue returns the supplied default of Nothing when the value is missing,
        ' which is what the check below tests.
        achDevice64bitPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Apple Inc.\Apple Mobile Device Support\Shared", "iTunesMobileDeviceDLL", Nothing)
        If Not achDevice64bitPath Is Nothing Then
            bFound = System.IO.File.Exists(achDevice64bitPath)
            Return bFound
        Else
            ' The fallback reads the same value name from the parent key, without the Shared
            ' subkey.
            achDevice32bitPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Apple Inc.\Apple Mobile Device Support", "iTunesMobileDeviceDLL", Nothing)

            If Not achDevice32bitPath Is Nothing Then
                bFound = System.IO.File.Exists(achDevice32bitPath)
                Return bFound
            End If
            Return False
        End If

    End Function
    ''' <summary>
    ''' Returns False without trying to load when the service is not running; otherwise it passes on
    ''' the loader's own result.
    ''' </summary>
    Public Function LoadLanraLorConfig() As Boolean

        If LanraLorServiceRunning() Then
            Return LoadConfigFromLanraLor()
        Else
            Return False
        End If

    End Function
End Class
