' On the first load only, CheckSetup stores in a hidden field the page to return to. That page is
' the NextPage query value with the remaining query pairs appended, or Default.aspx when
' IsLocalPage rejects NextPage. IsLocalPage accepts only relative references. It rejects empty
' values, control characters, blank text, leading "//", "\" or "/\", and any colon that comes
' before the first "/", "?" or "#".
Partial Public Class CheckSetup
    Inherits LanraLorPage
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Me.IsPostBack Then
            Dim returnpageGET As String = ""
            Dim returnpage As String

            ' When NextPage is rejected, the other query values are dropped as well, and only
            ' Default.aspx is stored.
            If IsLocalPage(Request.QueryString("NextPage")) Then
                returnpage = Request.QueryString("NextPage")

                For Each qsKey As String In Request.QueryString.AllKeys
                    ' NextPage is skipped whatever its case. Other values are appended URL-encoded, so
                    ' "?NextPage=a.aspx&src=2" yields "a.aspx?src=2".
                    If String.Compare("NextPage", qsKey, True) <> 0 Then
                        If returnpageGET.Length = 0 Then
                            returnpageGET = "?" + Server.UrlEncode(qsKey) + "=" + Server.UrlEncode(Request.QueryString(qsKey))
                        Else
                            returnpageGET += "&" + Server.UrlEncode(qsKey) + "=" + Server.UrlEncode(Request.QueryString(qsKey))
                        End If
                    End If
                Next
            Else
                returnpage = "Default.aspx"
            End If

            Me.HFReturnPage.Value = returnpage + returnpageGET

        End If
    End Sub

    Private Shared Function IsLocalPage(ByVal page As String) As Boolean
        If String.IsNullOrEmpty(page) Then Return False
        For Each c As Char In page
            If Char.IsControl(c) Then Return False
        Next
        ' Control characters were already rejected above, so trimming here only strips ordinary
        ' whitespace.
        Dim p As String = page.Trim()
        If p.Length = 0 Then Return False
        If p.StartsWith("//") OrElse p.StartsWith("\") OrElse p.StartsWith("/\") Then Return False
        Dim colon As Integer = p.IndexOf(":"c)
        ' A colon before any path, query or fragment marks a scheme: "http:x" is rejected, while
        ' "a.aspx?t=1:2" passes because its colon follows "?".
        If colon >= 0 Then
            Dim boundary As Integer = p.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
            If boundary < 0 OrElse colon < boundary Then Return False
        End If
        Dim parsed As Uri = Nothing
        ' The result is the final relative-URI parse, so text that is still malformed after the
        ' checks above yields False.
        Return Uri.TryCreate(p, UriKind.Relative, parsed)
    End Function
End Class
