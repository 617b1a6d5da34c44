' Picks the page to return to once waiting ends. On first load, Page_Load reads the NextPage query
' value, checks it with IsLocalPage, and writes it or Default.aspx into the hidden field
' HFReturnPage. The protected fields are the page's markup controls, and the two properties cast
' the current context's profile and application objects to typed forms.
Imports System.Data.SqlClient
Imports System.Web.HttpServerUtility
Imports System.Web.UI.ScriptManager
Imports System.Web.Script.Serialization

Public Class Wait
    Inherits LanraLorPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents backgroundIMG As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents vendorWatermarkNFRStamp As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents vendorWatermark As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents pageTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pageSubTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents HFReturnPage As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents ScriptManager2 As Global.System.Web.UI.ScriptManager
    Protected WithEvents pageVars As Global.System.Web.UI.UpdatePanel
    Protected WithEvents progressLbl As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents progressBarLeftImg As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents progressBarCenterImg As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents progressTD As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents progressBarRightImg As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents progressBarTbl As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents WaitForm As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            'default to the default page if for some reason the query string is empty
            Dim returnPage As String
            If Not Request.QueryString("NextPage") Is Nothing AndAlso IsLocalPage(Request.QueryString("NextPage")) Then
                returnPage = Request.QueryString("NextPage")
            Else
                returnPage = "Default.aspx"
            End If
            ' This is set only on the first request. Postbacks leave the stored value as it is.
            HFReturnPage.Value = returnPage
        End If
    End Sub

    ''' <summary>
    ''' Accepts only a relative, same-site address. Each check returns False as soon as a rule
    ''' fails.
    ''' </summary>
    Private Shared Function IsLocalPage(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        For Each c As Char In url
            If Char.IsControl(c) OrElse c = "\"c Then Return False
        Next
        ' A leading "//" is a scheme-relative address that points to another host, so it is
        ' refused.
        If url.StartsWith("//") Then Return False
        Dim pathEnd As Integer = url.IndexOfAny(New Char() {"?"c, "#"c})
        Dim pathPart As String = If(pathEnd >= 0, url.Substring(0, pathEnd), url)
        ' The colon test covers only the part before "?" or "#". So "a.aspx?t=10:30" passes, while
        ' "javascript:x" fails.
        If pathPart.Contains(":") Then Return False
        Dim parsed As Uri = Nothing
        ' Any remaining string must still parse as a relative URI to be accepted.
        Return Uri.TryCreate(url, UriKind.Relative, parsed)
    End Function

End Class
