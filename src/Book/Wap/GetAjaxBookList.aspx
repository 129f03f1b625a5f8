<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="GetAjaxBookList.aspx.cs" Inherits="Book.Wap.GetAjaxBookList" %>
