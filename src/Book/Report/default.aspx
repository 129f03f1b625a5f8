<%@ Page Language="C#" MasterPageFile="~/Report/Report.Master" AutoEventWireup="true" CodeBehind="default.aspx.cs" Inherits="Book.Report._default1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <p>从 <input type="text" id="dt1" value="<%= dt1 %>" /> 到 <input type="text" id="dt2" value="<%= dt2 %>" />
        <input type="button" value="查询" onclick="load()" /></p>
    <h3>会议室使用次数</h3><table class="data" id="tb_times"></table>
    <h3>会议室使用时长（小时）</h3><table class="data" id="tb_during"></table>
    <h3>部门使用次数</h3><table class="data" id="tb_depttimes"></table>
    <h3>部门使用时长（小时）</h3><table class="data" id="tb_deptduring"></table>
    <h3>每月会议数</h3><table class="data" id="tb_trending"></table>
    <h3>会议时长分布</h3><table class="data" id="tb_meetingduring"></table>
    <script>
        function load() {
            var q = '&dt1=' + encodeURIComponent(document.getElementById('dt1').value) + '&dt2=' + encodeURIComponent(document.getElementById('dt2').value);
            var kinds = ['times', 'during', 'depttimes', 'deptduring', 'trending', 'meetingduring'];
            for (var i = 0; i < kinds.length; i++) fill('ajax/data.ashx?t=' + kinds[i] + q, 'tb_' + kinds[i]);
        }
        load();
    </script>
</asp:Content>
