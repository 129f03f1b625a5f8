<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="area.ascx.cs" Inherits="Book.UserControls.area" %>
<asp:Label ID="lt_area" runat="server" Text="区域："></asp:Label>
<asp:DropDownList ID="ddl_area" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_area_SelectedIndexChanged"></asp:DropDownList>
