Option Strict On
Option Explicit On


Partial Public Class AllZonesPage
    
    '''<summary>
    '''HFPollDelay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HFPollDelay As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''HFBackButtonURL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HFBackButtonURL As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''HFBackButtonNavigateToPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HFBackButtonNavigateToPage As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''HFFirstZoneToDisplay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HFFirstZoneToDisplay As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''HFTotalNumberOfZones control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HFTotalNumberOfZones As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''HFSystemCapabilities control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HFSystemCapabilities As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''backgroundIMG control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents backgroundIMG As Global.System.Web.UI.HtmlControls.HtmlImage
    
    '''<summary>
    '''vendorWatermarkNFRStamp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents vendorWatermarkNFRStamp As Global.System.Web.UI.HtmlControls.HtmlImage
    
    '''<summary>
    '''vendorWatermark control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents vendorWatermark As Global.System.Web.UI.HtmlControls.HtmlImage
    
    '''<summary>
    '''pageTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pageTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''pageSubTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pageSubTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''ScriptManager2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager2 As Global.System.Web.UI.ScriptManager
    
    '''<summary>
    '''pageVars control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pageVars As Global.System.Web.UI.UpdatePanel
    
    '''<summary>
    '''miBackButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents miBackButton As Global.PrireMex.Button
    
    '''<summary>
    '''menuSpacer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents menuSpacer As Global.System.Web.UI.HtmlControls.HtmlTableCell
    
    '''<summary>
    '''allOnButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents allOnButton As Global.PrireMex.Button
    
    '''<summary>
    '''allOffButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents allOffButton As Global.PrireMex.Button
    
    '''<summary>
    '''AllZones control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AllZones As Global.ZoneControl.ZoneControl
    
    '''<summary>
    '''pageDownButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pageDownButton As Global.PrireMex.Button
    
    '''<summary>
    '''pageUpButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pageUpButton As Global.PrireMex.Button
    
    '''<summary>
    '''AllZonesForm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AllZonesForm As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>
    '''Gets the strongly typed Profile object.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile,Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property
    
    '''<summary>
    '''Gets the strongly typed application object.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance,Global.ASP.global_asax)
        End Get
    End Property
End Class
