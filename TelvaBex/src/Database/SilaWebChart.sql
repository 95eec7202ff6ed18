-- The chart of accounts as the web sees it: an account's edit stamp, which a web edit must
-- carry back unchanged.
CREATE OR ALTER FUNCTION sila_web.v1_core_account_stamp(@TreeID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(t.TreeID,N'|',t.TreeNum,N'|',t.TreeName)),2) Stamp
FROM dbo.TblTree t
WHERE t.TreeID=@TreeID;
GO
