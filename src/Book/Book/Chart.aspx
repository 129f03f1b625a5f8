<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="Chart.aspx.cs" Inherits="Book.Book.Chart" %>
<%@ Register Src="~/UserControls/area.ascx" TagPrefix="uc" TagName="area" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <p><uc:area ID="area1" runat="server" OnAreaChanged="area1_changed" /></p>
    <p>当前会议剩余时间（%）</p>
    <table id="chart" border="1" cellpadding="3"><tr><th>会议室</th><th>剩余</th></tr></table>
    <script>
        var dataSource = <%= dataSource == "" ? "[]" : dataSource %>;
        for (var i = 0; i < dataSource.length; i++) {
            var row = document.getElementById('chart').insertRow(-1);
            row.insertCell(0).appendChild(document.createTextNode(dataSource[i].NAME));
            row.insertCell(1).innerHTML = '<span style="display:inline-block;background:#3399CC;width:' + (2 * dataSource[i].count) + 'px">&nbsp;</span> ' + dataSource[i].count + '%';
        }
    </script>
</asp:Content>
