-- Counts the user tables named ERPIntegrations: 1 when the CRM integration is installed.
SELECT COUNT(*) FROM sysobjects WHERE name = 'ERPIntegrations' AND xtype = 'U'
