-- Counts the custom tables named CompanyAssociation, in which the 3.5 adapter kept its
-- Company / account associations.
SELECT COUNT(*) FROM sysobjects WHERE name = 'CompanyAssociation' AND xtype = 'U'
