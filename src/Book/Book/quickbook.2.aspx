<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="quickbook.2.aspx.cs" Inherits="Book.Book.quickbook" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>快速预定</title>
</head>
<body>
    <form id="form1" runat="server">
        <p>会议室：<asp:Label ID="lbl_roomname" runat="server"></asp:Label></p>
        <p>开始：<asp:TextBox ID="TextBoxStart" runat="server"></asp:TextBox></p>
        <p>结束：<asp:TextBox ID="TextBoxEnd" runat="server"></asp:TextBox></p>
        <p>主题：<asp:TextBox ID="TextBoxName" runat="server"></asp:TextBox></p>
        <p><asp:Button ID="ButtonOK" runat="server" Text="确定" OnClick="ButtonOK_Click" />
            <asp:Button ID="ButtonCancel" runat="server" Text="取消" OnClick="ButtonCancel_Click" /></p>
    </form>
</body>
</html>
