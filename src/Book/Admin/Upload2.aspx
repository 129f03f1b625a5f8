<%@ Page Language="C#" AutoEventWireup="true" Inherits="Dotnet.Admin.Upload2" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>裁剪图片</title>
</head>
<body>
    <form id="cropForm" runat="server">
        <h2>裁剪图片</h2>
        <div style="width:<%= flashwidth %>px;height:<%= flashheight %>px;overflow:hidden"><img src="<%= HttpUtility.HtmlAttributeEncode(orginFile) %>" alt="" /></div>
    </form>
</body>
</html>
