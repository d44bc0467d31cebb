<%@ WebService Language="C#" Class="SagePriceService" %>
