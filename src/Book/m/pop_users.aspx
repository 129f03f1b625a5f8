<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="pop_users.aspx.cs" Inherits="Book.m.pop_users" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>选择参会人员</title>
    <link rel="stylesheet" href="m.css" />
</head>
<body>
    <form id="form1" runat="server">
        <p><asp:DropDownList ID="ddl_dept" runat="server" AutoPostBack="true" AppendDataBoundItems="true" OnSelectedIndexChanged="ddl_dept_SelectedIndexChanged">
            <asp:ListItem Value="">所有部门</asp:ListItem></asp:DropDownList>
            <asp:TextBox ID="key" runat="server"></asp:TextBox> <asp:Button ID="btn_Search" runat="server" Text="搜索" /></p>
        <asp:ListView ID="listview1" runat="server" DataSourceID="sds">
            <LayoutTemplate><ul class="list"><li id="itemPlaceholder" runat="server"></li></ul></LayoutTemplate>
            <ItemTemplate>
                <li><a href="#" data-u="<%# Eval("username") %>" data-d="<%# Eval("displayname") %>"
                    onclick="opener.addAttend(this.getAttribute('data-u'), this.getAttribute('data-d'));return false"><%# Eval("displayname") %></a>
                    <%# Eval("username") %> <%# Eval("Department") %></li>
            </ItemTemplate>
            <EmptyDataTemplate><p>没有用户</p></EmptyDataTemplate>
        </asp:ListView>
        <asp:DataPager ID="DataPager1" runat="server" PagedControlID="listview1" PageSize="20">
            <Fields><asp:NextPreviousPagerField ButtonType="Button" PreviousPageText="上一页" NextPageText="下一页" /></Fields>
        </asp:DataPager>
        <p><button type="button" onclick="window.close()">完成</button></p>
        <asp:SqlDataSource ID="sds" runat="server" ConnectionString="<%$ ConnectionStrings:connectionstring %>"
            SelectCommand="select username, displayname, Department from users_users where (@dept = '' or Department = @dept) and (@key = '' or username like '%' + @key + '%' or displayname like '%' + @key + '%') order by username">
            <SelectParameters>
                <asp:ControlParameter Name="dept" ControlID="ddl_dept" PropertyName="SelectedValue" ConvertEmptyStringToNull="false" />
                <asp:ControlParameter Name="key" ControlID="key" PropertyName="Text" ConvertEmptyStringToNull="false" />
            </SelectParameters>
        </asp:SqlDataSource>
    </form>
</body>
</html>
