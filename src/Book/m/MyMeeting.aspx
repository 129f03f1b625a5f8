<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="MyMeeting.aspx.cs" Inherits="Book.m.MyMeeting" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="4" />
    <h3>今天</h3>
    <asp:ListView ID="lv_lists" runat="server">
        <LayoutTemplate><ul class="list"><li id="itemPlaceholder" runat="server"></li></ul></LayoutTemplate>
        <ItemTemplate><li><%# HttpUtility.HtmlEncode(Eval("intro")) %><p><%# HttpUtility.HtmlEncode(Eval("roomname")) %>，<%# Eval("begintime", "{0:HH:mm}") %>~<%# Eval("endtime", "{0:HH:mm}") %>，<%# HttpUtility.HtmlEncode(Eval("contactname")) %>，<%# HttpUtility.HtmlEncode(Eval("numbers")) %>人</p></li></ItemTemplate>
        <EmptyDataTemplate><p>没有会议</p></EmptyDataTemplate>
    </asp:ListView>
    <h3>明天</h3>
    <asp:ListView ID="lv_lists2" runat="server">
        <LayoutTemplate><ul class="list"><li id="itemPlaceholder" runat="server"></li></ul></LayoutTemplate>
        <ItemTemplate><li><%# HttpUtility.HtmlEncode(Eval("intro")) %><p><%# HttpUtility.HtmlEncode(Eval("roomname")) %>，<%# Eval("begintime", "{0:HH:mm}") %>~<%# Eval("endtime", "{0:HH:mm}") %>，<%# HttpUtility.HtmlEncode(Eval("contactname")) %>，<%# HttpUtility.HtmlEncode(Eval("numbers")) %>人</p></li></ItemTemplate>
        <EmptyDataTemplate><p>没有会议</p></EmptyDataTemplate>
    </asp:ListView>
</asp:Content>
