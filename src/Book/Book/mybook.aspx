<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="MyBook.aspx.cs" Inherits="Book.Book.MyBook" %>
<%@ Register Src="~/UserControls/BookList.ascx" TagPrefix="uc" TagName="BookList" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <h3>我的预定</h3>
    <uc:BookList ID="BookList1" runat="server" />
</asp:Content>
