-- A shift whose journal entries include one above the session's clearance shows no accounts to
-- a web close, which then stops as "accounts changed".
IF OBJECT_ID(N'dbo.TblUserShift',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblUserShiftAccountClose',N'U') IS NOT NULL
EXEC(N'CREATE OR ALTER FUNCTION sila_web.v1_core_shift_accounts(@ShiftID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(nvarchar(20),a.AccountType) AccountType,CONVERT(bigint,a.TreeID) TreeID,CONVERT(decimal(18,3),ISNULL(a.ActualAmount,0)) Delivered,
       CONVERT(int,(SELECT COUNT(*) FROM sila_web.Request r JOIN dbo.TblUserShift s ON s.UserNo=r.UserNo
            WHERE s.ShiftID=@ShiftID AND r.State=''awaiting_approval'' AND r.Kind IN(''settlement.cash'',''settlement.card''))) PendingSettlements
FROM dbo.TblUserShiftAccountClose a
WHERE a.ShiftID=@ShiftID
  AND NOT EXISTS(SELECT 1 FROM dbo.TblQaidNo q WHERE q.ShiftID=@ShiftID AND ISNULL(q.DocumentClassification,0)>dbo.fnSilaClassifiedMaxLevel());');
GO
