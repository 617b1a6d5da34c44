<%@ Page Language="C#" AutoEventWireup="false" Inherits="GetImage2" %>
<html>
<body>
    <form id="form1" runat="server">
    </form>
</body>
</html>
