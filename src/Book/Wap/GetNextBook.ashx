<%@ WebHandler Language="C#" CodeBehind="GetNextBook.ashx.cs" Class="Book.Wap.GetNextBook" %>
