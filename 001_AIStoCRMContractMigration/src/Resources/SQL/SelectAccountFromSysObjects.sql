-- Counts the user tables named Account: 1 when the CRM integration's Account table is installed.
SELECT COUNT(*) FROM sysobjects WHERE name = 'Account' AND xtype = 'U'
