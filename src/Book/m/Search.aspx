<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="Search.aspx.cs" Inherits="Book.m.Search" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="2" />
    <p class="row"><label>联系人</label><asp:TextBox ID="txt_contactname" runat="server"></asp:TextBox></p>
    <asp:RadioButtonList ID="rbl_date" runat="server" RepeatDirection="Horizontal">
        <asp:ListItem Value="today" Selected="True">今天</asp:ListItem>
        <asp:ListItem Value="tomorrow">明天</asp:ListItem>
        <asp:ListItem Value="week">一周内</asp:ListItem>
        <asp:ListItem Value="all">全部</asp:ListItem>
    </asp:RadioButtonList>
    <p class="row"><label>关键字</label><asp:TextBox ID="txt_key" runat="server"></asp:TextBox></p>
    <p><asp:Button ID="Button3" runat="server" Text="搜索" OnClick="Button3_Click" /></p>
    <asp:ListView ID="lv_lists" runat="server" OnPagePropertiesChanging="lv_lists_PagePropertiesChanging">
        <LayoutTemplate><ul class="list"><li id="itemPlaceholder" runat="server"></li></ul></LayoutTemplate>
        <ItemTemplate>
            <li><%# HttpUtility.HtmlEncode(Eval("intro")) %>
                <p><%# HttpUtility.HtmlEncode(Eval("roomname")) %>，<%# Eval("begintime", "{0:yyyy-MM-dd HH:mm}") %>~<%# Eval("endtime", "{0:HH:mm}") %>，<%# HttpUtility.HtmlEncode(Eval("contactname")) %>，<%# HttpUtility.HtmlEncode(Eval("numbers")) %>人</p></li>
        </ItemTemplate>
        <EmptyDataTemplate><p>没有找到会议</p></EmptyDataTemplate>
    </asp:ListView>
    <asp:DataPager ID="DataPager1" runat="server" PagedControlID="lv_lists" PageSize="10">
        <Fields><asp:NextPreviousPagerField ButtonType="Button" PreviousPageText="上一页" NextPageText="下一页" /></Fields>
    </asp:DataPager>
</asp:Content>
