<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TaskPane.aspx.vb" Inherits="Daltenor.Congest.TaskPane" %>
<!DOCTYPE html>
<html>
<head>
    <title>Task Pane</title>
    <script type="text/javascript">
        function selectrow_mouseover(row) { row.style.backgroundColor = '#FFFFCC'; }
        function selectrow_onmouseout(row, restore) { if (restore) row.style.backgroundColor = '#87CEEB'; }
        // Asks searchzoom.aspx for a selection of the point and hands it to the viewer.
        function zoom(id, field) {
            document.getElementById('zoomFrame').src = 'searchzoom.aspx?LAYERNAME=' +
                encodeURIComponent(document.getElementById('<%= cboPOI.ClientID %>').value) +
                '&CRITERIA=' + encodeURIComponent(field + ' = ' + id);
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <b>Highways</b>
                <asp:DropDownList ID="cboHighway" runat="server" AutoPostBack="true" Visible="false" />
                <asp:Repeater ID="rptHighway" runat="server">
                    <ItemTemplate>
                        <div>
                            <asp:Label ID="lblCode" runat="server" Text='<%# Eval("CODE") %>' Visible="false" />
                            <asp:Label ID="lblHighwayCode" runat="server" Text='<%# Eval("HIGHWAY_NO") %>' Visible="false" />
                            <asp:LinkButton ID="lnkHighway" runat="server" CommandName="goToHighway" Text='<%# Eval("DESCRIPTION") %>' />
                        </div>
                    </ItemTemplate>
                </asp:Repeater>
                <asp:Panel ID="Panel1" runat="server">
                    <b>Points of interest</b><br />
                    <asp:DropDownList ID="cboPOI" runat="server">
                        <asp:ListItem Value="BALAI_POLIS" Text="Police station" />
                        <asp:ListItem Value="BALAI_BOMBA" Text="Fire station" />
                        <asp:ListItem Value="HOSPITAL" Text="Hospital" />
                        <asp:ListItem Value="KLINIK" Text="Clinic" />
                        <asp:ListItem Value="RNR" Text="Rest and service area" />
                    </asp:DropDownList>
                    <asp:TextBox ID="txtPoiSearch" runat="server" />
                    <asp:ImageButton ID="imgBtnSearch" runat="server" ImageUrl="images/search.gif" AlternateText="Search" />
                    <asp:Literal ID="Literal1" runat="server" />
                </asp:Panel>
                <asp:Panel ID="pnlLegend" runat="server" />
                <asp:HiddenField ID="HiddenField1" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
        <iframe id="zoomFrame" style="display: none"></iframe>
    </form>
</body>
</html>
