-- Links each Account of the CRM integration that is not yet linked to the Company that the
-- 5.1 adapter associated with the same account code in ACompanyAssoc6000, and returns how many
-- Companies and Accounts were linked.
UPDATE Account
SET CompanyId = ACompanyAssoc6000.CompanyId
FROM Account
INNER JOIN ACompanyAssoc6000 ON ACompanyAssoc6000.AccountCode = Account.AccountCode
WHERE Account.CompanyId IS NULL

SELECT @@ROWCOUNT
