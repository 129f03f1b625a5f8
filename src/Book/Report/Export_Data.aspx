<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Export_Data.aspx.cs" Inherits="Book.Report.Export_Data" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>导出</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:HiddenField ID="hf_sql" runat="server" />
        <h3><asp:Label ID="lbl_title" runat="server"></asp:Label></h3>
        <asp:Button ID="Button1" runat="server" Text="导出" OnClick="Button1_Click" />
        <asp:Button ID="Button2" runat="server" Text="返回" OnClientClick="location.href='Export.aspx';return false;" />
    </form>
</body>
</html>
