<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="AddBookOccur.aspx.cs" Inherits="Book.Book.AddBookOccur" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title><%= iseng ? "Repeat" : "重复" %></title>
    <script src="../recurrence.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:TextBox ID="TextBoxName" runat="server" Visible="false"></asp:TextBox>
        <asp:TextBox ID="TextBoxStart" runat="server" Visible="false"></asp:TextBox>
        <asp:TextBox ID="TextBoxEnd" runat="server" Visible="false"></asp:TextBox>
        <asp:HiddenField ID="Recurrence" runat="server" />
        <asp:HiddenField ID="hf_roomid" runat="server" />
        <input type="hidden" name="tip" value="" />
        <div id="rec_editor"></div>
        <script>recEditor('<%= Recurrence.ClientID %>', <%= RecurrenceJson %>, '<%= nextyear %>', <%= iseng ? "true" : "false" %>);</script>
        <p><asp:Button ID="ButtonSave" runat="server" Text="确定" OnClientClick="return !window.recSave || recSave();" OnClick="ButtonSave_Click" />
            <asp:Button ID="ButtonDel" runat="server" Text="删除全部" OnClick="DelSave_Click" /></p>
    </form>
</body>
</html>
