<%@ Page Language="C#" AutoEventWireup="false" Inherits="AllZonesPage" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>LanraLor</title>
    <link href="Styles/LanraLor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="Scripts/LanraLor.js"></script>
    <script type="text/javascript" src="Scripts/AllZones.js"></script>
</head>
<body>
    <img id="backgroundIMG" runat="server" src="Images/Background.jpg" alt="" class="backgroundIMG" />
    <img id="vendorWatermarkNFRStamp" runat="server" src="Images/NFRStamp.png" alt="" class="vendorWatermarkNFRStamp" style="display:none" />
    <img id="vendorWatermark" runat="server" src="Images/Watermark.png" alt="" class="vendorWatermark" />
    <div id="pageTitle" runat="server" class="pageTitle"></div>
    <div id="pageSubTitle" runat="server" class="pageSubTitle"></div>
    <form id="AllZonesForm" runat="server">
        <asp:ScriptManager ID="ScriptManager2" runat="server" />
        <asp:UpdatePanel ID="pageVars" runat="server">
            <ContentTemplate>
                <asp:HiddenField ID="HFPollDelay" runat="server" />
                <asp:HiddenField ID="HFBackButtonURL" runat="server" />
                <asp:HiddenField ID="HFBackButtonNavigateToPage" runat="server" />
                <asp:HiddenField ID="HFFirstZoneToDisplay" runat="server" />
                <asp:HiddenField ID="HFTotalNumberOfZones" runat="server" />
                <asp:HiddenField ID="HFSystemCapabilities" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
        <table class="menuTable">
            <tr>
                <td><pm:Button ID="miBackButton" runat="server" Title="Back" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td>
                <td id="menuSpacer" runat="server" class="menuSpacer"></td>
                <td><pm:Button ID="allOnButton" runat="server" Title="All On" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td>
                <td><pm:Button ID="allOffButton" runat="server" Title="All Off" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td>
            </tr>
        </table>
        <zc:ZoneControl ID="AllZones" runat="server" />
        <table class="menuTable"><tr><td><pm:Button ID="pageDownButton" runat="server" Title="Page Down" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td><td><pm:Button ID="pageUpButton" runat="server" Title="Page Up" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr></table>
    </form>
</body>
</html>
