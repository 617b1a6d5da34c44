Imports Remote

Partial Public Class SystemSvc

    Public Shared Event ConfigurationChanged(ByVal sender As Object, ByVal e As ConfigurationEventArgs)

End Class
