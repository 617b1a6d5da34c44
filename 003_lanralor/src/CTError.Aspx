<%@ Page Language="C#" AutoEventWireup="false" Inherits="LanraLorError" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>LanraLor Error</title>
    <link href="Styles/LanraLor.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <img id="backgroundIMG" runat="server" src="Images/Background.jpg" alt="" class="backgroundIMG" />
    <img id="vendorWatermark" runat="server" src="Images/Watermark.png" alt="" class="vendorWatermark" />
    <div id="pageTitle" runat="server" class="pageTitle"></div>
    <div id="pageSubTitle" runat="server" class="pageSubTitle"></div>
    <form id="SelectMusicForm" runat="server">
        <asp:Panel ID="ErrorPnl" runat="server" CssClass="errorPanel">
            <asp:Literal ID="ErrorText" runat="server" />
        </asp:Panel>
        <asp:Panel ID="UserInfoPnl" runat="server" CssClass="userInfoPanel">
            <asp:Label ID="NameLbl" runat="server" Text="Name" AssociatedControlID="NameTB" /> <asp:TextBox ID="NameTB" runat="server" /><br />
            <asp:Label ID="EmailLbl" runat="server" Text="Email" AssociatedControlID="EmailTB" /> <asp:TextBox ID="EmailTB" runat="server" /><br />
            <asp:Label ID="StepsLbl" runat="server" Text="Steps" AssociatedControlID="StepsTB" /> <asp:TextBox ID="StepsTB" runat="server" TextMode="MultiLine" Rows="5" /><br />
            <asp:Button ID="SubmitCMD" runat="server" Text="Submit" />
        </asp:Panel>
    </form>
</body>
</html>
