<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="Default.aspx.cs" Inherits="Book.m.Default" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="0" />
    <ul class="list">
        <li><a href="MyMeeting.aspx">今天和明天的会议</a><asp:Literal ID="lt_c2" runat="server"></asp:Literal></li>
        <li><a href="book/__default.aspx">我的会议（按日期）</a></li>
        <li><a href="my.aspx">我的预定</a></li>
        <li><a href="Mybook.aspx">我的全部预定</a></li>
        <li><a href="Meeting.aspx?dt=<%= DateTime.Today.ToString("yyyy-MM-dd") %>">今日所有会议</a></li>
        <li><a href="Query.aspx">按会议室查询</a></li>
        <li><a href="Search.aspx">搜索会议</a></li>
        <li><a href="SearchStatus.aspx">会议室空闲状态</a></li>
        <li><a href="cal_month.aspx">会议室月历</a></li>
        <li><a href="AddBook.aspx">预定会议室</a></li>
        <li><a href="../logout.aspx">退出</a></li>
    </ul>
</asp:Content>
