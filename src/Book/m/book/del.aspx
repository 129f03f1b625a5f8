<%@ Page Language="C#" AutoEventWireup="true" Inherits="m.book.del" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>取消预定</title>
</head>
<body>
    <p><a href="../Mybook.aspx">返回我的预定</a></p>
    <script>location.replace('../Mybook.aspx');</script>
</body>
</html>
