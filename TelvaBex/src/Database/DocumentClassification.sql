-- Document secrecy levels (0 ordinary, 1 confidential, 2 top secret): the switch,
-- the level column of each document family, and the signed-in sessions with their clearance.
-- The row filter (DocumentClassificationSecurity.sql) is made again after the functions it calls.
IF OBJECT_ID(N'dbo.SilaDocumentClassificationPolicy',N'SP') IS NOT NULL DROP SECURITY POLICY dbo.SilaDocumentClassificationPolicy;
GO
IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL ALTER TABLE dbo.TblProgSetting ADD DocumentClassificationEnabled bit NULL;
GO
IF OBJECT_ID(N'dbo.TblFatora',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatora',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblFatora ADD DocumentClassification tinyint NULL;
GO
IF OBJECT_ID(N'dbo.TblEsal',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblEsal',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblEsal ADD DocumentClassification tinyint NULL;
GO
IF OBJECT_ID(N'dbo.TblFinancialTxn',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFinancialTxn',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblFinancialTxn ADD DocumentClassification tinyint NULL;
GO
IF OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblItemJardMemo',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD DocumentClassification tinyint NULL;
GO
IF OBJECT_ID(N'dbo.TblQaidNo',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblQaidNo',N'DocumentClassification') IS NULL ALTER TABLE dbo.TblQaidNo ADD DocumentClassification tinyint NULL;
GO
-- A session table whose key can't hold a session id (an earlier, wrongly typed copy) has no usable row: it is made anew.
IF OBJECT_ID(N'dbo.TblDocumentClassificationSession',N'U') IS NOT NULL AND NOT EXISTS(SELECT 1 FROM sys.columns c JOIN sys.types t ON t.user_type_id=c.user_type_id
    WHERE c.object_id=OBJECT_ID(N'dbo.TblDocumentClassificationSession') AND c.name=N'SessionID' AND t.name=N'uniqueidentifier')
    DROP TABLE dbo.TblDocumentClassificationSession;
GO
IF OBJECT_ID(N'dbo.TblDocumentClassificationSession',N'U') IS NULL
CREATE TABLE dbo.TblDocumentClassificationSession(
    SessionID uniqueidentifier NOT NULL CONSTRAINT PK_TblDocumentClassificationSession PRIMARY KEY,
    UserNo bigint NOT NULL,
    MaxLevel tinyint NOT NULL,
    PermissionGeneration nvarchar(256) NOT NULL,
    ExpiresUtc datetime2(0) NOT NULL,
    Del bit NOT NULL CONSTRAINT DF_TblDocumentClassificationSession_Del DEFAULT 0,
    SaveUser bigint NULL,
    SaveDate datetime NULL,
    SaveTime nvarchar(8) NULL);
GO
-- The clearance of the connection's session. A connection bound to no session is unrestricted;
-- one bound to a session that has expired, been dropped or been invalidated sees ordinary
-- documents only.
CREATE OR ALTER FUNCTION dbo.fnSilaClassifiedMaxLevel()
RETURNS tinyint
AS
BEGIN
    DECLARE @session uniqueidentifier=COALESCE(TRY_CONVERT(uniqueidentifier,SESSION_CONTEXT(N'sila_privacy_session')),
                                               TRY_CONVERT(uniqueidentifier,SESSION_CONTEXT(N'sila_web_session')),
                                               TRY_CONVERT(uniqueidentifier,RIGHT(APP_NAME(),36)));
    IF @session IS NULL RETURN 2;
    DECLARE @level tinyint;
    SELECT @level=s.MaxLevel FROM dbo.TblDocumentClassificationSession s
    WHERE s.SessionID=@session AND s.Del=0 AND s.PermissionGeneration<>N'INVALID' AND s.ExpiresUtc>SYSUTCDATETIME();
    RETURN ISNULL(@level,0);
END
GO
CREATE OR ALTER FUNCTION dbo.fnSilaDocumentClassificationAllowed(@Level tinyint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(bit,1) Allowed WHERE ISNULL(@Level,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
