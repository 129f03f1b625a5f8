<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="Mybook.aspx.cs" Inherits="Book.m.Mybook" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="1" />
    <p><asp:CheckBox ID="cb_hiddlepast" runat="server" Text="隐藏过去的预定" AutoPostBack="true" OnCheckedChanged="cb_hiddlepast_CheckedChanged" /></p>
    <asp:ListView ID="lv_lists" runat="server" OnItemDataBound="lv_lists_ItemDataBound" OnPagePropertiesChanging="lv_lists_PagePropertiesChanging">
        <LayoutTemplate><ul class="list"><li id="itemPlaceholder" runat="server"></li></ul></LayoutTemplate>
        <ItemTemplate>
            <li><%# HttpUtility.HtmlEncode(Eval("intro")) %>
                <p><%# HttpUtility.HtmlEncode(Eval("roomname")) %>，<%# Eval("begintime", "{0:yyyy-MM-dd HH:mm}") %>~<%# Eval("endtime", "{0:HH:mm}") %>，<%# HttpUtility.HtmlEncode(Eval("contactname")) %>，<%# HttpUtility.HtmlEncode(Eval("numbers")) %>人</p>
                <asp:PlaceHolder ID="ph_yanchang" runat="server"><a href="EditBook.aspx?id=<%# Eval("id") %>">延长</a></asp:PlaceHolder>
                <asp:PlaceHolder ID="ph_end" runat="server"><a href="EditBook.aspx?id=<%# Eval("id") %>">修改</a>
                    <a href="book/del.aspx?id=<%# Eval("id") %>" onclick="return confirm('取消这个预定？')">取消</a></asp:PlaceHolder></li>
        </ItemTemplate>
        <EmptyDataTemplate><p>没有预定</p></EmptyDataTemplate>
    </asp:ListView>
    <asp:DataPager ID="DataPager1" runat="server" PagedControlID="lv_lists" PageSize="10">
        <Fields><asp:NextPreviousPagerField ButtonType="Button" PreviousPageText="上一页" NextPageText="下一页" /></Fields>
    </asp:DataPager>
</asp:Content>
