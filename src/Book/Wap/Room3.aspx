<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Room3.aspx.cs" Inherits="Book.Wap.Room3" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>会议室</title>
    <script src="display.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <h2>今日未结束的会议</h2>
        <table id="now"></table>
        <h2>24小时内的会议</h2>
        <table id="list"></table>
    </form>
    <script>display({ now: "GetAllRoom.ashx", list: "ajax/GetAllBook.ashx" });</script>
</body>
</html>
