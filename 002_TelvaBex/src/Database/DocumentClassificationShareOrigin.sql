-- The identity with which this company's share links are attested to Sila's cloud, made once.
IF OBJECT_ID(N'dbo.TblDocumentClassificationShareOrigin',N'U') IS NULL
CREATE TABLE dbo.TblDocumentClassificationShareOrigin(
    Id int NOT NULL CONSTRAINT PK_TblDocumentClassificationShareOrigin PRIMARY KEY,
    OriginID uniqueidentifier NOT NULL,
    Secret varbinary(32) NOT NULL,
    CreatedUtc datetime2(0) NOT NULL CONSTRAINT DF_TblDocumentClassificationShareOrigin_Created DEFAULT SYSUTCDATETIME(),
    CloudArmedUtc datetime2(0) NULL);
GO
IF NOT EXISTS(SELECT 1 FROM dbo.TblDocumentClassificationShareOrigin WHERE Id=1)
    INSERT dbo.TblDocumentClassificationShareOrigin(Id,OriginID,Secret) VALUES(1,NEWID(),CRYPT_GEN_RANDOM(32));
GO
