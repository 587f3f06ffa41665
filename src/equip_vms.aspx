<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="equip_vms.aspx.vb" Inherits="Daltenor.Congest.equip_vms" %>
<%@ Register Src="CtrVDisplayVMSMessage.ascx" TagName="CtrVDisplayVMSMessage" TagPrefix="uc1" %>
<!DOCTYPE html>
<html>
<head><title>VMS</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <uc1:CtrVDisplayVMSMessage ID="CtrVDisplayVMSMessage1" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
        <% If vmsAutoRefresh Then%>
        <script type="text/javascript">setInterval(function () { __doPostBack('<%= UpdatePanel1.UniqueID %>', ''); }, <%= vmsRefreshInterval %>);</script>
        <% End If%>
    </form>
</body>
</html>
