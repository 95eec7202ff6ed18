-- A journal entry is as secret as the most secret document that posted it (stock counts count
-- where the desktop has set them up).
IF OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NOT NULL
EXEC(N'CREATE OR ALTER FUNCTION dbo.fnSilaSourceJournalClassification(@QaidID bigint)
RETURNS TABLE
AS RETURN
SELECT MAX(x.Level) Level FROM (
    SELECT CONVERT(tinyint,DocumentClassification) Level FROM dbo.TblFatora WHERE QaidID=@QaidID AND DocumentClassification>0
    UNION ALL SELECT CONVERT(tinyint,DocumentClassification) FROM dbo.TblEsal WHERE QaidID=@QaidID AND DocumentClassification>0
    UNION ALL SELECT CONVERT(tinyint,DocumentClassification) FROM dbo.TblFinancialTxn WHERE QaidID=@QaidID AND DocumentClassification>0
    UNION ALL SELECT CONVERT(tinyint,DocumentClassification) FROM dbo.TblItemJardMemo WHERE QaidID=@QaidID AND DocumentClassification>0) x;');
ELSE
EXEC(N'CREATE OR ALTER FUNCTION dbo.fnSilaSourceJournalClassification(@QaidID bigint)
RETURNS TABLE
AS RETURN
SELECT MAX(x.Level) Level FROM (
    SELECT CONVERT(tinyint,DocumentClassification) Level FROM dbo.TblFatora WHERE QaidID=@QaidID AND DocumentClassification>0
    UNION ALL SELECT CONVERT(tinyint,DocumentClassification) FROM dbo.TblEsal WHERE QaidID=@QaidID AND DocumentClassification>0
    UNION ALL SELECT CONVERT(tinyint,DocumentClassification) FROM dbo.TblFinancialTxn WHERE QaidID=@QaidID AND DocumentClassification>0) x;');
GO
