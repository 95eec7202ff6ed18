-- The web opens only the documents within the session's clearance.
CREATE OR ALTER VIEW sila_web.v1_invoices
AS
SELECT f.DocumentType SheetID,f.FatoraID DocumentID,f.DocumentNo,f.DocumentDate,f.QaidID
FROM dbo.TblFatora f
WHERE ISNULL(f.Del,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx())
  AND ISNULL(f.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
CREATE OR ALTER VIEW sila_web.v1_receipts
AS
SELECT e.DocumentType SheetID,e.EsalID DocumentID,e.DocumentNo,e.DocumentDate,e.QaidID
FROM dbo.TblEsal e
WHERE ISNULL(e.Del,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx())
  AND ISNULL(e.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
CREATE OR ALTER VIEW sila_web.v1_financialtxns
AS
SELECT f.DocumentType SheetID,f.FinancialTxnID DocumentID,f.QaidID
FROM dbo.TblFinancialTxn f
WHERE ISNULL(f.Del,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx())
  AND ISNULL(f.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
