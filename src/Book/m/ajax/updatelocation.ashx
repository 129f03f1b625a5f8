<%@ WebHandler Language="C#" Class="Car.m.ajax.updatelocation" %>
