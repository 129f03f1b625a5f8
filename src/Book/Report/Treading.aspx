<%@ Page Language="C#" MasterPageFile="~/Report/Report.Master" AutoEventWireup="true" CodeBehind="Treading.aspx.cs" Inherits="Book.Report.Treading" %>
<%@ Register Src="~/UserControls/Rpt.ascx" TagPrefix="uc" TagName="Rpt" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <h3>会议趋势</h3>
    <uc:Rpt ID="Rpt1" runat="server" />
    <table class="data" id="tb_data"></table>
    <script>rpt('trending');</script>
</asp:Content>
