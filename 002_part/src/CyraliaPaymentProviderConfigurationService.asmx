<%@ WebService Language="C#" Class="CyraliaPaymentProviderConfigurationService, Sage.MMSAdmin.WebService" %>
