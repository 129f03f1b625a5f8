<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="my.aspx.cs" Inherits="Book.m._mybook" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="1" />
    <ul class="list">
        <asp:Repeater ID="rpt_list" runat="server">
            <ItemTemplate>
                <li><a href="EditBook.aspx?id=<%# Eval("id") %>"><%# HttpUtility.HtmlEncode(Eval("intro")) %></a>
                    <p><%# HttpUtility.HtmlEncode(Eval("roomname")) %>，<%# Eval("begintime", "{0:yyyy-MM-dd HH:mm}") %>~<%# Eval("endtime", "{0:HH:mm}") %>，<%# HttpUtility.HtmlEncode(Eval("numbers")) %>人</p></li>
            </ItemTemplate>
        </asp:Repeater>
    </ul>
</asp:Content>
