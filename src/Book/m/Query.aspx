<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="Query.aspx.cs" Inherits="Book.m._query" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="2" />
    <p class="row"><label>会议室</label><asp:DropDownList ID="ddl_room" runat="server"><asp:ListItem Value="">所有会议室</asp:ListItem></asp:DropDownList></p>
    <p class="row"><label>日期</label><asp:TextBox ID="txt_start" runat="server"></asp:TextBox></p>
    <p><asp:Button ID="btn_search" runat="server" Text="查询" OnClick="btn_search_Click" /></p>
    <ul class="list">
        <asp:Repeater ID="rpt_query" runat="server">
            <ItemTemplate>
                <li><%# Eval("begintime", "{0:HH:mm}") %>~<%# Eval("endtime", "{0:HH:mm}") %> <%# HttpUtility.HtmlEncode(Eval("roomname")) %>，<%# HttpUtility.HtmlEncode(Eval("numbers")) %>人
                    <p><%# HttpUtility.HtmlEncode(Eval("intro")) %>（<%# HttpUtility.HtmlEncode(Eval("contactdept")) %> <%# HttpUtility.HtmlEncode(Eval("contactname")) %> <%# HttpUtility.HtmlEncode(Eval("contacttel")) %>）</p></li>
            </ItemTemplate>
        </asp:Repeater>
    </ul>
</asp:Content>
