<%@ WebHandler Language="C#" CodeBehind="GetAjaxBookList.ashx.cs" Class="Book.GetAjaxBookList" %>
