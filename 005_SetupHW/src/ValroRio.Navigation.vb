' Drives a tabbed setup wizard. On load it fills the controller-type list, prepares a landscape
' summary print job, and reads the current keypad title and advanced-zone flag from CT. Next and
' Previous move to the nearest visible tab in each direction. Every tab change initializes the
' page being entered, then refreshes the Advanced tab's visibility and the navigation buttons.
' Finish writes each page's settings object back through CT and then exits the application.
Imports System
Imports System.Drawing.Printing
Imports Infragistics.Win.UltraWinTabControl
Imports Remote


Partial Public Class ValroRio
    Inherits System.Windows.Forms.Form

    ' Data for each page

    Private Sub ValroRio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The order of these entries is the order shown in ControllerTypeCB; each entry pairs a
        ' display label with its ControllerTypeEnum value.
        ControllerItems.Add(New ListItem("LanraLor Demo (Simulates XLe)", ControllerTypeEnum.LanraLorDemo))
        ControllerItems.Add(New ListItem("LanraLor XLe", ControllerTypeEnum.LanraLorXLe))
        ControllerItems.Add(New ListItem("LanraLor XLi", ControllerTypeEnum.LanraLorXLi))
        ControllerItems.Add(New ListItem("Channel Vision ARIA", ControllerTypeEnum.ChannelVision_ARIA))
        ControllerItems.Add(New ListItem("Nuvo Simplese", ControllerTypeEnum.Nuvo_Simplese))
        ControllerItems.Add(New ListItem("Nuvo Essentia E6D (Older Model)", ControllerTypeEnum.NUVO_Essentia))
        ControllerItems.Add(New ListItem("Nuvo Essentia E6G (New Model)", ControllerTypeEnum.NUVO_Essentia_E6G))
        ControllerItems.Add(New ListItem("Nuvo Concerto", ControllerTypeEnum.NUVO_Concerto))
        ControllerItems.Add(New ListItem("Nuvo Grand Concerto", ControllerTypeEnum.NUVO_Grand_Concerto))
        ControllerItems.Add(New ListItem("Russound CAS44", ControllerTypeEnum.RUSSOUND_CAS44))
        ControllerItems.Add(New ListItem("Russound CAA66", ControllerTypeEnum.RUSSOUND_CAA66))
        ControllerItems.Add(New ListItem("Russound CAM/T/X 6.6", ControllerTypeEnum.Russound_CAM_6_6))
        ControllerItems.Add(New ListItem("Russound CAV 6.6", ControllerTypeEnum.Russound_CAV_6_6))
        ControllerItems.Add(New ListItem("Russound ACA-E5", ControllerTypeEnum.Russound_ACA_E5))
        ControllerItems.Add(New ListItem("Russound MCA-C5", ControllerTypeEnum.Russound_ACA_C5))
        ControllerItems.Add(New ListItem("MultiSource Media Player", ControllerTypeEnum.MultiSource_MediaPlayer))

        ' The binding shows each item's Name property and uses its Index property as the selected
        ' value, so these strings must match ListItem's property names.
        ControllerTypeCB.DataSource = ControllerItems
        ControllerTypeCB.DisplayMember = "Name"
        ControllerTypeCB.ValueMember = "Index"

        PrinterHeaderFont = New Font("Arial", 12, FontStyle.Underline Or FontStyle.Bold)
        PrinterBodyFont = New Font("Arial", 10)
        PrinterFooterFont = New Font("Arial", 8, FontStyle.Bold)

        SummaryPD.DocumentName = "LanraLor Configuration Report"
        ' Landscape is set as the default for every page of the summary print job.
        SummaryPD.DefaultPageSettings.Landscape = True

        ' The title is seeded from CT here, and FinishSetup writes the box's text back to
        ' CT.KeypadDisplayTitle.
        KeypadTitleTB.Text = CT.KeypadDisplayTitle

        IsBitwiseControlsEnabled = CT.IsAdvancedZoneSettingsEnabled

        ' Summary_PrintPage renders the pages whenever SummaryPD prints.
        AddHandler SummaryPD.PrintPage, AddressOf Summary_PrintPage
    End Sub

    Private Sub NextBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextBtn.Click
        ' The search starts one past the active tab, and NumberOfTabs is really the last valid
        ' index. Hidden tabs are skipped: with tab 2 active, tab 3 hidden and tab 4 visible, tab 4
        ' is selected. If no later tab is visible, the loop ends and the selection stays put.
        Dim CurrentTabIndex As Integer = MainSetupTabCtl.ActiveTab.Index + 1
        Dim NumberOfTabs As Integer = MainSetupTabCtl.Tabs.Count - 1

        'Loop through tabs from currentTabIndex to TotalTabs finding first visible tab and select it
        For currentTab As Integer = CurrentTabIndex To NumberOfTabs
            If MainSetupTabCtl.Tabs(currentTab).Visible Then
                MainSetupTabCtl.SelectedTab = MainSetupTabCtl.Tabs(currentTab)
                Return
            End If
        Next currentTab
    End Sub

    Private Sub PreviousBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviousBtn.Click
        ' On the first tab the search starts at -1, so the loop body never runs and nothing
        ' changes. Otherwise it walks back to the nearest visible tab.
        Dim CurrentTabIndex As Integer = MainSetupTabCtl.ActiveTab.Index - 1

        'Loop through tabs from currentTabIndex to 0 finding first visible tab and select it
        For currentTab As Integer = CurrentTabIndex To 0 Step -1
            If MainSetupTabCtl.Tabs(currentTab).Visible Then
                MainSetupTabCtl.SelectedTab = MainSetupTabCtl.Tabs(currentTab)
                Return
            End If
        Next currentTab
    End Sub

    Private Sub FinishBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FinishBtn.Click
        FinishSetup()
    End Sub

    Public Sub EnableDisableNextPreviousButtons()

        ' The buttons depend on tab position, not visibility. Previous is disabled only on tab 0,
        ' and Finish replaces Next only when the tab with the highest index is selected.
        If MainSetupTabCtl.SelectedTab.Index = 0 Then
            PreviousBtn.Enabled = False
        Else
            PreviousBtn.Enabled = True
        End If

        If (MainSetupTabCtl.SelectedTab.Index = (MainSetupTabCtl.Tabs.Count() - 1)) Then
            NextBtn.Visible = False
            FinishBtn.Visible = True
        Else
            FinishBtn.Visible = False
            NextBtn.Visible = True
        End If

    End Sub

    Public Sub FinishSetup()
        ' Each page's settings object is handed to CT in turn, and the application exits only
        ' after all of them are written.
        CT.SetControllerSettings(ControllerSettings)
        CT.SetSourceSettings(SourceSettings)
        CT.SetZoneSettings(ZoneSettings)
        CT.SetZoneGroupSettings(ZoneGroupSettings)
        CT.SetLicenseSettings(LicenseSettings)
        CT.SetMusicSyncSettings(SyncSettings)
        CT.SetMusicServicesSettings(MusicServicesSettings)

        CT.KeypadDisplayTitle = KeypadTitleTB.Text

        ' Page settings are saved only when the chosen controller type is XLe.
        If ControllerSettings.Type = ControllerTypeEnum.LanraLorXLe Then
            CT.SetPageSettings(PageSettings)
        End If

        Application.Exit()
    End Sub

    Private Sub MainSetupTabCtl_SelectedTabChanged(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles MainSetupTabCtl.SelectedTabChanged
        ' The entered page's init runs on every visit, not just the first one. Welcome and any
        ' unlisted key do nothing here.
        Select Case e.Tab.Key
            Case "Welcome"
            Case "Controller"
                InitControllerPage()
            Case "Sources"
                InitSourcesPage()
            Case "Zones"
                InitZonesPage()
            Case "ZoneGroups"
                InitZoneGroupsPage()
            Case "MusicServices"
                InitMusicServicesSettingsPage()
            Case "Advanced"
                InitAdvancedPage()
            Case "License"
                UpdateLicensePage()
            Case "Summary"
                UpdateSummaryPage()
        End Select
        ' These two calls run after every tab change, whatever the key. Advanced visibility then
        ' follows the current ControllerSettings.Type, and the buttons follow the new selection.
        EnableDisableAdvancedTab()
        EnableDisableNextPreviousButtons()
    End Sub

    Public Sub EnableDisableAdvancedTab()
        ' When ControllerSettings is Nothing, the Advanced tab keeps whatever visibility it
        ' already has.
        If Not ControllerSettings Is Nothing Then
            Select Case ControllerSettings.Type
                Case ControllerTypeEnum.LanraLorXLe, ControllerTypeEnum.LanraLorDemo
                    MainSetupTabCtl.Tabs("Advanced").Visible = (True)

                Case Else
                    MainSetupTabCtl.Tabs("Advanced").Visible = (False)
            End Select
        End If
    End Sub

    Public Sub HidePanel(ByVal pnl As Panel)
        pnl.Visible = False
    End Sub

    Public Sub ShowPanel(ByVal pnl As Panel)
        pnl.Visible = True
    End Sub

End Class
