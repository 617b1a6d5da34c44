Imports System.Web
Imports System.Configuration
Imports System.IO

''' <summary>
''' Holds the start-up routine that fills Application state with branding values.
''' </summary>
Public Module OEMSetup

    ''' <summary>
    ''' Starts from built-in defaults, overrides each with its appSettings key when that key is
    ''' present, and stores the results in app.Application under fixed keys. An unexpected exception
    ''' is swallowed, so keys not yet written stay unset.
    ''' </summary>
    Public Sub SetupAppSettings(app As HttpApplication)

        Try
            Dim enableVendorURL As Boolean = True
            Dim TheVendorURL As String = "http://www.vendor.example"
            Dim TheWatermarkPath As String = "images/watermark.png"
            Dim TheLogoPath As String = "images/MCELogo3.png"
            Dim TheBackgroundPath As String = "images/background.jpg"
            Dim TheMCEBackgroundSpectrumColor As String = "#666666"
            Dim AppTitlePrefix As String = ""
            Dim AppTitleSuffix As String = ""
            Dim AppTitle As String = "LanraLor"

            ' Each vendor image is looked for as images/<vendorName>_Watermark.png, _Logo.png or
            ' _Background.jpg, mapped to a physical path, and used only if that file exists;
            ' otherwise the default path stays.
            If Not System.Configuration.ConfigurationManager.AppSettings.Item("vendorName") Is Nothing Then
                Dim vendorStr As String = System.Configuration.ConfigurationManager.AppSettings.Item("vendorName")

                'Append vender name to each of our resource names and test if it exists before selecting it
                Dim vendorWatermark As String = "images/" + vendorStr + "_Watermark.png"
                Dim WatermarkPath As String = app.Server.MapPath(vendorWatermark)
                If File.Exists(WatermarkPath) Then TheWatermarkPath = vendorWatermark

                Dim vendorLogo As String = "images/" + vendorStr + "_Logo.png"
                Dim LogoPath As String = app.Server.MapPath(vendorLogo)
                If File.Exists(LogoPath) Then TheLogoPath = vendorLogo

                Dim vendorBackground As String = "images/" + vendorStr + "_Background.jpg"
                Dim BackgroundPath As String = app.Server.MapPath(vendorBackground)
                If File.Exists(BackgroundPath) Then TheBackgroundPath = vendorBackground
            End If

            If Not System.Configuration.ConfigurationManager.AppSettings.Item("vendorURL") Is Nothing Then
                TheVendorURL = System.Configuration.ConfigurationManager.AppSettings.Item("vendorURL")
            End If

            If Not System.Configuration.ConfigurationManager.AppSettings.Item("vendorTitlePrefix") Is Nothing Then
                AppTitlePrefix = System.Configuration.ConfigurationManager.AppSettings.Item("vendorTitlePrefix")
            End If
            If Not System.Configuration.ConfigurationManager.AppSettings.Item("vendorTitleSuffix") Is Nothing Then
                AppTitleSuffix = System.Configuration.ConfigurationManager.AppSettings.Item("vendorTitleSuffix")
            End If
            ' The title is always rebuilt here, so the earlier assignment never reaches
            ' Application state; with no prefix or suffix it stays "LanraLor".
            AppTitle = AppTitlePrefix + "LanraLor" + AppTitleSuffix

            If Not System.Configuration.ConfigurationManager.AppSettings.Item("enableVendorURL") Is Nothing Then
                Try
                    ' CBool accepts "True" or "False" in any case and numeric strings, where "0"
                    ' gives False and other numbers True; anything else throws
                    ' InvalidCastException and the default True stays.
                    enableVendorURL = CBool(System.Configuration.ConfigurationManager.AppSettings.Item("enableVendorURL"))
                Catch convEx As InvalidCastException
                    'Keep the default when the setting is not a Boolean
                End Try
            End If

            If Not System.Configuration.ConfigurationManager.AppSettings.Item("vendorMCEBackgroundColor") Is Nothing Then
                TheMCEBackgroundSpectrumColor = System.Configuration.ConfigurationManager.AppSettings.Item("vendorMCEBackgroundColor")
            End If


            ' Set to True on every run that reaches this point, whether or not any vendor key is
            ' configured.
            app.Application.Item("CustomOEMVersion") = True
            app.Application.Item("AppTitle") = AppTitle
            app.Application.Item("enableVendorURL") = enableVendorURL
            app.Application.Item("vendorURL") = TheVendorURL
            app.Application.Item("vendorWatermarkIMG") = TheWatermarkPath
            app.Application.Item("vendorLogoIMG") = TheLogoPath
            app.Application.Item("vendorBackgroundIMG") = TheBackgroundPath
            app.Application.Item("vendorMCEBackgroundColor") = TheMCEBackgroundSpectrumColor
        Catch ex As Exception

        End Try
    End Sub
End Module
