<%@ WebService Language="C#" Class="Customer" %>
