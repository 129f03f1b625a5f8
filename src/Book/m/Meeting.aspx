<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Meeting.aspx.cs" Inherits="Book.m.meeting" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>会议</title>
    <link rel="stylesheet" href="m.css" />
</head>
<body>
    <form id="form1" runat="server">
        <h3><%: Request.QueryString["dt"] %> 的会议</h3>
        <ul class="list">
            <asp:Repeater ID="rpt_list" runat="server">
                <ItemTemplate>
                    <li><%# Eval("begintime", "{0:HH:mm}") %>~<%# Eval("endtime", "{0:HH:mm}") %> <%# HttpUtility.HtmlEncode(Eval("roomname")) %>
                        <p><%# HttpUtility.HtmlEncode(Eval("intro")) %>（<%# HttpUtility.HtmlEncode(Eval("contactdept")) %> <%# HttpUtility.HtmlEncode(Eval("contactname")) %>）</p></li>
                </ItemTemplate>
            </asp:Repeater>
        </ul>
        <p><a href="default.aspx">返回</a></p>
    </form>
</body>
</html>
