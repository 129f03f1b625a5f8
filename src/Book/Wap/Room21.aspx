<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Room21.aspx.cs" Inherits="Book.Wap.Room21" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>会议室</title>
    <script src="display.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <h1 id="roomname"></h1>
        <h2>当前会议</h2>
        <table id="now"></table>
        <h2>今日后续会议</h2>
        <table id="list"></table>
    </form>
    <script>display({ name: "GetRoom.aspx", now: "../GetAjaxCurrentBook.ashx", list: "../GetAjaxBookList.ashx" });</script>
</body>
</html>
