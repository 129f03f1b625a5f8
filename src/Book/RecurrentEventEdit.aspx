<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="RecurrentEventEdit.aspx.cs" Inherits="Calendar_RecurrentEventEdit" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title><%= iseng ? "Repeat" : "重复预定" %></title>
    <script src="recurrence.js"></script>
    <script>
        // Opened on its own (not in a parent's pop-up), the save goes back to the list of recurring bookings.
        function ref() { location.href = 'book/Recurring.aspx'; }
        var layer = { closeAll: function () { } };
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:TextBox ID="txt_needupdate" runat="server" style="display:none"></asp:TextBox>
        <asp:HiddenField ID="Recurrence" runat="server" />
        <asp:HiddenField ID="hf_roomid" runat="server" />
        <input type="hidden" name="tip" value="" />
        <p><%= iseng ? "Subject" : "主题" %> <asp:TextBox ID="TextBoxName" runat="server"></asp:TextBox></p>
        <p><%= iseng ? "Start" : "开始" %> <asp:TextBox ID="TextBoxStart" runat="server"></asp:TextBox>
            <%= iseng ? "End" : "结束" %> <asp:TextBox ID="TextBoxEnd" runat="server"></asp:TextBox></p>
        <div id="rec_editor"></div>
        <script>recEditor('<%= Recurrence.ClientID %>', <%= RecurrenceJson %>, '<%= nextyear %>', <%= iseng ? "true" : "false" %>);</script>
        <p><asp:Button ID="ButtonSave" runat="server" Text="保存" OnClientClick="return !window.recSave || recSave();" OnClick="ButtonSave_Click" />
            <asp:Button ID="ButtonDel" runat="server" Text="删除全部" Visible="false" OnClick="DelSave_Click" /></p>
    </form>
</body>
</html>
