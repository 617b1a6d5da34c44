Partial Class ValroRio
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ValroRio))
        Me.EnableCustomINetCB.Location = New System.Drawing.Point(20, 18)
        Me.EnableCustomINetCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableCustomINetCB.Name = "EnableCustomINetCB"
        Me.EnableCustomINetCB.Size = New System.Drawing.Size(299, 24)
        Me.EnableCustomINetCB.TabIndex = 3
        Me.EnableCustomINetCB.Text = "Enable My Custom Internet Stations"
        Me.EnableCustomINetCB.UseVisualStyleBackColor = True
        '
        'RadioTimeTab
        '
        Me.RadioTimeTab.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.RadioTimeTab.Controls.Add(Me.GroupBox12)
        Me.RadioTimeTab.Controls.Add(Me.GroupBox13)
        Me.RadioTimeTab.Controls.Add(Me.EnableScrobbleRadioTimeCB)
        Me.RadioTimeTab.Controls.Add(Me.EnableRadioTimeCB)
        Me.RadioTimeTab.Location = New System.Drawing.Point(4, 29)
        Me.RadioTimeTab.Margin = New System.Windows.Forms.Padding(4)
        Me.RadioTimeTab.Name = "RadioTimeTab"
        Me.RadioTimeTab.Size = New System.Drawing.Size(830, 576)
        Me.RadioTimeTab.TabIndex = 4
        Me.RadioTimeTab.Text = "RadioTime"
        Me.RadioTimeTab.UseVisualStyleBackColor = True
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.RadioTimeLatTB)
        Me.GroupBox12.Controls.Add(Me.RadioTimeLongTB)
        Me.GroupBox12.Controls.Add(Me.Label66)
        Me.GroupBox12.Controls.Add(Me.Label67)
        Me.GroupBox12.Controls.Add(Me.RadioTimeZipTB)
        Me.GroupBox12.Controls.Add(Me.RadioTimeGeoLocationRB)
        Me.GroupBox12.Controls.Add(Me.RadioTimeZipRB)
        Me.GroupBox12.Controls.Add(Me.RadioTimeAutoDetectLocationRB)
        Me.GroupBox12.Location = New System.Drawing.Point(20, 247)
        Me.GroupBox12.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox12.Size = New System.Drawing.Size(763, 197)
        Me.GroupBox12.TabIndex = 5
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "Location Information"
        '
        'RadioTimeLatTB
        '
        Me.RadioTimeLatTB.Location = New System.Drawing.Point(212, 156)
        Me.RadioTimeLatTB.Margin = New System.Windows.Forms.Padding(4)
        Me.RadioTimeLatTB.Name = "RadioTimeLatTB"
        Me.RadioTimeLatTB.Size = New System.Drawing.Size(204, 26)
        Me.RadioTimeLatTB.TabIndex = 7
        '
        'RadioTimeLongTB
        '
        Me.RadioTimeLongTB.Location = New System.Drawing.Point(212, 122)
        Me.RadioTimeLongTB.Margin = New System.Windows.Forms.Padding(4)
        Me.RadioTimeLongTB.Name = "RadioTimeLongTB"
        Me.RadioTimeLongTB.Size = New System.Drawing.Size(204, 26)
        Me.RadioTimeLongTB.TabIndex = 6
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.Location = New System.Drawing.Point(127, 160)
        Me.Label66.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(74, 20)
        Me.Label66.TabIndex = 5
        Me.Label66.Text = "Latitude:"
        '
        'Label67
        '
        Me.Label67.AutoSize = True
        Me.Label67.Location = New System.Drawing.Point(111, 126)
        Me.Label67.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(87, 20)
        Me.Label67.TabIndex = 4
        Me.Label67.Text = "Longitude:"
        '
        'RadioTimeZipTB
        '
        Me.RadioTimeZipTB.Location = New System.Drawing.Point(212, 58)
        Me.RadioTimeZipTB.Margin = New System.Windows.Forms.Padding(4)
        Me.RadioTimeZipTB.Name = "RadioTimeZipTB"
        Me.RadioTimeZipTB.Size = New System.Drawing.Size(209, 26)
        Me.RadioTimeZipTB.TabIndex = 3
        '
        'RadioTimeGeoLocationRB
        '
        Me.RadioTimeGeoLocationRB.AutoSize = True
        Me.RadioTimeGeoLocationRB.Location = New System.Drawing.Point(12, 90)
        Me.RadioTimeGeoLocationRB.Margin = New System.Windows.Forms.Padding(4)
        Me.RadioTimeGeoLocationRB.Name = "RadioTimeGeoLocationRB"
        Me.RadioTimeGeoLocationRB.Size = New System.Drawing.Size(260, 24)
        Me.RadioTimeGeoLocationRB.TabIndex = 2
        Me.RadioTimeGeoLocationRB.Text = "Specify Longitude and Latitude"
        Me.RadioTimeGeoLocationRB.UseVisualStyleBackColor = True
        '
        'RadioTimeZipRB
        '
        Me.RadioTimeZipRB.AutoSize = True
        Me.RadioTimeZipRB.Location = New System.Drawing.Point(12, 58)
        Me.RadioTimeZipRB.Margin = New System.Windows.Forms.Padding(4)
        Me.RadioTimeZipRB.Name = "RadioTimeZipRB"
        Me.RadioTimeZipRB.Size = New System.Drawing.Size(180, 24)
        Me.RadioTimeZipRB.TabIndex = 1
        Me.RadioTimeZipRB.Text = "Zip Code (US Only):"
        Me.RadioTimeZipRB.UseVisualStyleBackColor = True
        '
        'RadioTimeAutoDetectLocationRB
        '
        Me.RadioTimeAutoDetectLocationRB.AutoSize = True
        Me.RadioTimeAutoDetectLocationRB.Checked = True
        Me.RadioTimeAutoDetectLocationRB.Location = New System.Drawing.Point(12, 26)
        Me.RadioTimeAutoDetectLocationRB.Margin = New System.Windows.Forms.Padding(4)
        Me.RadioTimeAutoDetectLocationRB.Name = "RadioTimeAutoDetectLocationRB"
        Me.RadioTimeAutoDetectLocationRB.Size = New System.Drawing.Size(178, 24)
        Me.RadioTimeAutoDetectLocationRB.TabIndex = 0
        Me.RadioTimeAutoDetectLocationRB.TabStop = True
        Me.RadioTimeAutoDetectLocationRB.Text = "Auto detect location"
        Me.RadioTimeAutoDetectLocationRB.UseVisualStyleBackColor = True
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.Panel14)
        Me.GroupBox13.Controls.Add(Me.RadioTimeVerifyAccountCMD)
        Me.GroupBox13.Controls.Add(Me.RadioTimePasswordTB)
        Me.GroupBox13.Controls.Add(Me.RadioTimeUserNameTB)
        Me.GroupBox13.Controls.Add(Me.Label68)
        Me.GroupBox13.Controls.Add(Me.Label69)
        Me.GroupBox13.Location = New System.Drawing.Point(20, 94)
        Me.GroupBox13.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox13.Size = New System.Drawing.Size(767, 146)
        Me.GroupBox13.TabIndex = 4
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Account Information (Optional)"
        '
        'Panel14
        '
        Me.Panel14.BackColor = System.Drawing.Color.SeaShell
        Me.Panel14.Controls.Add(Me.Label76)
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel14.Location = New System.Drawing.Point(4, 104)
        Me.Panel14.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(759, 38)
        Me.Panel14.TabIndex = 7
        '
        'Label76
        '
        Me.Label76.AutoSize = True
        Me.Label76.Location = New System.Drawing.Point(151, 10)
        Me.Label76.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(404, 20)
        Me.Label76.TabIndex = 5
        Me.Label76.Text = "Visit http://www.RadioTime.com to create an account"
        '
        'RadioTimeVerifyAccountCMD
        '
        Me.RadioTimeVerifyAccountCMD.Location = New System.Drawing.Point(587, 27)
        Me.RadioTimeVerifyAccountCMD.Margin = New System.Windows.Forms.Padding(4)
        Me.RadioTimeVerifyAccountCMD.Name = "RadioTimeVerifyAccountCMD"
        Me.RadioTimeVerifyAccountCMD.Size = New System.Drawing.Size(149, 38)
        Me.RadioTimeVerifyAccountCMD.TabIndex = 6
        Me.RadioTimeVerifyAccountCMD.Text = "Verify Account"
        Me.RadioTimeVerifyAccountCMD.UseVisualStyleBackColor = True
        '
        'RadioTimePasswordTB
        '
        Me.RadioTimePasswordTB.Location = New System.Drawing.Point(115, 66)
        Me.RadioTimePasswordTB.Margin = New System.Windows.Forms.Padding(4)
        Me.RadioTimePasswordTB.Name = "RadioTimePasswordTB"
        Me.RadioTimePasswordTB.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.RadioTimePasswordTB.Size = New System.Drawing.Size(451, 26)
        Me.RadioTimePasswordTB.TabIndex = 3
        Me.RadioTimePasswordTB.UseSystemPasswordChar = True
        '
        'RadioTimeUserNameTB
        '
        Me.RadioTimeUserNameTB.Location = New System.Drawing.Point(115, 32)
        Me.RadioTimeUserNameTB.Margin = New System.Windows.Forms.Padding(4)
        Me.RadioTimeUserNameTB.Name = "RadioTimeUserNameTB"
        Me.RadioTimeUserNameTB.Size = New System.Drawing.Size(451, 26)
        Me.RadioTimeUserNameTB.TabIndex = 2
        '
        'Label68
        '
        Me.Label68.AutoSize = True
        Me.Label68.Location = New System.Drawing.Point(8, 70)
        Me.Label68.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(88, 20)
        Me.Label68.TabIndex = 1
        Me.Label68.Text = "Password:"
        '
        'Label69
        '
        Me.Label69.AutoSize = True
        Me.Label69.Location = New System.Drawing.Point(8, 36)
        Me.Label69.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(96, 20)
        Me.Label69.TabIndex = 0
        Me.Label69.Text = "User name:"
        '
        'EnableScrobbleRadioTimeCB
        '
        Me.EnableScrobbleRadioTimeCB.AutoSize = True
        Me.EnableScrobbleRadioTimeCB.Location = New System.Drawing.Point(20, 50)
        Me.EnableScrobbleRadioTimeCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableScrobbleRadioTimeCB.Name = "EnableScrobbleRadioTimeCB"
        Me.EnableScrobbleRadioTimeCB.Size = New System.Drawing.Size(315, 24)
        Me.EnableScrobbleRadioTimeCB.TabIndex = 3
        Me.EnableScrobbleRadioTimeCB.Text = "Enable Scrobbling RadioTime stations"
        Me.EnableScrobbleRadioTimeCB.UseVisualStyleBackColor = True
        '
        'EnableRadioTimeCB
        '
        Me.EnableRadioTimeCB.AutoSize = True
        Me.EnableRadioTimeCB.Location = New System.Drawing.Point(20, 18)
        Me.EnableRadioTimeCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableRadioTimeCB.Name = "EnableRadioTimeCB"
        Me.EnableRadioTimeCB.Size = New System.Drawing.Size(276, 24)
        Me.EnableRadioTimeCB.TabIndex = 2
        Me.EnableRadioTimeCB.Text = "Enable RadioTime Internet Radio"
        Me.EnableRadioTimeCB.UseVisualStyleBackColor = True
        '
        'SHOUTcastTab
        '
        Me.SHOUTcastTab.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.SHOUTcastTab.Controls.Add(Me.SHOUTcastMinBitrateFilterCB)
        Me.SHOUTcastTab.Controls.Add(Me.SHOUTcastMaxBitrateFilterCB)
        Me.SHOUTcastTab.Controls.Add(Me.SHOUTcastListenerFilterCB)
        Me.SHOUTcastTab.Controls.Add(Me.Label63)
        Me.SHOUTcastTab.Controls.Add(Me.Label64)
        Me.SHOUTcastTab.Controls.Add(Me.Label65)
        Me.SHOUTcastTab.Controls.Add(Me.GroupBox11)
        Me.SHOUTcastTab.Controls.Add(Me.EnableScrobbleSHOUTcastCB)
        Me.SHOUTcastTab.Controls.Add(Me.EnableSHOUTcastCB)
        Me.SHOUTcastTab.Location = New System.Drawing.Point(4, 29)
        Me.SHOUTcastTab.Margin = New System.Windows.Forms.Padding(4)
        Me.SHOUTcastTab.Name = "SHOUTcastTab"
        Me.SHOUTcastTab.Size = New System.Drawing.Size(830, 576)
        Me.SHOUTcastTab.TabIndex = 3
        Me.SHOUTcastTab.Text = "SHOUTcast"
        Me.SHOUTcastTab.UseVisualStyleBackColor = True
        '
        'SHOUTcastMinBitrateFilterCB
        '
        Me.SHOUTcastMinBitrateFilterCB.FormattingEnabled = True
        Me.SHOUTcastMinBitrateFilterCB.Location = New System.Drawing.Point(523, 254)
        Me.SHOUTcastMinBitrateFilterCB.Margin = New System.Windows.Forms.Padding(4)
        Me.SHOUTcastMinBitrateFilterCB.Name = "SHOUTcastMinBitrateFilterCB"
        Me.SHOUTcastMinBitrateFilterCB.Size = New System.Drawing.Size(99, 28)
        Me.SHOUTcastMinBitrateFilterCB.TabIndex = 13
        '
        'SHOUTcastMaxBitrateFilterCB
        '
        Me.SHOUTcastMaxBitrateFilterCB.FormattingEnabled = True
        Me.SHOUTcastMaxBitrateFilterCB.Location = New System.Drawing.Point(523, 290)
        Me.SHOUTcastMaxBitrateFilterCB.Margin = New System.Windows.Forms.Padding(4)
        Me.SHOUTcastMaxBitrateFilterCB.Name = "SHOUTcastMaxBitrateFilterCB"
        Me.SHOUTcastMaxBitrateFilterCB.Size = New System.Drawing.Size(99, 28)
        Me.SHOUTcastMaxBitrateFilterCB.TabIndex = 12
        '
        'SHOUTcastListenerFilterCB
        '
        Me.SHOUTcastListenerFilterCB.FormattingEnabled = True
        Me.SHOUTcastListenerFilterCB.Location = New System.Drawing.Point(523, 217)
        Me.SHOUTcastListenerFilterCB.Margin = New System.Windows.Forms.Padding(4)
        Me.SHOUTcastListenerFilterCB.Name = "SHOUTcastListenerFilterCB"
        Me.SHOUTcastListenerFilterCB.Size = New System.Drawing.Size(99, 28)
        Me.SHOUTcastListenerFilterCB.TabIndex = 11
        '
        'Label63
        '
        Me.Label63.AutoSize = True
        Me.Label63.Location = New System.Drawing.Point(16, 294)
        Me.Label63.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(487, 20)
        Me.Label63.TabIndex = 10
        Me.Label63.Text = "Do not display stations whose streaming bit rate is greater than:"
        '
        'Label64
        '
        Me.Label64.AutoSize = True
        Me.Label64.Location = New System.Drawing.Point(16, 257)
        Me.Label64.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(465, 20)
        Me.Label64.TabIndex = 9
        Me.Label64.Text = "Do not display stations whose streaming bit rate is less than:"
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.Location = New System.Drawing.Point(16, 220)
        Me.Label65.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(474, 20)
        Me.Label65.TabIndex = 8
        Me.Label65.Text = "Do not display stations with less than this number of listeners:"
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.SHOUTcastSortByNameRB)
        Me.GroupBox11.Controls.Add(Me.SHOUTcastSortyByListenerCountRB)
        Me.GroupBox11.Location = New System.Drawing.Point(20, 95)
        Me.GroupBox11.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox11.Size = New System.Drawing.Size(603, 105)
        Me.GroupBox11.TabIndex = 7
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "Sort SHOUTcast stations By:"
        '
        'SHOUTcastSortByNameRB
        '
        Me.SHOUTcastSortByNameRB.AutoSize = True
        Me.SHOUTcastSortByNameRB.Location = New System.Drawing.Point(9, 60)
        Me.SHOUTcastSortByNameRB.Margin = New System.Windows.Forms.Padding(4)
        Me.SHOUTcastSortByNameRB.Name = "SHOUTcastSortByNameRB"
        Me.SHOUTcastSortByNameRB.Size = New System.Drawing.Size(131, 24)
        Me.SHOUTcastSortByNameRB.TabIndex = 1
        Me.SHOUTcastSortByNameRB.Text = "Station Name"
        Me.SHOUTcastSortByNameRB.UseVisualStyleBackColor = True
        '
        'SHOUTcastSortyByListenerCountRB
        '
        Me.SHOUTcastSortyByListenerCountRB.AutoSize = True
        Me.SHOUTcastSortyByListenerCountRB.Checked = True
        Me.SHOUTcastSortyByListenerCountRB.Location = New System.Drawing.Point(9, 27)
        Me.SHOUTcastSortyByListenerCountRB.Margin = New System.Windows.Forms.Padding(4)
        Me.SHOUTcastSortyByListenerCountRB.Name = "SHOUTcastSortyByListenerCountRB"
        Me.SHOUTcastSortyByListenerCountRB.Size = New System.Drawing.Size(268, 24)
        Me.SHOUTcastSortyByListenerCountRB.TabIndex = 0
        Me.SHOUTcastSortyByListenerCountRB.TabStop = True
        Me.SHOUTcastSortyByListenerCountRB.Text = "Popularity (Number of listeners)"
        Me.SHOUTcastSortyByListenerCountRB.UseVisualStyleBackColor = True
        '
        'EnableScrobbleSHOUTcastCB
        '
        Me.EnableScrobbleSHOUTcastCB.AutoSize = True
        Me.EnableScrobbleSHOUTcastCB.Location = New System.Drawing.Point(20, 50)
        Me.EnableScrobbleSHOUTcastCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableScrobbleSHOUTcastCB.Name = "EnableScrobbleSHOUTcastCB"
        Me.EnableScrobbleSHOUTcastCB.Size = New System.Drawing.Size(326, 24)
        Me.EnableScrobbleSHOUTcastCB.TabIndex = 5
        Me.EnableScrobbleSHOUTcastCB.Text = "Enable Scrobbling SHOUTcast stations"
        Me.EnableScrobbleSHOUTcastCB.UseVisualStyleBackColor = True
        '
        'EnableSHOUTcastCB
        '
        Me.EnableSHOUTcastCB.AutoSize = True
        Me.EnableSHOUTcastCB.Location = New System.Drawing.Point(20, 18)
        Me.EnableSHOUTcastCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableSHOUTcastCB.Name = "EnableSHOUTcastCB"
        Me.EnableSHOUTcastCB.Size = New System.Drawing.Size(287, 24)
        Me.EnableSHOUTcastCB.TabIndex = 4
        Me.EnableSHOUTcastCB.Text = "Enable SHOUTcast Internet Radio"
        Me.EnableSHOUTcastCB.UseVisualStyleBackColor = True
        '
        'WMtab
        '
        Me.WMtab.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.WMtab.Controls.Add(Me.WindowsExcludePlaylistsCLB)
        Me.WMtab.Controls.Add(Me.Label61)
        Me.WMtab.Controls.Add(Me.EnableScrobbleWindowsCB)
        Me.WMtab.Controls.Add(Me.EnableWindowsCB)
        Me.WMtab.Location = New System.Drawing.Point(4, 29)
        Me.WMtab.Margin = New System.Windows.Forms.Padding(4)
        Me.WMtab.Name = "WMtab"
        Me.WMtab.Padding = New System.Windows.Forms.Padding(4)
        Me.WMtab.Size = New System.Drawing.Size(830, 576)
        Me.WMtab.TabIndex = 0
        Me.WMtab.Text = "Windows Music"
        Me.WMtab.UseVisualStyleBackColor = True
        '
        'WindowsExcludePlaylistsCLB
        '
        Me.WindowsExcludePlaylistsCLB.FormattingEnabled = True
        Me.WindowsExcludePlaylistsCLB.Location = New System.Drawing.Point(19, 123)
        Me.WindowsExcludePlaylistsCLB.Margin = New System.Windows.Forms.Padding(4)
        Me.WindowsExcludePlaylistsCLB.Name = "WindowsExcludePlaylistsCLB"
        Me.WindowsExcludePlaylistsCLB.Size = New System.Drawing.Size(767, 214)
        Me.WindowsExcludePlaylistsCLB.TabIndex = 7
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Location = New System.Drawing.Point(16, 92)
        Me.Label61.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(381, 20)
        Me.Label61.TabIndex = 6
        Me.Label61.Text = "Select all the Windows Media playlists to exclude:"
        '
        'EnableScrobbleWindowsCB
        '
        Me.EnableScrobbleWindowsCB.AutoSize = True
        Me.EnableScrobbleWindowsCB.Location = New System.Drawing.Point(20, 50)
        Me.EnableScrobbleWindowsCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableScrobbleWindowsCB.Name = "EnableScrobbleWindowsCB"
        Me.EnableScrobbleWindowsCB.Size = New System.Drawing.Size(428, 24)
        Me.EnableScrobbleWindowsCB.TabIndex = 5
        Me.EnableScrobbleWindowsCB.Text = "Enable Scrobbling your Windows Media Player music"
        Me.EnableScrobbleWindowsCB.UseVisualStyleBackColor = True
        '
        'EnableWindowsCB
        '
        Me.EnableWindowsCB.AutoSize = True
        Me.EnableWindowsCB.Location = New System.Drawing.Point(20, 18)
        Me.EnableWindowsCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableWindowsCB.Name = "EnableWindowsCB"
        Me.EnableWindowsCB.Size = New System.Drawing.Size(307, 24)
        Me.EnableWindowsCB.TabIndex = 4
        Me.EnableWindowsCB.Text = "Enable Windows Media Player music"
        Me.EnableWindowsCB.UseVisualStyleBackColor = True
        '
        'LastFMTab
        '
        Me.LastFMTab.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.LastFMTab.Controls.Add(Me.GroupBox16)
        Me.LastFMTab.Controls.Add(Me.GroupBox14)
        Me.LastFMTab.Controls.Add(Me.GroupBox15)
        Me.LastFMTab.Controls.Add(Me.EnableLastFMCB)
        Me.LastFMTab.Location = New System.Drawing.Point(4, 29)
        Me.LastFMTab.Margin = New System.Windows.Forms.Padding(4)
        Me.LastFMTab.Name = "LastFMTab"
        Me.LastFMTab.Size = New System.Drawing.Size(830, 576)
        Me.LastFMTab.TabIndex = 5
        Me.LastFMTab.Text = "last.fm"
        Me.LastFMTab.UseVisualStyleBackColor = True
        '
        'GroupBox16
        '
        Me.GroupBox16.Controls.Add(Me.LastFMSourceCB)
        Me.GroupBox16.Controls.Add(Me.LastFMAssignToSourceCB)
        Me.GroupBox16.Controls.Add(Me.EnableLastFMRadioCB)
        Me.GroupBox16.Controls.Add(Me.EnableScrobbleLastFMCB)
        Me.GroupBox16.Location = New System.Drawing.Point(19, 380)
        Me.GroupBox16.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox16.Size = New System.Drawing.Size(767, 143)
        Me.GroupBox16.TabIndex = 12
        Me.GroupBox16.TabStop = False
        Me.GroupBox16.Text = "last.fm radio"
        '
        'LastFMSourceCB
        '
        Me.LastFMSourceCB.FormattingEnabled = True
        Me.LastFMSourceCB.Location = New System.Drawing.Point(208, 94)
        Me.LastFMSourceCB.Margin = New System.Windows.Forms.Padding(4)
        Me.LastFMSourceCB.Name = "LastFMSourceCB"
        Me.LastFMSourceCB.Size = New System.Drawing.Size(473, 28)
        Me.LastFMSourceCB.TabIndex = 11
        '
        'LastFMAssignToSourceCB
        '
        Me.LastFMAssignToSourceCB.AutoSize = True
        Me.LastFMAssignToSourceCB.Location = New System.Drawing.Point(27, 96)
        Me.LastFMAssignToSourceCB.Margin = New System.Windows.Forms.Padding(4)
        Me.LastFMAssignToSourceCB.Name = "LastFMAssignToSourceCB"
        Me.LastFMAssignToSourceCB.Size = New System.Drawing.Size(162, 24)
        Me.LastFMAssignToSourceCB.TabIndex = 10
        Me.LastFMAssignToSourceCB.Text = "Assign to source:"
        Me.LastFMAssignToSourceCB.UseVisualStyleBackColor = True
        '
        'EnableLastFMRadioCB
        '
        Me.EnableLastFMRadioCB.AutoSize = True
        Me.EnableLastFMRadioCB.Location = New System.Drawing.Point(27, 31)
        Me.EnableLastFMRadioCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableLastFMRadioCB.Name = "EnableLastFMRadioCB"
        Me.EnableLastFMRadioCB.Size = New System.Drawing.Size(422, 24)
        Me.EnableLastFMRadioCB.TabIndex = 9
        Me.EnableLastFMRadioCB.Text = "Enable last.fm radio (requires a last.fm subscription)"
        Me.EnableLastFMRadioCB.UseVisualStyleBackColor = True
        '
        'EnableScrobbleLastFMCB
        '
        Me.EnableScrobbleLastFMCB.AutoSize = True
        Me.EnableScrobbleLastFMCB.Location = New System.Drawing.Point(27, 63)
        Me.EnableScrobbleLastFMCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableScrobbleLastFMCB.Name = "EnableScrobbleLastFMCB"
        Me.EnableScrobbleLastFMCB.Size = New System.Drawing.Size(280, 24)
        Me.EnableScrobbleLastFMCB.TabIndex = 8
        Me.EnableScrobbleLastFMCB.Text = "Enable scrobbling of last.fm radio"
        Me.EnableScrobbleLastFMCB.UseVisualStyleBackColor = True
        '
        'GroupBox14
        '
        Me.GroupBox14.Controls.Add(Me.LastFMSecretKeyTB)
        Me.GroupBox14.Controls.Add(Me.LastFMAPIKeyTB)
        Me.GroupBox14.Controls.Add(Me.Label53)
        Me.GroupBox14.Controls.Add(Me.Label52)
        Me.GroupBox14.Controls.Add(Me.Panel4)
        Me.GroupBox14.Controls.Add(Me.LastFMVerifyAccountCMD)
        Me.GroupBox14.Controls.Add(Me.LastFMPasswordTB)
        Me.GroupBox14.Controls.Add(Me.LastFMUserNameTB)
        Me.GroupBox14.Controls.Add(Me.Label70)
        Me.GroupBox14.Controls.Add(Me.Label71)
        Me.GroupBox14.Location = New System.Drawing.Point(20, 65)
        Me.GroupBox14.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox14.Size = New System.Drawing.Size(765, 216)
        Me.GroupBox14.TabIndex = 7
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "Account Information (Required)"
        '
        'LastFMSecretKeyTB
        '
        Me.LastFMSecretKeyTB.Location = New System.Drawing.Point(115, 132)
        Me.LastFMSecretKeyTB.Name = "LastFMSecretKeyTB"
        Me.LastFMSecretKeyTB.Size = New System.Drawing.Size(408, 26)
        Me.LastFMSecretKeyTB.TabIndex = 10
        '
        'LastFMAPIKeyTB
        '
        Me.LastFMAPIKeyTB.Location = New System.Drawing.Point(115, 99)
        Me.LastFMAPIKeyTB.Name = "LastFMAPIKeyTB"
        Me.LastFMAPIKeyTB.Size = New System.Drawing.Size(408, 26)
        Me.LastFMAPIKeyTB.TabIndex = 9
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(8, 135)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(96, 20)
        Me.Label53.TabIndex = 8
        Me.Label53.Text = "Secret Key:"
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(8, 102)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(73, 20)
        Me.Label52.TabIndex = 7
        Me.Label52.Text = "API Key:"
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.SeaShell
        Me.Panel4.Controls.Add(Me.Label74)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(4, 174)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(757, 38)
        Me.Panel4.TabIndex = 6
        '
        'Label74
        '
        Me.Label74.AutoSize = True
        Me.Label74.Location = New System.Drawing.Point(151, 10)
        Me.Label74.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(338, 20)
        Me.Label74.TabIndex = 5
        Me.Label74.Text = "Visit http://www.last.fm to create an account"
        '
        'LastFMVerifyAccountCMD
        '
        Me.LastFMVerifyAccountCMD.Location = New System.Drawing.Point(531, 36)
        Me.LastFMVerifyAccountCMD.Margin = New System.Windows.Forms.Padding(4)
        Me.LastFMVerifyAccountCMD.Name = "LastFMVerifyAccountCMD"
        Me.LastFMVerifyAccountCMD.Size = New System.Drawing.Size(149, 38)
        Me.LastFMVerifyAccountCMD.TabIndex = 4
        Me.LastFMVerifyAccountCMD.Text = "Verify Account"
        Me.LastFMVerifyAccountCMD.UseVisualStyleBackColor = True
        '
        'LastFMPasswordTB
        '
        Me.LastFMPasswordTB.Location = New System.Drawing.Point(115, 66)
        Me.LastFMPasswordTB.Margin = New System.Windows.Forms.Padding(4)
        Me.LastFMPasswordTB.Name = "LastFMPasswordTB"
        Me.LastFMPasswordTB.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.LastFMPasswordTB.Size = New System.Drawing.Size(408, 26)
        Me.LastFMPasswordTB.TabIndex = 3
        Me.LastFMPasswordTB.UseSystemPasswordChar = True
        '
        'LastFMUserNameTB
        '
        Me.LastFMUserNameTB.Location = New System.Drawing.Point(115, 33)
        Me.LastFMUserNameTB.Margin = New System.Windows.Forms.Padding(4)
        Me.LastFMUserNameTB.Name = "LastFMUserNameTB"
        Me.LastFMUserNameTB.Size = New System.Drawing.Size(408, 26)
        Me.LastFMUserNameTB.TabIndex = 2
        '
        'Label70
        '
        Me.Label70.AutoSize = True
        Me.Label70.Location = New System.Drawing.Point(8, 69)
        Me.Label70.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(88, 20)
        Me.Label70.TabIndex = 1
        Me.Label70.Text = "Password:"
        '
        'Label71
        '
        Me.Label71.AutoSize = True
        Me.Label71.Location = New System.Drawing.Point(8, 36)
        Me.Label71.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(96, 20)
        Me.Label71.TabIndex = 0
        Me.Label71.Text = "User name:"
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.EnableLastFMScrobblingServiceCB)
        Me.GroupBox15.Location = New System.Drawing.Point(20, 292)
        Me.GroupBox15.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox15.Size = New System.Drawing.Size(768, 80)
        Me.GroupBox15.TabIndex = 11
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "last.fm Scrobbling Service"
        '
        'EnableLastFMScrobblingServiceCB
        '
        Me.EnableLastFMScrobblingServiceCB.AutoSize = True
        Me.EnableLastFMScrobblingServiceCB.Location = New System.Drawing.Point(28, 34)
        Me.EnableLastFMScrobblingServiceCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableLastFMScrobblingServiceCB.Name = "EnableLastFMScrobblingServiceCB"
        Me.EnableLastFMScrobblingServiceCB.Size = New System.Drawing.Size(493, 24)
        Me.EnableLastFMScrobblingServiceCB.TabIndex = 3
        Me.EnableLastFMScrobblingServiceCB.Text = "Enable last.fm Scrobbling Service (requires a last.fm account)"
        Me.EnableLastFMScrobblingServiceCB.UseVisualStyleBackColor = True
        '
        'EnableLastFMCB
        '
        Me.EnableLastFMCB.AutoSize = True
        Me.EnableLastFMCB.Location = New System.Drawing.Point(20, 18)
        Me.EnableLastFMCB.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableLastFMCB.Name = "EnableLastFMCB"
        Me.EnableLastFMCB.Size = New System.Drawing.Size(427, 24)
        Me.EnableLastFMCB.TabIndex = 2
        Me.EnableLastFMCB.Text = "Enable last.fm scrobbling service and/or last.fm radio"
        Me.EnableLastFMCB.UseVisualStyleBackColor = True
        '
        'AdvancedTab
        '
        Me.AdvancedTab.Controls.Add(Me.TableLayoutPanel2)
        Me.AdvancedTab.Location = New System.Drawing.Point(-10000, -10000)
        Me.AdvancedTab.Margin = New System.Windows.Forms.Padding(0)
        Me.AdvancedTab.Name = "AdvancedTab"
        Me.AdvancedTab.Size = New System.Drawing.Size(838, 609)
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label31, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel18, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 123.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(838, 609)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Label31.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(0, 0)
        Me.Label31.Margin = New System.Windows.Forms.Padding(0)
        Me.Label31.Name = "Label31"
        Me.Label31.Padding = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.Label31.Size = New System.Drawing.Size(838, 74)
        Me.Label31.TabIndex = 2
        Me.Label31.Text = resources.GetString("Label31.Text")
        '
        'TableLayoutPanel18
        '
        Me.TableLayoutPanel18.AutoSize = True
        Me.TableLayoutPanel18.ColumnCount = 1
        Me.TableLayoutPanel18.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel18.Controls.Add(Me.Trigger1Pnl, 0, 1)
        Me.TableLayoutPanel18.Controls.Add(Me.Panel2, 0, 0)
        Me.TableLayoutPanel18.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel18.Location = New System.Drawing.Point(4, 78)
        Me.TableLayoutPanel18.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel18.Name = "TableLayoutPanel18"
        Me.TableLayoutPanel18.RowCount = 3
        Me.TableLayoutPanel18.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel18.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel18.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel18.Size = New System.Drawing.Size(830, 527)
        Me.TableLayoutPanel18.TabIndex = 4
        '
        'Trigger1Pnl
        '
        Me.Trigger1Pnl.Controls.Add(Me.Trigger1SignalCB)
        Me.Trigger1Pnl.Controls.Add(Me.Label36)
        Me.Trigger1Pnl.Controls.Add(Me.Trigger1NameTB)
        Me.Trigger1Pnl.Controls.Add(Me.Label35)
        Me.Trigger1Pnl.Controls.Add(Me.Trigger1EnableCB)
        Me.Trigger1Pnl.Location = New System.Drawing.Point(0, 258)
        Me.Trigger1Pnl.Margin = New System.Windows.Forms.Padding(0)
        Me.Trigger1Pnl.Name = "Trigger1Pnl"
        Me.Trigger1Pnl.Size = New System.Drawing.Size(819, 97)
        Me.Trigger1Pnl.TabIndex = 1
        Me.Trigger1Pnl.Visible = False
        '
        'Trigger1SignalCB
        '
        Me.Trigger1SignalCB.FormattingEnabled = True
        Me.Trigger1SignalCB.Items.AddRange(New Object() {"Trigger Out signal goes Low to High", "Trigger Out signal goes High to Low", "Trigger Out signal pulses Low to High to Low", "Trigger Out signal pulses High to Low to High"})
        Me.Trigger1SignalCB.Location = New System.Drawing.Point(228, 52)
        Me.Trigger1SignalCB.Margin = New System.Windows.Forms.Padding(4)
        Me.Trigger1SignalCB.Name = "Trigger1SignalCB"
        Me.Trigger1SignalCB.Size = New System.Drawing.Size(563, 28)
        Me.Trigger1SignalCB.TabIndex = 7
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(44, 55)
        Me.Label36.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(150, 20)
        Me.Label36.TabIndex = 6
        Me.Label36.Text = "Trigger Out Signal:"
        '
        'Trigger1NameTB
        '
        Me.Trigger1NameTB.Location = New System.Drawing.Point(449, 17)
        Me.Trigger1NameTB.Margin = New System.Windows.Forms.Padding(4)
        Me.Trigger1NameTB.Name = "Trigger1NameTB"
        Me.Trigger1NameTB.Size = New System.Drawing.Size(341, 26)
        Me.Trigger1NameTB.TabIndex = 2
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(285, 21)
        Me.Label35.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(151, 20)
        Me.Label35.TabIndex = 1
        Me.Label35.Text = "Button Name in UI:"
        '
        'Trigger1EnableCB
        '
        Me.Trigger1EnableCB.AutoSize = True
        Me.Trigger1EnableCB.Location = New System.Drawing.Point(48, 20)
        Me.Trigger1EnableCB.Margin = New System.Windows.Forms.Padding(4)
        Me.Trigger1EnableCB.Name = "Trigger1EnableCB"
        Me.Trigger1EnableCB.Size = New System.Drawing.Size(195, 24)
        Me.Trigger1EnableCB.TabIndex = 0
        Me.Trigger1EnableCB.Text = "Enabled Trigger Out 1"
        Me.Trigger1EnableCB.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.GroupBox8)
        Me.Panel2.Controls.Add(Me.TriggerInSignalCB)
        Me.Panel2.Controls.Add(Me.Label34)
        Me.Panel2.Controls.Add(Me.PageSourceCB)
        Me.Panel2.Controls.Add(Me.Label33)
        Me.Panel2.Controls.Add(Me.SelectMutePageCB)
        Me.Panel2.Controls.Add(Me.Label32)
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(819, 258)
        Me.Panel2.TabIndex = 0
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.PageVolumeUseSettingRB)
        Me.GroupBox8.Controls.Add(Me.PageVolumeUseCurrentRB)
        Me.GroupBox8.Location = New System.Drawing.Point(48, 143)
        Me.GroupBox8.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox8.Size = New System.Drawing.Size(744, 98)
        Me.GroupBox8.TabIndex = 6
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Paging volume"
        '
        'PageVolumeUseSettingRB
        '
        Me.PageVolumeUseSettingRB.AutoSize = True
        Me.PageVolumeUseSettingRB.Checked = True
        Me.PageVolumeUseSettingRB.Location = New System.Drawing.Point(19, 60)
        Me.PageVolumeUseSettingRB.Margin = New System.Windows.Forms.Padding(4)
        Me.PageVolumeUseSettingRB.Name = "PageVolumeUseSettingRB"
        Me.PageVolumeUseSettingRB.Size = New System.Drawing.Size(459, 24)
        Me.PageVolumeUseSettingRB.TabIndex = 1
        Me.PageVolumeUseSettingRB.TabStop = True
        Me.PageVolumeUseSettingRB.Text = "Use the Page Volume settings in the Zones tab for paging"
        Me.PageVolumeUseSettingRB.UseVisualStyleBackColor = True
        '
        'PageVolumeUseCurrentRB
        '
        Me.PageVolumeUseCurrentRB.AutoSize = True
        Me.PageVolumeUseCurrentRB.Location = New System.Drawing.Point(19, 27)
        Me.PageVolumeUseCurrentRB.Margin = New System.Windows.Forms.Padding(4)
        Me.PageVolumeUseCurrentRB.Name = "PageVolumeUseCurrentRB"
        Me.PageVolumeUseCurrentRB.Size = New System.Drawing.Size(477, 24)
        Me.PageVolumeUseCurrentRB.TabIndex = 0
        Me.PageVolumeUseCurrentRB.Text = "Use the current zone volume for paging in all enabled zones"
        Me.PageVolumeUseCurrentRB.UseVisualStyleBackColor = True
        '
        'TriggerInSignalCB
        '
        Me.TriggerInSignalCB.FormattingEnabled = True
        Me.TriggerInSignalCB.Items.AddRange(New Object() {"Trigger in signal goes Low to High", "Trigger in signal goes High to Low"})
        Me.TriggerInSignalCB.Location = New System.Drawing.Point(228, 59)
        Me.TriggerInSignalCB.Margin = New System.Windows.Forms.Padding(4)
        Me.TriggerInSignalCB.Name = "TriggerInSignalCB"
        Me.TriggerInSignalCB.Size = New System.Drawing.Size(563, 28)
        Me.TriggerInSignalCB.TabIndex = 5
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(75, 64)
        Me.Label34.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(136, 20)
        Me.Label34.TabIndex = 4
        Me.Label34.Text = "Trigger In Signal:"
        '
        'PageSourceCB
        '
        Me.PageSourceCB.FormattingEnabled = True
        Me.PageSourceCB.Location = New System.Drawing.Point(228, 101)
        Me.PageSourceCB.Margin = New System.Windows.Forms.Padding(4)
        Me.PageSourceCB.Name = "PageSourceCB"
        Me.PageSourceCB.Size = New System.Drawing.Size(563, 28)
        Me.PageSourceCB.TabIndex = 3
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(100, 105)
        Me.Label33.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(110, 20)
        Me.Label33.TabIndex = 2
        Me.Label33.Text = "Page Source:"
        '
        'SelectMutePageCB
        '
        Me.SelectMutePageCB.FormattingEnabled = True
        Me.SelectMutePageCB.Items.AddRange(New Object() {"None", "Mute speaker on trigger in", "Page on trigger in"})
        Me.SelectMutePageCB.Location = New System.Drawing.Point(228, 21)
        Me.SelectMutePageCB.Margin = New System.Windows.Forms.Padding(4)
        Me.SelectMutePageCB.Name = "SelectMutePageCB"
        Me.SelectMutePageCB.Size = New System.Drawing.Size(563, 28)
        Me.SelectMutePageCB.TabIndex = 1
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(44, 25)
        Me.Label32.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(166, 20)
        Me.Label32.TabIndex = 0
        Me.Label32.Text = "Select Mute or Page:"
        '
        'LicenseTab
        '
        Me.LicenseTab.Controls.Add(Me.TableLayoutPanel12)
        Me.LicenseTab.Location = New System.Drawing.Point(-10000, -10000)
        Me.LicenseTab.Margin = New System.Windows.Forms.Padding(4)
        Me.LicenseTab.Name = "LicenseTab"
        Me.LicenseTab.Size = New System.Drawing.Size(838, 609)
        '
        'TableLayoutPanel12
        '
        Me.TableLayoutPanel12.AutoSize = True
        Me.TableLayoutPanel12.ColumnCount = 1
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel12.Controls.Add(Me.Label22, 0, 0)
        Me.TableLayoutPanel12.Controls.Add(Me.Panel7, 0, 1)
        Me.TableLayoutPanel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel12.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel12.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel12.Name = "TableLayoutPanel12"
        Me.TableLayoutPanel12.RowCount = 2
        Me.TableLayoutPanel12.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 71.0!))
        Me.TableLayoutPanel12.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel12.Size = New System.Drawing.Size(838, 609)
        Me.TableLayoutPanel12.TabIndex = 0
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Label22.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(0, 0)
    End Sub

End Class
