-- Journal numbers (SilaQaidFirstLineCommitService): one batch. The next number of a journal sheet is a
-- new row of the sheet's own number table (TblSheet.TblNoName); its QaidMalyID becomes the document's
-- DocumentID. Sheets that share a number table share the sequence.
CREATE OR ALTER PROCEDURE dbo.SilaQaidAllocateNumber
    @DocumentType bigint,
    @NumberTableName nvarchar(128),
    @SaveUser bigint,
    @AllocatedNumber bigint OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    SET @AllocatedNumber = NULL;
    IF NOT EXISTS(SELECT 1 FROM dbo.TblSheet WHERE SheetID = @DocumentType AND ISNULL(Del, 0) <> 1 AND LTRIM(RTRIM(TblNoName)) = @NumberTableName)
        OR OBJECT_ID(N'dbo.' + QUOTENAME(@NumberTableName), N'U') IS NULL
        THROW 51300, 'QAID_NUMBER_TABLE', 1;
    DECLARE @sql nvarchar(max) = N'INSERT INTO dbo.' + QUOTENAME(@NumberTableName) + N'(SaveUser) VALUES(@user); SET @number = SCOPE_IDENTITY();';
    EXEC sys.sp_executesql @sql, N'@user bigint, @number bigint OUTPUT', @user = @SaveUser, @number = @AllocatedNumber OUTPUT;
END
