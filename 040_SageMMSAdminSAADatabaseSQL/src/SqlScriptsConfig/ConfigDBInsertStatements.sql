-- Rows a new configuration database starts with: the administrators role, the Manager user (its
-- password is set through the licence-key reset), its role, the default password policy and the version row.
INSERT INTO [dbo].[tblRole] ([RoleID], [RoleName], [RoleDescription], [RoleIsAdministrative]) VALUES (1, N'Administrators', N'System administrators', 1)
GO
INSERT INTO [dbo].[tblUser] ([UserID], [UserLoginName], [UserName], [UserPasswordNeverExpires], [UserCanEditRoles], [UserCanEditWorkspaces], [UserAccessAllCompanies], [Disabled], [IsLocked], [UserFailedLogons])
VALUES (1, N'Manager', N'Manager', 0, 1, 1, 1, 0, 0, 0)
GO
INSERT INTO [dbo].[tblUserRole] ([UserRoleUserID], [UserRoleRoleID]) VALUES (1, 1)
GO
INSERT INTO [dbo].[tblPolicy] ([PolicyID], [PolicyMinLength], [PolicyRequireDigit], [PolicyRequireMixedCase], [PolicyMaxFailedLogons], [PolicyExpiryDays], [PolicyHistoryCount]) VALUES (1, 0, 0, 0, 5, 0, 0)
GO
INSERT INTO [dbo].[regVersionInfo] ([VersionInfoMajorVersion], [VersionInfoMinorVersion], [VersionInfoBuildVersion], [VersionInfoLastUpdate]) VALUES (12, 0, 0, GETDATE())
GO
