<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvZoneSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdvZoneSettings))
        Me.AZSPowerOnCB = New System.Windows.Forms.CheckBox
        Me.AZSPowerOnBCXCB = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.AZSPowerOnMacroCB = New System.Windows.Forms.ComboBox
        Me.AZSPowerOffMacroCB = New System.Windows.Forms.ComboBox
        Me.AZSPowerOffBCXCB = New System.Windows.Forms.ComboBox
        Me.AZSPowerOffCB = New System.Windows.Forms.CheckBox
        Me.AZSMuteOnMacroCB = New System.Windows.Forms.ComboBox
        Me.AZSMuteOnBCXCB = New System.Windows.Forms.ComboBox
        Me.AZSMuteOnCB = New System.Windows.Forms.CheckBox
        Me.AZSMuteOffMacroCB = New System.Windows.Forms.ComboBox
        Me.AZSMuteOffBCXCB = New System.Windows.Forms.ComboBox
        Me.AZSMuteOffCB = New System.Windows.Forms.CheckBox
        Me.AZSVolumeUpMacroCB = New System.Windows.Forms.ComboBox
        Me.AZSVolumeUpBCXCB = New System.Windows.Forms.ComboBox
        Me.AZSVolumeUpCB = New System.Windows.Forms.CheckBox
        Me.AZSVolumeDownMacroCB = New System.Windows.Forms.ComboBox
        Me.AZSVolumeDownBCXCB = New System.Windows.Forms.ComboBox
        Me.AZSVolumeDownCB = New System.Windows.Forms.CheckBox
        Me.AZSVolumeChangedUDC = New System.Windows.Forms.NumericUpDown
        Me.AZSVolumeChangedMacroCB = New System.Windows.Forms.ComboBox
        Me.AZSVolumeChangedBCXCB = New System.Windows.Forms.ComboBox
        Me.AZSVolumeChangedCB = New System.Windows.Forms.CheckBox
        Me.AZSSourceChangedUDC = New System.Windows.Forms.NumericUpDown
        Me.AZSSourceChangedMacroCB = New System.Windows.Forms.ComboBox
        Me.AZSSourceChangedBCXCB = New System.Windows.Forms.ComboBox
        Me.AZSSourceChangedCB = New System.Windows.Forms.CheckBox
        Me.AZSSaveCMD = New System.Windows.Forms.Button
        Me.AZSCancelCMD = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.BCXDevicesDiscoveredLbl = New System.Windows.Forms.Label
        Me.FixedVolEnableCB = New System.Windows.Forms.CheckBox
        Me.FixedVolTB = New System.Windows.Forms.TrackBar
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.FixedVolLbl = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        CType(Me.AZSVolumeChangedUDC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AZSSourceChangedUDC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FixedVolTB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'AZSPowerOnCB
        '
        Me.AZSPowerOnCB.AutoSize = True
        Me.AZSPowerOnCB.Location = New System.Drawing.Point(9, 57)
        Me.AZSPowerOnCB.Name = "AZSPowerOnCB"
        Me.AZSPowerOnCB.Size = New System.Drawing.Size(73, 17)
        Me.AZSPowerOnCB.TabIndex = 0
        Me.AZSPowerOnCB.Text = "Power On"
        Me.AZSPowerOnCB.UseVisualStyleBackColor = True
        '
        'AZSPowerOnBCXCB
        '
        Me.AZSPowerOnBCXCB.FormattingEnabled = True
        Me.AZSPowerOnBCXCB.Location = New System.Drawing.Point(121, 55)
        Me.AZSPowerOnBCXCB.Name = "AZSPowerOnBCXCB"
        Me.AZSPowerOnBCXCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSPowerOnBCXCB.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Zone Event"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(152, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "BCX Device"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(284, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Macro To Trigger"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(420, 30)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(89, 44)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Save Value in BCX User Variable"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'AZSPowerOnMacroCB
        '
        Me.AZSPowerOnMacroCB.FormattingEnabled = True
        Me.AZSPowerOnMacroCB.Location = New System.Drawing.Point(271, 55)
        Me.AZSPowerOnMacroCB.Name = "AZSPowerOnMacroCB"
        Me.AZSPowerOnMacroCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSPowerOnMacroCB.TabIndex = 6
        '
        'AZSPowerOffMacroCB
        '
        Me.AZSPowerOffMacroCB.FormattingEnabled = True
        Me.AZSPowerOffMacroCB.Location = New System.Drawing.Point(271, 82)
        Me.AZSPowerOffMacroCB.Name = "AZSPowerOffMacroCB"
        Me.AZSPowerOffMacroCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSPowerOffMacroCB.TabIndex = 10
        '
        'AZSPowerOffBCXCB
        '
        Me.AZSPowerOffBCXCB.FormattingEnabled = True
        Me.AZSPowerOffBCXCB.Location = New System.Drawing.Point(121, 82)
        Me.AZSPowerOffBCXCB.Name = "AZSPowerOffBCXCB"
        Me.AZSPowerOffBCXCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSPowerOffBCXCB.TabIndex = 9
        '
        'AZSPowerOffCB
        '
        Me.AZSPowerOffCB.AutoSize = True
        Me.AZSPowerOffCB.Location = New System.Drawing.Point(9, 82)
        Me.AZSPowerOffCB.Name = "AZSPowerOffCB"
        Me.AZSPowerOffCB.Size = New System.Drawing.Size(73, 17)
        Me.AZSPowerOffCB.TabIndex = 8
        Me.AZSPowerOffCB.Text = "Power Off"
        Me.AZSPowerOffCB.UseVisualStyleBackColor = True
        '
        'AZSMuteOnMacroCB
        '
        Me.AZSMuteOnMacroCB.FormattingEnabled = True
        Me.AZSMuteOnMacroCB.Location = New System.Drawing.Point(271, 109)
        Me.AZSMuteOnMacroCB.Name = "AZSMuteOnMacroCB"
        Me.AZSMuteOnMacroCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSMuteOnMacroCB.TabIndex = 14
        '
        'AZSMuteOnBCXCB
        '
        Me.AZSMuteOnBCXCB.FormattingEnabled = True
        Me.AZSMuteOnBCXCB.Location = New System.Drawing.Point(121, 109)
        Me.AZSMuteOnBCXCB.Name = "AZSMuteOnBCXCB"
        Me.AZSMuteOnBCXCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSMuteOnBCXCB.TabIndex = 13
        '
        'AZSMuteOnCB
        '
        Me.AZSMuteOnCB.AutoSize = True
        Me.AZSMuteOnCB.Location = New System.Drawing.Point(9, 109)
        Me.AZSMuteOnCB.Name = "AZSMuteOnCB"
        Me.AZSMuteOnCB.Size = New System.Drawing.Size(67, 17)
        Me.AZSMuteOnCB.TabIndex = 12
        Me.AZSMuteOnCB.Text = "Mute On"
        Me.AZSMuteOnCB.UseVisualStyleBackColor = True
        '
        'AZSMuteOffMacroCB
        '
        Me.AZSMuteOffMacroCB.FormattingEnabled = True
        Me.AZSMuteOffMacroCB.Location = New System.Drawing.Point(271, 136)
        Me.AZSMuteOffMacroCB.Name = "AZSMuteOffMacroCB"
        Me.AZSMuteOffMacroCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSMuteOffMacroCB.TabIndex = 18
        '
        'AZSMuteOffBCXCB
        '
        Me.AZSMuteOffBCXCB.FormattingEnabled = True
        Me.AZSMuteOffBCXCB.Location = New System.Drawing.Point(121, 136)
        Me.AZSMuteOffBCXCB.Name = "AZSMuteOffBCXCB"
        Me.AZSMuteOffBCXCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSMuteOffBCXCB.TabIndex = 17
        '
        'AZSMuteOffCB
        '
        Me.AZSMuteOffCB.AutoSize = True
        Me.AZSMuteOffCB.Location = New System.Drawing.Point(9, 136)
        Me.AZSMuteOffCB.Name = "AZSMuteOffCB"
        Me.AZSMuteOffCB.Size = New System.Drawing.Size(67, 17)
        Me.AZSMuteOffCB.TabIndex = 16
        Me.AZSMuteOffCB.Text = "Mute Off"
        Me.AZSMuteOffCB.UseVisualStyleBackColor = True
        '
        'AZSVolumeUpMacroCB
        '
        Me.AZSVolumeUpMacroCB.FormattingEnabled = True
        Me.AZSVolumeUpMacroCB.Location = New System.Drawing.Point(271, 163)
        Me.AZSVolumeUpMacroCB.Name = "AZSVolumeUpMacroCB"
        Me.AZSVolumeUpMacroCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSVolumeUpMacroCB.TabIndex = 22
        '
        'AZSVolumeUpBCXCB
        '
        Me.AZSVolumeUpBCXCB.FormattingEnabled = True
        Me.AZSVolumeUpBCXCB.Location = New System.Drawing.Point(121, 163)
        Me.AZSVolumeUpBCXCB.Name = "AZSVolumeUpBCXCB"
        Me.AZSVolumeUpBCXCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSVolumeUpBCXCB.TabIndex = 21
        '
        'AZSVolumeUpCB
        '
        Me.AZSVolumeUpCB.AutoSize = True
        Me.AZSVolumeUpCB.Location = New System.Drawing.Point(9, 163)
        Me.AZSVolumeUpCB.Name = "AZSVolumeUpCB"
        Me.AZSVolumeUpCB.Size = New System.Drawing.Size(78, 17)
        Me.AZSVolumeUpCB.TabIndex = 20
        Me.AZSVolumeUpCB.Text = "Volume Up"
        Me.AZSVolumeUpCB.UseVisualStyleBackColor = True
        '
        'AZSVolumeDownMacroCB
        '
        Me.AZSVolumeDownMacroCB.FormattingEnabled = True
        Me.AZSVolumeDownMacroCB.Location = New System.Drawing.Point(271, 190)
        Me.AZSVolumeDownMacroCB.Name = "AZSVolumeDownMacroCB"
        Me.AZSVolumeDownMacroCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSVolumeDownMacroCB.TabIndex = 26
        '
        'AZSVolumeDownBCXCB
        '
        Me.AZSVolumeDownBCXCB.FormattingEnabled = True
        Me.AZSVolumeDownBCXCB.Location = New System.Drawing.Point(121, 190)
        Me.AZSVolumeDownBCXCB.Name = "AZSVolumeDownBCXCB"
        Me.AZSVolumeDownBCXCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSVolumeDownBCXCB.TabIndex = 25
        '
        'AZSVolumeDownCB
        '
        Me.AZSVolumeDownCB.AutoSize = True
        Me.AZSVolumeDownCB.Location = New System.Drawing.Point(9, 190)
        Me.AZSVolumeDownCB.Name = "AZSVolumeDownCB"
        Me.AZSVolumeDownCB.Size = New System.Drawing.Size(92, 17)
        Me.AZSVolumeDownCB.TabIndex = 24
        Me.AZSVolumeDownCB.Text = "Volume Down"
        Me.AZSVolumeDownCB.UseVisualStyleBackColor = True
        '
        'AZSVolumeChangedUDC
        '
        Me.AZSVolumeChangedUDC.Location = New System.Drawing.Point(420, 217)
        Me.AZSVolumeChangedUDC.Maximum = New Decimal(New Integer() {29, 0, 0, 0})
        Me.AZSVolumeChangedUDC.Name = "AZSVolumeChangedUDC"
        Me.AZSVolumeChangedUDC.Size = New System.Drawing.Size(89, 20)
        Me.AZSVolumeChangedUDC.TabIndex = 31
        '
        'AZSVolumeChangedMacroCB
        '
        Me.AZSVolumeChangedMacroCB.FormattingEnabled = True
        Me.AZSVolumeChangedMacroCB.Location = New System.Drawing.Point(271, 217)
        Me.AZSVolumeChangedMacroCB.Name = "AZSVolumeChangedMacroCB"
        Me.AZSVolumeChangedMacroCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSVolumeChangedMacroCB.TabIndex = 30
        '
        'AZSVolumeChangedBCXCB
        '
        Me.AZSVolumeChangedBCXCB.FormattingEnabled = True
        Me.AZSVolumeChangedBCXCB.Location = New System.Drawing.Point(121, 217)
        Me.AZSVolumeChangedBCXCB.Name = "AZSVolumeChangedBCXCB"
        Me.AZSVolumeChangedBCXCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSVolumeChangedBCXCB.TabIndex = 29
        '
        'AZSVolumeChangedCB
        '
        Me.AZSVolumeChangedCB.AutoSize = True
        Me.AZSVolumeChangedCB.Location = New System.Drawing.Point(9, 217)
        Me.AZSVolumeChangedCB.Name = "AZSVolumeChangedCB"
        Me.AZSVolumeChangedCB.Size = New System.Drawing.Size(107, 17)
        Me.AZSVolumeChangedCB.TabIndex = 28
        Me.AZSVolumeChangedCB.Text = "Volume Changed"
        Me.AZSVolumeChangedCB.UseVisualStyleBackColor = True
        '
        'AZSSourceChangedUDC
        '
        Me.AZSSourceChangedUDC.Location = New System.Drawing.Point(420, 244)
        Me.AZSSourceChangedUDC.Maximum = New Decimal(New Integer() {29, 0, 0, 0})
        Me.AZSSourceChangedUDC.Name = "AZSSourceChangedUDC"
        Me.AZSSourceChangedUDC.Size = New System.Drawing.Size(89, 20)
        Me.AZSSourceChangedUDC.TabIndex = 35
        '
        'AZSSourceChangedMacroCB
        '
        Me.AZSSourceChangedMacroCB.FormattingEnabled = True
        Me.AZSSourceChangedMacroCB.Location = New System.Drawing.Point(271, 244)
        Me.AZSSourceChangedMacroCB.Name = "AZSSourceChangedMacroCB"
        Me.AZSSourceChangedMacroCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSSourceChangedMacroCB.TabIndex = 34
        '
        'AZSSourceChangedBCXCB
        '
        Me.AZSSourceChangedBCXCB.FormattingEnabled = True
        Me.AZSSourceChangedBCXCB.Location = New System.Drawing.Point(121, 244)
        Me.AZSSourceChangedBCXCB.Name = "AZSSourceChangedBCXCB"
        Me.AZSSourceChangedBCXCB.Size = New System.Drawing.Size(121, 21)
        Me.AZSSourceChangedBCXCB.TabIndex = 33
        '
        'AZSSourceChangedCB
        '
        Me.AZSSourceChangedCB.AutoSize = True
        Me.AZSSourceChangedCB.Location = New System.Drawing.Point(9, 244)
        Me.AZSSourceChangedCB.Name = "AZSSourceChangedCB"
        Me.AZSSourceChangedCB.Size = New System.Drawing.Size(106, 17)
        Me.AZSSourceChangedCB.TabIndex = 32
        Me.AZSSourceChangedCB.Text = "Source Changed"
        Me.AZSSourceChangedCB.UseVisualStyleBackColor = True
        '
        'AZSSaveCMD
        '
        Me.AZSSaveCMD.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AZSSaveCMD.Location = New System.Drawing.Point(458, 449)
        Me.AZSSaveCMD.Name = "AZSSaveCMD"
        Me.AZSSaveCMD.Size = New System.Drawing.Size(75, 23)
        Me.AZSSaveCMD.TabIndex = 37
        Me.AZSSaveCMD.Text = "Save"
        Me.AZSSaveCMD.UseVisualStyleBackColor = True
        '
        'AZSCancelCMD
        '
        Me.AZSCancelCMD.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AZSCancelCMD.Location = New System.Drawing.Point(377, 449)
        Me.AZSCancelCMD.Name = "AZSCancelCMD"
        Me.AZSCancelCMD.Size = New System.Drawing.Size(75, 23)
        Me.AZSCancelCMD.TabIndex = 38
        Me.AZSCancelCMD.Text = "Cancel"
        Me.AZSCancelCMD.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 280)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(133, 13)
        Me.Label5.TabIndex = 39
        Me.Label5.Text = "Total BCX Devices Found:"
        '
        'BCXDevicesDiscoveredLbl
        '
        Me.BCXDevicesDiscoveredLbl.AutoSize = True
        Me.BCXDevicesDiscoveredLbl.Location = New System.Drawing.Point(145, 280)
        Me.BCXDevicesDiscoveredLbl.Name = "BCXDevicesDiscoveredLbl"
        Me.BCXDevicesDiscoveredLbl.Size = New System.Drawing.Size(13, 13)
        Me.BCXDevicesDiscoveredLbl.TabIndex = 40
        Me.BCXDevicesDiscoveredLbl.Text = "0"
        '
        'FixedVolEnableCB
        '
        Me.FixedVolEnableCB.AutoSize = True
        Me.FixedVolEnableCB.Location = New System.Drawing.Point(9, 30)
        Me.FixedVolEnableCB.Name = "FixedVolEnableCB"
        Me.FixedVolEnableCB.Size = New System.Drawing.Size(209, 17)
        Me.FixedVolEnableCB.TabIndex = 41
        Me.FixedVolEnableCB.Text = "Enabled Fixed Volume Output for Zone"
        Me.FixedVolEnableCB.UseVisualStyleBackColor = True
        '
        'FixedVolTB
        '
        Me.FixedVolTB.Location = New System.Drawing.Point(257, 16)
        Me.FixedVolTB.Maximum = 100
        Me.FixedVolTB.Name = "FixedVolTB"
        Me.FixedVolTB.Size = New System.Drawing.Size(252, 45)
        Me.FixedVolTB.TabIndex = 42
        Me.FixedVolTB.TickFrequency = 10
        Me.FixedVolTB.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.AZSSourceChangedMacroCB)
        Me.GroupBox1.Controls.Add(Me.AZSSourceChangedBCXCB)
        Me.GroupBox1.Controls.Add(Me.AZSPowerOnCB)
        Me.GroupBox1.Controls.Add(Me.AZSVolumeUpBCXCB)
        Me.GroupBox1.Controls.Add(Me.AZSPowerOnBCXCB)
        Me.GroupBox1.Controls.Add(Me.AZSVolumeUpMacroCB)
        Me.GroupBox1.Controls.Add(Me.BCXDevicesDiscoveredLbl)
        Me.GroupBox1.Controls.Add(Me.AZSVolumeUpCB)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.AZSVolumeDownCB)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.AZSMuteOffMacroCB)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.AZSVolumeDownBCXCB)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.AZSMuteOffBCXCB)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.AZSVolumeDownMacroCB)
        Me.GroupBox1.Controls.Add(Me.AZSSourceChangedUDC)
        Me.GroupBox1.Controls.Add(Me.AZSMuteOffCB)
        Me.GroupBox1.Controls.Add(Me.AZSPowerOnMacroCB)
        Me.GroupBox1.Controls.Add(Me.AZSVolumeChangedCB)
        Me.GroupBox1.Controls.Add(Me.AZSPowerOffCB)
        Me.GroupBox1.Controls.Add(Me.AZSMuteOnMacroCB)
        Me.GroupBox1.Controls.Add(Me.AZSVolumeChangedBCXCB)
        Me.GroupBox1.Controls.Add(Me.AZSPowerOffBCXCB)
        Me.GroupBox1.Controls.Add(Me.AZSMuteOnBCXCB)
        Me.GroupBox1.Controls.Add(Me.AZSSourceChangedCB)
        Me.GroupBox1.Controls.Add(Me.AZSVolumeChangedMacroCB)
        Me.GroupBox1.Controls.Add(Me.AZSPowerOffMacroCB)
        Me.GroupBox1.Controls.Add(Me.AZSMuteOnCB)
        Me.GroupBox1.Controls.Add(Me.AZSVolumeChangedUDC)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 121)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(518, 314)
        Me.GroupBox1.TabIndex = 44
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Bitwise Controls Macro Trigger Events"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.FixedVolLbl)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.FixedVolEnableCB)
        Me.GroupBox2.Controls.Add(Me.FixedVolTB)
        Me.GroupBox2.Location = New System.Drawing.Point(15, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(518, 92)
        Me.GroupBox2.TabIndex = 45
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Fixed Volume Zone Output"
        '
        'FixedVolLbl
        '
        Me.FixedVolLbl.AutoSize = True
        Me.FixedVolLbl.Location = New System.Drawing.Point(213, 32)
        Me.FixedVolLbl.Name = "FixedVolLbl"
        Me.FixedVolLbl.Size = New System.Drawing.Size(31, 13)
        Me.FixedVolLbl.TabIndex = 44
        Me.FixedVolLbl.Text = "(100)"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(5, 66)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(440, 13)
        Me.Label6.TabIndex = 43
        Me.Label6.Text = "Note: LanraLor will continue to send out Serial and Bitwise Control volume chang" & _
            "e events"
        '
        'AdvZoneSettings
        '
        Me.AcceptButton = Me.AZSSaveCMD
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.AZSCancelCMD
        Me.ClientSize = New System.Drawing.Size(552, 485)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.AZSCancelCMD)
        Me.Controls.Add(Me.AZSSaveCMD)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AdvZoneSettings"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Advanced Zone Settings"
        Me.TopMost = True
        CType(Me.AZSVolumeChangedUDC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AZSSourceChangedUDC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FixedVolTB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AZSPowerOnCB As System.Windows.Forms.CheckBox
    Friend WithEvents AZSPowerOnBCXCB As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents AZSPowerOnMacroCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSPowerOffMacroCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSPowerOffBCXCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSPowerOffCB As System.Windows.Forms.CheckBox
    Friend WithEvents AZSMuteOnMacroCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSMuteOnBCXCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSMuteOnCB As System.Windows.Forms.CheckBox
    Friend WithEvents AZSMuteOffMacroCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSMuteOffBCXCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSMuteOffCB As System.Windows.Forms.CheckBox
    Friend WithEvents AZSVolumeUpMacroCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSVolumeUpBCXCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSVolumeUpCB As System.Windows.Forms.CheckBox
    Friend WithEvents AZSVolumeDownMacroCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSVolumeDownBCXCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSVolumeDownCB As System.Windows.Forms.CheckBox
    Friend WithEvents AZSVolumeChangedUDC As System.Windows.Forms.NumericUpDown
    Friend WithEvents AZSVolumeChangedMacroCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSVolumeChangedBCXCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSVolumeChangedCB As System.Windows.Forms.CheckBox
    Friend WithEvents AZSSourceChangedUDC As System.Windows.Forms.NumericUpDown
    Friend WithEvents AZSSourceChangedMacroCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSSourceChangedBCXCB As System.Windows.Forms.ComboBox
    Friend WithEvents AZSSourceChangedCB As System.Windows.Forms.CheckBox
    Friend WithEvents AZSSaveCMD As System.Windows.Forms.Button
    Friend WithEvents AZSCancelCMD As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents BCXDevicesDiscoveredLbl As System.Windows.Forms.Label
    Friend WithEvents FixedVolEnableCB As System.Windows.Forms.CheckBox
    Friend WithEvents FixedVolTB As System.Windows.Forms.TrackBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents FixedVolLbl As System.Windows.Forms.Label
End Class
