<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="equip_wds.aspx.vb" Inherits="Daltenor.Congest.equip_wds" %>
<!DOCTYPE html>
<html>
<head><title>WDS</title></head>
<body style="font-family: Verdana; font-size: 11px">
    <form id="form1" runat="server">
        <table>
            <tr><td>Date/Time</td><td><asp:Label ID="lblDateTime" runat="server" /></td></tr>
            <tr><td>Temperature</td><td><asp:Label ID="lblTemperature" runat="server" /></td></tr>
            <tr><td>Wind speed</td><td><asp:Label ID="lblWindSpeed" runat="server" /></td></tr>
            <tr><td>Wind</td><td><asp:Label ID="lblWindSituation" runat="server" /></td></tr>
            <tr><td>Road surface</td><td><asp:Label ID="lblSurfaceStatus" runat="server" /></td></tr>
            <tr><td>Visibility</td><td><asp:Label ID="lblVisibilitySituation" runat="server" /></td></tr>
        </table>
    </form>
</body>
</html>
