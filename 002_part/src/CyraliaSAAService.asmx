<%@ WebService Language="C#" Class="CyraliaSAAService, Sage.MMSAdmin.WebService" %>
