<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="GetAjaxCurrentBook.aspx.cs" Inherits="Book.Wap.GetAjaxCurrentBook" %>
