<%@ WebHandler Language="C#" CodeBehind="GetAllBook.ashx.cs" Class="Book.Wap.ajax.GetAllBook" %>
