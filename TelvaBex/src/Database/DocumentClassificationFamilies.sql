-- Payroll runs, fixed-asset movements and depreciation runs carry a level, where the company
-- has them.
IF OBJECT_ID(N'dbo.TblPayrollRun',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollRun',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblPayrollRun ADD DocumentClassification tinyint NULL;
GO
IF OBJECT_ID(N'dbo.TblFixedAssetMovement',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFixedAssetMovement',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD DocumentClassification tinyint NULL;
GO
IF OBJECT_ID(N'dbo.TblFixedAssetDepRun',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFixedAssetDepRun',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD DocumentClassification tinyint NULL;
GO
