<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ajax_get_available_room_edit.aspx.cs" Inherits="Book.m.ajax_get_available_room_edit" %>
