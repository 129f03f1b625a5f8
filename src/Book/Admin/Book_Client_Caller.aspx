<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Book_Client_Caller.aspx.cs" Inherits="Book.Admin.Book_Client_Caller" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>预定联系人</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>预定联系人</h2>
        <asp:GridView ID="GridView1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" PageSize="20">
            <Columns>
                <asp:BoundField DataField="contactname" HeaderText="联系人" SortExpression="contactname" />
                <asp:BoundField DataField="contactdept" HeaderText="部门" SortExpression="contactdept" />
                <asp:BoundField DataField="contacttel" HeaderText="电话" SortExpression="contacttel" />
                <asp:BoundField DataField="contactemail" HeaderText="邮件" SortExpression="contactemail" />
                <asp:BoundField DataField="times" HeaderText="预定次数" SortExpression="times" />
            </Columns>
        </asp:GridView>
        <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:connectionstring %>"
            SelectCommand="select contactname, contactdept, contacttel, contactemail, count(*) as times from book_booklist group by contactname, contactdept, contacttel, contactemail order by count(*) desc"></asp:SqlDataSource>
    </form>
</body>
</html>
