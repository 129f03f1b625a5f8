<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="CurrentMeeting.aspx.cs" Inherits="Book.Book.CurrentMeeting" %>
<%@ Register Src="~/UserControls/area.ascx" TagPrefix="uc" TagName="area" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <style>
        .busy { color: #c00; }
        .free { color: #080; }
    </style>
    <p><uc:area ID="area1" runat="server" OnAreaChanged="area1_changed" /></p>
    <asp:GridView ID="gv_room" runat="server" AutoGenerateColumns="false" EmptyDataText="没有会议室">
        <Columns>
            <asp:TemplateField HeaderText="会议室"><ItemTemplate><%# Eval("catname") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField HeaderText="人数"><ItemTemplate><%# Eval("num") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField HeaderText="当前会议"><ItemTemplate><%# GetCurrentStatus(Eval("roomid")) %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField HeaderText="下一个会议"><ItemTemplate><%# GetNextStatus(Eval("roomid")) %></ItemTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
</asp:Content>
