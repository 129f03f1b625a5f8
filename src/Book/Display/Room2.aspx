<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Room2.aspx.cs" Inherits="Display.Room2" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>会议室</title>
    <script src="../Wap/display.js"></script>
</head>
<body style="background-image: url(template2/<%= picid %>.png)">
    <form id="form1" runat="server">
        <p><%= companyname %></p>
        <h1><asp:Label ID="lbl_roomname" runat="server"></asp:Label></h1>
        <h2>当前会议</h2>
        <table id="now"></table>
        <h2>今日后续会议</h2>
        <table id="list"></table>
    </form>
    <script>display({ now: "../GetAjaxCurrentBook.ashx", list: "../GetAjaxBookList.ashx" }, "<%= roomid %>");</script>
</body>
</html>
