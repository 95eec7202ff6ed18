-- Journal entries on the web: only those within the session's clearance.
CREATE OR ALTER VIEW sila_web.v1_journals
AS
SELECT q.DocumentType SheetID,q.DocumentID,q.QaidID,q.DocumentNo,q.DocumentDate,q.QaidNote Note,
       (SELECT COUNT(*) FROM dbo.TblQaid l WHERE l.QaidID=q.QaidID AND ISNULL(l.Del,0)<>1) LineCount
FROM dbo.TblQaidNo q
WHERE ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx())
  AND ISNULL(q.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
