<%@ Page Language="C#" MasterPageFile="~/Report/Report.Master" AutoEventWireup="true" CodeBehind="DataAnalyze.aspx.cs" Inherits="Book.Report.DataAnalyze" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <p><asp:DropDownList ID="ddl_year" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_year_SelectedIndexChanged"></asp:DropDownList> 年
        <asp:DropDownList ID="ddl_month" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_month_SelectedIndexChanged"></asp:DropDownList> 月
        <asp:Button ID="Button1" runat="server" Text="查询" OnClick="Button1_Click" /></p>
    <asp:HiddenField ID="hf_roomids" runat="server" />
    <asp:HiddenField ID="hf_hours" runat="server" />
    <asp:HiddenField ID="hf_it" runat="server" />
    <asp:HiddenField ID="hf_admin" runat="server" />
    <asp:HiddenField ID="hf_other1_count" runat="server" />
    <asp:HiddenField ID="hf_other1_num" runat="server" />
    <asp:HiddenField ID="hf_other2_count" runat="server" />
    <asp:HiddenField ID="hf_other2_num" runat="server" />
    <h3>会议室使用时长（小时）</h3>
    <table class="data" id="tb_room">
        <tr><th>会议室</th><th>容纳人数</th><th>小时</th></tr>
        <asp:Repeater ID="rpt_room" runat="server">
            <ItemTemplate><tr><td><%# Eval("catname") %></td><td><%# Eval("num") %></td><td></td></tr></ItemTemplate>
        </asp:Repeater>
    </table>
    <h3>IT资源</h3>
    <table class="data">
        <tr><th>资源</th><th>会议数</th><th>人数</th></tr>
        <asp:Repeater ID="rpt_other1" runat="server">
            <ItemTemplate><tr><td><%# Eval("name") %></td><td><%# GetOther1Count(Eval("name").ToString()) %></td><td><%# GetOther1Num(Eval("name").ToString()) %></td></tr></ItemTemplate>
        </asp:Repeater>
    </table>
    <h3>行政资源</h3>
    <table class="data">
        <tr><th>资源</th><th>会议数</th><th>人数</th></tr>
        <asp:Repeater ID="rpt_other2" runat="server">
            <ItemTemplate><tr><td><%# Eval("name") %></td><td><%# GetOther2Count(Eval("name").ToString()) %></td><td><%# GetOther2Num(Eval("name").ToString()) %></td></tr></ItemTemplate>
        </asp:Repeater>
    </table>
    <script>
        // hf_hours holds the hours of the rooms in the order of rpt_room.
        var hours = document.getElementById('<%= hf_hours.ClientID %>').value.split(',');
        var rows = document.getElementById('tb_room').rows;
        for (var i = 1; i < rows.length; i++) rows[i].cells[2].innerHTML = hours[i - 1] || '';
    </script>
</asp:Content>
