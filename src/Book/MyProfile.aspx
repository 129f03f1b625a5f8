<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="MyProfile.aspx.cs" Inherits="Book.MyProfile" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>个人资料</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>个人资料</h2>
        <p>用户名：<asp:TextBox ID="username" runat="server"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="username" ErrorMessage="*"></asp:RequiredFieldValidator></p>
        <p>新密码（不改请留空）：<asp:TextBox ID="password" runat="server" TextMode="Password"></asp:TextBox></p>
        <p>手机：<asp:TextBox ID="mobile" runat="server"></asp:TextBox></p>
        <p>邮件：<asp:TextBox ID="email" runat="server"></asp:TextBox>
            <asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="email" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="邮件格式错误"></asp:RegularExpressionValidator></p>
        <p>部门：<asp:TextBox ID="department" runat="server"></asp:TextBox></p>
        <p>显示名：<asp:TextBox ID="txt_displayname" runat="server"></asp:TextBox></p>
        <p>性别：<asp:DropDownList ID="ddl_sex" runat="server"><asp:ListItem>男</asp:ListItem><asp:ListItem>女</asp:ListItem></asp:DropDownList></p>
        <p>电话：<asp:TextBox ID="tel" runat="server"></asp:TextBox></p>
        <p>传真：<asp:TextBox ID="fax" runat="server"></asp:TextBox></p>
        <p>办公室：<asp:TextBox ID="office" runat="server"></asp:TextBox></p>
        <p>职位：<asp:TextBox ID="txt_title" runat="server"></asp:TextBox></p>
        <p>工号：<asp:TextBox ID="txt_staffcode" runat="server"></asp:TextBox></p>
        <p>头像：<asp:TextBox ID="image_small" runat="server"></asp:TextBox> <img src="<%= avtor %>" alt="" /></p>
        <p>头像（大）：<asp:TextBox ID="image_big" runat="server"></asp:TextBox></p>
        <p>简介：<asp:TextBox ID="txt_intro" runat="server" TextMode="MultiLine"></asp:TextBox></p>
        <p><asp:CheckBox ID="cb_issec" runat="server" Text="秘书" /> <asp:CheckBox ID="cb_ismgr" runat="server" Text="经理" /> <asp:CheckBox ID="cb_isstaff" runat="server" Text="员工" /></p>
        <p><asp:Button ID="submit" runat="server" Text="保存" OnClick="submit_Click" /> <a href="book/">返回</a></p>
    </form>
</body>
</html>
