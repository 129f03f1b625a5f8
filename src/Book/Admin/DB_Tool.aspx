<%@ Page Language="C#" AutoEventWireup="true" Inherits="Helpdesk.Admin.DB_Tool" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>数据库工具</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>数据库工具</h2>
        <p><asp:Button ID="btn_back" runat="server" Text="备份数据库" OnClick="btn_back_ext_Click" /></p>
        <p>删除<asp:TextBox ID="txt_year" runat="server" Width="40"></asp:TextBox>年前的预定
            <asp:Button ID="btn_clear2" runat="server" Text="删除" OnClick="btn_clear2_Click" OnClientClick="return confirm('确定删除？');" /></p>
        <p><asp:Button ID="btn_clear" runat="server" Text="清空临时文件夹" OnClick="btn_clear_ext_Click" /></p>
        <p><asp:Button ID="btn_del" runat="server" Text="清空数据（保留keep_db.txt中的表）" OnClick="btn_del_ext_Click" OnClientClick="return confirm('确定清空？');" /></p>
        <p><asp:Button ID="btn_install" runat="server" Text="重新运行数据库脚本" OnClick="btn_install_ext_Click" /></p>
        <p>总是抄送：<asp:TextBox ID="txt_alwayto" runat="server"></asp:TextBox>
            <asp:Button ID="btn_alwayto" runat="server" Text="保存" OnClick="btn_alwayto_Click" /></p>
    </form>
</body>
</html>
