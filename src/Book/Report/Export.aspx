<%@ Page Language="C#" MasterPageFile="~/Report/Report.Master" AutoEventWireup="true" CodeBehind="Export.aspx.cs" Inherits="Book.Report.Export" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <ul>
        <li><a href="Export_Data.aspx?types=booklist">导出过去半年会议数据</a></li>
        <li><a href="Export_Data.aspx?types=users">导出系统用户列表</a></li>
        <li><a href="Export_Data.aspx?types=dept">导出系统部门列表</a></li>
    </ul>
</asp:Content>
