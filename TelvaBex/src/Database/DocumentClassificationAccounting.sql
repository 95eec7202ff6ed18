-- A journal entry is as secret as the most secret document that posted it. The function reads
-- every source book, the stock counts and work orders too, so it is made once the desktop has
-- set stock counts up; until then the engine's backfill, which asks for it, leaves journals as
-- they are.
IF OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblGarmetraAmal',N'U') IS NOT NULL
EXEC(N'CREATE OR ALTER FUNCTION dbo.fnSilaSourceJournalClassification(@QaidID bigint)
RETURNS TABLE
AS RETURN
SELECT MAX(x.Level) Level FROM (
    SELECT CONVERT(tinyint,DocumentClassification) Level FROM dbo.TblFatora WHERE QaidID=@QaidID AND DocumentClassification>0
    UNION ALL SELECT CONVERT(tinyint,DocumentClassification) FROM dbo.TblEsal WHERE QaidID=@QaidID AND DocumentClassification>0
    UNION ALL SELECT CONVERT(tinyint,DocumentClassification) FROM dbo.TblFinancialTxn WHERE QaidID=@QaidID AND DocumentClassification>0
    UNION ALL SELECT CONVERT(tinyint,DocumentClassification) FROM dbo.TblItemJardMemo WHERE QaidID=@QaidID AND DocumentClassification>0
    UNION ALL SELECT CONVERT(tinyint,DocumentClassification) FROM dbo.TblGarmetraAmal WHERE (QaidID_GarmetraAmalCost=@QaidID OR QaidID_GarmetraAmalClose=@QaidID) AND DocumentClassification>0) x;');
GO
-- An account's journal lines that a restricted session may count in its currency balances: those
-- of journal entries within the session's clearance.
CREATE OR ALTER FUNCTION dbo.fnVelratoClassifiedCurrencyAmounts(@TreeID bigint)
RETURNS TABLE
AS RETURN
SELECT q.TreeID,q.CurrID,q.Currma,q.Currda,q.ma,q.da,q.DocumentWait,q.Del,q.QaidID
FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID
WHERE q.TreeID=@TreeID AND ISNULL(n.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel();
GO
