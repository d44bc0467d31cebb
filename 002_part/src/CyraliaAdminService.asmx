<%@ WebService Language="C#" Class="Service, Sage.MMSAdmin.WebService" %>
