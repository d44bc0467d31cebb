<%@ WebService Language="C#" Class="ReportServer.ReportService" %>
