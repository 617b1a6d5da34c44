Imports System.Reflection
Imports Xunit

' The setup wizard (005) is built but never shown: Show raises Shown, which looks for the service
' and ends the application when it is not there. A button of a hidden form ignores PerformClick,
' so the buttons are clicked through their OnClick. Tests.vbproj has no System.Windows.Forms
' reference, so the form is driven late-bound. Building a form needs a display (xvfb-run).
Public Class SetupWizardTests
    Private Shared Sub Click(ByVal button As Object)
        button.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(button, New Object() {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub NextAndPreviousWalkThePagesInOrderAndSkipHiddenPages()
        Dim wizard As Object = Activator.CreateInstance(GetType(SetupHW.ValroRio))
        Try
            Dim pages As Object = wizard.Controls("MainSetupTabCtl")
            Dim buttons As Object = wizard.Controls("FlowLayoutPanel1")
            Dim nextBtn As Object = buttons.Controls("NextBtn")
            Dim previousBtn As Object = buttons.Controls("PreviousBtn")

            Assert.Equal("Welcome", pages.SelectedTab.Key)
            Assert.False(previousBtn.Enabled)
            Click(previousBtn)
            Assert.Equal("Welcome", pages.SelectedTab.Key)

            Click(nextBtn)
            Assert.Equal("Controller", pages.SelectedTab.Key)
            Assert.True(previousBtn.Enabled)

            ' A hidden page is passed over both ways, as Advanced is for most controllers.
            pages.Tabs("Sources").Visible = False
            Click(nextBtn)
            Assert.Equal("Zones", pages.SelectedTab.Key)
            Click(previousBtn)
            Assert.Equal("Controller", pages.SelectedTab.Key)
        Finally
            wizard.Dispose()
        End Try
    End Sub

    <Theory>
    <InlineData(Remote.ActivationErrorEnum.ActivationServerUnavailable, "The activation server is currently not available.  Try again later.")>
    <InlineData(Remote.ActivationErrorEnum.GeneralServerError, "Unknown activation error (13)")>
    Public Sub AnActivationErrorIsShownOnTheLicensePage(ByVal err As Remote.ActivationErrorEnum, ByVal shown As String)
        Dim wizard As Object = Activator.CreateInstance(GetType(SetupHW.ValroRio))
        Try
            wizard.DisplayActivationError(err)
            Assert.Equal(shown, wizard.Controls.Find("LicenseStatusLbl", True)(0).Text)
        Finally
            wizard.Dispose()
        End Try
    End Sub
End Class
