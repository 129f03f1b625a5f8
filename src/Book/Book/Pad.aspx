<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="Pad.aspx.cs" Inherits="Book.Book.Pad" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <h3>今日会议</h3>
    <asp:GridView ID="GridView1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="false" EmptyDataText="今天没有会议">
        <Columns>
            <asp:BoundField DataField="roomname" HeaderText="会议室" />
            <asp:BoundField DataField="begintime" HeaderText="开始" DataFormatString="{0:HH:mm}" />
            <asp:BoundField DataField="endtime" HeaderText="结束" DataFormatString="{0:HH:mm}" />
            <asp:BoundField DataField="intro" HeaderText="主题" />
            <asp:BoundField DataField="contactname" HeaderText="联系人" />
        </Columns>
    </asp:GridView>
    <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:connectionstring %>"
        SelectCommand="select roomname, begintime, endtime, intro, contactname from book_booklist where process in (1,3,5) and DATEDIFF(d,begintime,getdate())=0 order by roomname, begintime">
    </asp:SqlDataSource>
</asp:Content>
