<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Room2.aspx.cs" Inherits="Book.Wap.Room2" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>会议室</title>
    <script src="display.js"></script>
</head>
<body>
    <h1 id="roomname"></h1>
    <h2>当前会议</h2>
    <table id="now"></table>
    <h2>下一个会议</h2>
    <table id="next"></table>
    <h2>今日后续会议</h2>
    <table id="list"></table>
    <script>display({ name: "GetRoom.aspx", now: "GetAjaxCurrentBook.aspx", next: "GetNextBook.ashx", list: "GetAjaxBookList.aspx" });</script>
</body>
</html>
