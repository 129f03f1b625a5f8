<%@ Page Language="C#" AutoEventWireup="true" Inherits="m.book._default" %>
<%@ Register Src="~/m/menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>我的会议</title>
    <link rel="stylesheet" href="../m.css" />
</head>
<body>
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="4" />
    <ul class="list" data-role="listview">
        <asp:Literal ID="lt_mymeeting" runat="server"></asp:Literal>
    </ul>
</body>
</html>
