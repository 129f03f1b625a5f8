<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="deletebook.aspx.cs" Inherits="Book.Book.Delete" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <asp:HiddenField ID="hf_myemail" runat="server" />
    <h3>取消预定</h3>
    <% if (ViewState["userid"] != null) { %>
    <p><%: ViewState["intro"] %> &nbsp; <%: ViewState["roomname"] %> &nbsp; <%: ViewState["begintime"] %> - <%: ViewState["endtime"] %> &nbsp; <%: ViewState["contactname"] %></p>
    <p><asp:Button ID="Button1" runat="server" Text="确认取消" OnClick="Button1_Click" /></p>
    <% } else { %><p>预定不存在</p><% } %>
</asp:Content>
