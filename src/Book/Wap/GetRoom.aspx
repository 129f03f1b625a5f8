<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="GetRoom.aspx.cs" Inherits="Book.Wap.GetRoom" %>
