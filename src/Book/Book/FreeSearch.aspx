<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="FreeSearch.aspx.cs" Inherits="Book.Book.FreeSearch" %>
<%@ Register Src="~/UserControls/area.ascx" TagPrefix="uc" TagName="area" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <h3>查找空闲会议室</h3>
    <p>日期：<asp:TextBox ID="txt_startdate" runat="server"></asp:TextBox>
        时间：<asp:DropDownList ID="ddl_starttime" runat="server"></asp:DropDownList> -
        <asp:DropDownList ID="ddl_endtime" runat="server"></asp:DropDownList></p>
    <p><uc:area ID="area1" runat="server" OnAreaChanged="area1_changed" /></p>
    <p><asp:CheckBox ID="cb_hasprojector" runat="server" /> <asp:CheckBox ID="cb_haspc" runat="server" />
        <asp:CheckBox ID="cb_hastc" runat="server" /> <asp:CheckBox ID="cb_hasvtc" runat="server" />
        <asp:CheckBox ID="cb_prev1" runat="server" /> <asp:CheckBox ID="cb_prev2" runat="server" />
        <asp:Label ID="lbl_num" runat="server"></asp:Label> ≥ <asp:TextBox ID="txt_num" runat="server" Width="4em"></asp:TextBox></p>
    <p><asp:CheckBoxList ID="cbl_place" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"></asp:CheckBoxList></p>
    <p><asp:Button ID="Button3" runat="server" Text="查找" OnClick="Button3_Click" /></p>
    <asp:GridView ID="gv_list" runat="server" AutoGenerateColumns="false" EmptyDataText="没有符合条件的会议室">
        <Columns>
            <asp:TemplateField HeaderText="会议室"><ItemTemplate><%# HttpUtility.HtmlEncode(((Book.BLL.RoomInfo)Container.DataItem).roomname) %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField HeaderText="状态"><ItemTemplate><%# GetUrl(((Book.BLL.RoomInfo)Container.DataItem).count, ((Book.BLL.RoomInfo)Container.DataItem).roomid) %></ItemTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
</asp:Content>
