<%@ Page Language="C#" MasterPageFile="~/Report/Report.Master" AutoEventWireup="true" CodeBehind="Timing.aspx.cs" Inherits="Book.Report.Timing" %>
<%@ Register Src="~/UserControls/Rpt.ascx" TagPrefix="uc" TagName="Rpt" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <h3>会议时长</h3>
    <uc:Rpt ID="Rpt1" runat="server" />
    <table class="data" id="tb_data"></table>
    <script>rpt('timing');</script>
</asp:Content>
