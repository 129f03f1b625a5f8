<%@ WebHandler Language="C#" CodeBehind="GetAjaxCurrentBook.ashx.cs" Class="Book.GetAjaxCurrentBook" %>
