Imports Remote

Partial Public Class SystemSvc

    Public Shared Event ConfigurationChanged(ByVal sender As Object, ByVal e As ConfigurationEventArgs)

    ' The service program saves the configuration when this is raised.
    Private Sub NotifyConfigurationChanged(ByVal Change As ConfigurationChangeEnum)
        RaiseEvent ConfigurationChanged(Me, New ConfigurationEventArgs(Change))
    End Sub

End Class
