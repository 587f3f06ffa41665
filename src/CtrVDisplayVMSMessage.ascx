<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="CtrVDisplayVMSMessage.ascx.vb" Inherits="Daltenor.Congest.CtrVDisplayVMSMessage" %>
<div style="font-family: Verdana; font-size: 11px">
    <table>
        <tr><td>Location</td><td><asp:Label ID="lblLocation" runat="server" /></td></tr>
        <tr><td>Local name</td><td><asp:Label ID="lblLocalName" runat="server" /></td></tr>
        <tr><td>Type</td><td><asp:Label ID="lblType" runat="server" /></td></tr>
        <tr><td>Updated</td><td><asp:Label ID="lblTimeStamp" runat="server" /></td></tr>
    </table>
    <div id="divSign" runat="server" style="background: #000; display: inline-block; padding: 4px">
        <span class="vmsLamp" style="display: inline-block; width: 12px; height: 12px; border-radius: 6px; background: #fb0"></span>
        <asp:Repeater ID="rptPages" runat="server">
            <ItemTemplate><div class="vmsPage"><img alt="" src='<%# ResolveUrl(Eval("Key")) %>' />
                <asp:Image ID="imgPictogram" runat="server" ImageUrl='<%# Eval("Value") %>' Visible='<%# Eval("Value") <> "" %>' /></div></ItemTemplate>
        </asp:Repeater>
        <span class="vmsLamp" style="display: inline-block; width: 12px; height: 12px; border-radius: 6px; background: #fb0"></span>
    </div>
    <asp:Repeater ID="rptAlarms" runat="server">
        <HeaderTemplate><table class="vmsAlarms"><tr><th>Alarm</th><th>Status</th></tr></HeaderTemplate>
        <ItemTemplate><tr><td><%# Server.HtmlEncode(Eval("Description")) %></td><td><%# Server.HtmlEncode(Eval("Status")) %></td></tr></ItemTemplate>
        <FooterTemplate></table></FooterTemplate>
    </asp:Repeater>
</div>
