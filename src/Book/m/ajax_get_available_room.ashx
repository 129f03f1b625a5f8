<%@ WebHandler Language="C#" CodeBehind="ajax_get_available_room.ashx.cs" Class="Book.m.ajax_get_available_room" %>
