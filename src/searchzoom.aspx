<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="searchzoom.aspx.vb" Inherits="Daltenor.Congest.searchzoom" %>
<!DOCTYPE html>
<html>
<head>
    <title>Search Zoom</title>
</head>
<body>
    <form id="form1" runat="server">
        <%-- Mono's ScriptManager.RegisterStartupScript writes nothing on a page without a ScriptManager. --%>
        <asp:ScriptManager runat="server" />
    </form>
</body>
</html>
