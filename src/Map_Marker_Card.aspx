<%@ Page Language="vb" AutoEventWireup="false" Inherits="Daltenor.Congest.MapMarker_Card" MasterPageFile="~/MasterCard.master" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="cc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <table>
        <tr><td>Description</td><td><asp:TextBox ID="txtDescription" runat="server" Width="300" /></td></tr>
        <tr><td>Highway</td><td><asp:DropDownList ID="cboHighway" runat="server" AutoPostBack="true" AppendDataBoundItems="true" /></td></tr>
        <tr><td>Direction</td><td><asp:DropDownList ID="cboDirection" runat="server" AutoPostBack="true" /></td></tr>
        <tr><td>KM</td><td><asp:TextBox ID="txtLocX" runat="server" /> to <asp:TextBox ID="txtLocY" runat="server" /></td></tr>
        <tr><td>Category</td><td><asp:DropDownList ID="cboCategory" runat="server" AutoPostBack="true" /> <asp:Image ID="imgIcon" runat="server" /></td></tr>
        <tr><td>Status</td><td><asp:DropDownList ID="cboStatus" runat="server"><asp:ListItem Value="1">Publish</asp:ListItem><asp:ListItem Value="0">Not Publish</asp:ListItem></asp:DropDownList></td></tr>
        <tr><td>Event Date</td><td><asp:TextBox ID="txtEventDate" runat="server" />
            <asp:ImageButton ID="imgEvent" runat="server" ImageUrl="~/Images/calendar.png" />
            <asp:DropDownList ID="cboEventHour" runat="server" />:<asp:DropDownList ID="cboEventMinute" runat="server" />
            <cc1:CalendarExtender ID="CalendarExtender1" runat="server" TargetControlID="txtEventDate" PopupButtonID="imgEvent" Format="dd-MMM-yyyy" /></td></tr>
        <tr><td>Duration (minutes)</td><td><asp:TextBox ID="txtDuration" runat="server" /></td></tr>
        <tr><td>Expiry Date</td><td><asp:TextBox ID="txtExpiryDate" runat="server" />
            <asp:ImageButton ID="imgExpire" runat="server" ImageUrl="~/Images/calendar.png" />
            <asp:DropDownList ID="cboExpiryHour" runat="server" />:<asp:DropDownList ID="cboExpiryMinute" runat="server" />
            <cc1:CalendarExtender ID="CalendarExtender2" runat="server" TargetControlID="txtExpiryDate" PopupButtonID="imgExpire" Format="dd-MMM-yyyy" /></td></tr>
        <tr><td>Completed Date</td><td><asp:TextBox ID="txtCompleteDate" runat="server" />
            <asp:ImageButton ID="imgComplete" runat="server" ImageUrl="~/Images/calendar.png" />
            <asp:DropDownList ID="cboCompletedHour" runat="server" />:<asp:DropDownList ID="cboCompletedMinute" runat="server" />
            <cc1:CalendarExtender ID="CalendarExtender3" runat="server" TargetControlID="txtCompleteDate" PopupButtonID="imgComplete" Format="dd-MMM-yyyy" /></td></tr>
        <tr><td>Image</td><td><asp:Image ID="Image" runat="server" Visible="false" /><asp:FileUpload ID="FileUpload1" runat="server" /></td></tr>
    </table>
    <asp:HiddenField ID="hdfId" runat="server" />
    <asp:HiddenField ID="hfdFid" runat="server" />
    <asp:Button ID="btnDeleteMarker" runat="server" Text="Delete" OnClientClick="return confirm('Delete this marker?');" />
    <asp:Label ID="lblMessage" runat="server" ForeColor="Red" />
</asp:Content>
