-- Pharmacy catalogue (HospitalPharmacyImportService). Batches 1 and 2 only read (the preview runs
-- them); batches 3 and 4 write. The program puts the current database's name into the first VALUES
-- row before it runs the script; a script aimed at another database stops there. The catalogue holds
-- common generic medicines by their generic names; their prices stay 0 and they carry no barcode,
-- for the pharmacy to set.
SET NOCOUNT ON;
IF OBJECT_ID(N'tempdb..#PharmacyImportConfig') IS NOT NULL DROP TABLE #PharmacyImportConfig;
IF OBJECT_ID(N'tempdb..#PharmacyCatalog') IS NOT NULL DROP TABLE #PharmacyCatalog;
CREATE TABLE #PharmacyImportConfig(TargetDatabase nvarchar(128) NOT NULL, BatchKey nvarchar(64) NOT NULL);
INSERT INTO #PharmacyImportConfig(TargetDatabase, BatchKey) VALUES (N'dbTelvaBex', N'PHARM1-20260901');
IF NOT EXISTS(SELECT 1 FROM #PharmacyImportConfig WHERE TargetDatabase = DB_NAME())
    THROW 51400, 'PHARMACY_CATALOG_TARGET_DATABASE', 1;
CREATE TABLE #PharmacyCatalog(
    SourceKey nvarchar(64) NOT NULL PRIMARY KEY,
    ItemName nvarchar(200) NOT NULL,
    ItemSecondName nvarchar(200) NOT NULL,
    UnitName nvarchar(50) NOT NULL,
    Price decimal(18,3) NOT NULL,
    Barcode nvarchar(50) NULL);
INSERT INTO #PharmacyCatalog(SourceKey, ItemName, ItemSecondName, UnitName, Price, Barcode)
VALUES
    (N'PH-0001', N'باراسيتامول 500 ملغ أقراص', N'Paracetamol 500 mg tablets', N'علبة', 0, NULL),
    (N'PH-0002', N'إيبوبروفين 400 ملغ أقراص', N'Ibuprofen 400 mg tablets', N'علبة', 0, NULL),
    (N'PH-0003', N'أموكسيسيلين 500 ملغ كبسولات', N'Amoxicillin 500 mg capsules', N'علبة', 0, NULL),
    (N'PH-0004', N'أوميبرازول 20 ملغ كبسولات', N'Omeprazole 20 mg capsules', N'علبة', 0, NULL),
    (N'PH-0005', N'ميتفورمين 500 ملغ أقراص', N'Metformin 500 mg tablets', N'علبة', 0, NULL),
    (N'PH-0006', N'سالبوتامول بخاخ استنشاق', N'Salbutamol inhaler', N'عبوة', 0, NULL),
    (N'PH-0007', N'محلول كلوريد الصوديوم 0.9% للتسريب', N'Sodium chloride 0.9% infusion', N'كيس', 0, NULL),
    (N'PH-0008', N'أملوديبين 5 ملغ أقراص', N'Amlodipine 5 mg tablets', N'علبة', 0, NULL);
IF OBJECT_ID(N'dbo.TblItem', N'U') IS NULL OR OBJECT_ID(N'dbo.TblItemCategory', N'U') IS NULL OR OBJECT_ID(N'dbo.TblUnity', N'U') IS NULL
    THROW 51401, 'PHARMACY_CATALOG_SCHEMA', 1;
GO
-- What the import would do: the catalogue's size, the names the company already has, and the rows
-- an earlier run of this catalogue already added.
SET NOCOUNT ON;
DECLARE @key nvarchar(64) = (SELECT BatchKey FROM #PharmacyImportConfig);
SELECT (SELECT COUNT(*) FROM #PharmacyCatalog) AS CatalogItems,
       (SELECT COUNT(*) FROM #PharmacyCatalog c WHERE EXISTS(SELECT 1 FROM dbo.TblItem i WHERE i.ItemName = c.ItemName AND ISNULL(i.Del, 0) <> 1)) AS ExistingNames;
IF OBJECT_ID(N'dbo.TblItemImportLedger', N'U') IS NOT NULL
    EXEC sys.sp_executesql N'SELECT COUNT(*) AS ImportedBefore FROM dbo.TblItemImportLedger WHERE ImportBatchKey=@k AND EntityType=1', N'@k nvarchar(64)', @k = @key;
GO
-- The ledger keeps each catalogue row the import added, so that a second run adds nothing twice and
-- brings back nothing the user deleted. A ledger that an older schema made gets the columns it lacks.
IF OBJECT_ID(N'dbo.TblItemImportLedger', N'U') IS NULL
CREATE TABLE dbo.TblItemImportLedger(
    IDNumber bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ImportBatchKey nvarchar(64) NOT NULL,
    EntityType int NOT NULL,
    SourceKey nvarchar(64) NOT NULL,
    TargetID bigint NOT NULL,
    SaveUser bigint NOT NULL,
    SaveDate date NOT NULL,
    SaveTime time(7) NOT NULL);
IF COL_LENGTH(N'dbo.TblItemImportLedger', N'SourceKey') IS NULL ALTER TABLE dbo.TblItemImportLedger ADD SourceKey nvarchar(64) NULL;
IF COL_LENGTH(N'dbo.TblItemImportLedger', N'TargetID') IS NULL ALTER TABLE dbo.TblItemImportLedger ADD TargetID bigint NULL;
IF COL_LENGTH(N'dbo.TblItemImportLedger', N'SaveUser') IS NULL ALTER TABLE dbo.TblItemImportLedger ADD SaveUser bigint NULL;
IF COL_LENGTH(N'dbo.TblItemImportLedger', N'SaveDate') IS NULL ALTER TABLE dbo.TblItemImportLedger ADD SaveDate date NULL;
IF COL_LENGTH(N'dbo.TblItemImportLedger', N'SaveTime') IS NULL ALTER TABLE dbo.TblItemImportLedger ADD SaveTime time(7) NULL;
GO
SET NOCOUNT ON;
SET XACT_ABORT ON;
DECLARE @key nvarchar(64) = (SELECT BatchKey FROM #PharmacyImportConfig);
DECLARE @root bigint, @currency bigint, @series bigint, @prefix nvarchar(50), @suffix nvarchar(50), @digits int, @next bigint;
DECLARE @source nvarchar(64), @name nvarchar(200), @second nvarchar(200), @unit nvarchar(50), @price decimal(18,3), @barcode nvarchar(50);
DECLARE @code nvarchar(50), @item bigint, @unitID bigint, @added int = 0;
DECLARE @ids TABLE(ID bigint);
SELECT TOP(1) @currency = CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo, 0) = 0 ORDER BY IDNumber;
BEGIN TRANSACTION;
SELECT TOP(1) @root = CategoryID FROM dbo.TblItemCategory WITH(UPDLOCK, HOLDLOCK)
WHERE CategoryName = N'الصيدلية' AND ParentCategoryID IS NULL AND ISNULL(Del, 0) = 0 ORDER BY CategoryID;
IF @root IS NULL
BEGIN
    INSERT dbo.TblItemCategory(CategoryCode, CategoryName, ParentCategoryID, SortOrder, IsActive, IsSystem, SaveUser, SaveDate, SaveTime, Del)
    OUTPUT INSERTED.CategoryID INTO @ids
    SELECT CONVERT(nvarchar(50), ISNULL(MAX(TRY_CONVERT(bigint, CategoryCode)), 0) + 1), N'الصيدلية', NULL, 0, 1, 0, 0,
           CONVERT(date, SYSDATETIME()), CONVERT(time(7), SYSDATETIME()), 0
    FROM dbo.TblItemCategory WITH(UPDLOCK, HOLDLOCK);
    SELECT @root = ID FROM @ids;
    DELETE @ids;
END
IF OBJECT_ID(N'dbo.TblItemCodeSeries', N'U') IS NOT NULL
    SELECT TOP(1) @series = SeriesID, @prefix = ISNULL(Prefix, N''), @suffix = ISNULL(Suffix, N''), @digits = DigitCount, @next = NextNumber
    FROM dbo.TblItemCodeSeries WITH(UPDLOCK, HOLDLOCK) WHERE IsDefault = 1 AND IsActive = 1 AND Del = 0 ORDER BY SeriesID;
SELECT @source = MIN(SourceKey) FROM #PharmacyCatalog;
WHILE @source IS NOT NULL
BEGIN
    SELECT @name = ItemName, @second = ItemSecondName, @unit = UnitName, @price = Price, @barcode = Barcode
    FROM #PharmacyCatalog WHERE SourceKey = @source;
    IF NOT EXISTS(SELECT 1 FROM dbo.TblItemImportLedger WHERE ImportBatchKey = @key AND EntityType = 1 AND SourceKey = @source)
       AND NOT EXISTS(SELECT 1 FROM dbo.TblItem WHERE ItemName = @name AND ISNULL(Del, 0) <> 1)
    BEGIN
        SET @code = NULL;
        IF @series IS NOT NULL
        BEGIN
            SET @code = @prefix + RIGHT(REPLICATE(N'0', @digits) + CONVERT(nvarchar(20), @next), CASE WHEN LEN(CONVERT(nvarchar(20), @next)) > @digits THEN LEN(CONVERT(nvarchar(20), @next)) ELSE @digits END) + @suffix;
            WHILE EXISTS(SELECT 1 FROM dbo.TblItem WHERE ItemCode = @code)
            BEGIN
                SET @next = @next + 1;
                SET @code = @prefix + RIGHT(REPLICATE(N'0', @digits) + CONVERT(nvarchar(20), @next), CASE WHEN LEN(CONVERT(nvarchar(20), @next)) > @digits THEN LEN(CONVERT(nvarchar(20), @next)) ELSE @digits END) + @suffix;
            END
            SET @next = @next + 1;
            UPDATE dbo.TblItemCodeSeries SET NextNumber = @next WHERE SeriesID = @series;
        END
        INSERT dbo.TblItem(ItemCode, ItemCategoryID, ItemName, ItemFullName, ItemSecondName, ItemType, ItemSar, ItemCurrID, ItemCost, SaveUser, SaveDate, SaveTime, Del)
        OUTPUT INSERTED.ItemID INTO @ids
        VALUES(@code, @root, @name, @name, @second, 0, @price, @currency, 0, 0, CONVERT(date, SYSDATETIME()), CONVERT(time(7), SYSDATETIME()), 0);
        SELECT @item = ID FROM @ids;
        DELETE @ids;
        INSERT dbo.TblUnity(ItemID, UnitName, UnitKmia, UnitSar, UnitDefult)
        OUTPUT INSERTED.UnitID INTO @ids
        VALUES(@item, @unit, 1, @price, 1);
        SELECT @unitID = ID FROM @ids;
        DELETE @ids;
        IF @barcode IS NOT NULL
        BEGIN
            INSERT dbo.TblBarcode(ItemID, BarcodeUnitID, ItemBarcode) VALUES(@item, @unitID, @barcode);
            UPDATE dbo.TblItem SET DefultItemBarcode = @barcode WHERE ItemID = @item;
        END
        INSERT dbo.TblItemImportLedger(ImportBatchKey, EntityType, SourceKey, TargetID, SaveUser, SaveDate, SaveTime)
        VALUES(@key, 1, @source, @item, 0, CONVERT(date, SYSDATETIME()), CONVERT(time(7), SYSDATETIME()));
        SET @added = @added + 1;
    END
    SELECT @source = MIN(SourceKey) FROM #PharmacyCatalog WHERE SourceKey > @source;
END
COMMIT TRANSACTION;
SELECT @added AS AddedItems;
