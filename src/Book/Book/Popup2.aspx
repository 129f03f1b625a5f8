<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Popup2.aspx.cs" Inherits="Book.Book.Popup2" %>
<%@ Register Assembly="MoverControl" Namespace="MoverControl" TagPrefix="cc1" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>选择人员</title>
</head>
<body>
    <form id="form1" runat="server">
        <p><asp:TextBox ID="txtAD" runat="server"></asp:TextBox> <asp:Button ID="Search" runat="server" Text="搜索" OnClick="Search_Click" /></p>
        <cc1:bhMover ID="BhMover1" runat="server" />
        <p><asp:Button ID="Close" runat="server" Text="确定" OnClick="Button1_Click" /></p>
    </form>
</body>
</html>
