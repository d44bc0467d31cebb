<%@ WebService Language="C#" Class="EltaTixServer.EltaTixService" %>
