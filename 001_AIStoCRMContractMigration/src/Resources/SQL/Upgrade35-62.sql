-- Links each Account of the CRM integration that is not yet linked to the Company that the
-- 3.5 adapter associated with the same account code in CompanyAssociation, and returns how many
-- Companies and Accounts were linked.
UPDATE Account
SET CompanyId = CompanyAssociation.CompanyId
FROM Account
INNER JOIN CompanyAssociation ON CompanyAssociation.AccountCode = Account.AccountCode
WHERE Account.CompanyId IS NULL

SELECT @@ROWCOUNT
