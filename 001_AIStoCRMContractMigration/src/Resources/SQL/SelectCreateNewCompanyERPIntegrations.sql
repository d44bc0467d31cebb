-- The integration setting that creates a CRM Company for each new Account: 'Y' when any
-- integration has it on. No row when no integration is configured.
SELECT TOP 1 ISNULL(CreateNewCompany, 'N') FROM ERPIntegrations
ORDER BY CASE WHEN CreateNewCompany = 'Y' THEN 0 ELSE 1 END
