<%@ WebService Language="C#" Class="CyraliaAlertsService, Sage.MMSAdmin.WebService" %>
