<%@ Page Language="vb" AutoEventWireup="false" Inherits="Daltenor.Congest.Congestion_Management_Card" MasterPageFile="~/MasterCard.master" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="cc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <table>
        <tr><td>Highway</td><td><asp:DropDownList ID="cboHighway" runat="server" AutoPostBack="true" AppendDataBoundItems="true"><asp:ListItem Value="">Select Highway</asp:ListItem></asp:DropDownList></td></tr>
        <tr><td>Direction</td><td><asp:DropDownList ID="cboDirection" runat="server" AutoPostBack="true" /></td></tr>
        <tr><td>Congestion Level</td><td><asp:DropDownList ID="cboCongestLevel" runat="server" /></td></tr>
        <tr><td>From KM</td><td><asp:TextBox ID="txtFromKM" runat="server" /> Location <asp:TextBox ID="txtFromLocation" runat="server" /></td></tr>
        <tr><td>To KM</td><td><asp:TextBox ID="txtToKM" runat="server" /> Location <asp:TextBox ID="txtToLocation" runat="server" /></td></tr>
        <tr><td>Event Date</td><td><asp:TextBox ID="txtEventdatetime" runat="server" />
            <asp:ImageButton ID="imtbtnCal" runat="server" ImageUrl="~/Images/calendar.png" />
            <cc1:CalendarExtender ID="txtEventdatetime_CalendarExtender" runat="server" TargetControlID="txtEventdatetime" PopupButtonID="imtbtnCal" Format="dd-MMM-yyyy" />
            <asp:DropDownList ID="cboFromHour" runat="server" />:<asp:DropDownList ID="cboFromMinute" runat="server" /></td></tr>
        <tr><td>Duration (minutes)</td><td><asp:TextBox ID="txtDuration" runat="server" /></td></tr>
        <tr><td>Expiry Date</td><td><asp:TextBox ID="txtCongestExpDt" runat="server" />
            <asp:ImageButton ID="imtbtnCalExCongest" runat="server" ImageUrl="~/Images/calendar.png" />
            <cc1:CalendarExtender ID="txtCongestExpDt_CalendarExtender" runat="server" TargetControlID="txtCongestExpDt" PopupButtonID="imtbtnCalExCongest" Format="dd-MMM-yyyy" />
            <asp:DropDownList ID="cboFromHourCongest" runat="server" />:<asp:DropDownList ID="cboFromMinuteCongest" runat="server" /></td></tr>
        <tr><td>Add marker</td><td><asp:CheckBox ID="chkAddMarker" runat="server" AutoPostBack="true" /></td></tr>
    </table>
    <asp:Panel ID="pnlAutoMarker" runat="server" Visible="false">
        <table>
            <tr><td>Description</td><td><asp:TextBox ID="txtDescription" runat="server" Width="300" /></td></tr>
            <tr><td>Image</td><td><asp:Image ID="Image" runat="server" Visible="false" /><asp:FileUpload ID="FileUpload1" runat="server" /></td></tr>
            <tr><td>Category</td><td><asp:DropDownList ID="cboCategory" runat="server" /> <asp:Image ID="imgIcon" runat="server" /></td></tr>
            <tr><td>Status</td><td><asp:DropDownList ID="cboStatus" runat="server"><asp:ListItem Value="1">Publish</asp:ListItem><asp:ListItem Value="0">Not Publish</asp:ListItem></asp:DropDownList></td></tr>
            <tr><td>Completed Date</td><td><asp:TextBox ID="txtCompleteDtAE" runat="server" />
                <asp:ImageButton ID="imtbtnCalAE" runat="server" ImageUrl="~/Images/calendar.png" />
                <cc1:CalendarExtender ID="txtCompleteDtAE_CalendarExtender" runat="server" TargetControlID="txtCompleteDtAE" PopupButtonID="imtbtnCalAE" Format="dd-MMM-yyyy" />
                <asp:DropDownList ID="cboFromHourAE" runat="server" />:<asp:DropDownList ID="cboFromMinuteAE" runat="server" /></td></tr>
        </table>
    </asp:Panel>
    <asp:HiddenField ID="hfdFid" runat="server" />
    <asp:HiddenField ID="hfdStreetName" runat="server" />
    <asp:HiddenField ID="hfdHighwayID" runat="server" />
    <asp:HiddenField ID="hdfId" runat="server" />
    <asp:Button ID="btnDeleteCongestion" runat="server" Text="Delete" OnClientClick="return confirm('Delete this congestion?');" />
</asp:Content>
