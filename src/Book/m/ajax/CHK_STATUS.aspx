<%@ Page Language="C#" ContentType="application/json; charset=utf-8" AutoEventWireup="true" Inherits="Car.m.ajax.chk_status" %>
