<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="new.aspx.cs" Inherits="Book.m._newbook" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="3" />
    <p class="row"><label>主题</label><asp:TextBox ID="txt_title" runat="server"></asp:TextBox></p>
    <p class="row"><label>日期</label><asp:TextBox ID="txt_start" runat="server"></asp:TextBox></p>
    <p class="row"><label>时间</label><asp:DropDownList ID="ddl_start" runat="server"></asp:DropDownList>~<asp:DropDownList ID="ddl_end" runat="server"></asp:DropDownList></p>
    <p class="row"><label>人数</label><input name="txt_num" value="1" /></p>
    <p class="row"><label>特殊要求</label><asp:TextBox ID="txt_sr" runat="server" TextMode="MultiLine"></asp:TextBox></p>
    <p><asp:Button ID="btnsubmit" runat="server" Text="预定" OnClick="btnsubmit_Click" /></p>
</asp:Content>
