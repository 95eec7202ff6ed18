-- Stock counts on the web: only the sessions within the session's clearance.
CREATE OR ALTER VIEW sila_web.v1_count_sessions
AS
SELECT m.SheetID,m.JardSessionID SessionID,m.DocumentNo,
       (SELECT MAX(l.CountDate) FROM dbo.TblItemJardMemoLine l WHERE l.SessionID=m.JardSessionID AND ISNULL(l.Del,0)<>1) DocumentDate,
       (SELECT COUNT(*) FROM dbo.TblItemJardMemoLine l WHERE l.SessionID=m.JardSessionID AND ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1) CountedLines
FROM dbo.TblItemJardMemo m
WHERE ISNULL(m.Del,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx())
  AND ISNULL(m.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
CREATE OR ALTER VIEW sila_web.v1_count_lines
AS
SELECT l.SessionID,l.JardSessionLineID LineID
FROM dbo.TblItemJardMemoLine l JOIN dbo.TblItemJardMemo m ON m.JardSessionID=l.SessionID
WHERE ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx())
  AND ISNULL(m.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
