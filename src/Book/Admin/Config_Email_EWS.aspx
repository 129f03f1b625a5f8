<%@ Page Language="C#" AutoEventWireup="true" Inherits="Appform.Admin.Config_Email_EWS" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>邮件设置</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>邮件设置（Exchange）</h2>
        <p><asp:LinkButton ID="lb_switch" runat="server" OnClick="lb_switch_Click">改用SMTP发送</asp:LinkButton></p>
        <p><input type="checkbox" id="cb_issendmail" runat="server" /> 发送邮件通知</p>
        <p>EWS地址：<asp:TextBox ID="txt_ews_exchangewebservice" runat="server" Width="400"></asp:TextBox>
            版本：<asp:DropDownList ID="ddl_ews_exchangeversion" runat="server">
                <asp:ListItem>Exchange2007_SP1</asp:ListItem>
                <asp:ListItem>Exchange2010</asp:ListItem>
                <asp:ListItem>Exchange2010_SP1</asp:ListItem>
                <asp:ListItem>Exchange2010_SP2</asp:ListItem>
                <asp:ListItem>Exchange2013</asp:ListItem>
                <asp:ListItem>Exchange2013_SP1</asp:ListItem>
            </asp:DropDownList></p>
        <p>用户名：<asp:TextBox ID="txt_ews_username" runat="server"></asp:TextBox>
            密码：<asp:TextBox ID="txt_ews_password" runat="server" TextMode="Password"></asp:TextBox>
            域：<asp:TextBox ID="txt_ews_domain" runat="server"></asp:TextBox></p>
        <p>发件地址：<asp:TextBox ID="txt_ews_mail" runat="server"></asp:TextBox>
            会议组织者：<asp:TextBox ID="txt_organizer" runat="server"></asp:TextBox></p>
        <p><asp:Button ID="Button1" runat="server" Text="保存" OnClick="Button1_Click" /></p>
        <p>测试收件地址：<asp:TextBox ID="txt_text" runat="server"></asp:TextBox>
            <asp:Button ID="btn_test" runat="server" Text="保存并发送测试邮件" OnClick="btn_test_Click" /></p>
    </form>
</body>
</html>
