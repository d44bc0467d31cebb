<%@ WebService Language="C#" Class="SageSalesOrderService" %>
