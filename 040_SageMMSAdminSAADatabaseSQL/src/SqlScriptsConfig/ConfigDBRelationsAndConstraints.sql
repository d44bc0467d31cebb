-- Relations of the configuration database.
ALTER TABLE [dbo].[tblUserRole] ADD CONSTRAINT [FK_tblUserRole_tblUser] FOREIGN KEY ([UserRoleUserID]) REFERENCES [dbo].[tblUser] ([UserID])
GO
ALTER TABLE [dbo].[tblUserRole] ADD CONSTRAINT [FK_tblUserRole_tblRole] FOREIGN KEY ([UserRoleRoleID]) REFERENCES [dbo].[tblRole] ([RoleID])
GO
ALTER TABLE [dbo].[tblUserCompany] ADD CONSTRAINT [FK_tblUserCompany_tblUser] FOREIGN KEY ([UserCompanyUserID]) REFERENCES [dbo].[tblUser] ([UserID])
GO
ALTER TABLE [dbo].[tblUserCompany] ADD CONSTRAINT [FK_tblUserCompany_tblCompany] FOREIGN KEY ([UserCompanyCompanyID]) REFERENCES [dbo].[tblCompany] ([CompanyID])
GO
ALTER TABLE [dbo].[tblRoleFeature] ADD CONSTRAINT [FK_tblRoleFeature_tblRole] FOREIGN KEY ([RoleFeatureRoleID]) REFERENCES [dbo].[tblRole] ([RoleID])
GO
ALTER TABLE [dbo].[tblRoleFeature] ADD CONSTRAINT [FK_tblRoleFeature_tblFeature] FOREIGN KEY ([RoleFeatureFeatureID]) REFERENCES [dbo].[tblFeature] ([FeatureID])
GO
ALTER TABLE [dbo].[tblFeatureTarget] ADD CONSTRAINT [FK_tblFeatureTarget_tblFeature] FOREIGN KEY ([FeatureTargetFeatureID]) REFERENCES [dbo].[tblFeature] ([FeatureID])
GO
ALTER TABLE [dbo].[tblPaymentCompany] ADD CONSTRAINT [FK_tblPaymentCompany_tblPaymentConfiguration] FOREIGN KEY ([PaymentCompanyPaymentConfigurationID]) REFERENCES [dbo].[tblPaymentConfiguration] ([PaymentConfigurationID])
GO
ALTER TABLE [dbo].[tblAlertEmail] ADD CONSTRAINT [FK_tblAlertEmail_tblAlertConfiguration] FOREIGN KEY ([AlertEmailAlertConfigurationID]) REFERENCES [dbo].[tblAlertConfiguration] ([AlertConfigurationID])
GO
