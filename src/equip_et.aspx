<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="equip_et.aspx.vb" Inherits="Daltenor.Congest.equip_et" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ET</title></head>
<body style="font-family: Verdana; font-size: 11px">
    <form id="form1" runat="server">
        <asp:Image ID="img" runat="server" AlternateText="" />
        <table>
            <tr><td>Equipment</td><td><asp:Label ID="lblEquipCode" runat="server" /></td></tr>
            <tr><td>Date/Time</td><td><asp:Label ID="lblDateTime" runat="server" /></td></tr>
            <tr><td>Message</td><td><asp:Label ID="lblMessage" runat="server" /></td></tr>
        </table>
    </form>
</body>
</html>
