<%@ WebHandler Language="C#" CodeBehind="GetAllRoom.ashx.cs" Class="Book.Wap.GetAllRoom" %>
