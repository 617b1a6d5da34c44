Partial Class ValroRio
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ValroRio))
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specify what types of keypads are present in your configuration, UNO-S1, UNO-S2 or both types of keypads.", Infragistics.Win.ToolTipImage.Default, "Russound Keypad Configuration", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specify what types of keypads are present in your configuration, UNO-S1, UNO-S2 or both types of keypads.", Infragistics.Win.ToolTipImage.Default, "Russound Keypad Configuration", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specify what types of keypads are present in your configuration, UNO-S1, UNO-S2 or both types of keypads.", Infragistics.Win.ToolTipImage.Default, "Russound Keypad Configuration", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specify whether you are using a NuvoNet Adapter with your Nuvo MutliZone MultiSource controller", Infragistics.Win.ToolTipImage.Default, "NuvoNet Adapter", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specify the IP Address of the Serial Server on the Barix Exstreamer to use to communicate with the MultiZone MultiSource controller", Infragistics.Win.ToolTipImage.Default, "Barix Extreamer Serial Server IP Address", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specify the PC Serial Port to use to communicate with the MultiZone MultiSource controller", Infragistics.Win.ToolTipImage.Default, "PC Serial Port", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Specify the number of MultiZone MultiSource controllers that are linked together.  For example, you can have up to 4 LanraLorXLe units.", Infragistics.Win.ToolTipImage.Default, "Number of Controllers", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Select the type of MultiZone MultiSource controller", Infragistics.Win.ToolTipImage.Default, "Controller Type", Infragistics.Win.DefaultableBoolean.[Default])
        Me.WelcomeTab = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel13 = New System.Windows.Forms.TableLayoutPanel
        Me.WelcomeRTB = New System.Windows.Forms.RichTextBox
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.Label29 = New System.Windows.Forms.Label
        Me.ControllerTab = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel15 = New System.Windows.Forms.TableLayoutPanel
        Me.DemoExplainPnl = New System.Windows.Forms.Panel
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.ControllerKeypadPnl = New System.Windows.Forms.Panel
        Me.ControllerUNOS1andS2RB = New System.Windows.Forms.RadioButton
        Me.ControllerUNOS2RB = New System.Windows.Forms.RadioButton
        Me.ControllerUNOS1RB = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.ControllerNuvoNetAdapterPnl = New System.Windows.Forms.Panel
        Me.ControllerNuvoNetAdapterCB = New System.Windows.Forms.CheckBox
        Me.KeypadTitlePnl = New System.Windows.Forms.Panel
        Me.KeypadTitleTB = New System.Windows.Forms.TextBox
        Me.Label50 = New System.Windows.Forms.Label
        Me.ControllerSerialPortPnl = New System.Windows.Forms.Panel
        Me.ControllerBarixPortTB = New System.Windows.Forms.MaskedTextBox
        Me.ControllerCOMPortUDC = New System.Windows.Forms.NumericUpDown
        Me.ControllerBarixPortRB = New System.Windows.Forms.RadioButton
        Me.ControllerCOMPortRB = New System.Windows.Forms.RadioButton
        Me.ControllerSerialPortTypeLbl = New System.Windows.Forms.Label
        Me.ControllerTypePnl = New System.Windows.Forms.Panel
        Me.ControllerUnitsUDC = New System.Windows.Forms.NumericUpDown
        Me.ControllerUnitsLbl = New System.Windows.Forms.Label
        Me.ControllerTypeCB = New System.Windows.Forms.ComboBox
        Me.ControllerTypeLbl = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.ControllerHeaderLbl = New System.Windows.Forms.Label
        Me.ControllerTbl = New System.Windows.Forms.TableLayoutPanel
        Me.SourcesTab = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.Label10 = New System.Windows.Forms.Label
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel
        Me.SourcesLB = New System.Windows.Forms.ListBox
        Me.TableLayoutPanel16 = New System.Windows.Forms.TableLayoutPanel
        Me.WebSourcesPnl = New System.Windows.Forms.Panel
        Me.WebSourcesStartPageCB = New System.Windows.Forms.ComboBox
        Me.Label51 = New System.Windows.Forms.Label
        Me.WebSourcesOptionsLB = New System.Windows.Forms.ListBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.WebSourcesDeviceCB = New System.Windows.Forms.ComboBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.OnkyoPnl = New System.Windows.Forms.Panel
        Me.OnkyoReceiverRB = New System.Windows.Forms.RadioButton
        Me.Label38 = New System.Windows.Forms.Label
        Me.OnkyoTunerRB = New System.Windows.Forms.RadioButton
        Me.EnableSiriusPnl = New System.Windows.Forms.Panel
        Me.EnableSiriusCB = New System.Windows.Forms.CheckBox
        Me.EnableXMPnl = New System.Windows.Forms.Panel
        Me.EnableXMCB = New System.Windows.Forms.CheckBox
        Me.EnableDABPnl = New System.Windows.Forms.Panel
        Me.EnableDABCB = New System.Windows.Forms.CheckBox
        Me.SourceGainPnl = New System.Windows.Forms.Panel
        Me.SourceGainValueLbl = New System.Windows.Forms.Label
        Me.SourceGainTB = New System.Windows.Forms.TrackBar
        Me.Label30 = New System.Windows.Forms.Label
        Me.SourcesSerialPnl = New System.Windows.Forms.Panel
        Me.SourcesBarixPortTB = New System.Windows.Forms.MaskedTextBox
        Me.SourcesCOMPortUDC = New System.Windows.Forms.NumericUpDown
        Me.SourcesBarixPortRB = New System.Windows.Forms.RadioButton
        Me.SourcesCOMPortRB = New System.Windows.Forms.RadioButton
        Me.Label9 = New System.Windows.Forms.Label
        Me.SourcesNuvoTunerIDPnl = New System.Windows.Forms.Panel
        Me.SourcesNuvoTunerBRB = New System.Windows.Forms.RadioButton
        Me.SourcesNuvoTunerARB = New System.Windows.Forms.RadioButton
        Me.Label8 = New System.Windows.Forms.Label
        Me.SourcesBarixAudioPnl = New System.Windows.Forms.Panel
        Me.SourcesBarixTB = New System.Windows.Forms.MaskedTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.SourcesAudioPnl = New System.Windows.Forms.Panel
        Me.SourcesAudioSpeakersCB = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.SourcesAudioCB = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.SourcesNameTypePnl = New System.Windows.Forms.Panel
        Me.SourcesTypeCB = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.SourcesNameTB = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.SpeakerConfigurationPnl = New System.Windows.Forms.Panel
        Me.RichTextBox2 = New System.Windows.Forms.RichTextBox
        Me.ZonesTab = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel
        Me.ZonesLB = New System.Windows.Forms.ListBox
        Me.TableLayoutPanel17 = New System.Windows.Forms.TableLayoutPanel
        Me.AdvZoneSettingsPnl = New System.Windows.Forms.Panel
        Me.AdvZoneSettingsCMD = New System.Windows.Forms.Button
        Me.ZoneHidePnl = New System.Windows.Forms.Panel
        Me.ZoneHideCB = New System.Windows.Forms.CheckBox
        Me.ZoneMutePagePnl = New System.Windows.Forms.Panel
        Me.ZonePageVolumeUDC = New System.Windows.Forms.NumericUpDown
        Me.Label37 = New System.Windows.Forms.Label
        Me.ZonePageMuteCB = New System.Windows.Forms.CheckBox
        Me.ZoneMaxVolumePnl = New System.Windows.Forms.Panel
        Me.ZoneMaxVolumeUDC = New System.Windows.Forms.NumericUpDown
        Me.Label17 = New System.Windows.Forms.Label
        Me.ZonePowerOnVolumePnl = New System.Windows.Forms.Panel
        Me.ZoneResetVolumeCB = New System.Windows.Forms.CheckBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.ZonePowerOnVolumeUDC = New System.Windows.Forms.NumericUpDown
        Me.LoudnessCompensationPnl = New System.Windows.Forms.Panel
        Me.ZoneLoudnessCB = New System.Windows.Forms.CheckBox
        Me.EqSettingsPnl = New System.Windows.Forms.Panel
        Me.TrebleValueLbl = New System.Windows.Forms.Label
        Me.BalanceTB = New System.Windows.Forms.TrackBar
        Me.BassValueLbl = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.BalanceValueLbl = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.BassTB = New System.Windows.Forms.TrackBar
        Me.TrebleTB = New System.Windows.Forms.TrackBar
        Me.ZoneGeneralPnl = New System.Windows.Forms.Panel
        Me.ZoneNameTB = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.ZoneGroupsTab = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel
        Me.Label11 = New System.Windows.Forms.Label
        Me.TableLayoutPanel10 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel11 = New System.Windows.Forms.TableLayoutPanel
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Panel15 = New System.Windows.Forms.Panel
        Me.ZoneGroupAddBtn = New System.Windows.Forms.Button
        Me.ZoneGroupRecordBtn = New System.Windows.Forms.Button
        Me.ZoneGroupDeleteBtn = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ZoneGroupLB = New System.Windows.Forms.ListBox
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.ZoneGroupZoneVolAdjustUDC = New System.Windows.Forms.NumericUpDown
        Me.ZoneGroupZoneMasterCB = New System.Windows.Forms.CheckBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.ZoneGroupDeleteZoneBtn = New System.Windows.Forms.Button
        Me.ZoneGroupAddZoneBtn = New System.Windows.Forms.Button
        Me.ZoneGroupsOutLB = New System.Windows.Forms.ListBox
        Me.ZoneGroupsInLB = New System.Windows.Forms.ListBox
        Me.ZoneGroupTB = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.MusicServicesTabCtrl = New System.Windows.Forms.TabControl
        Me.iPodtab = New System.Windows.Forms.TabPage
        Me.EnableScrobbleIPodCB = New System.Windows.Forms.CheckBox
        Me.EnableIPodCB = New System.Windows.Forms.CheckBox
        Me.iTunestab = New System.Windows.Forms.TabPage
        Me.GroupBox18 = New System.Windows.Forms.GroupBox
        Me.GroupBox10 = New System.Windows.Forms.GroupBox
        Me.ITunesMultiLibRB = New System.Windows.Forms.RadioButton
        Me.ITunesSingleLibRB = New System.Windows.Forms.RadioButton
        Me.Label62 = New System.Windows.Forms.Label
        Me.ITunesSyncFolderBrowseCMD = New System.Windows.Forms.Button
        Me.ITunesSyncFolderTB = New System.Windows.Forms.TextBox
        Me.EnableScrobbleITunesCB = New System.Windows.Forms.CheckBox
        Me.EnableITunesCB = New System.Windows.Forms.CheckBox
        Me.MP3tunesTab = New System.Windows.Forms.TabPage
        Me.GroupBox17 = New System.Windows.Forms.GroupBox
        Me.Panel13 = New System.Windows.Forms.Panel
        Me.Label75 = New System.Windows.Forms.Label
        Me.MP3tunesVerifyAccountCMD = New System.Windows.Forms.Button
        Me.MP3tunesPasswordTB = New System.Windows.Forms.TextBox
        Me.MP3tunesUserNameTB = New System.Windows.Forms.TextBox
        Me.Label72 = New System.Windows.Forms.Label
        Me.Label73 = New System.Windows.Forms.Label
        Me.EnableScrobbleMP3tunesCB = New System.Windows.Forms.CheckBox
        Me.EnableMP3tunesCB = New System.Windows.Forms.CheckBox
        Me.CustomInternetTab = New System.Windows.Forms.TabPage
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.TextBox12 = New System.Windows.Forms.TextBox
        Me.EnableScrobbleCustomINetCB = New System.Windows.Forms.CheckBox
        Me.EnableCustomINetCB = New System.Windows.Forms.CheckBox
        Me.RadioTimeTab = New System.Windows.Forms.TabPage
        Me.GroupBox12 = New System.Windows.Forms.GroupBox
        Me.RadioTimeLatTB = New System.Windows.Forms.TextBox
        Me.RadioTimeLongTB = New System.Windows.Forms.TextBox
        Me.Label66 = New System.Windows.Forms.Label
        Me.Label67 = New System.Windows.Forms.Label
        Me.RadioTimeZipTB = New System.Windows.Forms.TextBox
        Me.RadioTimeGeoLocationRB = New System.Windows.Forms.RadioButton
        Me.RadioTimeZipRB = New System.Windows.Forms.RadioButton
        Me.RadioTimeAutoDetectLocationRB = New System.Windows.Forms.RadioButton
        Me.GroupBox13 = New System.Windows.Forms.GroupBox
        Me.Panel14 = New System.Windows.Forms.Panel
        Me.Label76 = New System.Windows.Forms.Label
        Me.RadioTimeVerifyAccountCMD = New System.Windows.Forms.Button
        Me.RadioTimePasswordTB = New System.Windows.Forms.TextBox
        Me.RadioTimeUserNameTB = New System.Windows.Forms.TextBox
        Me.Label68 = New System.Windows.Forms.Label
        Me.Label69 = New System.Windows.Forms.Label
        Me.EnableScrobbleRadioTimeCB = New System.Windows.Forms.CheckBox
        Me.EnableRadioTimeCB = New System.Windows.Forms.CheckBox
        Me.SHOUTcastTab = New System.Windows.Forms.TabPage
        Me.SHOUTcastMinBitrateFilterCB = New System.Windows.Forms.ComboBox
        Me.SHOUTcastMaxBitrateFilterCB = New System.Windows.Forms.ComboBox
        Me.SHOUTcastListenerFilterCB = New System.Windows.Forms.ComboBox
        Me.Label63 = New System.Windows.Forms.Label
        Me.Label64 = New System.Windows.Forms.Label
        Me.Label65 = New System.Windows.Forms.Label
        Me.GroupBox11 = New System.Windows.Forms.GroupBox
        Me.SHOUTcastSortByNameRB = New System.Windows.Forms.RadioButton
        Me.SHOUTcastSortyByListenerCountRB = New System.Windows.Forms.RadioButton
        Me.EnableScrobbleSHOUTcastCB = New System.Windows.Forms.CheckBox
        Me.EnableSHOUTcastCB = New System.Windows.Forms.CheckBox
        Me.WMtab = New System.Windows.Forms.TabPage
        Me.WindowsExcludePlaylistsCLB = New System.Windows.Forms.CheckedListBox
        Me.Label61 = New System.Windows.Forms.Label
        Me.EnableScrobbleWindowsCB = New System.Windows.Forms.CheckBox
        Me.EnableWindowsCB = New System.Windows.Forms.CheckBox
        Me.LastFMTab = New System.Windows.Forms.TabPage
        Me.GroupBox16 = New System.Windows.Forms.GroupBox
        Me.LastFMSourceCB = New System.Windows.Forms.ComboBox
        Me.LastFMAssignToSourceCB = New System.Windows.Forms.CheckBox
        Me.EnableLastFMRadioCB = New System.Windows.Forms.CheckBox
        Me.EnableScrobbleLastFMCB = New System.Windows.Forms.CheckBox
        Me.GroupBox14 = New System.Windows.Forms.GroupBox
        Me.LastFMSecretKeyTB = New System.Windows.Forms.TextBox
        Me.LastFMAPIKeyTB = New System.Windows.Forms.TextBox
        Me.Label53 = New System.Windows.Forms.Label
        Me.Label52 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Label74 = New System.Windows.Forms.Label
        Me.LastFMVerifyAccountCMD = New System.Windows.Forms.Button
        Me.LastFMPasswordTB = New System.Windows.Forms.TextBox
        Me.LastFMUserNameTB = New System.Windows.Forms.TextBox
        Me.Label70 = New System.Windows.Forms.Label
        Me.Label71 = New System.Windows.Forms.Label
        Me.GroupBox15 = New System.Windows.Forms.GroupBox
        Me.EnableLastFMScrobblingServiceCB = New System.Windows.Forms.CheckBox
        Me.EnableLastFMCB = New System.Windows.Forms.CheckBox
        Me.AdvancedTab = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.Label31 = New System.Windows.Forms.Label
        Me.TableLayoutPanel18 = New System.Windows.Forms.TableLayoutPanel
        Me.Trigger1Pnl = New System.Windows.Forms.Panel
        Me.Trigger1SignalCB = New System.Windows.Forms.ComboBox
        Me.Label36 = New System.Windows.Forms.Label
        Me.Trigger1NameTB = New System.Windows.Forms.TextBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.Trigger1EnableCB = New System.Windows.Forms.CheckBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.PageVolumeUseSettingRB = New System.Windows.Forms.RadioButton
        Me.PageVolumeUseCurrentRB = New System.Windows.Forms.RadioButton
        Me.TriggerInSignalCB = New System.Windows.Forms.ComboBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.PageSourceCB = New System.Windows.Forms.ComboBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.SelectMutePageCB = New System.Windows.Forms.ComboBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.LicenseTab = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TableLayoutPanel12 = New System.Windows.Forms.TableLayoutPanel
        Me.Label22 = New System.Windows.Forms.Label
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.LicenseDeactivateBtn = New System.Windows.Forms.Button
        Me.LicenseActivateBtn = New System.Windows.Forms.Button
        Me.LicenseStatusLbl = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.LicenseTypeLbl = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.LicenseSerialNumberTB = New System.Windows.Forms.TextBox
        Me.LicenseNameTB = New System.Windows.Forms.TextBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.SummaryTab = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TableLayoutPanel14 = New System.Windows.Forms.TableLayoutPanel
        Me.Label27 = New System.Windows.Forms.Label
        Me.SummaryRTB = New System.Windows.Forms.RichTextBox
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.SummaryPrintBtn = New System.Windows.Forms.Button
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel
        Me.Label40 = New System.Windows.Forms.Label
        Me.Panel10 = New System.Windows.Forms.Panel
        Me.KPHubLB = New System.Windows.Forms.ListBox
        Me.Panel11 = New System.Windows.Forms.Panel
        Me.KPAddHubCMD = New System.Windows.Forms.Button
        Me.KPDeleteHubCMD = New System.Windows.Forms.Button
        Me.Panel12 = New System.Windows.Forms.Panel
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.KpDisplayTitleTB = New System.Windows.Forms.TextBox
        Me.Label49 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label43 = New System.Windows.Forms.Label
        Me.Label44 = New System.Windows.Forms.Label
        Me.KPID6CB = New System.Windows.Forms.ComboBox
        Me.Label45 = New System.Windows.Forms.Label
        Me.KPID5CB = New System.Windows.Forms.ComboBox
        Me.Label48 = New System.Windows.Forms.Label
        Me.KPID4CB = New System.Windows.Forms.ComboBox
        Me.Label47 = New System.Windows.Forms.Label
        Me.KPID3CB = New System.Windows.Forms.ComboBox
        Me.Label46 = New System.Windows.Forms.Label
        Me.KPID2CB = New System.Windows.Forms.ComboBox
        Me.KPID1CB = New System.Windows.Forms.ComboBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.KPHubSerialPortLbl = New System.Windows.Forms.Label
        Me.Label41 = New System.Windows.Forms.Label
        Me.Label42 = New System.Windows.Forms.Label
        Me.KPHubStatusLbl = New System.Windows.Forms.Label
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.FinishBtn = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.NextBtn = New System.Windows.Forms.Button
        Me.PreviousBtn = New System.Windows.Forms.Button
        Me.MainSetupTabCtl = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage2 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog
        Me.SyncFolderDialog = New System.Windows.Forms.FolderBrowserDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.RadioButton3 = New System.Windows.Forms.RadioButton
        Me.RadioButton4 = New System.Windows.Forms.RadioButton
        Me.WelcomeTab.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel13.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.ControllerTab.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.TableLayoutPanel15.SuspendLayout()
        Me.DemoExplainPnl.SuspendLayout()
        Me.ControllerKeypadPnl.SuspendLayout()
        Me.ControllerNuvoNetAdapterPnl.SuspendLayout()
        Me.KeypadTitlePnl.SuspendLayout()
        Me.ControllerSerialPortPnl.SuspendLayout()
        CType(Me.ControllerCOMPortUDC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ControllerTypePnl.SuspendLayout()
        CType(Me.ControllerUnitsUDC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.SourcesTab.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TableLayoutPanel16.SuspendLayout()
        Me.WebSourcesPnl.SuspendLayout()
        Me.OnkyoPnl.SuspendLayout()
        Me.EnableSiriusPnl.SuspendLayout()
        Me.EnableXMPnl.SuspendLayout()
        Me.EnableDABPnl.SuspendLayout()
        Me.SourceGainPnl.SuspendLayout()
        CType(Me.SourceGainTB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SourcesSerialPnl.SuspendLayout()
        CType(Me.SourcesCOMPortUDC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SourcesNuvoTunerIDPnl.SuspendLayout()
        Me.SourcesBarixAudioPnl.SuspendLayout()
        Me.SourcesAudioPnl.SuspendLayout()
        Me.SourcesNameTypePnl.SuspendLayout()
        Me.SpeakerConfigurationPnl.SuspendLayout()
        Me.ZonesTab.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.TableLayoutPanel17.SuspendLayout()
        Me.AdvZoneSettingsPnl.SuspendLayout()
        Me.ZoneHidePnl.SuspendLayout()
        Me.ZoneMutePagePnl.SuspendLayout()
        CType(Me.ZonePageVolumeUDC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ZoneMaxVolumePnl.SuspendLayout()
        CType(Me.ZoneMaxVolumeUDC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ZonePowerOnVolumePnl.SuspendLayout()
        CType(Me.ZonePowerOnVolumeUDC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LoudnessCompensationPnl.SuspendLayout()
        Me.EqSettingsPnl.SuspendLayout()
        CType(Me.BalanceTB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BassTB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrebleTB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ZoneGeneralPnl.SuspendLayout()
        Me.ZoneGroupsTab.SuspendLayout()
        Me.TableLayoutPanel9.SuspendLayout()
        Me.TableLayoutPanel10.SuspendLayout()
        Me.TableLayoutPanel11.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel6.SuspendLayout()
        CType(Me.ZoneGroupZoneVolAdjustUDC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl1.SuspendLayout()
        Me.MusicServicesTabCtrl.SuspendLayout()
        Me.iPodtab.SuspendLayout()
        Me.iTunestab.SuspendLayout()
        Me.GroupBox18.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.MP3tunesTab.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.CustomInternetTab.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.RadioTimeTab.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.SHOUTcastTab.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.WMtab.SuspendLayout()
        Me.LastFMTab.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.AdvancedTab.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel18.SuspendLayout()
        Me.Trigger1Pnl.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.LicenseTab.SuspendLayout()
        Me.TableLayoutPanel12.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.SummaryTab.SuspendLayout()
        Me.TableLayoutPanel14.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.MainSetupTabCtl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSetupTabCtl.SuspendLayout()
        Me.SuspendLayout()
        'WelcomeTab
        Me.WelcomeTab.Controls.Add(Me.TableLayoutPanel1)
        Me.WelcomeTab.Location = New System.Drawing.Point(-10000, -10000)
        Me.WelcomeTab.Margin = New System.Windows.Forms.Padding(4)
        Me.WelcomeTab.Name = "WelcomeTab"
        Me.WelcomeTab.Size = New System.Drawing.Size(838, 609)
        'TableLayoutPanel1
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel13, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 23.37349!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(838, 609)
        Me.TableLayoutPanel1.TabIndex = 0
        'TableLayoutPanel13
        Me.TableLayoutPanel13.ColumnCount = 1
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel13.Controls.Add(Me.WelcomeRTB, 0, 1)
        Me.TableLayoutPanel13.Controls.Add(Me.Panel9, 0, 0)
        Me.TableLayoutPanel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel13.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel13.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel13.Name = "TableLayoutPanel13"
        Me.TableLayoutPanel13.RowCount = 2
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel13.Size = New System.Drawing.Size(838, 609)
        Me.TableLayoutPanel13.TabIndex = 0
        'WelcomeRTB
        Me.WelcomeRTB.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.WelcomeRTB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WelcomeRTB.BulletIndent = 40
        Me.WelcomeRTB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WelcomeRTB.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WelcomeRTB.Location = New System.Drawing.Point(13, 86)
        Me.WelcomeRTB.Margin = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.WelcomeRTB.Name = "WelcomeRTB"
        Me.WelcomeRTB.ReadOnly = True
        Me.WelcomeRTB.Size = New System.Drawing.Size(812, 1392)
        Me.WelcomeRTB.TabIndex = 4
        Me.WelcomeRTB.Text = resources.GetString("WelcomeRTB.Text")
        'Panel9
        Me.Panel9.Controls.Add(Me.Label29)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(0, 0)
        Me.Panel9.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(838, 74)
        Me.Panel9.TabIndex = 5
        'Label29
        Me.Label29.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Label29.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(0, 0)
        Me.Label29.Margin = New System.Windows.Forms.Padding(0)
        Me.Label29.Name = "Label29"
        Me.Label29.Padding = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.Label29.Size = New System.Drawing.Size(838, 74)
        Me.Label29.TabIndex = 6
        Me.Label29.Text = "Welcome to the LanraLor® Setup Wizard"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'ControllerTab
        Me.ControllerTab.Controls.Add(Me.TableLayoutPanel5)
        Me.ControllerTab.Controls.Add(Me.ControllerTbl)
        Me.ControllerTab.Location = New System.Drawing.Point(-10000, -10000)
        Me.ControllerTab.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerTab.Name = "ControllerTab"
        Me.ControllerTab.Size = New System.Drawing.Size(838, 609)
        'TableLayoutPanel5
        Me.TableLayoutPanel5.ColumnCount = 1
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.TableLayoutPanel15, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.Panel3, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel5.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 2
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(838, 609)
        Me.TableLayoutPanel5.TabIndex = 2
        'TableLayoutPanel15
        Me.TableLayoutPanel15.AutoSize = True
        Me.TableLayoutPanel15.ColumnCount = 1
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel15.Controls.Add(Me.DemoExplainPnl, 0, 6)
        Me.TableLayoutPanel15.Controls.Add(Me.ControllerKeypadPnl, 0, 5)
        Me.TableLayoutPanel15.Controls.Add(Me.ControllerNuvoNetAdapterPnl, 0, 3)
        Me.TableLayoutPanel15.Controls.Add(Me.KeypadTitlePnl, 0, 2)
        Me.TableLayoutPanel15.Controls.Add(Me.ControllerSerialPortPnl, 0, 1)
        Me.TableLayoutPanel15.Controls.Add(Me.ControllerTypePnl, 0, 0)
        Me.TableLayoutPanel15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel15.Location = New System.Drawing.Point(0, 74)
        Me.TableLayoutPanel15.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel15.Name = "TableLayoutPanel15"
        Me.TableLayoutPanel15.RowCount = 8
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 283.0!))
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel15.Size = New System.Drawing.Size(838, 535)
        Me.TableLayoutPanel15.TabIndex = 3
        'DemoExplainPnl
        Me.DemoExplainPnl.AutoScroll = True
        Me.DemoExplainPnl.AutoSize = True
        Me.DemoExplainPnl.Controls.Add(Me.RichTextBox1)
        Me.DemoExplainPnl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DemoExplainPnl.Location = New System.Drawing.Point(13, 428)
        Me.DemoExplainPnl.Margin = New System.Windows.Forms.Padding(13, 12, 13, 12)
        Me.DemoExplainPnl.Name = "DemoExplainPnl"
        Me.DemoExplainPnl.Size = New System.Drawing.Size(812, 259)
        Me.DemoExplainPnl.TabIndex = 8
        'RichTextBox1
        Me.RichTextBox1.BackColor = System.Drawing.Color.SeaShell
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.RichTextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox1.Location = New System.Drawing.Point(0, 0)
        Me.RichTextBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.RichTextBox1.Size = New System.Drawing.Size(812, 259)
        Me.RichTextBox1.TabIndex = 3
        Me.RichTextBox1.Text = resources.GetString("RichTextBox1.Text")
        'ControllerKeypadPnl
        Me.ControllerKeypadPnl.AutoSize = True
        Me.ControllerKeypadPnl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ControllerKeypadPnl.Controls.Add(Me.ControllerUNOS1andS2RB)
        Me.ControllerKeypadPnl.Controls.Add(Me.ControllerUNOS2RB)
        Me.ControllerKeypadPnl.Controls.Add(Me.ControllerUNOS1RB)
        Me.ControllerKeypadPnl.Controls.Add(Me.Label2)
        Me.ControllerKeypadPnl.Location = New System.Drawing.Point(0, 291)
        Me.ControllerKeypadPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.ControllerKeypadPnl.Name = "ControllerKeypadPnl"
        Me.ControllerKeypadPnl.Size = New System.Drawing.Size(397, 125)
        Me.ControllerKeypadPnl.TabIndex = 4
        'ControllerUNOS1andS2RB
        Me.ControllerUNOS1andS2RB.AutoSize = True
        Me.ControllerUNOS1andS2RB.Location = New System.Drawing.Point(57, 97)
        Me.ControllerUNOS1andS2RB.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerUNOS1andS2RB.Name = "ControllerUNOS1andS2RB"
        Me.ControllerUNOS1andS2RB.Size = New System.Drawing.Size(336, 24)
        Me.ControllerUNOS1andS2RB.TabIndex = 3
        Me.ControllerUNOS1andS2RB.TabStop = True
        Me.ControllerUNOS1andS2RB.Text = "Both Russound UNO-S1 and S2 keypads"
        UltraToolTipInfo1.ToolTipText = "Specify what types of keypads are present in your configuration, UNO-S1, UNO-S2 o" & _
            "r both types of keypads."
        UltraToolTipInfo1.ToolTipTitle = "Russound Keypad Configuration"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ControllerUNOS1andS2RB, UltraToolTipInfo1)
        Me.ControllerUNOS1andS2RB.UseVisualStyleBackColor = True
        'ControllerUNOS2RB
        Me.ControllerUNOS2RB.AutoSize = True
        Me.ControllerUNOS2RB.Location = New System.Drawing.Point(57, 68)
        Me.ControllerUNOS2RB.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerUNOS2RB.Name = "ControllerUNOS2RB"
        Me.ControllerUNOS2RB.Size = New System.Drawing.Size(274, 24)
        Me.ControllerUNOS2RB.TabIndex = 2
        Me.ControllerUNOS2RB.TabStop = True
        Me.ControllerUNOS2RB.Text = "Russound UNO-S2 keypads only"
        UltraToolTipInfo2.ToolTipText = "Specify what types of keypads are present in your configuration, UNO-S1, UNO-S2 o" & _
            "r both types of keypads."
        UltraToolTipInfo2.ToolTipTitle = "Russound Keypad Configuration"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ControllerUNOS2RB, UltraToolTipInfo2)
        Me.ControllerUNOS2RB.UseVisualStyleBackColor = True
        'ControllerUNOS1RB
        Me.ControllerUNOS1RB.AutoSize = True
        Me.ControllerUNOS1RB.Location = New System.Drawing.Point(57, 38)
        Me.ControllerUNOS1RB.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerUNOS1RB.Name = "ControllerUNOS1RB"
        Me.ControllerUNOS1RB.Size = New System.Drawing.Size(274, 24)
        Me.ControllerUNOS1RB.TabIndex = 1
        Me.ControllerUNOS1RB.TabStop = True
        Me.ControllerUNOS1RB.Text = "Russound UNO-S1 keypads only"
        UltraToolTipInfo3.ToolTipText = "Specify what types of keypads are present in your configuration, UNO-S1, UNO-S2 o" & _
            "r both types of keypads."
        UltraToolTipInfo3.ToolTipTitle = "Russound Keypad Configuration"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ControllerUNOS1RB, UltraToolTipInfo3)
        Me.ControllerUNOS1RB.UseVisualStyleBackColor = True
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(25, 14)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(357, 20)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Select the type of Russound keypads installed:"
        'ControllerNuvoNetAdapterPnl
        Me.ControllerNuvoNetAdapterPnl.AutoSize = True
        Me.ControllerNuvoNetAdapterPnl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ControllerNuvoNetAdapterPnl.Controls.Add(Me.ControllerNuvoNetAdapterCB)
        Me.ControllerNuvoNetAdapterPnl.Location = New System.Drawing.Point(0, 248)
        Me.ControllerNuvoNetAdapterPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.ControllerNuvoNetAdapterPnl.Name = "ControllerNuvoNetAdapterPnl"
        Me.ControllerNuvoNetAdapterPnl.Size = New System.Drawing.Size(317, 43)
        Me.ControllerNuvoNetAdapterPnl.TabIndex = 3
        'ControllerNuvoNetAdapterCB
        Me.ControllerNuvoNetAdapterCB.AutoSize = True
        Me.ControllerNuvoNetAdapterCB.Location = New System.Drawing.Point(25, 15)
        Me.ControllerNuvoNetAdapterCB.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerNuvoNetAdapterCB.Name = "ControllerNuvoNetAdapterCB"
        Me.ControllerNuvoNetAdapterCB.Size = New System.Drawing.Size(288, 24)
        Me.ControllerNuvoNetAdapterCB.TabIndex = 0
        Me.ControllerNuvoNetAdapterCB.Text = "Are you using a NuvoNet Adapter?"
        UltraToolTipInfo4.ToolTipText = "Specify whether you are using a NuvoNet Adapter with your Nuvo MutliZone MultiSou" & _
            "rce controller"
        UltraToolTipInfo4.ToolTipTitle = "NuvoNet Adapter"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ControllerNuvoNetAdapterCB, UltraToolTipInfo4)
        Me.ControllerNuvoNetAdapterCB.UseVisualStyleBackColor = True
        'KeypadTitlePnl
        Me.KeypadTitlePnl.AutoSize = True
        Me.KeypadTitlePnl.Controls.Add(Me.KeypadTitleTB)
        Me.KeypadTitlePnl.Controls.Add(Me.Label50)
        Me.KeypadTitlePnl.Location = New System.Drawing.Point(0, 186)
        Me.KeypadTitlePnl.Margin = New System.Windows.Forms.Padding(0)
        Me.KeypadTitlePnl.Name = "KeypadTitlePnl"
        Me.KeypadTitlePnl.Size = New System.Drawing.Size(794, 62)
        Me.KeypadTitlePnl.TabIndex = 7
        'KeypadTitleTB
        Me.KeypadTitleTB.Location = New System.Drawing.Point(429, 20)
        Me.KeypadTitleTB.Margin = New System.Windows.Forms.Padding(4)
        Me.KeypadTitleTB.MaxLength = 15
        Me.KeypadTitleTB.Name = "KeypadTitleTB"
        Me.KeypadTitleTB.Size = New System.Drawing.Size(361, 26)
        Me.KeypadTitleTB.TabIndex = 1
        'Label50
        Me.Label50.Location = New System.Drawing.Point(20, 20)
        Me.Label50.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(393, 42)
        Me.Label50.TabIndex = 0
        Me.Label50.Text = "Enter the name to display on your LanraLor Keypads:"
        'ControllerSerialPortPnl
        Me.ControllerSerialPortPnl.AutoSize = True
        Me.ControllerSerialPortPnl.Controls.Add(Me.ControllerBarixPortTB)
        Me.ControllerSerialPortPnl.Controls.Add(Me.ControllerCOMPortUDC)
        Me.ControllerSerialPortPnl.Controls.Add(Me.ControllerBarixPortRB)
        Me.ControllerSerialPortPnl.Controls.Add(Me.ControllerCOMPortRB)
        Me.ControllerSerialPortPnl.Controls.Add(Me.ControllerSerialPortTypeLbl)
        Me.ControllerSerialPortPnl.Location = New System.Drawing.Point(0, 83)
        Me.ControllerSerialPortPnl.Margin = New System.Windows.Forms.Padding(0)
        Me.ControllerSerialPortPnl.Name = "ControllerSerialPortPnl"
        Me.ControllerSerialPortPnl.Size = New System.Drawing.Size(589, 103)
        Me.ControllerSerialPortPnl.TabIndex = 2
        'ControllerBarixPortTB
        Me.ControllerBarixPortTB.Location = New System.Drawing.Point(429, 73)
        Me.ControllerBarixPortTB.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerBarixPortTB.Name = "ControllerBarixPortTB"
        Me.ControllerBarixPortTB.Size = New System.Drawing.Size(156, 26)
        Me.ControllerBarixPortTB.TabIndex = 4
        UltraToolTipInfo5.ToolTipText = "Specify the IP Address of the Serial Server on the Barix Exstreamer to use to com" & _
            "municate with the MultiZone MultiSource controller"
        UltraToolTipInfo5.ToolTipTitle = "Barix Extreamer Serial Server IP Address"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ControllerBarixPortTB, UltraToolTipInfo5)
        'ControllerCOMPortUDC
        Me.ControllerCOMPortUDC.Location = New System.Drawing.Point(273, 46)
        Me.ControllerCOMPortUDC.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerCOMPortUDC.Name = "ControllerCOMPortUDC"
        Me.ControllerCOMPortUDC.Size = New System.Drawing.Size(52, 26)
        Me.ControllerCOMPortUDC.TabIndex = 3
        UltraToolTipInfo6.ToolTipText = "Specify the PC Serial Port to use to communicate with the MultiZone MultiSource " & _
            "controller"
        UltraToolTipInfo6.ToolTipTitle = "PC Serial Port"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ControllerCOMPortUDC, UltraToolTipInfo6)
        'ControllerBarixPortRB
        Me.ControllerBarixPortRB.AutoSize = True
        Me.ControllerBarixPortRB.Location = New System.Drawing.Point(57, 74)
        Me.ControllerBarixPortRB.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerBarixPortRB.Name = "ControllerBarixPortRB"
        Me.ControllerBarixPortRB.Size = New System.Drawing.Size(354, 24)
        Me.ControllerBarixPortRB.TabIndex = 2
        Me.ControllerBarixPortRB.TabStop = True
        Me.ControllerBarixPortRB.Text = "Barix Exstreamer Serial Server IP Address:"
        Me.ControllerBarixPortRB.UseVisualStyleBackColor = True
        'ControllerCOMPortRB
        Me.ControllerCOMPortRB.AutoSize = True
        Me.ControllerCOMPortRB.Location = New System.Drawing.Point(57, 46)
        Me.ControllerCOMPortRB.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerCOMPortRB.Name = "ControllerCOMPortRB"
        Me.ControllerCOMPortRB.Size = New System.Drawing.Size(203, 24)
        Me.ControllerCOMPortRB.TabIndex = 1
        Me.ControllerCOMPortRB.TabStop = True
        Me.ControllerCOMPortRB.Text = "PC Serial (COM:) Port:"
        Me.ControllerCOMPortRB.UseVisualStyleBackColor = True
        'ControllerSerialPortTypeLbl
        Me.ControllerSerialPortTypeLbl.AutoSize = True
        Me.ControllerSerialPortTypeLbl.Location = New System.Drawing.Point(21, 16)
        Me.ControllerSerialPortTypeLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ControllerSerialPortTypeLbl.Name = "ControllerSerialPortTypeLbl"
        Me.ControllerSerialPortTypeLbl.Size = New System.Drawing.Size(511, 20)
        Me.ControllerSerialPortTypeLbl.TabIndex = 0
        Me.ControllerSerialPortTypeLbl.Text = "Configure the serial port to use to communicate with this controller:"
        'ControllerTypePnl
        Me.ControllerTypePnl.AutoSize = True
        Me.ControllerTypePnl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ControllerTypePnl.Controls.Add(Me.ControllerUnitsUDC)
        Me.ControllerTypePnl.Controls.Add(Me.ControllerUnitsLbl)
        Me.ControllerTypePnl.Controls.Add(Me.ControllerTypeCB)
        Me.ControllerTypePnl.Controls.Add(Me.ControllerTypeLbl)
        Me.ControllerTypePnl.Location = New System.Drawing.Point(0, 0)
        Me.ControllerTypePnl.Margin = New System.Windows.Forms.Padding(0)
        Me.ControllerTypePnl.Name = "ControllerTypePnl"
        Me.ControllerTypePnl.Size = New System.Drawing.Size(794, 83)
        Me.ControllerTypePnl.TabIndex = 1
        'ControllerUnitsUDC
        Me.ControllerUnitsUDC.Location = New System.Drawing.Point(429, 53)
        Me.ControllerUnitsUDC.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerUnitsUDC.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ControllerUnitsUDC.Name = "ControllerUnitsUDC"
        Me.ControllerUnitsUDC.Size = New System.Drawing.Size(51, 26)
        Me.ControllerUnitsUDC.TabIndex = 3
        UltraToolTipInfo7.ToolTipText = "Specify the number of MultiZone MultiSource controllers that are linked together." & _
            "  For example, you can have up to 4 LanraLorXLe units."
        UltraToolTipInfo7.ToolTipTitle = "Number of Controllers"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ControllerUnitsUDC, UltraToolTipInfo7)
        Me.ControllerUnitsUDC.Value = New Decimal(New Integer() {1, 0, 0, 0})
        'ControllerUnitsLbl
        Me.ControllerUnitsLbl.AutoSize = True
        Me.ControllerUnitsLbl.Location = New System.Drawing.Point(20, 53)
        Me.ControllerUnitsLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ControllerUnitsLbl.Name = "ControllerUnitsLbl"
        Me.ControllerUnitsLbl.Size = New System.Drawing.Size(379, 20)
        Me.ControllerUnitsLbl.TabIndex = 2
        Me.ControllerUnitsLbl.Text = "Number of MultiZone MultiSource controller units:"
        'ControllerTypeCB
        Me.ControllerTypeCB.FormattingEnabled = True
        Me.ControllerTypeCB.Location = New System.Drawing.Point(429, 16)
        Me.ControllerTypeCB.Margin = New System.Windows.Forms.Padding(4)
        Me.ControllerTypeCB.Name = "ControllerTypeCB"
        Me.ControllerTypeCB.Size = New System.Drawing.Size(361, 28)
        Me.ControllerTypeCB.TabIndex = 1
        UltraToolTipInfo8.ToolTipText = "Select the type of MultiZone MultiSource controller"
        UltraToolTipInfo8.ToolTipTitle = "Controller Type"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ControllerTypeCB, UltraToolTipInfo8)
        'ControllerTypeLbl
        Me.ControllerTypeLbl.AutoSize = True
        Me.ControllerTypeLbl.Location = New System.Drawing.Point(20, 20)
        Me.ControllerTypeLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ControllerTypeLbl.Name = "ControllerTypeLbl"
        Me.ControllerTypeLbl.Size = New System.Drawing.Size(383, 20)
        Me.ControllerTypeLbl.TabIndex = 0
        Me.ControllerTypeLbl.Text = "Select your MultiZone MultiSource Controller type:"
        'Panel3
        Me.Panel3.AutoSize = True
        Me.Panel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel3.Controls.Add(Me.ControllerHeaderLbl)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(838, 74)
        Me.Panel3.TabIndex = 3
        'ControllerHeaderLbl
        Me.ControllerHeaderLbl.BackColor = System.Drawing.Color.LightSkyBlue
        Me.ControllerHeaderLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ControllerHeaderLbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ControllerHeaderLbl.Location = New System.Drawing.Point(0, 0)
        Me.ControllerHeaderLbl.Margin = New System.Windows.Forms.Padding(0)
        Me.ControllerHeaderLbl.Name = "ControllerHeaderLbl"
        Me.ControllerHeaderLbl.Size = New System.Drawing.Size(838, 74)
        Me.ControllerHeaderLbl.TabIndex = 2
        Me.ControllerHeaderLbl.Text = resources.GetString("ControllerHeaderLbl.Text")
        Me.ControllerHeaderLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'ControllerTbl
        Me.ControllerTbl.AutoSize = True
        Me.ControllerTbl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ControllerTbl.ColumnCount = 1
        Me.ControllerTbl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Call Me.InitializeComponentPart2()
        Call Me.InitializeComponentPart3()
        Call Me.InitializeComponentPart4()
        Call Me.InitializeComponentPart5()
    End Sub

End Class
