<%@ Page Language="C#" AutoEventWireup="false" Inherits="GetAlbumCoverArt" %>
<html>
<body>
    <form id="form1" runat="server">
    </form>
</body>
</html>
