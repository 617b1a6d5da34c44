Partial Class AllZonesPage
    Inherits LanraLorPage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim foundOne As Boolean

        ' All the setup runs on the first request only. On postbacks the hidden field values and
        ' the AllZones flags come back from the posted form and view state.
        If IsPostBack = False Then
            'Check to see if at least one output is available
            foundOne = False
            ' A single source with a SourceType other than None is enough. With none, or with no
            ' sources at all, the user is sent to CheckSetup.aspx.
            For i As Integer = 0 To Sources.Count - 1
                If Sources.Item(i).SourceType <> Remote.SourceTypeEnum.None Then
                    foundOne = True
                End If
            Next
            If foundOne = False Then
                ' Response.Redirect with only a URL ends the response, so nothing below runs for a
                ' system with no usable source.
                Response.Redirect("CheckSetup.aspx")
            End If


            ' Each of these options is applied only when it is present. Otherwise the field or
            ' property is left as it is.
            If Me("PollDelay") IsNot Nothing Then HFPollDelay.Value = Me("PollDelay")
            If Me("AppendZoneGroups") IsNot Nothing Then AllZones.AddZoneGroups = CType(Me("AppendZoneGroups"), Boolean)

            ' Nothing assigned to a Boolean gives False, so the back button is hidden unless
            ' enableBackButton is present and converts to True. A value that cannot convert to
            ' Boolean makes CType throw.
            Dim showBackButton As Boolean = Nothing
            If Me("enableBackButton") IsNot Nothing Then showBackButton = CType(Me("enableBackButton"), Boolean)
            If showBackButton Then
                miBackButton.Title = Me("BackButtonTitle")
                If Me("BackButtonURL") IsNot Nothing Then HFBackButtonURL.Value = Me("BackButtonURL")
                If Me("BackButtonNavigateToPage") IsNot Nothing Then HFBackButtonNavigateToPage.Value = Me("BackButtonNavigateToPage")
            Else
                ' The cast reaches Control.Visible, and an invisible control is not rendered at
                ' all. The spacer stays in the page but is hidden by its style.
                CType(miBackButton, System.Web.UI.Control).Visible = False
                menuSpacer.Style("display") = "none"
            End If

            'Determine System Features
            Dim systemCapabilities As Integer
            ' The whole capability mask also goes to HFSystemCapabilities, so the page has every
            ' bit, not only the four tested below.
            systemCapabilities = Sys.GetSystemInfo.SystemCapabilities
            HFSystemCapabilities.Value = systemCapabilities

            ' Each feature is one bit of the mask, tested by And-ing and comparing with the flag
            ' itself. A mask that has the DND bit plus others still passes, and one without it
            ' fails whatever else is set.
            If (systemCapabilities And Remote.SystemCapabilitiesEnum.SupportHardwareDND) = Remote.SystemCapabilitiesEnum.SupportHardwareDND Then
                AllZones.DisplayDND = True
            Else
                AllZones.DisplayDND = False
            End If

            ' Same bit test for the keypad lock feature.
            If (systemCapabilities And Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock) = Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock Then
                AllZones.DisplayLock = True
            Else
                AllZones.DisplayLock = False
            End If

            ' Same bit test for master mode.
            If (systemCapabilities And Remote.SystemCapabilitiesEnum.SupportHardwareMasterMode) = Remote.SystemCapabilitiesEnum.SupportHardwareMasterMode Then
                AllZones.DisplayMaster = True
            Else
                AllZones.DisplayMaster = False
            End If

            ' Same bit test for party mode.
            If (systemCapabilities And Remote.SystemCapabilitiesEnum.SupportHardwarePartyMode) = Remote.SystemCapabilitiesEnum.SupportHardwarePartyMode Then
                AllZones.DisplayParty = True
            Else
                AllZones.DisplayParty = False
            End If

            'Set hidden field values to alert zone control to the total number of zones.
            'This allows the zone buttons to flow onto other pages.
            HFTotalNumberOfZones.Value = Zones.Count

            'Find what the first zone (front of list) should be.
            Dim firstZoneToDisplay As Integer
            ' Counts the zones that are not hidden and come before the selected zone, so the value
            ' is the selected zone's position among the visible zones. With zones A, B (hidden), C
            ' and C selected, the value is 1. If no zone matches, the field is never set.
            For i As Integer = 0 To Zones.Count - 1
                If Me.SelectedZone = DirectCast(Zones.Item(i), Remote.ZoneInfo).ID Then
                    HFFirstZoneToDisplay.Value = firstZoneToDisplay
                    Exit For
                Else
                    If DirectCast(Zones.Item(i), Remote.ZoneInfo).Hidden = False Then firstZoneToDisplay += 1
                End If
            Next

        End If
        ' Set on every load, postbacks included, unlike the setup above.
        FocusElementID = "allOnButton"
    End Sub

    Protected Sub miBackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBackButton.Click
        ' Redirects to whatever BackButtonURL gives at click time, not to the value stored in
        ' HFBackButtonURL.
        Response.Redirect(Me("BackButtonURL"))
    End Sub

End Class
