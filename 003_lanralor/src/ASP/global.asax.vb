Imports System.Web
Imports lanralor.com.WebService._2009._07

Namespace ASP
Public Class global_asax
    Inherits System.Web.HttpApplication

  ''' <summary>
  ''' Runs once each time the application starts and completes before the first request is handled,
  ''' so OEMSetup.SetupAppSettings finishes before any page runs.
  ''' </summary>
  Public Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires when the application is started
    OEMSetup.SetupAppSettings(Me)
  End Sub

  Public Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires when the application is ended
  End Sub

  Public Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires when an error occurs
  End Sub

  Public Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires when the session is started
  End Sub

  Public Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires when the session is ended
  End Sub
End Class
End Namespace
