' Shows the stored LanraLor license and lets the user activate or deactivate it. Page_Load only
' sets whether the on-screen keyboard controls are visible. Page_PreRender rebuilds every label
' and button state from Sys.GetLicenseSettings after any click handler has run, so the page shows
' the result of that click. Activate and Deactivate read the current settings from a new
' LanraLorSvc1, put in the serial number from the text box, and send them back. Every failure
' stores the exception in Session("LastError") and transfers to CTError.Aspx.
Option Strict On
Option Explicit On

Imports Remote

Public Partial Class License
    Inherits LanraLorPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the setting is absent, both controls keep the visibility set in the page markup
        ' rather than being hidden.
        If Me.BrowserAppSettings("enableVirtualKeyboard") IsNot Nothing Then
            Me.virtualKeyboardOuterDiv.Visible = CType(Me.BrowserAppSettings("enableVirtualKeyboard"), Boolean)
            Me.serialNumberKeybd.Visible = CType(Me.BrowserAppSettings("enableVirtualKeyboard"), Boolean)
        End If

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        RefreshLicenseInformation()
    End Sub

    Sub RefreshLicenseInformation()
        Try


            Dim NewLicense As LicenseSettings = Sys.GetLicenseSettings
            With NewLicense

                Me.UserNameLBL.Text = .UserName
                ' Overwrites whatever the user typed with the stored serial number on every
                ' render.
                Me.SerialNumberTB.Text = .SerialNumber

                ' A license type not listed here leaves LicenseTypeLbl with its earlier text.
                Select Case .LicenseType
                    Case LicenseTypeEnum.NotForResale
                        Me.LicenseTypeLbl.Text = "Not For Resale (Unlimited Use)<br/>"
                    Case LicenseTypeEnum.TimeLimited
                        Me.LicenseTypeLbl.Text = "Evaluation Copy (" & CStr(.LicenseRemaining) & " day(s) remaining)<br/>"
                    Case LicenseTypeEnum.Unlimited
                        Me.LicenseTypeLbl.Text = "Unlimited Use<br/>"
                    Case LicenseTypeEnum.UseLimited
                        Me.LicenseTypeLbl.Text = "Evaluation Copy (" & CStr(.LicenseRemaining) & " uses remaining)<br/>"
                End Select

                If .IsActivated = True Then
                    Me.ActivationStatusLbl.Text = "Your LanraLor license has been activated"
                    Me.ActivateCMD.Enabled = False
                    Me.DeactivateCMD.Enabled = True
                Else
                    ' For evaluation types the else branch below does not touch either button, so
                    ' they keep their previous enabled state.
                    If .LicenseType = LicenseTypeEnum.NotForResale Or .LicenseType = LicenseTypeEnum.Unlimited Then
                        Me.ActivationStatusLbl.Text = "Your LanraLor license has not been activated"
                        Me.ActivateCMD.Enabled = True
                        Me.DeactivateCMD.Enabled = False
                    Else
                        Me.ActivationStatusLbl.Text = "You cannot activate an evaluation copy."
                    End If
                End If


            End With

        Catch ex As Exception
            ' The error page reads the exception from this session key.
            Session("LastError") = ex

            ' Server.Transfer ends processing of this page, so nothing after it runs for this
            ' request.
            Server.Transfer("CTError.Aspx")
        End Try

    End Sub

    Protected Sub ActivateCMD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ActivateCMD.Click

        Try
            Dim SVC As New LanraLorSvc1
            Dim NewLicense As LicenseSettings = SVC.GetLicenseSettings
            With NewLicense
                ' Only the serial number comes from the form; all other license fields are sent
                ' back as the service returned them.
                .SerialNumber = Me.SerialNumberTB.Text
            End With

            SVC.ActivateLicense(NewLicense)

            ' This is the first refresh; Page_PreRender refreshes again before rendering.
            RefreshLicenseInformation()

        Catch ex As Exception
            Session("LastError") = ex

            Server.Transfer("CTError.Aspx")
        End Try
    End Sub

    Protected Sub DeactivateCMD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeactivateCMD.Click

        Try
            Dim SVC As New LanraLorSvc1
            Dim NewLicense As LicenseSettings = SVC.GetLicenseSettings
            With NewLicense
                .SerialNumber = Me.SerialNumberTB.Text
            End With

            SVC.DeActivateLicense(NewLicense)

            RefreshLicenseInformation()
        Catch ex As Exception
            Session("LastError") = ex

            Server.Transfer("CTError.Aspx")
        End Try
    End Sub

    Protected Sub FinishCMD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishCMD.Click
        ' Leaves the license page without saving anything further.
        Response.Redirect("Default.aspx")
    End Sub

End Class
