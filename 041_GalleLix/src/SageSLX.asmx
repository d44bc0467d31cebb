<%@ WebService Language="C#" Class="SageSLX" %>
