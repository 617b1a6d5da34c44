<%@ Page Language="C#" AutoEventWireup="false" Inherits="ViewMusicQueue" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>LanraLor</title>
    <link href="Styles/LanraLor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="Scripts/LanraLor.js"></script>
</head>
<body>
    <img id="backgroundIMG" runat="server" src="Images/Background.jpg" alt="" class="backgroundIMG" />
    <img id="vendorWatermarkNFRStamp" runat="server" src="Images/NFRStamp.png" alt="" class="vendorWatermarkNFRStamp" style="display:none" />
    <img id="vendorWatermark" runat="server" src="Images/Watermark.png" alt="" class="vendorWatermark" />
    <div id="pageTitle" runat="server" class="pageTitle"></div>
    <div id="pageSubTitle" runat="server" class="pageSubTitle"></div>
    <form id="MQForm" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="pageVars" runat="server">
            <ContentTemplate>
                <asp:HiddenField ID="HFiPod" runat="server" />
                <asp:HiddenField ID="cursorFocusHF" runat="server" />
                <input type="hidden" id="HFScreenInfo" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
        <asp:UpdateProgress ID="UpdateProgress1" runat="server">
            <ProgressTemplate><div class="updateProgress">Please wait...</div></ProgressTemplate>
        </asp:UpdateProgress>
        <asp:UpdatePanel ID="MenuUpdatePanel" runat="server">
            <ContentTemplate>
            <table class="menuTable">
                <tr id="miMainPage_Container" runat="server"><td><pm:Button ID="miMainPage" runat="server" Title="Main Page" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr>
                <tr id="miSelectMusic_Container" runat="server"><td><pm:Button ID="miSelectMusic" runat="server" Title="Select Music" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr>
                <tr id="miPlayNow_Container" runat="server"><td><pm:Button ID="miPlayNow" runat="server" Title="Play Now" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr>
                <tr id="miDelete_Container" runat="server"><td><pm:Button ID="miDelete" runat="server" Title="Delete" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr>
                <tr id="miReShuffle_Container" runat="server"><td><pm:Button ID="miReShuffle" runat="server" Title="Reshuffle" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr>
                <tr id="miClearQueue_Container" runat="server"><td><pm:Button ID="miClearQueue" runat="server" Title="Clear Queue" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr>
            </table>
                <dl:MusicQueue ID="MusicQueueCtl" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
