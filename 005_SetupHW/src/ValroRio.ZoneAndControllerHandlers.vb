' Event handlers for the setup form copy each control's value into the settings object it edits,
' so the settings stay current without a separate save step. Per-item settings are found by
' matching a list box's selected index to the same position in its settings list, and each handler
' first checks that the index is in range. Zone-group membership is edited by moving ListItem rows
' between an "out" and an "in" list box while the matching ZoneGroupItem entries are added to or
' removed from the group's Zones list. The summary report is printed one page per callback, and a
' shared PageNumber counter tracks progress through the text box lines. Music-service handlers
' fetch the config for a tab through GetMusicServiceConfig, and the main tab control refuses to
' leave the music services tab while no service is enabled.
Imports Remote
Imports System.Drawing.Printing
Imports Infragistics.Win.UltraWinTabControl

Partial Public Class ValroRio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the mute-page flag to the ZoneSettings entry at the same position as the selected
    ''' ZonesLB row, so the list box and ZoneSettings must stay in the same order. A selection of -1
    ''' or an index past the end of ZoneSettings changes nothing.
    ''' </summary>
    Private Sub ZonePageMuteCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZonePageMuteCB.CheckedChanged
        If ZonesLB.SelectedIndex >= 0 And ZonesLB.SelectedIndex < ZoneSettings.Count Then
            CType(ZoneSettings.Item(ZonesLB.SelectedIndex), ZoneSettings).EnableMutePage = ZonePageMuteCB.Checked
        End If
    End Sub

#Region "Summary Page"
    ''' <summary>
    ''' PageNumber must be reset before printing because Summary_PrintPage uses it to decide which
    ''' text lines to draw and then increments it. Without the reset, a second print would start at
    ''' whatever page the previous job ended on.
    ''' </summary>
    Private Sub SummaryPrintBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SummaryPrintBtn.Click
        PageNumber = 1
        SummaryPD.Print()
    End Sub

    ''' <summary>
    ''' Draws one page of the summary: a title at the top, as many SummaryRTB lines as fit, and a
    ''' date and page-number footer. PageNumber is both read and advanced here, so the page
    ''' callbacks must run in order, starting from page 1.
    ''' </summary>
    Private Sub Summary_PrintPage(ByVal sender As Object, ByVal ev As PrintPageEventArgs)
        Dim rmargin As Single = ev.MarginBounds.Left
        Dim tmargin As Single = ev.MarginBounds.Top
        Dim linesPerPage As Single = 0
        Dim totallines As Single = 0
        Dim lineheight As Single = 0
        Dim headerheight As Single = 0
        Dim footerheight As Single = 0
        Dim linePosition As Single = 0
        ' The header and footer each reserve two lines of their own font, and that space is taken
        ' out of the margin height before body lines are counted.
        headerheight = PrinterHeaderFont.GetHeight(ev.Graphics) * 2
        footerheight = PrinterFooterFont.GetHeight(ev.Graphics) * 2
        totallines = ev.MarginBounds.Height
        Dim count As Integer = 0
        totallines -= headerheight + footerheight
        lineheight = PrinterBodyFont.GetHeight(ev.Graphics)
        ' The two extra lines subtracted give some slack. For example, a margin height of 900 with
        ' a 20-high header font (40 reserved) and a 15-high footer font (30 reserved) leaves 830;
        ' with a 16-high body font that gives 830/16 - 2 = 49.875 lines per page, a fractional
        ' value.
        linesPerPage = totallines / lineheight - 2
        Dim i As Integer
        linePosition = tmargin
        ev.Graphics.DrawString("LanraLor Configuration Setup Report", PrinterHeaderFont, Brushes.Black, rmargin, linePosition)
        ' Index of the first text line on this page. With 49.875 lines per page, page 2 gives
        ' CInt(49.875) = 50 and page 3 gives CInt(99.75) = 100. CInt rounds, so every page starts
        ' on a whole line.
        count = CInt((PageNumber - 1) * linesPerPage)
        For i = 0 To CInt(Math.Min(SummaryRTB.Lines.Length - count, linesPerPage) - 1)
            If SummaryRTB.Lines(i + count) Is Nothing Then Exit For
            ' Each body line is placed below the reserved header space at a fixed step of the body
            ' font height, measured from the top margin.
            linePosition = tmargin + headerheight + i * PrinterBodyFont.GetHeight(ev.Graphics)
            ev.Graphics.DrawString(SummaryRTB.Lines(i + count), PrinterBodyFont, Brushes.Black, rmargin, linePosition, New StringFormat())
        Next
        ' The footer starts two footer-font lines above the bottom of the margin area, with the
        ' date first and the page number on the line below it.
        linePosition = tmargin + ev.MarginBounds.Height - footerheight
        ev.Graphics.DrawString("Date: " & Now.ToShortDateString, PrinterFooterFont, Brushes.Black, rmargin, linePosition, New StringFormat())
        linePosition += PrinterFooterFont.GetHeight(ev.Graphics)
        ev.Graphics.DrawString("Page " & PageNumber, PrinterFooterFont, Brushes.Black, rmargin, linePosition, New StringFormat())
        ' Another page is requested only while lines remain past this page. With 120 lines, page 2
        ' compares 120 with 50 + 49.875 and continues, while page 3 compares 120 with 149.875 and
        ' stops.
        If SummaryRTB.Lines.Length > count + linesPerPage Then
            PageNumber += 1
            ev.HasMorePages = True
        Else : ev.HasMorePages = False
        End If
    End Sub
#End Region


    ''' <summary>
    ''' The zones page is rebuilt after the linked-unit count is stored. The null check skips
    ''' changes made before ControllerSettings is loaded.
    ''' </summary>
    Private Sub ControllerUnitsUDC_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ControllerUnitsUDC.ValueChanged
        If ControllerSettings IsNot Nothing Then
            ControllerSettings.LinkedUnits = Convert.ToInt32(ControllerUnitsUDC.Value)
            InitZonesPage()
        End If
    End Sub

    ''' <summary>
    ''' This handler and the other controller radio-button and port handlers below assume
    ''' ControllerSettings is already loaded, since they write to it without a null check.
    ''' </summary>
    Private Sub ControllerBarixPortRB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ControllerBarixPortRB.Click
        ControllerSettings.CommType = CommunicationTypeEnum.BarixSerialServer
    End Sub

    Private Sub ControllerCOMPortRB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ControllerCOMPortRB.Click
        ControllerSettings.CommType = CommunicationTypeEnum.CommPort
    End Sub

    ''' <summary>
    ''' The up-down control's value is a Decimal, so it is converted to Int32 for the port number.
    ''' </summary>
    Private Sub ControllerCOMPortUDC_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ControllerCOMPortUDC.ValueChanged
        ControllerSettings.SerialPortNumber = Convert.ToInt32(ControllerCOMPortUDC.Value)
    End Sub

    Private Sub ControllerNuvoNetAdapterCB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ControllerNuvoNetAdapterCB.Click
        ControllerSettings.EnableNuvoNetAdapter = ControllerNuvoNetAdapterCB.Checked
    End Sub

    ''' <summary>
    ''' Each keypad radio button writes its own fixed RussoundKeypadEnum value, so the last button
    ''' clicked decides the stored keypad type.
    ''' </summary>
    Private Sub ControllerUNOS1andS2RB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ControllerUNOS1andS2RB.Click
        ControllerSettings.KeypadType = RussoundKeypadEnum.BOTH_UNO_S1_S2
    End Sub

    Private Sub ControllerUNOS1RB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ControllerUNOS1RB.Click
        ControllerSettings.KeypadType = RussoundKeypadEnum.UNO_S1
    End Sub

    Private Sub ControllerUNOS2RB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ControllerUNOS2RB.Click
        ControllerSettings.KeypadType = RussoundKeypadEnum.UNO_S2
    End Sub

    ''' <summary>
    ''' Stores the trackbar value as the selected source's input gain and shows it in parentheses,
    ''' so a value of 5 displays as "(5)". The label is updated only when a source is selected.
    ''' </summary>
    Private Sub SourceGainTB_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourceGainTB.Scroll
        If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
            CType(SourceSettings.Item(SourcesLB.SelectedIndex), SourceSettings).SourceInputGain = SourceGainTB.Value
            SourceGainValueLbl.Text = "(" & SourceGainTB.Value & ")"
        End If
    End Sub

    ''' <summary>
    ''' Changing the selected group refreshes the whole zone-groups page.
    ''' </summary>
    Private Sub ZoneGroupLB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoneGroupLB.SelectedIndexChanged
        UpdateZoneGroupsPage()
    End Sub

    ''' <summary>
    ''' Double-clicking a member zone removes it from the group, the same as the delete-zone button.
    ''' </summary>
    Private Sub ZoneGroupsInLB_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoneGroupsInLB.DoubleClick
        DeleteZoneFromZoneGroup()
    End Sub

    ''' <summary>
    ''' Selecting a member zone refreshes the per-zone controls for that group item.
    ''' </summary>
    Private Sub ZoneGroupsInLB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoneGroupsInLB.SelectedIndexChanged
        UpdateZoneGroupItemPage()
    End Sub

    ''' <summary>
    ''' Writes through ZoneGroupBinding. ZoneGroupRecordBtn_Click points that binding at
    ''' ZoneGroupSettings, so this reaches the same list that the other handlers index directly.
    ''' </summary>
    Private Sub ZoneGroupTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoneGroupTB.TextChanged
        If ZoneGroupLB.SelectedIndex >= 0 And ZoneGroupLB.SelectedIndex < ZoneGroupLB.Items.Count Then
            CType(ZoneGroupBinding.Item(ZoneGroupLB.SelectedIndex), ZoneGroupInfo).Name = ZoneGroupTB.Text
        End If
    End Sub

    ''' <summary>
    ''' Stores the volume offset on the group item at the position of the selected member row. This
    ''' relies on ZoneGroupsInLB listing the members in the same order as zoneGrp.Zones, which the
    ''' add and delete methods keep.
    ''' </summary>
    Private Sub ZoneGroupZoneVolAdjustUDC_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoneGroupZoneVolAdjustUDC.ValueChanged
        If ZoneGroupLB.SelectedIndex >= 0 And ZoneGroupLB.SelectedIndex < ZoneGroupLB.Items.Count Then
            Dim zoneGrp As ZoneGroupInfo = CType(ZoneGroupSettings.Item(ZoneGroupLB.SelectedIndex), ZoneGroupInfo)
            If ZoneGroupsInLB.SelectedIndex >= 0 And ZoneGroupsInLB.SelectedIndex < ZoneGroupsInLB.Items.Count Then
                CType(zoneGrp.Zones.Item(ZoneGroupsInLB.SelectedIndex), ZoneGroupItem).VolumeOffset = Convert.ToInt32(ZoneGroupZoneVolAdjustUDC.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the master flag on the selected member zone, found by position in the same way as the
    ''' volume offset.
    ''' </summary>
    Private Sub ZoneGroupZoneMasterCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoneGroupZoneMasterCB.CheckedChanged
        If ZoneGroupLB.SelectedIndex >= 0 And ZoneGroupLB.SelectedIndex < ZoneGroupLB.Items.Count Then
            Dim zoneGrp As ZoneGroupInfo = CType(ZoneGroupSettings.Item(ZoneGroupLB.SelectedIndex), ZoneGroupInfo)
            If ZoneGroupsInLB.SelectedIndex >= 0 And ZoneGroupsInLB.SelectedIndex < ZoneGroupsInLB.Items.Count Then
                CType(zoneGrp.Zones.Item(ZoneGroupsInLB.SelectedIndex), ZoneGroupItem).Master = ZoneGroupZoneMasterCB.Checked
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected zone from ZoneGroupsOutLB into the selected group. The new ZoneGroupItem
    ''' is appended to Zones while the row is appended to ZoneGroupsInLB, which keeps the two in the
    ''' same order.
    ''' </summary>
    Private Sub AddZoneToZoneGroup()
        If ZoneGroupLB.SelectedIndex >= 0 And ZoneGroupLB.SelectedIndex < ZoneGroupLB.Items.Count Then
            Dim zoneGrp As ZoneGroupInfo = CType(ZoneGroupSettings.Item(ZoneGroupLB.SelectedIndex), ZoneGroupInfo)
            If ZoneGroupsOutLB.SelectedIndex >= 0 And ZoneGroupsOutLB.SelectedIndex < ZoneGroupsOutLB.Items.Count Then
                Dim ndx As Integer = ZoneGroupsOutLB.SelectedIndex
                Dim groupItem As New ZoneGroupItem
                ' The group item stores the zone's ListItem.Index as its zoneID.
                ' DeleteZoneFromZoneGroup later matches on this ID.
                groupItem.zoneID = CType(ZoneGroupsOutLB.Items(ndx), ListItem).Index
                zoneGrp.Zones.Add(groupItem)
                ' The row is added to the in list before it is removed from the out list, because
                ' ndx would point at a different row after the removal.
                ZoneGroupsInLB.Items.Add(ZoneGroupsOutLB.Items(ndx))
                ZoneGroupsOutLB.Items.RemoveAt(ndx)
                If ndx >= 0 Then
                    ' Keeps a selection in the out list at the same position, clamped to the new
                    ' end. For example, removing row 2 of 3 leaves 2 rows, so row min(1, 2) = 1 is
                    ' selected.
                    If ZoneGroupsOutLB.Items.Count > 0 Then ZoneGroupsOutLB.SelectedIndex = Math.Min(ZoneGroupsOutLB.Items.Count - 1, ndx)
                End If
            End If
        End If
    End Sub

    Private Sub ZoneGroupAddZoneBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoneGroupAddZoneBtn.Click
        AddZoneToZoneGroup()
    End Sub

    ''' <summary>
    ''' Moves the selected member zone back to ZoneGroupsOutLB. The group item is found by zoneID
    ''' rather than by position, and then the row is moved and the per-item controls are refreshed.
    ''' </summary>
    Private Sub DeleteZoneFromZoneGroup()
        If ZoneGroupLB.SelectedIndex >= 0 And ZoneGroupLB.SelectedIndex < ZoneGroupLB.Items.Count Then
            Dim zoneGrp As ZoneGroupInfo = CType(ZoneGroupSettings.Item(ZoneGroupLB.SelectedIndex), ZoneGroupInfo)
            If ZoneGroupsInLB.SelectedIndex >= 0 And ZoneGroupsInLB.SelectedIndex < ZoneGroupsInLB.Items.Count Then
                Dim ndx As Integer = ZoneGroupsInLB.SelectedIndex
                ' Only the first item whose zoneID matches is removed, so a zone listed twice in a
                ' group would keep one entry.
                For i As Integer = 0 To zoneGrp.Zones.Count - 1
                    If CType(zoneGrp.Zones.Item(i), ZoneGroupItem).zoneID = CType(ZoneGroupsInLB.Items(ndx), ListItem).Index Then
                        zoneGrp.Zones.RemoveAt(i)
                        Exit For
                    End If
                Next
                ZoneGroupsOutLB.Items.Add(ZoneGroupsInLB.Items(ndx))
                ZoneGroupsInLB.Items.RemoveAt(ndx)
                If ndx >= 0 Then
                    ' Reselects the row at the same position, or the new last row if the removed
                    ' row was last. Nothing is selected once the list is empty.
                    If ZoneGroupsInLB.Items.Count > 0 Then ZoneGroupsInLB.SelectedIndex = Math.Min(ZoneGroupsInLB.Items.Count - 1, ndx)
                End If
                UpdateZoneGroupItemPage()
            End If
        End If
    End Sub

    Private Sub ZoneGroupDeleteZoneBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoneGroupDeleteZoneBtn.Click
        DeleteZoneFromZoneGroup()
    End Sub

    ''' <summary>
    ''' Prompts for a name, starting from "New Zone Group" with the text selected so typing replaces
    ''' it. Cancelling the dialog adds nothing.
    ''' </summary>
    Private Sub ZoneGroupAddBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoneGroupAddBtn.Click
        Dim dlg As New EditZoneGroupname
        dlg.ZoneGroupNameTB.Text = "New Zone Group"
        dlg.ZoneGroupNameTB.SelectAll()
        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim zoneGrp As New ZoneGroupInfo
            zoneGrp.Name = dlg.ZoneGroupNameTB.Text
            ' The new group is added through the binding source so that ZoneGroupLB, which is
            ' bound to it, picks up the new row. The new group is then selected as the last row.
            ZoneGroupBinding.Add(zoneGrp)
            ZoneGroupLB.DisplayMember = "Name"
            ZoneGroupLB.SelectedIndex = ZoneGroupLB.Items.Count - 1
            UpdateZoneGroupsPage()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected group through the binding source, then selects the row now at the same
    ''' position, clamped to the end. Deleting row 3 of 4 selects row 2, and deleting the only group
    ''' leaves no selection before the page is refreshed.
    ''' </summary>
    Private Sub ZoneGroupDeleteBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoneGroupDeleteBtn.Click
        Dim ndx As Integer = ZoneGroupLB.SelectedIndex
        If ndx >= 0 And ndx < ZoneGroupLB.Items.Count Then
            ZoneGroupBinding.RemoveAt(ndx)
            If ndx >= 0 Then
                If ZoneGroupLB.Items.Count > 0 Then ZoneGroupLB.SelectedIndex = Math.Min(ZoneGroupLB.Items.Count - 1, ndx)
            End If
            UpdateZoneGroupsPage()
        End If
    End Sub

    ''' <summary>
    ''' Renames the selected group through the name dialog. The current name is pre-filled, and
    ''' nothing changes unless the user presses OK.
    ''' </summary>
    Private Sub EditZoneGroupBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dlg As New EditZoneGroupname
        Dim ndx As Integer = ZoneGroupLB.SelectedIndex
        If ndx >= 0 And ndx < ZoneGroupLB.Items.Count Then
            Dim zoneGrp As ZoneGroupInfo = CType(ZoneGroupSettings.Item(ndx), ZoneGroupInfo)
            dlg.ZoneGroupNameTB.Text = zoneGrp.Name
            dlg.ZoneGroupNameTB.SelectAll()
            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                zoneGrp.Name = dlg.ZoneGroupNameTB.Text
                ' ResetBindings(False) makes the bound list box re-read its items, so it shows the
                ' new name. False means only item values changed, not the schema, and the
                ' selection is then restored to the edited row.
                ZoneGroupBinding.ResetBindings(False)
                ZoneGroupLB.SelectedIndex = ndx
                UpdateZoneGroupsPage()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exits the application, asking first unless DoNotPromptOnCancel is set. When the prompt is
    ''' shown, the state of its checkbox is written back to the setting whatever the user answers.
    ''' </summary>
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        If My.Settings.DoNotPromptOnCancel = False Then
            Dim dlg As New PromptOnCancel()
            dlg.CancelPromptCB.Checked = My.Settings.DoNotPromptOnCancel
            Dim dlgResult As DialogResult = dlg.ShowDialog()
            My.Settings.Item("DoNotPromptOnCancel") = dlg.CancelPromptCB.Checked
            ' Only a Cancel result keeps the application open. Any other result from the prompt
            ' exits.
            If dlgResult <> System.Windows.Forms.DialogResult.Cancel Then
                Application.Exit()
            End If
        Else
            Application.Exit()
        End If
    End Sub

    Private Sub PageVolumeUseSettingRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PageVolumeUseSettingRB.CheckedChanged
        If PageSettings IsNot Nothing Then
            PageSettings.EnablePageVolume = PageVolumeUseSettingRB.Checked
        End If
    End Sub

    ''' <summary>
    ''' The combo box index is cast directly to MutePageTypeEnum, so the combo items must be in the
    ''' same order as the enum values. The same applies to the trigger-signal combo below.
    ''' </summary>
    Private Sub SelectMutePageCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectMutePageCB.SelectedIndexChanged
        PageSettings.MutePageType = CType(SelectMutePageCB.SelectedIndex, MutePageTypeEnum)
    End Sub

    Private Sub TriggerInSignalCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriggerInSignalCB.SelectedIndexChanged
        PageSettings.TriggerInSignal = CType(TriggerInSignalCB.SelectedIndex, TriggerSignalEnum)
    End Sub

    Private Sub PageSourceCB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageSourceCB.SelectedIndexChanged
        ' Expects a ListItem to be selected, because its Index becomes the page source ID. An
        ' empty selection would give Nothing here.
        PageSettings.PageSourceID = CType(PageSourceCB.SelectedItem, ListItem).Index
    End Sub

    Private Sub ZoneGroupsOutLB_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoneGroupsOutLB.DoubleClick
        AddZoneToZoneGroup()
    End Sub

    ''' <summary>
    ''' Shows a wait cursor while the controller records the zone group, then fetches the zone-group
    ''' list again. The binding source and list box are pointed at the new list, so every
    ''' index-based zone-group handler works against it.
    ''' </summary>
    Private Sub ZoneGroupRecordBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoneGroupRecordBtn.Click
        Dim originalCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        CT.RecordZoneGroup()
        ' The settings are fetched only after RecordZoneGroup returns, and the binding chain is
        ' rebuilt from them. Otherwise ZoneGroupBinding would still refer to the previous list.
        ZoneGroupSettings = CT.GetZoneGroupSettings
        ZoneGroupBinding.DataSource = ZoneGroupSettings
        ZoneGroupLB.DataSource = ZoneGroupBinding
        ZoneGroupLB.DisplayMember = "Name"
        UpdateZoneGroupsPage()
        Cursor.Current = originalCursor
    End Sub

    Private Sub SourcesBarixTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SourcesBarixTB.TextChanged
        ' Source handlers check both that SourceSettings is loaded and that the selected SourcesLB
        ' index is within SourceSettings, then edit the SourceSettings entry at that position.
        If SourceSettings IsNot Nothing Then
            If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
                CType(SourceSettings.Item(SourcesLB.SelectedIndex), SourceSettings).SerialPortIPAddress = SourcesBarixTB.Text
            End If
        End If
    End Sub

    Private Sub ControllerBarixPortTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ControllerBarixPortTB.TextChanged
        If ControllerSettings IsNot Nothing Then
            ControllerSettings.SerialPortIPAddress = ControllerBarixPortTB.Text
        End If
    End Sub

    ''' <summary>
    ''' Writes the text into SerialPortIPAddress, the same property that SourcesBarixTB_TextChanged
    ''' sets, so whichever text box changed last sets the stored value.
    ''' </summary>
    Private Sub SourcesBarixPortTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SourcesBarixPortTB.TextChanged
        If SourceSettings IsNot Nothing Then
            If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
                CType(SourceSettings.Item(SourcesLB.SelectedIndex), SourceSettings).SerialPortIPAddress = SourcesBarixPortTB.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both Onkyo radio buttons store OnkyoReceiverRB.Checked, so clicking either one records
    ''' whether the receiver option is the checked one.
    ''' </summary>
    Private Sub OnkyoTunerRB_Clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnkyoTunerRB.Click
        If SourceSettings IsNot Nothing Then
            If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
                CType(SourceSettings.Item(SourcesLB.SelectedIndex), SourceSettings).OnkyoReceiver = OnkyoReceiverRB.Checked
            End If
        End If
    End Sub

    Private Sub OnkyoReceiverRB_Clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnkyoReceiverRB.Click
        If SourceSettings IsNot Nothing Then
            If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
                CType(SourceSettings.Item(SourcesLB.SelectedIndex), SourceSettings).OnkyoReceiver = OnkyoReceiverRB.Checked
            End If
        End If
    End Sub

    Private Sub EnableSiriusCB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableSiriusCB.Click
        If SourceSettings IsNot Nothing Then
            If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
                CType(SourceSettings.Item(SourcesLB.SelectedIndex), SourceSettings).EnableSirius = EnableSiriusCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableXMCB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableXMCB.Click
        If SourceSettings IsNot Nothing Then
            If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
                CType(SourceSettings.Item(SourcesLB.SelectedIndex), SourceSettings).EnableXM = EnableXMCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableDABCB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableDABCB.Click
        If SourceSettings IsNot Nothing Then
            If SourcesLB.SelectedIndex >= 0 And SourcesLB.SelectedIndex < SourceSettings.Count Then
                CType(SourceSettings.Item(SourcesLB.SelectedIndex), SourceSettings).EnableDAB = EnableDABCB.Checked
            End If
        End If
    End Sub

    Private Sub Trigger1NameTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Trigger1NameTB.TextChanged

    End Sub

    Private Sub SingleLibRB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If SyncSettings IsNot Nothing Then SyncSettings.LanraLorSyncAggregate = True
    End Sub

    Private Sub MultiLibRB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If SyncSettings IsNot Nothing Then SyncSettings.LanraLorSyncAggregate = False
    End Sub

    ''' <summary>
    ''' Runs before the main tab changes. When the tab being left has the key "MusicServices", the
    ''' change is allowed only if at least one music service config is enabled.
    ''' </summary>
    Private Sub MainSetupTabCtl_SelectedTabChanging(ByVal sender As Object, ByVal e As SelectedTabChangingEventArgs) Handles MainSetupTabCtl.SelectedTabChanging
        If MainSetupTabCtl.SelectedTab IsNot Nothing Then
            If MainSetupTabCtl.SelectedTab.Key.CompareTo("MusicServices") = 0 Then
                If MusicServicesSettings IsNot Nothing Then
                    Dim noEnabledServices As Boolean = False
                    ' Returns as soon as one enabled service is found. An empty
                    ' MusicServicesSettings list reaches the error, while a Nothing list skips the
                    ' check entirely.
                    For i As Integer = 0 To MusicServicesSettings.Count - 1
                        If CType(MusicServicesSettings.Item(i), MusicServices.MSConfig).Enabled Then
                            Return
                        End If
                    Next
                    MessageBox.Show("You must enable at least one Music Service", "No Music Services Enabled", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Setting e.Cancel keeps the user on the music services tab.
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub MusicServicesTabCtrl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MusicServicesTabCtrl.SelectedIndexChanged
        ' Switching music-service tabs reloads the settings page for the newly selected tab.
        InitMusicServicesSettingsPage()
    End Sub

    Private Sub EnableIPodCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableIPodCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            ' GetMusicServiceConfig looks up the config for a tab. Every music-service handler
            ' below checks for Nothing before writing, so a missing service is ignored.
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.iPod)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.Enabled = EnableIPodCB.Checked
                ' The iTunes notice appears on every change of this checkbox, whether it is being
                ' checked or cleared, whenever IsiTunesInstalled returns False.
                If Not IsiTunesInstalled() Then
                    MessageBox.Show("Before you can play back music from an iPhone, iPad, or iPod touch you must install iTunes.  Playing music from other iPod devices does not require iTunes to be installed.", "iTunes required for iPhone, iPad and iPod touch", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If
    End Sub

    Private Sub EnableWindowsCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableWindowsCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.Windows)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.Enabled = EnableWindowsCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableITunesCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableITunesCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.iTunes)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.Enabled = EnableITunesCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableLastFMCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableLastFMCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.lastFM)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.Enabled = EnableLastFMCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableMP3tunesCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableMP3tunesCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.MP3tunes)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.Enabled = EnableMP3tunesCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableRadioTimeCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableRadioTimeCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.RadioTime)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.Enabled = EnableRadioTimeCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableSHOUTcastCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableSHOUTcastCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.SHOUTcast)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.Enabled = EnableSHOUTcastCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableCustomINetCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableCustomINetCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.MyStations)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.Enabled = EnableCustomINetCB.Checked
            End If
        End If
    End Sub

#Region "Music Service Scrobbling settings"
    ''' <summary>
    ''' The scrobbling handlers follow the same pattern as the enable handlers above, but set
    ''' EnableScrobbling on the tab's config instead of Enabled.
    ''' </summary>
    Private Sub EnableScrobbleCustomINetCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableScrobbleCustomINetCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.MyStations)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.EnableScrobbling = EnableScrobbleCustomINetCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableScrobbleIPodCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableScrobbleIPodCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.iPod)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.EnableScrobbling = EnableScrobbleIPodCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableScrobbleITunesCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableScrobbleITunesCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.iTunes)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.EnableScrobbling = EnableScrobbleITunesCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableScrobbleLastFMCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableScrobbleLastFMCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.lastFM)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.EnableScrobbling = EnableScrobbleLastFMCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableScrobbleMP3tunesCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableScrobbleMP3tunesCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.MP3tunes)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.EnableScrobbling = EnableScrobbleMP3tunesCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableScrobbleRadioTimeCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableScrobbleRadioTimeCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.RadioTime)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.EnableScrobbling = EnableScrobbleRadioTimeCB.Checked
            End If
        End If
    End Sub

    Private Sub EnableScrobbleSHOUTcastCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableScrobbleSHOUTcastCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.SHOUTcast)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.EnableScrobbling = EnableScrobbleSHOUTcastCB.Checked
            End If
        End If
    End Sub


    Private Sub EnableScrobbleWindowsCB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableScrobbleWindowsCB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.Windows)
            If musicServicesConfig IsNot Nothing Then
                musicServicesConfig.EnableScrobbling = EnableScrobbleWindowsCB.Checked
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' The iTunes-specific settings cast the config to iTunesConfig. CType raises
    ''' InvalidCastException if the iTunes tab's config is of another type.
    ''' </summary>
    Private Sub ITunesSingleLibRB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ITunesSingleLibRB.CheckedChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.iTunes)
            If musicServicesConfig IsNot Nothing Then
                CType(musicServicesConfig, MusicServices.iTunesConfig).AggregateLibraries = ITunesSingleLibRB.Checked
            End If
        End If
    End Sub

    Private Sub ITunesSyncFolderTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ITunesSyncFolderTB.TextChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.iTunes)
            If musicServicesConfig IsNot Nothing Then
                CType(musicServicesConfig, MusicServices.iTunesConfig).SyncFolder = ITunesSyncFolderTB.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the folder picker at the stored sync folder, or at the default location when none is
    ''' stored. A confirmed choice is written to ITunesSyncFolderTB, whose TextChanged handler then
    ''' stores it in the config.
    ''' </summary>
    Private Sub ITunesSyncFolderBrowseCMD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ITunesSyncFolderBrowseCMD.Click
        Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.iTunes)
        If musicServicesConfig IsNot Nothing Then
            Dim syncFolder As String = CType(musicServicesConfig, MusicServices.iTunesConfig).SyncFolder
            ' MyComputer as the root lets the user pick a folder on any drive.
            SyncFolderDialog.RootFolder = Environment.SpecialFolder.MyComputer
            ' With no folder stored yet, the dialog opens at a LanraLor folder under My Music.
            If String.IsNullOrEmpty(syncFolder) Then
                SyncFolderDialog.SelectedPath = My.Computer.FileSystem.SpecialDirectories.MyMusic & ("\LanraLor")
            Else : SyncFolderDialog.SelectedPath = syncFolder
            End If
            If SyncFolderDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ITunesSyncFolderTB.Text = SyncFolderDialog.SelectedPath
            End If
        End If
    End Sub

    ''' <summary>
    ''' The last.fm username, password and secret handlers store text into LastFmConfig as it is
    ''' typed, so each keystroke updates the config.
    ''' </summary>
    Private Sub LastFMPasswordTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LastFMPasswordTB.TextChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.lastFM)
            If musicServicesConfig IsNot Nothing Then
                CType(musicServicesConfig, MusicServices.LastFmConfig).Password = LastFMPasswordTB.Text
            End If
        End If
    End Sub

    Private Sub LastFMUserNameTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LastFMUserNameTB.TextChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.lastFM)
            If musicServicesConfig IsNot Nothing Then
                CType(musicServicesConfig, MusicServices.LastFmConfig).Username = LastFMUserNameTB.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Verification uses the current text box values directly, including the API key, so it checks
    ''' what is on screen rather than the values stored in the config. The controller returns a
    ''' Boolean, which selects the success or error message.
    ''' </summary>
    Private Sub LastFMVerifyAccountCMD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LastFMVerifyAccountCMD.Click
        If CT.VerifyMusicServiceCredentials(MusicServices.MusicServiceTypeEnum.lastfm, LastFMUserNameTB.Text, LastFMPasswordTB.Text, LastFMAPIKeyTB.Text, LastFMSecretKeyTB.Text) Then
            MessageBox.Show("Successfully verified your last.fm credentials", "Verify Credentials", MessageBoxButtons.OK)
        Else
            MessageBox.Show("Failed to verify your last.fm credentials.  Please check your username and password and try again.", "Verify Credentials", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' The secret-key text box is stored in the config's APISecret property.
    ''' </summary>
    Private Sub LastFMSecretKeyTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LastFMSecretKeyTB.TextChanged
        If MusicServicesSettings IsNot Nothing Then
            Dim musicServicesConfig As MusicServices.MSConfig = GetMusicServiceConfig(MusicServicesTabEnum.lastFM)
            If musicServicesConfig IsNot Nothing Then
                CType(musicServicesConfig, MusicServices.LastFmConfig).APISecret = LastFMSecretKeyTB.Text
            End If
        End If
    End Sub
End Class
