-- Counts the Accounts the CRM integration holds.
SELECT COUNT(*) FROM Account
