-- Who may see confidential and top-secret documents, and the generation that any change of
-- levels or rights raises so that captured web and AI results can tell they are stale.
IF COL_LENGTH(N'dbo.TblSecurity',N'BarConfidentialDocuments') IS NULL ALTER TABLE dbo.TblSecurity ADD BarConfidentialDocuments int NULL;
GO
IF COL_LENGTH(N'dbo.TblSecurity',N'BarTopSecretDocuments') IS NULL ALTER TABLE dbo.TblSecurity ADD BarTopSecretDocuments int NULL;
GO
-- A generation table that can't count (an earlier, wrongly typed copy) is made anew.
IF OBJECT_ID(N'dbo.TblDocumentClassificationSnapshotState',N'U') IS NOT NULL AND NOT EXISTS(SELECT 1 FROM sys.columns c JOIN sys.types t ON t.user_type_id=c.user_type_id
    WHERE c.object_id=OBJECT_ID(N'dbo.TblDocumentClassificationSnapshotState') AND c.name=N'Generation' AND t.name=N'bigint')
    DROP TABLE dbo.TblDocumentClassificationSnapshotState;
GO
IF OBJECT_ID(N'dbo.TblDocumentClassificationSnapshotState',N'U') IS NULL
CREATE TABLE dbo.TblDocumentClassificationSnapshotState(
    Id int NOT NULL CONSTRAINT PK_TblDocumentClassificationSnapshotState PRIMARY KEY,
    Generation bigint NOT NULL CONSTRAINT DF_TblDocumentClassificationSnapshotState_Generation DEFAULT 1);
GO
IF NOT EXISTS(SELECT 1 FROM dbo.TblDocumentClassificationSnapshotState WHERE Id=1) INSERT dbo.TblDocumentClassificationSnapshotState(Id) VALUES(1);
GO
-- Journal entries and invoices above the connection's clearance are filtered out of every read
-- (the captured reports check that this filter is on).
CREATE SECURITY POLICY dbo.SilaDocumentClassificationPolicy
ADD FILTER PREDICATE dbo.fnSilaDocumentClassificationAllowed(DocumentClassification) ON dbo.TblQaidNo,
ADD FILTER PREDICATE dbo.fnSilaDocumentClassificationAllowed(DocumentClassification) ON dbo.TblFatora
WITH (STATE = ON, SCHEMABINDING = OFF);
GO
