-- An account balance on the web is shown only when none of the account's posted lines belongs
-- to a journal entry above the session's clearance; otherwise it is 'restricted' and has no amount.
CREATE OR ALTER FUNCTION sila_web.v1_fn_account_currency_scope_balance(@TreeID bigint,@CurrID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(20),CASE WHEN h.Hidden>0 THEN 'restricted' ELSE 'complete' END) BalanceState,
       CONVERT(decimal(18,3),CASE WHEN h.Hidden>0 THEN NULL ELSE ISNULL((SELECT SUM(ISNULL(q.Currma,0)-ISNULL(q.Currda,0)) FROM dbo.TblQaid q
            WHERE q.TreeID=@TreeID AND q.CurrID=@CurrID AND q.QaidID<>0 AND ISNULL(q.DocumentWait,1)<>1 AND ISNULL(q.Del,0)<>1),0) END) Amount,
       CONVERT(bigint,d.CurrentBranchID) ScopeBranchID,d.CurrentBranchName ScopeLabel
FROM sila_web.v1_ctx() c CROSS APPLY sila_web.v1_core_dimension_context(c.SessionID) d
CROSS APPLY(SELECT COUNT(*) Hidden FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID
            WHERE q.TreeID=@TreeID AND ISNULL(q.Del,0)<>1 AND ISNULL(n.DocumentClassification,0)>dbo.fnSilaClassifiedMaxLevel()) h
WHERE EXISTS(SELECT 1 FROM dbo.TblTree t WHERE t.TreeID=@TreeID AND ISNULL(t.Del,0)=0);
GO
