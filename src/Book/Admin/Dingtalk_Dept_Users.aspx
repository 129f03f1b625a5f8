<%@ Page Language="C#" AutoEventWireup="true" Inherits="helpdesk.Admin.Dingtalk_Dept_Users" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>部门用户</title>
</head>
<body>
    <form id="form1" runat="server">
        <p><asp:TextBox ID="txt_key" runat="server"></asp:TextBox> <asp:Button ID="btn_search" runat="server" Text="搜索" OnClick="btn_search_Click" /></p>
        <asp:ListView ID="ListView1" runat="server" OnPagePropertiesChanging="ListView1_PagePropertiesChanging">
            <LayoutTemplate>
                <table border="1">
                    <tr><th>用户名</th><th>姓名</th><th>邮箱</th><th>电话</th><th>办公室</th><th>部门</th></tr>
                    <tr id="itemPlaceholder" runat="server"></tr>
                </table>
            </LayoutTemplate>
            <ItemTemplate>
                <tr><td><%# Eval("username") %></td><td><%# Eval("displayname") %></td><td><%# Eval("email") %></td><td><%# Eval("tel") %></td><td><%# Eval("office") %></td><td><%# Eval("oudept") %></td></tr>
            </ItemTemplate>
            <EmptyDataTemplate>没有用户</EmptyDataTemplate>
        </asp:ListView>
        <asp:DataPager ID="DataPager1" runat="server" PagedControlID="ListView1" PageSize="10">
            <Fields>
                <asp:NextPreviousPagerField ButtonType="Button" />
            </Fields>
        </asp:DataPager>
    </form>
</body>
</html>
