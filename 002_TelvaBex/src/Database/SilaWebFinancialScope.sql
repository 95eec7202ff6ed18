-- The branch scope of the web's financial reports, for the session of the connection.
CREATE OR ALTER FUNCTION sila_web.v1_fn_financial_branch_selection(@BranchID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(bigint,CASE WHEN d.BranchesOn=0 THEN 0
            WHEN @BranchID IS NULL OR @BranchID=d.CurrentBranchID THEN d.CurrentBranchID
            ELSE -1 END) EffectiveBranchID,
       CONVERT(int,d.BranchesOn) BranchesOn,
       CONVERT(int,CASE WHEN d.BranchesOn=0 THEN 1 ELSE 0 END) SeeAllBranches
FROM sila_web.v1_ctx() c CROSS APPLY sila_web.v1_core_dimension_context(c.SessionID) d;
GO
CREATE OR ALTER VIEW sila_web.v1_financial_scope
AS
SELECT CONVERT(bigint,d.CurrentBranchID) ScopeBranchID,CONVERT(int,d.BranchesOn) BranchesOn,
       CONVERT(int,CASE WHEN d.BranchesOn=0 THEN 0 ELSE 1 END) AvailableBranches,
       CONVERT(nvarchar(200),CASE WHEN d.BranchesOn=0 THEN N'' ELSE d.CurrentBranchName END) ScopeLabel
FROM sila_web.v1_ctx() c CROSS APPLY sila_web.v1_core_dimension_context(c.SessionID) d;
GO
CREATE OR ALTER VIEW sila_web.v1_financial_report_scope
AS
SELECT r.ReportKey,CONVERT(bit,1) Ready
FROM sila_web.ReportCatalog r
WHERE r.Enabled=1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx());
GO
