<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="equip_cctv.aspx.vb" Inherits="Daltenor.Congest.equip_cctv" %>
<!DOCTYPE html>
<html>
<head><title>CCTV</title></head>
<body id="body1" runat="server" style="font-family: Verdana; font-size: 11px">
    <form id="form1" runat="server">
        <asp:Label ID="lblTitle" runat="server" />
        <asp:Label ID="lblCam" runat="server" />
        <asp:Image ID="imgCam" runat="server" AlternateText="" />
    </form>
</body>
</html>
