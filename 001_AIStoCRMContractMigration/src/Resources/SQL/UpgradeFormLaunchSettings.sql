-- Sets the port of the form launcher for the integrations that have none, and returns the port
-- the clients must listen on.
DECLARE @DefaultPort int
SET @DefaultPort = 9091

UPDATE ERPIntegrations SET FormLauncherPort = @DefaultPort WHERE FormLauncherPort IS NULL

SELECT TOP 1 FormLauncherPort FROM ERPIntegrations
