<%@ Page Language="C#" ContentType="text/html; charset=utf-8" AutoEventWireup="true" CodeBehind="AutoLogin2.aspx.cs" Inherits="Book.dingtalk.AutoLogin2" %>
