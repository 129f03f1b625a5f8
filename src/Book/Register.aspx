<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Register.aspx.cs" Inherits="Book.Register" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>注册</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>注册</h2>
        <p>用户名：<asp:TextBox ID="username" runat="server"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="username" ErrorMessage="*"></asp:RequiredFieldValidator></p>
        <p>密码：<asp:TextBox ID="password" runat="server" TextMode="Password"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="password" ErrorMessage="*"></asp:RequiredFieldValidator></p>
        <p>确认密码：<asp:TextBox ID="confirmpassword" runat="server" TextMode="Password"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator4" runat="server" ControlToValidate="confirmpassword" ErrorMessage="*"></asp:RequiredFieldValidator>
            <asp:CompareValidator ID="cv_confirmpassword" runat="server" ControlToValidate="confirmpassword" ControlToCompare="password" ErrorMessage="两次密码不一致"></asp:CompareValidator></p>
        <p>邮件：<asp:TextBox ID="email" runat="server"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="email" ErrorMessage="*"></asp:RequiredFieldValidator>
            <asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="email" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="邮件格式错误"></asp:RegularExpressionValidator></p>
        <p>部门：<asp:TextBox ID="txt_department" runat="server"></asp:TextBox></p>
        <div id="depts"><asp:Literal ID="lt_dept" runat="server"></asp:Literal></div>
        <p>显示名：<asp:TextBox ID="txt_displayname" runat="server"></asp:TextBox></p>
        <p>性别：<asp:DropDownList ID="ddl_sex" runat="server"><asp:ListItem>男</asp:ListItem><asp:ListItem>女</asp:ListItem></asp:DropDownList></p>
        <p>电话：<asp:TextBox ID="tel" runat="server"></asp:TextBox></p>
        <p>传真：<asp:TextBox ID="fax" runat="server"></asp:TextBox></p>
        <p>办公室：<asp:TextBox ID="office" runat="server"></asp:TextBox></p>
        <p>职位：<asp:TextBox ID="txt_title" runat="server"></asp:TextBox></p>
        <p>工号：<asp:TextBox ID="txt_staffcode" runat="server"></asp:TextBox></p>
        <p>头像（小）：<asp:TextBox ID="image_small" runat="server"></asp:TextBox></p>
        <p>头像（大）：<asp:TextBox ID="image_big" runat="server"></asp:TextBox></p>
        <p>手机：<asp:TextBox ID="txt_mobile" runat="server"></asp:TextBox></p>
        <p>简介：<asp:TextBox ID="txt_intro" runat="server" TextMode="MultiLine"></asp:TextBox></p>
        <p><asp:Button ID="submit" runat="server" Text="注册" OnClick="submit_Click" /> <a href="login.aspx">登录</a></p>
    </form>
    <script>
        document.getElementById('depts').onclick = function (e) {
            if (e.target.className == 'menuItem') document.getElementById('txt_department').value = e.target.innerText;
        };
    </script>
</body>
</html>
