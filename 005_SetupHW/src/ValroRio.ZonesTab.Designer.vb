Partial Class ValroRio
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ValroRio))
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specifies whether to reset the volume level each time this zone is powered on.", Infragistics.Win.ToolTipImage.Default, "Reset Volume Setting", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specifies the volume level to set when a zone is powered on and 'Reset volume leve" & _
                "l...' is checked.", Infragistics.Win.ToolTipImage.Default, "Reset Volume Level Setting", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specifies whether to enable Loudness Compensation for this zone", Infragistics.Win.ToolTipImage.Default, "Zone Loudness Setting", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specifies the name for this zone", Infragistics.Win.ToolTipImage.Default, "Zone Name", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Select to create a new Zone Group", Infragistics.Win.ToolTipImage.Default, "Add Zone Group", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Select to save the current settings for all powered zones as a Zone Group", Infragistics.Win.ToolTipImage.Default, "Record Current Settings", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Select to delete an existing Zone Group", Infragistics.Win.ToolTipImage.Default, "Delete Zone Group", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Adjusts the volume of the selected Zone in the Zone Group", Infragistics.Win.ToolTipImage.Default, "Zone Volume Adjustment", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo9 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Enables the selected Zone as a master for the Zone Group.  Any changes to this zo" & _
                "nes Power, Source, and Volume affects all zones in the Zone Group.", Infragistics.Win.ToolTipImage.Default, "Enable Zone Group Master", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo10 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Removes the selected Zone from the Zone Group", Infragistics.Win.ToolTipImage.Default, "Remove Zone from Zone Group", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo11 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Add the Selected Zone to the Zone Group", Infragistics.Win.ToolTipImage.Default, "Add Zone to Zone Group", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo12 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Enter the name for this Zone Group", Infragistics.Win.ToolTipImage.Default, "Zone Group Name", Infragistics.Win.DefaultableBoolean.[Default])
        '
        'Label17
        '
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(183, 20)
        Me.Label17.TabIndex = 4
        Me.Label17.Text = "Maximum volume level:"
        '
        'ZonePowerOnVolumePnl
        '
        Me.ZonePowerOnVolumePnl.AutoSize = True
        Me.ZonePowerOnVolumePnl.Controls.Add(Me.ZoneResetVolumeCB)
        Me.ZonePowerOnVolumePnl.Controls.Add(Me.Label16)
        Me.ZonePowerOnVolumePnl.Controls.Add(Me.ZonePowerOnVolumeUDC)
        Me.ZonePowerOnVolumePnl.Location = New System.Drawing.Point(0, 160)
        Me.ZonePowerOnVolumePnl.Margin = New System.Windows.Forms.Padding(0)
        Me.ZonePowerOnVolumePnl.Name = "ZonePowerOnVolumePnl"
        Me.ZonePowerOnVolumePnl.Size = New System.Drawing.Size(448, 71)
        Me.ZonePowerOnVolumePnl.TabIndex = 4
        '
        'ZoneResetVolumeCB
        '
        Me.ZoneResetVolumeCB.AutoSize = True
        Me.ZoneResetVolumeCB.Location = New System.Drawing.Point(13, 10)
        Me.ZoneResetVolumeCB.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneResetVolumeCB.Name = "ZoneResetVolumeCB"
        Me.ZoneResetVolumeCB.Size = New System.Drawing.Size(431, 24)
        Me.ZoneResetVolumeCB.TabIndex = 15
        Me.ZoneResetVolumeCB.Text = "Reset the volume level when the Zone is powered on?"
        UltraToolTipInfo1.ToolTipText = "Specifies whether to reset the volume level each time this zone is powered on."
        UltraToolTipInfo1.ToolTipTitle = "Reset Volume Setting"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneResetVolumeCB, UltraToolTipInfo1)
        Me.ZoneResetVolumeCB.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(9, 43)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(244, 20)
        Me.Label16.TabIndex = 12
        Me.Label16.Text = "Volume level when powered on:"
        '
        'ZonePowerOnVolumeUDC
        '
        Me.ZonePowerOnVolumeUDC.Location = New System.Drawing.Point(280, 41)
        Me.ZonePowerOnVolumeUDC.Margin = New System.Windows.Forms.Padding(4)
        Me.ZonePowerOnVolumeUDC.Name = "ZonePowerOnVolumeUDC"
        Me.ZonePowerOnVolumeUDC.Size = New System.Drawing.Size(85, 26)
        Me.ZonePowerOnVolumeUDC.TabIndex = 14
        UltraToolTipInfo2.ToolTipText = "Specifies the volume level to set when a zone is powered on and 'Reset volume leve" & _
    "l...' is checked."
        UltraToolTipInfo2.ToolTipTitle = "Reset Volume Level Setting"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZonePowerOnVolumeUDC, UltraToolTipInfo2)
        '
        'LoudnessCompensationPnl
        '
        Me.LoudnessCompensationPnl.AutoSize = True
        Me.LoudnessCompensationPnl.Controls.Add(Me.ZoneLoudnessCB)
        Me.LoudnessCompensationPnl.Location = New System.Drawing.Point(0, 121)
        Me.LoudnessCompensationPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.LoudnessCompensationPnl.Name = "LoudnessCompensationPnl"
        Me.LoudnessCompensationPnl.Size = New System.Drawing.Size(298, 39)
        Me.LoudnessCompensationPnl.TabIndex = 9
        '
        'ZoneLoudnessCB
        '
        Me.ZoneLoudnessCB.AutoSize = True
        Me.ZoneLoudnessCB.Location = New System.Drawing.Point(13, 11)
        Me.ZoneLoudnessCB.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneLoudnessCB.Name = "ZoneLoudnessCB"
        Me.ZoneLoudnessCB.Size = New System.Drawing.Size(281, 24)
        Me.ZoneLoudnessCB.TabIndex = 11
        Me.ZoneLoudnessCB.Text = "Enable Loudness Compensation?"
        UltraToolTipInfo3.ToolTipText = "Specifies whether to enable Loudness Compensation for this zone"
        UltraToolTipInfo3.ToolTipTitle = "Zone Loudness Setting"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneLoudnessCB, UltraToolTipInfo3)
        Me.ZoneLoudnessCB.UseVisualStyleBackColor = True
        '
        'EqSettingsPnl
        '
        Me.EqSettingsPnl.AutoSize = True
        Me.EqSettingsPnl.Controls.Add(Me.TrebleValueLbl)
        Me.EqSettingsPnl.Controls.Add(Me.BalanceTB)
        Me.EqSettingsPnl.Controls.Add(Me.BassValueLbl)
        Me.EqSettingsPnl.Controls.Add(Me.Label13)
        Me.EqSettingsPnl.Controls.Add(Me.BalanceValueLbl)
        Me.EqSettingsPnl.Controls.Add(Me.Label14)
        Me.EqSettingsPnl.Controls.Add(Me.Label15)
        Me.EqSettingsPnl.Controls.Add(Me.BassTB)
        Me.EqSettingsPnl.Controls.Add(Me.TrebleTB)
        Me.EqSettingsPnl.Location = New System.Drawing.Point(0, 44)
        Me.EqSettingsPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.EqSettingsPnl.Name = "EqSettingsPnl"
        Me.EqSettingsPnl.Size = New System.Drawing.Size(626, 77)
        Me.EqSettingsPnl.TabIndex = 8
        '
        'TrebleValueLbl
        '
        Me.TrebleValueLbl.AutoSize = True
        Me.TrebleValueLbl.Location = New System.Drawing.Point(441, 42)
        Me.TrebleValueLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TrebleValueLbl.Name = "TrebleValueLbl"
        Me.TrebleValueLbl.Size = New System.Drawing.Size(30, 20)
        Me.TrebleValueLbl.TabIndex = 17
        Me.TrebleValueLbl.Text = "(0)"
        Me.TrebleValueLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BalanceTB
        '
        Me.BalanceTB.Location = New System.Drawing.Point(80, 16)
        Me.BalanceTB.Margin = New System.Windows.Forms.Padding(4)
        Me.BalanceTB.Maximum = 7
        Me.BalanceTB.Minimum = -7
        Me.BalanceTB.Name = "BalanceTB"
        Me.BalanceTB.Size = New System.Drawing.Size(139, 56)
        Me.BalanceTB.TabIndex = 14
        Me.BalanceTB.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'BassValueLbl
        '
        Me.BassValueLbl.AutoSize = True
        Me.BassValueLbl.Location = New System.Drawing.Point(240, 42)
        Me.BassValueLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.BassValueLbl.Name = "BassValueLbl"
        Me.BassValueLbl.Size = New System.Drawing.Size(30, 20)
        Me.BassValueLbl.TabIndex = 16
        Me.BassValueLbl.Text = "(0)"
        Me.BassValueLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(0, 17)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(75, 20)
        Me.Label13.TabIndex = 5
        Me.Label13.Text = "Balance:"
        '
        'BalanceValueLbl
        '
        Me.BalanceValueLbl.AutoSize = True
        Me.BalanceValueLbl.Location = New System.Drawing.Point(25, 42)
        Me.BalanceValueLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.BalanceValueLbl.Name = "BalanceValueLbl"
        Me.BalanceValueLbl.Size = New System.Drawing.Size(30, 20)
        Me.BalanceValueLbl.TabIndex = 15
        Me.BalanceValueLbl.Text = "(0)"
        Me.BalanceValueLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(227, 17)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(53, 20)
        Me.Label14.TabIndex = 6
        Me.Label14.Text = "Bass:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(423, 17)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(61, 20)
        Me.Label15.TabIndex = 7
        Me.Label15.Text = "Treble:"
        '
        'BassTB
        '
        Me.BassTB.Location = New System.Drawing.Point(276, 16)
        Me.BassTB.Margin = New System.Windows.Forms.Padding(4)
        Me.BassTB.Maximum = 7
        Me.BassTB.Minimum = -7
        Me.BassTB.Name = "BassTB"
        Me.BassTB.Size = New System.Drawing.Size(139, 56)
        Me.BassTB.TabIndex = 13
        Me.BassTB.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'TrebleTB
        '
        Me.TrebleTB.Location = New System.Drawing.Point(483, 17)
        Me.TrebleTB.Margin = New System.Windows.Forms.Padding(4)
        Me.TrebleTB.Maximum = 7
        Me.TrebleTB.Minimum = -7
        Me.TrebleTB.Name = "TrebleTB"
        Me.TrebleTB.Size = New System.Drawing.Size(139, 56)
        Me.TrebleTB.TabIndex = 12
        Me.TrebleTB.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'ZoneGeneralPnl
        '
        Me.ZoneGeneralPnl.AutoSize = True
        Me.ZoneGeneralPnl.Controls.Add(Me.ZoneNameTB)
        Me.ZoneGeneralPnl.Controls.Add(Me.Label12)
        Me.ZoneGeneralPnl.Location = New System.Drawing.Point(0, 0)
        Me.ZoneGeneralPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.ZoneGeneralPnl.Name = "ZoneGeneralPnl"
        Me.ZoneGeneralPnl.Size = New System.Drawing.Size(609, 44)
        Me.ZoneGeneralPnl.TabIndex = 3
        '
        'ZoneNameTB
        '
        Me.ZoneNameTB.Location = New System.Drawing.Point(237, 14)
        Me.ZoneNameTB.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneNameTB.MaxLength = 15
        Me.ZoneNameTB.Name = "ZoneNameTB"
        Me.ZoneNameTB.Size = New System.Drawing.Size(368, 26)
        Me.ZoneNameTB.TabIndex = 1
        UltraToolTipInfo4.ToolTipText = "Specifies the name for this zone"
        UltraToolTipInfo4.ToolTipTitle = "Zone Name"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneNameTB, UltraToolTipInfo4)
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(9, 17)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(212, 20)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Enter a name for this Zone:"
        '
        'ZoneGroupsTab
        '
        Me.ZoneGroupsTab.Controls.Add(Me.TableLayoutPanel9)
        Me.ZoneGroupsTab.Location = New System.Drawing.Point(-10000, -10000)
        Me.ZoneGroupsTab.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupsTab.Name = "ZoneGroupsTab"
        Me.ZoneGroupsTab.Size = New System.Drawing.Size(838, 609)
        '
        'TableLayoutPanel9
        '
        Me.TableLayoutPanel9.AutoSize = True
        Me.TableLayoutPanel9.ColumnCount = 1
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel9.Controls.Add(Me.Label11, 0, 0)
        Me.TableLayoutPanel9.Controls.Add(Me.TableLayoutPanel10, 0, 1)
        Me.TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel9.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel9.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel9.Name = "TableLayoutPanel9"
        Me.TableLayoutPanel9.RowCount = 2
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel9.Size = New System.Drawing.Size(838, 609)
        Me.TableLayoutPanel9.TabIndex = 0
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(0, 0)
        Me.Label11.Margin = New System.Windows.Forms.Padding(0)
        Me.Label11.Name = "Label11"
        Me.Label11.Padding = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.Label11.Size = New System.Drawing.Size(838, 74)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "A Zone Group allows a group of zones to be controlled as if it were a single zone" & _
    ".  Here you Add, Delete, Record or modify one or more Zone Groups."
        '
        'TableLayoutPanel10
        '
        Me.TableLayoutPanel10.ColumnCount = 2
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 240.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel10.Controls.Add(Me.TableLayoutPanel11, 0, 0)
        Me.TableLayoutPanel10.Controls.Add(Me.Panel6, 1, 0)
        Me.TableLayoutPanel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Location = New System.Drawing.Point(0, 74)
        Me.TableLayoutPanel10.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel10.Name = "TableLayoutPanel10"
        Me.TableLayoutPanel10.RowCount = 1
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel10.Size = New System.Drawing.Size(838, 535)
        Me.TableLayoutPanel10.TabIndex = 4
        '
        'TableLayoutPanel11
        '
        Me.TableLayoutPanel11.ColumnCount = 1
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 240.0!))
        Me.TableLayoutPanel11.Controls.Add(Me.Panel5, 0, 1)
        Me.TableLayoutPanel11.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel11.Location = New System.Drawing.Point(13, 12)
        Me.TableLayoutPanel11.Margin = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.TableLayoutPanel11.Name = "TableLayoutPanel11"
        Me.TableLayoutPanel11.RowCount = 2
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 358.0!))
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 123.0!))
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel11.Size = New System.Drawing.Size(214, 511)
        Me.TableLayoutPanel11.TabIndex = 0
        '
        'Panel5
        '
        Me.Panel5.AutoSize = True
        Me.Panel5.Controls.Add(Me.Panel15)
        Me.Panel5.Location = New System.Drawing.Point(0, 358)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(217, 96)
        Me.Panel5.TabIndex = 0
        '
        'Panel15
        '
        Me.Panel15.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Panel15.Controls.Add(Me.ZoneGroupAddBtn)
        Me.Panel15.Controls.Add(Me.ZoneGroupRecordBtn)
        Me.Panel15.Controls.Add(Me.ZoneGroupDeleteBtn)
        Me.Panel15.Location = New System.Drawing.Point(4, 4)
        Me.Panel15.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(209, 89)
        Me.Panel15.TabIndex = 3
        '
        'ZoneGroupAddBtn
        '
        Me.ZoneGroupAddBtn.AutoSize = True
        Me.ZoneGroupAddBtn.Location = New System.Drawing.Point(4, 7)
        Me.ZoneGroupAddBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupAddBtn.Name = "ZoneGroupAddBtn"
        Me.ZoneGroupAddBtn.Size = New System.Drawing.Size(95, 37)
        Me.ZoneGroupAddBtn.TabIndex = 0
        Me.ZoneGroupAddBtn.Text = "&Add"
        UltraToolTipInfo5.ToolTipText = "Select to create a new Zone Group"
        UltraToolTipInfo5.ToolTipTitle = "Add Zone Group"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneGroupAddBtn, UltraToolTipInfo5)
        Me.ZoneGroupAddBtn.UseVisualStyleBackColor = True
        '
        'ZoneGroupRecordBtn
        '
        Me.ZoneGroupRecordBtn.AutoSize = True
        Me.ZoneGroupRecordBtn.Location = New System.Drawing.Point(107, 10)
        Me.ZoneGroupRecordBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupRecordBtn.Name = "ZoneGroupRecordBtn"
        Me.ZoneGroupRecordBtn.Size = New System.Drawing.Size(97, 37)
        Me.ZoneGroupRecordBtn.TabIndex = 2
        Me.ZoneGroupRecordBtn.Text = "&Record"
        UltraToolTipInfo6.ToolTipText = "Select to save the current settings for all powered zones as a Zone Group"
        UltraToolTipInfo6.ToolTipTitle = "Record Current Settings"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneGroupRecordBtn, UltraToolTipInfo6)
        Me.ZoneGroupRecordBtn.UseVisualStyleBackColor = True
        '
        'ZoneGroupDeleteBtn
        '
        Me.ZoneGroupDeleteBtn.AutoSize = True
        Me.ZoneGroupDeleteBtn.Location = New System.Drawing.Point(4, 47)
        Me.ZoneGroupDeleteBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupDeleteBtn.Name = "ZoneGroupDeleteBtn"
        Me.ZoneGroupDeleteBtn.Size = New System.Drawing.Size(95, 37)
        Me.ZoneGroupDeleteBtn.TabIndex = 1
        Me.ZoneGroupDeleteBtn.Text = "&Delete"
        UltraToolTipInfo7.ToolTipText = "Select to delete an existing Zone Group"
        UltraToolTipInfo7.ToolTipTitle = "Delete Zone Group"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneGroupDeleteBtn, UltraToolTipInfo7)
        Me.ZoneGroupDeleteBtn.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.AutoSize = True
        Me.Panel1.Controls.Add(Me.ZoneGroupLB)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(4, 4)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(232, 350)
        Me.Panel1.TabIndex = 1
        '
        'ZoneGroupLB
        '
        Me.ZoneGroupLB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ZoneGroupLB.FormattingEnabled = True
        Me.ZoneGroupLB.IntegralHeight = False
        Me.ZoneGroupLB.ItemHeight = 20
        Me.ZoneGroupLB.Location = New System.Drawing.Point(0, 0)
        Me.ZoneGroupLB.Margin = New System.Windows.Forms.Padding(0)
        Me.ZoneGroupLB.Name = "ZoneGroupLB"
        Me.ZoneGroupLB.Size = New System.Drawing.Size(232, 350)
        Me.ZoneGroupLB.TabIndex = 4
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.ZoneGroupZoneVolAdjustUDC)
        Me.Panel6.Controls.Add(Me.ZoneGroupZoneMasterCB)
        Me.Panel6.Controls.Add(Me.Label21)
        Me.Panel6.Controls.Add(Me.Label20)
        Me.Panel6.Controls.Add(Me.Label19)
        Me.Panel6.Controls.Add(Me.ZoneGroupDeleteZoneBtn)
        Me.Panel6.Controls.Add(Me.ZoneGroupAddZoneBtn)
        Me.Panel6.Controls.Add(Me.ZoneGroupsOutLB)
        Me.Panel6.Controls.Add(Me.ZoneGroupsInLB)
        Me.Panel6.Controls.Add(Me.ZoneGroupTB)
        Me.Panel6.Controls.Add(Me.Label18)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(240, 0)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(598, 535)
        Me.Panel6.TabIndex = 1
        '
        'ZoneGroupZoneVolAdjustUDC
        '
        Me.ZoneGroupZoneVolAdjustUDC.Location = New System.Drawing.Point(245, 336)
        Me.ZoneGroupZoneVolAdjustUDC.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupZoneVolAdjustUDC.Name = "ZoneGroupZoneVolAdjustUDC"
        Me.ZoneGroupZoneVolAdjustUDC.Size = New System.Drawing.Size(76, 26)
        Me.ZoneGroupZoneVolAdjustUDC.TabIndex = 12
        UltraToolTipInfo8.ToolTipText = "Adjusts the volume of the selected Zone in the Zone Group"
        UltraToolTipInfo8.ToolTipTitle = "Zone Volume Adjustment"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneGroupZoneVolAdjustUDC, UltraToolTipInfo8)
        '
        'ZoneGroupZoneMasterCB
        '
        Me.ZoneGroupZoneMasterCB.AutoSize = True
        Me.ZoneGroupZoneMasterCB.Location = New System.Drawing.Point(28, 377)
        Me.ZoneGroupZoneMasterCB.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupZoneMasterCB.Name = "ZoneGroupZoneMasterCB"
        Me.ZoneGroupZoneMasterCB.Size = New System.Drawing.Size(371, 24)
        Me.ZoneGroupZoneMasterCB.TabIndex = 11
        Me.ZoneGroupZoneMasterCB.Text = "Enable zone as a Master for the Zone Group?"
        UltraToolTipInfo9.ToolTipText = "Enables the selected Zone as a master for the Zone Group.  Any changes to this zo" & _
    "nes Power, Source, and Volume affects all zones in the Zone Group."
        UltraToolTipInfo9.ToolTipTitle = "Enable Zone Group Master"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneGroupZoneMasterCB, UltraToolTipInfo9)
        Me.ZoneGroupZoneMasterCB.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(24, 338)
        Me.Label21.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(200, 20)
        Me.Label21.TabIndex = 10
        Me.Label21.Text = "Zone Volume Adjustment:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(347, 69)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(156, 20)
        Me.Label20.TabIndex = 9
        Me.Label20.Text = "Zones not in Group:"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(24, 69)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(128, 20)
        Me.Label19.TabIndex = 8
        Me.Label19.Text = "Zones in Group:"
        '
        'ZoneGroupDeleteZoneBtn
        '
        Me.ZoneGroupDeleteZoneBtn.Location = New System.Drawing.Point(267, 194)
        Me.ZoneGroupDeleteZoneBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupDeleteZoneBtn.Name = "ZoneGroupDeleteZoneBtn"
        Me.ZoneGroupDeleteZoneBtn.Size = New System.Drawing.Size(55, 28)
        Me.ZoneGroupDeleteZoneBtn.TabIndex = 7
        Me.ZoneGroupDeleteZoneBtn.Text = ">>"
        UltraToolTipInfo10.ToolTipText = "Removes the selected Zone from the Zone Group"
        UltraToolTipInfo10.ToolTipTitle = "Remove Zone from Zone Group"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneGroupDeleteZoneBtn, UltraToolTipInfo10)
        Me.ZoneGroupDeleteZoneBtn.UseVisualStyleBackColor = True
        '
        'ZoneGroupAddZoneBtn
        '
        Me.ZoneGroupAddZoneBtn.Location = New System.Drawing.Point(267, 159)
        Me.ZoneGroupAddZoneBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupAddZoneBtn.Name = "ZoneGroupAddZoneBtn"
        Me.ZoneGroupAddZoneBtn.Size = New System.Drawing.Size(55, 28)
        Me.ZoneGroupAddZoneBtn.TabIndex = 6
        Me.ZoneGroupAddZoneBtn.Text = "<<"
        UltraToolTipInfo11.ToolTipText = "Add the Selected Zone to the Zone Group"
        UltraToolTipInfo11.ToolTipTitle = "Add Zone to Zone Group"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneGroupAddZoneBtn, UltraToolTipInfo11)
        Me.ZoneGroupAddZoneBtn.UseVisualStyleBackColor = True
        '
        'ZoneGroupsOutLB
        '
        Me.ZoneGroupsOutLB.FormattingEnabled = True
        Me.ZoneGroupsOutLB.ItemHeight = 20
        Me.ZoneGroupsOutLB.Location = New System.Drawing.Point(347, 92)
        Me.ZoneGroupsOutLB.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupsOutLB.Name = "ZoneGroupsOutLB"
        Me.ZoneGroupsOutLB.Size = New System.Drawing.Size(213, 184)
        Me.ZoneGroupsOutLB.TabIndex = 5
        '
        'ZoneGroupsInLB
        '
        Me.ZoneGroupsInLB.FormattingEnabled = True
        Me.ZoneGroupsInLB.ItemHeight = 20
        Me.ZoneGroupsInLB.Location = New System.Drawing.Point(24, 92)
        Me.ZoneGroupsInLB.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupsInLB.Name = "ZoneGroupsInLB"
        Me.ZoneGroupsInLB.Size = New System.Drawing.Size(213, 184)
        Me.ZoneGroupsInLB.TabIndex = 4
        '
        'ZoneGroupTB
        '
        Me.ZoneGroupTB.Location = New System.Drawing.Point(191, 20)
        Me.ZoneGroupTB.Margin = New System.Windows.Forms.Padding(4)
        Me.ZoneGroupTB.MaxLength = 15
        Me.ZoneGroupTB.Name = "ZoneGroupTB"
        Me.ZoneGroupTB.Size = New System.Drawing.Size(369, 26)
        Me.ZoneGroupTB.TabIndex = 3
        UltraToolTipInfo12.ToolTipText = "Enter the name for this Zone Group"
        UltraToolTipInfo12.ToolTipTitle = "Zone Group Name"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ZoneGroupTB, UltraToolTipInfo12)
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(20, 23)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(150, 20)
        Me.Label18.TabIndex = 2
        Me.Label18.Text = "Zone Group Name:"
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.MusicServicesTabCtrl)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(126, 1)
        Me.UltraTabPageControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(838, 609)
        '
        'MusicServicesTabCtrl
        '
        Me.MusicServicesTabCtrl.Controls.Add(Me.iPodtab)
        Me.MusicServicesTabCtrl.Controls.Add(Me.iTunestab)
        Me.MusicServicesTabCtrl.Controls.Add(Me.MP3tunesTab)
        Me.MusicServicesTabCtrl.Controls.Add(Me.CustomInternetTab)
        Me.MusicServicesTabCtrl.Controls.Add(Me.RadioTimeTab)
        Me.MusicServicesTabCtrl.Controls.Add(Me.SHOUTcastTab)
        Me.MusicServicesTabCtrl.Controls.Add(Me.WMtab)
        Me.MusicServicesTabCtrl.Controls.Add(Me.LastFMTab)
        Me.MusicServicesTabCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MusicServicesTabCtrl.Location = New System.Drawing.Point(0, 0)
        Me.MusicServicesTabCtrl.Margin = New System.Windows.Forms.Padding(4)
        Me.MusicServicesTabCtrl.Multiline = True
        Me.MusicServicesTabCtrl.Name = "MusicServicesTabCtrl"
        Me.MusicServicesTabCtrl.SelectedIndex = 0
        Me.MusicServicesTabCtrl.Size = New System.Drawing.Size(838, 609)
        Me.MusicServicesTabCtrl.TabIndex = 0
        '
        'iPodtab
        '
        Me.iPodtab.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.iPodtab.Controls.Add(Me.EnableScrobbleIPodCB)
        Me.iPodtab.Controls.Add(Me.EnableIPodCB)
        Me.iPodtab.Location = New System.Drawing.Point(4, 29)
        Me.iPodtab.Margin = New System.Windows.Forms.Padding(4)
        Me.iPodtab.Name = "iPodtab"
        Me.iPodtab.Size = New System.Drawing.Size(830, 576)
        Me.iPodtab.TabIndex = 2
        Me.iPodtab.Text = "iPod"
        Me.iPodtab.UseVisualStyleBackColor = True
        '
        'EnableScrobbleIPodCB
        '
        Me.EnableScrobbleIPodCB.AutoSize = True
        Me.EnableScrobbleIPodCB.Location = New System.Drawing.Point(20, 50)
        Me.EnableScrobbleIPodCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableScrobbleIPodCB.Name = "EnableScrobbleIPodCB"
        Me.EnableScrobbleIPodCB.Size = New System.Drawing.Size(291, 24)
        Me.EnableScrobbleIPodCB.TabIndex = 2
        Me.EnableScrobbleIPodCB.Text = "Enable Scrobbling your iPod Music"
        Me.EnableScrobbleIPodCB.UseVisualStyleBackColor = True
        '
        'EnableIPodCB
        '
        Me.EnableIPodCB.AutoSize = True
        Me.EnableIPodCB.Location = New System.Drawing.Point(20, 18)
        Me.EnableIPodCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableIPodCB.Name = "EnableIPodCB"
        Me.EnableIPodCB.Size = New System.Drawing.Size(170, 24)
        Me.EnableIPodCB.TabIndex = 1
        Me.EnableIPodCB.Text = "Enable iPod Music"
        Me.EnableIPodCB.UseVisualStyleBackColor = True
        '
        'iTunestab
        '
        Me.iTunestab.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.iTunestab.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.iTunestab.Controls.Add(Me.GroupBox18)
        Me.iTunestab.Controls.Add(Me.EnableScrobbleITunesCB)
        Me.iTunestab.Controls.Add(Me.EnableITunesCB)
        Me.iTunestab.Location = New System.Drawing.Point(4, 29)
        Me.iTunestab.Margin = New System.Windows.Forms.Padding(4)
        Me.iTunestab.Name = "iTunestab"
        Me.iTunestab.Padding = New System.Windows.Forms.Padding(4)
        Me.iTunestab.Size = New System.Drawing.Size(830, 576)
        Me.iTunestab.TabIndex = 1
        Me.iTunestab.Text = "iTunes"
        Me.iTunestab.UseVisualStyleBackColor = True
        '
        'GroupBox18
        '
        Me.GroupBox18.Controls.Add(Me.GroupBox10)
        Me.GroupBox18.Controls.Add(Me.Label62)
        Me.GroupBox18.Controls.Add(Me.ITunesSyncFolderBrowseCMD)
        Me.GroupBox18.Controls.Add(Me.ITunesSyncFolderTB)
        Me.GroupBox18.Location = New System.Drawing.Point(20, 95)
        Me.GroupBox18.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox18.Name = "GroupBox18"
        Me.GroupBox18.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox18.Size = New System.Drawing.Size(767, 218)
        Me.GroupBox18.TabIndex = 15
        Me.GroupBox18.TabStop = False
        Me.GroupBox18.Text = "LanraLorSync Server Settings"
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.ITunesMultiLibRB)
        Me.GroupBox10.Controls.Add(Me.ITunesSingleLibRB)
        Me.GroupBox10.Location = New System.Drawing.Point(39, 81)
        Me.GroupBox10.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox10.Size = New System.Drawing.Size(685, 108)
        Me.GroupBox10.TabIndex = 14
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "iTunes Library Display Options:"
        '
        'ITunesMultiLibRB
        '
        Me.ITunesMultiLibRB.AutoSize = True
        Me.ITunesMultiLibRB.Location = New System.Drawing.Point(8, 63)
        Me.ITunesMultiLibRB.Margin = New System.Windows.Forms.Padding(4)
        Me.ITunesMultiLibRB.Name = "ITunesMultiLibRB"
        Me.ITunesMultiLibRB.Size = New System.Drawing.Size(475, 24)
        Me.ITunesMultiLibRB.TabIndex = 10
        Me.ITunesMultiLibRB.Text = "Display a separate iTunes library for each desktop or laptop"
        Me.ITunesMultiLibRB.UseVisualStyleBackColor = True
        '
        'ITunesSingleLibRB
        '
        Me.ITunesSingleLibRB.AutoSize = True
        Me.ITunesSingleLibRB.Checked = True
        Me.ITunesSingleLibRB.Location = New System.Drawing.Point(8, 31)
        Me.ITunesSingleLibRB.Margin = New System.Windows.Forms.Padding(4)
        Me.ITunesSingleLibRB.Name = "ITunesSingleLibRB"
        Me.ITunesSingleLibRB.Size = New System.Drawing.Size(465, 24)
        Me.ITunesSingleLibRB.TabIndex = 9
        Me.ITunesSingleLibRB.TabStop = True
        Me.ITunesSingleLibRB.Text = "Display a single iTunes library for all desktops and laptops"
        Me.ITunesSingleLibRB.UseVisualStyleBackColor = True
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.Location = New System.Drawing.Point(35, 39)
        Me.Label62.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(188, 20)
        Me.Label62.TabIndex = 11
        Me.Label62.Text = "LanraLorSync Folder:"
        '
        'ITunesSyncFolderBrowseCMD
        '
        Me.ITunesSyncFolderBrowseCMD.Location = New System.Drawing.Point(681, 36)
        Me.ITunesSyncFolderBrowseCMD.Margin = New System.Windows.Forms.Padding(4)
        Me.ITunesSyncFolderBrowseCMD.Name = "ITunesSyncFolderBrowseCMD"
        Me.ITunesSyncFolderBrowseCMD.Size = New System.Drawing.Size(43, 28)
        Me.ITunesSyncFolderBrowseCMD.TabIndex = 13
        Me.ITunesSyncFolderBrowseCMD.Text = "..."
        Me.ITunesSyncFolderBrowseCMD.UseVisualStyleBackColor = True
        '
        'ITunesSyncFolderTB
        '
        Me.ITunesSyncFolderTB.Location = New System.Drawing.Point(247, 37)
        Me.ITunesSyncFolderTB.Margin = New System.Windows.Forms.Padding(4)
        Me.ITunesSyncFolderTB.Name = "ITunesSyncFolderTB"
        Me.ITunesSyncFolderTB.Size = New System.Drawing.Size(425, 26)
        Me.ITunesSyncFolderTB.TabIndex = 12
        '
        'EnableScrobbleITunesCB
        '
        Me.EnableScrobbleITunesCB.AutoSize = True
        Me.EnableScrobbleITunesCB.Location = New System.Drawing.Point(20, 50)
        Me.EnableScrobbleITunesCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableScrobbleITunesCB.Name = "EnableScrobbleITunesCB"
        Me.EnableScrobbleITunesCB.Size = New System.Drawing.Size(308, 24)
        Me.EnableScrobbleITunesCB.TabIndex = 3
        Me.EnableScrobbleITunesCB.Text = "Enable Scrobbling your iTunes Music"
        Me.EnableScrobbleITunesCB.UseVisualStyleBackColor = True
        '
        'EnableITunesCB
        '
        Me.EnableITunesCB.AutoSize = True
        Me.EnableITunesCB.Location = New System.Drawing.Point(20, 18)
        Me.EnableITunesCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableITunesCB.Name = "EnableITunesCB"
        Me.EnableITunesCB.Size = New System.Drawing.Size(187, 24)
        Me.EnableITunesCB.TabIndex = 1
        Me.EnableITunesCB.Text = "Enable iTunes Music"
        Me.EnableITunesCB.UseVisualStyleBackColor = True
        '
        'MP3tunesTab
        '
        Me.MP3tunesTab.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.MP3tunesTab.Controls.Add(Me.GroupBox17)
        Me.MP3tunesTab.Controls.Add(Me.EnableScrobbleMP3tunesCB)
        Me.MP3tunesTab.Controls.Add(Me.EnableMP3tunesCB)
        Me.MP3tunesTab.Location = New System.Drawing.Point(4, 29)
        Me.MP3tunesTab.Margin = New System.Windows.Forms.Padding(4)
        Me.MP3tunesTab.Name = "MP3tunesTab"
        Me.MP3tunesTab.Size = New System.Drawing.Size(830, 576)
        Me.MP3tunesTab.TabIndex = 6
        Me.MP3tunesTab.Text = "MP3tunes"
        Me.MP3tunesTab.UseVisualStyleBackColor = True
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.Panel13)
        Me.GroupBox17.Controls.Add(Me.MP3tunesVerifyAccountCMD)
        Me.GroupBox17.Controls.Add(Me.MP3tunesPasswordTB)
        Me.GroupBox17.Controls.Add(Me.MP3tunesUserNameTB)
        Me.GroupBox17.Controls.Add(Me.Label72)
        Me.GroupBox17.Controls.Add(Me.Label73)
        Me.GroupBox17.Location = New System.Drawing.Point(20, 94)
        Me.GroupBox17.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox17.Size = New System.Drawing.Size(756, 164)
        Me.GroupBox17.TabIndex = 8
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "Account Information (Required)"
        '
        'Panel13
        '
        Me.Panel13.BackColor = System.Drawing.Color.SeaShell
        Me.Panel13.Controls.Add(Me.Label75)
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel13.Location = New System.Drawing.Point(4, 122)
        Me.Panel13.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(748, 38)
        Me.Panel13.TabIndex = 7
        '
        'Label75
        '
        Me.Label75.AutoSize = True
        Me.Label75.Location = New System.Drawing.Point(151, 10)
        Me.Label75.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(399, 20)
        Me.Label75.TabIndex = 5
        Me.Label75.Text = "Visit http://www.MP3tunes.com to create an account"
        '
        'MP3tunesVerifyAccountCMD
        '
        Me.MP3tunesVerifyAccountCMD.Location = New System.Drawing.Point(587, 27)
        Me.MP3tunesVerifyAccountCMD.Margin = New System.Windows.Forms.Padding(4)
        Me.MP3tunesVerifyAccountCMD.Name = "MP3tunesVerifyAccountCMD"
        Me.MP3tunesVerifyAccountCMD.Size = New System.Drawing.Size(149, 38)
        Me.MP3tunesVerifyAccountCMD.TabIndex = 4
        Me.MP3tunesVerifyAccountCMD.Text = "Verify Account"
        Me.MP3tunesVerifyAccountCMD.UseVisualStyleBackColor = True
        '
        'MP3tunesPasswordTB
        '
        Me.MP3tunesPasswordTB.Location = New System.Drawing.Point(115, 66)
        Me.MP3tunesPasswordTB.Margin = New System.Windows.Forms.Padding(4)
        Me.MP3tunesPasswordTB.Name = "MP3tunesPasswordTB"
        Me.MP3tunesPasswordTB.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.MP3tunesPasswordTB.Size = New System.Drawing.Size(463, 26)
        Me.MP3tunesPasswordTB.TabIndex = 3
        Me.MP3tunesPasswordTB.UseSystemPasswordChar = True
        '
        'MP3tunesUserNameTB
        '
        Me.MP3tunesUserNameTB.Location = New System.Drawing.Point(115, 32)
        Me.MP3tunesUserNameTB.Margin = New System.Windows.Forms.Padding(4)
        Me.MP3tunesUserNameTB.Name = "MP3tunesUserNameTB"
        Me.MP3tunesUserNameTB.Size = New System.Drawing.Size(463, 26)
        Me.MP3tunesUserNameTB.TabIndex = 2
        '
        'Label72
        '
        Me.Label72.AutoSize = True
        Me.Label72.Location = New System.Drawing.Point(8, 70)
        Me.Label72.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(88, 20)
        Me.Label72.TabIndex = 1
        Me.Label72.Text = "Password:"
        '
        'Label73
        '
        Me.Label73.AutoSize = True
        Me.Label73.Location = New System.Drawing.Point(8, 36)
        Me.Label73.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(96, 20)
        Me.Label73.TabIndex = 0
        Me.Label73.Text = "User name:"
        '
        'EnableScrobbleMP3tunesCB
        '
        Me.EnableScrobbleMP3tunesCB.AutoSize = True
        Me.EnableScrobbleMP3tunesCB.Location = New System.Drawing.Point(20, 50)
        Me.EnableScrobbleMP3tunesCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableScrobbleMP3tunesCB.Name = "EnableScrobbleMP3tunesCB"
        Me.EnableScrobbleMP3tunesCB.Size = New System.Drawing.Size(296, 24)
        Me.EnableScrobbleMP3tunesCB.TabIndex = 3
        Me.EnableScrobbleMP3tunesCB.Text = "Enable Scrobbling MP3tunes music"
        Me.EnableScrobbleMP3tunesCB.UseVisualStyleBackColor = True
        '
        'EnableMP3tunesCB
        '
        Me.EnableMP3tunesCB.AutoSize = True
        Me.EnableMP3tunesCB.Location = New System.Drawing.Point(20, 18)
        Me.EnableMP3tunesCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableMP3tunesCB.Name = "EnableMP3tunesCB"
        Me.EnableMP3tunesCB.Size = New System.Drawing.Size(457, 24)
        Me.EnableMP3tunesCB.TabIndex = 2
        Me.EnableMP3tunesCB.Text = "Enable MP3tunes music (requires an MP3tunes account)"
        Me.EnableMP3tunesCB.UseVisualStyleBackColor = True
        '
        'CustomInternetTab
        '
        Me.CustomInternetTab.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.CustomInternetTab.Controls.Add(Me.GroupBox4)
        Me.CustomInternetTab.Controls.Add(Me.EnableScrobbleCustomINetCB)
        Me.CustomInternetTab.Controls.Add(Me.EnableCustomINetCB)
        Me.CustomInternetTab.Location = New System.Drawing.Point(4, 29)
        Me.CustomInternetTab.Margin = New System.Windows.Forms.Padding(4)
        Me.CustomInternetTab.Name = "CustomInternetTab"
        Me.CustomInternetTab.Size = New System.Drawing.Size(830, 576)
        Me.CustomInternetTab.TabIndex = 7
        Me.CustomInternetTab.Text = "My Stations"
        Me.CustomInternetTab.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.TextBox12)
        Me.GroupBox4.Location = New System.Drawing.Point(20, 101)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox4.Size = New System.Drawing.Size(767, 123)
        Me.GroupBox4.TabIndex = 9
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "More Information"
        '
        'TextBox12
        '
        Me.TextBox12.BackColor = System.Drawing.Color.SeaShell
        Me.TextBox12.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox12.Cursor = System.Windows.Forms.Cursors.Default
        Me.TextBox12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox12.Location = New System.Drawing.Point(4, 23)
        Me.TextBox12.Margin = New System.Windows.Forms.Padding(4)
        Me.TextBox12.Multiline = True
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.ReadOnly = True
        Me.TextBox12.Size = New System.Drawing.Size(759, 96)
        Me.TextBox12.TabIndex = 9
        Me.TextBox12.Text = resources.GetString("TextBox12.Text")
        '
        'EnableScrobbleCustomINetCB
        '
        Me.EnableScrobbleCustomINetCB.AutoSize = True
        Me.EnableScrobbleCustomINetCB.Location = New System.Drawing.Point(20, 50)
        Me.EnableScrobbleCustomINetCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableScrobbleCustomINetCB.Name = "EnableScrobbleCustomINetCB"
        Me.EnableScrobbleCustomINetCB.Size = New System.Drawing.Size(383, 24)
        Me.EnableScrobbleCustomINetCB.TabIndex = 4
        Me.EnableScrobbleCustomINetCB.Text = "Enable Scrobbling My Custom Internet Stations"
        Me.EnableScrobbleCustomINetCB.UseVisualStyleBackColor = True
        '
        'EnableCustomINetCB
        '
        Me.EnableCustomINetCB.AutoSize = True
    End Sub

End Class
