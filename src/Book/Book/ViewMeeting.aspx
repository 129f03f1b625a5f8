<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ViewMeeting.aspx.cs" Inherits="Book.Book.ViewMeeting" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>查看会议</title>
</head>
<body>
    <form id="form1" runat="server">
        <table border="1" cellspacing="0" cellpadding="4">
            <tr><th>联系人</th><th>主题</th><th>部门</th><th>人数</th><th>时长(小时)</th></tr>
            <asp:Repeater ID="rpt_list" runat="server">
                <ItemTemplate>
                    <tr><td><%# HttpUtility.HtmlEncode(Eval("contactname")) %></td><td><%# HttpUtility.HtmlEncode(Eval("intro")) %></td><td><%# HttpUtility.HtmlEncode(Eval("contactdept")) %></td><td><%# HttpUtility.HtmlEncode(Eval("numbers")) %></td><td><%# Eval("during") %></td></tr>
                </ItemTemplate>
            </asp:Repeater>
        </table>
    </form>
</body>
</html>
