<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="_menu.ascx.cs" Inherits="Book.m.menu._menuascx" %>
<div class="navbar">
    <a class="<%= IsHover(0) %>" href="<%= ResolveUrl("~/m/default.aspx") %>">首页</a>
    <a class="<%= IsHover(1) %>" href="<%= ResolveUrl("~/m/my.aspx") %>">我的预定</a>
    <a class="<%= IsHover(2) %>" href="<%= ResolveUrl("~/m/Query.aspx") %>">查询</a>
    <a class="<%= IsHover(3) %>" href="<%= ResolveUrl("~/m/AddBook.aspx") %>">预定</a>
    <a class="<%= IsHover(4) %>" href="<%= ResolveUrl("~/m/book/__default.aspx") %>">我的会议</a>
</div>
