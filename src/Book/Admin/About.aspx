<%@ Page Language="C#" AutoEventWireup="true" Inherits="Dotnet.Admin.About_Intro" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>关于</title>
</head>
<body>
    <h2>会议室预定系统</h2>
    <p>预定会议室、电脑和投影仪，查看会议室状态和日历，统计会议室的使用。</p>
</body>
</html>
