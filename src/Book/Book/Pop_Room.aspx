<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Pop_Room.aspx.cs" Inherits="Book.Book.Pop_Room" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>选择会议室</title>
    <script src="pickers.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <p><%= _start.ToString("yyyy-MM-dd HH:mm") %> - <%= _end.ToString("HH:mm") %>
            区域：<asp:DropDownList ID="ddl_area" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_area_SelectedIndexChanged"></asp:DropDownList></p>
        <asp:GridView ID="gv_room" runat="server" AutoGenerateColumns="false" EmptyDataText="没有会议室">
            <Columns>
                <asp:TemplateField HeaderText="会议室"><ItemTemplate><a href="#" onclick='return pick({ hf_roomid: "<%# Eval("id") %>", hf_roomname: "<%# HttpUtility.JavaScriptStringEncode(Eval("catname").ToString()) %>", txt_room: "<%# HttpUtility.JavaScriptStringEncode(Eval("catname").ToString()) %>", hf_aid: "<%# Eval("areaid") %>" });'><%# HttpUtility.HtmlEncode(Eval("catname")) %></a></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><%= numhead %></HeaderTemplate><ItemTemplate><%# Eval("num") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><%= projectorhead %></HeaderTemplate><ItemTemplate><%# Eval("hasprojector").ToString() == "1" ? "√" : "" %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><%= pchead %></HeaderTemplate><ItemTemplate><%# Eval("haspc").ToString() == "1" ? "√" : "" %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><%= tchead %></HeaderTemplate><ItemTemplate><%# Eval("hastc").ToString() == "1" ? "√" : "" %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><%= vtchead %></HeaderTemplate><ItemTemplate><%# Eval("hasvtc").ToString() == "1" ? "√" : "" %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="状态"><ItemTemplate><%# isFree(Eval("id")) %></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
    </form>
</body>
</html>
