<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="InitAdminRole.aspx.cs" Inherits="Book.Book.InitAdminRole" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>设置管理员</title>
</head>
<body>
    <form id="form1" runat="server">
        <p>用户名：<asp:TextBox ID="TextBox1" runat="server"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="TextBox1" ErrorMessage="*"></asp:RequiredFieldValidator></p>
        <p><asp:TextBox ID="TextBox2" runat="server" Visible="false"></asp:TextBox>
            <asp:Button ID="Button1" runat="server" Text="设为管理员" OnClick="Button1_Click" /></p>
    </form>
</body>
</html>
