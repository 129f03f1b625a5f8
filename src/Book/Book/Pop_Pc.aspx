<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Pop_Pc.aspx.cs" Inherits="Book.Book.Pop_Pc" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>选择电脑</title>
    <script src="pickers.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <p><%= _start.ToString("yyyy-MM-dd HH:mm") %> - <%= _end.ToString("HH:mm") %>
            区域：<asp:DropDownList ID="ddl_area" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_area_SelectedIndexChanged"></asp:DropDownList></p>
        <asp:GridView ID="gv_pc" runat="server" AutoGenerateColumns="false" EmptyDataText="没有电脑">
            <Columns>
                <asp:TemplateField HeaderText="电脑"><ItemTemplate><a href="#" onclick='return pick({ hf_pcid: "<%# Eval("id") %>", txt_pc: "<%# HttpUtility.JavaScriptStringEncode(Eval("catname").ToString()) %>" });'><%# HttpUtility.HtmlEncode(Eval("catname")) %></a></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="状态"><ItemTemplate><%# isFree(Eval("id")) %></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
    </form>
</body>
</html>
