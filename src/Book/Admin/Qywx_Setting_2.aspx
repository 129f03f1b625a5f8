<%@ Page Language="C#" AutoEventWireup="true" Inherits="helpdesk.Admin.Qywx_Setting_2" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>企业微信设置</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>企业微信设置 2：通知</h2>
        <p><label><input type="checkbox" id="cb_wx_notice" runat="server" /> 发送企业微信通知</label> <asp:Button ID="btn_save" runat="server" Text="保存" OnClick="btn_save_Click" /></p>
        <p>测试接收人（企业微信账号）：<asp:TextBox ID="txt_toUser" runat="server"></asp:TextBox> <asp:Button ID="btn_test" runat="server" Text="发送测试通知" OnClick="btn_test_Click" /></p>
    </form>
</body>
</html>
