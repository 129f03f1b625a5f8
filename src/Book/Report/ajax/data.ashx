<%@ WebHandler Language="C#" CodeBehind="data.ashx.cs" Class="Book.Report.ajax.data" %>
