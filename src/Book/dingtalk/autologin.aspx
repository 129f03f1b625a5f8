<%@ Page Language="C#" ContentType="text/html; charset=utf-8" AutoEventWireup="true" CodeBehind="autologin.aspx.cs" Inherits="Book.dingtalk.autologin" %>
