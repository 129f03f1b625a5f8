<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="getpassword.aspx.cs" Inherits="Book.getpassword" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>取回密码</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>取回密码</h2>
        <p>邮件：<asp:TextBox ID="myemail" runat="server"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="myemail" ErrorMessage="*"></asp:RequiredFieldValidator>
            <asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="myemail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="邮件格式错误"></asp:RegularExpressionValidator></p>
        <p><asp:Button ID="btn_getpassword" runat="server" Text="发送" OnClick="btn_getpassword_Click" /> <a href="login.aspx">登录</a></p>
    </form>
</body>
</html>
