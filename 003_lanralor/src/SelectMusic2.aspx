<%@ Page Language="C#" AutoEventWireup="false" Inherits="SelectMusic2" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>LanraLor</title>
    <link href="Styles/LanraLor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="Scripts/LanraLor.js"></script>
    <script type="text/javascript" src="Scripts/SelectMusic2.js"></script>
</head>
<body>
    <img id="backgroundIMG" runat="server" src="Images/Background.jpg" alt="" class="backgroundIMG" />
    <form id="selectMusicFrm" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="pageVars" runat="server">
            <ContentTemplate>
                <asp:HiddenField ID="searchTextHF" runat="server" />
                <asp:HiddenField ID="searchModeHF" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
