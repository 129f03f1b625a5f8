<%@ Page Language="C#" AutoEventWireup="true" Inherits="Book.Login" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>登录</title>
    <link rel="stylesheet" href="m.css" />
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" name="ReturnUrl" value="default.aspx" />
        <h2>登录</h2>
        <p>用户名：<asp:TextBox ID="txt_username" runat="server"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txt_username" ErrorMessage="*"></asp:RequiredFieldValidator></p>
        <p>密码：<asp:TextBox ID="txt_pwd" runat="server" TextMode="Password"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="txt_pwd" ErrorMessage="*"></asp:RequiredFieldValidator></p>
        <p><asp:Button ID="Button1" runat="server" Text="登录" OnClick="Button1_Click" /></p>
        <p><a href="../Register.aspx">注册</a> <a href="../getpassword.aspx">忘记密码</a></p>
    </form>
</body>
</html>
