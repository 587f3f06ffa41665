<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TestCongestion.aspx.vb" Inherits="Daltenor.Congest.TestCongestion" %>
<!DOCTYPE html>
<html>
<head>
    <title>Test Congestion</title>
</head>
<body>
    <form id="form1" runat="server">
        Id <asp:TextBox ID="txtId" runat="server" /><br />
        KM from <asp:TextBox ID="txtKmFrom" runat="server" /><br />
        KM to <asp:TextBox ID="txtKmTo" runat="server" /><br />
        Congestion level <asp:TextBox ID="txtCongestLevel" runat="server" /><br />
        <asp:Button ID="Button1" runat="server" Text="Clip" />
        <asp:Button ID="Button2" runat="server" Text="Button2" />
    </form>
</body>
</html>
