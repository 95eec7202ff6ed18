-- The branch scope of the web's financial reports, for the session of the connection: a branch
-- asked for must be one the session may work in (none asked: its own; 0: the company, for a user
-- of all branches).
CREATE OR ALTER FUNCTION sila_web.v1_fn_financial_branch_selection(@BranchID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(bigint,CASE WHEN d.BranchesOn=0 THEN 0
            WHEN @BranchID IS NULL THEN d.CurrentBranchID
            WHEN @BranchID=0 AND a.AllBranches=1 THEN 0
            WHEN EXISTS(SELECT 1 FROM sila_web.v1_core_allowed_branches(c.SessionID) w WHERE w.BranchID=@BranchID) THEN @BranchID
            ELSE -1 END) EffectiveBranchID,
       CONVERT(int,d.BranchesOn) BranchesOn,
       CONVERT(int,CASE WHEN d.BranchesOn=0 OR a.AllBranches=1 THEN 1 ELSE 0 END) SeeAllBranches
FROM sila_web.v1_ctx() c CROSS APPLY sila_web.v1_core_dimension_context(c.SessionID) d
CROSS APPLY(SELECT CONVERT(int,ISNULL(MAX(CONVERT(int,w.AllBranches)),0)) AllBranches FROM sila_web.v1_core_work_branches(c.SessionID) w) a;
GO
CREATE OR ALTER VIEW sila_web.v1_financial_scope
AS
SELECT CONVERT(bigint,d.CurrentBranchID) ScopeBranchID,CONVERT(int,d.BranchesOn) BranchesOn,
       CONVERT(int,CASE WHEN d.BranchesOn=0 THEN 0 ELSE (SELECT COUNT(*) FROM sila_web.v1_core_allowed_branches(c.SessionID)) END) AvailableBranches,
       CONVERT(nvarchar(200),CASE WHEN d.BranchesOn=0 THEN N'' ELSE d.CurrentBranchName END) ScopeLabel
FROM sila_web.v1_ctx() c CROSS APPLY sila_web.v1_core_dimension_context(c.SessionID) d;
GO
CREATE OR ALTER VIEW sila_web.v1_financial_report_scope
AS
SELECT r.ReportKey,CONVERT(bit,1) Ready
FROM sila_web.ReportCatalog r
WHERE r.Enabled=1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx());
GO
