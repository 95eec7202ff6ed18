-- Web sessions follow the same clearance: when a user's rights change, the user's bound
-- sessions are marked invalid, so the web asks them to sign in again.
CREATE OR ALTER PROCEDURE sila_web.SilaRefreshClassificationSessions
    @user bigint
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.TblDocumentClassificationSession SET PermissionGeneration=N'INVALID'
    WHERE UserNo=@user AND Del=0 AND PermissionGeneration<>N'INVALID';
    UPDATE dbo.TblDocumentClassificationSnapshotState SET Generation=Generation+1 WHERE Id=1;
END
GO
