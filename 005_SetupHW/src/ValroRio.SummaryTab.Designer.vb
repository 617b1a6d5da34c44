Partial Class ValroRio
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab7 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab8 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab9 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab10 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Me.Label22.Margin = New System.Windows.Forms.Padding(0)
        Me.Label22.Name = "Label22"
        Me.Label22.Padding = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.Label22.Size = New System.Drawing.Size(838, 71)
        Me.Label22.TabIndex = 0
        Me.Label22.Text = "Enter your name and the serial number of your license, then select Activate.  " & _
            "Deactivate the serial number before you move LanraLor to another PC."
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.LicenseDeactivateBtn)
        Me.Panel7.Controls.Add(Me.LicenseActivateBtn)
        Me.Panel7.Controls.Add(Me.LicenseStatusLbl)
        Me.Panel7.Controls.Add(Me.Label28)
        Me.Panel7.Controls.Add(Me.LicenseTypeLbl)
        Me.Panel7.Controls.Add(Me.Label26)
        Me.Panel7.Controls.Add(Me.LicenseSerialNumberTB)
        Me.Panel7.Controls.Add(Me.LicenseNameTB)
        Me.Panel7.Controls.Add(Me.Label25)
        Me.Panel7.Controls.Add(Me.Label23)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 71)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(838, 538)
        Me.Panel7.TabIndex = 1
        '
        'LicenseDeactivateBtn
        '
        Me.LicenseDeactivateBtn.Location = New System.Drawing.Point(380, 210)
        Me.LicenseDeactivateBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.LicenseDeactivateBtn.Name = "LicenseDeactivateBtn"
        Me.LicenseDeactivateBtn.Size = New System.Drawing.Size(140, 35)
        Me.LicenseDeactivateBtn.TabIndex = 9
        Me.LicenseDeactivateBtn.Text = "&Deactivate"
        Me.LicenseDeactivateBtn.UseVisualStyleBackColor = True
        '
        'LicenseActivateBtn
        '
        Me.LicenseActivateBtn.Location = New System.Drawing.Point(228, 210)
        Me.LicenseActivateBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.LicenseActivateBtn.Name = "LicenseActivateBtn"
        Me.LicenseActivateBtn.Size = New System.Drawing.Size(140, 35)
        Me.LicenseActivateBtn.TabIndex = 8
        Me.LicenseActivateBtn.Text = "&Activate"
        Me.LicenseActivateBtn.UseVisualStyleBackColor = True
        '
        'LicenseStatusLbl
        '
        Me.LicenseStatusLbl.AutoSize = True
        Me.LicenseStatusLbl.Location = New System.Drawing.Point(228, 166)
        Me.LicenseStatusLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LicenseStatusLbl.Name = "LicenseStatusLbl"
        Me.LicenseStatusLbl.Size = New System.Drawing.Size(324, 20)
        Me.LicenseStatusLbl.TabIndex = 7
        Me.LicenseStatusLbl.Text = "Serial number has not been activated"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(44, 166)
        Me.Label28.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(63, 20)
        Me.Label28.TabIndex = 6
        Me.Label28.Text = "Status:"
        '
        'LicenseTypeLbl
        '
        Me.LicenseTypeLbl.AutoSize = True
        Me.LicenseTypeLbl.Location = New System.Drawing.Point(228, 124)
        Me.LicenseTypeLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LicenseTypeLbl.Name = "LicenseTypeLbl"
        Me.LicenseTypeLbl.Size = New System.Drawing.Size(117, 20)
        Me.LicenseTypeLbl.TabIndex = 5
        Me.LicenseTypeLbl.Text = "Unlimited Use"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(44, 124)
        Me.Label26.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(117, 20)
        Me.Label26.TabIndex = 4
        Me.Label26.Text = "License type:"
        '
        'LicenseSerialNumberTB
        '
        Me.LicenseSerialNumberTB.Location = New System.Drawing.Point(228, 79)
        Me.LicenseSerialNumberTB.Margin = New System.Windows.Forms.Padding(4)
        Me.LicenseSerialNumberTB.Name = "LicenseSerialNumberTB"
        Me.LicenseSerialNumberTB.Size = New System.Drawing.Size(400, 26)
        Me.LicenseSerialNumberTB.TabIndex = 3
        '
        'LicenseNameTB
        '
        Me.LicenseNameTB.Location = New System.Drawing.Point(228, 37)
        Me.LicenseNameTB.Margin = New System.Windows.Forms.Padding(4)
        Me.LicenseNameTB.Name = "LicenseNameTB"
        Me.LicenseNameTB.Size = New System.Drawing.Size(400, 26)
        Me.LicenseNameTB.TabIndex = 1
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(44, 82)
        Me.Label25.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(126, 20)
        Me.Label25.TabIndex = 2
        Me.Label25.Text = "Serial number:"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(44, 40)
        Me.Label23.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(45, 20)
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Name:"
        '
        'SummaryTab
        '
        Me.SummaryTab.Controls.Add(Me.TableLayoutPanel14)
        Me.SummaryTab.Location = New System.Drawing.Point(-10000, -10000)
        Me.SummaryTab.Margin = New System.Windows.Forms.Padding(4)
        Me.SummaryTab.Name = "SummaryTab"
        Me.SummaryTab.Size = New System.Drawing.Size(838, 609)
        '
        'TableLayoutPanel14
        '
        Me.TableLayoutPanel14.ColumnCount = 1
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel14.Controls.Add(Me.Label27, 0, 0)
        Me.TableLayoutPanel14.Controls.Add(Me.SummaryRTB, 0, 1)
        Me.TableLayoutPanel14.Controls.Add(Me.Panel8, 0, 2)
        Me.TableLayoutPanel14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel14.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel14.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel14.Name = "TableLayoutPanel14"
        Me.TableLayoutPanel14.RowCount = 3
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.TableLayoutPanel14.Size = New System.Drawing.Size(838, 609)
        Me.TableLayoutPanel14.TabIndex = 0
        '
        'Label27
        '
        Me.Label27.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Label27.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(0, 0)
        Me.Label27.Margin = New System.Windows.Forms.Padding(0)
        Me.Label27.Name = "Label27"
        Me.Label27.Padding = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.Label27.Size = New System.Drawing.Size(838, 74)
        Me.Label27.TabIndex = 0
        Me.Label27.Text = "This is a summary of your configuration.  Select Finish to save it, or Print to print it on your default printer."
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SummaryRTB
        '
        Me.SummaryRTB.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.SummaryRTB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SummaryRTB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SummaryRTB.Location = New System.Drawing.Point(13, 86)
        Me.SummaryRTB.Margin = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.SummaryRTB.Name = "SummaryRTB"
        Me.SummaryRTB.ReadOnly = True
        Me.SummaryRTB.Size = New System.Drawing.Size(812, 459)
        Me.SummaryRTB.TabIndex = 1
        Me.SummaryRTB.Text = ""
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.SummaryPrintBtn)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(0, 557)
        Me.Panel8.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(838, 52)
        Me.Panel8.TabIndex = 2
        '
        'SummaryPrintBtn
        '
        Me.SummaryPrintBtn.Location = New System.Drawing.Point(13, 8)
        Me.SummaryPrintBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.SummaryPrintBtn.Name = "SummaryPrintBtn"
        Me.SummaryPrintBtn.Size = New System.Drawing.Size(112, 35)
        Me.SummaryPrintBtn.TabIndex = 0
        Me.SummaryPrintBtn.Text = "&Print"
        Me.SummaryPrintBtn.UseVisualStyleBackColor = True
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.TableLayoutPanel8)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl2.Margin = New System.Windows.Forms.Padding(4)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(838, 609)
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 1
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.Label40, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.Panel10, 0, 1)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel8.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 2
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(838, 609)
        Me.TableLayoutPanel8.TabIndex = 0
        '
        'Label40
        '
        Me.Label40.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Label40.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(0, 0)
        Me.Label40.Margin = New System.Windows.Forms.Padding(0)
        Me.Label40.Name = "Label40"
        Me.Label40.Padding = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.Label40.Size = New System.Drawing.Size(838, 74)
        Me.Label40.TabIndex = 0
        Me.Label40.Text = "Add each keypad hub connected to this PC and select the keypad on each of its keypad IDs."
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.Panel12)
        Me.Panel10.Controls.Add(Me.Panel11)
        Me.Panel10.Controls.Add(Me.KPHubLB)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(0, 74)
        Me.Panel10.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(838, 535)
        Me.Panel10.TabIndex = 1
        '
        'KPHubLB
        '
        Me.KPHubLB.FormattingEnabled = True
        Me.KPHubLB.ItemHeight = 20
        Me.KPHubLB.Location = New System.Drawing.Point(13, 12)
        Me.KPHubLB.Margin = New System.Windows.Forms.Padding(4)
        Me.KPHubLB.Name = "KPHubLB"
        Me.KPHubLB.Size = New System.Drawing.Size(214, 344)
        Me.KPHubLB.TabIndex = 0
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.KPDeleteHubCMD)
        Me.Panel11.Controls.Add(Me.KPAddHubCMD)
        Me.Panel11.Location = New System.Drawing.Point(13, 364)
        Me.Panel11.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(214, 52)
        Me.Panel11.TabIndex = 1
        '
        'KPAddHubCMD
        '
        Me.KPAddHubCMD.Location = New System.Drawing.Point(0, 8)
        Me.KPAddHubCMD.Margin = New System.Windows.Forms.Padding(4)
        Me.KPAddHubCMD.Name = "KPAddHubCMD"
        Me.KPAddHubCMD.Size = New System.Drawing.Size(100, 35)
        Me.KPAddHubCMD.TabIndex = 0
        Me.KPAddHubCMD.Text = "&Add"
        Me.KPAddHubCMD.UseVisualStyleBackColor = True
        '
        'KPDeleteHubCMD
        '
        Me.KPDeleteHubCMD.Location = New System.Drawing.Point(114, 8)
        Me.KPDeleteHubCMD.Margin = New System.Windows.Forms.Padding(4)
        Me.KPDeleteHubCMD.Name = "KPDeleteHubCMD"
        Me.KPDeleteHubCMD.Size = New System.Drawing.Size(100, 35)
        Me.KPDeleteHubCMD.TabIndex = 1
        Me.KPDeleteHubCMD.Text = "&Delete"
        Me.KPDeleteHubCMD.UseVisualStyleBackColor = True
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.GroupBox3)
        Me.Panel12.Controls.Add(Me.GroupBox2)
        Me.Panel12.Controls.Add(Me.GroupBox1)
        Me.Panel12.Location = New System.Drawing.Point(240, 0)
        Me.Panel12.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(598, 535)
        Me.Panel12.TabIndex = 2
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.KPHubStatusLbl)
        Me.GroupBox1.Controls.Add(Me.Label42)
        Me.GroupBox1.Controls.Add(Me.Label41)
        Me.GroupBox1.Controls.Add(Me.KPHubSerialPortLbl)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 12)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(560, 100)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Keypad Hub"
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(20, 30)
        Me.Label42.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(108, 20)
        Me.Label42.TabIndex = 0
        Me.Label42.Text = "Serial port:"
        '
        'KPHubSerialPortLbl
        '
        Me.KPHubSerialPortLbl.AutoSize = True
        Me.KPHubSerialPortLbl.Location = New System.Drawing.Point(160, 30)
        Me.KPHubSerialPortLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.KPHubSerialPortLbl.Name = "KPHubSerialPortLbl"
        Me.KPHubSerialPortLbl.Size = New System.Drawing.Size(200, 20)
        Me.KPHubSerialPortLbl.TabIndex = 1
        Me.KPHubSerialPortLbl.Text = ""
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(20, 62)
        Me.Label41.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(63, 20)
        Me.Label41.TabIndex = 2
        Me.Label41.Text = "Status:"
        '
        'KPHubStatusLbl
        '
        Me.KPHubStatusLbl.AutoSize = True
        Me.KPHubStatusLbl.Location = New System.Drawing.Point(160, 62)
        Me.KPHubStatusLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.KPHubStatusLbl.Name = "KPHubStatusLbl"
        Me.KPHubStatusLbl.Size = New System.Drawing.Size(200, 20)
        Me.KPHubStatusLbl.TabIndex = 3
        Me.KPHubStatusLbl.Text = ""
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.KPID6CB)
        Me.GroupBox2.Controls.Add(Me.Label48)
        Me.GroupBox2.Controls.Add(Me.KPID5CB)
        Me.GroupBox2.Controls.Add(Me.Label47)
        Me.GroupBox2.Controls.Add(Me.KPID4CB)
        Me.GroupBox2.Controls.Add(Me.Label46)
        Me.GroupBox2.Controls.Add(Me.KPID3CB)
        Me.GroupBox2.Controls.Add(Me.Label45)
        Me.GroupBox2.Controls.Add(Me.KPID2CB)
        Me.GroupBox2.Controls.Add(Me.Label44)
        Me.GroupBox2.Controls.Add(Me.KPID1CB)
        Me.GroupBox2.Controls.Add(Me.Label43)
        Me.GroupBox2.Location = New System.Drawing.Point(13, 124)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(560, 260)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Keypads"
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(20, 34)
        Me.Label43.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(108, 20)
        Me.Label43.TabIndex = 0
        Me.Label43.Text = "Keypad ID 1:"
        '
        'KPID1CB
        '
        Me.KPID1CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KPID1CB.FormattingEnabled = True
        Me.KPID1CB.Location = New System.Drawing.Point(160, 30)
        Me.KPID1CB.Margin = New System.Windows.Forms.Padding(4)
        Me.KPID1CB.Name = "KPID1CB"
        Me.KPID1CB.Size = New System.Drawing.Size(380, 28)
        Me.KPID1CB.TabIndex = 1
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(20, 70)
        Me.Label44.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(108, 20)
        Me.Label44.TabIndex = 2
        Me.Label44.Text = "Keypad ID 2:"
        '
        'KPID2CB
        '
        Me.KPID2CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KPID2CB.FormattingEnabled = True
        Me.KPID2CB.Location = New System.Drawing.Point(160, 66)
        Me.KPID2CB.Margin = New System.Windows.Forms.Padding(4)
        Me.KPID2CB.Name = "KPID2CB"
        Me.KPID2CB.Size = New System.Drawing.Size(380, 28)
        Me.KPID2CB.TabIndex = 3
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(20, 106)
        Me.Label45.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(108, 20)
        Me.Label45.TabIndex = 4
        Me.Label45.Text = "Keypad ID 3:"
        '
        'KPID3CB
        '
        Me.KPID3CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KPID3CB.FormattingEnabled = True
        Me.KPID3CB.Location = New System.Drawing.Point(160, 102)
        Me.KPID3CB.Margin = New System.Windows.Forms.Padding(4)
        Me.KPID3CB.Name = "KPID3CB"
        Me.KPID3CB.Size = New System.Drawing.Size(380, 28)
        Me.KPID3CB.TabIndex = 5
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(20, 142)
        Me.Label46.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(108, 20)
        Me.Label46.TabIndex = 6
        Me.Label46.Text = "Keypad ID 4:"
        '
        'KPID4CB
        '
        Me.KPID4CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KPID4CB.FormattingEnabled = True
        Me.KPID4CB.Location = New System.Drawing.Point(160, 138)
        Me.KPID4CB.Margin = New System.Windows.Forms.Padding(4)
        Me.KPID4CB.Name = "KPID4CB"
        Me.KPID4CB.Size = New System.Drawing.Size(380, 28)
        Me.KPID4CB.TabIndex = 7
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(20, 178)
        Me.Label47.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(108, 20)
        Me.Label47.TabIndex = 8
        Me.Label47.Text = "Keypad ID 5:"
        '
        'KPID5CB
        '
        Me.KPID5CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KPID5CB.FormattingEnabled = True
        Me.KPID5CB.Location = New System.Drawing.Point(160, 174)
        Me.KPID5CB.Margin = New System.Windows.Forms.Padding(4)
        Me.KPID5CB.Name = "KPID5CB"
        Me.KPID5CB.Size = New System.Drawing.Size(380, 28)
        Me.KPID5CB.TabIndex = 9
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(20, 214)
        Me.Label48.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(108, 20)
        Me.Label48.TabIndex = 10
        Me.Label48.Text = "Keypad ID 6:"
        '
        'KPID6CB
        '
        Me.KPID6CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KPID6CB.FormattingEnabled = True
        Me.KPID6CB.Location = New System.Drawing.Point(160, 210)
        Me.KPID6CB.Margin = New System.Windows.Forms.Padding(4)
        Me.KPID6CB.Name = "KPID6CB"
        Me.KPID6CB.Size = New System.Drawing.Size(380, 28)
        Me.KPID6CB.TabIndex = 11
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.KpDisplayTitleTB)
        Me.GroupBox3.Controls.Add(Me.Label49)
        Me.GroupBox3.Location = New System.Drawing.Point(13, 396)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox3.Size = New System.Drawing.Size(560, 80)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Keypad Display"
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(20, 35)
        Me.Label49.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(126, 20)
        Me.Label49.TabIndex = 0
        Me.Label49.Text = "Display title:"
        '
        'KpDisplayTitleTB
        '
        Me.KpDisplayTitleTB.Location = New System.Drawing.Point(160, 32)
        Me.KpDisplayTitleTB.Margin = New System.Windows.Forms.Padding(4)
        Me.KpDisplayTitleTB.Name = "KpDisplayTitleTB"
        Me.KpDisplayTitleTB.Size = New System.Drawing.Size(380, 26)
        Me.KpDisplayTitleTB.TabIndex = 1
        Me.KpDisplayTitleTB.MaxLength = 15
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.Controls.Add(Me.FinishBtn)
        Me.FlowLayoutPanel1.Controls.Add(Me.CancelBtn)
        Me.FlowLayoutPanel1.Controls.Add(Me.NextBtn)
        Me.FlowLayoutPanel1.Controls.Add(Me.PreviousBtn)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 611)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(4)
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(966, 51)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'FinishBtn
        '
        Me.FinishBtn.Location = New System.Drawing.Point(842, 8)
        Me.FinishBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.FinishBtn.Name = "FinishBtn"
        Me.FinishBtn.Size = New System.Drawing.Size(112, 35)
        Me.FinishBtn.TabIndex = 3
        Me.FinishBtn.Text = "&Finish"
        Me.FinishBtn.UseVisualStyleBackColor = True
        Me.FinishBtn.Visible = False
        '
        'CancelBtn
        '
        Me.CancelBtn.Location = New System.Drawing.Point(722, 8)
        Me.CancelBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(112, 35)
        Me.CancelBtn.TabIndex = 2
        Me.CancelBtn.Text = "&Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'NextBtn
        '
        Me.NextBtn.Location = New System.Drawing.Point(602, 8)
        Me.NextBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.Size = New System.Drawing.Size(112, 35)
        Me.NextBtn.TabIndex = 1
        Me.NextBtn.Text = "&Next >"
        Me.NextBtn.UseVisualStyleBackColor = True
        '
        'PreviousBtn
        '
        Me.PreviousBtn.Location = New System.Drawing.Point(482, 8)
        Me.PreviousBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.PreviousBtn.Name = "PreviousBtn"
        Me.PreviousBtn.Size = New System.Drawing.Size(112, 35)
        Me.PreviousBtn.TabIndex = 0
        Me.PreviousBtn.Text = "< &Previous"
        Me.PreviousBtn.UseVisualStyleBackColor = True
        '
        'MainSetupTabCtl
        '
        Me.MainSetupTabCtl.Controls.Add(Me.UltraTabSharedControlsPage2)
        Me.MainSetupTabCtl.Controls.Add(Me.WelcomeTab)
        Me.MainSetupTabCtl.Controls.Add(Me.ControllerTab)
        Me.MainSetupTabCtl.Controls.Add(Me.SourcesTab)
        Me.MainSetupTabCtl.Controls.Add(Me.ZonesTab)
        Me.MainSetupTabCtl.Controls.Add(Me.ZoneGroupsTab)
        Me.MainSetupTabCtl.Controls.Add(Me.UltraTabPageControl1)
        Me.MainSetupTabCtl.Controls.Add(Me.AdvancedTab)
        Me.MainSetupTabCtl.Controls.Add(Me.LicenseTab)
        Me.MainSetupTabCtl.Controls.Add(Me.UltraTabPageControl2)
        Me.MainSetupTabCtl.Controls.Add(Me.SummaryTab)
        Me.MainSetupTabCtl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSetupTabCtl.Location = New System.Drawing.Point(0, 0)
        Me.MainSetupTabCtl.Margin = New System.Windows.Forms.Padding(4)
        Me.MainSetupTabCtl.Name = "MainSetupTabCtl"
        Me.MainSetupTabCtl.SharedControlsPage = Me.UltraTabSharedControlsPage2
        Me.MainSetupTabCtl.Size = New System.Drawing.Size(966, 611)
        Me.MainSetupTabCtl.TabIndex = 0
        UltraTab1.Key = "Welcome"
        UltraTab1.TabPage = Me.WelcomeTab
        UltraTab1.Text = "Welcome"
        UltraTab2.Key = "Controller"
        UltraTab2.TabPage = Me.ControllerTab
        UltraTab2.Text = "Controller"
        UltraTab3.Key = "Sources"
        UltraTab3.TabPage = Me.SourcesTab
        UltraTab3.Text = "Sources"
        UltraTab4.Key = "Zones"
        UltraTab4.TabPage = Me.ZonesTab
        UltraTab4.Text = "Zones"
        UltraTab5.Key = "ZoneGroups"
        UltraTab5.TabPage = Me.ZoneGroupsTab
        UltraTab5.Text = "Zone Groups"
        UltraTab6.Key = "MusicServices"
        UltraTab6.TabPage = Me.UltraTabPageControl1
        UltraTab6.Text = "Music Services"
        UltraTab7.Key = "Advanced"
        UltraTab7.TabPage = Me.AdvancedTab
        UltraTab7.Text = "Advanced"
        UltraTab8.Key = "License"
        UltraTab8.TabPage = Me.LicenseTab
        UltraTab8.Text = "License"
        UltraTab9.Key = "KeypadHubs"
        UltraTab9.TabPage = Me.UltraTabPageControl2
        UltraTab9.Text = "Keypad Hubs"
        UltraTab9.Visible = False
        UltraTab10.Key = "Summary"
        UltraTab10.TabPage = Me.SummaryTab
        UltraTab10.Text = "Summary"
        Me.MainSetupTabCtl.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3, UltraTab4, UltraTab5, UltraTab6, UltraTab7, UltraTab8, UltraTab9, UltraTab10})
        '
        'UltraTabSharedControlsPage2
        '
        Me.UltraTabSharedControlsPage2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage2.Margin = New System.Windows.Forms.Padding(4)
        Me.UltraTabSharedControlsPage2.Name = "UltraTabSharedControlsPage2"
        Me.UltraTabSharedControlsPage2.Size = New System.Drawing.Size(838, 609)
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New System.Drawing.Point(0, 0)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(130, 24)
        Me.RadioButton3.TabIndex = 0
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Text = "RadioButton3"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Location = New System.Drawing.Point(0, 0)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(130, 24)
        Me.RadioButton4.TabIndex = 0
        Me.RadioButton4.TabStop = True
        Me.RadioButton4.Text = "RadioButton4"
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'ValroRio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(966, 662)
        Me.Controls.Add(Me.MainSetupTabCtl)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "ValroRio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LanraLor Setup"
        Me.WelcomeTab.ResumeLayout(False)
        Me.WelcomeTab.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel13.ResumeLayout(False)
        Me.TableLayoutPanel13.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.ControllerTab.ResumeLayout(False)
        Me.ControllerTab.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.TableLayoutPanel15.ResumeLayout(False)
        Me.TableLayoutPanel15.PerformLayout()
        Me.DemoExplainPnl.ResumeLayout(False)
        Me.DemoExplainPnl.PerformLayout()
        Me.ControllerKeypadPnl.ResumeLayout(False)
        Me.ControllerKeypadPnl.PerformLayout()
        Me.ControllerNuvoNetAdapterPnl.ResumeLayout(False)
        Me.ControllerNuvoNetAdapterPnl.PerformLayout()
        Me.KeypadTitlePnl.ResumeLayout(False)
        Me.KeypadTitlePnl.PerformLayout()
        Me.ControllerSerialPortPnl.ResumeLayout(False)
        Me.ControllerSerialPortPnl.PerformLayout()
        CType(Me.ControllerCOMPortUDC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ControllerTypePnl.ResumeLayout(False)
        Me.ControllerTypePnl.PerformLayout()
        CType(Me.ControllerUnitsUDC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.SourcesTab.ResumeLayout(False)
        Me.SourcesTab.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.TableLayoutPanel16.ResumeLayout(False)
        Me.TableLayoutPanel16.PerformLayout()
        Me.WebSourcesPnl.ResumeLayout(False)
        Me.WebSourcesPnl.PerformLayout()
        Me.OnkyoPnl.ResumeLayout(False)
        Me.OnkyoPnl.PerformLayout()
        Me.EnableSiriusPnl.ResumeLayout(False)
        Me.EnableSiriusPnl.PerformLayout()
        Me.EnableXMPnl.ResumeLayout(False)
        Me.EnableXMPnl.PerformLayout()
        Me.EnableDABPnl.ResumeLayout(False)
        Me.EnableDABPnl.PerformLayout()
        Me.SourceGainPnl.ResumeLayout(False)
        Me.SourceGainPnl.PerformLayout()
        CType(Me.SourceGainTB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SourcesSerialPnl.ResumeLayout(False)
        Me.SourcesSerialPnl.PerformLayout()
        CType(Me.SourcesCOMPortUDC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SourcesNuvoTunerIDPnl.ResumeLayout(False)
        Me.SourcesNuvoTunerIDPnl.PerformLayout()
        Me.SourcesBarixAudioPnl.ResumeLayout(False)
        Me.SourcesBarixAudioPnl.PerformLayout()
        Me.SourcesAudioPnl.ResumeLayout(False)
        Me.SourcesAudioPnl.PerformLayout()
        Me.SourcesNameTypePnl.ResumeLayout(False)
        Me.SourcesNameTypePnl.PerformLayout()
        Me.SpeakerConfigurationPnl.ResumeLayout(False)
        Me.SpeakerConfigurationPnl.PerformLayout()
        Me.ZonesTab.ResumeLayout(False)
        Me.ZonesTab.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel7.PerformLayout()
        Me.TableLayoutPanel17.ResumeLayout(False)
        Me.TableLayoutPanel17.PerformLayout()
        Me.AdvZoneSettingsPnl.ResumeLayout(False)
        Me.AdvZoneSettingsPnl.PerformLayout()
        Me.ZoneHidePnl.ResumeLayout(False)
        Me.ZoneHidePnl.PerformLayout()
        Me.ZoneMutePagePnl.ResumeLayout(False)
        Me.ZoneMutePagePnl.PerformLayout()
        CType(Me.ZonePageVolumeUDC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ZoneMaxVolumePnl.ResumeLayout(False)
        Me.ZoneMaxVolumePnl.PerformLayout()
        CType(Me.ZoneMaxVolumeUDC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ZonePowerOnVolumePnl.ResumeLayout(False)
        Me.ZonePowerOnVolumePnl.PerformLayout()
        CType(Me.ZonePowerOnVolumeUDC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LoudnessCompensationPnl.ResumeLayout(False)
        Me.LoudnessCompensationPnl.PerformLayout()
        Me.EqSettingsPnl.ResumeLayout(False)
        Me.EqSettingsPnl.PerformLayout()
        CType(Me.BalanceTB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BassTB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrebleTB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ZoneGeneralPnl.ResumeLayout(False)
        Me.ZoneGeneralPnl.PerformLayout()
        Me.ZoneGroupsTab.ResumeLayout(False)
        Me.ZoneGroupsTab.PerformLayout()
        Me.TableLayoutPanel9.ResumeLayout(False)
        Me.TableLayoutPanel9.PerformLayout()
        Me.TableLayoutPanel10.ResumeLayout(False)
        Me.TableLayoutPanel10.PerformLayout()
        Me.TableLayoutPanel11.ResumeLayout(False)
        Me.TableLayoutPanel11.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel15.ResumeLayout(False)
        Me.Panel15.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        CType(Me.ZoneGroupZoneVolAdjustUDC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.UltraTabPageControl1.PerformLayout()
        Me.MusicServicesTabCtrl.ResumeLayout(False)
        Me.MusicServicesTabCtrl.PerformLayout()
        Me.iPodtab.ResumeLayout(False)
        Me.iPodtab.PerformLayout()
        Me.iTunestab.ResumeLayout(False)
        Me.iTunestab.PerformLayout()
        Me.GroupBox18.ResumeLayout(False)
        Me.GroupBox18.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.MP3tunesTab.ResumeLayout(False)
        Me.MP3tunesTab.PerformLayout()
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox17.PerformLayout()
        Me.Panel13.ResumeLayout(False)
        Me.Panel13.PerformLayout()
        Me.CustomInternetTab.ResumeLayout(False)
        Me.CustomInternetTab.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.RadioTimeTab.ResumeLayout(False)
        Me.RadioTimeTab.PerformLayout()
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox12.PerformLayout()
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.Panel14.ResumeLayout(False)
        Me.Panel14.PerformLayout()
        Me.SHOUTcastTab.ResumeLayout(False)
        Me.SHOUTcastTab.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.WMtab.ResumeLayout(False)
        Me.WMtab.PerformLayout()
        Me.LastFMTab.ResumeLayout(False)
        Me.LastFMTab.PerformLayout()
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.GroupBox14.ResumeLayout(False)
        Me.GroupBox14.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.GroupBox15.ResumeLayout(False)
        Me.GroupBox15.PerformLayout()
        Me.AdvancedTab.ResumeLayout(False)
        Me.AdvancedTab.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel18.ResumeLayout(False)
        Me.TableLayoutPanel18.PerformLayout()
        Me.Trigger1Pnl.ResumeLayout(False)
        Me.Trigger1Pnl.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.LicenseTab.ResumeLayout(False)
        Me.LicenseTab.PerformLayout()
        Me.TableLayoutPanel12.ResumeLayout(False)
        Me.TableLayoutPanel12.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.SummaryTab.ResumeLayout(False)
        Me.SummaryTab.PerformLayout()
        Me.TableLayoutPanel14.ResumeLayout(False)
        Me.TableLayoutPanel14.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.UltraTabPageControl2.PerformLayout()
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        Me.Panel10.ResumeLayout(False)
        Me.Panel10.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel12.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        CType(Me.MainSetupTabCtl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSetupTabCtl.ResumeLayout(False)
        Me.MainSetupTabCtl.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
