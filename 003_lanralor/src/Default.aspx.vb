' Builds the main control page on its first request and leaves all controls untouched on
' postbacks. It fills the zone and source spinners from the shared Zones and Sources lists and
' restores SelectedZone if that zone is still listed. It then picks a panel group from the type of
' the zone's current source and copies settings, looked up through the page's indexer, into hidden
' fields for the client side. Hardware capability flags from the system info decide which
' system-state buttons survive, and further settings can hide buttons, leaving empty placeholder
' cells in their place. Any failure other than a thread abort is stored in the session and the
' request moves to an error page.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports PrireMex

Partial Public Class _Default
    Inherits LanraLorPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents backgroundIMG As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents vendorWatermarkNFRStamp As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents vendorWatermark As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents ScriptManager2 As System.Web.UI.ScriptManager
    Protected WithEvents pageVars As System.Web.UI.UpdatePanel
    Protected WithEvents HFPollDelay As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HFMCEBackgroundColor As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HFshowZones As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HFshowPower As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HFBackButtonURL As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HFBackButtonNavigateToPage As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HFSystemCapabilities As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HFAlbumSize As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pageTitleLbl As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pageSubTitleLbl As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents theLockButton As PrireMex.Button
    Protected WithEvents theDNDButton As PrireMex.Button
    Protected WithEvents thePartyButton As PrireMex.Button
    Protected WithEvents theMasterButton As PrireMex.Button
    Protected WithEvents SystemStateBox As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents miBackButton As PrireMex.Button
    Protected WithEvents miBackButton_Container As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents miPower As PrireMex.Button
    Protected WithEvents miPower_Container As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents miZone As PrireMex.Spinner
    Protected WithEvents miSource As PrireMex.Spinner
    Protected WithEvents miViewQueue As PrireMex.Button
    Protected WithEvents miViewQueue_Container As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents miSelectMusic As PrireMex.Button
    Protected WithEvents miSelectMusic_Container As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents sleepButton As PrireMex.Button
    Protected WithEvents SleepTD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents wakeupButton As PrireMex.Button
    Protected WithEvents WakeupTD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents theiPodEjectButton As PrireMex.Button
    Protected WithEvents iPodEjectTD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents theAllZonesButton As PrireMex.Button
    Protected WithEvents AllZonesTD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents EmptyButton1TD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents EmptyButton2TD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents EmptyButton3TD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents EmptyButton4TD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents ButtonsTBL As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents KeypadContent As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tunerImg As System.Web.UI.WebControls.Image
    Protected WithEvents TunerContent As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents MediaPlayerImg As System.Web.UI.WebControls.Image
    Protected WithEvents pageContent As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents MediaPlayerContent As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents tunerRemote As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents virtualRemote As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents mainTable As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents playerForm As System.Web.UI.HtmlControls.HtmlForm

    Public Enum MenuTypes
        MediaPlayer
        Tuner
        Other
    End Enum
    ''' <summary>
    ''' Truncated keeps names within this many characters. A 15-character name becomes its first 9
    ''' characters plus "...", 12 in all.
    ''' </summary>
    Private Const MAX_STRING_LEN As Integer = 12
    ''' <summary>
    ''' The numeric values here are what GetAlbumHeaderSize returns and what ends up in HFAlbumSize.
    ''' </summary>
    Public Enum AlbumHeaderSizeEnum
        xsmall = 100
        small = 150
        medium = 200
        large = 300
    End Enum

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' The cast throws InvalidCastException if the running application instance is not the
    ''' generated global_asax type.
    ''' </summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Matches the "albumHeaderSize" setting without regard to case. "Large" is lowercased to
    ''' "large" and gives 300. A missing setting, "medium" or any unrecognised value all fall
    ''' through to 200.
    ''' </summary>
    Public Function GetAlbumHeaderSize() As Integer
        Dim rVal As Integer
        If Me("albumHeaderSize") IsNot Nothing Then
            Dim videoResolution As String = CType(Me("albumHeaderSize"), String).ToLower
            If videoResolution = "xsmall" Then rVal = AlbumHeaderSizeEnum.xsmall : Return rVal
            If videoResolution = "small" Then rVal = AlbumHeaderSizeEnum.small : Return rVal
            If videoResolution = "large" Then rVal = AlbumHeaderSizeEnum.large : Return rVal
            'default is medium
        End If
        rVal = AlbumHeaderSizeEnum.medium
        Return rVal
    End Function

    ''' <summary>
    ''' str must not be Nothing, since Length is read at once. Strings of 12 characters or fewer
    ''' come back unchanged.
    ''' </summary>
    Private Function Truncated(ByVal str As String) As String
        If str.Length > MAX_STRING_LEN Then
            str = str.Substring(0, MAX_STRING_LEN - 3) & "..."
        End If
        Return str
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' All setup runs only on the first GET. Postbacks, such as the button clicks below,
            ' skip it entirely.
            If Not IsPostBack Then

                Dim MediaPlayerSourceFound As Boolean = False

                Me.FocusElementID = "miPower"
                'Initialize Zone list
                For i As Integer = 0 To Zones.Count - 1
                    Dim z As Remote.ZoneInfo = CType(Zones(i), Remote.ZoneInfo)
                    If Not z.Hidden Then
                        miZone.AddSpinnerItem(Truncated(z.Name), z.ID)
                    End If
                Next
                ' The code treats SpinnerItems being Nothing as "no item added". If every zone is
                ' hidden, the first zone is still added so the spinner is never empty. With no
                ' zones at all the user is sent to the setup check page.
                If miZone.SpinnerItems Is Nothing Then
                    If Zones.Count > 0 Then
                        Dim z As Remote.ZoneInfo = CType(Zones(0), Remote.ZoneInfo)
                        miZone.AddSpinnerItem(Truncated(z.Name), z.ID)
                    Else
                        ' Response.Redirect ends the request by raising ThreadAbortException. The
                        ' first Catch rethrows it, so the redirect is not turned into an error
                        ' page.
                        Response.Redirect("CheckSetup.aspx")
                    End If
                End If

                'Initialize Source list
                For i As Integer = 0 To Sources.Count - 1
                    Dim s As Remote.SourceInfo = CType(Sources(i), Remote.SourceInfo)
                    ' Only remembers whether a media player source exists. That decides below
                    ' whether KeypadContent is merely hidden or not rendered at all.
                    If s.SourceType = Remote.SourceTypeEnum.WindowsMediaPlayer Then
                        MediaPlayerSourceFound = True
                    End If
                    ' Sources of type None never appear in the source spinner, but they still
                    ' count for MediaPlayerSourceFound above.
                    If s.SourceType <> Remote.SourceTypeEnum.None Then
                        miSource.AddSpinnerItem(Truncated(CType(Sources(i), Remote.SourceInfo).Name), s.ID)
                    End If
                Next
                If miSource.SpinnerItems Is Nothing Then
                    Response.Redirect("CheckSetup.aspx")
                Else
                    miSource.SelectedIndex = 0
                End If

                'Default the zone to the first in the list.  It will get set to the cookie value later.
                miZone.SelectedIndex = 0

                ' Looks for the stored SelectedZone among the spinner values. If it is gone, for
                ' example because that zone is now hidden, the first item is selected and written
                ' back to SelectedZone.
                Dim bFound As Boolean = False
                For i As Integer = 0 To miZone.SpinnerItems.Count - 1
                    If CType(miZone.SpinnerItems(i), SpinnerItem).Value = SelectedZone Then
                        bFound = True
                        miZone.SelectedIndex = i
                        Exit For
                    End If
                Next
                If Not bFound Then
                    SelectedZone = CType(miZone.SpinnerItems(0), SpinnerItem).Value
                End If
                ' The source follows whatever the selected zone is using. The subtitle shows zone
                ' name and source name on two lines.
                SelectedSource = SelectedZoneSource
                pageSubTitleLbl.InnerHtml = Zone(SelectedZone).Name & "<br>" & Source(SelectedZoneSource).Name
                EnablePanelBySourceType(Source(SelectedZoneSource).SourceType)
                'will be set to this value in global_asax
                If Me("PollDelay") IsNot Nothing Then
                    HFPollDelay.Value = CStr(Me("PollDelay"))
                End If
                'Show main title buttons
                Dim ShowBackButton As Boolean = False
                ' The back button row shows only when enableBackButton is present and true. A
                ' value CBool cannot convert throws and lands on the error page.
                If Me("enableBackButton") IsNot Nothing Then
                    ShowBackButton = CBool(Me("enableBackButton"))
                End If
                DisplayControl(miBackButton_Container, ShowBackButton)
                If ShowBackButton Then
                    miBackButton.Title = CStr(Me("BackButtonTitle"))
                    If (Me("BackButtonURL") IsNot Nothing) Then
                        HFBackButtonURL.Value = CStr(Me("BackButtonURL"))
                    End If
                    If (Me("BackButtonNavigateToPage") IsNot Nothing) Then
                        HFBackButtonNavigateToPage.Value = CStr(Me("BackButtonNavigateToPage"))
                    End If
                End If

                ' Both music rows start hidden. Their click handlers at the end only redirect.
                DisplayControl(miSelectMusic_Container, False)
                DisplayControl(miViewQueue_Container, False)

                ' These assignments run after EnablePanelBySourceType and overwrite its display
                ' styles, so every panel, and mainTable too, is rendered with display none.
                virtualRemote.Style("display") = "none"
                MediaPlayerContent.Style("display") = "none"
                ' Setting Visible to False keeps KeypadContent out of the rendered output
                ' altogether, while display none still sends it to the browser.
                If MediaPlayerSourceFound Then
                    'Just hide this...it might become visible if set to visible
                    KeypadContent.Style("display") = "none"
                Else
                    'remove it so we don't pay for the processing on the backend..depends on if? or just applying style display = none...
                    KeypadContent.Visible = False
                End If
                TunerContent.Style("display") = "none"
                tunerRemote.Style("display") = "none"
                mainTable.Style("display") = "none"
                'Used to see if we should show or hide the zones button
                If Me("showZones") IsNot Nothing Then
                    If Not CBool(Me("showZones")) Then
                        HFshowZones.Value = CStr(0)
                    End If
                End If

                Dim sysInfo As Remote.SystemInfo = Sys.GetSystemInfo
                ' CStr of the enum writes its numeric value, so the combined capability bits reach
                ' the client as one number.
                HFSystemCapabilities.Value = CStr(sysInfo.SystemCapabilities)

                'Used to see if we should show or hide the power button
                If Me("showPower") IsNot Nothing Then
                    If Not CBool(Me("showPower")) Then
                        HFshowPower.Value = CStr(0)
                    End If
                End If

                'hide buttons that are not supported (turn off system state button if no buttons showing)
                Dim sc As Remote.SystemCapabilitiesEnum = sysInfo.SystemCapabilities
                Dim bShowAnyButtons As Boolean = False
                'DND
                If (sc And Remote.SystemCapabilitiesEnum.SupportHardwareDND) = Remote.SystemCapabilitiesEnum.SupportHardwareDND Then
                    bShowAnyButtons = True
                Else
                    CType(Me.theDNDButton, System.Web.UI.Control).Visible = False
                End If
                'Lock
                If (sc And Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock) = Remote.SystemCapabilitiesEnum.SupportHardwareKeypadLock Then
                    bShowAnyButtons = True
                Else
                    CType(Me.theLockButton, System.Web.UI.Control).Visible = False
                End If
                'Master volume
                If (sc And Remote.SystemCapabilitiesEnum.SupportHardwareMasterMode) = Remote.SystemCapabilitiesEnum.SupportHardwareMasterMode Then
                    bShowAnyButtons = True
                Else
                    CType(Me.theMasterButton, System.Web.UI.Control).Visible = False
                End If
                'Party
                If (sc And Remote.SystemCapabilitiesEnum.SupportHardwarePartyMode) = Remote.SystemCapabilitiesEnum.SupportHardwarePartyMode Then
                    bShowAnyButtons = True
                Else
                    CType(Me.thePartyButton, System.Web.UI.Control).Visible = False
                End If
                ' With no supported buttons the whole state box is hidden whatever showSystemState
                ' says. Otherwise a false showSystemState can still hide it.
                If Not bShowAnyButtons Then
                    'show none of the buttons
                    Me.SystemStateBox.Style("display") = "none"
                Else
                    'maybe turn off because user wants it off
                    If Me("showSystemState") IsNot Nothing Then
                        If Not CBool(Me("showSystemState")) Then
                            Me.SystemStateBox.Style("display") = "none"
                        End If
                    End If
                End If
                'hide all buttons if they want it that way
                If Me("showButtons") IsNot Nothing Then
                    If Not CBool(Me("showButtons")) Then
                        Me.ButtonsTBL.Visible = False
                    End If
                End If
                ' For each button turned off, its cell is dropped from the output. Clearing the
                ' display style on the matching empty cell lets that cell render in its place,
                ' keeping the row's layout.
                If Me.ButtonsTBL.Visible Then
                    If Me("showSleepButton") IsNot Nothing Then
                        If Not CBool(Me("showSleepButton")) Then
                            Me.SleepTD.Visible = False
                            Me.EmptyButton1TD.Style("display") = ""
                        End If
                    End If
                    If Me("showWakeUpButton") IsNot Nothing Then
                        If Not CBool(Me("showWakeUpButton")) Then
                            Me.WakeupTD.Visible = False
                            Me.EmptyButton2TD.Style("display") = ""
                        End If
                    End If
                    If Me("showiPodEjectButton") IsNot Nothing Then
                        If Not CBool(Me("showiPodEjectButton")) Then
                            Me.iPodEjectTD.Visible = False
                            Me.EmptyButton3TD.Style("display") = ""
                        End If
                    End If
                    If Me("showAllZones") IsNot Nothing Then
                        If Not CBool(Me("showAllZones")) Then
                            Me.AllZonesTD.Visible = False
                            Me.EmptyButton4TD.Style("display") = ""
                        End If
                    End If
                End If

                'If zone only system, then disable some parts of this UI
                If sysInfo.SystemType = Remote.ControllerTypeEnum.MultiSource_MediaPlayer Then
                    Me.FocusElementID = "miSource"
                    HFshowZones.Value = CStr(0)
                    HFshowPower.Value = CStr(0)
                    Me.AllZonesTD.Visible = False
                    Me.EmptyButton4TD.Style("display") = ""
                End If

                Me.HFAlbumSize.Value = CStr(GetAlbumHeaderSize())

            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ' Other failures are kept in Session under "LastError" so the error page can read
            ' them. Server.Transfer keeps the browser's URL unchanged.
            Session("LastError") = ex
            Server.Transfer("CTError.Aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Only display styles change here; Visible is never touched. A KeypadContent already set to
    ''' Visible False therefore stays unrendered even in the keypad branch.
    ''' </summary>
    Private Sub EnablePanelBySourceType(ByVal SourceType As Remote.SourceTypeEnum)
        Select Case SourceType
            ' Only one panel group is shown. The tuner types get TunerContent and tunerRemote,
            ' the two media players get the media player panel, and every other unlisted type
            ' takes the keypad branch. virtualRemote is shown in both non-tuner
            ' branches.
            Case Remote.SourceTypeEnum.RussoundAMFMTuner, _
                Remote.SourceTypeEnum.RussoundXMTuner, _
                Remote.SourceTypeEnum.NuvoAMFMTuner, _
                Remote.SourceTypeEnum.NuvoXMTuner, _
                Remote.SourceTypeEnum.RussoundSiriusTuner, _
                Remote.SourceTypeEnum.NuvoAMFM_T2SR, _
                Remote.SourceTypeEnum.NuvoSirius_T2SR, _
                Remote.SourceTypeEnum.Onkyo_T4555_Tuner, _
                Remote.SourceTypeEnum.NuvoT2DAB, _
                Remote.SourceTypeEnum.ArcamT32, _
                Remote.SourceTypeEnum.Cambridge650T
                Me.virtualRemote.Style("display") = "none"
                Me.MediaPlayerContent.Style("display") = "none"
                Me.KeypadContent.Style("display") = "none"
                Me.TunerContent.Style("display") = ""
                Me.tunerRemote.Style("display") = ""
            Case Remote.SourceTypeEnum.WindowsMediaPlayer, _
                Remote.SourceTypeEnum.BarixEstreamerPlayer
                Me.virtualRemote.Style("display") = ""
                Me.MediaPlayerContent.Style("display") = ""
                Me.KeypadContent.Style("display") = "none"
                Me.TunerContent.Style("display") = "none"
                Me.tunerRemote.Style("display") = "none"
            Case Else
                Me.virtualRemote.Style("display") = ""
                Me.MediaPlayerContent.Style("display") = "none"
                Me.KeypadContent.Style("display") = ""
                Me.TunerContent.Style("display") = "none"
                Me.tunerRemote.Style("display") = "none"
        End Select
    End Sub


    ''' <summary>
    ''' The "~" path is resolved against the application root. The redirect ends this postback
    ''' through ThreadAbortException.
    ''' </summary>
    Protected Sub miSelectMusic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSelectMusic.Click
        Response.Redirect("~/SelectMusic2.aspx")
    End Sub


    ''' <summary>
    ''' Same pattern as the select music handler, leading to the queue page.
    ''' </summary>
    Protected Sub miViewQueue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miViewQueue.Click
        Response.Redirect("~/ViewMusicQueue.aspx")
    End Sub
End Class
