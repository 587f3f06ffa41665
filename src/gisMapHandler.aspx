<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="gisMapHandler.aspx.vb" Inherits="Daltenor.Congest.gisMapHandler" %>
<!DOCTYPE html>
<html>
<head>
    <title>GIS Map</title>
</head>
<body>
    <form id="form1" runat="server">
    </form>
</body>
</html>
