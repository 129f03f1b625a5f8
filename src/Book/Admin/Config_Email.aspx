<%@ Page Language="C#" AutoEventWireup="true" Inherits="Helpdesk.Admin.Config_Email" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>邮件设置</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>邮件设置（SMTP）</h2>
        <p><asp:LinkButton ID="lb_switch" runat="server" OnClick="lb_switch_Click">改用Exchange发送</asp:LinkButton></p>
        <p><input type="checkbox" id="cb_issendmail" runat="server" /> 发送邮件通知</p>
        <p>SMTP服务器：<asp:TextBox ID="txt_smtp" runat="server"></asp:TextBox>
            端口：<asp:TextBox ID="txt_port" runat="server"></asp:TextBox>
            <input type="checkbox" id="cb_isssl" runat="server" /> SSL</p>
        <p>用户名：<asp:TextBox ID="txt_username" runat="server"></asp:TextBox>
            密码：<asp:TextBox ID="txt_pwd" runat="server"></asp:TextBox></p>
        <p>发件地址：<asp:TextBox ID="txt_mail" runat="server"></asp:TextBox>
            发件人名称：<asp:TextBox ID="txt_friendlyname" runat="server"></asp:TextBox></p>
        <p>会议组织者：<asp:TextBox ID="txt_organizer" runat="server"></asp:TextBox></p>
        <p><asp:Button ID="save" runat="server" Text="保存" OnClick="save_Click" /></p>
        <p>测试收件地址：<asp:TextBox ID="txt_testemail" runat="server"></asp:TextBox>
            <asp:Button ID="test" runat="server" Text="保存并发送测试邮件" OnClick="test_Click" /></p>
    </form>
</body>
</html>
