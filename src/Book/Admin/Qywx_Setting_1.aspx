<%@ Page Language="C#" AutoEventWireup="true" Inherits="helpdesk.Admin.Qywx_Setting_1" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>企业微信设置</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>企业微信设置 1：应用</h2>
        <p>CorpID：<asp:TextBox ID="txt_corpid" runat="server"></asp:TextBox></p>
        <p>通讯录 Secret：<asp:TextBox ID="txt_secret" runat="server"></asp:TextBox></p>
        <p>AgentId：<asp:TextBox ID="txt_agentId" runat="server"></asp:TextBox></p>
        <p>应用 Secret：<asp:TextBox ID="txt_appSecret" runat="server"></asp:TextBox></p>
        <p>登录回调地址：<asp:TextBox ID="txt_return_url" runat="server" Width="400"></asp:TextBox> （<asp:Label ID="lbl_return_url" runat="server"></asp:Label>）</p>
        <p>网页授权回调地址：<asp:TextBox ID="lbl_url2" runat="server" Width="400" ReadOnly="true"></asp:TextBox></p>
        <p>可信域名：<asp:TextBox ID="lbl_host" runat="server" ReadOnly="true"></asp:TextBox> 授权回调域：<asp:TextBox ID="lbl_host2" runat="server" ReadOnly="true"></asp:TextBox></p>
        <p><asp:Button ID="btn_save" runat="server" Text="保存" OnClick="btn_save_Click" /></p>
    </form>
</body>
</html>
