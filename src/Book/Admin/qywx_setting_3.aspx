<%@ Page Language="C#" AutoEventWireup="true" Inherits="Car.admin.qywx_setting_3" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>企业微信设置</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>企业微信设置 3：接收事件服务器</h2>
        <p>URL：<asp:TextBox ID="txt_url" runat="server" Width="400" ReadOnly="true"></asp:TextBox></p>
        <p>Token：<asp:TextBox ID="txt_token" runat="server"></asp:TextBox></p>
        <p>EncodingAESKey：<asp:TextBox ID="txt_aes" runat="server" Width="400"></asp:TextBox></p>
        <p><asp:Button ID="btn_save" runat="server" Text="保存" OnClick="btn_save_Click" /></p>
    </form>
</body>
</html>
