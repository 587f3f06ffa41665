<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="GISMap.aspx.vb" Inherits="Daltenor.Congest.GISMap" %>
<!DOCTYPE html>
<html>
<head>
    <title>GIS Map</title>
</head>
<body style="margin: 0">
    <form id="form1" runat="server">
        <%-- The map viewer (a renderer, not part of this site) gets the web layout and the map session. --%>
        <iframe id="viewerFrame" name="viewerFrame" style="width: 100%; height: 100vh; border: 0"
            src="/mapguide/mapviewernet/ajaxviewer.aspx?SESSION=<%= Server.UrlEncode(sessionId) %>&amp;WEBLAYOUT=<%= Server.UrlEncode(webLayout) %>"></iframe>
    </form>
</body>
</html>
