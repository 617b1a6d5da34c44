Partial Class ValroRio
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ValroRio))
        Dim UltraToolTipInfo25 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Select to change the gain for the source", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo11 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specifies the PC Serial Port used to communicate with this tuner source.  It is in" & _
        " addition to, and must be a different serial port than, the one used to communica" & _
        "te with the controller.", Infragistics.Win.ToolTipImage.Default, "PC Serial Port for Source Communication", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo12 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specifies whether this Nuvo tuner source is configured as Tuner 'A' or 'B' (check" & _
        " the front of the Nuvo Tuner if you are not sure)", Infragistics.Win.ToolTipImage.Default, "Nuvo Tuner ID", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo14 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specifies whether this Nuvo tuner source is configured as Tuner 'A' or 'B' (check" & _
        " the front of the Nuvo Tuner if you are not sure)", Infragistics.Win.ToolTipImage.Default, "Nuvo Tuner ID", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo16 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Select the IP Address for the Barix Exstreamer attached to this source.", Infragistics.Win.ToolTipImage.Default, "Barix Exstreamer IP Address", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo17 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("If your sound card is a multiple channel audio card you can configure the card to " & _
        "operate as multiple pairs of speakers.  Use this option to select which pair of " & _
        "speakers this source will use.", Infragistics.Win.ToolTipImage.Default, "Speaker configuration for multi-channel sound cards", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo19 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Select which audio device driver to use for this source", Infragistics.Win.ToolTipImage.Default, "Audio Device Driver Name", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo20 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Select the type of source to configure", Infragistics.Win.ToolTipImage.Default, "Source Type", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo18 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Enter the name for your source.", Infragistics.Win.ToolTipImage.Default, "Source Name", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo9 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specifies whether to Hide this zone from the User Interface.", Infragistics.Win.ToolTipImage.Default, "Hide Zone Setting", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo10 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specifies whether to enable Muting and/or Paging on this zone", Infragistics.Win.ToolTipImage.Default, "Zone Mute/Page Setting", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo13 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specifies the Maximum volume level for this zone", Infragistics.Win.ToolTipImage.Default, "Maximum Volume Level Setting", Infragistics.Win.DefaultableBoolean.[Default])
        Me.ControllerTbl.Location = New System.Drawing.Point(29, 58)
        Me.ControllerTbl.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerTbl.Name = "ControllerTbl"
        Me.ControllerTbl.RowCount = 3
        Me.ControllerTbl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.ControllerTbl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ControllerTbl.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ControllerTbl.Size = New System.Drawing.Size(0, 74)
        Me.ControllerTbl.TabIndex = 0
        '
        'SourcesTab
        '
        Me.SourcesTab.Controls.Add(Me.TableLayoutPanel3)
        Me.SourcesTab.Location = New System.Drawing.Point(-10000, -10000)
        Me.SourcesTab.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesTab.Name = "SourcesTab"
        Me.SourcesTab.Size = New System.Drawing.Size(838, 609)
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Label10, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel4, 0, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(838, 609)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(0, 0)
        Me.Label10.Margin = New System.Windows.Forms.Padding(0)
        Me.Label10.Name = "Label10"
        Me.Label10.Padding = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.Label10.Size = New System.Drawing.Size(838, 74)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "For each source, enter a name for the source and select the type of source.  Depe" & _
        "nding on the type of source you may need to configure additional settings for th" & _
        "e source."
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 638.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.SourcesLB, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.TableLayoutPanel16, 2, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 74)
        Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(838, 535)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'SourcesLB
        '
        Me.SourcesLB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SourcesLB.FormattingEnabled = True
        Me.SourcesLB.IntegralHeight = False
        Me.SourcesLB.ItemHeight = 20
        Me.SourcesLB.Location = New System.Drawing.Point(13, 12)
        Me.SourcesLB.Margin = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.SourcesLB.Name = "SourcesLB"
        Me.SourcesLB.Size = New System.Drawing.Size(174, 511)
        Me.SourcesLB.TabIndex = 0
        '
        'TableLayoutPanel16
        '
        Me.TableLayoutPanel16.ColumnCount = 1
        Me.TableLayoutPanel16.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel16.Controls.Add(Me.WebSourcesPnl, 0, 10)
        Me.TableLayoutPanel16.Controls.Add(Me.OnkyoPnl, 0, 9)
        Me.TableLayoutPanel16.Controls.Add(Me.EnableSiriusPnl, 0, 8)
        Me.TableLayoutPanel16.Controls.Add(Me.EnableXMPnl, 0, 7)
        Me.TableLayoutPanel16.Controls.Add(Me.EnableDABPnl, 0, 6)
        Me.TableLayoutPanel16.Controls.Add(Me.SourceGainPnl, 0, 5)
        Me.TableLayoutPanel16.Controls.Add(Me.SourcesSerialPnl, 0, 4)
        Me.TableLayoutPanel16.Controls.Add(Me.SourcesNuvoTunerIDPnl, 0, 3)
        Me.TableLayoutPanel16.Controls.Add(Me.SourcesBarixAudioPnl, 0, 2)
        Me.TableLayoutPanel16.Controls.Add(Me.SourcesAudioPnl, 0, 1)
        Me.TableLayoutPanel16.Controls.Add(Me.SourcesNameTypePnl, 0, 0)
        Me.TableLayoutPanel16.Controls.Add(Me.SpeakerConfigurationPnl, 0, 11)
        Me.TableLayoutPanel16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel16.Location = New System.Drawing.Point(204, 4)
        Me.TableLayoutPanel16.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel16.Name = "TableLayoutPanel16"
        Me.TableLayoutPanel16.RowCount = 13
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 185.0!))
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel16.Size = New System.Drawing.Size(630, 527)
        Me.TableLayoutPanel16.TabIndex = 2
        '
        'WebSourcesPnl
        '
        Me.WebSourcesPnl.AutoSize = True
        Me.WebSourcesPnl.Controls.Add(Me.WebSourcesStartPageCB)
        Me.WebSourcesPnl.Controls.Add(Me.Label51)
        Me.WebSourcesPnl.Controls.Add(Me.WebSourcesOptionsLB)
        Me.WebSourcesPnl.Controls.Add(Me.Label39)
        Me.WebSourcesPnl.Controls.Add(Me.WebSourcesDeviceCB)
        Me.WebSourcesPnl.Controls.Add(Me.Label24)
        Me.WebSourcesPnl.Location = New System.Drawing.Point(0, 685)
        Me.WebSourcesPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.WebSourcesPnl.Name = "WebSourcesPnl"
        Me.WebSourcesPnl.Size = New System.Drawing.Size(576, 218)
        Me.WebSourcesPnl.TabIndex = 11
        '
        'WebSourcesStartPageCB
        '
        Me.WebSourcesStartPageCB.FormattingEnabled = True
        Me.WebSourcesStartPageCB.Location = New System.Drawing.Point(129, 62)
        Me.WebSourcesStartPageCB.Margin = New System.Windows.Forms.Padding(4)
        Me.WebSourcesStartPageCB.Name = "WebSourcesStartPageCB"
        Me.WebSourcesStartPageCB.Size = New System.Drawing.Size(441, 28)
        Me.WebSourcesStartPageCB.TabIndex = 5
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(21, 65)
        Me.Label51.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(93, 20)
        Me.Label51.TabIndex = 4
        Me.Label51.Text = "Start Page:"
        '
        'WebSourcesOptionsLB
        '
        Me.WebSourcesOptionsLB.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.WebSourcesOptionsLB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WebSourcesOptionsLB.Enabled = False
        Me.WebSourcesOptionsLB.FormattingEnabled = True
        Me.WebSourcesOptionsLB.ItemHeight = 20
        Me.WebSourcesOptionsLB.Location = New System.Drawing.Point(69, 134)
        Me.WebSourcesOptionsLB.Margin = New System.Windows.Forms.Padding(4)
        Me.WebSourcesOptionsLB.Name = "WebSourcesOptionsLB"
        Me.WebSourcesOptionsLB.Size = New System.Drawing.Size(503, 80)
        Me.WebSourcesOptionsLB.TabIndex = 3
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(29, 107)
        Me.Label39.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(340, 20)
        Me.Label39.TabIndex = 2
        Me.Label39.Text = "Screen Resolutions available for this device:"
        '
        'WebSourcesDeviceCB
        '
        Me.WebSourcesDeviceCB.FormattingEnabled = True
        Me.WebSourcesDeviceCB.Location = New System.Drawing.Point(128, 20)
        Me.WebSourcesDeviceCB.Margin = New System.Windows.Forms.Padding(4)
        Me.WebSourcesDeviceCB.Name = "WebSourcesDeviceCB"
        Me.WebSourcesDeviceCB.Size = New System.Drawing.Size(443, 28)
        Me.WebSourcesDeviceCB.TabIndex = 1
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(48, 23)
        Me.Label24.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(66, 20)
        Me.Label24.TabIndex = 0
        Me.Label24.Text = "Device:"
        '
        'OnkyoPnl
        '
        Me.OnkyoPnl.AutoSize = True
        Me.OnkyoPnl.Controls.Add(Me.OnkyoReceiverRB)
        Me.OnkyoPnl.Controls.Add(Me.Label38)
        Me.OnkyoPnl.Controls.Add(Me.OnkyoTunerRB)
        Me.OnkyoPnl.Location = New System.Drawing.Point(0, 587)
        Me.OnkyoPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.OnkyoPnl.Name = "OnkyoPnl"
        Me.OnkyoPnl.Size = New System.Drawing.Size(486, 98)
        Me.OnkyoPnl.TabIndex = 10
        '
        'OnkyoReceiverRB
        '
        Me.OnkyoReceiverRB.AutoSize = True
        Me.OnkyoReceiverRB.Location = New System.Drawing.Point(81, 70)
        Me.OnkyoReceiverRB.Margin = New System.Windows.Forms.Padding(4)
        Me.OnkyoReceiverRB.Name = "OnkyoReceiverRB"
        Me.OnkyoReceiverRB.Size = New System.Drawing.Size(290, 24)
        Me.OnkyoReceiverRB.TabIndex = 2
        Me.OnkyoReceiverRB.Text = "Receiver (ex: TX-NR906, DTR-9.9)"
        Me.OnkyoReceiverRB.UseVisualStyleBackColor = True
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(33, 15)
        Me.Label38.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(449, 20)
        Me.Label38.TabIndex = 1
        Me.Label38.Text = "Select whether this is an Onkyo/Integra Tuner or Receiver?"
        '
        'OnkyoTunerRB
        '
        Me.OnkyoTunerRB.AutoSize = True
        Me.OnkyoTunerRB.Checked = True
        Me.OnkyoTunerRB.Location = New System.Drawing.Point(81, 42)
        Me.OnkyoTunerRB.Margin = New System.Windows.Forms.Padding(4)
        Me.OnkyoTunerRB.Name = "OnkyoTunerRB"
        Me.OnkyoTunerRB.Size = New System.Drawing.Size(169, 24)
        Me.OnkyoTunerRB.TabIndex = 0
        Me.OnkyoTunerRB.TabStop = True
        Me.OnkyoTunerRB.Text = "Tuner (ex: T-4555)"
        Me.OnkyoTunerRB.UseVisualStyleBackColor = True
        '
        'EnableSiriusPnl
        '
        Me.EnableSiriusPnl.AutoSize = True
        Me.EnableSiriusPnl.Controls.Add(Me.EnableSiriusCB)
        Me.EnableSiriusPnl.Location = New System.Drawing.Point(0, 548)
        Me.EnableSiriusPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.EnableSiriusPnl.Name = "EnableSiriusPnl"
        Me.EnableSiriusPnl.Size = New System.Drawing.Size(214, 39)
        Me.EnableSiriusPnl.TabIndex = 7
        '
        'EnableSiriusCB
        '
        Me.EnableSiriusCB.AutoSize = True
        Me.EnableSiriusCB.Location = New System.Drawing.Point(32, 11)
        Me.EnableSiriusCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableSiriusCB.Name = "EnableSiriusCB"
        Me.EnableSiriusCB.Size = New System.Drawing.Size(178, 24)
        Me.EnableSiriusCB.TabIndex = 15
        Me.EnableSiriusCB.Text = "Enable Sirius Tuner"
        Me.EnableSiriusCB.UseVisualStyleBackColor = True
        '
        'EnableXMPnl
        '
        Me.EnableXMPnl.AutoSize = True
        Me.EnableXMPnl.Controls.Add(Me.EnableXMCB)
        Me.EnableXMPnl.Location = New System.Drawing.Point(0, 508)
        Me.EnableXMPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.EnableXMPnl.Name = "EnableXMPnl"
        Me.EnableXMPnl.Size = New System.Drawing.Size(196, 40)
        Me.EnableXMPnl.TabIndex = 6
        '
        'EnableXMCB
        '
        Me.EnableXMCB.AutoSize = True
        Me.EnableXMCB.Location = New System.Drawing.Point(32, 12)
        Me.EnableXMCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableXMCB.Name = "EnableXMCB"
        Me.EnableXMCB.Size = New System.Drawing.Size(160, 24)
        Me.EnableXMCB.TabIndex = 14
        Me.EnableXMCB.Text = "Enable XM Tuner"
        Me.EnableXMCB.UseVisualStyleBackColor = True
        '
        'EnableDABPnl
        '
        Me.EnableDABPnl.AutoSize = True
        Me.EnableDABPnl.Controls.Add(Me.EnableDABCB)
        Me.EnableDABPnl.Location = New System.Drawing.Point(0, 469)
        Me.EnableDABPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.EnableDABPnl.Name = "EnableDABPnl"
        Me.EnableDABPnl.Size = New System.Drawing.Size(207, 39)
        Me.EnableDABPnl.TabIndex = 8
        '
        'EnableDABCB
        '
        Me.EnableDABCB.AutoSize = True
        Me.EnableDABCB.Location = New System.Drawing.Point(32, 11)
        Me.EnableDABCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableDABCB.Name = "EnableDABCB"
        Me.EnableDABCB.Size = New System.Drawing.Size(171, 24)
        Me.EnableDABCB.TabIndex = 13
        Me.EnableDABCB.Text = "Enable DAB Tuner"
        Me.EnableDABCB.UseVisualStyleBackColor = True
        '
        'SourceGainPnl
        '
        Me.SourceGainPnl.AutoSize = True
        Me.SourceGainPnl.Controls.Add(Me.SourceGainValueLbl)
        Me.SourceGainPnl.Controls.Add(Me.SourceGainTB)
        Me.SourceGainPnl.Controls.Add(Me.Label30)
        Me.SourceGainPnl.Location = New System.Drawing.Point(0, 395)
        Me.SourceGainPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.SourceGainPnl.Name = "SourceGainPnl"
        Me.SourceGainPnl.Size = New System.Drawing.Size(612, 74)
        Me.SourceGainPnl.TabIndex = 5
        '
        'SourceGainValueLbl
        '
        Me.SourceGainValueLbl.AutoSize = True
        Me.SourceGainValueLbl.Location = New System.Drawing.Point(193, 41)
        Me.SourceGainValueLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.SourceGainValueLbl.Name = "SourceGainValueLbl"
        Me.SourceGainValueLbl.Size = New System.Drawing.Size(30, 20)
        Me.SourceGainValueLbl.TabIndex = 2
        Me.SourceGainValueLbl.Text = "(0)"
        '
        'SourceGainTB
        '
        Me.SourceGainTB.Location = New System.Drawing.Point(273, 14)
        Me.SourceGainTB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourceGainTB.Name = "SourceGainTB"
        Me.SourceGainTB.Size = New System.Drawing.Size(335, 56)
        Me.SourceGainTB.TabIndex = 12
        Me.SourceGainTB.TickStyle = System.Windows.Forms.TickStyle.Both
        UltraToolTipInfo25.ToolTipText = "Select to change the gain for the source"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.SourceGainTB, UltraToolTipInfo25)
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(152, 20)
        Me.Label30.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(107, 20)
        Me.Label30.TabIndex = 0
        Me.Label30.Text = "Source Gain:"
        '
        'SourcesSerialPnl
        '
        Me.SourcesSerialPnl.AutoSize = True
        Me.SourcesSerialPnl.Controls.Add(Me.SourcesBarixPortTB)
        Me.SourcesSerialPnl.Controls.Add(Me.SourcesCOMPortUDC)
        Me.SourcesSerialPnl.Controls.Add(Me.SourcesBarixPortRB)
        Me.SourcesSerialPnl.Controls.Add(Me.SourcesCOMPortRB)
        Me.SourcesSerialPnl.Controls.Add(Me.Label9)
        Me.SourcesSerialPnl.Location = New System.Drawing.Point(0, 302)
        Me.SourcesSerialPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.SourcesSerialPnl.Name = "SourcesSerialPnl"
        Me.SourcesSerialPnl.Size = New System.Drawing.Size(611, 93)
        Me.SourcesSerialPnl.TabIndex = 4
        '
        'SourcesBarixPortTB
        '
        Me.SourcesBarixPortTB.Location = New System.Drawing.Point(463, 63)
        Me.SourcesBarixPortTB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesBarixPortTB.Name = "SourcesBarixPortTB"
        Me.SourcesBarixPortTB.Size = New System.Drawing.Size(144, 26)
        Me.SourcesBarixPortTB.TabIndex = 11
        '
        'SourcesCOMPortUDC
        '
        Me.SourcesCOMPortUDC.Location = New System.Drawing.Point(297, 36)
        Me.SourcesCOMPortUDC.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesCOMPortUDC.Name = "SourcesCOMPortUDC"
        Me.SourcesCOMPortUDC.Size = New System.Drawing.Size(52, 26)
        Me.SourcesCOMPortUDC.TabIndex = 9
        UltraToolTipInfo11.ToolTipText = "Specifies the PC Serial Port used to communicate with this tuner source.  It is in" & _
        " addition to, and must be a different serial port than, the one used to communica" & _
        "te with the controller."
        UltraToolTipInfo11.ToolTipTitle = "PC Serial Port for Source Communication"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.SourcesCOMPortUDC, UltraToolTipInfo11)
        '
        'SourcesBarixPortRB
        '
        Me.SourcesBarixPortRB.AutoSize = True
        Me.SourcesBarixPortRB.Location = New System.Drawing.Point(81, 64)
        Me.SourcesBarixPortRB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesBarixPortRB.Name = "SourcesBarixPortRB"
        Me.SourcesBarixPortRB.Size = New System.Drawing.Size(354, 24)
        Me.SourcesBarixPortRB.TabIndex = 10
        Me.SourcesBarixPortRB.TabStop = True
        Me.SourcesBarixPortRB.Text = "Barix Exstreamer Serial Server IP Address:"
        Me.SourcesBarixPortRB.UseVisualStyleBackColor = True
        '
        'SourcesCOMPortRB
        '
        Me.SourcesCOMPortRB.AutoSize = True
        Me.SourcesCOMPortRB.Location = New System.Drawing.Point(81, 36)
        Me.SourcesCOMPortRB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesCOMPortRB.Name = "SourcesCOMPortRB"
        Me.SourcesCOMPortRB.Size = New System.Drawing.Size(203, 24)
        Me.SourcesCOMPortRB.TabIndex = 8
        Me.SourcesCOMPortRB.TabStop = True
        Me.SourcesCOMPortRB.Text = "PC Serial (COM:) Port:"
        Me.SourcesCOMPortRB.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(28, 11)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(492, 20)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Configure the serial port to use to communicate with this source:"
        '
        'SourcesNuvoTunerIDPnl
        '
        Me.SourcesNuvoTunerIDPnl.AutoSize = True
        Me.SourcesNuvoTunerIDPnl.Controls.Add(Me.SourcesNuvoTunerBRB)
        Me.SourcesNuvoTunerIDPnl.Controls.Add(Me.SourcesNuvoTunerARB)
        Me.SourcesNuvoTunerIDPnl.Controls.Add(Me.Label8)
        Me.SourcesNuvoTunerIDPnl.Location = New System.Drawing.Point(0, 209)
        Me.SourcesNuvoTunerIDPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.SourcesNuvoTunerIDPnl.Name = "SourcesNuvoTunerIDPnl"
        Me.SourcesNuvoTunerIDPnl.Size = New System.Drawing.Size(234, 93)
        Me.SourcesNuvoTunerIDPnl.TabIndex = 3
        '
        'SourcesNuvoTunerBRB
        '
        Me.SourcesNuvoTunerBRB.AutoSize = True
        Me.SourcesNuvoTunerBRB.Location = New System.Drawing.Point(81, 65)
        Me.SourcesNuvoTunerBRB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesNuvoTunerBRB.Name = "SourcesNuvoTunerBRB"
        Me.SourcesNuvoTunerBRB.Size = New System.Drawing.Size(98, 24)
        Me.SourcesNuvoTunerBRB.TabIndex = 7
        Me.SourcesNuvoTunerBRB.TabStop = True
        Me.SourcesNuvoTunerBRB.Text = "Tuner 'B'"
        UltraToolTipInfo12.ToolTipText = "Specifies whether this Nuvo tuner source is configured as Tuner 'A' or 'B' (check" & _
        " the front of the Nuvo Tuner if you are not sure)"
        UltraToolTipInfo12.ToolTipTitle = "Nuvo Tuner ID"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.SourcesNuvoTunerBRB, UltraToolTipInfo12)
        Me.SourcesNuvoTunerBRB.UseVisualStyleBackColor = True
        '
        'SourcesNuvoTunerARB
        '
        Me.SourcesNuvoTunerARB.AutoSize = True
        Me.SourcesNuvoTunerARB.Location = New System.Drawing.Point(81, 37)
        Me.SourcesNuvoTunerARB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesNuvoTunerARB.Name = "SourcesNuvoTunerARB"
        Me.SourcesNuvoTunerARB.Size = New System.Drawing.Size(97, 24)
        Me.SourcesNuvoTunerARB.TabIndex = 6
        Me.SourcesNuvoTunerARB.TabStop = True
        Me.SourcesNuvoTunerARB.Text = "Tuner 'A'"
        UltraToolTipInfo14.ToolTipText = "Specifies whether this Nuvo tuner source is configured as Tuner 'A' or 'B' (check" & _
        " the front of the Nuvo Tuner if you are not sure)"
        UltraToolTipInfo14.ToolTipTitle = "Nuvo Tuner ID"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.SourcesNuvoTunerARB, UltraToolTipInfo14)
        Me.SourcesNuvoTunerARB.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(28, 14)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(202, 20)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Select the Nuvo Tuner ID:"
        '
        'SourcesBarixAudioPnl
        '
        Me.SourcesBarixAudioPnl.AutoSize = True
        Me.SourcesBarixAudioPnl.Controls.Add(Me.SourcesBarixTB)
        Me.SourcesBarixAudioPnl.Controls.Add(Me.Label7)
        Me.SourcesBarixAudioPnl.Location = New System.Drawing.Point(0, 168)
        Me.SourcesBarixAudioPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.SourcesBarixAudioPnl.Name = "SourcesBarixAudioPnl"
        Me.SourcesBarixAudioPnl.Size = New System.Drawing.Size(420, 41)
        Me.SourcesBarixAudioPnl.TabIndex = 2
        '
        'SourcesBarixTB
        '
        Me.SourcesBarixTB.Location = New System.Drawing.Point(273, 11)
        Me.SourcesBarixTB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesBarixTB.Name = "SourcesBarixTB"
        Me.SourcesBarixTB.Size = New System.Drawing.Size(143, 26)
        Me.SourcesBarixTB.TabIndex = 5
        UltraToolTipInfo16.ToolTipText = "Select the IP Address for the Barix Exstreamer attached to this source."
        UltraToolTipInfo16.ToolTipTitle = "Barix Exstreamer IP Address"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.SourcesBarixTB, UltraToolTipInfo16)
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(24, 15)
        Me.Label7.Margin = New System.Windows.Forms.Padding(0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(231, 20)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Barix Exstreamer IP Address:"
        '
        'SourcesAudioPnl
        '
        Me.SourcesAudioPnl.AutoSize = True
        Me.SourcesAudioPnl.Controls.Add(Me.SourcesAudioSpeakersCB)
        Me.SourcesAudioPnl.Controls.Add(Me.Label6)
        Me.SourcesAudioPnl.Controls.Add(Me.SourcesAudioCB)
        Me.SourcesAudioPnl.Controls.Add(Me.Label5)
        Me.SourcesAudioPnl.Location = New System.Drawing.Point(0, 84)
        Me.SourcesAudioPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.SourcesAudioPnl.Name = "SourcesAudioPnl"
        Me.SourcesAudioPnl.Size = New System.Drawing.Size(610, 84)
        Me.SourcesAudioPnl.TabIndex = 1
        '
        'SourcesAudioSpeakersCB
        '
        Me.SourcesAudioSpeakersCB.FormattingEnabled = True
        Me.SourcesAudioSpeakersCB.Location = New System.Drawing.Point(273, 52)
        Me.SourcesAudioSpeakersCB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesAudioSpeakersCB.Name = "SourcesAudioSpeakersCB"
        Me.SourcesAudioSpeakersCB.Size = New System.Drawing.Size(333, 28)
        Me.SourcesAudioSpeakersCB.TabIndex = 4
        UltraToolTipInfo17.ToolTipText = "If your sound card is a multiple channel audio card you can configure the card to " & _
        "operate as multiple pairs of speakers.  Use this option to select which pair of " & _
        "speakers this source will use."
        UltraToolTipInfo17.ToolTipTitle = "Speaker configuration for multi-channel sound cards"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.SourcesAudioSpeakersCB, UltraToolTipInfo17)
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(17, 55)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(235, 20)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Select which Speakers to use:"
        '
        'SourcesAudioCB
        '
        Me.SourcesAudioCB.FormattingEnabled = True
        Me.SourcesAudioCB.Location = New System.Drawing.Point(273, 12)
        Me.SourcesAudioCB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesAudioCB.Name = "SourcesAudioCB"
        Me.SourcesAudioCB.Size = New System.Drawing.Size(333, 28)
        Me.SourcesAudioCB.TabIndex = 3
        UltraToolTipInfo19.ToolTipText = "Select which audio device driver to use for this source"
        UltraToolTipInfo19.ToolTipTitle = "Audio Device Driver Name"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.SourcesAudioCB, UltraToolTipInfo19)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 16)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(244, 20)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Select the Audio Device to use:"
        '
        'SourcesNameTypePnl
        '
        Me.SourcesNameTypePnl.AutoSize = True
        Me.SourcesNameTypePnl.Controls.Add(Me.SourcesTypeCB)
        Me.SourcesNameTypePnl.Controls.Add(Me.Label4)
        Me.SourcesNameTypePnl.Controls.Add(Me.SourcesNameTB)
        Me.SourcesNameTypePnl.Controls.Add(Me.Label3)
        Me.SourcesNameTypePnl.Location = New System.Drawing.Point(0, 0)
        Me.SourcesNameTypePnl.Margin = New System.Windows.Forms.Padding(0)
        Me.SourcesNameTypePnl.Name = "SourcesNameTypePnl"
        Me.SourcesNameTypePnl.Size = New System.Drawing.Size(610, 84)
        Me.SourcesNameTypePnl.TabIndex = 0
        '
        'SourcesTypeCB
        '
        Me.SourcesTypeCB.FormattingEnabled = True
        Me.SourcesTypeCB.Location = New System.Drawing.Point(273, 52)
        Me.SourcesTypeCB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesTypeCB.Name = "SourcesTypeCB"
        Me.SourcesTypeCB.Size = New System.Drawing.Size(333, 28)
        Me.SourcesTypeCB.TabIndex = 2
        UltraToolTipInfo20.ToolTipText = "Select the type of source to configure"
        UltraToolTipInfo20.ToolTipTitle = "Source Type"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.SourcesTypeCB, UltraToolTipInfo20)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(53, 55)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(202, 20)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Select the type of Source:"
        '
        'SourcesNameTB
        '
        Me.SourcesNameTB.Location = New System.Drawing.Point(273, 14)
        Me.SourcesNameTB.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcesNameTB.MaxLength = 15
        Me.SourcesNameTB.Name = "SourcesNameTB"
        Me.SourcesNameTB.Size = New System.Drawing.Size(333, 26)
        Me.SourcesNameTB.TabIndex = 0
        UltraToolTipInfo18.ToolTipText = "Enter the name for your source."
        UltraToolTipInfo18.ToolTipTitle = "Source Name"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.SourcesNameTB, UltraToolTipInfo18)
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(29, 17)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(229, 20)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Enter a name for this Source:"
        '
        'SpeakerConfigurationPnl
        '
        Me.SpeakerConfigurationPnl.AutoSize = True
        Me.SpeakerConfigurationPnl.Controls.Add(Me.RichTextBox2)
        Me.SpeakerConfigurationPnl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpeakerConfigurationPnl.Location = New System.Drawing.Point(0, 903)
        Me.SpeakerConfigurationPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.SpeakerConfigurationPnl.Name = "SpeakerConfigurationPnl"
        Me.SpeakerConfigurationPnl.Padding = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.SpeakerConfigurationPnl.Size = New System.Drawing.Size(630, 185)
        Me.SpeakerConfigurationPnl.TabIndex = 19
        '
        'RichTextBox2
        '
        Me.RichTextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox2.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.RichTextBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox2.Location = New System.Drawing.Point(13, 12)
        Me.RichTextBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.RichTextBox2.Name = "RichTextBox2"
        Me.RichTextBox2.ReadOnly = True
        Me.RichTextBox2.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.RichTextBox2.Size = New System.Drawing.Size(604, 161)
        Me.RichTextBox2.TabIndex = 4
        Me.RichTextBox2.Text = resources.GetString("RichTextBox2.Text")
        '
        'ZonesTab
        '
        Me.ZonesTab.Controls.Add(Me.TableLayoutPanel6)
        Me.ZonesTab.Location = New System.Drawing.Point(-10000, -10000)
        Me.ZonesTab.Margin = New System.Windows.Forms.Padding(4)
        Me.ZonesTab.Name = "ZonesTab"
        Me.ZonesTab.Size = New System.Drawing.Size(838, 609)
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.AutoSize = True
        Me.TableLayoutPanel6.ColumnCount = 1
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.TableLayoutPanel7, 0, 1)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(838, 609)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.Label1.Size = New System.Drawing.Size(838, 74)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Configure the settings for each Zone, including the name, EQ settings, volume set" & _
        "tings, whether to hide this zone from the UI, and other miscellaneous settings d" & _
        "epending on the controller type."
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.AutoSize = True
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 187.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel7.Controls.Add(Me.ZonesLB, 0, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.TableLayoutPanel17, 1, 0)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(0, 74)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(838, 535)
        Me.TableLayoutPanel7.TabIndex = 3
        '
        'ZonesLB
        '
        Me.ZonesLB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ZonesLB.FormattingEnabled = True
        Me.ZonesLB.IntegralHeight = False
        Me.ZonesLB.ItemHeight = 20
        Me.ZonesLB.Location = New System.Drawing.Point(13, 12)
        Me.ZonesLB.Margin = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.ZonesLB.Name = "ZonesLB"
        Me.ZonesLB.Size = New System.Drawing.Size(161, 511)
        Me.ZonesLB.TabIndex = 1
        '
        'TableLayoutPanel17
        '
        Me.TableLayoutPanel17.AutoSize = True
        Me.TableLayoutPanel17.ColumnCount = 1
        Me.TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel17.Controls.Add(Me.AdvZoneSettingsPnl, 0, 7)
        Me.TableLayoutPanel17.Controls.Add(Me.ZoneHidePnl, 0, 6)
        Me.TableLayoutPanel17.Controls.Add(Me.ZoneMutePagePnl, 0, 5)
        Me.TableLayoutPanel17.Controls.Add(Me.ZoneMaxVolumePnl, 0, 4)
        Me.TableLayoutPanel17.Controls.Add(Me.ZonePowerOnVolumePnl, 0, 3)
        Me.TableLayoutPanel17.Controls.Add(Me.LoudnessCompensationPnl, 0, 2)
        Me.TableLayoutPanel17.Controls.Add(Me.EqSettingsPnl, 0, 1)
        Me.TableLayoutPanel17.Controls.Add(Me.ZoneGeneralPnl, 0, 0)
        Me.TableLayoutPanel17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel17.Location = New System.Drawing.Point(187, 0)
        Me.TableLayoutPanel17.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel17.Name = "TableLayoutPanel17"
        Me.TableLayoutPanel17.RowCount = 9
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel17.Size = New System.Drawing.Size(651, 535)
        Me.TableLayoutPanel17.TabIndex = 10
        '
        'AdvZoneSettingsPnl
        '
        Me.AdvZoneSettingsPnl.AutoSize = True
        Me.AdvZoneSettingsPnl.Controls.Add(Me.AdvZoneSettingsCMD)
        Me.AdvZoneSettingsPnl.Location = New System.Drawing.Point(0, 377)
        Me.AdvZoneSettingsPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.AdvZoneSettingsPnl.Name = "AdvZoneSettingsPnl"
        Me.AdvZoneSettingsPnl.Size = New System.Drawing.Size(197, 49)
        Me.AdvZoneSettingsPnl.TabIndex = 11
        '
        'AdvZoneSettingsCMD
        '
        Me.AdvZoneSettingsCMD.Location = New System.Drawing.Point(13, 11)
        Me.AdvZoneSettingsCMD.Margin = New System.Windows.Forms.Padding(4)
        Me.AdvZoneSettingsCMD.Name = "AdvZoneSettingsCMD"
        Me.AdvZoneSettingsCMD.Size = New System.Drawing.Size(180, 34)
        Me.AdvZoneSettingsCMD.TabIndex = 0
        Me.AdvZoneSettingsCMD.Text = "Advanced Settings"
        Me.AdvZoneSettingsCMD.UseVisualStyleBackColor = True
        '
        'ZoneHidePnl
        '
        Me.ZoneHidePnl.AutoSize = True
        Me.ZoneHidePnl.Controls.Add(Me.ZoneHideCB)
        Me.ZoneHidePnl.Location = New System.Drawing.Point(0, 342)
        Me.ZoneHidePnl.Margin = New System.Windows.Forms.Padding(0)
        Me.ZoneHidePnl.Name = "ZoneHidePnl"
        Me.ZoneHidePnl.Size = New System.Drawing.Size(165, 35)
        Me.ZoneHidePnl.TabIndex = 7
        '
        'ZoneHideCB
        '
        Me.ZoneHideCB.AutoSize = True
        Me.ZoneHideCB.Location = New System.Drawing.Point(13, 7)
        Me.ZoneHideCB.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneHideCB.Name = "ZoneHideCB"
        Me.ZoneHideCB.Size = New System.Drawing.Size(148, 24)
        Me.ZoneHideCB.TabIndex = 4
        Me.ZoneHideCB.Text = "Hide this Zone?"
        UltraToolTipInfo9.ToolTipText = "Specifies whether to Hide this zone from the User Interface."
        UltraToolTipInfo9.ToolTipTitle = "Hide Zone Setting"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneHideCB, UltraToolTipInfo9)
        Me.ZoneHideCB.UseVisualStyleBackColor = True
        '
        'ZoneMutePagePnl
        '
        Me.ZoneMutePagePnl.AutoSize = True
        Me.ZoneMutePagePnl.Controls.Add(Me.ZonePageVolumeUDC)
        Me.ZoneMutePagePnl.Controls.Add(Me.Label37)
        Me.ZoneMutePagePnl.Controls.Add(Me.ZonePageMuteCB)
        Me.ZoneMutePagePnl.Location = New System.Drawing.Point(0, 271)
        Me.ZoneMutePagePnl.Margin = New System.Windows.Forms.Padding(0)
        Me.ZoneMutePagePnl.Name = "ZoneMutePagePnl"
        Me.ZoneMutePagePnl.Size = New System.Drawing.Size(369, 71)
        Me.ZoneMutePagePnl.TabIndex = 6
        '
        'ZonePageVolumeUDC
        '
        Me.ZonePageVolumeUDC.Location = New System.Drawing.Point(280, 41)
        Me.ZonePageVolumeUDC.Margin = New System.Windows.Forms.Padding(4)
        Me.ZonePageVolumeUDC.Name = "ZonePageVolumeUDC"
        Me.ZonePageVolumeUDC.Size = New System.Drawing.Size(85, 26)
        Me.ZonePageVolumeUDC.TabIndex = 3
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(95, 43)
        Me.Label37.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(162, 20)
        Me.Label37.TabIndex = 2
        Me.Label37.Text = "Paging volume level:"
        '
        'ZonePageMuteCB
        '
        Me.ZonePageMuteCB.AutoSize = True
        Me.ZonePageMuteCB.Location = New System.Drawing.Point(13, 7)
        Me.ZonePageMuteCB.Margin = New System.Windows.Forms.Padding(4)
        Me.ZonePageMuteCB.Name = "ZonePageMuteCB"
        Me.ZonePageMuteCB.Size = New System.Drawing.Size(318, 24)
        Me.ZonePageMuteCB.TabIndex = 1
        Me.ZonePageMuteCB.Text = "Enable Muting or Paging on this zone?"
        UltraToolTipInfo10.ToolTipText = "Specifies whether to enable Muting and/or Paging on this zone"
        UltraToolTipInfo10.ToolTipTitle = "Zone Mute/Page Setting"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZonePageMuteCB, UltraToolTipInfo10)
        Me.ZonePageMuteCB.UseVisualStyleBackColor = True
        '
        'ZoneMaxVolumePnl
        '
        Me.ZoneMaxVolumePnl.AutoSize = True
        Me.ZoneMaxVolumePnl.Controls.Add(Me.ZoneMaxVolumeUDC)
        Me.ZoneMaxVolumePnl.Controls.Add(Me.Label17)
        Me.ZoneMaxVolumePnl.Location = New System.Drawing.Point(0, 231)
        Me.ZoneMaxVolumePnl.Margin = New System.Windows.Forms.Padding(0)
        Me.ZoneMaxVolumePnl.Name = "ZoneMaxVolumePnl"
        Me.ZoneMaxVolumePnl.Size = New System.Drawing.Size(369, 40)
        Me.ZoneMaxVolumePnl.TabIndex = 5
        '
        'ZoneMaxVolumeUDC
        '
        Me.ZoneMaxVolumeUDC.Location = New System.Drawing.Point(280, 10)
        Me.ZoneMaxVolumeUDC.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneMaxVolumeUDC.Name = "ZoneMaxVolumeUDC"
        Me.ZoneMaxVolumeUDC.Size = New System.Drawing.Size(85, 26)
        Me.ZoneMaxVolumeUDC.TabIndex = 16
        UltraToolTipInfo13.ToolTipText = "Specifies the Maximum volume level for this zone"
        UltraToolTipInfo13.ToolTipTitle = "Maximum Volume Level Setting"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneMaxVolumeUDC, UltraToolTipInfo13)
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(76, 12)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
    End Sub
End Class
