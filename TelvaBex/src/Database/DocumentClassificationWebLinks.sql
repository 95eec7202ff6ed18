-- A web edit reads a document's stamp before it changes it: documents above the session's
-- clearance have none, so the web can't edit them.
CREATE OR ALTER FUNCTION sila_web.v1_core_invoice_stamp(@SheetID bigint,@DocumentID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(f.FatoraID,N'|',f.DocumentType,N'|',f.DocumentNo,N'|',CONVERT(nvarchar(30),f.DocumentDate,126),N'|',
       f.FatoraAlsafy,N'|',f.FatoraAlmadfo,N'|',f.DocumentWait,N'|',f.Del)),2) EditStamp
FROM dbo.TblFatora f WHERE f.DocumentType=@SheetID AND f.FatoraID=@DocumentID
  AND ISNULL(f.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_receipt_stamp(@SheetID bigint,@DocumentID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(e.EsalID,N'|',e.DocumentType,N'|',e.DocumentNo,N'|',CONVERT(nvarchar(30),e.DocumentDate,126),N'|',
       e.EsalAlQema,N'|',e.DocumentWait,N'|',e.Del)),2) EditStamp
FROM dbo.TblEsal e WHERE e.DocumentType=@SheetID AND e.EsalID=@DocumentID
  AND ISNULL(e.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_journal_stamp(@SheetID bigint,@DocumentID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(q.QaidID,N'|',q.DocumentType,N'|',q.DocumentID,N'|',q.DocumentNo,N'|',CONVERT(nvarchar(30),q.DocumentDate,126),N'|',
       q.DocumentWait,N'|',q.Del,N'|',l.Lines,N'|',l.Debit,N'|',l.Credit)),2) EditStamp
FROM dbo.TblQaidNo q
CROSS APPLY(SELECT COUNT(*) Lines,SUM(ISNULL(x.ma,0)) Debit,SUM(ISNULL(x.da,0)) Credit FROM dbo.TblQaid x WHERE x.QaidID=q.QaidID AND ISNULL(x.Del,0)<>1) l
WHERE q.DocumentType=@SheetID AND q.DocumentID=@DocumentID
  AND ISNULL(q.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_financialtxn_stamp(@SheetID bigint,@DocumentID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(f.FinancialTxnID,N'|',f.DocumentType,N'|',f.HeaderTreeID,N'|',f.QaidID,N'|',f.Del)),2) EditStamp
FROM dbo.TblFinancialTxn f WHERE f.DocumentType=@SheetID AND f.FinancialTxnID=@DocumentID
  AND ISNULL(f.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
