-- An account statement shared by link keeps the figures the desktop computed for it
-- (its financial snapshot) and the authority it was computed under.
IF COL_LENGTH(N'sila_web.ShareLink',N'FinancialSnapshotReady') IS NULL ALTER TABLE sila_web.ShareLink ADD FinancialSnapshotReady bit NOT NULL CONSTRAINT DF_SilaWebShareLink_Ready DEFAULT 0;
GO
IF COL_LENGTH(N'sila_web.ShareLink',N'FinancialSessionID') IS NULL ALTER TABLE sila_web.ShareLink ADD FinancialSessionID uniqueidentifier NULL;
GO
IF COL_LENGTH(N'sila_web.ShareLink',N'FinancialAuthorityGeneration') IS NULL ALTER TABLE sila_web.ShareLink ADD FinancialAuthorityGeneration bigint NULL;
GO
IF COL_LENGTH(N'sila_web.ShareLink',N'FinancialPrivacyGeneration') IS NULL ALTER TABLE sila_web.ShareLink ADD FinancialPrivacyGeneration bigint NULL;
GO
IF COL_LENGTH(N'sila_web.ShareLink',N'FinancialOpening') IS NULL ALTER TABLE sila_web.ShareLink ADD FinancialOpening decimal(18,3) NULL;
GO
IF COL_LENGTH(N'sila_web.ShareLink',N'FinancialDebit') IS NULL ALTER TABLE sila_web.ShareLink ADD FinancialDebit decimal(18,3) NULL;
GO
IF COL_LENGTH(N'sila_web.ShareLink',N'FinancialCredit') IS NULL ALTER TABLE sila_web.ShareLink ADD FinancialCredit decimal(18,3) NULL;
GO
IF COL_LENGTH(N'sila_web.ShareLink',N'FinancialClosing') IS NULL ALTER TABLE sila_web.ShareLink ADD FinancialClosing decimal(18,3) NULL;
GO
