-- Counts the custom tables named ACompanyAssoc6000, in which the 5.1 adapter kept its
-- Company / account associations.
SELECT COUNT(*) FROM sysobjects WHERE name = 'ACompanyAssoc6000' AND xtype = 'U'
