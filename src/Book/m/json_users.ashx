<%@ WebHandler Language="C#" CodeBehind="json_users.ashx.cs" Class="Book.m.json_users" %>
