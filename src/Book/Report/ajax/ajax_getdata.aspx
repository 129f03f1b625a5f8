<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ajax_getdata.aspx.cs" Inherits="Book.Report.ajax.ajax_getdata" %>
