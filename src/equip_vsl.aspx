<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="equip_vsl.aspx.vb" Inherits="Daltenor.Congest.equip_vsl" %>
<!DOCTYPE html>
<html>
<head><title>VSL</title></head>
<body style="font-family: Verdana; font-size: 11px">
    <form id="form1" runat="server">
        <div style="width: 60px; height: 60px; line-height: 60px; border: 6px solid #d00; border-radius: 36px; text-align: center; font-size: 24px; font-weight: bold">
            <asp:Label ID="lblSpeedLimit" runat="server" />
        </div>
        <table>
            <tr><td>Equipment</td><td><asp:Label ID="lblEquipName" runat="server" /></td></tr>
            <tr><td>Date/Time</td><td><asp:Label ID="lblEventDateTime" runat="server" /></td></tr>
            <tr><td>Speed limit (km/h)</td><td><asp:Label ID="lblSpeedLimitText" runat="server" /></td></tr>
            <tr><td>Message</td><td><asp:Label ID="lblMessage" runat="server" /></td></tr>
        </table>
    </form>
</body>
</html>
