<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="Recurring.aspx.cs" Inherits="Book.Book.Recurring" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <h3>循环预定</h3>
    <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:connectionstring %>" OnSelecting="SqlDataSource1_Selecting"
        SelectCommand="select id, intro, roomname, begintime, endtime, txt, masterid from book_booklist where userid=@uid and rec<>'' and process<>2 and process<>4 order by id desc">
        <SelectParameters><asp:Parameter Name="uid" Type="Int32" /></SelectParameters>
    </asp:SqlDataSource>
    <asp:GridView ID="gv_rec" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="false" EmptyDataText="无">
        <Columns>
            <asp:BoundField DataField="id" HeaderText="ID" />
            <asp:BoundField DataField="intro" HeaderText="主题" />
            <asp:TemplateField HeaderText="会议室"><ItemTemplate><%# GetRoom(Eval("roomname")) %></ItemTemplate></asp:TemplateField>
            <asp:BoundField DataField="begintime" HeaderText="开始" DataFormatString="{0:yyyy-MM-dd HH:mm}" />
            <asp:BoundField DataField="endtime" HeaderText="结束" DataFormatString="{0:yyyy-MM-dd HH:mm}" />
            <asp:BoundField DataField="txt" HeaderText="重复" />
            <asp:TemplateField><ItemTemplate><a href="../RecurrentEventEdit.aspx?master=<%# Eval("masterid") is DBNull ? Eval("id") : Eval("masterid") + "&id=" + Eval("id") %>">编辑</a></ItemTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
</asp:Content>
