<%@ Page Language="C#" AutoEventWireup="false" Inherits="_Default" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>LanraLor</title>
    <link href="Styles/LanraLor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="Scripts/LanraLor.js"></script>
    <script type="text/javascript" src="Scripts/Main.js"></script>
</head>
<body>
    <img id="backgroundIMG" runat="server" src="Images/Background.jpg" alt="" class="backgroundIMG" />
    <img id="vendorWatermarkNFRStamp" runat="server" src="Images/NFRStamp.png" alt="" class="vendorWatermarkNFRStamp" style="display:none" />
    <img id="vendorWatermark" runat="server" src="Images/Watermark.png" alt="" class="vendorWatermark" />
    <form id="playerForm" runat="server">
        <asp:ScriptManager ID="ScriptManager2" runat="server" />
        <asp:UpdatePanel ID="pageVars" runat="server">
            <ContentTemplate>
                <asp:HiddenField ID="HFPollDelay" runat="server" />
                <asp:HiddenField ID="HFMCEBackgroundColor" runat="server" />
                <asp:HiddenField ID="HFshowZones" runat="server" />
                <asp:HiddenField ID="HFshowPower" runat="server" />
                <asp:HiddenField ID="HFBackButtonURL" runat="server" />
                <asp:HiddenField ID="HFBackButtonNavigateToPage" runat="server" />
                <asp:HiddenField ID="HFSystemCapabilities" runat="server" />
                <asp:HiddenField ID="HFAlbumSize" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
        <table id="mainTable" runat="server" class="mainTable">
            <tr>
                <td class="menuTD">
                    <div id="pageTitleLbl" runat="server" class="pageTitle"></div>
                    <div id="pageSubTitleLbl" runat="server" class="pageSubTitle"></div>
                    <div id="SystemStateBox" runat="server" class="systemState">
                        <pm:Button ID="theLockButton" runat="server" Title="Lock" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /> <pm:Button ID="theDNDButton" runat="server" Title="DND" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /> <pm:Button ID="thePartyButton" runat="server" Title="Party" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /> <pm:Button ID="theMasterButton" runat="server" Title="Master" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" />
                    </div>
                    <table class="menuTable">
                        <tr id="miBackButton_Container" runat="server"><td><pm:Button ID="miBackButton" runat="server" Title="Back" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr>
                        <tr id="miPower_Container" runat="server"><td><pm:Button ID="miPower" runat="server" Title="Power" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr>
                        <tr><td><pm:Spinner ID="miZone" runat="server" CssClass="spinner" /></td></tr>
                        <tr><td><pm:Spinner ID="miSource" runat="server" CssClass="spinner" /></td></tr>
                        <tr id="miViewQueue_Container" runat="server"><td><pm:Button ID="miViewQueue" runat="server" Title="View Queue" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr>
                        <tr id="miSelectMusic_Container" runat="server"><td><pm:Button ID="miSelectMusic" runat="server" Title="Select Music" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td></tr>
                    </table>
                </td>
                <td id="pageContent" runat="server" class="pageContent">
                    <div id="KeypadContent" runat="server" class="keypadContent"></div>
                    <table id="TunerContent" runat="server" class="tunerContent"><tr><td><asp:Image ID="tunerImg" runat="server" ImageUrl="Images/iNetRadio.jpg" /></td></tr></table>
                    <table id="MediaPlayerContent" runat="server" class="mediaPlayerContent"><tr><td><asp:Image ID="MediaPlayerImg" runat="server" ImageUrl="Images/NoCoverArt.jpg" /></td></tr></table>
                    <div id="tunerRemote" runat="server" class="tunerRemote"></div>
                    <div id="virtualRemote" runat="server" class="virtualRemote"></div>
                    <table id="ButtonsTBL" runat="server" class="buttonsTable">
                        <tr>
                            <td id="SleepTD" runat="server"><pm:Button ID="sleepButton" runat="server" Title="Sleep" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td>
                            <td id="WakeupTD" runat="server"><pm:Button ID="wakeupButton" runat="server" Title="Wake Up" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td>
                            <td id="iPodEjectTD" runat="server"><pm:Button ID="theiPodEjectButton" runat="server" Title="Eject" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td>
                            <td id="AllZonesTD" runat="server"><pm:Button ID="theAllZonesButton" runat="server" Title="All Zones" OnCssClass="menuItem" OffCssClass="menuItem" OnHoverCssClass="menuItem_Hover" OnActiveCssClass="menuItem_Active" TitleCssClass="menuItemTitle" AutoPostback="true" /></td>
                            <td id="EmptyButton1TD" runat="server" style="display:none"></td>
                            <td id="EmptyButton2TD" runat="server" style="display:none"></td>
                            <td id="EmptyButton3TD" runat="server" style="display:none"></td>
                            <td id="EmptyButton4TD" runat="server" style="display:none"></td>
                        </tr>
                    </table>
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
