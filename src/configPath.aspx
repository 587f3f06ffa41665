<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="configPath.aspx.vb" Inherits="Daltenor.Congest.configPath" %>
<!DOCTYPE html>
<html>
<head>
    <title>Config Path</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="Label1" runat="server" />
    </form>
</body>
</html>
