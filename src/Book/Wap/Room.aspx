<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Room.aspx.cs" Inherits="Book.Wap.Room" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>会议室</title>
    <script src="display.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <h1><asp:Label ID="lbl_roomname" runat="server"></asp:Label></h1>
        <h2>当前会议</h2>
        <table id="now"></table>
        <h2>今日后续会议</h2>
        <table id="list"></table>
    </form>
    <script>display({ now: "GetAjaxCurrentBook.aspx", list: "GetAjaxBookList.aspx" });</script>
</body>
</html>
