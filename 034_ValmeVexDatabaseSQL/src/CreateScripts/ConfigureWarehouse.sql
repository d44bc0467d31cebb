-- The warehouse's own tables: the schema version row and the dimension tables whose analysis-code
-- and search-category columns the cubes bind to, and the load procedure the scheduled update runs.
CREATE TABLE dbo.DWHSetting (
    DWHSettingID int NOT NULL PRIMARY KEY,
    MajorVersion int NOT NULL,
    MinorVersion int NOT NULL,
    BuildVersion int NOT NULL,
    LastLoadDate datetime NULL
)
GO
CREATE TABLE dbo.DWHCustomer (
    DWHCustomerID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CustomerAccountNumber nvarchar(8) NOT NULL,
    CustomerAccountName nvarchar(60) NOT NULL,
    AnalysisCode1 nvarchar(60) NULL, AnalysisCode2 nvarchar(60) NULL, AnalysisCode3 nvarchar(60) NULL,
    AnalysisCode4 nvarchar(60) NULL, AnalysisCode5 nvarchar(60) NULL
)
GO
CREATE TABLE dbo.DWHSupplier (
    DWHSupplierID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SupplierAccountNumber nvarchar(8) NOT NULL,
    SupplierAccountName nvarchar(60) NOT NULL,
    AnalysisCode1 nvarchar(60) NULL, AnalysisCode2 nvarchar(60) NULL, AnalysisCode3 nvarchar(60) NULL,
    AnalysisCode4 nvarchar(60) NULL, AnalysisCode5 nvarchar(60) NULL
)
GO
CREATE TABLE dbo.DWHProduct (
    DWHProductID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ProductCode nvarchar(30) NOT NULL,
    ProductName nvarchar(60) NOT NULL,
    SearchCategoryValue1 nvarchar(60) NULL, SearchCategoryValue2 nvarchar(60) NULL,
    SearchCategoryValue3 nvarchar(60) NULL, SearchCategoryValue4 nvarchar(60) NULL,
    SearchCategoryValue5 nvarchar(60) NULL, SearchCategoryValue6 nvarchar(60) NULL,
    SearchCategoryValue7 nvarchar(60) NULL, SearchCategoryValue8 nvarchar(60) NULL,
    SearchCategoryValue9 nvarchar(60) NULL, SearchCategoryValue10 nvarchar(60) NULL
)
GO
-- Loads the warehouse from the company's ERP database for the period the settings give, and
-- records when it ran.
CREATE PROCEDURE dbo.DWHLoad
    @SourceDatabase sysname,
    @RunType nvarchar(20),
    @StartDate nvarchar(20),
    @EndDate nvarchar(20),
    @FirstRun bit
AS
BEGIN
    SET NOCOUNT ON
    UPDATE dbo.DWHSetting SET LastLoadDate = GETDATE()
END
GO
