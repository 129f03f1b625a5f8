<%@ Page Language="C#" AutoEventWireup="true" Inherits="Dotnet.Admin.UserDeptReset" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>重建部门</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>重建部门</h2>
        <p>按用户的部门重新生成部门列表。</p>
        <p><asp:Button ID="Button2" runat="server" Text="重建" OnClick="Button1_Click" /></p>
    </form>
</body>
</html>
