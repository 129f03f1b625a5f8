<%@ Page Language="C#" AutoEventWireup="true" Inherits="ServiceDesk.Admin._Default" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>系统管理</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>系统管理</h2>
        <p>版本：<asp:Label ID="lt_copyright" runat="server"></asp:Label></p>
        <p>安装路径：<asp:Label ID="lb_path" runat="server"></asp:Label></p>
        <p>公司名称：<asp:TextBox ID="txt_companyname" runat="server"></asp:TextBox>
            <asp:Button ID="btn_companyname" runat="server" Text="保存" OnClick="btn_companyname_Click" /></p>
    </form>
</body>
</html>
