<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="equip_lcs.aspx.vb" Inherits="Daltenor.Congest.equip_lcs" %>
<!DOCTYPE html>
<html>
<head><title>LCS</title></head>
<body style="font-family: Verdana; font-size: 11px">
    <form id="form1" runat="server">
        <asp:Label ID="lblLCSState" runat="server" />
        <table>
            <tr><td>Equipment</td><td><asp:Label ID="lblEquipName" runat="server" /></td></tr>
            <tr><td>Date/Time</td><td><asp:Label ID="lblEventDateTime" runat="server" /></td></tr>
            <tr><td>Lane direction</td><td><asp:Label ID="lblLaneDirection" runat="server" /></td></tr>
        </table>
    </form>
</body>
</html>
