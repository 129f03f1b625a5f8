<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ChageArea.aspx.cs" Inherits="Book.Book.ChageArea" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>更改区域</title>
</head>
<body>
    <form id="form1" runat="server">
        <p>区域：<asp:DropDownList ID="ddl_area" runat="server"></asp:DropDownList>
            <asp:Button ID="btn_save" runat="server" Text="保存" OnClick="btn_save_Click" /></p>
        <p><a href="Default.aspx">返回</a></p>
    </form>
</body>
</html>
