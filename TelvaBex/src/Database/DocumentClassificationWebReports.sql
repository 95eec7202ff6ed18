-- The web's sales summary counts only the invoices within the session's clearance.
CREATE OR ALTER FUNCTION dbo.fnSilaWebSalesSummaryTotals(@From date,@To date)
RETURNS TABLE
AS RETURN
SELECT f.DocumentDate Day,CONVERT(int,s.DocumentType) Kind,COUNT(*) Documents,
       SUM(ISNULL(f.FatoraAlsafy,0)) NetBase,SUM(ISNULL(f.FatoraAlmadfo,0)) PaidBase
FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType
WHERE s.DocumentType IN(1,3) AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1 AND f.DocumentDate BETWEEN @From AND @To
  AND ISNULL(f.DocumentClassification,0)<=dbo.fnSilaClassifiedMaxLevel()
GROUP BY f.DocumentDate,s.DocumentType;
GO
CREATE OR ALTER FUNCTION sila_web.v1_fn_sales_summary(@From date,@To date)
RETURNS TABLE
AS RETURN
SELECT t.Day,t.Kind,t.Documents,t.NetBase,t.PaidBase
FROM dbo.fnSilaWebSalesSummaryTotals(@From,@To) t
WHERE EXISTS(SELECT 1 FROM sila_web.v1_ctx());
GO
