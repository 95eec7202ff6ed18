-- Stock counts on the web: only the sessions within the session's clearance (where the desktop
-- has set stock counts up).
IF OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblItemJardMemoLine',N'U') IS NOT NULL
EXEC(N'CREATE OR ALTER VIEW sila_web.v1_count_sessions
AS
SELECT m.SheetID,m.JardSessionID SessionID,m.DocumentNo,
       (SELECT MAX(l.CountDate) FROM dbo.TblItemJardMemoLine l WHERE l.SessionID=m.JardSessionID AND ISNULL(l.Del,0)<>1) DocumentDate,
       (SELECT COUNT(*) FROM dbo.TblItemJardMemoLine l WHERE l.SessionID=m.JardSessionID AND ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1) CountedLines
FROM dbo.TblItemJardMemo m
WHERE ISNULL(m.Del,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx())
  AND ISNULL(m.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();');
GO
IF OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblItemJardMemoLine',N'U') IS NOT NULL
EXEC(N'CREATE OR ALTER VIEW sila_web.v1_count_lines
AS
SELECT l.SessionID,l.JardSessionLineID LineID
FROM dbo.TblItemJardMemoLine l JOIN dbo.TblItemJardMemo m ON m.JardSessionID=l.SessionID
WHERE ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx())
  AND ISNULL(m.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();');
GO
