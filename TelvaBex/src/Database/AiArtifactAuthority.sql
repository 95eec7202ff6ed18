-- Files that Sila AI makes for a web user are kept as print jobs stamped with the authority
-- (permission and privacy generations, session and source) they were made under.
IF COL_LENGTH(N'sila_web.PrintJob',N'AiAuthorityGeneration') IS NULL ALTER TABLE sila_web.PrintJob ADD AiAuthorityGeneration bigint NULL;
GO
IF COL_LENGTH(N'sila_web.PrintJob',N'AiPrivacyGeneration') IS NULL ALTER TABLE sila_web.PrintJob ADD AiPrivacyGeneration bigint NULL;
GO
IF COL_LENGTH(N'sila_web.PrintJob',N'AiSessionID') IS NULL ALTER TABLE sila_web.PrintJob ADD AiSessionID uniqueidentifier NULL;
GO
IF COL_LENGTH(N'sila_web.PrintJob',N'AiSourceKey') IS NULL ALTER TABLE sila_web.PrintJob ADD AiSourceKey nvarchar(200) NULL;
GO
IF COL_LENGTH(N'sila_web.PrintJob',N'AiRunID') IS NULL ALTER TABLE sila_web.PrintJob ADD AiRunID uniqueidentifier NULL;
GO
IF COL_LENGTH(N'sila_web.PrintJob',N'AiDefinitionHash') IS NULL ALTER TABLE sila_web.PrintJob ADD AiDefinitionHash varchar(64) NULL;
GO
