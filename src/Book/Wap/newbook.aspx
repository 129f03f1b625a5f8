<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="newbook.aspx.cs" Inherits="Book.Wap.newbook" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>预定会议室</title>
</head>
<body>
    <form id="form1" runat="server">
        <p><a id="book" href="../m/new.aspx">预定会议室</a></p>
    </form>
    <script>document.getElementById("book").href += location.search;</script>
</body>
</html>
