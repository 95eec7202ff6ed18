-- Operations that post their own journal entries (services and surgeries of the clinic) carry
-- a level too, where the company has them.
IF OBJECT_ID(N'dbo.TblKhedma',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblKhedma',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblKhedma ADD DocumentClassification tinyint NULL;
GO
IF OBJECT_ID(N'dbo.TblAlamalyat',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblAlamalyat',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblAlamalyat ADD DocumentClassification tinyint NULL;
GO
IF OBJECT_ID(N'dbo.TblGarmetraAmal',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblGarmetraAmal',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblGarmetraAmal ADD DocumentClassification tinyint NULL;
GO
