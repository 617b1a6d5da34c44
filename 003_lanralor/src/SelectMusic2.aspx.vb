Partial Class SelectMusic2
    Inherits LanraLorPage

    ''' <summary>
    ''' On every load, including postbacks, copies the search query string value into a hidden field
    ''' so the page can use it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.QueryString.Item("search") IsNot Nothing Then
            searchTextHF.Value = Request.QueryString.Item("search")
            ' searchMode is only read when search is present, so a searchMode given alone is
            ' ignored.
            If Request.QueryString.Item("searchMode") IsNot Nothing Then
                searchModeHF.Value = Request.QueryString.Item("searchMode")
            End If
        End If

    End Sub
End Class
