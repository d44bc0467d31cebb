-- Tables of the configuration database.

CREATE TABLE [dbo].[tblUser] (
    [UserID] INT NOT NULL,
    [UserLoginName] NVARCHAR(MAX) NULL,
    [UserName] NVARCHAR(MAX) NULL,
    [UserEmail] NVARCHAR(MAX) NULL,
    [UserPassword] NVARCHAR(MAX) NULL,
    [UserPasswordHash] VARBINARY(MAX) NULL,
    [UserPasswordSalt] VARBINARY(MAX) NULL,
    [UserPasswordChanged] DATETIME NULL,
    [UserPasswordNeverExpires] INT NULL,
    [UserCanEditRoles] INT NULL,
    [UserCanEditWorkspaces] INT NULL,
    [UserAccessAllCompanies] INT NULL,
    [Disabled] INT NULL,
    [IsLocked] INT NULL,
    [UserFailedLogons] INT NULL,
    [UserLastLogon] DATETIME NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblUser] PRIMARY KEY ([UserID])
)
GO

CREATE TABLE [dbo].[tblUserRole] (
    [UserRoleUserID] INT NULL,
    [UserRoleRoleID] INT NULL
)
GO

CREATE TABLE [dbo].[tblUserCompany] (
    [UserCompanyUserID] INT NULL,
    [UserCompanyCompanyID] INT NULL
)
GO

CREATE TABLE [dbo].[tblRole] (
    [RoleID] INT NOT NULL,
    [RoleName] NVARCHAR(MAX) NULL,
    [RoleDescription] NVARCHAR(MAX) NULL,
    [RoleIsAdministrative] INT NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblRole] PRIMARY KEY ([RoleID])
)
GO

CREATE TABLE [dbo].[tblRoleFeature] (
    [RoleFeatureRoleID] INT NULL,
    [RoleFeatureFeatureID] INT NULL
)
GO

CREATE TABLE [dbo].[tblRoleFeatureGroup] (
    [RoleFeatureGroupRoleID] INT NULL,
    [RoleFeatureGroupFeatureGroupID] INT NULL
)
GO

CREATE TABLE [dbo].[tblCompany] (
    [CompanyID] INT NOT NULL,
    [CompanyName] NVARCHAR(MAX) NULL,
    [CompanyDBName] NVARCHAR(MAX) NULL,
    [CompanyDBServerName] NVARCHAR(MAX) NULL,
    [CompanyAttachmentsUNC] NVARCHAR(MAX) NULL,
    [CompanyNumber] INT NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblCompany] PRIMARY KEY ([CompanyID])
)
GO

CREATE TABLE [dbo].[tblFeature] (
    [FeatureID] INT NOT NULL,
    [FeatureName] NVARCHAR(MAX) NULL,
    [FeatureGUID] NVARCHAR(MAX) NULL,
    [FeatureFeatureSourceID] INT NULL,
    [FeatureFeatureGroupPath] NVARCHAR(MAX) NULL,
    [FeatureFeatureGroupID] INT NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblFeature] PRIMARY KEY ([FeatureID])
)
GO

CREATE TABLE [dbo].[tblFeatureGroup] (
    [FeatureGroupID] INT NOT NULL,
    [FeatureGroupName] NVARCHAR(MAX) NULL,
    [FeatureGroupParentID] INT NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblFeatureGroup] PRIMARY KEY ([FeatureGroupID])
)
GO

CREATE TABLE [dbo].[tblFeatureGroupMember] (
    [FeatureGroupMemberGroupID] INT NULL,
    [FeatureGroupMemberFeatureID] INT NULL
)
GO

CREATE TABLE [dbo].[tblFeatureTarget] (
    [FeatureTargetID] INT NOT NULL,
    [FeatureTargetFeatureID] INT NULL,
    [FeatureTargetGUID] NVARCHAR(MAX) NULL,
    [FeatureTargetName] NVARCHAR(MAX) NULL,
    [FeatureTargetAction] NVARCHAR(MAX) NULL,
    [FeatureTargetLauncher] NVARCHAR(MAX) NULL,
    [FeatureTargetDescription] NVARCHAR(MAX) NULL,
    [FeatureTargetFeatureTargetType] INT NULL,
    [FeatureFeatureSourceID] INT NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblFeatureTarget] PRIMARY KEY ([FeatureTargetID])
)
GO

CREATE TABLE [dbo].[tblParameters] (
    [ParameterName] NVARCHAR(255) NOT NULL,
    [ParameterValue] NVARCHAR(MAX) NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblParameters] PRIMARY KEY ([ParameterName])
)
GO

CREATE TABLE [dbo].[tblPolicy] (
    [PolicyID] INT NOT NULL,
    [PolicyMinLength] INT NULL,
    [PolicyRequireDigit] INT NULL,
    [PolicyRequireMixedCase] INT NULL,
    [PolicyMaxFailedLogons] INT NULL,
    [PolicyExpiryDays] INT NULL,
    [PolicyHistoryCount] INT NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblPolicy] PRIMARY KEY ([PolicyID])
)
GO

CREATE TABLE [dbo].[tblAsyncTask] (
    [TaskGuid] UNIQUEIDENTIFIER NOT NULL,
    [TaskServer] NVARCHAR(MAX) NULL,
    [TaskStatus] INT NULL,
    [TaskProgress] INT NULL,
    [TaskMessage] NVARCHAR(MAX) NULL,
    [TaskResult] NVARCHAR(MAX) NULL,
    [TaskStarted] DATETIME NULL,
    [TaskFinished] DATETIME NULL,
    CONSTRAINT [PK_tblAsyncTask] PRIMARY KEY ([TaskGuid])
)
GO

CREATE TABLE [dbo].[tblPaymentConfiguration] (
    [PaymentConfigurationID] INT NOT NULL,
    [PaymentConfigurationName] NVARCHAR(MAX) NULL,
    [PaymentConfigurationType] NVARCHAR(MAX) NULL,
    [PaymentConfigurationParameters] NVARCHAR(MAX) NULL,
    [PaymentConfigurationIsLive] INT NULL,
    [PaymentConfigurationVendorName] NVARCHAR(MAX) NULL,
    [PaymentConfigurationRefundRoleID] INT NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblPaymentConfiguration] PRIMARY KEY ([PaymentConfigurationID])
)
GO

CREATE TABLE [dbo].[tblPaymentCompany] (
    [PaymentCompanyPaymentConfigurationID] INT NULL,
    [PaymentCompanyCompanyID] INT NULL
)
GO

CREATE TABLE [dbo].[tblServiceAccount] (
    [UserLoginName] NVARCHAR(MAX) NULL,
    [UserPassword] NVARCHAR(MAX) NULL
)
GO

CREATE TABLE [dbo].[tblAddOn] (
    [AddOnID] INT NOT NULL,
    [AddOnTitle] NVARCHAR(MAX) NULL,
    [AddOnGuid] NVARCHAR(MAX) NULL,
    [AddOnDateOfPackaging] DATETIME NULL,
    [AddOnAuthor] NVARCHAR(MAX) NULL,
    [AddOnVersion] NVARCHAR(MAX) NULL,
    [AddOnDescription] NVARCHAR(MAX) NULL,
    [AddOnManifest] VARBINARY(MAX) NULL,
    [AddOnSDBX] VARBINARY(MAX) NULL,
    [AddOnIsCyraliaCoreComponent] SMALLINT NULL,
    [AddOnInstalled] DATETIME NULL,
    [AddOnConflicts] NVARCHAR(MAX) NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblAddOn] PRIMARY KEY ([AddOnID])
)
GO

CREATE TABLE [dbo].[tblModel] (
    [ModelID] INT NOT NULL,
    [ModelName] NVARCHAR(MAX) NULL,
    [ModelDescription] NVARCHAR(MAX) NULL,
    [ModelVersionNo] INT NULL,
    [ModelDataSourceID] INT NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblModel] PRIMARY KEY ([ModelID])
)
GO

CREATE TABLE [dbo].[tblDataSource] (
    [DataSourceID] INT NOT NULL,
    [DataSourceName] NVARCHAR(MAX) NULL,
    [DataSourceUseCompanyConnectionString] SMALLINT NULL,
    [DataSourceDefaultConnectionInfoID] INT NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblDataSource] PRIMARY KEY ([DataSourceID])
)
GO

CREATE TABLE [dbo].[tblConnectionInfo] (
    [ConnectionInfoID] INT NOT NULL,
    [ConnectionInfoType] NVARCHAR(MAX) NULL,
    [ConnectionInfoParameters] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblConnectionInfo] PRIMARY KEY ([ConnectionInfoID])
)
GO

CREATE TABLE [dbo].[tblAlertConfiguration] (
    [AlertConfigurationID] INT NOT NULL,
    [AlertConfigurationName] NVARCHAR(MAX) NULL,
    [AlertConfigurationPluginName] NVARCHAR(MAX) NULL,
    [AlertConfigurationProperties] NVARCHAR(MAX) NULL,
    [AlertConfigurationEnabled] INT NULL,
    [OpLock] VARBINARY(8) NULL,
    CONSTRAINT [PK_tblAlertConfiguration] PRIMARY KEY ([AlertConfigurationID])
)
GO

CREATE TABLE [dbo].[tblAlertEmail] (
    [AlertEmailAlertConfigurationID] INT NULL,
    [AlertEmailAddress] NVARCHAR(MAX) NULL
)
GO

CREATE TABLE [dbo].[tblAlertDatabase] (
    [AlertDatabaseAlertConfigurationID] INT NULL,
    [AlertDatabaseServerName] NVARCHAR(MAX) NULL,
    [AlertDatabaseName] NVARCHAR(MAX) NULL
)
GO

CREATE TABLE [dbo].[tblAlert] (
    [AlertID] INT NOT NULL,
    [AlertAlertConfigurationID] INT NULL,
    [AlertSubject] NVARCHAR(MAX) NULL,
    [AlertMessage] NVARCHAR(MAX) NULL,
    [AlertCreated] DATETIME NULL,
    [AlertProcessed] DATETIME NULL,
    [AlertSent] INT NULL,
    [AlertDetails] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblAlert] PRIMARY KEY ([AlertID])
)
GO

CREATE TABLE [dbo].[tblEvent] (
    [EventID] INT NOT NULL,
    [EventTypeID] INT NULL,
    [EventUserID] INT NULL,
    [EventDate] DATETIME NULL,
    [EventDescription] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblEvent] PRIMARY KEY ([EventID])
)
GO

CREATE TABLE [dbo].[tblAuditFlag] (
    [AuditFlagPolicyID] INT NULL,
    [AuditFlagID] INT NULL,
    [AuditFlagEnabled] INT NULL
)
GO

CREATE TABLE [dbo].[regVersionInfo] (
    [VersionInfoMajorVersion] INT NOT NULL,
    [VersionInfoMinorVersion] INT NOT NULL,
    [VersionInfoBuildVersion] INT NOT NULL,
    [VersionInfoLastUpdate] DATETIME NULL
)
GO
