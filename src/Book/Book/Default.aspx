<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="Default.aspx.cs" Inherits="Book.Book.Default" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <asp:PlaceHolder ID="pnl_area" runat="server" Visible="false">
        <p>我的区域：<asp:Literal ID="lt_area" runat="server"></asp:Literal> [<a href="ChageArea.aspx">更改</a>]</p>
    </asp:PlaceHolder>
</asp:Content>
