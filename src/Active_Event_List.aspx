<%@ Page Language="vb" AutoEventWireup="false" Inherits="Daltenor.Congest.Active_Event_List" MasterPageFile="~/MasterList.master" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="cc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <table>
        <tr>
            <td><asp:Label ID="Label2" runat="server" Text="Highway" /></td>
            <td><asp:DropDownList ID="ddlHighway" runat="server" AutoPostBack="true" /></td>
            <td><asp:Label ID="Label3" runat="server" Text="Marker Category" /></td>
            <td><asp:DropDownList ID="ddlMarkerType" runat="server" AutoPostBack="true" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="Label4" runat="server" Text="Event From" /></td>
            <td><asp:TextBox ID="txtFromDate" runat="server" AutoPostBack="true" />
                <asp:ImageButton ID="imgbtnFromDate" runat="server" ImageUrl="~/Images/calendar.png" />
                <cc1:CalendarExtender ID="txtFromDate_CalendarExtender" runat="server" TargetControlID="txtFromDate" PopupButtonID="imgbtnFromDate" Format="dd-MMM-yyyy" /></td>
            <td><asp:Label ID="Label5" runat="server" Text="Event To" /></td>
            <td><asp:TextBox ID="txtToDate" runat="server" AutoPostBack="true" />
                <asp:ImageButton ID="imgbtnToDate" runat="server" ImageUrl="~/Images/calendar.png" />
                <cc1:CalendarExtender ID="txtToDate_CalendarExtender" runat="server" TargetControlID="txtToDate" PopupButtonID="imgbtnToDate" Format="dd-MMM-yyyy" /></td>
        </tr>
    </table>
    <asp:Button ID="btnDelete" runat="server" Text="Delete Expired Markers" />
    <asp:Timer ID="Timer1" runat="server" />
</asp:Content>
