-- A receipt paid against an invoice is at least as secret as that invoice.
CREATE OR ALTER PROCEDURE dbo.SilaClassificationRefreshReceiptSources
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE e SET DocumentClassification=f.Level
    FROM dbo.TblEsal e
    JOIN (SELECT FatoraID,MAX(ISNULL(DocumentClassification,0)) Level FROM dbo.TblFatora WHERE DocumentClassification>0 GROUP BY FatoraID) f
      ON f.FatoraID=e.FatoraID
    WHERE ISNULL(e.FatoraID,0)>0 AND ISNULL(e.DocumentClassification,0)<f.Level;
END
GO
