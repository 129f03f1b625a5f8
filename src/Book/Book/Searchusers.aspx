<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Searchusers.aspx.cs" Inherits="Book.Book.Searchusers" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>选择邮件地址</title>
    <script>
        function add(email) {
            var box = document.getElementById('txt_emails');
            if (email && (';' + box.value).indexOf(';' + email + ';') < 0) { box.value += email + ';'; }
            return false;
        }
        // Adds the addresses to the notice field (txt_notice) of the booking form that opened this page.
        function done() {
            var o = window.opener || window.parent;
            var e = o.document.querySelector('[name="txt_notice"],[name$="$txt_notice"]');
            if (e) { e.value += document.getElementById('txt_emails').value; }
            if (window.opener) { window.close(); }
            return false;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:HiddenField ID="hf_autoshow" runat="server" Value="1" />
        <p><asp:TextBox ID="txt_search" runat="server"></asp:TextBox> <asp:Button ID="btn_search" runat="server" Text="搜索" OnClick="btn_search_Click" /></p>
        <asp:Panel ID="pnl_notad" runat="server" Visible="false">
            <table border="1" cellpadding="3">
                <tr><th>姓名</th><th>用户名</th><th>部门</th><th>邮件</th></tr>
                <asp:Repeater ID="rpt_notad" runat="server">
                    <ItemTemplate>
                        <tr><td><a href="#" onclick='return add("<%# HttpUtility.JavaScriptStringEncode(Eval("email").ToString()) %>");'><%# HttpUtility.HtmlEncode(Eval("displayname")) %></a></td>
                            <td><%# HttpUtility.HtmlEncode(Eval("username")) %></td><td><%# HttpUtility.HtmlEncode(Eval("department")) %></td><td><%# HttpUtility.HtmlEncode(Eval("email")) %></td></tr>
                    </ItemTemplate>
                </asp:Repeater>
            </table>
        </asp:Panel>
        <asp:Panel ID="pnl_ad" runat="server">
            <table border="1" cellpadding="3">
                <tr><th>姓名</th><th>用户名</th><th>部门</th><th>邮件</th></tr>
                <asp:Repeater ID="rpt_ad" runat="server">
                    <ItemTemplate>
                        <tr><td><a href="#" onclick='return add("<%# HttpUtility.JavaScriptStringEncode(((ADUserInfo)Container.DataItem).Email) %>");'><%# HttpUtility.HtmlEncode(((ADUserInfo)Container.DataItem).DisplayName) %></a></td>
                            <td><%# HttpUtility.HtmlEncode(((ADUserInfo)Container.DataItem).Username) %></td><td><%# HttpUtility.HtmlEncode(((ADUserInfo)Container.DataItem).Department) %></td><td><%# HttpUtility.HtmlEncode(((ADUserInfo)Container.DataItem).Email) %></td></tr>
                    </ItemTemplate>
                </asp:Repeater>
            </table>
        </asp:Panel>
        <p><asp:TextBox ID="txt_emails" runat="server" Width="400px"></asp:TextBox> <input type="button" value="确定" onclick="done();" /></p>
    </form>
</body>
</html>
