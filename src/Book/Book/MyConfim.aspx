<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="MyConfim.aspx.cs" Inherits="Book.Book.MyConf" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <h3>我的确认</h3>
</asp:Content>
