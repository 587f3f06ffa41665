<%@ Page Language="vb" AutoEventWireup="false" Inherits="Daltenor.Congest.Congestion_Management_List" MasterPageFile="~/MasterList.master" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="cc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <table>
        <tr>
            <td><asp:Label ID="Label2" runat="server" Text="Highway" /></td>
            <td><asp:DropDownList ID="cboHighway" runat="server" AutoPostBack="true" /></td>
            <td><asp:Label ID="Label3" runat="server" Text="Direction" /></td>
            <td><asp:DropDownList ID="cboDirection" runat="server" AutoPostBack="true" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="Label6" runat="server" Text="From KM" /></td>
            <td><asp:TextBox ID="txtFromKM" runat="server" Text="0" AutoPostBack="true" /></td>
            <td><asp:Label ID="Label7" runat="server" Text="To KM" /></td>
            <td><asp:TextBox ID="txtToKM" runat="server" Text="999" AutoPostBack="true" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="Label4" runat="server" Text="Created From" /></td>
            <td><asp:TextBox ID="txtFromDate" runat="server" AutoPostBack="true" />
                <asp:ImageButton ID="imgbtnFromDate" runat="server" ImageUrl="~/Images/calendar.png" />
                <cc1:CalendarExtender ID="txtFromDate_CalendarExtender" runat="server" TargetControlID="txtFromDate" PopupButtonID="imgbtnFromDate" Format="dd-MMM-yyyy" /></td>
            <td><asp:Label ID="Label5" runat="server" Text="Created To" /></td>
            <td><asp:TextBox ID="txtToDate" runat="server" AutoPostBack="true" />
                <asp:ImageButton ID="imgbtnToDate" runat="server" ImageUrl="~/Images/calendar.png" />
                <cc1:CalendarExtender ID="txtToDate_CalendarExtender" runat="server" TargetControlID="txtToDate" PopupButtonID="imgbtnToDate" Format="dd-MMM-yyyy" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="Label1" runat="server" Text="Show expired" /></td>
            <td><asp:CheckBox ID="chkExpired" runat="server" AutoPostBack="true" /></td>
            <td colspan="2"><asp:Button ID="btnDelete" runat="server" Text="Delete Expired Congestions" /></td>
        </tr>
    </table>
    <asp:Timer ID="Timer1" runat="server" />
</asp:Content>
