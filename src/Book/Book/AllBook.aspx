<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="AllBook.aspx.cs" Inherits="Book.Book.AllBook" %>
<%@ Register Src="~/UserControls/BookList.ascx" TagPrefix="uc" TagName="BookList" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <h3>所有预定</h3>
    <uc:BookList ID="BookList1" runat="server" />
</asp:Content>
