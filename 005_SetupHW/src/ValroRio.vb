' Declares the fields of a designer-built Windows Forms setup window and the settings state it
' keeps between events. The control fields cover zone groups, licensing, a printable summary, a
' welcome page, sources, zone options, a web start page and Last.fm key entry. The private members
' below them hold settings objects and lists from the imported Remote namespace. They also hold
' the fonts, page counter and binding source that printing and list binding rely on. Because the
' class is Partial, handlers and setup code in other parts of ValroRio share all of these fields
' directly.
Imports Remote

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ValroRio
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control field is Friend WithEvents, so it holds Nothing until a control is assigned.
    ''' Any handler with a Handles clause for that field is attached on assignment and detached when
    ''' the field is replaced. Code elsewhere in the assembly can also reach these controls.
    ''' </summary>
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents ZoneGroupTB As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ZoneGroupDeleteZoneBtn As System.Windows.Forms.Button
    Friend WithEvents ZoneGroupAddZoneBtn As System.Windows.Forms.Button
    ''' <summary>
    ''' ZoneGroupsOutLB and ZoneGroupsInLB are separate ListBox instances with their own Items
    ''' collections, so moving an entry between them means removing it from one list and adding it
    ''' to the other.
    ''' </summary>
    Friend WithEvents ZoneGroupsOutLB As System.Windows.Forms.ListBox
    Friend WithEvents ZoneGroupsInLB As System.Windows.Forms.ListBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal clamped to Minimum..Maximum, so code that stores it as an
    ''' Integer needs an explicit conversion.
    ''' </summary>
    Friend WithEvents ZoneGroupZoneVolAdjustUDC As System.Windows.Forms.NumericUpDown
    Friend WithEvents ZoneGroupZoneMasterCB As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Unlike its neighbours, this field is a component from the Infragistics tooltip library
    ''' rather than a System.Windows.Forms control.
    ''' </summary>
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents TableLayoutPanel12 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents LicenseDeactivateBtn As System.Windows.Forms.Button
    Friend WithEvents LicenseActivateBtn As System.Windows.Forms.Button
    Friend WithEvents LicenseStatusLbl As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents LicenseTypeLbl As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents LicenseSerialNumberTB As System.Windows.Forms.TextBox
    Friend WithEvents LicenseNameTB As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel14 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label27 As System.Windows.Forms.Label
    ''' <summary>
    ''' RichTextBox keeps both plain Text and formatted Rtf, so code that fills or prints the
    ''' summary must choose which one it reads.
    ''' </summary>
    Friend WithEvents SummaryRTB As System.Windows.Forms.RichTextBox
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents SummaryPrintBtn As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel13 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents WelcomeRTB As System.Windows.Forms.RichTextBox
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents ControllerTbl As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SourcesLB As System.Windows.Forms.ListBox
    Friend WithEvents SourcesNameTypePnl As System.Windows.Forms.Panel
    Friend WithEvents SourcesTypeCB As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents SourcesNameTB As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SourcesAudioPnl As System.Windows.Forms.Panel
    Friend WithEvents SourcesAudioSpeakersCB As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents SourcesAudioCB As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ZoneGeneralPnl As System.Windows.Forms.Panel
    Friend WithEvents ZoneLoudnessCB As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents ZoneNameTB As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ZonePowerOnVolumePnl As System.Windows.Forms.Panel
    Friend WithEvents ZoneResetVolumeCB As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    ''' <summary>
    ''' This is also a Decimal-valued NumericUpDown, so a value outside its Minimum..Maximum range
    ''' is clamped, not rejected.
    ''' </summary>
    Friend WithEvents ZonePowerOnVolumeUDC As System.Windows.Forms.NumericUpDown
    Friend WithEvents ZoneMutePagePnl As System.Windows.Forms.Panel
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents WebSourcesStartPageCB As System.Windows.Forms.ComboBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ControllerHeaderLbl As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel15 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents TableLayoutPanel16 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SpeakerConfigurationPnl As System.Windows.Forms.Panel
    Friend WithEvents RichTextBox2 As System.Windows.Forms.RichTextBox
    Friend WithEvents TableLayoutPanel17 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ZoneGroupLB As System.Windows.Forms.ListBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents ZoneGroupAddBtn As System.Windows.Forms.Button
    Friend WithEvents ZoneGroupRecordBtn As System.Windows.Forms.Button
    Friend WithEvents ZoneGroupDeleteBtn As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel18 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LastFMSecretKeyTB As System.Windows.Forms.TextBox
    Friend WithEvents LastFMAPIKeyTB As System.Windows.Forms.TextBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label

#Region "Private Members"
    ''' <summary>
    ''' ArrayList stores Object, so every element must be cast back to its settings type when read.
    ''' Duplicates and Nothing entries are not refused.
    ''' </summary>
    Private ZoneSettings As ArrayList                      'An arraylist of zone settings
    Private ZoneGroupSettings As ArrayList                 'An arraylist of zone group settings
    Private SourceSettings As ArrayList                    'An arraylist of source settings
    Private MusicServicesSettings As ArrayList             'An arraylist of music services settings
    ''' <summary>
    ''' Each single settings object stays Nothing until assigned, so members read before that point
    ''' would raise a NullReferenceException.
    ''' </summary>
    Private SyncSettings As Remote.MusicSyncSettings           'A music sync settings object
    Private LicenseSettings As Remote.LicenseSettings          'A license settings object
    Private ControllerSettings As Remote.ControllerSettings    'A controller settings object
    Private PageSettings As Remote.PageSetting                 'The page settings object
    ''' <summary>
    ''' This is also untyped, with the same casting rule as the settings lists above.
    ''' </summary>
    Private BrowserControlledDevices As ArrayList          'An arraylist of all of the Browser Controlled Devices
    ''' <summary>
    ''' A Boolean field starts as False, so bitwise controls count as disabled until something sets
    ''' this flag.
    ''' </summary>
    Private IsBitwiseControlsEnabled As Boolean            'Flag used during startup to determine if bitwise controls are enabled or not
    ''' <summary>
    ''' Font implements IDisposable, so whatever creates these three fonts is responsible for
    ''' disposing them when they are replaced or the form closes.
    ''' </summary>
    Private PrinterBodyFont, PrinterHeaderFont, PrinterFooterFont As Font
    ''' <summary>
    ''' A BindingSource keeps one current position over its data source, so every control bound
    ''' through it moves together when that position changes.
    ''' </summary>
    Private ZoneGroupBinding As BindingSource
    'The following are lookup tables of bit rate and listener count choices for the filters on the Shoutcast tab.
    ''' <summary>
    ''' This page count outlives each PrintPage call, so it carries over from one printout to the
    ''' next unless it is set again before printing starts.
    ''' </summary>
    Private PageNumber As Integer
#End Region
End Class
