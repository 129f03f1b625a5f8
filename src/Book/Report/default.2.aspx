<%@ Page Language="C#" MasterPageFile="~/Report/Report.Master" AutoEventWireup="true" CodeBehind="default.2.aspx.cs" Inherits="Book.Report._default" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <table class="data">
        <tr>
            <td><asp:Label ID="lbl_yestoday" runat="server"></asp:Label> <asp:HyperLink ID="hl_yestoday" runat="server"></asp:HyperLink></td>
            <td><asp:Label ID="lbl_today" runat="server"></asp:Label> <asp:HyperLink ID="hl_today" runat="server"></asp:HyperLink></td>
            <td><asp:Label ID="lbl_tomorroy" runat="server"></asp:Label> <asp:HyperLink ID="hl_tomorroy" runat="server"></asp:HyperLink></td>
            <td><asp:Label ID="lbl_today2" runat="server"></asp:Label> <asp:HyperLink ID="hl_today2" runat="server"></asp:HyperLink></td>
            <td><asp:Label ID="lbl_today3" runat="server"></asp:Label> <asp:HyperLink ID="hl_today3" runat="server"></asp:HyperLink></td>
        </tr>
    </table>
    <h3><%= _dt %></h3>
    <asp:GridView ID="gv_lists" runat="server" CssClass="data" EmptyDataText="无会议"></asp:GridView>
</asp:Content>
