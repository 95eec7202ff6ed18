-- The level of a document that another record (an archive file) refers to by id and sheet.
CREATE OR ALTER FUNCTION dbo.fnSilaDocumentReferenceLevel(@DocumentID bigint,@SheetID bigint)
RETURNS tinyint
AS
BEGIN
    DECLARE @level tinyint=0;
    SELECT @level=ISNULL(MAX(CONVERT(tinyint,DocumentClassification)),0) FROM dbo.TblFatora WHERE FatoraID=@DocumentID AND DocumentType=@SheetID;
    IF @level=0 SELECT @level=ISNULL(MAX(CONVERT(tinyint,DocumentClassification)),0) FROM dbo.TblEsal WHERE EsalID=@DocumentID AND DocumentType=@SheetID;
    RETURN @level;
END
GO
