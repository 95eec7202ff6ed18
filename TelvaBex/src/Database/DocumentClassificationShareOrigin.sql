-- The identity with which this company's share links are attested to Sila's cloud, made once.
-- An origin table that can't hold the origin's id (an earlier, wrongly typed copy) is made anew.
IF OBJECT_ID(N'dbo.TblDocumentClassificationShareOrigin',N'U') IS NOT NULL AND NOT EXISTS(SELECT 1 FROM sys.columns c JOIN sys.types t ON t.user_type_id=c.user_type_id
    WHERE c.object_id=OBJECT_ID(N'dbo.TblDocumentClassificationShareOrigin') AND c.name=N'OriginID' AND t.name=N'uniqueidentifier')
    DROP TABLE dbo.TblDocumentClassificationShareOrigin;
GO
IF OBJECT_ID(N'dbo.TblDocumentClassificationShareOrigin',N'U') IS NULL
CREATE TABLE dbo.TblDocumentClassificationShareOrigin(
    Id int NOT NULL CONSTRAINT PK_TblDocumentClassificationShareOrigin PRIMARY KEY,
    OriginID uniqueidentifier NOT NULL,
    Secret varbinary(32) NOT NULL,
    CreatedUtc datetime2(0) NOT NULL CONSTRAINT DF_TblDocumentClassificationShareOrigin_Created DEFAULT SYSUTCDATETIME(),
    CloudArmedUtc datetime2(0) NULL);
GO
IF NOT EXISTS(SELECT 1 FROM dbo.TblDocumentClassificationShareOrigin WHERE Id=1)
    INSERT dbo.TblDocumentClassificationShareOrigin(Id,OriginID,Secret) VALUES(1,NEWID(),HASHBYTES('SHA2_256',CONVERT(nvarchar(36),NEWID())+CONVERT(nvarchar(36),NEWID())));
GO
