<%@ Page Language="C#" AutoEventWireup="false" Inherits="CheckSetup" %>
<!DOCTYPE html>
<html>
<head runat="server">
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
    <form id="WaitForm" runat="server">
        <asp:ScriptManager ID="ScriptManager2" runat="server" />
        <asp:UpdatePanel ID="pageVars" runat="server">
            <ContentTemplate>
                <asp:HiddenField ID="HFReturnPage" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
        <asp:Image ID="Image1" runat="server" ImageUrl="Images/Progress.gif" />
        <div id="progressLbl" runat="server" class="progressLbl"></div>
    </form>
    <script type="text/javascript">returnWhenReady(3000);</script>
</body>
</html>
