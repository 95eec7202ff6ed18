-- Brings an existing company database up to the tables and columns of this version. One batch (no GO), read as
-- Windows-1256, run inside the sign-in's update transaction; every statement checks first, so it can run again.
-- A --[Table] line starts the block of that table. The block of TblItemGroupAndSheet (the old taxonomy bootstrap)
-- stands just before the block of TblSecurity and is left out by the reader.

--[TblAccountTransaction]
IF OBJECT_ID(N'dbo.TblAccountTransaction', N'U') IS NULL CREATE TABLE [dbo].[TblAccountTransaction] (
    [AccountTreeID] bigint NULL DEFAULT 0,
    [Amount] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DocumentID] bigint NULL DEFAULT 0,
    [PayloadHash] nvarchar(250) NULL,
    [QaidID] bigint NULL DEFAULT 0,
    [RowKind] bigint NULL DEFAULT 0,
    [RowUuid] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SheetID] bigint NULL DEFAULT 0,
    [TxnDate] datetime NULL,
    [UserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'AccountTreeID') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [AccountTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'Amount') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [Amount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'CurrID') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'Del') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'DocumentID') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [DocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'PayloadHash') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [PayloadHash] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'QaidID') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'RowKind') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [RowKind] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'RowUuid') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [RowUuid] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'SheetID') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [SheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'TxnDate') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [TxnDate] datetime NULL
IF COL_LENGTH(N'dbo.TblAccountTransaction', N'UserNo') IS NULL ALTER TABLE [dbo].[TblAccountTransaction] ADD [UserNo] bigint NULL DEFAULT 0

--[TblAccountTxnCategory]
IF OBJECT_ID(N'dbo.TblAccountTxnCategory', N'U') IS NULL CREATE TABLE [dbo].[TblAccountTxnCategory] (
    [CategoryID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CategoryName] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SortOrder] int NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'CategoryName') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [CategoryName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'Del') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'EditDate') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'EditTime') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'EditUser') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'SortOrder') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [SortOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAccountTxnCategory', N'TreeID') IS NULL ALTER TABLE [dbo].[TblAccountTxnCategory] ADD [TreeID] bigint NULL DEFAULT 0

--[TblAlamalyat]
IF OBJECT_ID(N'dbo.TblAlamalyat', N'U') IS NULL CREATE TABLE [dbo].[TblAlamalyat] (
    [Almadfo] decimal(18,3) NULL DEFAULT 0,
    [Alqema] decimal(18,3) NULL DEFAULT 0,
    [AmalyaNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ComNo] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [EnterNo] bigint NULL DEFAULT 0,
    [EnterTime] datetime NULL,
    [ExitTime] datetime NULL,
    [ItemID] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [QaidID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ShiftID] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0,
    [UserName] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblAlamalyat', N'Almadfo') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [Almadfo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'Alqema') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [Alqema] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'AmalyaNo') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [AmalyaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'ComNo') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [ComNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'Del') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblAlamalyat', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'EditDate') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblAlamalyat', N'EditUser') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'EnterTime') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [EnterTime] datetime NULL
IF COL_LENGTH(N'dbo.TblAlamalyat', N'ExitTime') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [ExitTime] datetime NULL
IF COL_LENGTH(N'dbo.TblAlamalyat', N'ItemID') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'Note') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblAlamalyat', N'QaidID') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblAlamalyat', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblAlamalyat', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'ShiftID') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [ShiftID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'SickNo') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyat', N'UserName') IS NULL ALTER TABLE [dbo].[TblAlamalyat] ADD [UserName] nvarchar(250) NULL

--[TblAlamalyatHaraka]
IF OBJECT_ID(N'dbo.TblAlamalyatHaraka', N'U') IS NULL CREATE TABLE [dbo].[TblAlamalyatHaraka] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AmalyaNo] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DocAlqema] decimal(18,3) NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [DocType] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblAlamalyatHaraka', N'AmalyaNo') IS NULL ALTER TABLE [dbo].[TblAlamalyatHaraka] ADD [AmalyaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyatHaraka', N'Del') IS NULL ALTER TABLE [dbo].[TblAlamalyatHaraka] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyatHaraka', N'DocAlqema') IS NULL ALTER TABLE [dbo].[TblAlamalyatHaraka] ADD [DocAlqema] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyatHaraka', N'DocNo') IS NULL ALTER TABLE [dbo].[TblAlamalyatHaraka] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblAlamalyatHaraka', N'DocType') IS NULL ALTER TABLE [dbo].[TblAlamalyatHaraka] ADD [DocType] nvarchar(250) NULL

--[TblAlqesm]
IF OBJECT_ID(N'dbo.TblAlqesm', N'U') IS NULL CREATE TABLE [dbo].[TblAlqesm] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AlqesmName] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblAlqesm', N'AlqesmName') IS NULL ALTER TABLE [dbo].[TblAlqesm] ADD [AlqesmName] nvarchar(250) NULL

--[TblArchiveFileMetadata]
IF OBJECT_ID(N'dbo.TblArchiveFileMetadata', N'U') IS NULL CREATE TABLE [dbo].[TblArchiveFileMetadata] (
    [Description] nvarchar(max) NULL,
    [EditedAt] datetime NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FileID] bigint NULL DEFAULT 0,
    [NormalizedText] nvarchar(max) NULL,
    [StorageKind] bigint NULL DEFAULT 0,
    [Title] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblArchiveFileMetadata', N'Description') IS NULL ALTER TABLE [dbo].[TblArchiveFileMetadata] ADD [Description] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblArchiveFileMetadata', N'EditedAt') IS NULL ALTER TABLE [dbo].[TblArchiveFileMetadata] ADD [EditedAt] datetime NULL
IF COL_LENGTH(N'dbo.TblArchiveFileMetadata', N'EditUser') IS NULL ALTER TABLE [dbo].[TblArchiveFileMetadata] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveFileMetadata', N'FileID') IS NULL ALTER TABLE [dbo].[TblArchiveFileMetadata] ADD [FileID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveFileMetadata', N'NormalizedText') IS NULL ALTER TABLE [dbo].[TblArchiveFileMetadata] ADD [NormalizedText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblArchiveFileMetadata', N'StorageKind') IS NULL ALTER TABLE [dbo].[TblArchiveFileMetadata] ADD [StorageKind] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveFileMetadata', N'Title') IS NULL ALTER TABLE [dbo].[TblArchiveFileMetadata] ADD [Title] nvarchar(250) NULL

--[TblArchiveGeneralEvent]
IF OBJECT_ID(N'dbo.TblArchiveGeneralEvent', N'U') IS NULL CREATE TABLE [dbo].[TblArchiveGeneralEvent] (
    [Action] char(1) NULL,
    [Description] nvarchar(max) NULL,
    [FileID] bigint NULL DEFAULT 0,
    [FolderID] bigint NULL DEFAULT 0,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblArchiveGeneralEvent', N'Action') IS NULL ALTER TABLE [dbo].[TblArchiveGeneralEvent] ADD [Action] char(1) NULL
IF COL_LENGTH(N'dbo.TblArchiveGeneralEvent', N'Description') IS NULL ALTER TABLE [dbo].[TblArchiveGeneralEvent] ADD [Description] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblArchiveGeneralEvent', N'FileID') IS NULL ALTER TABLE [dbo].[TblArchiveGeneralEvent] ADD [FileID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveGeneralEvent', N'FolderID') IS NULL ALTER TABLE [dbo].[TblArchiveGeneralEvent] ADD [FolderID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveGeneralEvent', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblArchiveGeneralEvent] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblArchiveIndexJob]
IF OBJECT_ID(N'dbo.TblArchiveIndexJob', N'U') IS NULL CREATE TABLE [dbo].[TblArchiveIndexJob] (
    [ContentHash] nvarchar(250) NULL,
    [EngineVersion] int NULL DEFAULT 0,
    [Error] nvarchar(250) NULL,
    [FileID] bigint NULL DEFAULT 0,
    [JobID] bigint NULL DEFAULT 0,
    [LeaseUntil] datetime NULL,
    [NextPart] nvarchar(250) NULL,
    [OwnerToken] nvarchar(250) NULL,
    [Priority] bigint NULL DEFAULT 0,
    [RequestedAt] datetime NULL,
    [RequestedBy] nvarchar(250) NULL,
    [RevisionID] uniqueidentifier NULL,
    [State] nvarchar(250) NULL,
    [StorageKind] bigint NULL DEFAULT 0,
    [UpdatedAt] datetime2(7) NULL)
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'ContentHash') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [ContentHash] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'EngineVersion') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [EngineVersion] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'Error') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [Error] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'FileID') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [FileID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'JobID') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [JobID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'LeaseUntil') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [LeaseUntil] datetime NULL
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'NextPart') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [NextPart] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'OwnerToken') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [OwnerToken] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'Priority') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [Priority] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'RequestedAt') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [RequestedAt] datetime NULL
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'RequestedBy') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [RequestedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'RevisionID') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [RevisionID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'State') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [State] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'StorageKind') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [StorageKind] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveIndexJob', N'UpdatedAt') IS NULL ALTER TABLE [dbo].[TblArchiveIndexJob] ADD [UpdatedAt] datetime2(7) NULL

--[TblArchiveSearchPart]
IF OBJECT_ID(N'dbo.TblArchiveSearchPart', N'U') IS NULL CREATE TABLE [dbo].[TblArchiveSearchPart] (
    [PartID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Confidence] nvarchar(250) NULL,
    [IsOcr] bit NULL DEFAULT 0,
    [JobID] bigint NULL DEFAULT 0,
    [Location] nvarchar(250) NULL,
    [OriginalText] nvarchar(max) NULL,
    [Position] nvarchar(250) NULL,
    [SearchText] nvarchar(max) NULL)
IF COL_LENGTH(N'dbo.TblArchiveSearchPart', N'Confidence') IS NULL ALTER TABLE [dbo].[TblArchiveSearchPart] ADD [Confidence] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblArchiveSearchPart', N'IsOcr') IS NULL ALTER TABLE [dbo].[TblArchiveSearchPart] ADD [IsOcr] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveSearchPart', N'JobID') IS NULL ALTER TABLE [dbo].[TblArchiveSearchPart] ADD [JobID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblArchiveSearchPart', N'Location') IS NULL ALTER TABLE [dbo].[TblArchiveSearchPart] ADD [Location] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblArchiveSearchPart', N'OriginalText') IS NULL ALTER TABLE [dbo].[TblArchiveSearchPart] ADD [OriginalText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblArchiveSearchPart', N'Position') IS NULL ALTER TABLE [dbo].[TblArchiveSearchPart] ADD [Position] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblArchiveSearchPart', N'SearchText') IS NULL ALTER TABLE [dbo].[TblArchiveSearchPart] ADD [SearchText] nvarchar(max) NULL

--[TblBarcode]
IF OBJECT_ID(N'dbo.TblBarcode', N'U') IS NULL CREATE TABLE [dbo].[TblBarcode] (
    [BarcodeID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Alard] decimal(18,3) NULL DEFAULT 0,
    [Alertefa] decimal(18,3) NULL DEFAULT 0,
    [Alhozma] nvarchar(250) NULL,
    [Altol] decimal(18,3) NULL DEFAULT 0,
    [BarcodeSale] decimal(18,3) NULL DEFAULT 0,
    [BarcodeUnitID] bigint NULL DEFAULT 0,
    [ItemBarcode] nvarchar(250) NULL,
    [ItemID] bigint NULL DEFAULT 0,
    [SubPackCode] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblBarcode', N'Alard') IS NULL ALTER TABLE [dbo].[TblBarcode] ADD [Alard] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBarcode', N'Alertefa') IS NULL ALTER TABLE [dbo].[TblBarcode] ADD [Alertefa] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBarcode', N'Alhozma') IS NULL ALTER TABLE [dbo].[TblBarcode] ADD [Alhozma] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBarcode', N'Altol') IS NULL ALTER TABLE [dbo].[TblBarcode] ADD [Altol] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBarcode', N'BarcodeSale') IS NULL ALTER TABLE [dbo].[TblBarcode] ADD [BarcodeSale] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBarcode', N'BarcodeUnitID') IS NULL ALTER TABLE [dbo].[TblBarcode] ADD [BarcodeUnitID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBarcode', N'ItemBarcode') IS NULL ALTER TABLE [dbo].[TblBarcode] ADD [ItemBarcode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBarcode', N'ItemID') IS NULL ALTER TABLE [dbo].[TblBarcode] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBarcode', N'SubPackCode') IS NULL ALTER TABLE [dbo].[TblBarcode] ADD [SubPackCode] nvarchar(250) NULL

--[TblBarcodeCreator]
IF OBJECT_ID(N'dbo.TblBarcodeCreator', N'U') IS NULL CREATE TABLE [dbo].[TblBarcodeCreator] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Barcode] nvarchar(250) NULL,
    [ChHideSar] bit NULL DEFAULT 0,
    [Text1] nvarchar(max) NULL,
    [Text2] nvarchar(max) NULL,
    [Titel] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblBarcodeCreator', N'Barcode') IS NULL ALTER TABLE [dbo].[TblBarcodeCreator] ADD [Barcode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBarcodeCreator', N'ChHideSar') IS NULL ALTER TABLE [dbo].[TblBarcodeCreator] ADD [ChHideSar] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBarcodeCreator', N'Text1') IS NULL ALTER TABLE [dbo].[TblBarcodeCreator] ADD [Text1] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblBarcodeCreator', N'Text2') IS NULL ALTER TABLE [dbo].[TblBarcodeCreator] ADD [Text2] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblBarcodeCreator', N'Titel') IS NULL ALTER TABLE [dbo].[TblBarcodeCreator] ADD [Titel] nvarchar(250) NULL

--[TblBranch]
IF OBJECT_ID(N'dbo.TblBranch', N'U') IS NULL CREATE TABLE [dbo].[TblBranch] (
    [BranchID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BranchAddress] nvarchar(max) NULL,
    [BranchDetails] nvarchar(max) NULL,
    [BranchLogoPath] nvarchar(250) NULL,
    [BranchName] nvarchar(250) NULL,
    [BranchNo] nvarchar(250) NULL,
    [BranchPhone] nvarchar(250) NULL,
    [DefaultKhazenaTreeID] bigint NULL DEFAULT 0,
    [DefaultStoreID] bigint NULL DEFAULT 0,
    [DefaultTreeCostID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [HideBranch] bit NULL DEFAULT 0,
    [InterBranchTreeID] bigint NULL DEFAULT 0,
    [IsMainBranch] bit NULL DEFAULT 0,
    [Name] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblBranch', N'BranchAddress') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [BranchAddress] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblBranch', N'BranchDetails') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [BranchDetails] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblBranch', N'BranchLogoPath') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [BranchLogoPath] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBranch', N'BranchName') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [BranchName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBranch', N'BranchNo') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [BranchNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBranch', N'BranchPhone') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [BranchPhone] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBranch', N'DefaultKhazenaTreeID') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [DefaultKhazenaTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranch', N'DefaultStoreID') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [DefaultStoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranch', N'DefaultTreeCostID') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [DefaultTreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranch', N'Del') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranch', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblBranch', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblBranch', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranch', N'EditDate') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblBranch', N'EditTime') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblBranch', N'EditUser') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranch', N'HideBranch') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [HideBranch] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranch', N'InterBranchTreeID') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [InterBranchTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranch', N'IsMainBranch') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [IsMainBranch] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranch', N'Name') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [Name] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBranch', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblBranch', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblBranch', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblBranch] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblBranchMigrationRow]
IF OBJECT_ID(N'dbo.TblBranchMigrationRow', N'U') IS NULL CREATE TABLE [dbo].[TblBranchMigrationRow] (
    [RunID] bigint NULL,
    [TableCode] int NULL,
    [RowKey] bigint NULL,
    [BranchID] bigint NULL)
IF COL_LENGTH(N'dbo.TblBranchMigrationRow', N'RunID') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRow] ADD [RunID] bigint NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRow', N'TableCode') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRow] ADD [TableCode] int NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRow', N'RowKey') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRow] ADD [RowKey] bigint NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRow', N'BranchID') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRow] ADD [BranchID] bigint NULL

--[TblBranchMigrationRun]
IF OBJECT_ID(N'dbo.TblBranchMigrationRun', N'U') IS NULL CREATE TABLE [dbo].[TblBranchMigrationRun] (
    [RunID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BackupPath] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [MappingText] nvarchar(max) NULL,
    [PeriodFrom] nvarchar(250) NULL,
    [PeriodTo] nvarchar(250) NULL,
    [RowsAffected] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [UndoneDate] datetime NULL,
    [UndoneUser] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'BackupPath') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [BackupPath] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'Del') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'EditDate') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'EditTime') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'EditUser') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'MappingText') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [MappingText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'PeriodFrom') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [PeriodFrom] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'PeriodTo') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [PeriodTo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'RowsAffected') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [RowsAffected] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'UndoneDate') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [UndoneDate] datetime NULL
IF COL_LENGTH(N'dbo.TblBranchMigrationRun', N'UndoneUser') IS NULL ALTER TABLE [dbo].[TblBranchMigrationRun] ADD [UndoneUser] nvarchar(250) NULL

--[TblClinicalRecordRevision]
IF OBJECT_ID(N'dbo.TblClinicalRecordRevision', N'U') IS NULL CREATE TABLE [dbo].[TblClinicalRecordRevision] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ActingDocNo] bigint NULL DEFAULT 0,
    [ActingUserNo] bigint NULL DEFAULT 0,
    [ActionKind] nvarchar(50) NULL,
    [CapturedSignedDate] datetime NULL,
    [CapturedSignedTime] datetime NULL,
    [CapturedSignedUser] nvarchar(250) NULL,
    [ClinicalFormID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [EncounterID] bigint NULL DEFAULT 0,
    [FieldChangesJson] nvarchar(max) NULL,
    [OriginalAuthorDocNo] bigint NULL DEFAULT 0,
    [OriginalAuthorUserNo] bigint NULL DEFAULT 0,
    [RecordID] bigint NULL DEFAULT 0,
    [RecordKind] nvarchar(50) NULL,
    [RevisionNo] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0,
    [SnapshotJson] nvarchar(max) NULL)
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'ActingDocNo') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [ActingDocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'ActingUserNo') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [ActingUserNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'ActionKind') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [ActionKind] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'CapturedSignedDate') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [CapturedSignedDate] datetime NULL
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'CapturedSignedTime') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [CapturedSignedTime] datetime NULL
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'CapturedSignedUser') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [CapturedSignedUser] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'ClinicalFormID') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [ClinicalFormID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'Del') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'EncounterID') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [EncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'FieldChangesJson') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [FieldChangesJson] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'OriginalAuthorDocNo') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [OriginalAuthorDocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'OriginalAuthorUserNo') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [OriginalAuthorUserNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'RecordID') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [RecordID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'RecordKind') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [RecordKind] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'RevisionNo') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [RevisionNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'SickNo') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblClinicalRecordRevision', N'SnapshotJson') IS NULL ALTER TABLE [dbo].[TblClinicalRecordRevision] ADD [SnapshotJson] nvarchar(max) NULL

--[TblCompany]
IF OBJECT_ID(N'dbo.TblCompany', N'U') IS NULL CREATE TABLE [dbo].[TblCompany] (
    [ComName] nvarchar(250) NULL,
    [ComNo] bigint NULL DEFAULT 0,
    [ComTamenName] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0,
    [SaveTime] time(7) NULL,
    [Mobile] nvarchar(250) NULL,
    [MandobName] nvarchar(250) NULL,
    [MandobMobile] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblCompany', N'ComName') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [ComName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblCompany', N'ComNo') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [ComNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCompany', N'ComTamenName') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [ComTamenName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblCompany', N'Del') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCompany', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblCompany', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCompany', N'EditDate') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblCompany', N'EditUser') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCompany', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblCompany', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCompany', N'TreeID') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [TreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCompany', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblCompany', N'Mobile') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [Mobile] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblCompany', N'MandobName') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [MandobName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblCompany', N'MandobMobile') IS NULL ALTER TABLE [dbo].[TblCompany] ADD [MandobMobile] nvarchar(250) NULL

--[TblCurrency]
IF OBJECT_ID(N'dbo.TblCurrency', N'U') IS NULL CREATE TABLE [dbo].[TblCurrency] (
    [CurrID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CurrCost] decimal(18,3) NULL DEFAULT 0,
    [Currda] decimal(18,3) NULL DEFAULT 0,
    [Currency] nvarchar(250) NULL,
    [Currma] decimal(18,3) NULL DEFAULT 0,
    [CurrMelsavel] nvarchar(250) NULL,
    [CurrName] nvarchar(250) NULL,
    [CurrNo] bigint NULL DEFAULT 0,
    [CurrSarf] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [Name] nvarchar(250) NULL,
    [Sheet_EsalCurrID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblCurrency', N'CurrCost') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [CurrCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrency', N'Currda') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [Currda] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrency', N'Currency') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [Currency] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblCurrency', N'Currma') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [Currma] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrency', N'CurrMelsavel') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [CurrMelsavel] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblCurrency', N'CurrName') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [CurrName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblCurrency', N'CurrNo') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [CurrNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrency', N'CurrSarf') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [CurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrency', N'Del') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrency', N'Name') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [Name] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblCurrency', N'Sheet_EsalCurrID') IS NULL ALTER TABLE [dbo].[TblCurrency] ADD [Sheet_EsalCurrID] bigint NULL DEFAULT 0

--[TblCurrencyEsalCharge]
IF OBJECT_ID(N'dbo.TblCurrencyEsalCharge', N'U') IS NULL CREATE TABLE [dbo].[TblCurrencyEsalCharge] (
    [ChargeID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Amount] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [CurrSarf] decimal(18,3) NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EsalID] bigint NULL DEFAULT 0,
    [LoadOnCost] decimal(18,3) NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [PayTreeID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SortOrder] int NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'Amount') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [Amount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'CurrID') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'CurrSarf') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [CurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'EsalID') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [EsalID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'LoadOnCost') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [LoadOnCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'Note') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'PayTreeID') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [PayTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'SortOrder') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [SortOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCurrencyEsalCharge', N'TreeID') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalCharge] ADD [TreeID] bigint NULL DEFAULT 0

--[TblCustomerGroup]
IF OBJECT_ID(N'dbo.TblCustomerGroup', N'U') IS NULL CREATE TABLE [dbo].[TblCustomerGroup] (
    [CustomerGroupID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CustomerEstehqaqDay] bigint NULL DEFAULT 0,
    [CustomerGroupName] nvarchar(250) NULL,
    [CustomerMaxMelsavel] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FatoraAddSarNisba] nvarchar(50) NULL,
    [FatoraSarType] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'CustomerEstehqaqDay') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [CustomerEstehqaqDay] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'CustomerGroupName') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [CustomerGroupName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'CustomerMaxMelsavel') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [CustomerMaxMelsavel] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'Del') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'EditDate') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'EditTime') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'EditUser') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'FatoraAddSarNisba') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [FatoraAddSarNisba] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'FatoraSarType') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [FatoraSarType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblCustomerGroup', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblCustomerGroup] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblCustomerGroupTree]
IF OBJECT_ID(N'dbo.TblCustomerGroupTree', N'U') IS NULL CREATE TABLE [dbo].[TblCustomerGroupTree] (
    [CustomerGroupID] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblCustomerGroupTree', N'CustomerGroupID') IS NULL ALTER TABLE [dbo].[TblCustomerGroupTree] ADD [CustomerGroupID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblCustomerGroupTree', N'TreeID') IS NULL ALTER TABLE [dbo].[TblCustomerGroupTree] ADD [TreeID] bigint NULL DEFAULT 0

--[TblDocEiada]
IF OBJECT_ID(N'dbo.TblDocEiada', N'U') IS NULL CREATE TABLE [dbo].[TblDocEiada] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblDocEiada', N'Del') IS NULL ALTER TABLE [dbo].[TblDocEiada] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocEiada', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblDocEiada] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblDocEiada', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblDocEiada] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocEiada', N'DocNo') IS NULL ALTER TABLE [dbo].[TblDocEiada] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocEiada', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblDocEiada] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocEiada', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblDocEiada] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocEiada', N'ItemID') IS NULL ALTER TABLE [dbo].[TblDocEiada] ADD [ItemID] bigint NULL DEFAULT 0

--[TblDoctor]
IF OBJECT_ID(N'dbo.TblDoctor', N'U') IS NULL CREATE TABLE [dbo].[TblDoctor] (
    [CallNisba] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocCallNisba] nvarchar(250) NULL,
    [DocName] nvarchar(250) NULL,
    [DocNisba] nvarchar(250) NULL,
    [DocNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [MorajaDay] bigint NULL DEFAULT 0,
    [PriceExamNo] decimal(18,3) NULL DEFAULT 0,
    [PriceNo] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Takhasos] nvarchar(250) NULL,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblDoctor', N'CallNisba') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [CallNisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctor', N'Del') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctor', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctor', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctor', N'DocCallNisba') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [DocCallNisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctor', N'DocName') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [DocName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctor', N'DocNisba') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [DocNisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctor', N'DocNo') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctor', N'EditDate') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctor', N'EditTime') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctor', N'EditUser') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctor', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctor', N'MorajaDay') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [MorajaDay] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctor', N'PriceExamNo') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [PriceExamNo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctor', N'PriceNo') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [PriceNo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctor', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctor', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctor', N'Takhasos') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [Takhasos] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctor', N'TreeID') IS NULL ALTER TABLE [dbo].[TblDoctor] ADD [TreeID] bigint NULL DEFAULT 0

--[TblDoctorEncounter]
IF OBJECT_ID(N'dbo.TblDoctorEncounter', N'U') IS NULL CREATE TABLE [dbo].[TblDoctorEncounter] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AmendmentReason] nvarchar(max) NULL,
    [AssessmentSummary] nvarchar(250) NULL,
    [ChiefComplaint] nvarchar(250) NULL,
    [CompletedDate] date NULL,
    [CompletedTime] time(7) NULL,
    [CompletedUser] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [EncounterDate] datetime NULL,
    [EncounterTime] datetime NULL,
    [EncounterType] nvarchar(250) NULL,
    [EnterNo] bigint NULL DEFAULT 0,
    [EpisodeID] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [FollowUpDate] datetime NULL,
    [IsCompleted] bit NULL DEFAULT 0,
    [ObjectiveSummary] nvarchar(250) NULL,
    [ParentEncounterID] bigint NULL DEFAULT 0,
    [PatientInstructions] nvarchar(250) NULL,
    [PlanSummary] nvarchar(250) NULL,
    [RowVersion] rowversion NOT NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0,
    [SignedDate] datetime NULL,
    [SignedTime] datetime NULL,
    [SignedUser] decimal(18,3) NULL DEFAULT 0,
    [Status] nvarchar(250) NULL,
    [SubjectiveSummary] nvarchar(250) NULL,
    [VersionNo] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'AmendmentReason') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [AmendmentReason] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'AssessmentSummary') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [AssessmentSummary] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'ChiefComplaint') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [ChiefComplaint] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'CompletedDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [CompletedDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'CompletedTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [CompletedTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'CompletedUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [CompletedUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'Del') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'DocNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'EditDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'EditTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'EditUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'EncounterDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [EncounterDate] datetime NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'EncounterTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [EncounterTime] datetime NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'EncounterType') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [EncounterType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'EpisodeID') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [EpisodeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'FollowUpDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [FollowUpDate] datetime NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'IsCompleted') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [IsCompleted] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'ObjectiveSummary') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [ObjectiveSummary] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'ParentEncounterID') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [ParentEncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'PatientInstructions') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [PatientInstructions] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'PlanSummary') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [PlanSummary] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'RowVersion') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [RowVersion] rowversion NOT NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'SickNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'SignedDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [SignedDate] datetime NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'SignedTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [SignedTime] datetime NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'SignedUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [SignedUser] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'Status') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [Status] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'SubjectiveSummary') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [SubjectiveSummary] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounter', N'VersionNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounter] ADD [VersionNo] nvarchar(250) NULL

--[TblDoctorEncounterAudit]
IF OBJECT_ID(N'dbo.TblDoctorEncounterAudit', N'U') IS NULL CREATE TABLE [dbo].[TblDoctorEncounterAudit] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ActingDocNo] bigint NULL DEFAULT 0,
    [ActionKind] nvarchar(50) NULL,
    [ComputerName] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DetailText] nvarchar(max) NULL,
    [EncounterID] bigint NULL DEFAULT 0,
    [EventDate] date NULL,
    [EventText] nvarchar(max) NULL,
    [EventTime] time(7) NULL,
    [EventType] nvarchar(100) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Section] nvarchar(200) NULL,
    [SickNo] bigint NULL DEFAULT 0,
    [UserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'ActingDocNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [ActingDocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'ActionKind') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [ActionKind] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'ComputerName') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [ComputerName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'Del') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'DetailText') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [DetailText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'EncounterID') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [EncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'EventDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [EventDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'EventText') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [EventText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'EventTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [EventTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'EventType') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [EventType] nvarchar(100) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'Section') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [Section] nvarchar(200) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'SickNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterAudit', N'UserNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterAudit] ADD [UserNo] bigint NULL DEFAULT 0

--[TblDoctorEncounterDiagnosis]
IF OBJECT_ID(N'dbo.TblDoctorEncounterDiagnosis', N'U') IS NULL CREATE TABLE [dbo].[TblDoctorEncounterDiagnosis] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AddToProblemList] nvarchar(250) NULL,
    [BodySite] nvarchar(250) NULL,
    [ClinicalStatus] nvarchar(250) NULL,
    [CodeDisplay] nvarchar(250) NULL,
    [CodeSystem] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DiagnosisCode] nvarchar(250) NULL,
    [DiagnosisText] nvarchar(max) NULL,
    [DiagnosisType] bigint NULL DEFAULT 0,
    [EncounterID] bigint NULL DEFAULT 0,
    [IsPrimary] bit NULL DEFAULT 0,
    [Laterality] nvarchar(250) NULL,
    [Notes] nvarchar(max) NULL,
    [OnsetDate] datetime NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SequenceNo] bigint NULL DEFAULT 0,
    [Severity] varchar(20) NULL,
    [VerificationStatus] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'AddToProblemList') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [AddToProblemList] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'BodySite') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [BodySite] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'ClinicalStatus') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [ClinicalStatus] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'CodeDisplay') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [CodeDisplay] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'CodeSystem') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [CodeSystem] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'Del') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'DiagnosisCode') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [DiagnosisCode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'DiagnosisText') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [DiagnosisText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'DiagnosisType') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [DiagnosisType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'EncounterID') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [EncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'IsPrimary') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [IsPrimary] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'Laterality') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [Laterality] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'Notes') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [Notes] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'OnsetDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [OnsetDate] datetime NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'SequenceNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [SequenceNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'Severity') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [Severity] varchar(20) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterDiagnosis', N'VerificationStatus') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterDiagnosis] ADD [VerificationStatus] nvarchar(250) NULL

--[TblDoctorEncounterFieldValue]
IF OBJECT_ID(N'dbo.TblDoctorEncounterFieldValue', N'U') IS NULL CREATE TABLE [dbo].[TblDoctorEncounterFieldValue] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EncounterID] bigint NULL DEFAULT 0,
    [FieldKey] nvarchar(250) NULL,
    [FormID] bigint NULL DEFAULT 0,
    [FormVersionNo] nvarchar(250) NULL,
    [RepeatIndex] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ValueDate] datetime NULL,
    [ValueNumber] decimal(18,3) NULL DEFAULT 0,
    [ValueText] nvarchar(max) NULL,
    [ValueType] nvarchar(50) NULL)
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'Del') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'EditDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'EditTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'EditUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'EncounterID') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [EncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'FieldKey') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [FieldKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'FormID') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [FormID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'FormVersionNo') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [FormVersionNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'RepeatIndex') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [RepeatIndex] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'ValueDate') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [ValueDate] datetime NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'ValueNumber') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [ValueNumber] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'ValueText') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [ValueText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblDoctorEncounterFieldValue', N'ValueType') IS NULL ALTER TABLE [dbo].[TblDoctorEncounterFieldValue] ADD [ValueType] nvarchar(50) NULL

--[TblDocType]
IF OBJECT_ID(N'dbo.TblDocType', N'U') IS NULL CREATE TABLE [dbo].[TblDocType] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DocType] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblDocType', N'Del') IS NULL ALTER TABLE [dbo].[TblDocType] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocType', N'DocType') IS NULL ALTER TABLE [dbo].[TblDocType] ADD [DocType] nvarchar(250) NULL

--[TblDocumentLink]
IF OBJECT_ID(N'dbo.TblDocumentLink', N'U') IS NULL CREATE TABLE [dbo].[TblDocumentLink] (
    [LinkID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [LinkKind] bigint NULL DEFAULT 0,
    [Origin] nvarchar(250) NULL,
    [Qty] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SourceDocType] bigint NULL DEFAULT 0,
    [SourceFatoraID] bigint NULL DEFAULT 0,
    [SourceLineID] bigint NULL DEFAULT 0,
    [TargetDocType] bigint NULL DEFAULT 0,
    [TargetFatoraID] bigint NULL DEFAULT 0,
    [TargetLineID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblDocumentLink', N'Del') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentLink', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblDocumentLink', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDocumentLink', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentLink', N'LinkKind') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [LinkKind] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentLink', N'Origin') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [Origin] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDocumentLink', N'Qty') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [Qty] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentLink', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblDocumentLink', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblDocumentLink', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentLink', N'SourceDocType') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [SourceDocType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentLink', N'SourceFatoraID') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [SourceFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentLink', N'SourceLineID') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [SourceLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentLink', N'TargetDocType') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [TargetDocType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentLink', N'TargetFatoraID') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [TargetFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentLink', N'TargetLineID') IS NULL ALTER TABLE [dbo].[TblDocumentLink] ADD [TargetLineID] bigint NULL DEFAULT 0

--[TblDocumentType]
IF OBJECT_ID(N'dbo.TblDocumentType', N'U') IS NULL CREATE TABLE [dbo].[TblDocumentType] (
    [DocumentType] bigint NULL DEFAULT 0,
    [DocumentTypeName] nvarchar(250) NULL,
    [TblNoName] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblDocumentType', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblDocumentType] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblDocumentType', N'DocumentTypeName') IS NULL ALTER TABLE [dbo].[TblDocumentType] ADD [DocumentTypeName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblDocumentType', N'TblNoName') IS NULL ALTER TABLE [dbo].[TblDocumentType] ADD [TblNoName] nvarchar(250) NULL

--[TblEiada]
IF OBJECT_ID(N'dbo.TblEiada', N'U') IS NULL CREATE TABLE [dbo].[TblEiada] (
    [EiadaNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AllDocExam] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaName] nvarchar(250) NULL,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [MostatmerNisba] nvarchar(250) NULL,
    [MostatmerNum] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [StoreID] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblEiada', N'AllDocExam') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [AllDocExam] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEiada', N'Del') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiada', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblEiada', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiada', N'EditDate') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblEiada', N'EditTime') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblEiada', N'EditUser') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiada', N'EiadaName') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [EiadaName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEiada', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiada', N'MostatmerNisba') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [MostatmerNisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEiada', N'MostatmerNum') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [MostatmerNum] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiada', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblEiada', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblEiada', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiada', N'StoreID') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [StoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiada', N'TreeID') IS NULL ALTER TABLE [dbo].[TblEiada] ADD [TreeID] bigint NULL DEFAULT 0

--[TblEiadaType]
IF OBJECT_ID(N'dbo.TblEiadaType', N'U') IS NULL CREATE TABLE [dbo].[TblEiadaType] (
    [EiadaTypeNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaTypeName] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblEiadaType', N'Del') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiadaType', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblEiadaType', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiadaType', N'EditDate') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblEiadaType', N'EditTime') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblEiadaType', N'EditUser') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiadaType', N'EiadaTypeName') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [EiadaTypeName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEiadaType', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblEiadaType', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblEiadaType', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEiadaType', N'TreeID') IS NULL ALTER TABLE [dbo].[TblEiadaType] ADD [TreeID] bigint NULL DEFAULT 0

--[TblEsal]
IF OBJECT_ID(N'dbo.TblEsal', N'U') IS NULL CREATE TABLE [dbo].[TblEsal] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BranchID] bigint NULL DEFAULT 0,
    [CurrCost_da] decimal(18,3) NULL DEFAULT 0,
    [CurrCost_ma] decimal(18,3) NULL DEFAULT 0,
    [CurrEsalAlkhasm] decimal(18,3) NULL DEFAULT 0,
    [CurrEsalAlQema] decimal(18,3) NULL DEFAULT 0,
    [CurrEsalAlQema_da] decimal(18,3) NULL DEFAULT 0,
    [CurrEsalAlQema_ma] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [CurrID_da] bigint NULL DEFAULT 0,
    [CurrID_ma] bigint NULL DEFAULT 0,
    [CurrSarf] decimal(18,3) NULL DEFAULT 0,
    [CurrSarf_da] decimal(18,3) NULL DEFAULT 0,
    [CurrSarf_ma] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocumentClassification] smallint NULL DEFAULT 0,
    [DocumentDate] datetime NULL,
    [DocumentNo] nvarchar(200) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [DocumentWait] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EsalAlkhasm] decimal(18,3) NULL DEFAULT 0,
    [EsalAlQema] decimal(18,3) NULL DEFAULT 0,
    [EsalAlQema_da] decimal(18,3) NULL DEFAULT 0,
    [EsalAlQema_ma] decimal(18,3) NULL DEFAULT 0,
    [EsalID] bigint NULL DEFAULT 0,
    [EsalNote] nvarchar(max) NULL,
    [EsalPrinted] int NULL DEFAULT 0,
    [EsalSarfTypeWelvezoDriver] decimal(18,3) NULL DEFAULT 0,
    [EsalSarfWelvezoDriver] decimal(18,3) NULL DEFAULT 0,
    [Family] nvarchar(250) NULL,
    [FatoraID] bigint NULL DEFAULT 0,
    [FatoraMasrofID] bigint NULL DEFAULT 0,
    [FatoraType] bigint NULL DEFAULT 0,
    [GarmetraAmalID] bigint NULL DEFAULT 0,
    [IsReEnterQema_ma] bit NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [KeyId] bigint NULL DEFAULT 0,
    [OfflineRef] nvarchar(250) NULL,
    [ProjectID] bigint NULL DEFAULT 0,
    [ProjectItemID] bigint NULL DEFAULT 0,
    [QaidID] bigint NULL DEFAULT 0,
    [ReminderDate] datetime NULL,
    [ReminderNote] nvarchar(max) NULL,
    [ReminderTime] datetime NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ShiftID] bigint NULL DEFAULT 0,
    [SumCurrCost_da] decimal(18,3) NULL DEFAULT 0,
    [SumCurrCost_ma] decimal(18,3) NULL DEFAULT 0,
    [TreeCostID] bigint NULL DEFAULT 0,
    [TreeCostID_da] bigint NULL DEFAULT 0,
    [TreeCostID_ma] bigint NULL DEFAULT 0,
    [TreeID_Customer] bigint NULL DEFAULT 0,
    [TreeID_da] bigint NULL DEFAULT 0,
    [TreeID_ma] bigint NULL DEFAULT 0,
    [TreeName_da] nvarchar(250) NULL,
    [WelvezoDriverID] bigint NULL DEFAULT 0,
    [WelvezoNaqlCityID] bigint NULL DEFAULT 0,
    [WelvezoNaqlListID] bigint NULL DEFAULT 0,
    [WelvezoReturnQaidID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblEsal', N'BranchID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrCost_da') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrCost_da] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrCost_ma') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrCost_ma] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrEsalAlkhasm') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrEsalAlkhasm] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrEsalAlQema') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrEsalAlQema] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrEsalAlQema_da') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrEsalAlQema_da] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrEsalAlQema_ma') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrEsalAlQema_ma] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrID_da') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrID_da] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrID_ma') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrID_ma] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrSarf') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrSarf_da') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrSarf_da] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'CurrSarf_ma') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [CurrSarf_ma] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'Del') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblEsal', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblEsal', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'DocumentClassification') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [DocumentClassification] smallint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'DocumentDate') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [DocumentDate] datetime NULL
IF COL_LENGTH(N'dbo.TblEsal', N'DocumentNo') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [DocumentNo] nvarchar(200) NULL
IF COL_LENGTH(N'dbo.TblEsal', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'DocumentWait') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [DocumentWait] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'EditDate') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblEsal', N'EditTime') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblEsal', N'EditUser') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'EsalAlkhasm') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EsalAlkhasm] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'EsalAlQema') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EsalAlQema] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'EsalAlQema_da') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EsalAlQema_da] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'EsalAlQema_ma') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EsalAlQema_ma] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'EsalID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EsalID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'EsalNote') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EsalNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblEsal', N'EsalPrinted') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EsalPrinted] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'EsalSarfTypeWelvezoDriver') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EsalSarfTypeWelvezoDriver] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'EsalSarfWelvezoDriver') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [EsalSarfWelvezoDriver] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'Family') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [Family] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEsal', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'FatoraMasrofID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [FatoraMasrofID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'FatoraType') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [FatoraType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'GarmetraAmalID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [GarmetraAmalID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'IsReEnterQema_ma') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [IsReEnterQema_ma] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'ItemID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'KeyId') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [KeyId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'OfflineRef') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [OfflineRef] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEsal', N'ProjectID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [ProjectID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'ProjectItemID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [ProjectItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'QaidID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'ReminderDate') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [ReminderDate] datetime NULL
IF COL_LENGTH(N'dbo.TblEsal', N'ReminderNote') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [ReminderNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblEsal', N'ReminderTime') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [ReminderTime] datetime NULL
IF COL_LENGTH(N'dbo.TblEsal', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblEsal', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblEsal', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'ShiftID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [ShiftID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'SumCurrCost_da') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [SumCurrCost_da] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'SumCurrCost_ma') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [SumCurrCost_ma] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'TreeCostID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [TreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'TreeCostID_da') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [TreeCostID_da] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'TreeCostID_ma') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [TreeCostID_ma] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'TreeID_Customer') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [TreeID_Customer] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'TreeID_da') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [TreeID_da] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'TreeID_ma') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [TreeID_ma] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'TreeName_da') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [TreeName_da] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEsal', N'WelvezoDriverID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [WelvezoDriverID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'WelvezoNaqlCityID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [WelvezoNaqlCityID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'WelvezoNaqlListID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [WelvezoNaqlListID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsal', N'WelvezoReturnQaidID') IS NULL ALTER TABLE [dbo].[TblEsal] ADD [WelvezoReturnQaidID] bigint NULL DEFAULT 0

--[TblEsalAndFatora]
IF OBJECT_ID(N'dbo.TblEsalAndFatora', N'U') IS NULL CREATE TABLE [dbo].[TblEsalAndFatora] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [EsalDocumentType] bigint NULL DEFAULT 0,
    [EsalID] bigint NULL DEFAULT 0,
    [FatoraDocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblEsalAndFatora', N'EsalDocumentType') IS NULL ALTER TABLE [dbo].[TblEsalAndFatora] ADD [EsalDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsalAndFatora', N'EsalID') IS NULL ALTER TABLE [dbo].[TblEsalAndFatora] ADD [EsalID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsalAndFatora', N'FatoraDocumentType') IS NULL ALTER TABLE [dbo].[TblEsalAndFatora] ADD [FatoraDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEsalAndFatora', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblEsalAndFatora] ADD [FatoraID] bigint NULL DEFAULT 0

--[TblEwa]
IF OBJECT_ID(N'dbo.TblEwa', N'U') IS NULL CREATE TABLE [dbo].[TblEwa] (
    [AlqesmName] nvarchar(250) NULL,
    [BedNo] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [EnterDate] datetime NULL,
    [EnterNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [EnterTime] datetime NULL,
    [ExitDate] datetime NULL,
    [ExitTime] datetime NULL,
    [FileExit] decimal(18,3) NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [RoomChargeUnit] nvarchar(250) NULL,
    [RoomInvoiceDays] int NULL DEFAULT 0,
    [RoomInvoiceDocumentType] bigint NULL DEFAULT 0,
    [RoomInvoiceID] bigint NULL DEFAULT 0,
    [RoomNo] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblEwa', N'AlqesmName') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [AlqesmName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEwa', N'BedNo') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [BedNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEwa', N'Del') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblEwa', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'DocNo') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'EditDate') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblEwa', N'EditTime') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblEwa', N'EditUser') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'EnterDate') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [EnterDate] datetime NULL
IF COL_LENGTH(N'dbo.TblEwa', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'EnterTime') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [EnterTime] datetime NULL
IF COL_LENGTH(N'dbo.TblEwa', N'ExitDate') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [ExitDate] datetime NULL
IF COL_LENGTH(N'dbo.TblEwa', N'ExitTime') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [ExitTime] datetime NULL
IF COL_LENGTH(N'dbo.TblEwa', N'FileExit') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [FileExit] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'ItemID') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'Note') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblEwa', N'RoomChargeUnit') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [RoomChargeUnit] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEwa', N'RoomInvoiceDays') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [RoomInvoiceDays] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'RoomInvoiceDocumentType') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [RoomInvoiceDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'RoomInvoiceID') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [RoomInvoiceID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'RoomNo') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [RoomNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblEwa', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblEwa', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblEwa', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblEwa', N'SickNo') IS NULL ALTER TABLE [dbo].[TblEwa] ADD [SickNo] bigint NULL DEFAULT 0

--[TblFatora]
IF OBJECT_ID(N'dbo.TblFatora', N'U') IS NULL CREATE TABLE [dbo].[TblFatora] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BillState] bigint NULL DEFAULT 0,
    [BranchID] bigint NULL DEFAULT 0,
    [CheckInDate] datetime NULL,
    [CheckOutDate] datetime NULL,
    [CompanyID] bigint NULL DEFAULT 0,
    [CurrFatoraAlbaqy] decimal(18,3) NULL DEFAULT 0,
    [CurrFatoraAlkhasm] decimal(18,3) NULL DEFAULT 0,
    [CurrFatoraAlmadfo] decimal(18,3) NULL DEFAULT 0,
    [CurrFatoraAlmadfoCard] decimal(18,3) NULL DEFAULT 0,
    [CurrFatoraAlsafy] decimal(18,3) NULL DEFAULT 0,
    [CurrFatoraTotal] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [CurrSarf] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocumentClassification] smallint NULL DEFAULT 0,
    [DocumentDate] datetime NULL,
    [DocumentDateSadad] datetime NULL,
    [DocumentDateTaslem] datetime NULL,
    [DocumentID] bigint NULL DEFAULT 0,
    [DocumentNo] nvarchar(200) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [DocumentWait] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EsalID] bigint NULL DEFAULT 0,
    [EstehqaqDate] datetime NULL,
    [EstelamType] bigint NULL DEFAULT 0,
    [ExpectedDate] datetime NULL,
    [ExpenseAllocationMode] bigint NULL DEFAULT 0,
    [Family] nvarchar(250) NULL,
    [FatoraAlbaqy] decimal(18,3) NULL DEFAULT 0,
    [FatoraAlkhasm] decimal(18,3) NULL DEFAULT 0,
    [FatoraAlmadfo] decimal(18,3) NULL DEFAULT 0,
    [FatoraAlmadfoCard] decimal(18,3) NULL DEFAULT 0,
    [FatoraAlsafy] decimal(18,3) NULL DEFAULT 0,
    [FatoraBusy] decimal(18,3) NULL DEFAULT 0,
    [FatoraBusyHost] nvarchar(250) NULL,
    [FatoraBusyUntil] datetime NULL,
    [FatoraBusyUser] bigint NULL DEFAULT 0,
    [FatoraDetailsNote] nvarchar(max) NULL,
    [FatoraDocumentType] bigint NULL DEFAULT 0,
    [FatoraGarmetraDocumentType] bigint NULL DEFAULT 0,
    [FatoraGarmetraPayShraID] bigint NULL DEFAULT 0,
    [FatoraGridNote] nvarchar(max) NULL,
    [FatoraID] bigint NULL DEFAULT 0,
    [FatoraNote] nvarchar(max) NULL,
    [FatoraPayShraID] bigint NULL DEFAULT 0,
    [FatoraPrinted] int NULL DEFAULT 0,
    [FatoraTotal] decimal(18,3) NULL DEFAULT 0,
    [FatoraType] bigint NULL DEFAULT 0,
    [FinancialTxnID] bigint NULL DEFAULT 0,
    [FromStoreID] bigint NULL DEFAULT 0,
    [FromTreeCostID] bigint NULL DEFAULT 0,
    [FulfilState] bigint NULL DEFAULT 0,
    [GarmetraAmalHarakaType] bigint NULL DEFAULT 0,
    [GarmetraAmalID] bigint NULL DEFAULT 0,
    [HajezDocumentType] bigint NULL DEFAULT 0,
    [HajezID] bigint NULL DEFAULT 0,
    [HasMarbleDetails] bit NULL DEFAULT 0,
    [KeyId] bigint NULL DEFAULT 0,
    [ManufacturingBatchVersion] decimal(18,3) NULL DEFAULT 0,
    [Net] decimal(18,3) NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [OfflineRef] nvarchar(250) NULL,
    [OrderClosedBy] nvarchar(250) NULL,
    [OrderPathID] bigint NULL DEFAULT 0,
    [OrderState] bigint NULL DEFAULT 0,
    [ProjectID] bigint NULL DEFAULT 0,
    [ProjectItemID] bigint NULL DEFAULT 0,
    [QaidID] bigint NULL DEFAULT 0,
    [RealCheckOutDate] datetime NULL,
    [RolloverID] bigint NULL DEFAULT 0,
    [RoomID] bigint NULL DEFAULT 0,
    [RoomStatus] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Sheet] nvarchar(250) NULL,
    [SheetID] bigint NULL DEFAULT 0,
    [ShiftID] bigint NULL DEFAULT 0,
    [ShippingComID] bigint NULL DEFAULT 0,
    [SourcePrescriptionID] bigint NULL DEFAULT 0,
    [StoreID] bigint NULL DEFAULT 0,
    [ToStoreID] bigint NULL DEFAULT 0,
    [Total] decimal(18,3) NULL DEFAULT 0,
    [ToTreeCostID] bigint NULL DEFAULT 0,
    [TreeCostID] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0,
    [TreeID_2] bigint NULL DEFAULT 0,
    [TreeID_Card] bigint NULL DEFAULT 0,
    [TreeID_Khazena] bigint NULL DEFAULT 0,
    [TreeID_Mandob] bigint NULL DEFAULT 0,
    [UserNo] bigint NULL DEFAULT 0,
    [VarianceAwaiting] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblFatora', N'BillState') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [BillState] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'BranchID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'CheckInDate') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CheckInDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFatora', N'CheckOutDate') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CheckOutDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFatora', N'CompanyID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CompanyID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'CurrFatoraAlbaqy') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CurrFatoraAlbaqy] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'CurrFatoraAlkhasm') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CurrFatoraAlkhasm] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'CurrFatoraAlmadfo') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CurrFatoraAlmadfo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'CurrFatoraAlmadfoCard') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CurrFatoraAlmadfoCard] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'CurrFatoraAlsafy') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CurrFatoraAlsafy] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'CurrFatoraTotal') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CurrFatoraTotal] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'CurrID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'CurrSarf') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [CurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'Del') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblFatora', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'DocumentClassification') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DocumentClassification] smallint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'DocumentDate') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DocumentDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFatora', N'DocumentDateSadad') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DocumentDateSadad] datetime NULL
IF COL_LENGTH(N'dbo.TblFatora', N'DocumentDateTaslem') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DocumentDateTaslem] datetime NULL
IF COL_LENGTH(N'dbo.TblFatora', N'DocumentID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'DocumentNo') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DocumentNo] nvarchar(200) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'DocumentWait') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [DocumentWait] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'EditDate') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblFatora', N'EditTime') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'EditUser') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'EsalID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [EsalID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'EstehqaqDate') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [EstehqaqDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFatora', N'EstelamType') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [EstelamType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'ExpectedDate') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [ExpectedDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFatora', N'ExpenseAllocationMode') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [ExpenseAllocationMode] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'Family') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [Family] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraAlbaqy') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraAlbaqy] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraAlkhasm') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraAlkhasm] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraAlmadfo') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraAlmadfo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraAlmadfoCard') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraAlmadfoCard] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraAlsafy') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraAlsafy] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraBusy') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraBusy] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraBusyHost') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraBusyHost] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraBusyUntil') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraBusyUntil] datetime NULL
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraBusyUser') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraBusyUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraDetailsNote') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraDetailsNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraDocumentType') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraGarmetraDocumentType') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraGarmetraDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraGarmetraPayShraID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraGarmetraPayShraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraGarmetraPayShraType') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraGarmetraPayShraType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraGridNote') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraGridNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraNote') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraPayShraID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraPayShraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraPayShraType') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraPayShraType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraPrinted') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraPrinted] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraTotal') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraTotal] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FatoraType') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FatoraType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FinancialTxnID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FinancialTxnID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FromStoreID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FromStoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FromTreeCostID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FromTreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'FulfilState') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [FulfilState] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'GarmetraAmalHarakaType') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [GarmetraAmalHarakaType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'GarmetraAmalID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [GarmetraAmalID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'HajezDocumentType') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [HajezDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'HajezID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [HajezID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'HasMarbleDetails') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [HasMarbleDetails] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'KeyId') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [KeyId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'ManufacturingBatchVersion') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [ManufacturingBatchVersion] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'Net') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [Net] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'Note') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'OfflineRef') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [OfflineRef] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'OrderClosedBy') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [OrderClosedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'OrderPathID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [OrderPathID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'OrderState') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [OrderState] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'ProjectID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [ProjectID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'ProjectItemID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [ProjectItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'QaidID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'RealCheckOutDate') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [RealCheckOutDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFatora', N'RolloverID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [RolloverID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'RoomID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [RoomID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'RoomStatus') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [RoomStatus] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblFatora', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [SaveTime] time NULL
IF COL_LENGTH(N'dbo.TblFatora', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'Sheet') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [Sheet] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatora', N'SheetID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [SheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'ShiftID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [ShiftID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'ShippingComID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [ShippingComID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'SourcePrescriptionID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [SourcePrescriptionID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'StoreID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [StoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'ToStoreID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [ToStoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'Total') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [Total] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'ToTreeCostID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [ToTreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'TreeCostID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [TreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'TreeID') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [TreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'TreeID_2') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [TreeID_2] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'TreeID_Card') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [TreeID_Card] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'TreeID_Khazena') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [TreeID_Khazena] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'TreeID_Mandob') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [TreeID_Mandob] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'UserNo') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [UserNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatora', N'VarianceAwaiting') IS NULL ALTER TABLE [dbo].[TblFatora] ADD [VarianceAwaiting] nvarchar(250) NULL

--[TblFatoraCostSource]
IF OBJECT_ID(N'dbo.TblFatoraCostSource', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraCostSource] (
    [BaseAmount] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [SourceDocumentID] bigint NULL DEFAULT 0,
    [SourceDocumentType] bigint NULL DEFAULT 0,
    [SourceKind] nvarchar(50) NULL,
    [SourceLineID] bigint NULL DEFAULT 0,
    [SourceQaidID] bigint NULL DEFAULT 0,
    [SourceTreeCostID] bigint NULL DEFAULT 0,
    [SourceTreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'BaseAmount') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [BaseAmount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'Del') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'SourceDocumentID') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [SourceDocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'SourceDocumentType') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [SourceDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'SourceKind') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [SourceKind] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'SourceLineID') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [SourceLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'SourceQaidID') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [SourceQaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'SourceTreeCostID') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [SourceTreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraCostSource', N'SourceTreeID') IS NULL ALTER TABLE [dbo].[TblFatoraCostSource] ADD [SourceTreeID] bigint NULL DEFAULT 0

--[TblFatoraExpense]
IF OBJECT_ID(N'dbo.TblFatoraExpense', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraExpense] (
    [ExpenseID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CurrCredit] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [CurrSarf] decimal(18,3) NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [Latin1_General_100_BIN2] nvarchar(250) NULL,
    [Note] nvarchar(max) NULL,
    [RowVersion] rowversion NOT NULL,
    [SortOrder] int NULL DEFAULT 0,
    [SourceProductID] bigint NULL DEFAULT 0,
    [TemplateExpenseID] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'CurrCredit') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [CurrCredit] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'CurrID') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'CurrSarf') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [CurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'Latin1_General_100_BIN2') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [Latin1_General_100_BIN2] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'Note') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'RowVersion') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [RowVersion] rowversion NOT NULL
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'SortOrder') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [SortOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'SourceProductID') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [SourceProductID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'TemplateExpenseID') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [TemplateExpenseID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraExpense', N'TreeID') IS NULL ALTER TABLE [dbo].[TblFatoraExpense] ADD [TreeID] bigint NULL DEFAULT 0

--[TblFatoraHaraka]
IF OBJECT_ID(N'dbo.TblFatoraHaraka', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraHaraka] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Aladad] decimal(18,3) NULL DEFAULT 0,
    [Alard] decimal(18,3) NULL DEFAULT 0,
    [Alertefa] decimal(18,3) NULL DEFAULT 0,
    [Alhozma] nvarchar(250) NULL,
    [Almadfo] decimal(18,3) NULL DEFAULT 0,
    [AltahmelQema] decimal(18,3) NULL DEFAULT 0,
    [Altol] decimal(18,3) NULL DEFAULT 0,
    [BarcodeID] bigint NULL DEFAULT 0,
    [BranchID] bigint NULL DEFAULT 0,
    [CarIDNo] nvarchar(250) NULL,
    [CostAllocationPercent] decimal(18,3) NULL DEFAULT 0,
    [CostBeforeExpenses] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [CurrSar] decimal(18,3) NULL DEFAULT 0,
    [CurrSarf] decimal(18,3) NULL DEFAULT 0,
    [CysarexBarcode] nvarchar(250) NULL,
    [CysarexBarcodeID] bigint NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [DocumentWait] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [ExpectedDate] datetime NULL,
    [ExpenseAllocated] decimal(18,3) NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [FatoraKmia] decimal(18,3) NULL DEFAULT 0,
    [GarmetraAmalID] bigint NULL DEFAULT 0,
    [GiftOfIDNumber] bigint NULL DEFAULT 0,
    [HideRow] bit NULL DEFAULT 0,
    [HospitalInfo] nvarchar(250) NULL,
    [InventoryCostTotal] decimal(18,3) NULL DEFAULT 0,
    [IsEntajRow] bit NULL DEFAULT 0,
    [ItemAledafat] nvarchar(250) NULL,
    [ItemAlKhasm] decimal(18,3) NULL DEFAULT 0,
    [ItemBayan] nvarchar(250) NULL,
    [ItemCost] decimal(21,6) NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [ItemName] nvarchar(max) NULL,
    [JardCalcVersion] bigint NULL DEFAULT 0,
    [KhedmaDate] datetime NULL,
    [Kmia] decimal(18,3) NULL DEFAULT 0,
    [KmiaJard] decimal(18,3) NULL DEFAULT 0,
    [KmiaPay] decimal(18,3) NULL DEFAULT 0,
    [KmiaShra] decimal(18,3) NULL DEFAULT 0,
    [LabMahlolNo] bigint NULL DEFAULT 0,
    [LabResult] nvarchar(250) NULL,
    [LineIndex] bigint NULL DEFAULT 0,
    [ManualExpenseAllocation] nvarchar(250) NULL,
    [MarbleGroupID] uniqueidentifier NULL,
    [MarbleUnitName] nvarchar(250) NULL,
    [MaxUnitKmia] decimal(18,3) NULL DEFAULT 0,
    [MedicalServiceID] uniqueidentifier NULL,
    [MontajItemNisba] nvarchar(250) NULL,
    [Note] nvarchar(max) NULL,
    [Printed] int NULL DEFAULT 0,
    [ProjectID] bigint NULL DEFAULT 0,
    [ProjectItemID] bigint NULL DEFAULT 0,
    [QaidID] bigint NULL DEFAULT 0,
    [RecNote] nvarchar(max) NULL,
    [Sar] decimal(18,3) NULL DEFAULT 0,
    [SaveUser] bigint NULL DEFAULT 0,
    [SilaLineOrder] bigint NULL DEFAULT 0,
    [SlahiaDate] date NULL,
    [StoreID] bigint NULL DEFAULT 0,
    [StoreName] nvarchar(max) NULL,
    [Sum] decimal(18,3) NULL DEFAULT 0,
    [SumAlmadfo] decimal(18,3) NULL DEFAULT 0,
    [TreeCostID] bigint NULL DEFAULT 0,
    [UnitID] bigint NULL DEFAULT 0,
    [UnitKmia] decimal(18,3) NULL DEFAULT 0,
    [VelratoLineOrder] bigint NULL DEFAULT 0,
    [WasteOfIDNumber] bigint NULL,
    [WastePercent] decimal(18,3) NULL DEFAULT 0,
    [WorkspaceMovement] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Aladad') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Aladad] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Alard') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Alard] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Alertefa') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Alertefa] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Alhozma') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Alhozma] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Almadfo') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Almadfo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'AltahmelQema') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [AltahmelQema] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Altol') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Altol] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'BarcodeID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [BarcodeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'BranchID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'CarIDNo') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [CarIDNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'CostAllocationPercent') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [CostAllocationPercent] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'CostBeforeExpenses') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [CostBeforeExpenses] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'CurrID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'CurrSar') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [CurrSar] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'CurrSarf') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [CurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'CysarexBarcode') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [CysarexBarcode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'CysarexBarcodeID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [CysarexBarcodeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'DocNo') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'DocumentWait') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [DocumentWait] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'EditDate') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'EditTime') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ExpectedDate') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ExpectedDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ExpenseAllocated') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ExpenseAllocated] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'FatoraKmia') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [FatoraKmia] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'GarmetraAmalID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [GarmetraAmalID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'GiftOfIDNumber') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [GiftOfIDNumber] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'HideRow') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [HideRow] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'HospitalInfo') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [HospitalInfo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'InventoryCostTotal') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [InventoryCostTotal] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'IsEntajRow') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [IsEntajRow] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ItemAledafat') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ItemAledafat] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ItemAlKhasm') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ItemAlKhasm] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ItemBayan') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ItemBayan] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ItemCost') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ItemCost] decimal(21,6) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ItemID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ItemName') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ItemName] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'JardCalcVersion') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [JardCalcVersion] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'KhedmaDate') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [KhedmaDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Kmia') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Kmia] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'KmiaJard') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [KmiaJard] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'KmiaPay') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [KmiaPay] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'KmiaShra') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [KmiaShra] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'LabMahlolNo') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [LabMahlolNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'LabResult') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [LabResult] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'LineIndex') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [LineIndex] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ManualExpenseAllocation') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ManualExpenseAllocation] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'MarbleGroupID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [MarbleGroupID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'MarbleUnitName') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [MarbleUnitName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'MaxUnitKmia') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [MaxUnitKmia] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'MedicalServiceID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [MedicalServiceID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'MontajItemNisba') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [MontajItemNisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Note') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Printed') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Printed] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ProjectID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ProjectID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'ProjectItemID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [ProjectItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'QaidID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'RecNote') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [RecNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Sar') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Sar] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'SilaLineOrder') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [SilaLineOrder] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'SlahiaDate') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [SlahiaDate] date NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'StoreID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [StoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'StoreName') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [StoreName] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'Sum') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [Sum] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'SumAlmadfo') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [SumAlmadfo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'TreeCostID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [TreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'UnitID') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [UnitID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'UnitKmia') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [UnitKmia] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'VelratoLineOrder') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [VelratoLineOrder] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'WasteOfIDNumber') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [WasteOfIDNumber] bigint NULL
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'WastePercent') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [WastePercent] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraHaraka', N'WorkspaceMovement') IS NULL ALTER TABLE [dbo].[TblFatoraHaraka] ADD [WorkspaceMovement] nvarchar(250) NULL

--[TblFatoraNisba]
IF OBJECT_ID(N'dbo.TblFatoraNisba', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraNisba] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraHarakaID] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [ItemNisbaID] bigint NULL DEFAULT 0,
    [NisbaNote] nvarchar(max) NULL,
    [NisbaQema] nvarchar(250) NULL,
    [OldID] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblFatoraNisba', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblFatoraNisba] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraNisba', N'FatoraHarakaID') IS NULL ALTER TABLE [dbo].[TblFatoraNisba] ADD [FatoraHarakaID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraNisba', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblFatoraNisba] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraNisba', N'ItemID') IS NULL ALTER TABLE [dbo].[TblFatoraNisba] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraNisba', N'ItemNisbaID') IS NULL ALTER TABLE [dbo].[TblFatoraNisba] ADD [ItemNisbaID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraNisba', N'NisbaNote') IS NULL ALTER TABLE [dbo].[TblFatoraNisba] ADD [NisbaNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFatoraNisba', N'NisbaQema') IS NULL ALTER TABLE [dbo].[TblFatoraNisba] ADD [NisbaQema] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFatoraNisba', N'OldID') IS NULL ALTER TABLE [dbo].[TblFatoraNisba] ADD [OldID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFatoraNisba', N'TreeID') IS NULL ALTER TABLE [dbo].[TblFatoraNisba] ADD [TreeID] bigint NULL DEFAULT 0

--[TblFatoraOrderPath]
IF OBJECT_ID(N'dbo.TblFatoraOrderPath', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraOrderPath] (
    [OrderPathID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CurrentStatus] tinyint NULL,
    [LastChangedAt] datetime2(7) NULL,
    [LastChangedByUserNo] bigint NULL,
    [LastChangedByUserName] nvarchar(250) NULL
)

--[TblFatoraOrderPathHistory]
IF OBJECT_ID(N'dbo.TblFatoraOrderPathHistory', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraOrderPathHistory] (
    [HistoryID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [OrderPathID] bigint NOT NULL,
    [PreviousStatus] tinyint NULL,
    [NewStatus] tinyint NOT NULL,
    [ChangedAt] datetime2(7) NOT NULL DEFAULT SYSDATETIME(),
    [ChangedByUserNo] bigint NOT NULL,
    [ChangedByUserName] nvarchar(250) NOT NULL
)

--[TblFinancialTxn]
IF OBJECT_ID(N'dbo.TblFinancialTxn', N'U') IS NULL CREATE TABLE [dbo].[TblFinancialTxn] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BranchID] bigint NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [CurrSarf] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocumentClassification] smallint NULL DEFAULT 0,
    [DocumentDate] datetime NULL,
    [DocumentNo] nvarchar(200) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [DocumentWait] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [Family] nvarchar(250) NULL,
    [FinancialTxnID] bigint NULL DEFAULT 0,
    [HeaderTreeCostID] bigint NULL DEFAULT 0,
    [HeaderTreeID] bigint NULL DEFAULT 0,
    [KeyId] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [ProjectID] bigint NULL DEFAULT 0,
    [ProjectItemID] bigint NULL DEFAULT 0,
    [QaidID] bigint NULL DEFAULT 0,
    [ReminderDate] datetime NULL,
    [ReminderLeadMinutes] int NULL DEFAULT 0,
    [ReminderNote] nvarchar(max) NULL,
    [ReminderOpenedDate] datetime NULL,
    [ReminderTime] datetime NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveToken] nvarchar(250) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ShiftID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'BranchID') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'CurrID') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'CurrSarf') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [CurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'Del') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'DocumentClassification') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [DocumentClassification] smallint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'DocumentDate') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [DocumentDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'DocumentNo') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [DocumentNo] nvarchar(200) NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'DocumentWait') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [DocumentWait] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'EditDate') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'EditTime') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'EditUser') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'Family') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [Family] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'FinancialTxnID') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [FinancialTxnID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'HeaderTreeCostID') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [HeaderTreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'HeaderTreeID') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [HeaderTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'KeyId') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [KeyId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'Note') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'ProjectID') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [ProjectID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'ProjectItemID') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [ProjectItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'QaidID') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'ReminderDate') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [ReminderDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'ReminderLeadMinutes') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [ReminderLeadMinutes] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'ReminderNote') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [ReminderNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'ReminderOpenedDate') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [ReminderOpenedDate] datetime NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'ReminderTime') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [ReminderTime] datetime NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'SaveToken') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [SaveToken] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFinancialTxn', N'ShiftID') IS NULL ALTER TABLE [dbo].[TblFinancialTxn] ADD [ShiftID] bigint NULL DEFAULT 0

--[TblFingerPrint]
IF OBJECT_ID(N'dbo.TblFingerPrint', N'U') IS NULL CREATE TABLE [dbo].[TblFingerPrint] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblFingerPrint', N'Del') IS NULL ALTER TABLE [dbo].[TblFingerPrint] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFingerPrint', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblFingerPrint] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblFingerPrint', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblFingerPrint] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFingerPrint', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblFingerPrint] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblFingerPrint', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFingerPrint] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblFingerPrint', N'SickNo') IS NULL ALTER TABLE [dbo].[TblFingerPrint] ADD [SickNo] bigint NULL DEFAULT 0

--[TblGarmetraAmal]
IF OBJECT_ID(N'dbo.TblGarmetraAmal', N'U') IS NULL CREATE TABLE [dbo].[TblGarmetraAmal] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocumentClassification] smallint NULL DEFAULT 0,
    [DocumentDate] datetime NULL,
    [DocumentNo] nvarchar(200) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EntajLine] nvarchar(250) NULL,
    [FatoraID] bigint NULL DEFAULT 0,
    [FatoraType] bigint NULL DEFAULT 0,
    [GarmetraAmalCost] decimal(18,3) NULL DEFAULT 0,
    [GarmetraAmalDateClose] nvarchar(250) NULL,
    [GarmetraAmalDateFinish] datetime NULL,
    [GarmetraAmalID] bigint NULL DEFAULT 0,
    [GarmetraAmalName] nvarchar(250) NULL,
    [GarmetraAmalState] bigint NULL DEFAULT 0,
    [GarmetraAmalTasnef] nvarchar(250) NULL,
    [GarmetraAmalType] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [OrderFatoraID] bigint NULL DEFAULT 0,
    [OrderSheetID] bigint NULL DEFAULT 0,
    [ProjectID] bigint NULL DEFAULT 0,
    [ProjectItemID] bigint NULL DEFAULT 0,
    [QaidID_GarmetraAmalClose] bigint NULL DEFAULT 0,
    [QaidID_GarmetraAmalCost] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [StoreID] bigint NULL DEFAULT 0,
    [TreeCostID] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0,
    [UnitID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'Del') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'DocumentClassification') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [DocumentClassification] smallint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'DocumentDate') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [DocumentDate] datetime NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'DocumentNo') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [DocumentNo] nvarchar(200) NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'EditDate') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'EditTime') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'EditUser') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'EntajLine') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [EntajLine] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'FatoraType') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [FatoraType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'GarmetraAmalCost') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [GarmetraAmalCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'GarmetraAmalDateClose') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [GarmetraAmalDateClose] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'GarmetraAmalDateFinish') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [GarmetraAmalDateFinish] datetime NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'GarmetraAmalID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [GarmetraAmalID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'GarmetraAmalName') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [GarmetraAmalName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'GarmetraAmalState') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [GarmetraAmalState] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'GarmetraAmalTasnef') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [GarmetraAmalTasnef] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'GarmetraAmalType') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [GarmetraAmalType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'ItemID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'OrderFatoraID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [OrderFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'OrderSheetID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [OrderSheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'ProjectID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [ProjectID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'ProjectItemID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [ProjectItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'QaidID_GarmetraAmalClose') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [QaidID_GarmetraAmalClose] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'QaidID_GarmetraAmalCost') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [QaidID_GarmetraAmalCost] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'StoreID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [StoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'TreeCostID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [TreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'TreeID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [TreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'UnitID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [UnitID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'AltahmelQema') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [AltahmelQema] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'AmarAmalWasf') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [AmarAmalWasf] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'AsasAltahmel') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [AsasAltahmel] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'GarmetraAmalDateStart') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [GarmetraAmalDateStart] datetime NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmal', N'GarmetraAmalTahmelValue') IS NULL ALTER TABLE [dbo].[TblGarmetraAmal] ADD [GarmetraAmalTahmelValue] decimal(18,3) NULL DEFAULT 0

--[TblGarmetraAmalAndTree]
IF OBJECT_ID(N'dbo.TblGarmetraAmalAndTree', N'U') IS NULL CREATE TABLE [dbo].[TblGarmetraAmalAndTree] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AmalNote] nvarchar(max) NULL,
    [AmalQema] decimal(18,3) NULL DEFAULT 0,
    [AmalTreeID] bigint NULL DEFAULT 0,
    [GarmetraAmalID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblGarmetraAmalAndTree', N'AmalNote') IS NULL ALTER TABLE [dbo].[TblGarmetraAmalAndTree] ADD [AmalNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblGarmetraAmalAndTree', N'AmalQema') IS NULL ALTER TABLE [dbo].[TblGarmetraAmalAndTree] ADD [AmalQema] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmalAndTree', N'AmalTreeID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmalAndTree] ADD [AmalTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGarmetraAmalAndTree', N'GarmetraAmalID') IS NULL ALTER TABLE [dbo].[TblGarmetraAmalAndTree] ADD [GarmetraAmalID] bigint NULL DEFAULT 0

--[TblGeneralArchiveAcl]
IF OBJECT_ID(N'dbo.TblGeneralArchiveAcl', N'U') IS NULL CREATE TABLE [dbo].[TblGeneralArchiveAcl] (
    [FolderID] bigint NULL DEFAULT 0,
    [GroupNo] bigint NULL DEFAULT 0,
    [Rights] int NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblGeneralArchiveAcl', N'FolderID') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveAcl] ADD [FolderID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGeneralArchiveAcl', N'GroupNo') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveAcl] ADD [GroupNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGeneralArchiveAcl', N'Rights') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveAcl] ADD [Rights] int NULL DEFAULT 0

--[TblGeneralArchiveFile]
IF OBJECT_ID(N'dbo.TblGeneralArchiveFile', N'U') IS NULL CREATE TABLE [dbo].[TblGeneralArchiveFile] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DocumentID] bigint NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FileGroup] nvarchar(250) NULL,
    [FileName] nvarchar(250) NULL,
    [FileType] nvarchar(50) NULL,
    [SaveDate] date NULL,
    [FileData] varbinary(max) NULL,
    [DocumentImage] varbinary(max) NULL,
    [QRCodeID] nvarchar(255) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SaveTime] time NULL,
    [DelNote] nvarchar(max) NULL,
    [DeleteUser] bigint NULL,
    [DeleteDate] date NULL,
    [DeleteTime] time NULL)
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'Del') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'DocumentID') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [DocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'FileGroup') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [FileGroup] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'FileName') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [FileName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'FileType') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [FileType] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'FileData') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [FileData] varbinary(max) NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'DocumentImage') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [DocumentImage] varbinary(max) NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'QRCodeID') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [QRCodeID] nvarchar(255) NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [SaveTime] time NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'DelNote') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [DelNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [DeleteUser] bigint NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFile', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFile] ADD [DeleteTime] time NULL

--[TblGeneralArchiveFolder]
IF OBJECT_ID(N'dbo.TblGeneralArchiveFolder', N'U') IS NULL CREATE TABLE [dbo].[TblGeneralArchiveFolder] (
    [FolderID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [InheritPermissions] bit NULL DEFAULT 1,
    [Name] nvarchar(250) NULL,
    [ParentID] bigint NULL DEFAULT 0,
    [SaveUser] bigint NULL DEFAULT 0,
    [CreatedAt] datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    [Version] rowversion NOT NULL)
IF COL_LENGTH(N'dbo.TblGeneralArchiveFolder', N'InheritPermissions') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFolder] ADD [InheritPermissions] bit NULL DEFAULT 1
IF COL_LENGTH(N'dbo.TblGeneralArchiveFolder', N'Name') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFolder] ADD [Name] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblGeneralArchiveFolder', N'ParentID') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFolder] ADD [ParentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGeneralArchiveFolder', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFolder] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGeneralArchiveFolder', N'CreatedAt') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFolder] ADD [CreatedAt] datetime2 NOT NULL DEFAULT SYSUTCDATETIME()
IF COL_LENGTH(N'dbo.TblGeneralArchiveFolder', N'Version') IS NULL ALTER TABLE [dbo].[TblGeneralArchiveFolder] ADD [Version] rowversion NOT NULL

--[TblGroupAndSheet]
IF OBJECT_ID(N'dbo.TblGroupAndSheet', N'U') IS NULL CREATE TABLE [dbo].[TblGroupAndSheet] (
    [DocumentType] bigint NULL DEFAULT 0,
    [GroupNo] bigint NULL DEFAULT 0,
    [SheetID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblGroupAndSheet', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblGroupAndSheet] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGroupAndSheet', N'GroupNo') IS NULL ALTER TABLE [dbo].[TblGroupAndSheet] ADD [GroupNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblGroupAndSheet', N'SheetID') IS NULL ALTER TABLE [dbo].[TblGroupAndSheet] ADD [SheetID] bigint NULL DEFAULT 0

--[TblHospitalTemplateMap]
IF OBJECT_ID(N'dbo.TblHospitalTemplateMap', N'U') IS NULL CREATE TABLE [dbo].[TblHospitalTemplateMap] (
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EntityType] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SourceKey] nvarchar(250) NULL,
    [TargetID] bigint NULL DEFAULT 0,
    [TemplateKey] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'Del') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'EditDate') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'EditTime') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'EditUser') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'EntityType') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [EntityType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'SourceKey') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [SourceKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'TargetID') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [TargetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblHospitalTemplateMap', N'TemplateKey') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateMap] ADD [TemplateKey] nvarchar(250) NULL

--[TblHospitalTemplateState]
IF OBJECT_ID(N'dbo.TblHospitalTemplateState', N'U') IS NULL CREATE TABLE [dbo].[TblHospitalTemplateState] (
    [BaseReady] bit NULL DEFAULT 0,
    [CatalogReady] bit NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SourceSha256] nvarchar(250) NULL,
    [TemplateKey] nvarchar(250) NULL,
    [TemplateVersion] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'BaseReady') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [BaseReady] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'CatalogReady') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [CatalogReady] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'Del') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'EditDate') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'EditTime') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'EditUser') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'SourceSha256') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [SourceSha256] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'TemplateKey') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [TemplateKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblHospitalTemplateState', N'TemplateVersion') IS NULL ALTER TABLE [dbo].[TblHospitalTemplateState] ADD [TemplateVersion] nvarchar(250) NULL

--[TblInfo]
IF OBJECT_ID(N'dbo.TblInfo', N'U') IS NULL CREATE TABLE [dbo].[TblInfo] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Adress] nvarchar(max) NULL,
    [Adress_2] nvarchar(max) NULL,
    [ClientName] nvarchar(250) NULL,
    [ImagePath] nvarchar(250) NULL,
    [Note] nvarchar(max) NULL,
    [SubTitel] nvarchar(250) NULL,
    [SubTitel_2] nvarchar(250) NULL,
    [Titel] nvarchar(250) NULL,
    [Titel_2] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblInfo', N'Adress') IS NULL ALTER TABLE [dbo].[TblInfo] ADD [Adress] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblInfo', N'Adress_2') IS NULL ALTER TABLE [dbo].[TblInfo] ADD [Adress_2] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblInfo', N'ClientName') IS NULL ALTER TABLE [dbo].[TblInfo] ADD [ClientName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblInfo', N'ImagePath') IS NULL ALTER TABLE [dbo].[TblInfo] ADD [ImagePath] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblInfo', N'Note') IS NULL ALTER TABLE [dbo].[TblInfo] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblInfo', N'SubTitel') IS NULL ALTER TABLE [dbo].[TblInfo] ADD [SubTitel] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblInfo', N'SubTitel_2') IS NULL ALTER TABLE [dbo].[TblInfo] ADD [SubTitel_2] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblInfo', N'Titel') IS NULL ALTER TABLE [dbo].[TblInfo] ADD [Titel] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblInfo', N'Titel_2') IS NULL ALTER TABLE [dbo].[TblInfo] ADD [Titel_2] nvarchar(250) NULL

--[TblInventoryEffectiveMovementLink]
IF OBJECT_ID(N'dbo.TblInventoryEffectiveMovementLink', N'U') IS NULL CREATE TABLE [dbo].[TblInventoryEffectiveMovementLink] (
    [EffectiveMovementLinkID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Accepted] nvarchar(250) NULL,
    [EffectiveDate] datetime NULL,
    [EventKind] bigint NULL DEFAULT 0,
    [NativeDocumentType] bigint NULL DEFAULT 0,
    [NativeFatoraID] bigint NULL DEFAULT 0,
    [NativeMovementID] bigint NULL DEFAULT 0,
    [NativeQaidID] bigint NULL DEFAULT 0,
    [NominalDate] datetime NULL,
    [OriginDocumentType] bigint NULL DEFAULT 0,
    [OriginFatoraID] bigint NULL DEFAULT 0,
    [RecordedBy] nvarchar(250) NULL,
    [SheetID] bigint NULL DEFAULT 0,
    [SourceDocumentType] bigint NULL DEFAULT 0,
    [SourceFatoraID] bigint NULL DEFAULT 0,
    [SourceJardSessionLineID] bigint NULL DEFAULT 0,
    [SourceMovementID] bigint NULL DEFAULT 0,
    [SourceRevision] nvarchar(250) NULL,
    [ValueDirection] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'Accepted') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [Accepted] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'EffectiveDate') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [EffectiveDate] datetime NULL
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'EventKind') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [EventKind] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'NativeDocumentType') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [NativeDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'NativeFatoraID') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [NativeFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'NativeMovementID') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [NativeMovementID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'NativeQaidID') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [NativeQaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'NominalDate') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [NominalDate] datetime NULL
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'OriginDocumentType') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [OriginDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'OriginFatoraID') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [OriginFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'RecordedBy') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [RecordedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'SheetID') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [SheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'SourceDocumentType') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [SourceDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'SourceFatoraID') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [SourceFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'SourceJardSessionLineID') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [SourceJardSessionLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'SourceMovementID') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [SourceMovementID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'SourceRevision') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [SourceRevision] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink', N'ValueDirection') IS NULL ALTER TABLE [dbo].[TblInventoryEffectiveMovementLink] ADD [ValueDirection] decimal(18,3) NULL DEFAULT 0

--[TblInventoryRevaluationAudit]
IF OBJECT_ID(N'dbo.TblInventoryRevaluationAudit', N'U') IS NULL CREATE TABLE [dbo].[TblInventoryRevaluationAudit] (
    [MovementID] bigint NULL DEFAULT 0,
    [NewCostTotal] decimal(18,3) NULL DEFAULT 0,
    [NewUnitCost] decimal(18,3) NULL DEFAULT 0,
    [OccurredAt] datetime2(7) NULL,
    [OldCostTotal] decimal(18,3) NULL DEFAULT 0,
    [OldUnitCost] decimal(18,3) NULL DEFAULT 0,
    [TriggerDocumentType] bigint NULL DEFAULT 0,
    [TriggerFatoraID] bigint NULL DEFAULT 0,
    [UserID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblInventoryRevaluationAudit', N'MovementID') IS NULL ALTER TABLE [dbo].[TblInventoryRevaluationAudit] ADD [MovementID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryRevaluationAudit', N'NewCostTotal') IS NULL ALTER TABLE [dbo].[TblInventoryRevaluationAudit] ADD [NewCostTotal] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryRevaluationAudit', N'NewUnitCost') IS NULL ALTER TABLE [dbo].[TblInventoryRevaluationAudit] ADD [NewUnitCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryRevaluationAudit', N'OccurredAt') IS NULL ALTER TABLE [dbo].[TblInventoryRevaluationAudit] ADD [OccurredAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblInventoryRevaluationAudit', N'OldCostTotal') IS NULL ALTER TABLE [dbo].[TblInventoryRevaluationAudit] ADD [OldCostTotal] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryRevaluationAudit', N'OldUnitCost') IS NULL ALTER TABLE [dbo].[TblInventoryRevaluationAudit] ADD [OldUnitCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryRevaluationAudit', N'TriggerDocumentType') IS NULL ALTER TABLE [dbo].[TblInventoryRevaluationAudit] ADD [TriggerDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryRevaluationAudit', N'TriggerFatoraID') IS NULL ALTER TABLE [dbo].[TblInventoryRevaluationAudit] ADD [TriggerFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInventoryRevaluationAudit', N'UserID') IS NULL ALTER TABLE [dbo].[TblInventoryRevaluationAudit] ADD [UserID] bigint NULL DEFAULT 0

--[TblInvoiceAdmissionLink]
IF OBJECT_ID(N'dbo.TblInvoiceAdmissionLink', N'U') IS NULL CREATE TABLE [dbo].[TblInvoiceAdmissionLink] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EnterNo] bigint NULL DEFAULT 0,
    [EwaID] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'Del') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'EditDate') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'EditTime') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'EditUser') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'EwaID') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [EwaID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblInvoiceAdmissionLink', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblInvoiceAdmissionLink] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblInvoiceJournalCostLeg]
IF OBJECT_ID(N'dbo.TblInvoiceJournalCostLeg', N'U') IS NULL CREATE TABLE [dbo].[TblInvoiceJournalCostLeg] (
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [JournalLineID] bigint NULL DEFAULT 0,
    [OutputLineID] bigint NULL DEFAULT 0,
    [QaidID] bigint NULL DEFAULT 0,
    [Role] nvarchar(250) NULL,
    [SourceKind] nvarchar(50) NULL,
    [SourceLineID] bigint NULL DEFAULT 0,
    [StoreID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblInvoiceJournalCostLeg] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblInvoiceJournalCostLeg] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg', N'JournalLineID') IS NULL ALTER TABLE [dbo].[TblInvoiceJournalCostLeg] ADD [JournalLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg', N'OutputLineID') IS NULL ALTER TABLE [dbo].[TblInvoiceJournalCostLeg] ADD [OutputLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg', N'QaidID') IS NULL ALTER TABLE [dbo].[TblInvoiceJournalCostLeg] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg', N'Role') IS NULL ALTER TABLE [dbo].[TblInvoiceJournalCostLeg] ADD [Role] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg', N'SourceKind') IS NULL ALTER TABLE [dbo].[TblInvoiceJournalCostLeg] ADD [SourceKind] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg', N'SourceLineID') IS NULL ALTER TABLE [dbo].[TblInvoiceJournalCostLeg] ADD [SourceLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg', N'StoreID') IS NULL ALTER TABLE [dbo].[TblInvoiceJournalCostLeg] ADD [StoreID] bigint NULL DEFAULT 0

--[TblInvoicePaymentPreference]
IF OBJECT_ID(N'dbo.TblInvoicePaymentPreference', N'U') IS NULL CREATE TABLE [dbo].[TblInvoicePaymentPreference] (
    [CardAccountID] bigint NULL DEFAULT 0,
    [CardAmount] decimal(18,3) NULL DEFAULT 0,
    [CashAmount] decimal(18,3) NULL DEFAULT 0,
    [CurrencyID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [NetAmount] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ShowPaymentForm] bit NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'CardAccountID') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [CardAccountID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'CardAmount') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [CardAmount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'CashAmount') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [CashAmount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'CurrencyID') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [CurrencyID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'Del') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'EditDate') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'EditTime') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'EditUser') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'NetAmount') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [NetAmount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblInvoicePaymentPreference', N'ShowPaymentForm') IS NULL ALTER TABLE [dbo].[TblInvoicePaymentPreference] ADD [ShowPaymentForm] bit NULL DEFAULT 0

--[TblItem]
IF OBJECT_ID(N'dbo.TblItem', N'U') IS NULL CREATE TABLE [dbo].[TblItem] (
    [ItemID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Attribute] nvarchar(250) NULL,
    [Balance] decimal(18,3) NULL DEFAULT 0,
    [CarHajez] decimal(18,3) NULL DEFAULT 0,
    [CarHajezDate] datetime NULL,
    [CarHajezName] nvarchar(250) NULL,
    [CarIDNo] nvarchar(250) NULL,
    [CarSale] decimal(18,3) NULL DEFAULT 0,
    [CarSaleDate] datetime NULL,
    [CarSaleName] nvarchar(250) NULL,
    [CarStore] nvarchar(250) NULL,
    [CarStoreDate] datetime NULL,
    [CarStoreName] nvarchar(250) NULL,
    [CarYearMade] nvarchar(250) NULL,
    [CategoryID] bigint NULL DEFAULT 0,
    [CollapsedName] nvarchar(250) NULL,
    [DefultItemBarcode] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [ExamNo] bigint NULL DEFAULT 0,
    [HideItem] bit NULL DEFAULT 0,
    [IsKashf] bit NULL DEFAULT 0,
    [IsMorajaa] bit NULL DEFAULT 0,
    [IsRoom] bit NULL DEFAULT 0,
    [ItemAlwasf] nvarchar(max) NULL,
    [ItemBarcode] nvarchar(250) NULL,
    [ItemBarPrinter] nvarchar(250) NULL,
    [ItemCost] decimal(21,6) NULL DEFAULT 0,
    [ItemCurrID] bigint NULL DEFAULT 0,
    [ItemForma] nvarchar(250) NULL,
    [ItemFullName] nvarchar(250) NULL,
    [ItemHasSerialNumber] decimal(18,3) NULL DEFAULT 0,
    [ItemHasSlahia] decimal(18,3) NULL DEFAULT 0,
    [ItemImage] varbinary(max) NULL,
    [ItemKham1] nvarchar(250) NULL,
    [ItemKham1Wazn] decimal(18,3) NULL DEFAULT 0,
    [ItemKham2] nvarchar(250) NULL,
    [ItemKham2Wazn] decimal(18,3) NULL DEFAULT 0,
    [ItemKham3] nvarchar(250) NULL,
    [ItemKham3Wazn] decimal(18,3) NULL DEFAULT 0,
    [ItemKlasheh] nvarchar(250) NULL,
    [ItemMelsavel] decimal(18,3) NULL DEFAULT 0,
    [ItemMelsavelLow] decimal(18,3) NULL DEFAULT 0,
    [ItemName] nvarchar(max) NULL,
    [ItemNo] nvarchar(250) NULL,
    [ItemNote] nvarchar(max) NULL,
    [ItemOnPay] decimal(18,3) NULL DEFAULT 0,
    [ItemSar] decimal(18,3) NULL DEFAULT 0,
    [ItemSarJ] decimal(18,3) NULL DEFAULT 0,
    [ItemSarJJ] decimal(18,3) NULL DEFAULT 0,
    [ItemSecondName] nvarchar(250) NULL,
    [ItemStopHaraka] decimal(18,3) NULL DEFAULT 0,
    [ItemStopPay] decimal(18,3) NULL DEFAULT 0,
    [ItemTalabyaPrinter] nvarchar(250) NULL,
    [ItemType] bigint NULL DEFAULT 0,
    [ItemWarning] nvarchar(250) NULL,
    [KeyName] nvarchar(250) NULL,
    [LabMahlolNo] bigint NULL DEFAULT 0,
    [MarbleWastePercent] decimal(18,3) NULL DEFAULT 0,
    [MontajColor1] nvarchar(250) NULL,
    [MontajColor2] nvarchar(250) NULL,
    [MontajColor3] nvarchar(250) NULL,
    [MontajColor4] nvarchar(250) NULL,
    [MontajColor5] nvarchar(250) NULL,
    [Name] nvarchar(250) NULL,
    [RoomCareType] bigint NULL DEFAULT 0,
    [RoomCount] int NULL DEFAULT 0,
    [RoomFloor] nvarchar(250) NULL,
    [RoomNo] nvarchar(250) NULL,
    [RoomStatus] decimal(18,3) NULL DEFAULT 0,
    [RoomType] bigint NULL DEFAULT 0,
    [SmartDeviceID] bigint NULL DEFAULT 0,
    [SortOrder] int NULL DEFAULT 0,
    [Stock] nvarchar(250) NULL,
    [TreeID] bigint NULL DEFAULT 0,
    [UnitID] bigint NULL DEFAULT 0,
    [Value] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblItem', N'Attribute') IS NULL ALTER TABLE [dbo].[TblItem] ADD [Attribute] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'Balance') IS NULL ALTER TABLE [dbo].[TblItem] ADD [Balance] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'CarHajez') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarHajez] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'CarHajezDate') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarHajezDate] datetime NULL
IF COL_LENGTH(N'dbo.TblItem', N'CarHajezName') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarHajezName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'CarIDNo') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarIDNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'CarSale') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarSale] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'CarSaleDate') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarSaleDate] datetime NULL
IF COL_LENGTH(N'dbo.TblItem', N'CarSaleName') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarSaleName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'CarStore') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarStore] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'CarStoreDate') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarStoreDate] datetime NULL
IF COL_LENGTH(N'dbo.TblItem', N'CarStoreName') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarStoreName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'CarYearMade') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CarYearMade] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'CategoryID') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CategoryID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'CollapsedName') IS NULL ALTER TABLE [dbo].[TblItem] ADD [CollapsedName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'DefultItemBarcode') IS NULL ALTER TABLE [dbo].[TblItem] ADD [DefultItemBarcode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'Del') IS NULL ALTER TABLE [dbo].[TblItem] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblItem] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblItem', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblItem] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblItem', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblItem] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'EditDate') IS NULL ALTER TABLE [dbo].[TblItem] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblItem', N'EditTime') IS NULL ALTER TABLE [dbo].[TblItem] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblItem', N'EditUser') IS NULL ALTER TABLE [dbo].[TblItem] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemAlmaqas') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemAlmaqas] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemAlraqmAltejary') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemAlraqmAltejary] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemCarModel') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemCarModel] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemCarName') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemCarName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemGlassColor') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemGlassColor] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemGlassType') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemGlassType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemMadeYear') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemMadeYear] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemModel') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemModel] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemPartNumber') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemPartNumber] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemStoreName') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemStoreName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblItem] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblItem', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblItem] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblItem', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblItem] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblItem] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ExamNo') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ExamNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'HideItem') IS NULL ALTER TABLE [dbo].[TblItem] ADD [HideItem] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'IsKashf') IS NULL ALTER TABLE [dbo].[TblItem] ADD [IsKashf] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'IsMorajaa') IS NULL ALTER TABLE [dbo].[TblItem] ADD [IsMorajaa] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'IsRoom') IS NULL ALTER TABLE [dbo].[TblItem] ADD [IsRoom] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemAlwasf') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemAlwasf] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemBarcode') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemBarcode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemBarPrinter') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemBarPrinter] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemCost') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemCost] decimal(21,6) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemCurrID') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemCurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemForma') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemForma] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemFullName') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemFullName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemHasSerialNumber') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemHasSerialNumber] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemHasSlahia') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemHasSlahia] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemImage') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemImage] varbinary(max) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemKham1') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemKham1] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemKham1Wazn') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemKham1Wazn] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemKham2') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemKham2] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemKham2Wazn') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemKham2Wazn] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemKham3') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemKham3] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemKham3Wazn') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemKham3Wazn] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemKlasheh') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemKlasheh] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemMelsavel') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemMelsavel] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemMelsavelLow') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemMelsavelLow] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemName') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemName] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemNo') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemNote') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemOnPay') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemOnPay] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemSar') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemSar] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemSarJ') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemSarJ] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemSarJJ') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemSarJJ] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemSecondName') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemSecondName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemStopHaraka') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemStopHaraka] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemStopPay') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemStopPay] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemTalabyaPrinter') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemTalabyaPrinter] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'ItemType') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'ItemWarning') IS NULL ALTER TABLE [dbo].[TblItem] ADD [ItemWarning] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'KeyName') IS NULL ALTER TABLE [dbo].[TblItem] ADD [KeyName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'LabMahlolNo') IS NULL ALTER TABLE [dbo].[TblItem] ADD [LabMahlolNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'MarbleWastePercent') IS NULL ALTER TABLE [dbo].[TblItem] ADD [MarbleWastePercent] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'MontajColor1') IS NULL ALTER TABLE [dbo].[TblItem] ADD [MontajColor1] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'MontajColor2') IS NULL ALTER TABLE [dbo].[TblItem] ADD [MontajColor2] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'MontajColor3') IS NULL ALTER TABLE [dbo].[TblItem] ADD [MontajColor3] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'MontajColor4') IS NULL ALTER TABLE [dbo].[TblItem] ADD [MontajColor4] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'MontajColor5') IS NULL ALTER TABLE [dbo].[TblItem] ADD [MontajColor5] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'Name') IS NULL ALTER TABLE [dbo].[TblItem] ADD [Name] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'RoomCareType') IS NULL ALTER TABLE [dbo].[TblItem] ADD [RoomCareType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'RoomCount') IS NULL ALTER TABLE [dbo].[TblItem] ADD [RoomCount] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'RoomFloor') IS NULL ALTER TABLE [dbo].[TblItem] ADD [RoomFloor] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'RoomNo') IS NULL ALTER TABLE [dbo].[TblItem] ADD [RoomNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'RoomStatus') IS NULL ALTER TABLE [dbo].[TblItem] ADD [RoomStatus] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'RoomType') IS NULL ALTER TABLE [dbo].[TblItem] ADD [RoomType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'SmartDeviceID') IS NULL ALTER TABLE [dbo].[TblItem] ADD [SmartDeviceID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'SortOrder') IS NULL ALTER TABLE [dbo].[TblItem] ADD [SortOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'Stock') IS NULL ALTER TABLE [dbo].[TblItem] ADD [Stock] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItem', N'TreeID') IS NULL ALTER TABLE [dbo].[TblItem] ADD [TreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'UnitID') IS NULL ALTER TABLE [dbo].[TblItem] ADD [UnitID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItem', N'Value') IS NULL ALTER TABLE [dbo].[TblItem] ADD [Value] decimal(18,3) NULL DEFAULT 0

--[TblItemGift]
IF OBJECT_ID(N'dbo.TblItemGift', N'U') IS NULL CREATE TABLE [dbo].[TblItemGift] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ItemID] bigint NULL DEFAULT 0,
    [ItemIDGift] nvarchar(250) NULL,
    [ItemKmiaGift] decimal(18,3) NULL DEFAULT 0,
    [ItemKmiaToGift] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblItemGift', N'ItemID') IS NULL ALTER TABLE [dbo].[TblItemGift] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemGift', N'ItemIDGift') IS NULL ALTER TABLE [dbo].[TblItemGift] ADD [ItemIDGift] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItemGift', N'ItemKmiaGift') IS NULL ALTER TABLE [dbo].[TblItemGift] ADD [ItemKmiaGift] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemGift', N'ItemKmiaToGift') IS NULL ALTER TABLE [dbo].[TblItemGift] ADD [ItemKmiaToGift] decimal(18,3) NULL DEFAULT 0

--[TblItemShortcutButton]
IF OBJECT_ID(N'dbo.TblItemShortcutButton', N'U') IS NULL CREATE TABLE [dbo].[TblItemShortcutButton] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ButtonColor] nvarchar(250) NULL,
    [Caption] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DisplayOrder] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [PageID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'ButtonColor') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [ButtonColor] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'Caption') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [Caption] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'Del') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'DisplayOrder') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [DisplayOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'EditDate') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'EditTime') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'EditUser') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'ItemID') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'PageID') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [PageID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutButton', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblItemShortcutButton] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblItemShortcutPage]
IF OBJECT_ID(N'dbo.TblItemShortcutPage', N'U') IS NULL CREATE TABLE [dbo].[TblItemShortcutPage] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DisplayOrder] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [IconKey] nvarchar(250) NULL,
    [PageColor] nvarchar(250) NULL,
    [PageName] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SheetID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'Del') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'DisplayOrder') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [DisplayOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'EditDate') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'EditTime') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'EditUser') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'IconKey') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [IconKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'PageColor') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [PageColor] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'PageName') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [PageName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblItemShortcutPage', N'SheetID') IS NULL ALTER TABLE [dbo].[TblItemShortcutPage] ADD [SheetID] bigint NULL DEFAULT 0

--[TblKhedma]
IF OBJECT_ID(N'dbo.TblKhedma', N'U') IS NULL CREATE TABLE [dbo].[TblKhedma] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Advice] nvarchar(250) NULL,
    [Alkhasm] decimal(18,3) NULL DEFAULT 0,
    [Alsafy] decimal(18,3) NULL DEFAULT 0,
    [ChCompany] bit NULL DEFAULT 0,
    [ChPrivate] bit NULL DEFAULT 0,
    [ComNo] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EnterNo] bigint NULL DEFAULT 0,
    [EsalDon] nvarchar(250) NULL,
    [EsalNo] bigint NULL DEFAULT 0,
    [Examination] nvarchar(250) NULL,
    [FatoraID] bigint NULL DEFAULT 0,
    [FatoraInfo] nvarchar(250) NULL,
    [FatoraNote] nvarchar(max) NULL,
    [HospitalCardAmount] decimal(18,3) NULL DEFAULT 0,
    [HospitalCardTreeID] bigint NULL DEFAULT 0,
    [HospitalCashAmount] decimal(18,3) NULL DEFAULT 0,
    [MainComplain] nvarchar(250) NULL,
    [Note] nvarchar(max) NULL,
    [PatientHistory] nvarchar(250) NULL,
    [PayMethod] nvarchar(250) NULL,
    [Prescription] nvarchar(250) NULL,
    [QaidID] bigint NULL DEFAULT 0,
    [RequestedDate] datetime NULL,
    [RoomChargeEnterNo] bigint NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ShiftID] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0,
    [SourceEncounterID] bigint NULL DEFAULT 0,
    [Total] decimal(18,3) NULL DEFAULT 0,
    [TotalAlmadfo] decimal(18,3) NULL DEFAULT 0,
    [UltraSound] nvarchar(250) NULL,
    [UserName] nvarchar(250) NULL,
    [VisitDon] decimal(18,3) NULL DEFAULT 0,
    [VisitFatra] nvarchar(250) NULL,
    [VisitNo] bigint NULL DEFAULT 0,
    [VisitType] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblKhedma', N'Advice') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [Advice] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'Alkhasm') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [Alkhasm] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'Alsafy') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [Alsafy] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'ChCompany') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [ChCompany] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'ChPrivate') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [ChPrivate] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'ComNo') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [ComNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'Del') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'DocNo') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'EditDate') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'EditUser') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'EsalDon') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [EsalDon] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'EsalNo') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [EsalNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'Examination') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [Examination] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'FatoraInfo') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [FatoraInfo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'FatoraNote') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [FatoraNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'HospitalCardAmount') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [HospitalCardAmount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'HospitalCardTreeID') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [HospitalCardTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'HospitalCashAmount') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [HospitalCashAmount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'MainComplain') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [MainComplain] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'Note') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'PatientHistory') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [PatientHistory] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'PayMethod') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [PayMethod] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'Prescription') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [Prescription] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'QaidID') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'RequestedDate') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [RequestedDate] datetime NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'RoomChargeEnterNo') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [RoomChargeEnterNo] bigint NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'ShiftID') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [ShiftID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'SickNo') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'SourceEncounterID') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [SourceEncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'Total') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [Total] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'TotalAlmadfo') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [TotalAlmadfo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'UltraSound') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [UltraSound] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'UserName') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [UserName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'VisitDon') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [VisitDon] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'VisitFatra') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [VisitFatra] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblKhedma', N'VisitNo') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [VisitNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblKhedma', N'VisitType') IS NULL ALTER TABLE [dbo].[TblKhedma] ADD [VisitType] nvarchar(250) NULL

--[TblLabAssayProfile]
IF OBJECT_ID(N'dbo.TblLabAssayProfile', N'U') IS NULL CREATE TABLE [dbo].[TblLabAssayProfile] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [InstrumentID] bigint NULL DEFAULT 0,
    [IsActive] bit NULL DEFAULT 0,
    [MethodName] nvarchar(250) NULL,
    [ProfileName] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SpecimenType] bigint NULL DEFAULT 0,
    [TemplateFieldID] bigint NULL DEFAULT 0,
    [UnitLabel] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'Del') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'InstrumentID') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [InstrumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'IsActive') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [IsActive] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'MethodName') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [MethodName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'ProfileName') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [ProfileName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'SpecimenType') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [SpecimenType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'TemplateFieldID') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [TemplateFieldID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabAssayProfile', N'UnitLabel') IS NULL ALTER TABLE [dbo].[TblLabAssayProfile] ADD [UnitLabel] nvarchar(250) NULL

--[TblLabDeviceCodeMap]
IF OBJECT_ID(N'dbo.TblLabDeviceCodeMap', N'U') IS NULL CREATE TABLE [dbo].[TblLabDeviceCodeMap] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DecimalPlaces] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DeviceCode] nvarchar(250) NULL,
    [DeviceName] nvarchar(250) NULL,
    [DeviceUnit] nvarchar(250) NULL,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [InstrumentID] bigint NULL DEFAULT 0,
    [IsActive] bit NULL DEFAULT 0,
    [LastSeenAt] datetime NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TemplateFieldID] bigint NULL DEFAULT 0,
    [UnitFactor] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'DecimalPlaces') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [DecimalPlaces] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'Del') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'DeviceCode') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [DeviceCode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'DeviceName') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [DeviceName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'DeviceUnit') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [DeviceUnit] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'InstrumentID') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [InstrumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'IsActive') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [IsActive] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'LastSeenAt') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [LastSeenAt] datetime NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'TemplateFieldID') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [TemplateFieldID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceCodeMap', N'UnitFactor') IS NULL ALTER TABLE [dbo].[TblLabDeviceCodeMap] ADD [UnitFactor] decimal(18,3) NULL DEFAULT 0

--[TblLabDeviceMessage]
IF OBJECT_ID(N'dbo.TblLabDeviceMessage', N'U') IS NULL CREATE TABLE [dbo].[TblLabDeviceMessage] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ErrorText] nvarchar(max) NULL,
    [HostMachine] nvarchar(250) NULL,
    [InstrumentID] bigint NULL DEFAULT 0,
    [MessageControlID] nvarchar(100) NULL,
    [MessageType] nvarchar(20) NULL,
    [ParsedAt] datetime NULL,
    [ProcessingID] nvarchar(10) NULL,
    [RawHash] nvarchar(250) NULL,
    [RawText] nvarchar(max) NULL,
    [ReceivedAt] datetime2(7) NULL,
    [RemoteIp] nvarchar(250) NULL,
    [SampleID] nvarchar(50) NULL,
    [Status] nvarchar(250) NULL,
    [TotalLength] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'ErrorText') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [ErrorText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'HostMachine') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [HostMachine] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'InstrumentID') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [InstrumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'MessageControlID') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [MessageControlID] nvarchar(100) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'MessageType') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [MessageType] nvarchar(20) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'ParsedAt') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [ParsedAt] datetime NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'ProcessingID') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [ProcessingID] nvarchar(10) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'RawHash') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [RawHash] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'RawText') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [RawText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'ReceivedAt') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [ReceivedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'RemoteIp') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [RemoteIp] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'SampleID') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [SampleID] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'Status') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [Status] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceMessage', N'TotalLength') IS NULL ALTER TABLE [dbo].[TblLabDeviceMessage] ADD [TotalLength] decimal(18,3) NULL DEFAULT 0

--[TblLabDeviceResult]
IF OBJECT_ID(N'dbo.TblLabDeviceResult', N'U') IS NULL CREATE TABLE [dbo].[TblLabDeviceResult] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AnalyzedAt] datetime2(7) NULL,
    [AppliedReportID] bigint NULL DEFAULT 0,
    [ConvertedValue] nvarchar(200) NULL,
    [DeviceCode] nvarchar(250) NULL,
    [DeviceName] nvarchar(250) NULL,
    [FieldKey] nvarchar(250) NULL,
    [FlagText] nvarchar(max) NULL,
    [InstrumentID] bigint NULL DEFAULT 0,
    [MedicalServiceID] uniqueidentifier NULL,
    [MessageID] bigint NULL DEFAULT 0,
    [RawUnit] nvarchar(250) NULL,
    [RawValue] nvarchar(200) NULL,
    [ReferenceText] nvarchar(max) NULL,
    [ResolvedAt] datetime NULL,
    [ResolvedBy] nvarchar(250) NULL,
    [SpecimenID] bigint NULL DEFAULT 0,
    [Status] nvarchar(250) NULL,
    [StatusReason] nvarchar(max) NULL,
    [TargetUnit] nvarchar(250) NULL,
    [TemplateFieldID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'AnalyzedAt') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [AnalyzedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'AppliedReportID') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [AppliedReportID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'ConvertedValue') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [ConvertedValue] nvarchar(200) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'DeviceCode') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [DeviceCode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'DeviceName') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [DeviceName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'FieldKey') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [FieldKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'FlagText') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [FlagText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'InstrumentID') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [InstrumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'MedicalServiceID') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [MedicalServiceID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'MessageID') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [MessageID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'RawUnit') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [RawUnit] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'RawValue') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [RawValue] nvarchar(200) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'ReferenceText') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [ReferenceText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'ResolvedAt') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [ResolvedAt] datetime NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'ResolvedBy') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [ResolvedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'SpecimenID') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [SpecimenID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'Status') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [Status] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'StatusReason') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [StatusReason] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'TargetUnit') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [TargetUnit] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabDeviceResult', N'TemplateFieldID') IS NULL ALTER TABLE [dbo].[TblLabDeviceResult] ADD [TemplateFieldID] bigint NULL DEFAULT 0

--[TblLabExternalRequest]
-- A lab-to-lab case's number is its invoice number as well, in the one number space of the medical invoices (their
-- publication state, and the lookups that try TblKhedma first): it starts where TblKhedmaNo's service invoices never reach.
IF OBJECT_ID(N'dbo.TblLabExternalRequest', N'U') IS NULL CREATE TABLE [dbo].[TblLabExternalRequest] (
    [RequestID] bigint IDENTITY(1000000001,1) NOT NULL PRIMARY KEY,
    [BirthDate] datetime NULL,
    [CaseName] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [PostedQaidID] bigint NULL DEFAULT 0,
    [RequestedDate] datetime NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Sex] nvarchar(250) NULL,
    [SickNo] bigint NULL DEFAULT 0,
    [SourceEncounterID] bigint NULL DEFAULT 0,
    [SupplierTreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'BirthDate') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [BirthDate] datetime NULL
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'CaseName') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [CaseName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'Del') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'Note') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'PostedQaidID') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [PostedQaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'RequestedDate') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [RequestedDate] datetime NULL
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'Sex') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [Sex] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'SickNo') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'SourceEncounterID') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [SourceEncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabExternalRequest', N'SupplierTreeID') IS NULL ALTER TABLE [dbo].[TblLabExternalRequest] ADD [SupplierTreeID] bigint NULL DEFAULT 0

--[TblLabInstrument]
IF OBJECT_ID(N'dbo.TblLabInstrument', N'U') IS NULL CREATE TABLE [dbo].[TblLabInstrument] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CharsetName] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeviceFamily] nvarchar(250) NULL,
    [DeviceIp] nvarchar(250) NULL,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [HostMachine] nvarchar(250) NULL,
    [InstrumentName] nvarchar(250) NULL,
    [IsActive] bit NULL DEFAULT 0,
    [IsListening] bit NULL DEFAULT 0,
    [LastMessageAt] datetime NULL,
    [ListenPort] decimal(18,3) NULL DEFAULT 0,
    [ModelName] nvarchar(250) NULL,
    [Protocol] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SerialNumber] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblLabInstrument', N'CharsetName') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [CharsetName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'Del') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabInstrument', N'DeviceFamily') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [DeviceFamily] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'DeviceIp') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [DeviceIp] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabInstrument', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabInstrument', N'HostMachine') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [HostMachine] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'InstrumentName') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [InstrumentName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'IsActive') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [IsActive] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabInstrument', N'IsListening') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [IsListening] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabInstrument', N'LastMessageAt') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [LastMessageAt] datetime NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'ListenPort') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [ListenPort] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabInstrument', N'ModelName') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [ModelName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'Protocol') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [Protocol] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabInstrument', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabInstrument', N'SerialNumber') IS NULL ALTER TABLE [dbo].[TblLabInstrument] ADD [SerialNumber] nvarchar(250) NULL

--[TblLabMahlol]
IF OBJECT_ID(N'dbo.TblLabMahlol', N'U') IS NULL CREATE TABLE [dbo].[TblLabMahlol] (
    [LabMahlolNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [LabMahlolName] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabMahlol', N'Del') IS NULL ALTER TABLE [dbo].[TblLabMahlol] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabMahlol', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblLabMahlol] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblLabMahlol', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblLabMahlol] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabMahlol', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabMahlol] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabMahlol', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabMahlol] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabMahlol', N'LabMahlolName') IS NULL ALTER TABLE [dbo].[TblLabMahlol] ADD [LabMahlolName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabMahlol', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabMahlol] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabMahlol', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabMahlol] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblLabNormalValue]
IF OBJECT_ID(N'dbo.TblLabNormalValue', N'U') IS NULL CREATE TABLE [dbo].[TblLabNormalValue] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [LabMahlolNo] bigint NULL DEFAULT 0,
    [LabNormalValue] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabNormalValue', N'Del') IS NULL ALTER TABLE [dbo].[TblLabNormalValue] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabNormalValue', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblLabNormalValue] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblLabNormalValue', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblLabNormalValue] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabNormalValue', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblLabNormalValue] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabNormalValue', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblLabNormalValue] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabNormalValue', N'ItemID') IS NULL ALTER TABLE [dbo].[TblLabNormalValue] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabNormalValue', N'LabMahlolNo') IS NULL ALTER TABLE [dbo].[TblLabNormalValue] ADD [LabMahlolNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabNormalValue', N'LabNormalValue') IS NULL ALTER TABLE [dbo].[TblLabNormalValue] ADD [LabNormalValue] decimal(18,3) NULL DEFAULT 0

--[TblLabProfileReference]
IF OBJECT_ID(N'dbo.TblLabProfileReference', N'U') IS NULL CREATE TABLE [dbo].[TblLabProfileReference] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AgeFromDays] int NULL DEFAULT 0,
    [AgeToDays] int NULL DEFAULT 0,
    [CriticalHigh] nvarchar(250) NULL,
    [CriticalLow] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [EffectiveFrom] nvarchar(250) NULL,
    [EffectiveTo] nvarchar(250) NULL,
    [ExpectedText] nvarchar(max) NULL,
    [NumericHigh] nvarchar(250) NULL,
    [NumericLow] nvarchar(250) NULL,
    [ProfileID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Sex] nvarchar(250) NULL,
    [SourceNote] nvarchar(max) NULL)
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'AgeFromDays') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [AgeFromDays] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'AgeToDays') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [AgeToDays] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'CriticalHigh') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [CriticalHigh] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'CriticalLow') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [CriticalLow] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'Del') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'EffectiveFrom') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [EffectiveFrom] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'EffectiveTo') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [EffectiveTo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'ExpectedText') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [ExpectedText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'NumericHigh') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [NumericHigh] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'NumericLow') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [NumericLow] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'ProfileID') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [ProfileID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'Sex') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [Sex] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabProfileReference', N'SourceNote') IS NULL ALTER TABLE [dbo].[TblLabProfileReference] ADD [SourceNote] nvarchar(max) NULL

--[TblLabQcRecord]
IF OBJECT_ID(N'dbo.TblLabQcRecord', N'U') IS NULL CREATE TABLE [dbo].[TblLabQcRecord] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ControlName] nvarchar(250) NULL,
    [Notes] nvarchar(max) NULL,
    [ObservedText] nvarchar(max) NULL,
    [Passed] nvarchar(250) NULL,
    [ProfileID] bigint NULL DEFAULT 0,
    [ReagentLotID] bigint NULL DEFAULT 0,
    [RunAt] datetime2(7) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TargetText] nvarchar(max) NULL)
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'ControlName') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [ControlName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'Notes') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [Notes] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'ObservedText') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [ObservedText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'Passed') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [Passed] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'ProfileID') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [ProfileID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'ReagentLotID') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [ReagentLotID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'RunAt') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [RunAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabQcRecord', N'TargetText') IS NULL ALTER TABLE [dbo].[TblLabQcRecord] ADD [TargetText] nvarchar(max) NULL

--[TblLabReagentLot]
IF OBJECT_ID(N'dbo.TblLabReagentLot', N'U') IS NULL CREATE TABLE [dbo].[TblLabReagentLot] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [ExpiryDate] datetime NULL,
    [IsActive] bit NULL DEFAULT 0,
    [LotNumber] nvarchar(250) NULL,
    [ProfileID] bigint NULL DEFAULT 0,
    [ReagentName] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabReagentLot', N'Del') IS NULL ALTER TABLE [dbo].[TblLabReagentLot] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReagentLot', N'ExpiryDate') IS NULL ALTER TABLE [dbo].[TblLabReagentLot] ADD [ExpiryDate] datetime NULL
IF COL_LENGTH(N'dbo.TblLabReagentLot', N'IsActive') IS NULL ALTER TABLE [dbo].[TblLabReagentLot] ADD [IsActive] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReagentLot', N'LotNumber') IS NULL ALTER TABLE [dbo].[TblLabReagentLot] ADD [LotNumber] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabReagentLot', N'ProfileID') IS NULL ALTER TABLE [dbo].[TblLabReagentLot] ADD [ProfileID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReagentLot', N'ReagentName') IS NULL ALTER TABLE [dbo].[TblLabReagentLot] ADD [ReagentName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabReagentLot', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabReagentLot] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabReagentLot', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabReagentLot] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabReagentLot', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabReagentLot] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblLabReferenceRange]
IF OBJECT_ID(N'dbo.TblLabReferenceRange', N'U') IS NULL CREATE TABLE [dbo].[TblLabReferenceRange] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AgeFrom] bigint NULL DEFAULT 0,
    [AgeTo] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [ExpectedText] nvarchar(max) NULL,
    [Method] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Sex] nvarchar(250) NULL,
    [TemplateFieldID] bigint NULL DEFAULT 0,
    [UnitLabel] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'AgeFrom') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [AgeFrom] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'AgeTo') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [AgeTo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'Del') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'ExpectedText') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [ExpectedText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'Method') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [Method] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'Sex') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [Sex] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'TemplateFieldID') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [TemplateFieldID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReferenceRange', N'UnitLabel') IS NULL ALTER TABLE [dbo].[TblLabReferenceRange] ADD [UnitLabel] nvarchar(250) NULL

--[TblLabReportGroup]
IF OBJECT_ID(N'dbo.TblLabReportGroup', N'U') IS NULL CREATE TABLE [dbo].[TblLabReportGroup] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DisplayOrder] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [GroupKey] nvarchar(250) NULL,
    [GroupName] nvarchar(250) NULL,
    [IsActive] bit NULL DEFAULT 0,
    [PrintNote] nvarchar(max) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'Del') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'DisplayOrder') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [DisplayOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'GroupKey') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [GroupKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'GroupName') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [GroupName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'IsActive') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [IsActive] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'PrintNote') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [PrintNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabReportGroup', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabReportGroup] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblLabResultApproval]
IF OBJECT_ID(N'dbo.TblLabResultApproval', N'U') IS NULL CREATE TABLE [dbo].[TblLabResultApproval] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ApprovedAt] datetime2(7) NULL,
    [ApprovedBy] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [MedicalServiceID] uniqueidentifier NULL,
    [Note] nvarchar(max) NULL,
    [Origin] nvarchar(250) NULL,
    [ReportID] bigint NULL DEFAULT 0,
    [RevokedAt] datetime NULL,
    [RevokedBy] nvarchar(250) NULL,
    [RevokeReason] nvarchar(max) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'ApprovedAt') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [ApprovedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'ApprovedBy') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [ApprovedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'Del') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'MedicalServiceID') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [MedicalServiceID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'Note') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'Origin') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [Origin] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'ReportID') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [ReportID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'RevokedAt') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [RevokedAt] datetime NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'RevokedBy') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [RevokedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'RevokeReason') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [RevokeReason] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultApproval', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabResultApproval] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblLabResultLineApproval]
IF OBJECT_ID(N'dbo.TblLabResultLineApproval', N'U') IS NULL CREATE TABLE [dbo].[TblLabResultLineApproval] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ApprovedAt] datetime2(7) NULL,
    [ApprovedBy] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FieldKey] nvarchar(250) NULL,
    [Origin] nvarchar(250) NULL,
    [ReportID] bigint NULL DEFAULT 0,
    [RevokedAt] datetime NULL,
    [RevokedBy] nvarchar(250) NULL,
    [RevokeReason] nvarchar(max) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ValueID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'ApprovedAt') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [ApprovedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'ApprovedBy') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [ApprovedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'Del') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'FieldKey') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [FieldKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'Origin') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [Origin] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'ReportID') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [ReportID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'RevokedAt') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [RevokedAt] datetime NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'RevokedBy') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [RevokedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'RevokeReason') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [RevokeReason] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultLineApproval', N'ValueID') IS NULL ALTER TABLE [dbo].[TblLabResultLineApproval] ADD [ValueID] bigint NULL DEFAULT 0

--[TblLabResultReport]
IF OBJECT_ID(N'dbo.TblLabResultReport', N'U') IS NULL CREATE TABLE [dbo].[TblLabResultReport] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AccessionText] nvarchar(max) NULL,
    [CorrectedFromID] bigint NULL DEFAULT 0,
    [CorrectionReason] nvarchar(max) NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EnteredBy] nvarchar(250) NULL,
    [MedicalServiceID] uniqueidentifier NULL,
    [Method] nvarchar(250) NULL,
    [NarrativeResult] nvarchar(250) NULL,
    [PublishedAt] datetime2(7) NULL,
    [ReportGroupName] nvarchar(250) NULL,
    [ReportGroupNote] nvarchar(max) NULL,
    [ReportGroupOrder] bigint NULL DEFAULT 0,
    [ReportStatus] nvarchar(250) NULL,
    [RevisionNo] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SpecimenID] bigint NULL DEFAULT 0,
    [TemplateID] bigint NULL DEFAULT 0,
    [TemplatePrintNote] nvarchar(max) NULL,
    [TestDate] datetime NULL,
    [TestNameSnapshot] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblLabResultReport', N'AccessionText') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [AccessionText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'CorrectedFromID') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [CorrectedFromID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultReport', N'CorrectionReason') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [CorrectionReason] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'Del') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultReport', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultReport', N'EnteredBy') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [EnteredBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'MedicalServiceID') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [MedicalServiceID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'Method') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [Method] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'NarrativeResult') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [NarrativeResult] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'PublishedAt') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [PublishedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'ReportGroupName') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [ReportGroupName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'ReportGroupNote') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [ReportGroupNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'ReportGroupOrder') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [ReportGroupOrder] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultReport', N'ReportStatus') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [ReportStatus] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'RevisionNo') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [RevisionNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultReport', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultReport', N'SpecimenID') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [SpecimenID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultReport', N'TemplateID') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [TemplateID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultReport', N'TemplatePrintNote') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [TemplatePrintNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'TestDate') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [TestDate] datetime NULL
IF COL_LENGTH(N'dbo.TblLabResultReport', N'TestNameSnapshot') IS NULL ALTER TABLE [dbo].[TblLabResultReport] ADD [TestNameSnapshot] nvarchar(250) NULL

--[TblLabResultTemplate]
IF OBJECT_ID(N'dbo.TblLabResultTemplate', N'U') IS NULL CREATE TABLE [dbo].[TblLabResultTemplate] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL,
    [IsActive] bit NULL DEFAULT 0,
    [PrintNote] nvarchar(max) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TemplateKind] nvarchar(30) NULL,
    [TemplateName] nvarchar(250) NULL,
    [TemplateTitle] nvarchar(250) NULL,
    [TubeTypeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'Del') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [EditUser] bigint NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'IsActive') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [IsActive] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'PrintNote') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [PrintNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'TemplateKind') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [TemplateKind] nvarchar(30) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'TemplateName') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [TemplateName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'TemplateTitle') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [TemplateTitle] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplate', N'TubeTypeID') IS NULL ALTER TABLE [dbo].[TblLabResultTemplate] ADD [TubeTypeID] bigint NULL DEFAULT 0

--[TblLabResultTemplateField]
IF OBJECT_ID(N'dbo.TblLabResultTemplateField', N'U') IS NULL CREATE TABLE [dbo].[TblLabResultTemplateField] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ConfigOptions] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DisplayOrder] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL,
    [EiadaName] nvarchar(250) NULL,
    [ExamNo] bigint NULL DEFAULT 0,
    [FieldKey] nvarchar(250) NULL,
    [FieldKind] nvarchar(250) NULL,
    [FieldLabel] nvarchar(250) NULL,
    [GroupName] nvarchar(250) NULL,
    [IsRequired] bit NULL DEFAULT 0,
    [ItemCode] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TemplateID] bigint NULL DEFAULT 0,
    [TemplateTitle] nvarchar(250) NULL,
    [UnitLabel] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'ConfigOptions') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [ConfigOptions] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'Del') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'DisplayOrder') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [DisplayOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [EditUser] bigint NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'EiadaName') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [EiadaName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'ExamNo') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [ExamNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'FieldKey') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [FieldKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'FieldKind') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [FieldKind] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'FieldLabel') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [FieldLabel] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'GroupName') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [GroupName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'IsRequired') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [IsRequired] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'ItemCode') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [ItemCode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'TemplateID') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [TemplateID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'TemplateTitle') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [TemplateTitle] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultTemplateField', N'UnitLabel') IS NULL ALTER TABLE [dbo].[TblLabResultTemplateField] ADD [UnitLabel] nvarchar(250) NULL

--[TblLabResultValue]
IF OBJECT_ID(N'dbo.TblLabResultValue', N'U') IS NULL CREATE TABLE [dbo].[TblLabResultValue] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ConfigOptions] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DisplayOrder] int NULL DEFAULT 0,
    [ExpectedText] nvarchar(max) NULL,
    [FieldKey] nvarchar(250) NULL,
    [FieldKind] nvarchar(250) NULL,
    [FieldLabel] nvarchar(250) NULL,
    [Filled] nvarchar(250) NULL,
    [GroupName] nvarchar(250) NULL,
    [InstrumentName] nvarchar(250) NULL,
    [IsRequired] bit NULL DEFAULT 0,
    [MethodName] nvarchar(250) NULL,
    [ProfileID] bigint NULL DEFAULT 0,
    [ReagentLotID] bigint NULL DEFAULT 0,
    [ReagentLotName] nvarchar(250) NULL,
    [ReferenceEditedAt] datetime NULL,
    [ReferenceEditedBy] nvarchar(250) NULL,
    [ReferenceIsOverride] bit NULL DEFAULT 0,
    [ReferenceOriginalText] nvarchar(max) NULL,
    [ReportID] bigint NULL DEFAULT 0,
    [ResultFlag] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TemplateFieldID] bigint NULL DEFAULT 0,
    [UnitLabel] nvarchar(250) NULL,
    [ValueText] nvarchar(max) NULL)
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ConfigOptions') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ConfigOptions] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'Del') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultValue', N'DisplayOrder') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [DisplayOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ExpectedText') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ExpectedText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'FieldKey') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [FieldKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'FieldKind') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [FieldKind] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'FieldLabel') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [FieldLabel] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'Filled') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [Filled] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'GroupName') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [GroupName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'InstrumentName') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [InstrumentName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'IsRequired') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [IsRequired] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultValue', N'MethodName') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [MethodName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ProfileID') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ProfileID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ReagentLotID') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ReagentLotID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ReagentLotName') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ReagentLotName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ReferenceEditedAt') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ReferenceEditedAt] datetime NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ReferenceEditedBy') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ReferenceEditedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ReferenceIsOverride') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ReferenceIsOverride] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ReferenceOriginalText') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ReferenceOriginalText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ReportID') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ReportID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ResultFlag') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ResultFlag] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultValue', N'TemplateFieldID') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [TemplateFieldID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabResultValue', N'UnitLabel') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [UnitLabel] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabResultValue', N'ValueText') IS NULL ALTER TABLE [dbo].[TblLabResultValue] ADD [ValueText] nvarchar(max) NULL

--[TblLabServiceOrder]
IF OBJECT_ID(N'dbo.TblLabServiceOrder', N'U') IS NULL CREATE TABLE [dbo].[TblLabServiceOrder] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DisplayOrder] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'Del') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'DisplayOrder') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [DisplayOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'ItemID') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabServiceOrder', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabServiceOrder] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblLabServiceReportGroup]
IF OBJECT_ID(N'dbo.TblLabServiceReportGroup', N'U') IS NULL CREATE TABLE [dbo].[TblLabServiceReportGroup] (
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [GroupID] bigint NULL DEFAULT 0,
    [IsCustomized] bit NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabServiceReportGroup', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabServiceReportGroup] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabServiceReportGroup', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabServiceReportGroup] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabServiceReportGroup', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabServiceReportGroup] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceReportGroup', N'GroupID') IS NULL ALTER TABLE [dbo].[TblLabServiceReportGroup] ADD [GroupID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceReportGroup', N'IsCustomized') IS NULL ALTER TABLE [dbo].[TblLabServiceReportGroup] ADD [IsCustomized] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceReportGroup', N'ItemID') IS NULL ALTER TABLE [dbo].[TblLabServiceReportGroup] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceReportGroup', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabServiceReportGroup] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabServiceReportGroup', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabServiceReportGroup] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabServiceReportGroup', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabServiceReportGroup] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblLabServiceTemplateMap]
IF OBJECT_ID(N'dbo.TblLabServiceTemplateMap', N'U') IS NULL CREATE TABLE [dbo].[TblLabServiceTemplateMap] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TemplateID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabServiceTemplateMap', N'Del') IS NULL ALTER TABLE [dbo].[TblLabServiceTemplateMap] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceTemplateMap', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabServiceTemplateMap] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabServiceTemplateMap', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabServiceTemplateMap] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabServiceTemplateMap', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabServiceTemplateMap] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceTemplateMap', N'ItemID') IS NULL ALTER TABLE [dbo].[TblLabServiceTemplateMap] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceTemplateMap', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabServiceTemplateMap] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabServiceTemplateMap', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabServiceTemplateMap] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabServiceTemplateMap', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabServiceTemplateMap] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabServiceTemplateMap', N'TemplateID') IS NULL ALTER TABLE [dbo].[TblLabServiceTemplateMap] ADD [TemplateID] bigint NULL DEFAULT 0

--[TblLabSpecimen]
IF OBJECT_ID(N'dbo.TblLabSpecimen', N'U') IS NULL CREATE TABLE [dbo].[TblLabSpecimen] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AccessionNo] bigint NULL DEFAULT 0,
    [AccessionText] nvarchar(max) NULL,
    [CollectedAt] datetime2(7) NULL,
    [DailyDate] datetime NULL,
    [DailyNo] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [ReceivedAt] datetime2(7) NULL,
    [RejectedAt] datetime2(7) NULL,
    [RejectionReason] nvarchar(max) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0,
    [SpecimenStatus] nvarchar(250) NULL,
    [TubeIndex] bigint NULL DEFAULT 0,
    [TubeName] nvarchar(250) NULL,
    [TubeTypeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'AccessionNo') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [AccessionNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'AccessionText') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [AccessionText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'CollectedAt') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [CollectedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'DailyDate') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [DailyDate] datetime NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'DailyNo') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [DailyNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'Del') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'ReceivedAt') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [ReceivedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'RejectedAt') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [RejectedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'RejectionReason') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [RejectionReason] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'SickNo') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'SpecimenStatus') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [SpecimenStatus] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'TubeIndex') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [TubeIndex] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'TubeName') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [TubeName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimen', N'TubeTypeID') IS NULL ALTER TABLE [dbo].[TblLabSpecimen] ADD [TubeTypeID] bigint NULL DEFAULT 0

--[TblLabSpecimenDayNo]
IF OBJECT_ID(N'dbo.TblLabSpecimenDayNo', N'U') IS NULL CREATE TABLE [dbo].[TblLabSpecimenDayNo] (
    [DailyDate] datetime NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [LastNo] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabSpecimenDayNo', N'DailyDate') IS NULL ALTER TABLE [dbo].[TblLabSpecimenDayNo] ADD [DailyDate] datetime NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenDayNo', N'Del') IS NULL ALTER TABLE [dbo].[TblLabSpecimenDayNo] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimenDayNo', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabSpecimenDayNo] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenDayNo', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabSpecimenDayNo] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenDayNo', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabSpecimenDayNo] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimenDayNo', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblLabSpecimenDayNo] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimenDayNo', N'LastNo') IS NULL ALTER TABLE [dbo].[TblLabSpecimenDayNo] ADD [LastNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimenDayNo', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabSpecimenDayNo] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenDayNo', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabSpecimenDayNo] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenDayNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabSpecimenDayNo] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblLabSpecimenNo]
IF OBJECT_ID(N'dbo.TblLabSpecimenNo', N'U') IS NULL CREATE TABLE [dbo].[TblLabSpecimenNo] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabSpecimenNo', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabSpecimenNo] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenNo', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabSpecimenNo] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabSpecimenNo] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblLabSpecimenService]
IF OBJECT_ID(N'dbo.TblLabSpecimenService', N'U') IS NULL CREATE TABLE [dbo].[TblLabSpecimenService] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [MedicalServiceID] uniqueidentifier NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SpecimenID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'Del') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'MedicalServiceID') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [MedicalServiceID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabSpecimenService', N'SpecimenID') IS NULL ALTER TABLE [dbo].[TblLabSpecimenService] ADD [SpecimenID] bigint NULL DEFAULT 0

--[TblLabTubeType]
IF OBJECT_ID(N'dbo.TblLabTubeType', N'U') IS NULL CREATE TABLE [dbo].[TblLabTubeType] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ColorName] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DisplayOrder] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [IsActive] bit NULL DEFAULT 0,
    [LabelText] nvarchar(max) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TubeKind] bigint NULL DEFAULT 0,
    [TubeName] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblLabTubeType', N'ColorName') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [ColorName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblLabTubeType', N'Del') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabTubeType', N'DisplayOrder') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [DisplayOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabTubeType', N'EditDate') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblLabTubeType', N'EditTime') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabTubeType', N'EditUser') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabTubeType', N'IsActive') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [IsActive] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabTubeType', N'LabelText') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [LabelText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblLabTubeType', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblLabTubeType', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblLabTubeType', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabTubeType', N'TubeKind') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [TubeKind] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblLabTubeType', N'TubeName') IS NULL ALTER TABLE [dbo].[TblLabTubeType] ADD [TubeName] nvarchar(250) NULL

--[TblMainDeviceClaim]
IF OBJECT_ID(N'dbo.TblMainDeviceClaim', N'U') IS NULL CREATE TABLE [dbo].[TblMainDeviceClaim] (
    [ClaimedUtc] datetime2(7) NULL,
    [DeviceFingerprint] nvarchar(250) NULL,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [Generation] bigint NULL DEFAULT 0,
    [HostMode] nvarchar(250) NULL,
    [Id] tinyint NULL DEFAULT 0,
    [LastBackupState] nvarchar(400) NULL,
    [LastBackupUtc] datetime2(7) NULL,
    [LastHeartbeatUtc] datetime2(7) NULL,
    [LeaseUntilUtc] datetime NULL,
    [LicenseKind] nvarchar(40) NULL,
    [MachineName] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(0) NULL,
    [ServiceVersion] nvarchar(250) NULL,
    [TakeoverRequestedBy] nvarchar(250) NULL,
    [TakeoverRequestedUtc] datetime NULL,
    [WorkersJson] nvarchar(max) NULL)
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'ClaimedUtc') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [ClaimedUtc] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'DeviceFingerprint') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [DeviceFingerprint] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'Generation') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [Generation] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'HostMode') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [HostMode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'Id') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [Id] tinyint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'LastBackupState') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [LastBackupState] nvarchar(400) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'LastBackupUtc') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [LastBackupUtc] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'LastHeartbeatUtc') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [LastHeartbeatUtc] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'LeaseUntilUtc') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [LeaseUntilUtc] datetime NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'LicenseKind') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [LicenseKind] nvarchar(40) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'MachineName') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [MachineName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [SaveTime] time(0) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'ServiceVersion') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [ServiceVersion] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'TakeoverRequestedBy') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [TakeoverRequestedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'TakeoverRequestedUtc') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [TakeoverRequestedUtc] datetime NULL
IF COL_LENGTH(N'dbo.TblMainDeviceClaim', N'WorkersJson') IS NULL ALTER TABLE [dbo].[TblMainDeviceClaim] ADD [WorkersJson] nvarchar(max) NULL

--[TblManufacturingBatch]
IF OBJECT_ID(N'dbo.TblManufacturingBatch', N'U') IS NULL CREATE TABLE [dbo].[TblManufacturingBatch] (
    [AllocationMode] bigint NULL DEFAULT 0,
    [AnchorMovementID] bigint NULL DEFAULT 0,
    [DiscountPercent] decimal(18,3) NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [RelativeValueAllocation] bit NULL DEFAULT 0,
    [Version] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblManufacturingBatch', N'AllocationMode') IS NULL ALTER TABLE [dbo].[TblManufacturingBatch] ADD [AllocationMode] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatch', N'AnchorMovementID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatch] ADD [AnchorMovementID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatch', N'DiscountPercent') IS NULL ALTER TABLE [dbo].[TblManufacturingBatch] ADD [DiscountPercent] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatch', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingBatch] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatch', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatch] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatch', N'RelativeValueAllocation') IS NULL ALTER TABLE [dbo].[TblManufacturingBatch] ADD [RelativeValueAllocation] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatch', N'Version') IS NULL ALTER TABLE [dbo].[TblManufacturingBatch] ADD [Version] nvarchar(250) NULL

--[TblManufacturingBatchContribution]
IF OBJECT_ID(N'dbo.TblManufacturingBatchContribution', N'U') IS NULL CREATE TABLE [dbo].[TblManufacturingBatchContribution] (
    [ContributionID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ActualBaseQuantity] decimal(18,3) NULL DEFAULT 0,
    [ActualCost] decimal(18,3) NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [IsManual] bit NULL DEFAULT 0,
    [OutputLineID] bigint NULL DEFAULT 0,
    [PlannedBaseQuantity] decimal(18,3) NULL DEFAULT 0,
    [Quantity] decimal(18,3) NULL DEFAULT 0,
    [RawItemID] bigint NULL DEFAULT 0,
    [RawLineID] bigint NULL DEFAULT 0,
    [RawStoreID] bigint NULL DEFAULT 0,
    [RawUnitFactor] decimal(18,3) NULL DEFAULT 0,
    [RawUnitID] bigint NULL DEFAULT 0,
    [RecipeLineID] bigint NULL DEFAULT 0,
    [RecipeOutputBaseQuantity] decimal(18,3) NULL DEFAULT 0,
    [RecipeRawQuantity] decimal(18,3) NULL DEFAULT 0,
    [RowVersion] rowversion NOT NULL,
    [SlahiaDate] date NULL)
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'ActualBaseQuantity') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [ActualBaseQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'ActualCost') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [ActualCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'IsManual') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [IsManual] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'OutputLineID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [OutputLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'PlannedBaseQuantity') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [PlannedBaseQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'Quantity') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [Quantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'RawItemID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [RawItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'RawLineID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [RawLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'RawStoreID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [RawStoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'RawUnitFactor') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [RawUnitFactor] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'RawUnitID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [RawUnitID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'RecipeLineID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [RecipeLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'RecipeOutputBaseQuantity') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [RecipeOutputBaseQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'RecipeRawQuantity') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [RecipeRawQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'RowVersion') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [RowVersion] rowversion NOT NULL
IF COL_LENGTH(N'dbo.TblManufacturingBatchContribution', N'SlahiaDate') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchContribution] ADD [SlahiaDate] date NULL

--[TblManufacturingBatchExpenseOrigin]
IF OBJECT_ID(N'dbo.TblManufacturingBatchExpenseOrigin', N'U') IS NULL CREATE TABLE [dbo].[TblManufacturingBatchExpenseOrigin] (
    [ExpenseOriginID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CurrID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [ExpenseID] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [OutputLineID] bigint NULL DEFAULT 0,
    [SourceProductID] bigint NULL DEFAULT 0,
    [SourceProductName] nvarchar(max) NULL,
    [TemplateExpenseID] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'CurrID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'Del') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'ExpenseID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [ExpenseID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'Note') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'OutputLineID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [OutputLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'SourceProductID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [SourceProductID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'SourceProductName') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [SourceProductName] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'TemplateExpenseID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [TemplateExpenseID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchExpenseOrigin', N'TreeID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchExpenseOrigin] ADD [TreeID] bigint NULL DEFAULT 0

--[TblManufacturingBatchOutput]
IF OBJECT_ID(N'dbo.TblManufacturingBatchOutput', N'U') IS NULL CREATE TABLE [dbo].[TblManufacturingBatchOutput] (
    [Del] int NULL DEFAULT 0,
    [DirectMaterialCost] decimal(18,3) NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EstimatedUnitPrice] decimal(18,3) NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [ManualOverheadAmount] decimal(18,3) NULL DEFAULT 0,
    [OutputLineID] bigint NULL DEFAULT 0,
    [OverheadPercent] decimal(18,3) NULL DEFAULT 0,
    [RecipeLoaded] bit NULL DEFAULT 0,
    [RowVersion] rowversion NOT NULL,
    [SharedMaterialCost] decimal(18,3) NULL DEFAULT 0,
    [SortOrder] int NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'Del') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'DirectMaterialCost') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [DirectMaterialCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'EstimatedUnitPrice') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [EstimatedUnitPrice] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'ManualOverheadAmount') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [ManualOverheadAmount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'OutputLineID') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [OutputLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'OverheadPercent') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [OverheadPercent] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'RecipeLoaded') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [RecipeLoaded] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'RowVersion') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [RowVersion] rowversion NOT NULL
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'SharedMaterialCost') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [SharedMaterialCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingBatchOutput', N'SortOrder') IS NULL ALTER TABLE [dbo].[TblManufacturingBatchOutput] ADD [SortOrder] int NULL DEFAULT 0

--[TblManufacturingDemandLink]
IF OBJECT_ID(N'dbo.TblManufacturingDemandLink', N'U') IS NULL CREATE TABLE [dbo].[TblManufacturingDemandLink] (
    [DemandLinkID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [IsCommitted] bit NULL DEFAULT 0,
    [OutputLineID] bigint NULL DEFAULT 0,
    [Quantity] decimal(18,3) NULL DEFAULT 0,
    [SourceDocumentType] bigint NULL DEFAULT 0,
    [SourceFatoraID] bigint NULL DEFAULT 0,
    [SourceMovementID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblManufacturingDemandLink', N'Del') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandLink] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandLink', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandLink] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandLink', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandLink] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandLink', N'IsCommitted') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandLink] ADD [IsCommitted] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandLink', N'OutputLineID') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandLink] ADD [OutputLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandLink', N'Quantity') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandLink] ADD [Quantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandLink', N'SourceDocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandLink] ADD [SourceDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandLink', N'SourceFatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandLink] ADD [SourceFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandLink', N'SourceMovementID') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandLink] ADD [SourceMovementID] bigint NULL DEFAULT 0

--[TblManufacturingDemandReturnMap]
IF OBJECT_ID(N'dbo.TblManufacturingDemandReturnMap', N'U') IS NULL CREATE TABLE [dbo].[TblManufacturingDemandReturnMap] (
    [ReturnMapID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [Quantity] decimal(18,3) NULL DEFAULT 0,
    [ReturnDocumentType] bigint NULL DEFAULT 0,
    [ReturnFatoraID] bigint NULL DEFAULT 0,
    [ReturnMovementID] bigint NULL DEFAULT 0,
    [SourceDocumentType] bigint NULL DEFAULT 0,
    [SourceFatoraID] bigint NULL DEFAULT 0,
    [SourceMovementID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblManufacturingDemandReturnMap', N'Del') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandReturnMap] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandReturnMap', N'Quantity') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandReturnMap] ADD [Quantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandReturnMap', N'ReturnDocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandReturnMap] ADD [ReturnDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandReturnMap', N'ReturnFatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandReturnMap] ADD [ReturnFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandReturnMap', N'ReturnMovementID') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandReturnMap] ADD [ReturnMovementID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandReturnMap', N'SourceDocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandReturnMap] ADD [SourceDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandReturnMap', N'SourceFatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandReturnMap] ADD [SourceFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingDemandReturnMap', N'SourceMovementID') IS NULL ALTER TABLE [dbo].[TblManufacturingDemandReturnMap] ADD [SourceMovementID] bigint NULL DEFAULT 0

--[TblManufacturingOperationAudit]
IF OBJECT_ID(N'dbo.TblManufacturingOperationAudit', N'U') IS NULL CREATE TABLE [dbo].[TblManufacturingOperationAudit] (
    [AfterSnapshot] nvarchar(250) NULL,
    [BeforeSnapshot] nvarchar(250) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [OccurredAt] datetime2(7) NULL,
    [Operation] nvarchar(16) NULL,
    [UserID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblManufacturingOperationAudit', N'AfterSnapshot') IS NULL ALTER TABLE [dbo].[TblManufacturingOperationAudit] ADD [AfterSnapshot] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblManufacturingOperationAudit', N'BeforeSnapshot') IS NULL ALTER TABLE [dbo].[TblManufacturingOperationAudit] ADD [BeforeSnapshot] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblManufacturingOperationAudit', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingOperationAudit] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingOperationAudit', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingOperationAudit] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingOperationAudit', N'OccurredAt') IS NULL ALTER TABLE [dbo].[TblManufacturingOperationAudit] ADD [OccurredAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblManufacturingOperationAudit', N'Operation') IS NULL ALTER TABLE [dbo].[TblManufacturingOperationAudit] ADD [Operation] nvarchar(16) NULL
IF COL_LENGTH(N'dbo.TblManufacturingOperationAudit', N'UserID') IS NULL ALTER TABLE [dbo].[TblManufacturingOperationAudit] ADD [UserID] bigint NULL DEFAULT 0

--[TblManufacturingReviewOccurrence]
IF OBJECT_ID(N'dbo.TblManufacturingReviewOccurrence', N'U') IS NULL CREATE TABLE [dbo].[TblManufacturingReviewOccurrence] (
    [OccurrenceID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CreatedAt] datetime2 NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [ReadAt] datetime2(7) NULL,
    [ReasonCodes] nvarchar(250) NULL,
    [RecipientDoneAt] datetime2(7) NULL,
    [ReminderID] bigint NULL DEFAULT 0,
    [RequestedBy] nvarchar(250) NULL,
    [SourceRevision] nvarchar(250) NULL,
    [TargetUserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblManufacturingReviewOccurrence', N'CreatedAt') IS NULL ALTER TABLE [dbo].[TblManufacturingReviewOccurrence] ADD [CreatedAt] datetime2 NULL
IF COL_LENGTH(N'dbo.TblManufacturingReviewOccurrence', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingReviewOccurrence] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingReviewOccurrence', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingReviewOccurrence] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingReviewOccurrence', N'ReadAt') IS NULL ALTER TABLE [dbo].[TblManufacturingReviewOccurrence] ADD [ReadAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblManufacturingReviewOccurrence', N'ReasonCodes') IS NULL ALTER TABLE [dbo].[TblManufacturingReviewOccurrence] ADD [ReasonCodes] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblManufacturingReviewOccurrence', N'RecipientDoneAt') IS NULL ALTER TABLE [dbo].[TblManufacturingReviewOccurrence] ADD [RecipientDoneAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblManufacturingReviewOccurrence', N'ReminderID') IS NULL ALTER TABLE [dbo].[TblManufacturingReviewOccurrence] ADD [ReminderID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingReviewOccurrence', N'RequestedBy') IS NULL ALTER TABLE [dbo].[TblManufacturingReviewOccurrence] ADD [RequestedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblManufacturingReviewOccurrence', N'SourceRevision') IS NULL ALTER TABLE [dbo].[TblManufacturingReviewOccurrence] ADD [SourceRevision] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblManufacturingReviewOccurrence', N'TargetUserNo') IS NULL ALTER TABLE [dbo].[TblManufacturingReviewOccurrence] ADD [TargetUserNo] bigint NULL DEFAULT 0

--[TblManufacturingSourceRevision]
IF OBJECT_ID(N'dbo.TblManufacturingSourceRevision', N'U') IS NULL CREATE TABLE [dbo].[TblManufacturingSourceRevision] (
    [RevisionID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ChildDocumentType] bigint NULL DEFAULT 0,
    [ChildFatoraID] bigint NULL DEFAULT 0,
    [CreatedAt] datetime2(7) NULL,
    [CreatedBy] bigint NULL DEFAULT 0,
    [CreateKey] nvarchar(64) NULL,
    [LogicalOrderMovementID] bigint NULL DEFAULT 0,
    [ParentDocumentType] bigint NULL DEFAULT 0,
    [ParentFatoraID] bigint NULL DEFAULT 0,
    [ParentSnapshot] nvarchar(max) NULL,
    [RootDocumentType] bigint NULL DEFAULT 0,
    [RootFatoraID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'ChildDocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [ChildDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'ChildFatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [ChildFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'CreatedAt') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [CreatedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'CreatedBy') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [CreatedBy] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'CreateKey') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [CreateKey] nvarchar(64) NULL
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'LogicalOrderMovementID') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [LogicalOrderMovementID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'ParentDocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [ParentDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'ParentFatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [ParentFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'ParentSnapshot') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [ParentSnapshot] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'RootDocumentType') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [RootDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevision', N'RootFatoraID') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevision] ADD [RootFatoraID] bigint NULL DEFAULT 0

--[TblManufacturingSourceRevisionRow]
IF OBJECT_ID(N'dbo.TblManufacturingSourceRevisionRow', N'U') IS NULL CREATE TABLE [dbo].[TblManufacturingSourceRevisionRow] (
    [RevisionRowID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ChildMovementID] bigint NULL DEFAULT 0,
    [LogicalOrderMovementID] bigint NULL DEFAULT 0,
    [ParentMovementID] bigint NULL DEFAULT 0,
    [RevisionID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevisionRow', N'ChildMovementID') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevisionRow] ADD [ChildMovementID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevisionRow', N'LogicalOrderMovementID') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevisionRow] ADD [LogicalOrderMovementID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevisionRow', N'ParentMovementID') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevisionRow] ADD [ParentMovementID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblManufacturingSourceRevisionRow', N'RevisionID') IS NULL ALTER TABLE [dbo].[TblManufacturingSourceRevisionRow] ADD [RevisionID] bigint NULL DEFAULT 0

--[TblMarbleAccrual]
IF OBJECT_ID(N'dbo.TblMarbleAccrual', N'U') IS NULL CREATE TABLE [dbo].[TblMarbleAccrual] (
    [AccrualID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [Fingerprint] nvarchar(250) NULL,
    [JournalDocumentID] bigint NULL DEFAULT 0,
    [JournalSheetID] bigint NULL DEFAULT 0,
    [Posted] bit NULL,
    [QaidID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TotalBase] decimal(18,3) NULL DEFAULT 0,
    [TotalCurrency] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'Del') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'Fingerprint') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [Fingerprint] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'JournalDocumentID') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [JournalDocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'JournalSheetID') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [JournalSheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'Posted') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [Posted] bit NULL
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'QaidID') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'TotalBase') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [TotalBase] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleAccrual', N'TotalCurrency') IS NULL ALTER TABLE [dbo].[TblMarbleAccrual] ADD [TotalCurrency] decimal(18,3) NULL DEFAULT 0

--[TblMarbleCutWage]
IF OBJECT_ID(N'dbo.TblMarbleCutWage', N'U') IS NULL CREATE TABLE [dbo].[TblMarbleCutWage] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [GroupID] uniqueidentifier NULL,
    [ItemNisbaID] bigint NULL DEFAULT 0,
    [MaterialLineID] bigint NULL DEFAULT 0,
    [NetMaterialCurrency] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TechnicianName] nvarchar(250) NULL,
    [TechnicianTreeID] bigint NULL DEFAULT 0,
    [WageBase] decimal(18,3) NULL DEFAULT 0,
    [WageCurrency] nvarchar(250) NULL,
    [WageKind] bigint NULL DEFAULT 0,
    [WageQuantity] decimal(18,3) NULL DEFAULT 0,
    [WageRate] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'Del') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'GroupID') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [GroupID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'ItemNisbaID') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [ItemNisbaID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'MaterialLineID') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [MaterialLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'NetMaterialCurrency') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [NetMaterialCurrency] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'TechnicianName') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [TechnicianName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'TechnicianTreeID') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [TechnicianTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'WageBase') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [WageBase] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'WageCurrency') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [WageCurrency] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'WageKind') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [WageKind] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'WageQuantity') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [WageQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleCutWage', N'WageRate') IS NULL ALTER TABLE [dbo].[TblMarbleCutWage] ADD [WageRate] decimal(18,3) NULL DEFAULT 0

--[TblMarbleDailyWage]
IF OBJECT_ID(N'dbo.TblMarbleDailyWage', N'U') IS NULL CREATE TABLE [dbo].[TblMarbleDailyWage] (
    [AmountBase] decimal(18,3) NULL DEFAULT 0,
    [AmountCurrency] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [CurrSarf] decimal(18,3) NULL DEFAULT 0,
    [DayCount] int NULL DEFAULT 0,
    [DayRate] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [ExpenseTreeID] bigint NULL DEFAULT 0,
    [JournalDocumentID] bigint NULL DEFAULT 0,
    [JournalSheetID] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [QaidID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SourceID] uniqueidentifier NULL,
    [TechnicianName] nvarchar(250) NULL,
    [TechnicianTreeID] bigint NULL DEFAULT 0,
    [WorkDate] datetime NULL)
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'AmountBase') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [AmountBase] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'AmountCurrency') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [AmountCurrency] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'CurrID') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'CurrSarf') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [CurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'DayCount') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [DayCount] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'DayRate') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [DayRate] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'Del') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'ExpenseTreeID') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [ExpenseTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'JournalDocumentID') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [JournalDocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'JournalSheetID') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [JournalSheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'Note') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'QaidID') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'SourceID') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [SourceID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'TechnicianName') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [TechnicianName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'TechnicianTreeID') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [TechnicianTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleDailyWage', N'WorkDate') IS NULL ALTER TABLE [dbo].[TblMarbleDailyWage] ADD [WorkDate] datetime NULL

--[TblMarbleGroup]
IF OBJECT_ID(N'dbo.TblMarbleGroup', N'U') IS NULL CREATE TABLE [dbo].[TblMarbleGroup] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [GroupID] uniqueidentifier NULL,
    [LengthCm] decimal(18,3) NULL DEFAULT 0,
    [MaterialLineID] bigint NULL DEFAULT 0,
    [ParcelReference] nvarchar(250) NULL,
    [PieceCount] int NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SketchMarkup] nvarchar(250) NULL,
    [SourceBarcodeID] bigint NULL DEFAULT 0,
    [ThicknessCm] nvarchar(250) NULL,
    [Version] nvarchar(250) NULL,
    [WidthCm] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'Del') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'GroupID') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [GroupID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'LengthCm') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [LengthCm] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'MaterialLineID') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [MaterialLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'ParcelReference') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [ParcelReference] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'PieceCount') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [PieceCount] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'SketchMarkup') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [SketchMarkup] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'SourceBarcodeID') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [SourceBarcodeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'ThicknessCm') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [ThicknessCm] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'Version') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [Version] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleGroup', N'WidthCm') IS NULL ALTER TABLE [dbo].[TblMarbleGroup] ADD [WidthCm] decimal(18,3) NULL DEFAULT 0

--[TblMarbleOperation]
IF OBJECT_ID(N'dbo.TblMarbleOperation', N'U') IS NULL CREATE TABLE [dbo].[TblMarbleOperation] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Category] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [Edges] nvarchar(250) NULL,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FatoraHarakaID] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [GroupID] uniqueidentifier NULL,
    [InvoiceLineID] bigint NULL DEFAULT 0,
    [ItemNisbaID] bigint NULL DEFAULT 0,
    [ManualSalesQuantity] decimal(18,3) NULL DEFAULT 0,
    [ManualWageQuantity] decimal(18,3) NULL DEFAULT 0,
    [NetServiceCurrency] decimal(18,3) NULL DEFAULT 0,
    [NewOperation] nvarchar(250) NULL,
    [OldOperation] nvarchar(250) NULL,
    [OperationID] uniqueidentifier NULL,
    [SalesQuantity] decimal(18,3) NULL DEFAULT 0,
    [SalesUnit] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SellingPrice] decimal(18,3) NULL DEFAULT 0,
    [ServiceItemID] bigint NULL DEFAULT 0,
    [ServiceName] nvarchar(250) NULL,
    [SketchMarkup] nvarchar(250) NULL,
    [TechnicianName] nvarchar(250) NULL,
    [TechnicianTreeID] bigint NULL DEFAULT 0,
    [WageBase] decimal(18,3) NULL DEFAULT 0,
    [WageCurrency] decimal(18,3) NULL DEFAULT 0,
    [WageKind] bigint NULL DEFAULT 0,
    [WageQuantity] decimal(18,3) NULL DEFAULT 0,
    [WageRate] decimal(18,3) NULL DEFAULT 0,
    [WageUnit] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'Category') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [Category] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'Del') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'Edges') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [Edges] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'FatoraHarakaID') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [FatoraHarakaID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'GroupID') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [GroupID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'InvoiceLineID') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [InvoiceLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'ItemNisbaID') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [ItemNisbaID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'ManualSalesQuantity') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [ManualSalesQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'ManualWageQuantity') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [ManualWageQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'NetServiceCurrency') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [NetServiceCurrency] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'NewOperation') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [NewOperation] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'OldOperation') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [OldOperation] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'OperationID') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [OperationID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'SalesQuantity') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [SalesQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'SalesUnit') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [SalesUnit] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'SellingPrice') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [SellingPrice] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'ServiceItemID') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [ServiceItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'ServiceName') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [ServiceName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'SketchMarkup') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [SketchMarkup] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'TechnicianName') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [TechnicianName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'TechnicianTreeID') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [TechnicianTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'WageBase') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [WageBase] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'WageCurrency') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [WageCurrency] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'WageKind') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [WageKind] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'WageQuantity') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [WageQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'WageRate') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [WageRate] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleOperation', N'WageUnit') IS NULL ALTER TABLE [dbo].[TblMarbleOperation] ADD [WageUnit] nvarchar(250) NULL

--[TblMarbleService]
IF OBJECT_ID(N'dbo.TblMarbleService', N'U') IS NULL CREATE TABLE [dbo].[TblMarbleService] (
    [Category] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [Enabled] bit NULL,
    [SalesUnit] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ServiceItemID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblMarbleService', N'Category') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [Category] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleService', N'Del') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleService', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleService', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleService', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleService', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleService', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleService', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleService', N'Enabled') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [Enabled] bit NULL
IF COL_LENGTH(N'dbo.TblMarbleService', N'SalesUnit') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [SalesUnit] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleService', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleService', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleService', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleService', N'ServiceItemID') IS NULL ALTER TABLE [dbo].[TblMarbleService] ADD [ServiceItemID] bigint NULL DEFAULT 0

--[TblMarbleTechnicianRate]
IF OBJECT_ID(N'dbo.TblMarbleTechnicianRate', N'U') IS NULL CREATE TABLE [dbo].[TblMarbleTechnicianRate] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [Enabled] bit NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ServiceItemID] bigint NULL DEFAULT 0,
    [TechnicianTreeID] bigint NULL DEFAULT 0,
    [WageKind] bigint NULL DEFAULT 0,
    [WageRate] decimal(18,3) NULL DEFAULT 0,
    [WageUnit] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'Del') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'Enabled') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [Enabled] bit NULL
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'ServiceItemID') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [ServiceItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'TechnicianTreeID') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [TechnicianTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'WageKind') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [WageKind] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'WageRate') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [WageRate] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleTechnicianRate', N'WageUnit') IS NULL ALTER TABLE [dbo].[TblMarbleTechnicianRate] ADD [WageUnit] nvarchar(250) NULL

--[TblMarbleWasteAllocation]
IF OBJECT_ID(N'dbo.TblMarbleWasteAllocation', N'U') IS NULL CREATE TABLE [dbo].[TblMarbleWasteAllocation] (
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [ProductionLineID] bigint NULL DEFAULT 0,
    [WasteSourceLineID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblMarbleWasteAllocation', N'Del') IS NULL ALTER TABLE [dbo].[TblMarbleWasteAllocation] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWasteAllocation', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblMarbleWasteAllocation] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWasteAllocation', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblMarbleWasteAllocation] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWasteAllocation', N'ProductionLineID') IS NULL ALTER TABLE [dbo].[TblMarbleWasteAllocation] ADD [ProductionLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWasteAllocation', N'WasteSourceLineID') IS NULL ALTER TABLE [dbo].[TblMarbleWasteAllocation] ADD [WasteSourceLineID] bigint NULL DEFAULT 0

--[TblMarbleWastePosting]
IF OBJECT_ID(N'dbo.TblMarbleWastePosting', N'U') IS NULL CREATE TABLE [dbo].[TblMarbleWastePosting] (
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [ExpenseTreeID] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [JournalDocumentID] bigint NULL DEFAULT 0,
    [JournalSheetID] bigint NULL DEFAULT 0,
    [Posted] nvarchar(250) NULL,
    [QaidID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TotalBase] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'Del') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'ExpenseTreeID') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [ExpenseTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'JournalDocumentID') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [JournalDocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'JournalSheetID') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [JournalSheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'Posted') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [Posted] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'QaidID') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMarbleWastePosting', N'TotalBase') IS NULL ALTER TABLE [dbo].[TblMarbleWastePosting] ADD [TotalBase] decimal(18,3) NULL DEFAULT 0

--[TblMedicalMedicationEvent]
IF OBJECT_ID(N'dbo.TblMedicalMedicationEvent', N'U') IS NULL CREATE TABLE [dbo].[TblMedicalMedicationEvent] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CreatedAt] datetime2 NULL,
    [CreatedBy] nvarchar(100) NULL,
    [EventType] nvarchar(40) NULL,
    [NewStatus] nvarchar(250) NULL,
    [OldStatus] nvarchar(250) NULL,
    [PrescriptionID] bigint NULL DEFAULT 0,
    [Reason] varchar(40) NULL,
    [ScheduleID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblMedicalMedicationEvent', N'CreatedAt') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationEvent] ADD [CreatedAt] datetime2 NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationEvent', N'CreatedBy') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationEvent] ADD [CreatedBy] nvarchar(100) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationEvent', N'EventType') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationEvent] ADD [EventType] nvarchar(40) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationEvent', N'NewStatus') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationEvent] ADD [NewStatus] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationEvent', N'OldStatus') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationEvent] ADD [OldStatus] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationEvent', N'PrescriptionID') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationEvent] ADD [PrescriptionID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalMedicationEvent', N'Reason') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationEvent] ADD [Reason] varchar(40) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationEvent', N'ScheduleID') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationEvent] ADD [ScheduleID] bigint NULL DEFAULT 0

--[TblMedicalMedicationSchedule]
IF OBJECT_ID(N'dbo.TblMedicalMedicationSchedule', N'U') IS NULL CREATE TABLE [dbo].[TblMedicalMedicationSchedule] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [Dose] nvarchar(250) NULL,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EncounterID] bigint NULL DEFAULT 0,
    [EnterNo] bigint NULL DEFAULT 0,
    [GivenDate] datetime NULL,
    [GivenTime] datetime NULL,
    [GivenUser] nvarchar(250) NULL,
    [ItemID] bigint NULL DEFAULT 0,
    [LineKey] uniqueidentifier NULL,
    [MedicationName] nvarchar(250) NULL,
    [Note] nvarchar(max) NULL,
    [PrescriptionID] bigint NULL DEFAULT 0,
    [Route] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ScheduledDate] datetime NULL,
    [ScheduledTime] datetime NULL,
    [SickNo] bigint NULL DEFAULT 0,
    [SkipReason] nvarchar(250) NULL,
    [Status] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'Del') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'Dose') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [Dose] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'EncounterID') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [EncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'GivenDate') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [GivenDate] datetime NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'GivenTime') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [GivenTime] datetime NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'GivenUser') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [GivenUser] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'ItemID') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'LineKey') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [LineKey] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'MedicationName') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [MedicationName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'Note') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'PrescriptionID') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [PrescriptionID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'Route') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [Route] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'ScheduledDate') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [ScheduledDate] datetime NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'ScheduledTime') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [ScheduledTime] datetime NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'SickNo') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'SkipReason') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [SkipReason] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalMedicationSchedule', N'Status') IS NULL ALTER TABLE [dbo].[TblMedicalMedicationSchedule] ADD [Status] nvarchar(250) NULL

--[TblMedicalNursingNote]
IF OBJECT_ID(N'dbo.TblMedicalNursingNote', N'U') IS NULL CREATE TABLE [dbo].[TblMedicalNursingNote] (
    [NoteID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BloodPressure] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [EnterNo] bigint NULL DEFAULT 0,
    [NoteAt] datetime2(7) NULL,
    [NoteText] nvarchar(max) NULL,
    [NurseUser] nvarchar(250) NULL,
    [Oxygen] nvarchar(250) NULL,
    [Pulse] nvarchar(250) NULL,
    [Respiration] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0,
    [Temperature] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'BloodPressure') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [BloodPressure] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'Del') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'NoteAt') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [NoteAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'NoteText') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [NoteText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'NurseUser') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [NurseUser] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'Oxygen') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [Oxygen] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'Pulse') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [Pulse] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'Respiration') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [Respiration] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'SickNo') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalNursingNote', N'Temperature') IS NULL ALTER TABLE [dbo].[TblMedicalNursingNote] ADD [Temperature] nvarchar(250) NULL

--[TblMedicalPrescription]
IF OBJECT_ID(N'dbo.TblMedicalPrescription', N'U') IS NULL CREATE TABLE [dbo].[TblMedicalPrescription] (
    [PrescriptionID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ChartGeneratedAt] datetime NULL,
    [ChartVersion] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EncounterID] bigint NULL DEFAULT 0,
    [EnterNo] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [PharmacyDocumentType] bigint NULL DEFAULT 0,
    [PharmacyFatoraID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0,
    [Status] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'ChartGeneratedAt') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [ChartGeneratedAt] datetime NULL
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'ChartVersion') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [ChartVersion] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'Del') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'DocNo') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'EncounterID') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [EncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'PharmacyDocumentType') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [PharmacyDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'PharmacyFatoraID') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [PharmacyFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'SickNo') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescription', N'Status') IS NULL ALTER TABLE [dbo].[TblMedicalPrescription] ADD [Status] nvarchar(250) NULL

--[TblMedicalPrescriptionDispense]
IF OBJECT_ID(N'dbo.TblMedicalPrescriptionDispense', N'U') IS NULL CREATE TABLE [dbo].[TblMedicalPrescriptionDispense] (
    [DispenseID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [PrescriptionID] bigint NULL DEFAULT 0,
    [PresLineKey] uniqueidentifier NULL,
    [Qty] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblMedicalPrescriptionDispense', N'Del') IS NULL ALTER TABLE [dbo].[TblMedicalPrescriptionDispense] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescriptionDispense', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblMedicalPrescriptionDispense] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescriptionDispense', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblMedicalPrescriptionDispense] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescriptionDispense', N'PrescriptionID') IS NULL ALTER TABLE [dbo].[TblMedicalPrescriptionDispense] ADD [PrescriptionID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescriptionDispense', N'PresLineKey') IS NULL ALTER TABLE [dbo].[TblMedicalPrescriptionDispense] ADD [PresLineKey] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblMedicalPrescriptionDispense', N'Qty') IS NULL ALTER TABLE [dbo].[TblMedicalPrescriptionDispense] ADD [Qty] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalPrescriptionDispense', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMedicalPrescriptionDispense] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalPrescriptionDispense', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMedicalPrescriptionDispense] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalPrescriptionDispense', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMedicalPrescriptionDispense] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblMedicalServiceEvent]
IF OBJECT_ID(N'dbo.TblMedicalServiceEvent', N'U') IS NULL CREATE TABLE [dbo].[TblMedicalServiceEvent] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AttachmentID] bigint NULL DEFAULT 0,
    [CreatedAt] datetime2 NULL,
    [CreatedBy] nvarchar(100) NULL,
    [Documentation] nvarchar(250) NULL,
    [EventType] nvarchar(40) NULL,
    [LabMahlolNo] bigint NULL DEFAULT 0,
    [LabResult] nvarchar(250) NULL,
    [MedicalServiceID] uniqueidentifier NULL,
    [NewStatus] nvarchar(250) NULL,
    [OldStatus] nvarchar(250) NULL,
    [Reason] varchar(40) NULL)
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'AttachmentID') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [AttachmentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'CreatedAt') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [CreatedAt] datetime2 NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'CreatedBy') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [CreatedBy] nvarchar(100) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'Documentation') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [Documentation] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'EventType') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [EventType] nvarchar(40) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'LabMahlolNo') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [LabMahlolNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'LabResult') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [LabResult] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'MedicalServiceID') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [MedicalServiceID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'NewStatus') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [NewStatus] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'OldStatus') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [OldStatus] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceEvent', N'Reason') IS NULL ALTER TABLE [dbo].[TblMedicalServiceEvent] ADD [Reason] varchar(40) NULL

--[TblMedicalServiceExecution]
IF OBJECT_ID(N'dbo.TblMedicalServiceExecution', N'U') IS NULL CREATE TABLE [dbo].[TblMedicalServiceExecution] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CreatedAt] datetime2 NULL,
    [CreatedBy] nvarchar(100) NULL,
    [DocNo] bigint NULL DEFAULT 0,
    [Documentation] nvarchar(250) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [ItemName] nvarchar(max) NULL,
    [LabMahlolNo] bigint NULL DEFAULT 0,
    [LabResult] nvarchar(250) NULL,
    [MedicalServiceID] uniqueidentifier NULL,
    [Quantity] decimal(18,3) NULL DEFAULT 0,
    [RequestedDate] datetime NULL,
    [RowVersion] rowversion NOT NULL,
    [SickNo] bigint NULL DEFAULT 0,
    [SourceEncounterID] bigint NULL DEFAULT 0,
    [Status] nvarchar(250) NULL,
    [UpdatedAt] datetime2(7) NULL,
    [UpdatedBy] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'CreatedAt') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [CreatedAt] datetime2 NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'CreatedBy') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [CreatedBy] nvarchar(100) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'DocNo') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'Documentation') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [Documentation] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'ItemID') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'ItemName') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [ItemName] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'LabMahlolNo') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [LabMahlolNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'LabResult') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [LabResult] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'MedicalServiceID') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [MedicalServiceID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'Quantity') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [Quantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'RequestedDate') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [RequestedDate] datetime NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'RowVersion') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [RowVersion] rowversion NOT NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'SickNo') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'SourceEncounterID') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [SourceEncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'Status') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [Status] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'UpdatedAt') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [UpdatedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceExecution', N'UpdatedBy') IS NULL ALTER TABLE [dbo].[TblMedicalServiceExecution] ADD [UpdatedBy] nvarchar(250) NULL

--[TblMedicalServiceInvoiceState]
IF OBJECT_ID(N'dbo.TblMedicalServiceInvoiceState', N'U') IS NULL CREATE TABLE [dbo].[TblMedicalServiceInvoiceState] (
    [AttemptID] uniqueidentifier NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [IsPublishing] bit NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0,
    [SnapshotXml] nvarchar(max) NULL,
    [UpdatedAt] datetime2(7) NULL,
    [UpdatedBy] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblMedicalServiceInvoiceState', N'AttemptID') IS NULL ALTER TABLE [dbo].[TblMedicalServiceInvoiceState] ADD [AttemptID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceInvoiceState', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblMedicalServiceInvoiceState] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceInvoiceState', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblMedicalServiceInvoiceState] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceInvoiceState', N'IsPublishing') IS NULL ALTER TABLE [dbo].[TblMedicalServiceInvoiceState] ADD [IsPublishing] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceInvoiceState', N'SickNo') IS NULL ALTER TABLE [dbo].[TblMedicalServiceInvoiceState] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalServiceInvoiceState', N'SnapshotXml') IS NULL ALTER TABLE [dbo].[TblMedicalServiceInvoiceState] ADD [SnapshotXml] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceInvoiceState', N'UpdatedAt') IS NULL ALTER TABLE [dbo].[TblMedicalServiceInvoiceState] ADD [UpdatedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalServiceInvoiceState', N'UpdatedBy') IS NULL ALTER TABLE [dbo].[TblMedicalServiceInvoiceState] ADD [UpdatedBy] nvarchar(250) NULL

--[TblMedicalSpecialtyModule]
IF OBJECT_ID(N'dbo.TblMedicalSpecialtyModule', N'U') IS NULL CREATE TABLE [dbo].[TblMedicalSpecialtyModule] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [IsEnabled] bit NULL DEFAULT 0,
    [ModuleCaption] nvarchar(250) NULL,
    [ModuleKey] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SortOrder] int NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'Del') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'IsEnabled') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [IsEnabled] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'ModuleCaption') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [ModuleCaption] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'ModuleKey') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [ModuleKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalSpecialtyModule', N'SortOrder') IS NULL ALTER TABLE [dbo].[TblMedicalSpecialtyModule] ADD [SortOrder] int NULL DEFAULT 0

--[TblMedicalTextTemplate]
IF OBJECT_ID(N'dbo.TblMedicalTextTemplate', N'U') IS NULL CREATE TABLE [dbo].[TblMedicalTextTemplate] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [FieldCaption] nvarchar(250) NULL,
    [FieldKey] nvarchar(250) NULL,
    [IsDoctorTemplate] bit NULL DEFAULT 0,
    [IsFavorite] bit NULL DEFAULT 0,
    [IsSystemTemplate] bit NULL DEFAULT 0,
    [LastUseDate] datetime NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TemplateLanguage] nvarchar(50) NULL,
    [TemplateText] nvarchar(max) NULL,
    [UseCount] int NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'Del') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'DocNo') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'EditDate') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'EditTime') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'EditUser') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'FieldCaption') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [FieldCaption] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'FieldKey') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [FieldKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'IsDoctorTemplate') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [IsDoctorTemplate] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'IsFavorite') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [IsFavorite] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'IsSystemTemplate') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [IsSystemTemplate] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'LastUseDate') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [LastUseDate] datetime NULL
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'TemplateLanguage') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [TemplateLanguage] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'TemplateText') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [TemplateText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblMedicalTextTemplate', N'UseCount') IS NULL ALTER TABLE [dbo].[TblMedicalTextTemplate] ADD [UseCount] int NULL DEFAULT 0

--[TblNisba]
IF OBJECT_ID(N'dbo.TblNisba', N'U') IS NULL CREATE TABLE [dbo].[TblNisba] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Alnisba] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [ExamNo] bigint NULL DEFAULT 0,
    [PriceNo] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblNisba', N'Alnisba') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [Alnisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblNisba', N'Del') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblNisba', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblNisba', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblNisba', N'DocNo') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblNisba', N'EditDate') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblNisba', N'EditUser') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblNisba', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblNisba', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblNisba', N'ExamNo') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [ExamNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblNisba', N'PriceNo') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [PriceNo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblNisba', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblNisba', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblNisba] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblOperationSchedule]
IF OBJECT_ID(N'dbo.TblOperationSchedule', N'U') IS NULL CREATE TABLE [dbo].[TblOperationSchedule] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AlamalyaNo] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [OverlapAck] nvarchar(250) NULL,
    [OverlapAckDate] datetime NULL,
    [OverlapAckTime] datetime NULL,
    [OverlapAckUser] nvarchar(250) NULL,
    [OverlapDetail] nvarchar(250) NULL,
    [ProcedureName] nvarchar(250) NULL,
    [RoomItemID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ScheduleDate] datetime NULL,
    [SickNo] bigint NULL DEFAULT 0,
    [Status] nvarchar(250) NULL,
    [SurgeonDocNo] bigint NULL DEFAULT 0,
    [TeamText] nvarchar(max) NULL,
    [TimeFrom] time(7) NULL,
    [TimeTo] time(7) NULL)
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'AlamalyaNo') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [AlamalyaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'Del') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'EditDate') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'EditTime') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'EditUser') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'OverlapAck') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [OverlapAck] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'OverlapAckDate') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [OverlapAckDate] datetime NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'OverlapAckTime') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [OverlapAckTime] datetime NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'OverlapAckUser') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [OverlapAckUser] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'OverlapDetail') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [OverlapDetail] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'ProcedureName') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [ProcedureName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'RoomItemID') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [RoomItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'ScheduleDate') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [ScheduleDate] datetime NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'SickNo') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'Status') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [Status] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'SurgeonDocNo') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [SurgeonDocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'TeamText') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [TeamText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'TimeFrom') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [TimeFrom] time(7) NULL
IF COL_LENGTH(N'dbo.TblOperationSchedule', N'TimeTo') IS NULL ALTER TABLE [dbo].[TblOperationSchedule] ADD [TimeTo] time(7) NULL

--[TblParty]
IF OBJECT_ID(N'dbo.TblParty', N'U') IS NULL CREATE TABLE [dbo].[TblParty] (
    [PartyID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CustomerTreeID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [Email] nvarchar(250) NULL,
    [Note] nvarchar(max) NULL,
    [PartyName] nvarchar(250) NULL,
    [Phone2] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SupplierTreeID] bigint NULL DEFAULT 0,
    [TaxNo] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblParty', N'CustomerTreeID') IS NULL ALTER TABLE [dbo].[TblParty] ADD [CustomerTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblParty', N'Del') IS NULL ALTER TABLE [dbo].[TblParty] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblParty', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblParty] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblParty', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblParty] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblParty', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblParty] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblParty', N'EditDate') IS NULL ALTER TABLE [dbo].[TblParty] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblParty', N'EditTime') IS NULL ALTER TABLE [dbo].[TblParty] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblParty', N'EditUser') IS NULL ALTER TABLE [dbo].[TblParty] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblParty', N'Email') IS NULL ALTER TABLE [dbo].[TblParty] ADD [Email] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblParty', N'Note') IS NULL ALTER TABLE [dbo].[TblParty] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblParty', N'PartyName') IS NULL ALTER TABLE [dbo].[TblParty] ADD [PartyName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblParty', N'Phone2') IS NULL ALTER TABLE [dbo].[TblParty] ADD [Phone2] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblParty', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblParty] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblParty', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblParty] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblParty', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblParty] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblParty', N'SupplierTreeID') IS NULL ALTER TABLE [dbo].[TblParty] ADD [SupplierTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblParty', N'TaxNo') IS NULL ALTER TABLE [dbo].[TblParty] ADD [TaxNo] decimal(18,3) NULL DEFAULT 0

--[TblPartyContact]
IF OBJECT_ID(N'dbo.TblPartyContact', N'U') IS NULL CREATE TABLE [dbo].[TblPartyContact] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ContactName] nvarchar(250) NULL,
    [ContactRole] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [PartyID] bigint NULL DEFAULT 0,
    [Phone] nvarchar(250) NULL,
    [Preferred] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [WhatsApp] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblPartyContact', N'ContactName') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [ContactName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPartyContact', N'ContactRole') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [ContactRole] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPartyContact', N'Del') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyContact', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblPartyContact', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPartyContact', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyContact', N'EditDate') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblPartyContact', N'EditTime') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPartyContact', N'EditUser') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyContact', N'Note') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblPartyContact', N'PartyID') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [PartyID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyContact', N'Phone') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [Phone] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPartyContact', N'Preferred') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [Preferred] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyContact', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblPartyContact', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPartyContact', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyContact', N'WhatsApp') IS NULL ALTER TABLE [dbo].[TblPartyContact] ADD [WhatsApp] nvarchar(250) NULL

--[TblPartyLink]
IF OBJECT_ID(N'dbo.TblPartyLink', N'U') IS NULL CREATE TABLE [dbo].[TblPartyLink] (
    [LinkID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ControlTreeID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [IsCurrent] bit NULL DEFAULT 0,
    [PartyID] bigint NULL DEFAULT 0,
    [PartyType] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblPartyLink', N'ControlTreeID') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [ControlTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyLink', N'Del') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyLink', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblPartyLink', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPartyLink', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyLink', N'EditDate') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblPartyLink', N'EditTime') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPartyLink', N'EditUser') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyLink', N'IsCurrent') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [IsCurrent] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyLink', N'PartyID') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [PartyID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyLink', N'PartyType') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [PartyType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPartyLink', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblPartyLink', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPartyLink', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPartyLink', N'TreeID') IS NULL ALTER TABLE [dbo].[TblPartyLink] ADD [TreeID] bigint NULL DEFAULT 0

--[TblPatientClinicalForm]
IF OBJECT_ID(N'dbo.TblPatientClinicalForm', N'U') IS NULL CREATE TABLE [dbo].[TblPatientClinicalForm] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EncounterID] bigint NULL DEFAULT 0,
    [EnterNo] bigint NULL DEFAULT 0,
    [FormKey] nvarchar(250) NULL,
    [FormStatus] nvarchar(250) NULL,
    [MeetingDate] datetime NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0,
    [SignedDate] datetime NULL,
    [SignedTime] datetime NULL,
    [SignedUser] decimal(18,3) NULL DEFAULT 0,
    [VersionNo] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'Del') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'EditDate') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'EditTime') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'EditUser') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'EncounterID') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [EncounterID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'FormKey') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [FormKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'FormStatus') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [FormStatus] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'MeetingDate') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [MeetingDate] datetime NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'SickNo') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'SignedDate') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [SignedDate] datetime NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'SignedTime') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [SignedTime] datetime NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'SignedUser') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [SignedUser] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalForm', N'VersionNo') IS NULL ALTER TABLE [dbo].[TblPatientClinicalForm] ADD [VersionNo] nvarchar(250) NULL

--[TblPatientClinicalFormApproval]
IF OBJECT_ID(N'dbo.TblPatientClinicalFormApproval', N'U') IS NULL CREATE TABLE [dbo].[TblPatientClinicalFormApproval] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ApprovedDate] date NULL,
    [ApprovedTime] nvarchar(20) NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FormID] bigint NULL DEFAULT 0,
    [InvalidateDate] datetime NULL,
    [InvalidatedByRevision] nvarchar(250) NULL,
    [InvalidateTime] datetime NULL,
    [MemberDocNo] bigint NULL DEFAULT 0,
    [MemberRole] nvarchar(250) NULL,
    [MemberUserNo] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ValidRevisionNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'ApprovedDate') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [ApprovedDate] date NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'ApprovedTime') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [ApprovedTime] nvarchar(20) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'Del') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'EditDate') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'EditTime') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'EditUser') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'FormID') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [FormID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'InvalidateDate') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [InvalidateDate] datetime NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'InvalidatedByRevision') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [InvalidatedByRevision] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'InvalidateTime') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [InvalidateTime] datetime NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'MemberDocNo') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [MemberDocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'MemberRole') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [MemberRole] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'MemberUserNo') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [MemberUserNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalFormApproval', N'ValidRevisionNo') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormApproval] ADD [ValidRevisionNo] bigint NULL DEFAULT 0

--[TblPatientClinicalFormValue]
IF OBJECT_ID(N'dbo.TblPatientClinicalFormValue', N'U') IS NULL CREATE TABLE [dbo].[TblPatientClinicalFormValue] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [FieldKey] nvarchar(250) NULL,
    [FormID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ValueText] nvarchar(max) NULL,
    [ValueType] nvarchar(50) NULL)
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'Del') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'FieldKey') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [FieldKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'FormID') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [FormID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'ValueText') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [ValueText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblPatientClinicalFormValue', N'ValueType') IS NULL ALTER TABLE [dbo].[TblPatientClinicalFormValue] ADD [ValueType] nvarchar(50) NULL

--[TblPatientProblemList]
IF OBJECT_ID(N'dbo.TblPatientProblemList', N'U') IS NULL CREATE TABLE [dbo].[TblPatientProblemList] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CurrentTreatment] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [LastReviewDate] datetime NULL,
    [Notes] nvarchar(max) NULL,
    [OnsetDate] datetime NULL,
    [ProblemName] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Severity] varchar(20) NULL,
    [SickNo] bigint NULL DEFAULT 0,
    [Status] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'CurrentTreatment') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [CurrentTreatment] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'Del') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'LastReviewDate') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [LastReviewDate] datetime NULL
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'Notes') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [Notes] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'OnsetDate') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [OnsetDate] datetime NULL
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'ProblemName') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [ProblemName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'Severity') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [Severity] varchar(20) NULL
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'SickNo') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPatientProblemList', N'Status') IS NULL ALTER TABLE [dbo].[TblPatientProblemList] ADD [Status] nvarchar(250) NULL

--[TblPresDose]
IF OBJECT_ID(N'dbo.TblPresDose', N'U') IS NULL CREATE TABLE [dbo].[TblPresDose] (
    [Dose] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblPresDose', N'Dose') IS NULL ALTER TABLE [dbo].[TblPresDose] ADD [Dose] nvarchar(250) NULL

--[TblPresDuration]
IF OBJECT_ID(N'dbo.TblPresDuration', N'U') IS NULL CREATE TABLE [dbo].[TblPresDuration] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [Duration] nvarchar(250) NULL,
    [DurationCode] nvarchar(250) NULL,
    [DurationDays] int NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblPresDuration', N'Del') IS NULL ALTER TABLE [dbo].[TblPresDuration] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresDuration', N'Duration') IS NULL ALTER TABLE [dbo].[TblPresDuration] ADD [Duration] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPresDuration', N'DurationCode') IS NULL ALTER TABLE [dbo].[TblPresDuration] ADD [DurationCode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPresDuration', N'DurationDays') IS NULL ALTER TABLE [dbo].[TblPresDuration] ADD [DurationDays] int NULL DEFAULT 0

--[TblPresFrquency]
IF OBJECT_ID(N'dbo.TblPresFrquency', N'U') IS NULL CREATE TABLE [dbo].[TblPresFrquency] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DefaultTimes] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [FrequencyCode] nvarchar(250) NULL,
    [Frquency] nvarchar(250) NULL,
    [IntervalHours] bigint NULL DEFAULT 0,
    [IsAsNeeded] bit NULL DEFAULT 0,
    [IsStat] bit NULL DEFAULT 0,
    [TimesPerDay] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblPresFrquency', N'DefaultTimes') IS NULL ALTER TABLE [dbo].[TblPresFrquency] ADD [DefaultTimes] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPresFrquency', N'Del') IS NULL ALTER TABLE [dbo].[TblPresFrquency] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresFrquency', N'FrequencyCode') IS NULL ALTER TABLE [dbo].[TblPresFrquency] ADD [FrequencyCode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPresFrquency', N'Frquency') IS NULL ALTER TABLE [dbo].[TblPresFrquency] ADD [Frquency] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPresFrquency', N'IntervalHours') IS NULL ALTER TABLE [dbo].[TblPresFrquency] ADD [IntervalHours] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresFrquency', N'IsAsNeeded') IS NULL ALTER TABLE [dbo].[TblPresFrquency] ADD [IsAsNeeded] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresFrquency', N'IsStat') IS NULL ALTER TABLE [dbo].[TblPresFrquency] ADD [IsStat] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresFrquency', N'TimesPerDay') IS NULL ALTER TABLE [dbo].[TblPresFrquency] ADD [TimesPerDay] bigint NULL DEFAULT 0

--[TblPresName]
IF OBJECT_ID(N'dbo.TblPresName', N'U') IS NULL CREATE TABLE [dbo].[TblPresName] (
    [Del] int NULL DEFAULT 0,
    [MedicationId] bigint NULL DEFAULT 0,
    [MedicationName] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblPresName', N'Del') IS NULL ALTER TABLE [dbo].[TblPresName] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresName', N'MedicationId') IS NULL ALTER TABLE [dbo].[TblPresName] ADD [MedicationId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresName', N'MedicationName') IS NULL ALTER TABLE [dbo].[TblPresName] ADD [MedicationName] nvarchar(250) NULL

--[TblPresRoute]
IF OBJECT_ID(N'dbo.TblPresRoute', N'U') IS NULL CREATE TABLE [dbo].[TblPresRoute] (
    [Route] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblPresRoute', N'Route') IS NULL ALTER TABLE [dbo].[TblPresRoute] ADD [Route] nvarchar(250) NULL

--[TblPresVisit]
IF OBJECT_ID(N'dbo.TblPresVisit', N'U') IS NULL CREATE TABLE [dbo].[TblPresVisit] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocNote] nvarchar(max) NULL,
    [Dose] nvarchar(250) NULL,
    [Duration] nvarchar(250) NULL,
    [FatoraID] bigint NULL DEFAULT 0,
    [Frquency] nvarchar(250) NULL,
    [MedicationId] bigint NULL DEFAULT 0,
    [MedicationName] nvarchar(250) NULL,
    [PrescriptionID] bigint NULL DEFAULT 0,
    [PresDurationDays] int NULL DEFAULT 0,
    [PresFrequencyCode] nvarchar(250) NULL,
    [PresItemID] bigint NULL DEFAULT 0,
    [PresLineKey] uniqueidentifier NULL,
    [PresQuantity] decimal(18,3) NULL DEFAULT 0,
    [PresStartDate] datetime NULL,
    [PresStartTime] datetime NULL,
    [PresTimesPerDay] bigint NULL DEFAULT 0,
    [Route] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblPresVisit', N'Del') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresVisit', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresVisit', N'DocNote') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [DocNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'Dose') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [Dose] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'Duration') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [Duration] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresVisit', N'Frquency') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [Frquency] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'MedicationId') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [MedicationId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresVisit', N'MedicationName') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [MedicationName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'PrescriptionID') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [PrescriptionID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresVisit', N'PresDurationDays') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [PresDurationDays] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresVisit', N'PresFrequencyCode') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [PresFrequencyCode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'PresItemID') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [PresItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresVisit', N'PresLineKey') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [PresLineKey] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'PresQuantity') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [PresQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresVisit', N'PresStartDate') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [PresStartDate] datetime NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'PresStartTime') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [PresStartTime] datetime NULL
IF COL_LENGTH(N'dbo.TblPresVisit', N'PresTimesPerDay') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [PresTimesPerDay] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPresVisit', N'Route') IS NULL ALTER TABLE [dbo].[TblPresVisit] ADD [Route] nvarchar(250) NULL

--[TblPrice]
IF OBJECT_ID(N'dbo.TblPrice', N'U') IS NULL CREATE TABLE [dbo].[TblPrice] (
    [PriceNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [PriceName] nvarchar(250) NULL,
    [PriceNisba] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SaveTime] time(7) NULL,
    [EditTime] time(7) NULL,
    [DeleteTime] time(7) NULL)
IF COL_LENGTH(N'dbo.TblPrice', N'Del') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPrice', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblPrice', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPrice', N'EditDate') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblPrice', N'EditUser') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPrice', N'PriceName') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [PriceName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPrice', N'PriceNisba') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [PriceNisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPrice', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblPrice', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPrice', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPrice', N'EditTime') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPrice', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblPrice] ADD [DeleteTime] time(7) NULL

--[TblPriceExam]
IF OBJECT_ID(N'dbo.TblPriceExam', N'U') IS NULL CREATE TABLE [dbo].[TblPriceExam] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ComNisba] nvarchar(250) NULL,
    [ComNo] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocNisba] nvarchar(250) NULL,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [ExamCount] int NULL DEFAULT 0,
    [ExamMelsavel] nvarchar(250) NULL,
    [ExamNo] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [ItemSar] decimal(18,3) NULL DEFAULT 0,
    [PriceExamNo] decimal(18,3) NULL DEFAULT 0,
    [SickNisba] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblPriceExam', N'ComNisba') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [ComNisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPriceExam', N'ComNo') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [ComNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExam', N'Del') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExam', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblPriceExam', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExam', N'DocNisba') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [DocNisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPriceExam', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExam', N'EiadaTypeNo') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [EiadaTypeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExam', N'ExamCount') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [ExamCount] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExam', N'ExamMelsavel') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [ExamMelsavel] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPriceExam', N'ExamNo') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [ExamNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExam', N'ItemID') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExam', N'ItemSar') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [ItemSar] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExam', N'PriceExamNo') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [PriceExamNo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExam', N'SickNisba') IS NULL ALTER TABLE [dbo].[TblPriceExam] ADD [SickNisba] nvarchar(250) NULL

--[TblPriceExamNo]
IF OBJECT_ID(N'dbo.TblPriceExamNo', N'U') IS NULL CREATE TABLE [dbo].[TblPriceExamNo] (
    [ComNo] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [PriceExamName] nvarchar(250) NULL,
    [PriceExamNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'ComNo') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [ComNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'Del') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'EditDate') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'EditUser') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'PriceExamName') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [PriceExamName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'PriceExamNo') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [PriceExamNo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'EditTime') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPriceExamNo', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblPriceExamNo] ADD [DeleteTime] time(7) NULL

--[TblProgSetting]
IF OBJECT_ID(N'dbo.TblProgSetting', N'U') IS NULL CREATE TABLE [dbo].[TblProgSetting] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AdminNote] nvarchar(max) NULL,
    [AllowGift] bit NULL DEFAULT 0,
    [AllowLocalUpdate] bit NULL DEFAULT 0,
    [AllowQaidMaly] bit NULL DEFAULT 0,
    [AllowSlahiaDate] bit NULL DEFAULT 0,
    [AllowStore] bit NULL DEFAULT 0,
    [AllowTaqreep] bit NULL DEFAULT 0,
    [AllowUnit] bit NULL DEFAULT 0,
    [AlowRepeateItem] bit NULL DEFAULT 0,
    [ArchivePrepareMode] bigint NULL DEFAULT 0,
    [AsasAltahmel] decimal(18,3) NULL DEFAULT 0,
    [AskCurrencyRate] bit NULL DEFAULT 0,
    [AutoFatoraTempShra] bit NULL DEFAULT 0,
    [AutoUpdateCheck] bit NULL,
    [BackupIntervalHours] bigint NULL DEFAULT 0,
    [BackupPath] nvarchar(250) NULL,
    [BarcodeReaderImagePath] nvarchar(250) NULL,
    [BioDatabaseName] nvarchar(250) NULL,
    [BioPassword] nvarchar(250) NULL,
    [BioServerName] nvarchar(250) NULL,
    [BioTimeServerType] int NULL DEFAULT 0,
    [BioTimeUrl] nvarchar(250) NULL,
    [BioTimeVersion] nvarchar(250) NULL,
    [BioUserName] nvarchar(250) NULL,
    [CardMasrofNisba] decimal(18,3) NULL DEFAULT 0,
    [CasherPrinter] nvarchar(250) NULL,
    [ChFatoraBarcode] bit NULL DEFAULT 0,
    [ChFatoraLiveEnter] bit NULL DEFAULT 0,
    [ChSmartItemSearch] bit NULL DEFAULT 0,
    [CodeLabelSize] int NULL DEFAULT 0,
    [CodePrinter] nvarchar(250) NULL,
    [CompanyMessage] nvarchar(max) NULL,
    [CostAsSarShra] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [DecimalsAmount] tinyint NULL,
    [DecimalsCost] tinyint NULL,
    [DecimalsPercent] tinyint NULL,
    [DecimalsPrice] tinyint NULL,
    [DecimalsQuantity] tinyint NULL,
    [DecimalsRate] tinyint NULL,
    [defult_curr] nvarchar(250) NULL,
    [DefultUnity] int NULL DEFAULT 0,
    [DeskSlimmingEnabled] bit NULL DEFAULT 0,
    [DesktopOfflineMaxDays] int NULL DEFAULT 0,
    [DesktopOfflineMirrorPath] nvarchar(250) NULL,
    [DesktopOfflineOnLoss] nvarchar(250) NULL,
    [DocumentClassificationEnabled] bit NULL,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [ElkhsmMenHesabarhanBahz] bit NULL DEFAULT 0,
    [EndSession] decimal(18,3) NULL DEFAULT 0,
    [EntajCostQema] decimal(18,3) NULL DEFAULT 0,
    [EnterFatoraGarmetra] int NULL DEFAULT 0,
    [EnterProject] decimal(18,3) NULL DEFAULT 0,
    [EnterTreeCost] int NULL DEFAULT 0,
    [EventTime] decimal(18,3) NULL DEFAULT 0,
    [GroupTalabyaPrinter] bit NULL,
    [HideFatoraDetails] bit NULL DEFAULT 0,
    [HideFatoraQR] bit NULL DEFAULT 0,
    [HideTreeMelsavel] bit NULL DEFAULT 0,
    [HomeAssistantURL] nvarchar(250) NULL,
    [HospitalAdmissionFileFeeItemID] bigint NULL DEFAULT 0,
    [HospitalAutoRoomInvoice] bit NULL DEFAULT 0,
    [HospitalMedicationOverdueMinutes] bigint NULL DEFAULT 0,
    [HospitalPharmacySheetID] bigint NULL DEFAULT 0,
    [HospitalStructuredPrescription] bit NULL DEFAULT 0,
    [KeyDr] nvarchar(250) NULL,
    [LabExternalBilling] bit NULL DEFAULT 0,
    [LabExternalPostJournal] bit NULL DEFAULT 0,
    [LabExternalPriceSource] tinyint NULL DEFAULT 0,
    [LabLabelPrinter] nvarchar(250) NULL,
    [LabLabelsAtReception] int NULL DEFAULT 0,
    [LegacyOrderLinkUi] int NULL DEFAULT 0,
    [ManufacturingEffectiveCorrection] bit NULL,
    [MarbleCatalogVersion] decimal(18,3) NULL DEFAULT 0,
    [MarbleExpenseTreeID] bigint NULL DEFAULT 0,
    [MarbleJournalSheetID] bigint NULL DEFAULT 0,
    [MarbleSchemaReady] bit NULL DEFAULT 0,
    [MezanCode] int NULL DEFAULT 0,
    [NewAfterSave] bit NULL DEFAULT 0,
    [OrderApprovalLimit] decimal(18,3) NULL DEFAULT 0,
    [OrderAutoPermit] bit NULL,
    [OrderIssueInvoiceSheet] int NULL DEFAULT 0,
    [OrderProductionCreditTree] decimal(18,3) NULL DEFAULT 0,
    [OrderProductionSheet] int NULL DEFAULT 0,
    [OrderProductionValuation] int NULL DEFAULT 0,
    [OrderReceiptInvoiceSheet] int NULL DEFAULT 0,
    [PaperType] int NULL DEFAULT 0,
    [PrintAfterSave] int NULL DEFAULT 0,
    [PrintFatoraDirect] int NULL DEFAULT 0,
    [ProgGroupNo] bigint NULL DEFAULT 0,
    [ProgLogOut] bigint NULL DEFAULT 0,
    [ProjectBudgetAlertMode] int NULL,
    [PurchaseVarianceTolerance] decimal(18,3) NULL DEFAULT 0,
    [ReligiousCityCode] nvarchar(32) NULL,
    [ReligiousDailyContentNotifications] bit NULL DEFAULT 0,
    [ReligiousNotificationSound] bit NULL DEFAULT 0,
    [ReligiousOccasionNotifications] bit NULL DEFAULT 0,
    [ReligiousPanelEnabled] bit NULL DEFAULT 0,
    [ReligiousPrayerNotifications] bit NULL DEFAULT 0,
    [SarSarf] decimal(18,3) NULL DEFAULT 0,
    [SearchWithOutEnter] bit NULL DEFAULT 0,
    [SendDiagnosticsToSila] bit NULL DEFAULT 0,
    [SendDiagnosticsToVelrato] bit NULL,
    [ServiceJobsEnabled] bit NULL DEFAULT 0,
    [ServiceJobWaitSeconds] int NULL DEFAULT 0,
    [SetMandobSarNisbaPay] bit NULL DEFAULT 0,
    [SetNisbaTreeByFatora] bit NULL DEFAULT 0,
    [ShowAlbaad] int NULL DEFAULT 0,
    [ShowMaxUnityKmia] bit NULL DEFAULT 0,
    [ShowSadadForm] bit NULL DEFAULT 0,
    [ShowTreeAsTreeCost] bit NULL DEFAULT 0,
    [ShowUserShortCutButton] bit NULL DEFAULT 0,
    [SilaClassicShell] int NULL DEFAULT 0,
    [SkipCheackItemMelsavel] bit NULL DEFAULT 0,
    [SkipSetItemOrHesabMelsavel] bigint NULL DEFAULT 0,
    [SMSApiKey] nvarchar(250) NULL,
    [SMSCallerID] nvarchar(250) NULL,
    [SMSLastMelsavelMessage] nvarchar(max) NULL,
    [SMSSecretKey] nvarchar(250) NULL,
    [StopAutoBackup] bit NULL DEFAULT 0,
    [StopAutoClose] bit NULL DEFAULT 0,
    [StopAutoSelectUnity] bit NULL DEFAULT 0,
    [SubLedgerPickMode] bigint NULL DEFAULT 0,
    [SystemEdit_Car] int NULL DEFAULT 0,
    [SystemEdit_Gartefen] int NULL DEFAULT 0,
    [SystemEdit_Marble] int NULL DEFAULT 0,
    [SystemEdit_PelteZa] int NULL DEFAULT 0,
    [SystemEdit_Resturant] int NULL DEFAULT 0,
    [SystemEdit_Service] int NULL DEFAULT 0,
    [SystemEdit_Welvezo] int NULL DEFAULT 0,
    [SystemType] int NULL,
    [TOKEN] nvarchar(250) NULL,
    [TreeJardType] int NULL DEFAULT 0,
    [TreeType] int NULL DEFAULT 0,
    [UseBranches] bit NULL DEFAULT 0,
    [UseCloudMailbox] bit NULL DEFAULT 0,
    [UseCostCenters] bit NULL,
    [UseDesktopOffline] bit NULL DEFAULT 0,
    [UseItemExpiryDates] bit NULL,
    [UseNewMainShell] bit NULL DEFAULT 0,
    [UseOrderWorkflow] bit NULL DEFAULT 0,
    [UseOrderWorkOrder] bit NULL DEFAULT 0,
    [UseProjects] bit NULL DEFAULT 0,
    [UseSilaWorkspace] bit NULL DEFAULT 0,
    [UseSubLedger] bit NULL DEFAULT 0,
    [UseVelratoWorkspace] bit NULL DEFAULT 0,
    [VelratoAiDocumentMode] bigint NULL DEFAULT 0,
    [VelratoClassicShell] bit NULL DEFAULT 0,
    [VerNumber] nvarchar(250) NULL,
    [WahadatAsasAltahmel] int NULL DEFAULT 0,
    [WhatsAppLastMelsavelMessage] nvarchar(max) NULL,
    [WorkHouer] decimal(18,3) NULL DEFAULT 0,
    [YearStartDate] datetime NULL)
IF COL_LENGTH(N'dbo.TblProgSetting', N'AdminNote') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AdminNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'AllowGift') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AllowGift] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AllowLocalUpdate') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AllowLocalUpdate] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AllowQaidMaly') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AllowQaidMaly] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AllowSlahiaDate') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AllowSlahiaDate] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AllowStore') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AllowStore] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AllowTaqreep') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AllowTaqreep] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AllowUnit') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AllowUnit] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AlowRepeateItem') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AlowRepeateItem] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ArchivePrepareMode') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ArchivePrepareMode] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AsasAltahmel') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AsasAltahmel] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AskCurrencyRate') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AskCurrencyRate] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AutoFatoraTempShra') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AutoFatoraTempShra] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'AutoUpdateCheck') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [AutoUpdateCheck] bit NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'BackupIntervalHours') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [BackupIntervalHours] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'BackupPath') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [BackupPath] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'BarcodeReaderImagePath') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [BarcodeReaderImagePath] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'BioDatabaseName') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [BioDatabaseName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'BioPassword') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [BioPassword] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'BioServerName') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [BioServerName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'BioTimeServerType') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [BioTimeServerType] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'BioTimeUrl') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [BioTimeUrl] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'BioTimeVersion') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [BioTimeVersion] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'BioUserName') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [BioUserName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'CardMasrofNisba') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [CardMasrofNisba] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'CasherPrinter') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [CasherPrinter] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'ChFatoraBarcode') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ChFatoraBarcode] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ChFatoraLiveEnter') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ChFatoraLiveEnter] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ChSmartItemSearch') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ChSmartItemSearch] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'CodeLabelSize') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [CodeLabelSize] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'CodePrinter') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [CodePrinter] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'CompanyMessage') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [CompanyMessage] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'CostAsSarShra') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [CostAsSarShra] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'CurrID') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'DecimalsAmount') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DecimalsAmount] tinyint NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'DecimalsCost') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DecimalsCost] tinyint NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'DecimalsPercent') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DecimalsPercent] tinyint NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'DecimalsPrice') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DecimalsPrice] tinyint NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'DecimalsQuantity') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DecimalsQuantity] tinyint NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'DecimalsRate') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DecimalsRate] tinyint NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'defult_curr') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [defult_curr] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'DefultUnity') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DefultUnity] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'DeskSlimmingEnabled') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DeskSlimmingEnabled] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'DesktopOfflineMaxDays') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DesktopOfflineMaxDays] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'DesktopOfflineMirrorPath') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DesktopOfflineMirrorPath] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'DesktopOfflineOnLoss') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DesktopOfflineOnLoss] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'DocumentClassificationEnabled') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [DocumentClassificationEnabled] bit NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'EditDate') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'EditTime') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'EditUser') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ElkhsmMenHesabarhanBahz') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ElkhsmMenHesabarhanBahz] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'EndSession') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [EndSession] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'EntajCostQema') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [EntajCostQema] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'EnterFatoraGarmetra') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [EnterFatoraGarmetra] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'EnterProject') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [EnterProject] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'EnterTreeCost') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [EnterTreeCost] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'EventTime') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [EventTime] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'GroupTalabyaPrinter') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [GroupTalabyaPrinter] bit NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'HideFatoraDetails') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [HideFatoraDetails] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'HideFatoraQR') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [HideFatoraQR] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'HideTreeMelsavel') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [HideTreeMelsavel] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'HomeAssistantURL') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [HomeAssistantURL] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'HospitalAdmissionFileFeeItemID') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [HospitalAdmissionFileFeeItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'HospitalAutoRoomInvoice') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [HospitalAutoRoomInvoice] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'HospitalMedicationOverdueMinutes') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [HospitalMedicationOverdueMinutes] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'HospitalPharmacySheetID') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [HospitalPharmacySheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'HospitalStructuredPrescription') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [HospitalStructuredPrescription] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'KeyDr') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [KeyDr] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'LabExternalBilling') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [LabExternalBilling] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'LabExternalPostJournal') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [LabExternalPostJournal] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'LabExternalPriceSource') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [LabExternalPriceSource] tinyint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'LabLabelPrinter') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [LabLabelPrinter] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'LabLabelsAtReception') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [LabLabelsAtReception] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'LegacyOrderLinkUi') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [LegacyOrderLinkUi] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ManufacturingEffectiveCorrection') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ManufacturingEffectiveCorrection] bit NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'MarbleCatalogVersion') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [MarbleCatalogVersion] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'MarbleExpenseTreeID') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [MarbleExpenseTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'MarbleJournalSheetID') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [MarbleJournalSheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'MarbleSchemaReady') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [MarbleSchemaReady] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'MezanCode') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [MezanCode] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'NewAfterSave') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [NewAfterSave] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'OrderApprovalLimit') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [OrderApprovalLimit] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'OrderAutoPermit') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [OrderAutoPermit] bit NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'OrderIssueInvoiceSheet') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [OrderIssueInvoiceSheet] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'OrderProductionCreditTree') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [OrderProductionCreditTree] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'OrderProductionSheet') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [OrderProductionSheet] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'OrderProductionValuation') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [OrderProductionValuation] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'OrderReceiptInvoiceSheet') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [OrderReceiptInvoiceSheet] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'PaperType') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [PaperType] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'PrintAfterSave') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [PrintAfterSave] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'PrintFatoraDirect') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [PrintFatoraDirect] int NULL DEFAULT 0
-- A right or switch that the program compares with 1 was a bit column (read back as True, -1 as a number): it becomes a number.
IF EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblProgSetting') AND name=N'PrintFatoraDirect' AND system_type_id=104) EXEC(N'DECLARE @d nvarchar(400)=(SELECT N''ALTER TABLE [dbo].[TblProgSetting] DROP CONSTRAINT ''+QUOTENAME(d.name) FROM sys.default_constraints d JOIN sys.columns c ON c.object_id=d.parent_object_id AND c.column_id=d.parent_column_id WHERE d.parent_object_id=OBJECT_ID(N''dbo.TblProgSetting'') AND c.name=N''PrintFatoraDirect''); IF @d IS NOT NULL EXEC(@d); ALTER TABLE [dbo].[TblProgSetting] ALTER COLUMN [PrintFatoraDirect] int NULL; ALTER TABLE [dbo].[TblProgSetting] ADD DEFAULT 0 FOR [PrintFatoraDirect]')
IF COL_LENGTH(N'dbo.TblProgSetting', N'ProgGroupNo') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ProgGroupNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ProgLogOut') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ProgLogOut] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ProjectBudgetAlertMode') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ProjectBudgetAlertMode] int NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'PurchaseVarianceTolerance') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [PurchaseVarianceTolerance] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousCityCode') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ReligiousCityCode] nvarchar(32) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousDailyContentNotifications') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ReligiousDailyContentNotifications] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousNotificationSound') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ReligiousNotificationSound] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousOccasionNotifications') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ReligiousOccasionNotifications] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousPanelEnabled') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ReligiousPanelEnabled] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousPrayerNotifications') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ReligiousPrayerNotifications] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SarSarf') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SarSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SearchWithOutEnter') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SearchWithOutEnter] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SendDiagnosticsToSila') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SendDiagnosticsToSila] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SendDiagnosticsToVelrato') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SendDiagnosticsToVelrato] bit NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'ServiceJobsEnabled') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ServiceJobsEnabled] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ServiceJobWaitSeconds') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ServiceJobWaitSeconds] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SetMandobSarNisbaPay') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SetMandobSarNisbaPay] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SetNisbaTreeByFatora') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SetNisbaTreeByFatora] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ShowAlbaad') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ShowAlbaad] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ShowMaxUnityKmia') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ShowMaxUnityKmia] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ShowSadadForm') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ShowSadadForm] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ShowTreeAsTreeCost') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ShowTreeAsTreeCost] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'ShowUserShortCutButton') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [ShowUserShortCutButton] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SilaClassicShell') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SilaClassicShell] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SkipCheackItemMelsavel') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SkipCheackItemMelsavel] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SkipSetItemOrHesabMelsavel') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SkipSetItemOrHesabMelsavel] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SMSApiKey') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SMSApiKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'SMSCallerID') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SMSCallerID] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'SMSLastMelsavelMessage') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SMSLastMelsavelMessage] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'SMSSecretKey') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SMSSecretKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'StopAutoBackup') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [StopAutoBackup] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'StopAutoClose') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [StopAutoClose] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'StopAutoSelectUnity') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [StopAutoSelectUnity] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SubLedgerPickMode') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SubLedgerPickMode] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SystemEdit_Car') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SystemEdit_Car] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SystemEdit_Gartefen') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SystemEdit_Gartefen] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SystemEdit_Marble') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SystemEdit_Marble] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SystemEdit_PelteZa') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SystemEdit_PelteZa] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SystemEdit_Resturant') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SystemEdit_Resturant] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SystemEdit_Service') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SystemEdit_Service] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SystemEdit_Welvezo') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SystemEdit_Welvezo] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'SystemType') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [SystemType] int NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'TOKEN') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [TOKEN] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'TreeJardType') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [TreeJardType] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'TreeType') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [TreeType] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseBranches') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseBranches] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseCloudMailbox') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseCloudMailbox] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseCostCenters') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseCostCenters] bit NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseDesktopOffline') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseDesktopOffline] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseItemExpiryDates') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseItemExpiryDates] bit NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseNewMainShell') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseNewMainShell] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseOrderWorkflow') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseOrderWorkflow] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseOrderWorkOrder') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseOrderWorkOrder] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseProjects') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseProjects] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseSilaWorkspace') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseSilaWorkspace] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseSubLedger') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseSubLedger] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'UseVelratoWorkspace') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [UseVelratoWorkspace] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'VelratoAiDocumentMode') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [VelratoAiDocumentMode] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'VelratoClassicShell') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [VelratoClassicShell] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'VerNumber') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [VerNumber] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'WahadatAsasAltahmel') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [WahadatAsasAltahmel] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'WhatsAppLastMelsavelMessage') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [WhatsAppLastMelsavelMessage] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblProgSetting', N'WorkHouer') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [WorkHouer] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProgSetting', N'YearStartDate') IS NULL ALTER TABLE [dbo].[TblProgSetting] ADD [YearStartDate] datetime NULL

--[TblProject]
IF OBJECT_ID(N'dbo.TblProject', N'U') IS NULL CREATE TABLE [dbo].[TblProject] (
    [ProjectID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BranchID] bigint NULL DEFAULT 0,
    [BudgetAlertMode] bigint NULL DEFAULT 0,
    [ContractValue] decimal(18,3) NULL DEFAULT 0,
    [CustomerTreeID] bigint NULL DEFAULT 0,
    [DateFinish] nvarchar(250) NULL,
    [DateStart] nvarchar(250) NULL,
    [DefaultTreeCostID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EstimatedCost] decimal(18,3) NULL DEFAULT 0,
    [HideProject] bit NULL DEFAULT 0,
    [Name] nvarchar(250) NULL,
    [ProjectDetails] nvarchar(max) NULL,
    [ProjectName] nvarchar(250) NULL,
    [ProjectNo] bigint NULL DEFAULT 0,
    [ProjectState] bigint NULL DEFAULT 0,
    [ProjectType] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblProject', N'BranchID') IS NULL ALTER TABLE [dbo].[TblProject] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'BudgetAlertMode') IS NULL ALTER TABLE [dbo].[TblProject] ADD [BudgetAlertMode] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'ContractValue') IS NULL ALTER TABLE [dbo].[TblProject] ADD [ContractValue] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'CustomerTreeID') IS NULL ALTER TABLE [dbo].[TblProject] ADD [CustomerTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'DateFinish') IS NULL ALTER TABLE [dbo].[TblProject] ADD [DateFinish] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProject', N'DateStart') IS NULL ALTER TABLE [dbo].[TblProject] ADD [DateStart] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProject', N'DefaultTreeCostID') IS NULL ALTER TABLE [dbo].[TblProject] ADD [DefaultTreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'Del') IS NULL ALTER TABLE [dbo].[TblProject] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblProject] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblProject', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblProject] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblProject', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblProject] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'EditDate') IS NULL ALTER TABLE [dbo].[TblProject] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblProject', N'EditTime') IS NULL ALTER TABLE [dbo].[TblProject] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblProject', N'EditUser') IS NULL ALTER TABLE [dbo].[TblProject] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'EstimatedCost') IS NULL ALTER TABLE [dbo].[TblProject] ADD [EstimatedCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'HideProject') IS NULL ALTER TABLE [dbo].[TblProject] ADD [HideProject] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'Name') IS NULL ALTER TABLE [dbo].[TblProject] ADD [Name] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProject', N'ProjectDetails') IS NULL ALTER TABLE [dbo].[TblProject] ADD [ProjectDetails] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblProject', N'ProjectName') IS NULL ALTER TABLE [dbo].[TblProject] ADD [ProjectName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProject', N'ProjectNo') IS NULL ALTER TABLE [dbo].[TblProject] ADD [ProjectNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'ProjectState') IS NULL ALTER TABLE [dbo].[TblProject] ADD [ProjectState] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'ProjectType') IS NULL ALTER TABLE [dbo].[TblProject] ADD [ProjectType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProject', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblProject] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblProject', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblProject] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblProject', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblProject] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblProjectItem]
IF OBJECT_ID(N'dbo.TblProjectItem', N'U') IS NULL CREATE TABLE [dbo].[TblProjectItem] (
    [ProjectItemID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [HideItem] bit NULL DEFAULT 0,
    [ItemCount] int NULL DEFAULT 0,
    [ItemName] nvarchar(max) NULL,
    [ItemNo] nvarchar(250) NULL,
    [LastAlertThreshold] decimal(18,3) NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [PlannedCost] decimal(18,3) NULL DEFAULT 0,
    [ProjectID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SortOrder] int NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblProjectItem', N'Del') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProjectItem', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblProjectItem', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblProjectItem', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProjectItem', N'EditDate') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblProjectItem', N'EditTime') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblProjectItem', N'EditUser') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProjectItem', N'HideItem') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [HideItem] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProjectItem', N'ItemCount') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [ItemCount] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProjectItem', N'ItemName') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [ItemName] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblProjectItem', N'ItemNo') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [ItemNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblProjectItem', N'LastAlertThreshold') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [LastAlertThreshold] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProjectItem', N'Note') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblProjectItem', N'PlannedCost') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [PlannedCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProjectItem', N'ProjectID') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [ProjectID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProjectItem', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblProjectItem', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblProjectItem', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblProjectItem', N'SortOrder') IS NULL ALTER TABLE [dbo].[TblProjectItem] ADD [SortOrder] int NULL DEFAULT 0

--[TblPurchaseVariance]
IF OBJECT_ID(N'dbo.TblPurchaseVariance', N'U') IS NULL CREATE TABLE [dbo].[TblPurchaseVariance] (
    [VarianceID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AcceptedAt] datetime2(7) NULL,
    [AcceptedBy] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [Difference] decimal(18,3) NULL DEFAULT 0,
    [DifferencePercent] decimal(18,3) NULL DEFAULT 0,
    [InvoiceDocType] bigint NULL DEFAULT 0,
    [InvoicedPrice] decimal(18,3) NULL DEFAULT 0,
    [InvoicedQty] decimal(18,3) NULL DEFAULT 0,
    [InvoiceFatoraID] bigint NULL DEFAULT 0,
    [InvoiceLineID] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [OrderDocType] bigint NULL DEFAULT 0,
    [OrderedPrice] decimal(18,3) NULL DEFAULT 0,
    [OrderedQty] decimal(18,3) NULL DEFAULT 0,
    [OrderFatoraID] bigint NULL DEFAULT 0,
    [OrderLineID] bigint NULL DEFAULT 0,
    [ReceivedQty] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TolerancePercent] decimal(18,3) NULL DEFAULT 0,
    [VarianceKind] bigint NULL DEFAULT 0,
    [WithinTolerance] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'AcceptedAt') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [AcceptedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'AcceptedBy') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [AcceptedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'Del') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'Difference') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [Difference] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'DifferencePercent') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [DifferencePercent] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'InvoiceDocType') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [InvoiceDocType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'InvoicedPrice') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [InvoicedPrice] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'InvoicedQty') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [InvoicedQty] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'InvoiceFatoraID') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [InvoiceFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'InvoiceLineID') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [InvoiceLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'ItemID') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'Note') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'OrderDocType') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [OrderDocType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'OrderedPrice') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [OrderedPrice] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'OrderedQty') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [OrderedQty] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'OrderFatoraID') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [OrderFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'OrderLineID') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [OrderLineID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'ReceivedQty') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [ReceivedQty] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'TolerancePercent') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [TolerancePercent] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'VarianceKind') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [VarianceKind] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblPurchaseVariance', N'WithinTolerance') IS NULL ALTER TABLE [dbo].[TblPurchaseVariance] ADD [WithinTolerance] decimal(18,3) NULL DEFAULT 0

--[TblQaid]
IF OBJECT_ID(N'dbo.TblQaid', N'U') IS NULL CREATE TABLE [dbo].[TblQaid] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Amount] decimal(18,3) NULL DEFAULT 0,
    [BranchID] bigint NULL DEFAULT 0,
    [Curr] nvarchar(250) NULL,
    [CurrCost] decimal(18,3) NULL DEFAULT 0,
    [CurrDa] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [CurrMa] decimal(18,3) NULL DEFAULT 0,
    [CurrSarf] decimal(18,3) NULL DEFAULT 0,
    [da] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [DocumentID] bigint NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [DocumentWait] int NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EnterNo] bigint NULL DEFAULT 0,
    [GarmetraAmalHarakaType] bigint NULL DEFAULT 0,
    [GarmetraAmalID] bigint NULL DEFAULT 0,
    [LineCount] bigint NULL DEFAULT 0,
    [LineDate] datetime NULL,
    [ma] decimal(18,3) NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [ProjectID] bigint NULL DEFAULT 0,
    [ProjectItemID] bigint NULL DEFAULT 0,
    [QaidID] bigint NULL DEFAULT 0,
    [RecNote] nvarchar(max) NULL,
    [SetPoint] nvarchar(250) NULL,
    [SetPointNote] nvarchar(max) NULL,
    [SickNo] bigint NULL DEFAULT 0,
    [SilaLineOrder] bigint NULL DEFAULT 0,
    [TreeCostID] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblQaid', N'Amount') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [Amount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'BranchID') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'Curr') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [Curr] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblQaid', N'CurrCost') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [CurrCost] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'CurrDa') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [CurrDa] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'CurrID') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'CurrMa') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [CurrMa] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'CurrSarf') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [CurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'da') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [da] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'Del') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'DocNo') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'DocumentID') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [DocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'DocumentWait') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [DocumentWait] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'EiadaNo') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [EiadaNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'GarmetraAmalHarakaType') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [GarmetraAmalHarakaType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'GarmetraAmalID') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [GarmetraAmalID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'LineCount') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [LineCount] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'LineDate') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [LineDate] datetime NULL
IF COL_LENGTH(N'dbo.TblQaid', N'ma') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [ma] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'Note') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblQaid', N'ProjectID') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [ProjectID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'ProjectItemID') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [ProjectItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'QaidID') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'RecNote') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [RecNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblQaid', N'SetPoint') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [SetPoint] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblQaid', N'SetPointNote') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [SetPointNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblQaid', N'SickNo') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'SilaLineOrder') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [SilaLineOrder] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'TreeCostID') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [TreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaid', N'TreeID') IS NULL ALTER TABLE [dbo].[TblQaid] ADD [TreeID] bigint NULL DEFAULT 0

--[TblQaidNo]
IF OBJECT_ID(N'dbo.TblQaidNo', N'U') IS NULL CREATE TABLE [dbo].[TblQaidNo] (
    [QaidID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BranchID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocumentClassification] smallint NULL DEFAULT 0,
    [DocumentDate] datetime NULL,
    [DocumentID] bigint NULL DEFAULT 0,
    [DocumentNo] nvarchar(200) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [DocumentWait] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [Family] nvarchar(250) NULL,
    [IsQaidFirst] bigint NULL DEFAULT 0,
    [IsQaidLast] bigint NULL DEFAULT 0,
    [KeyId] bigint NULL DEFAULT 0,
    [ProjectID] bigint NULL DEFAULT 0,
    [ProjectItemID] bigint NULL DEFAULT 0,
    [QaidDate] datetime NULL,
    [QaidDon] int NULL DEFAULT 0,
    [QaidNote] nvarchar(max) NULL,
    [QaidSheetID] bigint NULL DEFAULT 0,
    [ReminderDate] datetime NULL,
    [ReminderNote] nvarchar(max) NULL,
    [ReminderTime] time NULL,
    [RolloverID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Sheet] nvarchar(250) NULL,
    [ShiftID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblQaidNo', N'BranchID') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'Del') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'DocumentClassification') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [DocumentClassification] smallint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'DocumentDate') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [DocumentDate] datetime NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'DocumentID') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [DocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'DocumentNo') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [DocumentNo] nvarchar(200) NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'DocumentWait') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [DocumentWait] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'EditDate') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'EditTime') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'EditUser') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'Family') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [Family] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'IsQaidFirst') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [IsQaidFirst] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'IsQaidLast') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [IsQaidLast] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'KeyId') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [KeyId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'ProjectID') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [ProjectID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'ProjectItemID') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [ProjectItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'QaidDate') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [QaidDate] datetime NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'QaidDon') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [QaidDon] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'QaidNote') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [QaidNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'QaidSheetID') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [QaidSheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'ReminderDate') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [ReminderDate] datetime NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'ReminderNote') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [ReminderNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'ReminderTime') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [ReminderTime] time NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'RolloverID') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [RolloverID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [SaveTime] time NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblQaidNo', N'Sheet') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [Sheet] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblQaidNo', N'ShiftID') IS NULL ALTER TABLE [dbo].[TblQaidNo] ADD [ShiftID] bigint NULL DEFAULT 0

--[TblReminder]
IF OBJECT_ID(N'dbo.TblReminder', N'U') IS NULL CREATE TABLE [dbo].[TblReminder] (
    [ReminderID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ActionType] nvarchar(250) NULL,
    [AlertText] nvarchar(max) NULL,
    [ChStoreOrders] bit NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [EventAt] datetime NULL,
    [FireAt] datetime2(7) NULL,
    [GroupNo] bigint NULL DEFAULT 0,
    [LeadMinutes] int NULL DEFAULT 0,
    [RecipientDoneAt] datetime2(7) NULL,
    [RecipientReadAt] datetime2(7) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SnoozeUntil] datetime NULL,
    [SourceID] bigint NULL DEFAULT 0,
    [SourceKind] nvarchar(50) NULL,
    [SourceSheetID] bigint NULL DEFAULT 0,
    [SourceStamp] nvarchar(250) NULL,
    [State] nvarchar(250) NULL,
    [TargetUserNo] bigint NULL DEFAULT 0,
    [Title] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblReminder', N'ActionType') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [ActionType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblReminder', N'AlertText') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [AlertText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblReminder', N'ChStoreOrders') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [ChStoreOrders] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblReminder', N'Del') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblReminder', N'EventAt') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [EventAt] datetime NULL
IF COL_LENGTH(N'dbo.TblReminder', N'FireAt') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [FireAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblReminder', N'GroupNo') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [GroupNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblReminder', N'LeadMinutes') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [LeadMinutes] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblReminder', N'RecipientDoneAt') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [RecipientDoneAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblReminder', N'RecipientReadAt') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [RecipientReadAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblReminder', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblReminder', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblReminder', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblReminder', N'SnoozeUntil') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [SnoozeUntil] datetime NULL
IF COL_LENGTH(N'dbo.TblReminder', N'SourceID') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [SourceID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblReminder', N'SourceKind') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [SourceKind] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblReminder', N'SourceSheetID') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [SourceSheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblReminder', N'SourceStamp') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [SourceStamp] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblReminder', N'State') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [State] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblReminder', N'TargetUserNo') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [TargetUserNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblReminder', N'Title') IS NULL ALTER TABLE [dbo].[TblReminder] ADD [Title] nvarchar(250) NULL

--[TblReports]
IF OBJECT_ID(N'dbo.TblReports', N'U') IS NULL CREATE TABLE [dbo].[TblReports] (
    [CreatedBy] nvarchar(250) NULL,
    [CreatedOn] datetime2(0) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [ReportId] bigint NULL DEFAULT 0,
    [ReportLayout] varbinary(max) NULL,
    [ReportName] nvarchar(250) NULL,
    [UpdatedBy] nvarchar(250) NULL,
    [UpdatedOn] datetime2(0) NULL)
IF COL_LENGTH(N'dbo.TblReports', N'CreatedBy') IS NULL ALTER TABLE [dbo].[TblReports] ADD [CreatedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblReports', N'CreatedOn') IS NULL ALTER TABLE [dbo].[TblReports] ADD [CreatedOn] datetime2(0) NULL
IF COL_LENGTH(N'dbo.TblReports', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblReports] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblReports', N'ReportId') IS NULL ALTER TABLE [dbo].[TblReports] ADD [ReportId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblReports', N'ReportLayout') IS NULL ALTER TABLE [dbo].[TblReports] ADD [ReportLayout] varbinary(max) NULL
IF COL_LENGTH(N'dbo.TblReports', N'ReportName') IS NULL ALTER TABLE [dbo].[TblReports] ADD [ReportName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblReports', N'UpdatedBy') IS NULL ALTER TABLE [dbo].[TblReports] ADD [UpdatedBy] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblReports', N'UpdatedOn') IS NULL ALTER TABLE [dbo].[TblReports] ADD [UpdatedOn] datetime2(0) NULL

--[TblRfqQuote]
IF OBJECT_ID(N'dbo.TblRfqQuote', N'U') IS NULL CREATE TABLE [dbo].[TblRfqQuote] (
    [QuoteID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CurrID] bigint NULL DEFAULT 0,
    [CurrSarf] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [ID] bigint NULL DEFAULT 0,
    [LeadDays] int NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [PaymentTerms] nvarchar(250) NULL,
    [RfqDocType] bigint NULL DEFAULT 0,
    [RfqFatoraID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SupplierTreeID] bigint NULL DEFAULT 0,
    [ValidUntil] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblRfqQuote', N'CurrID') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuote', N'CurrSarf') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [CurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuote', N'Del') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuote', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblRfqQuote', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblRfqQuote', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuote', N'ID') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [ID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuote', N'LeadDays') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [LeadDays] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuote', N'Note') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblRfqQuote', N'PaymentTerms') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [PaymentTerms] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblRfqQuote', N'RfqDocType') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [RfqDocType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuote', N'RfqFatoraID') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [RfqFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuote', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblRfqQuote', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblRfqQuote', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuote', N'SupplierTreeID') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [SupplierTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuote', N'ValidUntil') IS NULL ALTER TABLE [dbo].[TblRfqQuote] ADD [ValidUntil] nvarchar(250) NULL

--[TblRfqQuoteLine]
IF OBJECT_ID(N'dbo.TblRfqQuoteLine', N'U') IS NULL CREATE TABLE [dbo].[TblRfqQuoteLine] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [Price] decimal(18,3) NULL DEFAULT 0,
    [Qty] decimal(18,3) NULL DEFAULT 0,
    [QuoteID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SourceLineID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'Del') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'ItemID') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'Price') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [Price] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'Qty') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [Qty] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'QuoteID') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [QuoteID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqQuoteLine', N'SourceLineID') IS NULL ALTER TABLE [dbo].[TblRfqQuoteLine] ADD [SourceLineID] bigint NULL DEFAULT 0

--[TblRfqSupplier]
IF OBJECT_ID(N'dbo.TblRfqSupplier', N'U') IS NULL CREATE TABLE [dbo].[TblRfqSupplier] (
    [ID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [RfqDocType] bigint NULL DEFAULT 0,
    [RfqFatoraID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [State] nvarchar(250) NULL,
    [SupplierTreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'Del') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'EditDate') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'EditTime') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'EditUser') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'RfqDocType') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [RfqDocType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'RfqFatoraID') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [RfqFatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'State') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [State] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblRfqSupplier', N'SupplierTreeID') IS NULL ALTER TABLE [dbo].[TblRfqSupplier] ADD [SupplierTreeID] bigint NULL DEFAULT 0

--[TblRoom]
IF OBJECT_ID(N'dbo.TblRoom', N'U') IS NULL CREATE TABLE [dbo].[TblRoom] (
    [RoomID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [RoomName] nvarchar(250) NULL,
    [RoomSar] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblRoom', N'Del') IS NULL ALTER TABLE [dbo].[TblRoom] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRoom', N'RoomName') IS NULL ALTER TABLE [dbo].[TblRoom] ADD [RoomName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblRoom', N'RoomSar') IS NULL ALTER TABLE [dbo].[TblRoom] ADD [RoomSar] decimal(18,3) NULL DEFAULT 0

--[TblRoomAttachedService]
IF OBJECT_ID(N'dbo.TblRoomAttachedService', N'U') IS NULL CREATE TABLE [dbo].[TblRoomAttachedService] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [QtyPerDay] decimal(18,3) NULL DEFAULT 0,
    [RoomItemID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ServiceItemID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'Del') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'EditDate') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'EditUser') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'QtyPerDay') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [QtyPerDay] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'RoomItemID') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [RoomItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblRoomAttachedService', N'ServiceItemID') IS NULL ALTER TABLE [dbo].[TblRoomAttachedService] ADD [ServiceItemID] bigint NULL DEFAULT 0

--[TblScanner]
IF OBJECT_ID(N'dbo.TblScanner', N'U') IS NULL CREATE TABLE [dbo].[TblScanner] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DelNote] nvarchar(max) NULL,
    [DocumentID] bigint NULL DEFAULT 0,
    [DocumentImage] varbinary(max) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [FileData] varbinary(max) NULL,
    [FileGroup] nvarchar(250) NULL,
    [FileName] nvarchar(250) NULL,
    [FileType] nvarchar(50) NULL,
    [MedicalServiceID] uniqueidentifier NULL,
    [QRCodeID] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ScanType] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblScanner', N'Del') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblScanner', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblScanner', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblScanner', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblScanner', N'DelNote') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [DelNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblScanner', N'DocumentID') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [DocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblScanner', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblScanner', N'DocumentImage') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [DocumentImage] varbinary(max) NULL
IF COL_LENGTH(N'dbo.TblScanner', N'FileData') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [FileData] varbinary(max) NULL
IF COL_LENGTH(N'dbo.TblScanner', N'FileGroup') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [FileGroup] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblScanner', N'FileName') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [FileName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblScanner', N'FileType') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [FileType] nvarchar(50) NULL
IF COL_LENGTH(N'dbo.TblScanner', N'MedicalServiceID') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [MedicalServiceID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblScanner', N'QRCodeID') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [QRCodeID] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblScanner', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblScanner', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblScanner', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblScanner', N'ScanType') IS NULL ALTER TABLE [dbo].[TblScanner] ADD [ScanType] bigint NULL DEFAULT 0

--[TblSerialNumber]
IF OBJECT_ID(N'dbo.TblSerialNumber', N'U') IS NULL CREATE TABLE [dbo].[TblSerialNumber] (
    [SerialID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [ItemIDNumber] bigint NULL DEFAULT 0,
    [SerialItemID] bigint NULL DEFAULT 0,
    [SerialKmiaPay] decimal(18,3) NULL DEFAULT 0,
    [SerialKmiaShra] decimal(18,3) NULL DEFAULT 0,
    [SerialNumber] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblSerialNumber', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblSerialNumber] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSerialNumber', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblSerialNumber] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSerialNumber', N'ItemIDNumber') IS NULL ALTER TABLE [dbo].[TblSerialNumber] ADD [ItemIDNumber] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSerialNumber', N'SerialItemID') IS NULL ALTER TABLE [dbo].[TblSerialNumber] ADD [SerialItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSerialNumber', N'SerialKmiaPay') IS NULL ALTER TABLE [dbo].[TblSerialNumber] ADD [SerialKmiaPay] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSerialNumber', N'SerialKmiaShra') IS NULL ALTER TABLE [dbo].[TblSerialNumber] ADD [SerialKmiaShra] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSerialNumber', N'SerialNumber') IS NULL ALTER TABLE [dbo].[TblSerialNumber] ADD [SerialNumber] nvarchar(250) NULL

--[TblSheet]
IF OBJECT_ID(N'dbo.TblSheet', N'U') IS NULL CREATE TABLE [dbo].[TblSheet] (
    [SheetID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AllowFatoraItemGroupSheet] bit NULL DEFAULT 0,
    [BillingPolicy] decimal(18,3) NULL DEFAULT 0,
    [BranchID] bigint NULL DEFAULT 0,
    [CardKhazenaID] bigint NULL DEFAULT 0,
    [ChEsalSarfDriver] bit NULL DEFAULT 0,
    [ChFatoraBarcode] decimal(18,3) NULL DEFAULT 0,
    [ChFatoraLiveEnter] bit NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocumentSing] nvarchar(250) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EsalCurrID] bigint NULL DEFAULT 0,
    [EsalHajezCurrID] bigint NULL DEFAULT 0,
    [EsalHajezPrintCopy] decimal(18,3) NULL DEFAULT 0,
    [EsalHajezTreeCostID] bigint NULL DEFAULT 0,
    [EsalHajezTreeID_da] bigint NULL DEFAULT 0,
    [EsalHajezTreeID_da2] bigint NULL DEFAULT 0,
    [EsalHajezTreeID_ma] bigint NULL DEFAULT 0,
    [EsalHajezTreeID_ma2] bigint NULL DEFAULT 0,
    [EsalTreeCostID_da] bigint NULL DEFAULT 0,
    [EsalTreeCostID_ma] bigint NULL DEFAULT 0,
    [EsalTreeID_da] bigint NULL DEFAULT 0,
    [EsalTreeID_da2] bigint NULL DEFAULT 0,
    [EsalTreeID_ma] bigint NULL DEFAULT 0,
    [EsalTreeID_ma2] bigint NULL DEFAULT 0,
    [Fatora_DeviceFix] bit NULL DEFAULT 0,
    [Fatora_Hajez] decimal(18,3) NULL DEFAULT 0,
    [Fatora_Hotel] decimal(18,3) NULL DEFAULT 0,
    [Fatora_Masrof] decimal(18,3) NULL DEFAULT 0,
    [Fatora_POS] bit NULL DEFAULT 0,
    [Fatora_Resturant] decimal(18,3) NULL DEFAULT 0,
    [FatoraAddSarNisba] decimal(18,3) NULL DEFAULT 0,
    [FatoraBottomNote] nvarchar(max) NULL,
    [FatoraCurrID] bigint NULL DEFAULT 0,
    [FatoraEntajStoreID] bigint NULL DEFAULT 0,
    [FatoraMandobSarNisba] decimal(18,3) NULL DEFAULT 0,
    [FatoraNaqdyAjel] nvarchar(250) NULL,
    [FatoraSarType] nvarchar(250) NULL,
    [FatoraStoreID] bigint NULL DEFAULT 0,
    [FatoraTreeCostID] bigint NULL DEFAULT 0,
    [FatoraTreeID_Mandob] bigint NULL DEFAULT 0,
    [HideFatoraDetails] bit NULL DEFAULT 0,
    [ID] bigint NULL DEFAULT 0,
    [IsMainBranch] bit NULL DEFAULT 0,
    [IsQaidFirst] bit NULL DEFAULT 0,
    [KhazenaID] bigint NULL DEFAULT 0,
    [KmiaPay] decimal(18,3) NULL DEFAULT 0,
    [KmiaShra] decimal(18,3) NULL DEFAULT 0,
    [LoanTo] nvarchar(250) NULL,
    [LoanUtc] datetime2(7) NULL,
    [Name] nvarchar(250) NULL,
    [NewAfterSave] bit NULL DEFAULT 0,
    [NextNumber] bigint NULL DEFAULT 0,
    [NumberPadding] int NULL,
    [NumberPrefix] nvarchar(250) NULL,
    [NumberYear] int NULL DEFAULT 0,
    [NumberYearly] bit NULL DEFAULT 0,
    [OpeningBank] decimal(18,3) NULL DEFAULT 0,
    [OpeningCash] decimal(18,3) NULL DEFAULT 0,
    [OrderWorkflow] decimal(18,3) NULL DEFAULT 0,
    [Padding] nvarchar(250) NULL,
    [PaperType] nvarchar(250) NULL,
    [Prefix] nvarchar(250) NULL,
    [PrintAfterSave] bit NULL DEFAULT 0,
    [PrintFatoraDirect] decimal(18,3) NULL DEFAULT 0,
    [PrintFatoraTaslem] decimal(18,3) NULL DEFAULT 0,
    [QaidBottomNote] nvarchar(max) NULL,
    [QaidCurrID] bigint NULL DEFAULT 0,
    [QaidDocumentSing] nvarchar(250) NULL,
    [QaidSheetID] bigint NULL DEFAULT 0,
    [QaidTreeCostID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SheetName] nvarchar(max) NULL,
    [SheetOrderWorkflow] bit NULL DEFAULT 0,
    [ShiftID] bigint NULL DEFAULT 0,
    [ShowAlbaad] decimal(18,3) NULL DEFAULT 0,
    [ShowMaxUnityKmia] decimal(18,3) NULL DEFAULT 0,
    [ShowSadadForm] bit NULL DEFAULT 0,
    [SkipCheackItemMelsavel] bit NULL DEFAULT 0,
    [SkipSetItemOrHesabMelsavel] bigint NULL DEFAULT 0,
    [StopAutoSelectUnity] bit NULL DEFAULT 0,
    [StopFatoraCostSale] bit NULL DEFAULT 0,
    [StopFatoraHaraka] bit NULL DEFAULT 0,
    [StopFatoraQaid] bigint NULL DEFAULT 0,
    [StopUserHistory] bit NULL DEFAULT 0,
    [TblNoName] nvarchar(250) NULL,
    [TreeID_AjezFaiedStore] bigint NULL DEFAULT 0,
    [TreeID_AlKhasmAlMasmoh] bigint NULL DEFAULT 0,
    [TreeID_AlKhasmAlMoktasab] bigint NULL DEFAULT 0,
    [TreeID_AlKhasmAlMoktasab1] bigint NULL DEFAULT 0,
    [TreeID_BaladyNisba] bigint NULL DEFAULT 0,
    [TreeID_CostSale] bigint NULL DEFAULT 0,
    [TreeID_Customer] bigint NULL DEFAULT 0,
    [TreeID_Customer2] bigint NULL DEFAULT 0,
    [TreeID_DriverNisba] bigint NULL DEFAULT 0,
    [TreeID_FatoraTree] bigint NULL DEFAULT 0,
    [TreeID_FatoraTree2] bigint NULL DEFAULT 0,
    [TreeID_FatoraTreeMasrof] bigint NULL DEFAULT 0,
    [TreeID_MandobMasrof] bigint NULL DEFAULT 0,
    [TreeID_MardodPay] bigint NULL DEFAULT 0,
    [TreeID_MardodShra] bigint NULL DEFAULT 0,
    [TreeID_NaqabaNisba] bigint NULL DEFAULT 0,
    [TreeID_Supplier] bigint NULL DEFAULT 0,
    [TreeID_Supplier2] bigint NULL DEFAULT 0,
    [TreeID_TotalPay] bigint NULL DEFAULT 0,
    [TreeID_TotalShra] bigint NULL DEFAULT 0,
    [UserName] nvarchar(250) NULL,
    [UserNo] bigint NULL DEFAULT 0,
    [WelvezoHajezType] nvarchar(250) NULL,
    [Yearly] nvarchar(250) NULL,
    [YearNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblSheet', N'AllowFatoraItemGroupSheet') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [AllowFatoraItemGroupSheet] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'BillingPolicy') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [BillingPolicy] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'BranchID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'CardKhazenaID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [CardKhazenaID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'ChEsalSarfDriver') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [ChEsalSarfDriver] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'ChFatoraBarcode') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [ChFatoraBarcode] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'ChFatoraLiveEnter') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [ChFatoraLiveEnter] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'Del') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblSheet', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'DocumentSing') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [DocumentSing] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EditDate') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblSheet', N'EditTime') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'EditUser') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalCurrID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalCurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalHajezCurrID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalHajezCurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalHajezPrintCopy') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalHajezPrintCopy] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalHajezTreeCostID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalHajezTreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalHajezTreeID_da') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalHajezTreeID_da] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalHajezTreeID_da2') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalHajezTreeID_da2] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalHajezTreeID_ma') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalHajezTreeID_ma] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalHajezTreeID_ma2') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalHajezTreeID_ma2] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalTreeCostID_da') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalTreeCostID_da] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalTreeCostID_ma') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalTreeCostID_ma] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalTreeID_da') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalTreeID_da] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalTreeID_da2') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalTreeID_da2] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalTreeID_ma') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalTreeID_ma] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'EsalTreeID_ma2') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [EsalTreeID_ma2] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'Fatora_DeviceFix') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Fatora_DeviceFix] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'Fatora_Hajez') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Fatora_Hajez] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'Fatora_Hotel') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Fatora_Hotel] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'Fatora_Masrof') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Fatora_Masrof] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'Fatora_POS') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Fatora_POS] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'Fatora_Resturant') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Fatora_Resturant] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'FatoraAddSarNisba') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [FatoraAddSarNisba] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'FatoraBottomNote') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [FatoraBottomNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'FatoraCurrID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [FatoraCurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'FatoraEntajStoreID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [FatoraEntajStoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'FatoraMandobSarNisba') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [FatoraMandobSarNisba] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'FatoraNaqdyAjel') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [FatoraNaqdyAjel] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'FatoraSarType') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [FatoraSarType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'FatoraStoreID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [FatoraStoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'FatoraTreeCostID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [FatoraTreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'FatoraTreeID_Mandob') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [FatoraTreeID_Mandob] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'HideFatoraDetails') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [HideFatoraDetails] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'ID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [ID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'IsMainBranch') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [IsMainBranch] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'IsQaidFirst') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [IsQaidFirst] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'KhazenaID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [KhazenaID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'KmiaPay') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [KmiaPay] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'KmiaShra') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [KmiaShra] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'LoanTo') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [LoanTo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'LoanUtc') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [LoanUtc] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'Name') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Name] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'NewAfterSave') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [NewAfterSave] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'NextNumber') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [NextNumber] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'NumberPadding') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [NumberPadding] int NULL
IF COL_LENGTH(N'dbo.TblSheet', N'NumberPrefix') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [NumberPrefix] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'NumberYear') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [NumberYear] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'NumberYearly') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [NumberYearly] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'OpeningBank') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [OpeningBank] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'OpeningCash') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [OpeningCash] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'OrderWorkflow') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [OrderWorkflow] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'Padding') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Padding] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'PaperType') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [PaperType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'Prefix') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Prefix] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'PrintAfterSave') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [PrintAfterSave] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'PrintFatoraDirect') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [PrintFatoraDirect] decimal(18,3) NULL DEFAULT 0
-- A right or switch that the program compares with 1 was a bit column (read back as True, -1 as a number): it becomes a number.
IF EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSheet') AND name=N'PrintFatoraDirect' AND system_type_id=104) EXEC(N'DECLARE @d nvarchar(400)=(SELECT N''ALTER TABLE [dbo].[TblSheet] DROP CONSTRAINT ''+QUOTENAME(d.name) FROM sys.default_constraints d JOIN sys.columns c ON c.object_id=d.parent_object_id AND c.column_id=d.parent_column_id WHERE d.parent_object_id=OBJECT_ID(N''dbo.TblSheet'') AND c.name=N''PrintFatoraDirect''); IF @d IS NOT NULL EXEC(@d); ALTER TABLE [dbo].[TblSheet] ALTER COLUMN [PrintFatoraDirect] decimal(18,3) NULL; ALTER TABLE [dbo].[TblSheet] ADD DEFAULT 0 FOR [PrintFatoraDirect]')
IF COL_LENGTH(N'dbo.TblSheet', N'PrintFatoraTaslem') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [PrintFatoraTaslem] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'QaidBottomNote') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [QaidBottomNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'QaidCurrID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [QaidCurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'QaidDocumentSing') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [QaidDocumentSing] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'QaidSheetID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [QaidSheetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'QaidTreeCostID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [QaidTreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblSheet', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'SheetName') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [SheetName] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'SheetOrderWorkflow') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [SheetOrderWorkflow] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'ShiftID') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [ShiftID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'ShowAlbaad') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [ShowAlbaad] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'ShowMaxUnityKmia') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [ShowMaxUnityKmia] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'ShowSadadForm') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [ShowSadadForm] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'ShowUserShortCutButton') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [ShowUserShortCutButton] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'SkipCheackItemMelsavel') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [SkipCheackItemMelsavel] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'SkipSetItemOrHesabMelsavel') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [SkipSetItemOrHesabMelsavel] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'StopAutoSelectUnity') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [StopAutoSelectUnity] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'StopFatoraCostSale') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [StopFatoraCostSale] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'StopFatoraHaraka') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [StopFatoraHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'StopFatoraQaid') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [StopFatoraQaid] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'StopUserHistory') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [StopUserHistory] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TblNoName') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TblNoName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_AjezFaiedStore') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_AjezFaiedStore] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_AlKhasmAlMasmoh') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_AlKhasmAlMasmoh] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_AlKhasmAlMoktasab') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_AlKhasmAlMoktasab] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_AlKhasmAlMoktasab1') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_AlKhasmAlMoktasab1] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_BaladyNisba') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_BaladyNisba] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_CostSale') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_CostSale] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_Customer') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_Customer] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_Customer2') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_Customer2] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_DriverNisba') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_DriverNisba] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_FatoraTree') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_FatoraTree] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_FatoraTree2') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_FatoraTree2] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_FatoraTreeMasrof') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_FatoraTreeMasrof] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_MandobMasrof') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_MandobMasrof] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_MardodPay') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_MardodPay] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_MardodShra') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_MardodShra] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_NaqabaNisba') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_NaqabaNisba] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_Supplier') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_Supplier] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_Supplier2') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_Supplier2] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_TotalPay') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_TotalPay] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'TreeID_TotalShra') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [TreeID_TotalShra] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'UserName') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [UserName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'UserNo') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [UserNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSheet', N'WelvezoHajezType') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [WelvezoHajezType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'Yearly') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [Yearly] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSheet', N'YearNo') IS NULL ALTER TABLE [dbo].[TblSheet] ADD [YearNo] bigint NULL DEFAULT 0

--[TblShippingCompany]
IF OBJECT_ID(N'dbo.TblShippingCompany', N'U') IS NULL CREATE TABLE [dbo].[TblShippingCompany] (
    [Del] int NULL DEFAULT 0,
    [ShippingComID] bigint NULL DEFAULT 0,
    [ShippingComName] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblShippingCompany', N'Del') IS NULL ALTER TABLE [dbo].[TblShippingCompany] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblShippingCompany', N'ShippingComID') IS NULL ALTER TABLE [dbo].[TblShippingCompany] ADD [ShippingComID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblShippingCompany', N'ShippingComName') IS NULL ALTER TABLE [dbo].[TblShippingCompany] ADD [ShippingComName] nvarchar(250) NULL

--[TblShortCut]
IF OBJECT_ID(N'dbo.TblShortCut', N'U') IS NULL CREATE TABLE [dbo].[TblShortCut] (
    [ButtonName] nvarchar(250) NULL,
    [ItemID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblShortCut', N'ButtonName') IS NULL ALTER TABLE [dbo].[TblShortCut] ADD [ButtonName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblShortCut', N'ItemID') IS NULL ALTER TABLE [dbo].[TblShortCut] ADD [ItemID] bigint NULL DEFAULT 0

--[TblSick]
IF OBJECT_ID(N'dbo.TblSick', N'U') IS NULL CREATE TABLE [dbo].[TblSick] (
    [AgeMonths] nvarchar(250) NULL,
    [BirthDate] datetime NULL,
    [BloodGroup] nvarchar(250) NULL,
    [CardType] nvarchar(250) NULL,
    [ChCompany] bit NULL DEFAULT 0,
    [ChPrivate] bit NULL DEFAULT 0,
    [ComNo] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EmpID] bigint NULL DEFAULT 0,
    [KafilMobile] nvarchar(250) NULL,
    [KafilName] nvarchar(250) NULL,
    [MaxMelsavel] decimal(18,3) NULL DEFAULT 0,
    [Mobile] nvarchar(250) NULL,
    [MotherName] nvarchar(250) NULL,
    [NatID] bigint NULL DEFAULT 0,
    [PriceExamNo] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Sex] nvarchar(250) NULL,
    [SickBarcode] nvarchar(250) NULL,
    [SickComID] bigint NULL DEFAULT 0,
    [SickName] nvarchar(250) NULL,
    [SickNo] bigint NOT NULL PRIMARY KEY,
    [SickPlace] nvarchar(250) NULL,
    [StopCard] bit NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblSick', N'AgeMonths') IS NULL ALTER TABLE [dbo].[TblSick] ADD [AgeMonths] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'BirthDate') IS NULL ALTER TABLE [dbo].[TblSick] ADD [BirthDate] datetime NULL
IF COL_LENGTH(N'dbo.TblSick', N'BloodGroup') IS NULL ALTER TABLE [dbo].[TblSick] ADD [BloodGroup] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'CardType') IS NULL ALTER TABLE [dbo].[TblSick] ADD [CardType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'ChCompany') IS NULL ALTER TABLE [dbo].[TblSick] ADD [ChCompany] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'ChPrivate') IS NULL ALTER TABLE [dbo].[TblSick] ADD [ChPrivate] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'ComNo') IS NULL ALTER TABLE [dbo].[TblSick] ADD [ComNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'Del') IS NULL ALTER TABLE [dbo].[TblSick] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblSick] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblSick', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblSick] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'EditDate') IS NULL ALTER TABLE [dbo].[TblSick] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblSick', N'EditUser') IS NULL ALTER TABLE [dbo].[TblSick] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'EmpID') IS NULL ALTER TABLE [dbo].[TblSick] ADD [EmpID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'KafilMobile') IS NULL ALTER TABLE [dbo].[TblSick] ADD [KafilMobile] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'KafilName') IS NULL ALTER TABLE [dbo].[TblSick] ADD [KafilName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'Mobile') IS NULL ALTER TABLE [dbo].[TblSick] ADD [Mobile] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'MotherName') IS NULL ALTER TABLE [dbo].[TblSick] ADD [MotherName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'NatID') IS NULL ALTER TABLE [dbo].[TblSick] ADD [NatID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'PriceExamNo') IS NULL ALTER TABLE [dbo].[TblSick] ADD [PriceExamNo] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblSick] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblSick', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblSick] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSick', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblSick] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'Sex') IS NULL ALTER TABLE [dbo].[TblSick] ADD [Sex] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'MaxMelsavel') IS NULL ALTER TABLE [dbo].[TblSick] ADD [MaxMelsavel] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'SickBarcode') IS NULL ALTER TABLE [dbo].[TblSick] ADD [SickBarcode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'SickComID') IS NULL ALTER TABLE [dbo].[TblSick] ADD [SickComID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'SickName') IS NULL ALTER TABLE [dbo].[TblSick] ADD [SickName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'SickNo') IS NULL ALTER TABLE [dbo].[TblSick] ADD [SickNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'SickPlace') IS NULL ALTER TABLE [dbo].[TblSick] ADD [SickPlace] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSick', N'StopCard') IS NULL ALTER TABLE [dbo].[TblSick] ADD [StopCard] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSick', N'TreeID') IS NULL ALTER TABLE [dbo].[TblSick] ADD [TreeID] bigint NULL DEFAULT 0

--[TblSickNo]
IF OBJECT_ID(N'dbo.TblSickNo', N'U') IS NULL CREATE TABLE [dbo].[TblSickNo] (
    [SickNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblSickNo', N'Del') IS NULL ALTER TABLE [dbo].[TblSickNo] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSickNo', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblSickNo] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblSickNo', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblSickNo] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSickNo', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblSickNo] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblSickNo', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblSickNo] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSickNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblSickNo] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblSilaBranchLocalCopy]
IF OBJECT_ID(N'dbo.TblSilaBranchLocalCopy', N'U') IS NULL CREATE TABLE [dbo].[TblSilaBranchLocalCopy] (
    [BranchID] bigint NULL DEFAULT 0,
    [DatabaseName] nvarchar(250) NULL,
    [LastRefreshUtc] datetime2 NULL,
    [LoginName] nvarchar(250) NULL,
    [MachineKey] nvarchar(250) NULL,
    [MachineName] nvarchar(250) NULL,
    [ProgramVersion] nvarchar(250) NULL,
    [ReconcileDiff] int NULL DEFAULT 0,
    [ReconcileText] nvarchar(max) NULL,
    [ReconcileUtc] datetime2(0) NULL,
    [RegisteredUtc] datetime2(0) NULL,
    [ServerName] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'BranchID') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'DatabaseName') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [DatabaseName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'LastRefreshUtc') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [LastRefreshUtc] datetime2 NULL
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'LoginName') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [LoginName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'MachineKey') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [MachineKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'MachineName') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [MachineName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'ProgramVersion') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [ProgramVersion] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'ReconcileDiff') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [ReconcileDiff] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'ReconcileText') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [ReconcileText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'ReconcileUtc') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [ReconcileUtc] datetime2(0) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'RegisteredUtc') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [RegisteredUtc] datetime2(0) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy', N'ServerName') IS NULL ALTER TABLE [dbo].[TblSilaBranchLocalCopy] ADD [ServerName] nvarchar(250) NULL

--[TblSilaBranchSeedLink]
IF OBJECT_ID(N'dbo.TblSilaBranchSeedLink', N'U') IS NULL CREATE TABLE [dbo].[TblSilaBranchSeedLink] (
    [CompanyDatabase] nvarchar(128) NULL,
    [CompanyEngine] nvarchar(256) NULL,
    [CompanyLogin] nvarchar(128) NULL,
    [CompanyPassword] nvarchar(250) NULL,
    [SeedId] uniqueidentifier NULL)
IF COL_LENGTH(N'dbo.TblSilaBranchSeedLink', N'CompanyDatabase') IS NULL ALTER TABLE [dbo].[TblSilaBranchSeedLink] ADD [CompanyDatabase] nvarchar(128) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchSeedLink', N'CompanyEngine') IS NULL ALTER TABLE [dbo].[TblSilaBranchSeedLink] ADD [CompanyEngine] nvarchar(256) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchSeedLink', N'CompanyLogin') IS NULL ALTER TABLE [dbo].[TblSilaBranchSeedLink] ADD [CompanyLogin] nvarchar(128) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchSeedLink', N'CompanyPassword') IS NULL ALTER TABLE [dbo].[TblSilaBranchSeedLink] ADD [CompanyPassword] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSilaBranchSeedLink', N'SeedId') IS NULL ALTER TABLE [dbo].[TblSilaBranchSeedLink] ADD [SeedId] uniqueidentifier NULL

--[TblSlahiaDate]
IF OBJECT_ID(N'dbo.TblSlahiaDate', N'U') IS NULL CREATE TABLE [dbo].[TblSlahiaDate] (
    [ItemID] bigint NULL DEFAULT 0,
    [SlahiaDate] date NULL,
    [SlahiaMelsavel] decimal(18,3) NULL DEFAULT 0,
    [StoreID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblSlahiaDate', N'ItemID') IS NULL ALTER TABLE [dbo].[TblSlahiaDate] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSlahiaDate', N'SlahiaDate') IS NULL ALTER TABLE [dbo].[TblSlahiaDate] ADD [SlahiaDate] date NULL
IF COL_LENGTH(N'dbo.TblSlahiaDate', N'SlahiaMelsavel') IS NULL ALTER TABLE [dbo].[TblSlahiaDate] ADD [SlahiaMelsavel] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSlahiaDate', N'StoreID') IS NULL ALTER TABLE [dbo].[TblSlahiaDate] ADD [StoreID] bigint NULL DEFAULT 0

--[TblStore]
IF OBJECT_ID(N'dbo.TblStore', N'U') IS NULL CREATE TABLE [dbo].[TblStore] (
    [StoreID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BranchID] bigint NULL DEFAULT 0,
    [FixedAssetID] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [Name] nvarchar(250) NULL,
    [NetPeriodBaseQuantity] decimal(18,3) NULL DEFAULT 0,
    [StoreName] nvarchar(250) NULL,
    [StoreTreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblStore', N'BranchID') IS NULL ALTER TABLE [dbo].[TblStore] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblStore', N'FixedAssetID') IS NULL ALTER TABLE [dbo].[TblStore] ADD [FixedAssetID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblStore', N'ItemID') IS NULL ALTER TABLE [dbo].[TblStore] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblStore', N'Name') IS NULL ALTER TABLE [dbo].[TblStore] ADD [Name] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblStore', N'NetPeriodBaseQuantity') IS NULL ALTER TABLE [dbo].[TblStore] ADD [NetPeriodBaseQuantity] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblStore', N'StoreName') IS NULL ALTER TABLE [dbo].[TblStore] ADD [StoreName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblStore', N'StoreTreeID') IS NULL ALTER TABLE [dbo].[TblStore] ADD [StoreTreeID] bigint NULL DEFAULT 0

--[TblStoreItem]
IF OBJECT_ID(N'dbo.TblStoreItem', N'U') IS NULL CREATE TABLE [dbo].[TblStoreItem] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ItemID] bigint NULL DEFAULT 0,
    [Qty] decimal(18,3) NULL DEFAULT 0,
    [StoreID] bigint NULL DEFAULT 0,
    [StoreMelsavel] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblStoreItem', N'ItemID') IS NULL ALTER TABLE [dbo].[TblStoreItem] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblStoreItem', N'Qty') IS NULL ALTER TABLE [dbo].[TblStoreItem] ADD [Qty] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblStoreItem', N'StoreID') IS NULL ALTER TABLE [dbo].[TblStoreItem] ADD [StoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblStoreItem', N'StoreMelsavel') IS NULL ALTER TABLE [dbo].[TblStoreItem] ADD [StoreMelsavel] decimal(18,3) NULL DEFAULT 0

--[TblStoreOrderNotice]
IF OBJECT_ID(N'dbo.TblStoreOrderNotice', N'U') IS NULL CREATE TABLE [dbo].[TblStoreOrderNotice] (
    [NoticeID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ConnectorID] uniqueidentifier NULL,
    [Del] int NULL DEFAULT 0,
    [OrderID] nvarchar(100) NULL,
    [ReceivedAtUtc] datetime2(7) NULL,
    [RequestID] uniqueidentifier NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblStoreOrderNotice', N'ConnectorID') IS NULL ALTER TABLE [dbo].[TblStoreOrderNotice] ADD [ConnectorID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblStoreOrderNotice', N'Del') IS NULL ALTER TABLE [dbo].[TblStoreOrderNotice] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblStoreOrderNotice', N'OrderID') IS NULL ALTER TABLE [dbo].[TblStoreOrderNotice] ADD [OrderID] nvarchar(100) NULL
IF COL_LENGTH(N'dbo.TblStoreOrderNotice', N'ReceivedAtUtc') IS NULL ALTER TABLE [dbo].[TblStoreOrderNotice] ADD [ReceivedAtUtc] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblStoreOrderNotice', N'RequestID') IS NULL ALTER TABLE [dbo].[TblStoreOrderNotice] ADD [RequestID] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblStoreOrderNotice', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblStoreOrderNotice] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblStoreOrderNotice', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblStoreOrderNotice] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblStoreOrderNotice', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblStoreOrderNotice] ADD [SaveUser] bigint NULL DEFAULT 0

--[TblStoreOrderNoticeEpoch]
IF OBJECT_ID(N'dbo.TblStoreOrderNoticeEpoch', N'U') IS NULL CREATE TABLE [dbo].[TblStoreOrderNoticeEpoch] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [StartedAtUtc] datetime2(7) NULL)
IF COL_LENGTH(N'dbo.TblStoreOrderNoticeEpoch', N'Del') IS NULL ALTER TABLE [dbo].[TblStoreOrderNoticeEpoch] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblStoreOrderNoticeEpoch', N'StartedAtUtc') IS NULL ALTER TABLE [dbo].[TblStoreOrderNoticeEpoch] ADD [StartedAtUtc] datetime2(7) NULL

--[TblSubLedgerControl]
IF OBJECT_ID(N'dbo.TblSubLedgerControl', N'U') IS NULL CREATE TABLE [dbo].[TblSubLedgerControl] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [PartyType] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SortOrder] int NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'Del') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'EditDate') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'EditTime') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'EditUser') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'Note') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'PartyType') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [PartyType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'SortOrder') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [SortOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSubLedgerControl', N'TreeID') IS NULL ALTER TABLE [dbo].[TblSubLedgerControl] ADD [TreeID] bigint NULL DEFAULT 0

--[TblSubLedgerType]
IF OBJECT_ID(N'dbo.TblSubLedgerType', N'U') IS NULL CREATE TABLE [dbo].[TblSubLedgerType] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Caption] nvarchar(250) NULL,
    [ClassCode] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [IsDebit] bit NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TypeCode] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'Caption') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [Caption] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'ClassCode') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [ClassCode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'Del') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'EditDate') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'EditTime') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'EditUser') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'IsDebit') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [IsDebit] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSubLedgerType', N'TypeCode') IS NULL ALTER TABLE [dbo].[TblSubLedgerType] ADD [TypeCode] nvarchar(250) NULL

--[TblSupplierPriceList]
IF OBJECT_ID(N'dbo.TblSupplierPriceList', N'U') IS NULL CREATE TABLE [dbo].[TblSupplierPriceList] (
    [ID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CurrID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FromDate] datetime NULL,
    [ItemID] bigint NULL DEFAULT 0,
    [MinQty] decimal(18,3) NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [Price] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SupplierTreeID] bigint NULL DEFAULT 0,
    [ToDate] datetime NULL,
    [UnitID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'CurrID') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'Del') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'EditDate') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'EditTime') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'EditUser') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'FromDate') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [FromDate] datetime NULL
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'ItemID') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'MinQty') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [MinQty] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'Note') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'Price') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [Price] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'SupplierTreeID') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [SupplierTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'ToDate') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [ToDate] datetime NULL
IF COL_LENGTH(N'dbo.TblSupplierPriceList', N'UnitID') IS NULL ALTER TABLE [dbo].[TblSupplierPriceList] ADD [UnitID] bigint NULL DEFAULT 0

--[TblTabControl]
IF OBJECT_ID(N'dbo.TblTabControl', N'U') IS NULL CREATE TABLE [dbo].[TblTabControl] (
    [TabName] nvarchar(250) NULL,
    [TabText] nvarchar(max) NULL)
IF COL_LENGTH(N'dbo.TblTabControl', N'TabName') IS NULL ALTER TABLE [dbo].[TblTabControl] ADD [TabName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTabControl', N'TabText') IS NULL ALTER TABLE [dbo].[TblTabControl] ADD [TabText] nvarchar(max) NULL

--[TblTarkeba]
IF OBJECT_ID(N'dbo.TblTarkeba', N'U') IS NULL CREATE TABLE [dbo].[TblTarkeba] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [EnterKmia] nvarchar(250) NULL,
    [ItemID] bigint NULL DEFAULT 0,
    [ItemKmia] decimal(18,3) NULL DEFAULT 0,
    [ItemType] bigint NULL DEFAULT 0,
    [Kmia] decimal(18,3) NULL DEFAULT 0,
    [MontajID] bigint NULL DEFAULT 0,
    [MontajKmia] decimal(18,3) NULL DEFAULT 0,
    [MontajUnitID] bigint NULL DEFAULT 0,
    [UnitID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblTarkeba', N'EnterKmia') IS NULL ALTER TABLE [dbo].[TblTarkeba] ADD [EnterKmia] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTarkeba', N'ItemID') IS NULL ALTER TABLE [dbo].[TblTarkeba] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkeba', N'ItemKmia') IS NULL ALTER TABLE [dbo].[TblTarkeba] ADD [ItemKmia] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkeba', N'ItemType') IS NULL ALTER TABLE [dbo].[TblTarkeba] ADD [ItemType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkeba', N'Kmia') IS NULL ALTER TABLE [dbo].[TblTarkeba] ADD [Kmia] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkeba', N'MontajID') IS NULL ALTER TABLE [dbo].[TblTarkeba] ADD [MontajID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkeba', N'MontajKmia') IS NULL ALTER TABLE [dbo].[TblTarkeba] ADD [MontajKmia] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkeba', N'MontajUnitID') IS NULL ALTER TABLE [dbo].[TblTarkeba] ADD [MontajUnitID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkeba', N'UnitID') IS NULL ALTER TABLE [dbo].[TblTarkeba] ADD [UnitID] bigint NULL DEFAULT 0

--[TblTarkebaExpense]
IF OBJECT_ID(N'dbo.TblTarkebaExpense', N'U') IS NULL CREATE TABLE [dbo].[TblTarkebaExpense] (
    [TemplateExpenseID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CurrID] bigint NULL DEFAULT 0,
    [MontajID] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [RowVersion] rowversion NOT NULL,
    [SortOrder] int NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblTarkebaExpense', N'CurrID') IS NULL ALTER TABLE [dbo].[TblTarkebaExpense] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkebaExpense', N'MontajID') IS NULL ALTER TABLE [dbo].[TblTarkebaExpense] ADD [MontajID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkebaExpense', N'Note') IS NULL ALTER TABLE [dbo].[TblTarkebaExpense] ADD [Note] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTarkebaExpense', N'RowVersion') IS NULL ALTER TABLE [dbo].[TblTarkebaExpense] ADD [RowVersion] rowversion NOT NULL
IF COL_LENGTH(N'dbo.TblTarkebaExpense', N'SortOrder') IS NULL ALTER TABLE [dbo].[TblTarkebaExpense] ADD [SortOrder] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkebaExpense', N'TemplateExpenseID') IS NULL ALTER TABLE [dbo].[TblTarkebaExpense] ADD [TemplateExpenseID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTarkebaExpense', N'TreeID') IS NULL ALTER TABLE [dbo].[TblTarkebaExpense] ADD [TreeID] bigint NULL DEFAULT 0

--[TblTelegramBotUsageLimit]
IF OBJECT_ID(N'dbo.TblTelegramBotUsageLimit', N'U') IS NULL CREATE TABLE [dbo].[TblTelegramBotUsageLimit] (
    [ActualCostUsd] decimal(18,3) NULL DEFAULT 0,
    [AiRequestCount] int NULL DEFAULT 0,
    [CachedTokens] nvarchar(250) NULL,
    [ChatID] bigint NULL DEFAULT 0,
    [EstimatedCostUsd] decimal(18,3) NULL DEFAULT 0,
    [InputTokens] bigint NULL DEFAULT 0,
    [LastModelName] nvarchar(250) NULL,
    [OutputTokens] bigint NULL DEFAULT 0,
    [ReasoningTokens] nvarchar(250) NULL,
    [RequestCount] int NULL DEFAULT 0,
    [TelegramUserID] bigint NULL DEFAULT 0,
    [TokensUsed] nvarchar(250) NULL,
    [UsageDate] date NULL,
    [UserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'ActualCostUsd') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [ActualCostUsd] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'AiRequestCount') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [AiRequestCount] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'CachedTokens') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [CachedTokens] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'ChatID') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [ChatID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'EstimatedCostUsd') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [EstimatedCostUsd] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'InputTokens') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [InputTokens] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'LastModelName') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [LastModelName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'OutputTokens') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [OutputTokens] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'ReasoningTokens') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [ReasoningTokens] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'RequestCount') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [RequestCount] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'TelegramUserID') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [TelegramUserID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'TokensUsed') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [TokensUsed] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'UsageDate') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [UsageDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUsageLimit', N'UserNo') IS NULL ALTER TABLE [dbo].[TblTelegramBotUsageLimit] ADD [UserNo] bigint NULL DEFAULT 0

--[TblTelegramBotUser]
IF OBJECT_ID(N'dbo.TblTelegramBotUser', N'U') IS NULL CREATE TABLE [dbo].[TblTelegramBotUser] (
    [ApprovedByUser] nvarchar(250) NULL,
    [ChatId] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DisplayName] nvarchar(250) NULL,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FirstSeenAt] datetime2(7) NULL,
    [LastLoginAt] datetime NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Status] nvarchar(250) NULL,
    [TelegramUserId] bigint NULL DEFAULT 0,
    [UserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'ApprovedByUser') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [ApprovedByUser] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'ChatId') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [ChatId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'Del') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'DisplayName') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [DisplayName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'EditDate') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'EditTime') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'EditUser') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'FirstSeenAt') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [FirstSeenAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'LastLoginAt') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [LastLoginAt] datetime NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'Status') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [Status] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'TelegramUserId') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [TelegramUserId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramBotUser', N'UserNo') IS NULL ALTER TABLE [dbo].[TblTelegramBotUser] ADD [UserNo] bigint NULL DEFAULT 0

--[TblTelegramConversation]
IF OBJECT_ID(N'dbo.TblTelegramConversation', N'U') IS NULL CREATE TABLE [dbo].[TblTelegramConversation] (
    [ConversationID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ChatId] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [LastMessageAt] datetime NULL,
    [RollingSummary] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [StartedAt] datetime2(7) NULL,
    [Status] nvarchar(250) NULL,
    [SummaryUpToMessageID] bigint NULL DEFAULT 0,
    [TelegramUserId] bigint NULL DEFAULT 0,
    [TurnCount] int NULL DEFAULT 0,
    [UserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'ChatId') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [ChatId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'Del') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'EditDate') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'EditTime') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'EditUser') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'LastMessageAt') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [LastMessageAt] datetime NULL
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'RollingSummary') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [RollingSummary] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'StartedAt') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [StartedAt] datetime2(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'Status') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [Status] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'SummaryUpToMessageID') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [SummaryUpToMessageID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'TelegramUserId') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [TelegramUserId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'TurnCount') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [TurnCount] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramConversation', N'UserNo') IS NULL ALTER TABLE [dbo].[TblTelegramConversation] ADD [UserNo] bigint NULL DEFAULT 0

--[TblTelegramMessage]
IF OBJECT_ID(N'dbo.TblTelegramMessage', N'U') IS NULL CREATE TABLE [dbo].[TblTelegramMessage] (
    [MessageID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Content] nvarchar(250) NULL,
    [ConversationID] bigint NULL DEFAULT 0,
    [CostUsd] decimal(18,6) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [InputTokens] bigint NULL DEFAULT 0,
    [LatencyMs] bigint NULL DEFAULT 0,
    [OutputTokens] bigint NULL DEFAULT 0,
    [RequestId] nvarchar(64) NULL,
    [ResultClassification] nvarchar(250) NULL,
    [Role] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ToolArgsJson] nvarchar(max) NULL,
    [ToolName] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'Content') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [Content] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'ConversationID') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [ConversationID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'CostUsd') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [CostUsd] decimal(18,6) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'Del') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'InputTokens') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [InputTokens] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'LatencyMs') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [LatencyMs] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'OutputTokens') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [OutputTokens] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'RequestId') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [RequestId] nvarchar(64) NULL
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'ResultClassification') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [ResultClassification] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'Role') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [Role] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [SaveTime] time NULL
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'ToolArgsJson') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [ToolArgsJson] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTelegramMessage', N'ToolName') IS NULL ALTER TABLE [dbo].[TblTelegramMessage] ADD [ToolName] nvarchar(250) NULL

--[TblTelegramUserPreference]
IF OBJECT_ID(N'dbo.TblTelegramUserPreference', N'U') IS NULL CREATE TABLE [dbo].[TblTelegramUserPreference] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [PrefKey] nvarchar(250) NULL,
    [PrefValue] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [UserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'Del') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'EditDate') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'EditTime') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'EditUser') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'PrefKey') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [PrefKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'PrefValue') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [PrefValue] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTelegramUserPreference', N'UserNo') IS NULL ALTER TABLE [dbo].[TblTelegramUserPreference] ADD [UserNo] bigint NULL DEFAULT 0

--[TblTree]
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NULL CREATE TABLE [dbo].[TblTree] (
    [TreeID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AccountClass] nvarchar(250) NULL,
    [AccountClassManual] bit NULL DEFAULT 0,
    [Amount] decimal(18,3) NULL DEFAULT 0,
    [CarColor] nvarchar(250) NULL,
    [CarCountry] nvarchar(250) NULL,
    [CardParentOverrideID] bigint NULL,
    [CarEngine] nvarchar(250) NULL,
    [CarIDNo] nvarchar(250) NULL,
    [CarMeter] decimal(18,3) NULL DEFAULT 0,
    [CarMoreInfo] nvarchar(250) NULL,
    [CarName] nvarchar(250) NULL,
    [CarYearMade] nvarchar(250) NULL,
    [CheckInDate] datetime NULL,
    [CheckOutDate] datetime NULL,
    [ChShowInAllTreeCost] bit NULL DEFAULT 0,
    [ContCode] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [DisplayName] nvarchar(250) NULL,
    [DocumentClassification] smallint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EmpBank] nvarchar(max) NULL,
    [EmpBankNo] nvarchar(max) NULL,
    [EmpBioID] nvarchar(max) NULL,
    [EmpDateStart] date NULL,
    [EmpDepart] nvarchar(max) NULL,
    [EmpHoures] decimal(18,3) NULL DEFAULT 0,
    [EmpHouresMoratab] decimal(18,3) NULL DEFAULT 0,
    [EmpHouresPlusMoratab] decimal(18,3) NULL DEFAULT 0,
    [EmpIdNo] nvarchar(max) NULL,
    [EmpMoratab] decimal(18,3) NULL DEFAULT 0,
    [EmpNickName] nvarchar(max) NULL,
    [EmpNote] nvarchar(max) NULL,
    [EmpPayrollActive] int NULL DEFAULT 0,
    [EmpPayrollGroup] nvarchar(100) NULL,
    [FatoraID] bigint NULL DEFAULT 0,
    [HajezDocumentType] bigint NULL DEFAULT 0,
    [HajezID] bigint NULL DEFAULT 0,
    [HideTree] bit NULL DEFAULT 0,
    [IsDa] bit NULL DEFAULT 0,
    [IsMa] bit NULL DEFAULT 0,
    [MarbleWasteExpenseTreeID] bigint NULL DEFAULT 0,
    [MelsavelFirstDa] decimal(18,3) NULL DEFAULT 0,
    [MelsavelFirstMa] decimal(18,3) NULL DEFAULT 0,
    [MobileNo] nvarchar(250) NULL,
    [Name] nvarchar(250) NULL,
    [ParentID] bigint NULL DEFAULT 0,
    [PayrollGroup] nvarchar(100) NULL,
    [RealCheckOutDate] datetime NULL,
    [RoomStatus] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ShiftSettlementTreeID] bigint NULL DEFAULT 0,
    [TreeAddress] nvarchar(max) NULL,
    [TreeCity] nvarchar(250) NULL,
    [TreeCostID] bigint NULL DEFAULT 0,
    [TreeCurrID] bigint NULL DEFAULT 0,
    [TreeDetails] nvarchar(max) NULL,
    [TreeGroup] nvarchar(250) NULL,
    [TreeIdNumber] nvarchar(250) NULL,
    [TreeIdType] nvarchar(250) NULL,
    [TreeLevel] bigint NULL DEFAULT 0,
    [TreeLocation] nvarchar(250) NULL,
    [TreeMelsavel] decimal(18,3) NULL DEFAULT 0,
    [TreeName] nvarchar(250) NULL,
    [TreeNat] nvarchar(250) NULL,
    [TreeNote] nvarchar(max) NULL,
    [TreeNum] nvarchar(250) NULL,
    [TreeNumDoted] nvarchar(250) NULL,
    [TreeParentID] bigint NULL DEFAULT 0,
    [TreeType] nvarchar(250) NULL,
    [WelvezoDriverTreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblTree', N'AccountClass') IS NULL ALTER TABLE [dbo].[TblTree] ADD [AccountClass] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'AccountClassManual') IS NULL ALTER TABLE [dbo].[TblTree] ADD [AccountClassManual] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'Amount') IS NULL ALTER TABLE [dbo].[TblTree] ADD [Amount] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'CarColor') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CarColor] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'CarCountry') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CarCountry] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'CardParentOverrideID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CardParentOverrideID] bigint NULL
IF COL_LENGTH(N'dbo.TblTree', N'CarEngine') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CarEngine] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'CarIDNo') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CarIDNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'CarMeter') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CarMeter] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'CarMoreInfo') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CarMoreInfo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'CarName') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CarName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'CarYearMade') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CarYearMade] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'CheckInDate') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CheckInDate] datetime NULL
IF COL_LENGTH(N'dbo.TblTree', N'CheckOutDate') IS NULL ALTER TABLE [dbo].[TblTree] ADD [CheckOutDate] datetime NULL
IF COL_LENGTH(N'dbo.TblTree', N'ChShowInAllTreeCost') IS NULL ALTER TABLE [dbo].[TblTree] ADD [ChShowInAllTreeCost] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'ContCode') IS NULL ALTER TABLE [dbo].[TblTree] ADD [ContCode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'Del') IS NULL ALTER TABLE [dbo].[TblTree] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'DisplayName') IS NULL ALTER TABLE [dbo].[TblTree] ADD [DisplayName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'DocumentClassification') IS NULL ALTER TABLE [dbo].[TblTree] ADD [DocumentClassification] smallint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'EditDate') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblTree', N'EditTime') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EditTime] time NULL
IF COL_LENGTH(N'dbo.TblTree', N'EditUser') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'EmpBank') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpBank] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTree', N'EmpBankNo') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpBankNo] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTree', N'EmpBioID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpBioID] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTree', N'EmpDateStart') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpDateStart] date NULL
IF COL_LENGTH(N'dbo.TblTree', N'EmpDepart') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpDepart] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTree', N'EmpHoures') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpHoures] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'EmpHouresMoratab') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpHouresMoratab] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'EmpHouresPlusMoratab') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpHouresPlusMoratab] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'EmpIdNo') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpIdNo] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTree', N'EmpMoratab') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpMoratab] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'EmpNickName') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpNickName] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTree', N'EmpNote') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTree', N'EmpPayrollActive') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpPayrollActive] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'EmpPayrollGroup') IS NULL ALTER TABLE [dbo].[TblTree] ADD [EmpPayrollGroup] nvarchar(100) NULL
IF COL_LENGTH(N'dbo.TblTree', N'FatoraID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [FatoraID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'HajezDocumentType') IS NULL ALTER TABLE [dbo].[TblTree] ADD [HajezDocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'HajezID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [HajezID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'HideTree') IS NULL ALTER TABLE [dbo].[TblTree] ADD [HideTree] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'IsDa') IS NULL ALTER TABLE [dbo].[TblTree] ADD [IsDa] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'IsMa') IS NULL ALTER TABLE [dbo].[TblTree] ADD [IsMa] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'MarbleWasteExpenseTreeID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [MarbleWasteExpenseTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'MelsavelFirstDa') IS NULL ALTER TABLE [dbo].[TblTree] ADD [MelsavelFirstDa] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'MelsavelFirstMa') IS NULL ALTER TABLE [dbo].[TblTree] ADD [MelsavelFirstMa] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'MobileNo') IS NULL ALTER TABLE [dbo].[TblTree] ADD [MobileNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'Name') IS NULL ALTER TABLE [dbo].[TblTree] ADD [Name] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'ParentID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [ParentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'PayrollGroup') IS NULL ALTER TABLE [dbo].[TblTree] ADD [PayrollGroup] nvarchar(100) NULL
IF COL_LENGTH(N'dbo.TblTree', N'RealCheckOutDate') IS NULL ALTER TABLE [dbo].[TblTree] ADD [RealCheckOutDate] datetime NULL
IF COL_LENGTH(N'dbo.TblTree', N'RoomStatus') IS NULL ALTER TABLE [dbo].[TblTree] ADD [RoomStatus] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblTree] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblTree', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblTree] ADD [SaveTime] time NULL
IF COL_LENGTH(N'dbo.TblTree', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblTree] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'ShiftSettlementTreeID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [ShiftSettlementTreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'TreeAddress') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeAddress] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeCity') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeCity] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeCostID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'TreeCurrID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeCurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'TreeDetails') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeDetails] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeGroup') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeGroup] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeIdNumber') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeIdNumber] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeIdType') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeIdType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeLevel') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeLevel] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'TreeLocation') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeLocation] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeMelsavel') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeMelsavel] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'TreeName') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeNat') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeNat] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeNote') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeNum') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeNum] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeNumDoted') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeNumDoted] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'TreeParentID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeParentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTree', N'TreeType') IS NULL ALTER TABLE [dbo].[TblTree] ADD [TreeType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTree', N'WelvezoDriverTreeID') IS NULL ALTER TABLE [dbo].[TblTree] ADD [WelvezoDriverTreeID] bigint NULL DEFAULT 0

--[TblTreeCost]
IF OBJECT_ID(N'dbo.TblTreeCost', N'U') IS NULL CREATE TABLE [dbo].[TblTreeCost] (
    [TreeCostID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [HideTreeCost] bit NULL DEFAULT 0,
    [MobileNo] nvarchar(250) NULL,
    [Name] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TreeCostName] nvarchar(max) NULL,
    [TreeCostNo] nvarchar(250) NULL,
    [TreeGroup] nvarchar(250) NULL,
    [TreeID] bigint NULL DEFAULT 0,
    [TreeLevel] bigint NULL DEFAULT 0,
    [TreeMelsavel] decimal(18,3) NULL DEFAULT 0,
    [TreeName] nvarchar(250) NULL,
    [TreeNote] nvarchar(max) NULL,
    [TreeNum] nvarchar(250) NULL,
    [TreeNumDoted] nvarchar(250) NULL,
    [TreeParentID] bigint NULL DEFAULT 0,
    [TreeType] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblTreeCost', N'Del') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeCost', N'HideTreeCost') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [HideTreeCost] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeCost', N'MobileNo') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [MobileNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'Name') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [Name] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeCostName') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeCostName] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeCostNo') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeCostNo] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeGroup') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeGroup] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeID') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeLevel') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeLevel] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeMelsavel') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeMelsavel] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeName') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeNote') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeNote] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeNum') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeNum] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeNumDoted') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeNumDoted] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeParentID') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeParentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeCost', N'TreeType') IS NULL ALTER TABLE [dbo].[TblTreeCost] ADD [TreeType] nvarchar(250) NULL

--[TblTreeMelsavel]
IF OBJECT_ID(N'dbo.TblTreeMelsavel', N'U') IS NULL CREATE TABLE [dbo].[TblTreeMelsavel] (
    [AvgCurrSarf] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [TreeCostID] bigint NULL DEFAULT 0,
    [TreeCurrMelsavel] decimal(18,3) NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblTreeMelsavel', N'AvgCurrSarf') IS NULL ALTER TABLE [dbo].[TblTreeMelsavel] ADD [AvgCurrSarf] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeMelsavel', N'CurrID') IS NULL ALTER TABLE [dbo].[TblTreeMelsavel] ADD [CurrID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeMelsavel', N'TreeCostID') IS NULL ALTER TABLE [dbo].[TblTreeMelsavel] ADD [TreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeMelsavel', N'TreeCurrMelsavel') IS NULL ALTER TABLE [dbo].[TblTreeMelsavel] ADD [TreeCurrMelsavel] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeMelsavel', N'TreeID') IS NULL ALTER TABLE [dbo].[TblTreeMelsavel] ADD [TreeID] bigint NULL DEFAULT 0

--[TblTreeStatic]
IF OBJECT_ID(N'dbo.TblTreeStatic', N'U') IS NULL CREATE TABLE [dbo].[TblTreeStatic] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [TreeID_AjezFaied] bigint NULL DEFAULT 0,
    [TreeID_AjezFaiedStore] bigint NULL DEFAULT 0,
    [TreeID_AlamalCost] bigint NULL DEFAULT 0,
    [TreeID_AlfealyaCost] bigint NULL DEFAULT 0,
    [TreeID_AlKhasmAlMasmoh] bigint NULL DEFAULT 0,
    [TreeID_AlKhasmAlMoktasab] bigint NULL DEFAULT 0,
    [TreeID_AlKhasmAlMoktasab1] bigint NULL DEFAULT 0,
    [TreeID_AlmohamalaCost] bigint NULL DEFAULT 0,
    [TreeID_AlmoqadaraCost] bigint NULL DEFAULT 0,
    [TreeID_Alrebah] bigint NULL DEFAULT 0,
    [TreeID_AltamCost] bigint NULL DEFAULT 0,
    [TreeID_Bank] bigint NULL DEFAULT 0,
    [TreeID_CardKhazena] bigint NULL DEFAULT 0,
    [TreeID_CardMasrof] bigint NULL DEFAULT 0,
    [TreeID_CostSale] bigint NULL DEFAULT 0,
    [TreeID_CurrencyKhasara] bigint NULL DEFAULT 0,
    [TreeID_CurrencyRebah] bigint NULL DEFAULT 0,
    [TreeID_Customer] bigint NULL DEFAULT 0,
    [TreeID_Employee] bigint NULL DEFAULT 0,
    [TreeID_EradCard] bigint NULL DEFAULT 0,
    [TreeID_EradKhazena] bigint NULL DEFAULT 0,
    [TreeID_HospitalCompany] bigint NULL DEFAULT 0,
    [TreeID_HospitalDoctor] bigint NULL DEFAULT 0,
    [TreeID_HospitalDoctorNisba] bigint NULL DEFAULT 0,
    [TreeID_HospitalEiada] bigint NULL DEFAULT 0,
    [TreeID_HospitalOutsideEiada] bigint NULL DEFAULT 0,
    [TreeID_HospitalVisa] bigint NULL DEFAULT 0,
    [TreeID_Khazena] bigint NULL DEFAULT 0,
    [TreeID_Makhzon] bigint NULL DEFAULT 0,
    [TreeID_MakhzonFirst] bigint NULL DEFAULT 0,
    [TreeID_MakhzonLast] bigint NULL DEFAULT 0,
    [TreeID_Mandob] bigint NULL DEFAULT 0,
    [TreeID_MandobMasrof] bigint NULL DEFAULT 0,
    [TreeID_MardodPay] bigint NULL DEFAULT 0,
    [TreeID_MardodShra] bigint NULL DEFAULT 0,
    [TreeID_Masrof] bigint NULL DEFAULT 0,
    [TreeID_MawadCost] bigint NULL DEFAULT 0,
    [TreeID_Moratabat] bigint NULL DEFAULT 0,
    [TreeID_OtherDaen] bigint NULL DEFAULT 0,
    [TreeID_OtherMaden] bigint NULL DEFAULT 0,
    [TreeID_Supplier] bigint NULL DEFAULT 0,
    [TreeID_TahtAltashgelCost] bigint NULL DEFAULT 0,
    [TreeID_TotalPay] bigint NULL DEFAULT 0,
    [TreeID_TotalShra] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_AjezFaied') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_AjezFaied] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_AjezFaiedStore') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_AjezFaiedStore] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_AlamalCost') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_AlamalCost] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_AlfealyaCost') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_AlfealyaCost] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_AlKhasmAlMasmoh') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_AlKhasmAlMasmoh] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_AlKhasmAlMoktasab') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_AlKhasmAlMoktasab] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_AlKhasmAlMoktasab1') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_AlKhasmAlMoktasab1] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_AlmohamalaCost') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_AlmohamalaCost] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_AlmoqadaraCost') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_AlmoqadaraCost] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_Alrebah') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_Alrebah] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_AltamCost') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_AltamCost] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_Bank') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_Bank] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_CardKhazena') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_CardKhazena] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_CardMasrof') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_CardMasrof] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_CostSale') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_CostSale] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_CurrencyKhasara') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_CurrencyKhasara] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_CurrencyRebah') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_CurrencyRebah] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_Customer') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_Customer] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_Employee') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_Employee] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_EradCard') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_EradCard] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_EradKhazena') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_EradKhazena] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_HospitalCompany') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_HospitalCompany] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_HospitalDoctor') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_HospitalDoctor] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_HospitalDoctorNisba') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_HospitalDoctorNisba] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_HospitalEiada') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_HospitalEiada] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_HospitalOutsideEiada') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_HospitalOutsideEiada] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_HospitalVisa') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_HospitalVisa] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_Khazena') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_Khazena] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_Makhzon') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_Makhzon] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_MakhzonFirst') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_MakhzonFirst] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_MakhzonLast') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_MakhzonLast] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_Mandob') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_Mandob] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_MandobMasrof') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_MandobMasrof] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_MardodPay') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_MardodPay] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_MardodShra') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_MardodShra] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_Masrof') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_Masrof] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_MawadCost') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_MawadCost] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_Moratabat') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_Moratabat] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_OtherDaen') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_OtherDaen] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_OtherMaden') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_OtherMaden] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_Supplier') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_Supplier] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_TahtAltashgelCost') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_TahtAltashgelCost] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_TotalPay') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_TotalPay] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblTreeStatic', N'TreeID_TotalShra') IS NULL ALTER TABLE [dbo].[TblTreeStatic] ADD [TreeID_TotalShra] bigint NULL DEFAULT 0

--[TblUnity]
IF OBJECT_ID(N'dbo.TblUnity', N'U') IS NULL CREATE TABLE [dbo].[TblUnity] (
    [UnitID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Aladad] decimal(18,3) NULL DEFAULT 0,
    [DocumentDateTaslem] datetime NULL,
    [DocumentNo] nvarchar(200) NULL,
    [EstehqaqDate] datetime NULL,
    [IsDefault] bit NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [ItemMelsavel] decimal(18,3) NULL DEFAULT 0,
    [Position] nvarchar(250) NULL,
    [Price] decimal(18,3) NULL DEFAULT 0,
    [QaidID] bigint NULL DEFAULT 0,
    [UnitDefult] decimal(18,3) NULL DEFAULT 0,
    [UnitKmia] decimal(18,3) NULL DEFAULT 0,
    [UnitName] nvarchar(max) NULL,
    [UnitSar] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblUnity', N'Aladad') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [Aladad] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUnity', N'DocumentDateTaslem') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [DocumentDateTaslem] datetime NULL
IF COL_LENGTH(N'dbo.TblUnity', N'DocumentNo') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [DocumentNo] nvarchar(200) NULL
IF COL_LENGTH(N'dbo.TblUnity', N'EstehqaqDate') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [EstehqaqDate] datetime NULL
IF COL_LENGTH(N'dbo.TblUnity', N'IsDefault') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [IsDefault] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUnity', N'ItemID') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [ItemID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUnity', N'ItemMelsavel') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [ItemMelsavel] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUnity', N'Position') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [Position] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUnity', N'Price') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [Price] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUnity', N'QaidID') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [QaidID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUnity', N'UnitDefult') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [UnitDefult] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUnity', N'UnitKmia') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [UnitKmia] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUnity', N'UnitName') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [UnitName] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblUnity', N'UnitSar') IS NULL ALTER TABLE [dbo].[TblUnity] ADD [UnitSar] decimal(18,3) NULL DEFAULT 0

--[TblUser]
IF OBJECT_ID(N'dbo.TblUser', N'U') IS NULL CREATE TABLE [dbo].[TblUser] (
    [UserNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AlkhasmNisba] nvarchar(250) NULL,
    [AlkhasmType] int NULL DEFAULT 0,
    [BranchID] bigint NULL DEFAULT 0,
    [CardKhazenaID] bigint NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [EndSession] int NULL DEFAULT 0,
    [GroupNo] bigint NULL DEFAULT 0,
    [IsDoctor] bit NULL DEFAULT 0,
    [IsShiftEmployee] int NULL DEFAULT 0,
    [KhazenaID] bigint NULL DEFAULT 0,
    [PaletteName] nvarchar(250) NULL,
    [SkinName] nvarchar(250) NULL,
    [StoreID] bigint NULL DEFAULT 0,
    [TreeCostID] bigint NULL DEFAULT 0,
    [UserName] nvarchar(250) NULL,
    [UserPassword] nvarchar(250) NULL,
    [UserSingPath] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblUser', N'AlkhasmNisba') IS NULL ALTER TABLE [dbo].[TblUser] ADD [AlkhasmNisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUser', N'AlkhasmType') IS NULL ALTER TABLE [dbo].[TblUser] ADD [AlkhasmType] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'BranchID') IS NULL ALTER TABLE [dbo].[TblUser] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'CardKhazenaID') IS NULL ALTER TABLE [dbo].[TblUser] ADD [CardKhazenaID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'DocNo') IS NULL ALTER TABLE [dbo].[TblUser] ADD [DocNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'EndSession') IS NULL ALTER TABLE [dbo].[TblUser] ADD [EndSession] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'GroupNo') IS NULL ALTER TABLE [dbo].[TblUser] ADD [GroupNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'IsDoctor') IS NULL ALTER TABLE [dbo].[TblUser] ADD [IsDoctor] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'IsShiftEmployee') IS NULL ALTER TABLE [dbo].[TblUser] ADD [IsShiftEmployee] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'KhazenaID') IS NULL ALTER TABLE [dbo].[TblUser] ADD [KhazenaID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'PaletteName') IS NULL ALTER TABLE [dbo].[TblUser] ADD [PaletteName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUser', N'SkinName') IS NULL ALTER TABLE [dbo].[TblUser] ADD [SkinName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUser', N'StoreID') IS NULL ALTER TABLE [dbo].[TblUser] ADD [StoreID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'TreeCostID') IS NULL ALTER TABLE [dbo].[TblUser] ADD [TreeCostID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUser', N'UserName') IS NULL ALTER TABLE [dbo].[TblUser] ADD [UserName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUser', N'UserPassword') IS NULL ALTER TABLE [dbo].[TblUser] ADD [UserPassword] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUser', N'UserSingPath') IS NULL ALTER TABLE [dbo].[TblUser] ADD [UserSingPath] nvarchar(250) NULL

--[TblUserActiveSession]
IF OBJECT_ID(N'dbo.TblUserActiveSession', N'U') IS NULL CREATE TABLE [dbo].[TblUserActiveSession] (
    [ComputerName] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(0) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SessionID] bigint NULL DEFAULT 0,
    [Source] nvarchar(250) NULL,
    [StartedUtc] datetime NULL,
    [UserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'ComputerName') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [ComputerName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'Del') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'EditDate') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'EditTime') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'EditUser') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [SaveTime] time(0) NULL
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'SessionID') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [SessionID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'Source') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [Source] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'StartedUtc') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [StartedUtc] datetime NULL
IF COL_LENGTH(N'dbo.TblUserActiveSession', N'UserNo') IS NULL ALTER TABLE [dbo].[TblUserActiveSession] ADD [UserNo] bigint NULL DEFAULT 0

--[TblUserBranch]
IF OBJECT_ID(N'dbo.TblUserBranch', N'U') IS NULL CREATE TABLE [dbo].[TblUserBranch] (
    [BranchID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [IsDefault] bit NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [UserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblUserBranch', N'BranchID') IS NULL ALTER TABLE [dbo].[TblUserBranch] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserBranch', N'Del') IS NULL ALTER TABLE [dbo].[TblUserBranch] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserBranch', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblUserBranch] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblUserBranch', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblUserBranch] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblUserBranch', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblUserBranch] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserBranch', N'IsDefault') IS NULL ALTER TABLE [dbo].[TblUserBranch] ADD [IsDefault] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserBranch', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblUserBranch] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblUserBranch', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblUserBranch] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblUserBranch', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblUserBranch] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserBranch', N'UserNo') IS NULL ALTER TABLE [dbo].[TblUserBranch] ADD [UserNo] bigint NULL DEFAULT 0

--[TblUserHitory]
IF OBJECT_ID(N'dbo.TblUserHitory', N'U') IS NULL CREATE TABLE [dbo].[TblUserHitory] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ComputerName] nvarchar(250) NULL,
    [DayName] nvarchar(250) NULL,
    [DocumentID] bigint NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EventDate] datetime NULL,
    [EventTime] datetime NULL,
    [HarakaType] nvarchar(250) NULL,
    [HarakaWasf] nvarchar(250) NULL,
    [UserNo] bigint NULL DEFAULT 0,
    [VerNumber] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblUserHitory', N'ComputerName') IS NULL ALTER TABLE [dbo].[TblUserHitory] ADD [ComputerName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUserHitory', N'DayName') IS NULL ALTER TABLE [dbo].[TblUserHitory] ADD [DayName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUserHitory', N'DocumentID') IS NULL ALTER TABLE [dbo].[TblUserHitory] ADD [DocumentID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserHitory', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblUserHitory] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserHitory', N'EventDate') IS NULL ALTER TABLE [dbo].[TblUserHitory] ADD [EventDate] datetime NULL
IF COL_LENGTH(N'dbo.TblUserHitory', N'EventTime') IS NULL ALTER TABLE [dbo].[TblUserHitory] ADD [EventTime] datetime NULL
IF COL_LENGTH(N'dbo.TblUserHitory', N'HarakaType') IS NULL ALTER TABLE [dbo].[TblUserHitory] ADD [HarakaType] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUserHitory', N'HarakaWasf') IS NULL ALTER TABLE [dbo].[TblUserHitory] ADD [HarakaWasf] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUserHitory', N'UserNo') IS NULL ALTER TABLE [dbo].[TblUserHitory] ADD [UserNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserHitory', N'VerNumber') IS NULL ALTER TABLE [dbo].[TblUserHitory] ADD [VerNumber] nvarchar(250) NULL

--[TblUserScreenOption]
IF OBJECT_ID(N'dbo.TblUserScreenOption', N'U') IS NULL CREATE TABLE [dbo].[TblUserScreenOption] (
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [OptionKey] nvarchar(250) NULL,
    [OptionValue] nvarchar(max) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ScreenKey] nvarchar(250) NULL,
    [UserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'Del') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'EditDate') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'EditTime') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'EditUser') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'OptionKey') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [OptionKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'OptionValue') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [OptionValue] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'ScreenKey') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [ScreenKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblUserScreenOption', N'UserNo') IS NULL ALTER TABLE [dbo].[TblUserScreenOption] ADD [UserNo] bigint NULL DEFAULT 0

--[TblVelratoBranchCardBefore]
IF OBJECT_ID(N'dbo.TblVelratoBranchCardBefore', N'U') IS NULL CREATE TABLE [dbo].[TblVelratoBranchCardBefore] (
    [CardId] bigint NULL DEFAULT 0,
    [Family] nvarchar(250) NULL,
    [Name] nvarchar(250) NULL,
    [ValueBin] varbinary(max) NULL,
    [ValueTxt] nvarchar(max) NULL)
IF COL_LENGTH(N'dbo.TblVelratoBranchCardBefore', N'CardId') IS NULL ALTER TABLE [dbo].[TblVelratoBranchCardBefore] ADD [CardId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchCardBefore', N'Family') IS NULL ALTER TABLE [dbo].[TblVelratoBranchCardBefore] ADD [Family] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchCardBefore', N'Name') IS NULL ALTER TABLE [dbo].[TblVelratoBranchCardBefore] ADD [Name] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchCardBefore', N'ValueBin') IS NULL ALTER TABLE [dbo].[TblVelratoBranchCardBefore] ADD [ValueBin] varbinary(max) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchCardBefore', N'ValueTxt') IS NULL ALTER TABLE [dbo].[TblVelratoBranchCardBefore] ADD [ValueTxt] nvarchar(max) NULL

--[TblVelratoBranchOutbox]
IF OBJECT_ID(N'dbo.TblVelratoBranchOutbox', N'U') IS NULL CREATE TABLE [dbo].[TblVelratoBranchOutbox] (
    [BuiltChangeNo] bigint NULL DEFAULT 0,
    [ChangeNo] bigint NULL DEFAULT 0,
    [Family] nvarchar(250) NULL,
    [Frozen] bit NULL DEFAULT 0,
    [Gen] int NULL DEFAULT 0,
    [Hash] nvarchar(250) NULL,
    [KeyId] bigint NULL DEFAULT 0,
    [LastUtc] datetime2 NULL,
    [ReadyUtc] datetime2 NULL,
    [Reason] varchar(40) NULL,
    [Ref] varchar(24) NULL,
    [SendState] nvarchar(250) NULL,
    [Seq] bigint NULL DEFAULT 0,
    [State] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'BuiltChangeNo') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [BuiltChangeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'ChangeNo') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [ChangeNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'Family') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [Family] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'Frozen') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [Frozen] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'Gen') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [Gen] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'Hash') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [Hash] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'KeyId') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [KeyId] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'LastUtc') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [LastUtc] datetime2 NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'ReadyUtc') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [ReadyUtc] datetime2 NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'Reason') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [Reason] varchar(40) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'Ref') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [Ref] varchar(24) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'SendState') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [SendState] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'Seq') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [Seq] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchOutbox', N'State') IS NULL ALTER TABLE [dbo].[TblVelratoBranchOutbox] ADD [State] nvarchar(250) NULL

--[TblVelratoBranchSeedState]
IF OBJECT_ID(N'dbo.TblVelratoBranchSeedState', N'U') IS NULL CREATE TABLE [dbo].[TblVelratoBranchSeedState] (
    [Id] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LoginName] nvarchar(250) NULL,
    [RegistryDatabase] nvarchar(128) NULL,
    [RollbackBackupPath] nvarchar(250) NULL,
    [RollbackMadeUtc] datetime2 NULL,
    [SecondBackupPath] nvarchar(250) NULL,
    [SeedBackupFile] nvarchar(400) NULL,
    [SeedId] uniqueidentifier NULL,
    [SeedProgramVersion] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedState', N'LoginName') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedState] ADD [LoginName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedState', N'RegistryDatabase') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedState] ADD [RegistryDatabase] nvarchar(128) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedState', N'RollbackBackupPath') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedState] ADD [RollbackBackupPath] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedState', N'RollbackMadeUtc') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedState] ADD [RollbackMadeUtc] datetime2 NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedState', N'SecondBackupPath') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedState] ADD [SecondBackupPath] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedState', N'SeedBackupFile') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedState] ADD [SeedBackupFile] nvarchar(400) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedState', N'SeedId') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedState] ADD [SeedId] uniqueidentifier NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedState', N'SeedProgramVersion') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedState] ADD [SeedProgramVersion] nvarchar(250) NULL

--[TblVelratoBranchSeedTouch]
IF OBJECT_ID(N'dbo.TblVelratoBranchSeedTouch', N'U') IS NULL CREATE TABLE [dbo].[TblVelratoBranchSeedTouch] (
    [Action] char(1) NULL,
    [BeforePrint] char(64) NULL,
    [Family] nvarchar(250) NULL,
    [HeaderKey] bigint NULL DEFAULT 0,
    [UserNo] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedTouch', N'Action') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedTouch] ADD [Action] char(1) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedTouch', N'BeforePrint') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedTouch] ADD [BeforePrint] char(64) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedTouch', N'Family') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedTouch] ADD [Family] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedTouch', N'HeaderKey') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedTouch] ADD [HeaderKey] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchSeedTouch', N'UserNo') IS NULL ALTER TABLE [dbo].[TblVelratoBranchSeedTouch] ADD [UserNo] bigint NULL DEFAULT 0

--[TblVelratoBranchServer]
IF OBJECT_ID(N'dbo.TblVelratoBranchServer', N'U') IS NULL CREATE TABLE [dbo].[TblVelratoBranchServer] (
    [BranchID] bigint NULL DEFAULT 0,
    [BranchName] nvarchar(250) NULL,
    [CompanyBusinessId] nvarchar(100) NULL,
    [CompanyDatabase] nvarchar(128) NULL,
    [CompanyEngine] nvarchar(256) NULL,
    [CompanyLogin] nvarchar(128) NULL,
    [CompanyPassword] nvarchar(250) NULL,
    [EsalWatermark] bigint NULL DEFAULT 0,
    [FatoraWatermark] bigint NULL DEFAULT 0,
    [FinancialTxnWatermark] bigint NULL DEFAULT 0,
    [Id] tinyint NULL DEFAULT 0,
    [LastRefreshUtc] datetime2 NULL,
    [ProgramVersion] nvarchar(250) NULL,
    [QaidWatermark] bigint NULL DEFAULT 0,
    [SeedBackupFinishedUtc] datetime2 NULL,
    [SeededUtc] datetime2 NULL,
    [State] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'BranchID') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [BranchID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'BranchName') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [BranchName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'CompanyBusinessId') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [CompanyBusinessId] nvarchar(100) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'CompanyDatabase') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [CompanyDatabase] nvarchar(128) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'CompanyEngine') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [CompanyEngine] nvarchar(256) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'CompanyLogin') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [CompanyLogin] nvarchar(128) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'CompanyPassword') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [CompanyPassword] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'EsalWatermark') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [EsalWatermark] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'FatoraWatermark') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [FatoraWatermark] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'FinancialTxnWatermark') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [FinancialTxnWatermark] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'Id') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [Id] tinyint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'LastRefreshUtc') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [LastRefreshUtc] datetime2 NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'ProgramVersion') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [ProgramVersion] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'QaidWatermark') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [QaidWatermark] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'SeedBackupFinishedUtc') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [SeedBackupFinishedUtc] datetime2 NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'SeededUtc') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [SeededUtc] datetime2 NULL
IF COL_LENGTH(N'dbo.TblVelratoBranchServer', N'State') IS NULL ALTER TABLE [dbo].[TblVelratoBranchServer] ADD [State] nvarchar(250) NULL

--[TblVelratoInvoiceAdmission]
IF OBJECT_ID(N'dbo.TblVelratoInvoiceAdmission', N'U') IS NULL CREATE TABLE [dbo].[TblVelratoInvoiceAdmission] (
    [DocumentType] bigint NULL DEFAULT 0,
    [EnterNo] bigint NULL DEFAULT 0,
    [InvoiceNumber] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblVelratoInvoiceAdmission', N'DocumentType') IS NULL ALTER TABLE [dbo].[TblVelratoInvoiceAdmission] ADD [DocumentType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoInvoiceAdmission', N'EnterNo') IS NULL ALTER TABLE [dbo].[TblVelratoInvoiceAdmission] ADD [EnterNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoInvoiceAdmission', N'InvoiceNumber') IS NULL ALTER TABLE [dbo].[TblVelratoInvoiceAdmission] ADD [InvoiceNumber] bigint NULL DEFAULT 0

--[TblVelratoServiceJob]
IF OBJECT_ID(N'dbo.TblVelratoServiceJob', N'U') IS NULL CREATE TABLE [dbo].[TblVelratoServiceJob] (
    [JobID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Attempts] decimal(18,3) NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DurationMs] nvarchar(250) NULL,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FinishedUtc] datetime NULL,
    [Kind] nvarchar(250) NULL,
    [LeaseOwner] nvarchar(250) NULL,
    [LeaseToken] nvarchar(250) NULL,
    [LeaseUntilUtc] datetime NULL,
    [MaxAttempts] nvarchar(250) NULL,
    [NotBeforeUtc] datetime NULL,
    [PayloadText] nvarchar(max) NULL,
    [Priority] bigint NULL DEFAULT 0,
    [RequestedByMachine] nvarchar(250) NULL,
    [RequestedByUser] nvarchar(250) NULL,
    [RequestedUtc] datetime2 NULL,
    [ResultCode] varchar(64) NULL,
    [ResultText] nvarchar(max) NULL,
    [RowsAffected] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ScopeKey] nvarchar(250) NULL,
    [StartedUtc] datetime NULL,
    [State] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'Attempts') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [Attempts] decimal(18,3) NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'Del') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'DurationMs') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [DurationMs] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'EditDate') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'EditTime') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'EditUser') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'FinishedUtc') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [FinishedUtc] datetime NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'Kind') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [Kind] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'LeaseOwner') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [LeaseOwner] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'LeaseToken') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [LeaseToken] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'LeaseUntilUtc') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [LeaseUntilUtc] datetime NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'MaxAttempts') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [MaxAttempts] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'NotBeforeUtc') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [NotBeforeUtc] datetime NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'PayloadText') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [PayloadText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'Priority') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [Priority] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'RequestedByMachine') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [RequestedByMachine] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'RequestedByUser') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [RequestedByUser] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'RequestedUtc') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [RequestedUtc] datetime2 NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'ResultCode') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [ResultCode] varchar(64) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'ResultText') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [ResultText] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'RowsAffected') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [RowsAffected] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'ScopeKey') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [ScopeKey] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'StartedUtc') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [StartedUtc] datetime NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJob', N'State') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJob] ADD [State] nvarchar(250) NULL

--[TblVelratoServiceJobKind]
IF OBJECT_ID(N'dbo.TblVelratoServiceJobKind', N'U') IS NULL CREATE TABLE [dbo].[TblVelratoServiceJobKind] (
    [AllowedHourFrom] int NULL DEFAULT 0,
    [AllowedHourTo] int NULL DEFAULT 0,
    [Caption] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [Enabled] nvarchar(250) NULL,
    [IntervalMinutes] int NULL DEFAULT 0,
    [Kind] nvarchar(250) NULL,
    [LastResult] nvarchar(250) NULL,
    [LastRunUtc] datetime NULL,
    [NextRunUtc] datetime2(7) NULL)
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'AllowedHourFrom') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [AllowedHourFrom] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'AllowedHourTo') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [AllowedHourTo] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'Caption') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [Caption] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'Del') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'EditDate') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'EditTime') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'EditUser') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'Enabled') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [Enabled] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'IntervalMinutes') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [IntervalMinutes] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'Kind') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [Kind] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'LastResult') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [LastResult] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'LastRunUtc') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [LastRunUtc] datetime NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobKind', N'NextRunUtc') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobKind] ADD [NextRunUtc] datetime2(7) NULL
-- The service's job kinds, each on and run on request only (no interval) until the main device's jobs screen sets it.
INSERT [dbo].[TblVelratoServiceJobKind] ([Kind], [Caption], [Enabled], [IntervalMinutes], [AllowedHourFrom], [AllowedHourTo], [Del]) SELECT k.Kind, k.Kind, N'1', NULL, NULL, NULL, 0 FROM (VALUES (N'stock.rebuild.all'), (N'stock.rebuild.item'), (N'item.cost.refresh'), (N'stock.cost.backdated'), (N'reminders.sync'), (N'ai.daily_briefing'), (N'ai.schedules'), (N'webserver.update')) AS k(Kind) WHERE NOT EXISTS (SELECT 1 FROM [dbo].[TblVelratoServiceJobKind] x WHERE x.[Kind] = k.Kind)

--[TblVelratoServiceJobWorker]
IF OBJECT_ID(N'dbo.TblVelratoServiceJobWorker', N'U') IS NULL CREATE TABLE [dbo].[TblVelratoServiceJobWorker] (
    [Id] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [HeartbeatUtc] datetime NULL,
    [HostMode] nvarchar(250) NULL,
    [Owner] nvarchar(250) NULL,
    [StatusLine] nvarchar(250) NULL,
    [Token] nvarchar(250) NULL,
    [UntilUtc] datetime NULL)
IF COL_LENGTH(N'dbo.TblVelratoServiceJobWorker', N'Del') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobWorker] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJobWorker', N'EditDate') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobWorker] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobWorker', N'EditTime') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobWorker] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobWorker', N'EditUser') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobWorker] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblVelratoServiceJobWorker', N'HeartbeatUtc') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobWorker] ADD [HeartbeatUtc] datetime NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobWorker', N'HostMode') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobWorker] ADD [HostMode] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobWorker', N'Owner') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobWorker] ADD [Owner] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobWorker', N'StatusLine') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobWorker] ADD [StatusLine] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobWorker', N'Token') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobWorker] ADD [Token] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblVelratoServiceJobWorker', N'UntilUtc') IS NULL ALTER TABLE [dbo].[TblVelratoServiceJobWorker] ADD [UntilUtc] datetime NULL

--[TblWelvezoDriver]
IF OBJECT_ID(N'dbo.TblWelvezoDriver', N'U') IS NULL CREATE TABLE [dbo].[TblWelvezoDriver] (
    [WelvezoDriverID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DriverCar2No] bigint NULL DEFAULT 0,
    [DriverCarNo] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [HideWelvezoDriver] bit NULL DEFAULT 0,
    [WelvezoDriverAlwasf] nvarchar(max) NULL,
    [WelvezoDriverName] nvarchar(250) NULL,
    [WelvezoDriverNo] bigint NULL DEFAULT 0,
    [WelvezoDriverTreeID] bigint NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'Del') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'DriverCar2No') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [DriverCar2No] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'DriverCarNo') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [DriverCarNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'EditDate') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'EditUser') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'HideWelvezoDriver') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [HideWelvezoDriver] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'WelvezoDriverAlwasf') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [WelvezoDriverAlwasf] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'WelvezoDriverName') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [WelvezoDriverName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'WelvezoDriverNo') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [WelvezoDriverNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoDriver', N'WelvezoDriverTreeID') IS NULL ALTER TABLE [dbo].[TblWelvezoDriver] ADD [WelvezoDriverTreeID] bigint NULL DEFAULT 0

--[TblWelvezoNaqlCity]
IF OBJECT_ID(N'dbo.TblWelvezoNaqlCity', N'U') IS NULL CREATE TABLE [dbo].[TblWelvezoNaqlCity] (
    [WelvezoNaqlCityID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [WelvezoNaqlCityName] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblWelvezoNaqlCity', N'Del') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlCity] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoNaqlCity', N'WelvezoNaqlCityName') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlCity] ADD [WelvezoNaqlCityName] nvarchar(250) NULL

--[TblWelvezoNaqlList]
IF OBJECT_ID(N'dbo.TblWelvezoNaqlList', N'U') IS NULL CREATE TABLE [dbo].[TblWelvezoNaqlList] (
    [WelvezoNaqlListID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [WelvezoHajezKmia] nvarchar(250) NULL,
    [WelvezoHajezType] bigint NULL DEFAULT 0,
    [WelvezoNaqlCityID] bigint NULL DEFAULT 0,
    [WelvezoNaqlListAlwasf] nvarchar(max) NULL,
    [WelvezoNaqlListName] nvarchar(250) NULL,
    [WelvezoNaqlListNo] bigint NULL DEFAULT 0,
    [WelvezoNaqlQema] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'Del') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'DeleteDate') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [DeleteDate] date NULL
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'DeleteUser') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [DeleteUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'EditDate') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'EditUser') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'DeleteTime') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [DeleteTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'EditTime') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'WelvezoHajezKmia') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [WelvezoHajezKmia] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'WelvezoHajezType') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [WelvezoHajezType] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'WelvezoNaqlCityID') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [WelvezoNaqlCityID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'WelvezoNaqlListAlwasf') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [WelvezoNaqlListAlwasf] nvarchar(max) NULL
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'WelvezoNaqlListName') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [WelvezoNaqlListName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'WelvezoNaqlListNo') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [WelvezoNaqlListNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoNaqlList', N'WelvezoNaqlQema') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlList] ADD [WelvezoNaqlQema] decimal(18,3) NULL DEFAULT 0

--[TblWelvezoNaqlListPrice]
IF OBJECT_ID(N'dbo.TblWelvezoNaqlListPrice', N'U') IS NULL CREATE TABLE [dbo].[TblWelvezoNaqlListPrice] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [WelvezoHajezKmia] nvarchar(250) NULL,
    [WelvezoNaqlCityID] bigint NULL DEFAULT 0,
    [WelvezoNaqlListID] bigint NULL DEFAULT 0,
    [WelvezoNaqlQema] decimal(18,3) NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblWelvezoNaqlListPrice', N'WelvezoHajezKmia') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlListPrice] ADD [WelvezoHajezKmia] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblWelvezoNaqlListPrice', N'WelvezoNaqlCityID') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlListPrice] ADD [WelvezoNaqlCityID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoNaqlListPrice', N'WelvezoNaqlListID') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlListPrice] ADD [WelvezoNaqlListID] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWelvezoNaqlListPrice', N'WelvezoNaqlQema') IS NULL ALTER TABLE [dbo].[TblWelvezoNaqlListPrice] ADD [WelvezoNaqlQema] decimal(18,3) NULL DEFAULT 0

--[TblWorkspaceGroupHomeSection]
IF OBJECT_ID(N'dbo.TblWorkspaceGroupHomeSection', N'U') IS NULL CREATE TABLE [dbo].[TblWorkspaceGroupHomeSection] (
    [Collapsed] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [GroupNo] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SectionKey] nvarchar(250) NULL)
IF COL_LENGTH(N'dbo.TblWorkspaceGroupHomeSection', N'Collapsed') IS NULL ALTER TABLE [dbo].[TblWorkspaceGroupHomeSection] ADD [Collapsed] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblWorkspaceGroupHomeSection', N'Del') IS NULL ALTER TABLE [dbo].[TblWorkspaceGroupHomeSection] ADD [Del] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWorkspaceGroupHomeSection', N'EditDate') IS NULL ALTER TABLE [dbo].[TblWorkspaceGroupHomeSection] ADD [EditDate] date NULL
IF COL_LENGTH(N'dbo.TblWorkspaceGroupHomeSection', N'EditTime') IS NULL ALTER TABLE [dbo].[TblWorkspaceGroupHomeSection] ADD [EditTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblWorkspaceGroupHomeSection', N'EditUser') IS NULL ALTER TABLE [dbo].[TblWorkspaceGroupHomeSection] ADD [EditUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWorkspaceGroupHomeSection', N'GroupNo') IS NULL ALTER TABLE [dbo].[TblWorkspaceGroupHomeSection] ADD [GroupNo] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWorkspaceGroupHomeSection', N'SaveDate') IS NULL ALTER TABLE [dbo].[TblWorkspaceGroupHomeSection] ADD [SaveDate] date NULL
IF COL_LENGTH(N'dbo.TblWorkspaceGroupHomeSection', N'SaveTime') IS NULL ALTER TABLE [dbo].[TblWorkspaceGroupHomeSection] ADD [SaveTime] time(7) NULL
IF COL_LENGTH(N'dbo.TblWorkspaceGroupHomeSection', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblWorkspaceGroupHomeSection] ADD [SaveUser] bigint NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblWorkspaceGroupHomeSection', N'SectionKey') IS NULL ALTER TABLE [dbo].[TblWorkspaceGroupHomeSection] ADD [SectionKey] nvarchar(250) NULL

--[TblFatoraPayNo]
IF OBJECT_ID(N'dbo.TblFatoraPayNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraPayNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraPayNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraPayNo] ADD [SaveUser] bigint NULL

--[TblFatoraShraNo]
IF OBJECT_ID(N'dbo.TblFatoraShraNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraShraNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraShraNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraShraNo] ADD [SaveUser] bigint NULL

--[TblFatoraReturnPayNo]
IF OBJECT_ID(N'dbo.TblFatoraReturnPayNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraReturnPayNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraReturnPayNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraReturnPayNo] ADD [SaveUser] bigint NULL

--[TblFatoraReturnShraNo]
IF OBJECT_ID(N'dbo.TblFatoraReturnShraNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraReturnShraNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraReturnShraNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraReturnShraNo] ADD [SaveUser] bigint NULL

--[TblFatoraTempPayNo]
IF OBJECT_ID(N'dbo.TblFatoraTempPayNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraTempPayNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraTempPayNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraTempPayNo] ADD [SaveUser] bigint NULL

--[TblFatoraFirstNo]
IF OBJECT_ID(N'dbo.TblFatoraFirstNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraFirstNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraFirstNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraFirstNo] ADD [SaveUser] bigint NULL

--[TblFatoraJardNo]
IF OBJECT_ID(N'dbo.TblFatoraJardNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraJardNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraJardNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraJardNo] ADD [SaveUser] bigint NULL

--[TblFatoraStoreNo]
IF OBJECT_ID(N'dbo.TblFatoraStoreNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraStoreNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraStoreNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraStoreNo] ADD [SaveUser] bigint NULL

--[TblFatoraTempShraNo]
IF OBJECT_ID(N'dbo.TblFatoraTempShraNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraTempShraNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraTempShraNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraTempShraNo] ADD [SaveUser] bigint NULL

--[TblFatoraEntajNo]
IF OBJECT_ID(N'dbo.TblFatoraEntajNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraEntajNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraEntajNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraEntajNo] ADD [SaveUser] bigint NULL

--[TblFatoraSarfNo]
IF OBJECT_ID(N'dbo.TblFatoraSarfNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraSarfNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraSarfNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraSarfNo] ADD [SaveUser] bigint NULL

--[TblFatoraEstelamNo]
IF OBJECT_ID(N'dbo.TblFatoraEstelamNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraEstelamNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraEstelamNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraEstelamNo] ADD [SaveUser] bigint NULL

--[TblFatoraGarmetraPayNo]
IF OBJECT_ID(N'dbo.TblFatoraGarmetraPayNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraGarmetraPayNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraGarmetraPayNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraGarmetraPayNo] ADD [SaveUser] bigint NULL

--[TblFatoraGarmetraShraNo]
IF OBJECT_ID(N'dbo.TblFatoraGarmetraShraNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraGarmetraShraNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraGarmetraShraNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraGarmetraShraNo] ADD [SaveUser] bigint NULL

--[TblFatoraJardMemoNo]
IF OBJECT_ID(N'dbo.TblFatoraJardMemoNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraJardMemoNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraJardMemoNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraJardMemoNo] ADD [SaveUser] bigint NULL

--[TblFatoraRfqNo]
IF OBJECT_ID(N'dbo.TblFatoraRfqNo', N'U') IS NULL CREATE TABLE [dbo].[TblFatoraRfqNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFatoraRfqNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFatoraRfqNo] ADD [SaveUser] bigint NULL

--[TblKhedmaNo]
IF OBJECT_ID(N'dbo.TblKhedmaNo', N'U') IS NULL CREATE TABLE [dbo].[TblKhedmaNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblKhedmaNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblKhedmaNo] ADD [SaveUser] bigint NULL

--[TblEsalQabdNo]
IF OBJECT_ID(N'dbo.TblEsalQabdNo', N'U') IS NULL CREATE TABLE [dbo].[TblEsalQabdNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblEsalQabdNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblEsalQabdNo] ADD [SaveUser] bigint NULL

--[TblEsalSarfNo]
IF OBJECT_ID(N'dbo.TblEsalSarfNo', N'U') IS NULL CREATE TABLE [dbo].[TblEsalSarfNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblEsalSarfNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblEsalSarfNo] ADD [SaveUser] bigint NULL

--[TblEsalTahweelNo]
IF OBJECT_ID(N'dbo.TblEsalTahweelNo', N'U') IS NULL CREATE TABLE [dbo].[TblEsalTahweelNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblEsalTahweelNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblEsalTahweelNo] ADD [SaveUser] bigint NULL

--[TblCurrencyEsalShraNo]
IF OBJECT_ID(N'dbo.TblCurrencyEsalShraNo', N'U') IS NULL CREATE TABLE [dbo].[TblCurrencyEsalShraNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblCurrencyEsalShraNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalShraNo] ADD [SaveUser] bigint NULL

--[TblCurrencyEsalPayNo]
IF OBJECT_ID(N'dbo.TblCurrencyEsalPayNo', N'U') IS NULL CREATE TABLE [dbo].[TblCurrencyEsalPayNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblCurrencyEsalPayNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblCurrencyEsalPayNo] ADD [SaveUser] bigint NULL

--[TblEsalHajezNo]
IF OBJECT_ID(N'dbo.TblEsalHajezNo', N'U') IS NULL CREATE TABLE [dbo].[TblEsalHajezNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblEsalHajezNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblEsalHajezNo] ADD [SaveUser] bigint NULL

--[TblQaidMalyNo]
IF OBJECT_ID(N'dbo.TblQaidMalyNo', N'U') IS NULL CREATE TABLE [dbo].[TblQaidMalyNo] (
    [QaidMalyID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblQaidMalyNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblQaidMalyNo] ADD [SaveUser] bigint NULL

--[TblFinancialTxnNo]
IF OBJECT_ID(N'dbo.TblFinancialTxnNo', N'U') IS NULL CREATE TABLE [dbo].[TblFinancialTxnNo] (
    [FinancialTxnID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblFinancialTxnNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblFinancialTxnNo] ADD [SaveUser] bigint NULL

--[TblTalabyaNo]
IF OBJECT_ID(N'dbo.TblTalabyaNo', N'U') IS NULL CREATE TABLE [dbo].[TblTalabyaNo] (
    [TalabyaID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblTalabyaNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblTalabyaNo] ADD [SaveUser] bigint NULL

--[TblGarmetraAmalNo]
IF OBJECT_ID(N'dbo.TblGarmetraAmalNo', N'U') IS NULL CREATE TABLE [dbo].[TblGarmetraAmalNo] (
    [GarmetraAmalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL)
IF COL_LENGTH(N'dbo.TblGarmetraAmalNo', N'SaveUser') IS NULL ALTER TABLE [dbo].[TblGarmetraAmalNo] ADD [SaveUser] bigint NULL

--[TblItemGroupAndSheet]
-- The old item-group bootstrap stood here; the reader leaves this block out, and the item master migration
-- that runs after this script builds the item categories.

--[TblSecurity]
IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NULL CREATE TABLE [dbo].[TblSecurity] (
    [GroupNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AllowApproveFinancialStatements] bit NULL DEFAULT 0,
    [AllowChangeCardKhazena] bit NULL DEFAULT 0,
    [AllowChangeEsalKhazena] bit NULL DEFAULT 0,
    [AllowCheckIn] bit NULL DEFAULT 0,
    [AllowCheckOut] bit NULL DEFAULT 0,
    [AllowCreateFromOrder] bit NULL DEFAULT 0,
    [AllowFatoraAjel] bit NULL DEFAULT 0,
    [AllowFatoraNaqdy] bit NULL DEFAULT 0,
    [AllowFinancialTxnApprove] bit NULL DEFAULT 0,
    [AllowFiscalYearRollover] bit NULL DEFAULT 0,
    [AllowFiscalYearZeroOnly] bit NULL DEFAULT 0,
    [AllowLockDocument] bit NULL DEFAULT 0,
    [AllowOrderApproveLarge] bit NULL DEFAULT 0,
    [AllowOrderClose] bit NULL DEFAULT 0,
    [AllowOrderConfirm] bit NULL DEFAULT 0,
    [AllowOrderOverdeliver] bit NULL DEFAULT 0,
    [AllowOrderPrice] bit NULL DEFAULT 0,
    [AllowOrderReopen] bit NULL DEFAULT 0,
    [AllowPermitFromOrder] bit NULL DEFAULT 0,
    [AllowPermitOverdeliver] bit NULL DEFAULT 0,
    [AllowPermitPrices] bit NULL DEFAULT 0,
    [AllowPostPriorYearAdjustment] bit NULL DEFAULT 0,
    [AllowPrepareFinancialStatements] bit NULL DEFAULT 0,
    [AllowPrintFatora] int NULL DEFAULT 0,
    [AllowPrintTalabya] int NULL DEFAULT 0,
    [AllowPurchaseVarianceAccept] bit NULL DEFAULT 0,
    [AllowReopenFiscalYear] bit NULL DEFAULT 0,
    [AllowSameDatabaseClose] bit NULL DEFAULT 0,
    [AllowSkipTreeNature] bit NULL DEFAULT 0,
    [AllowSplitSubPack] bit NULL DEFAULT 0,
    [AllowTelegramFreeSql] bit NULL DEFAULT 0,
    [AllowWebSyncManage] bit NULL DEFAULT 0,
    [BarAccountTransactions] bit NULL DEFAULT 0,
    [BarAllowConfirmGarmetraAmal] bit NULL DEFAULT 0,
    [BarArchiveCenter] bit NULL DEFAULT 0,
    [BarBackups] bit NULL DEFAULT 0,
    [BarBank] bit NULL DEFAULT 0,
    [BarBioTime] bit NULL DEFAULT 0,
    [BarBranch] bit NULL DEFAULT 0,
    [BarBranchReports] bit NULL DEFAULT 0,
    [BarChangeDocumentClassification] bit NULL DEFAULT 0,
    [BarConfidentialDocuments] bit NULL DEFAULT 0,
    [BarCRM] bit NULL DEFAULT 0,
    [BarCurrencyEsalPay] bit NULL DEFAULT 0,
    [BarCurrencyEsalShra] bit NULL DEFAULT 0,
    [BarCurrencySarf] bit NULL DEFAULT 0,
    [BarCustomer] bit NULL DEFAULT 0,
    [BarCustomerGroup] bit NULL DEFAULT 0,
    [BarEmployee] bit NULL DEFAULT 0,
    [BarEsalHaraka] bit NULL DEFAULT 0,
    [BarEsalQabd] bit NULL DEFAULT 0,
    [BarEsalSarf] bit NULL DEFAULT 0,
    [BarEsalTahweel] bit NULL DEFAULT 0,
    [BarFatoraAndHajez] bit NULL DEFAULT 0,
    [BarFatoraEntaj] bit NULL DEFAULT 0,
    [BarFatoraEstelam] bit NULL DEFAULT 0,
    [BarFatoraFirst] bit NULL DEFAULT 0,
    [BarFatoraGarmetraPayNo] bit NULL DEFAULT 0,
    [BarFatoraGarmetraShraNo] bit NULL DEFAULT 0,
    [BarFatoraHajez] bit NULL DEFAULT 0,
    [BarFatoraHaraka] bit NULL DEFAULT 0,
    [BarFatoraPay] bit NULL DEFAULT 0,
    [BarFatoraReturnPay] bit NULL DEFAULT 0,
    [BarFatoraReturnShra] bit NULL DEFAULT 0,
    [BarFatoraSarf] bit NULL DEFAULT 0,
    [BarFatoraShra] bit NULL DEFAULT 0,
    [BarFatoraStore] bit NULL DEFAULT 0,
    [BarFatoraTempPay] bit NULL DEFAULT 0,
    [BarFatoraTempShra] bit NULL DEFAULT 0,
    [BarFinalReport] bit NULL DEFAULT 0,
    [BarFinancialStatements] bit NULL DEFAULT 0,
    [BarFinancialTxn] bit NULL DEFAULT 0,
    [BarFixedAssetCard] bit NULL DEFAULT 0,
    [BarFixedAssetCenter] bit NULL DEFAULT 0,
    [BarFixedAssetDepreciation] bit NULL DEFAULT 0,
    [BarFixedAssetDisposal] bit NULL DEFAULT 0,
    [BarFixedAssetInventoryTransfer] bit NULL DEFAULT 0,
    [BarFixedAssetMovement] bit NULL DEFAULT 0,
    [BarFixedAssetMovementDelete] bit NULL DEFAULT 0,
    [BarFixedAssetReports] bit NULL DEFAULT 0,
    [BarFixedAssetTypes] bit NULL DEFAULT 0,
    [BarGarmetraAmal] bit NULL DEFAULT 0,
    [BarGarmetraAmalHaraka] bit NULL DEFAULT 0,
    [BarHospitalAdmissionBoard] bit NULL DEFAULT 0,
    [BarHospitalAmalya] bit NULL DEFAULT 0,
    [BarHospitalAmalyaHaraka] bit NULL DEFAULT 0,
    [BarHospitalCompany] bit NULL DEFAULT 0,
    [BarHospitalCompanyHaraka] bit NULL DEFAULT 0,
    [BarHospitalCompanyNisba] bit NULL DEFAULT 0,
    [BarHospitalDoctor] bit NULL DEFAULT 0,
    [BarHospitalDoctorCard] bit NULL DEFAULT 0,
    [BarHospitalDoctorEiada] bit NULL DEFAULT 0,
    [BarHospitalDoctorHaraka] bit NULL DEFAULT 0,
    [BarHospitalDoctorItemNisba] bit NULL DEFAULT 0,
    [BarHospitalDoctorNisba] bit NULL DEFAULT 0,
    [BarHospitalDoctorReport] bit NULL DEFAULT 0,
    [BarHospitalEiada] bit NULL DEFAULT 0,
    [BarHospitalEiadaHaraka] bit NULL DEFAULT 0,
    [BarHospitalEsalSick] bit NULL DEFAULT 0,
    [BarHospitalEsteqbalHaraka] bit NULL DEFAULT 0,
    [BarHospitalFileEnter] bit NULL DEFAULT 0,
    [BarHospitalItem] bit NULL DEFAULT 0,
    [BarHospitalKhedma] bit NULL DEFAULT 0,
    [BarHospitalKhedmaHaraka] bit NULL DEFAULT 0,
    [BarHospitalLabDevice] bit NULL DEFAULT 0,
    [BarHospitalLabNormal] bit NULL DEFAULT 0,
    [BarHospitalLabResult] bit NULL DEFAULT 0,
    [BarHospitalNursing] bit NULL DEFAULT 0,
    [BarHospitalOperationSchedule] bit NULL DEFAULT 0,
    [BarHospitalOperationScheduleEdit] bit NULL DEFAULT 0,
    [BarHospitalPriceNisba] bit NULL DEFAULT 0,
    [BarHospitalRooms] bit NULL DEFAULT 0,
    [BarHospitalSick] bit NULL DEFAULT 0,
    [BarHospitalTreeHaraka] bit NULL DEFAULT 0,
    [BarInfo] bit NULL DEFAULT 0,
    [BarItem] bit NULL DEFAULT 0,
    [BarItemHaraka] bit NULL DEFAULT 0,
    [BarItemJard] bit NULL DEFAULT 0,
    [BarItemJardMemo] bit NULL DEFAULT 0,
    [BarItemJardValueCorrection] bit NULL DEFAULT 0,
    [BarItemMelsavel] bit NULL DEFAULT 0,
    [BarKhazena] bit NULL DEFAULT 0,
    [BarMakhzonHaraka] bit NULL DEFAULT 0,
    [BarMandob] bit NULL DEFAULT 0,
    [BarMasrof] bit NULL DEFAULT 0,
    [BarMezanAlmoraja] bit NULL DEFAULT 0,
    [BarMojmalDakhl] bit NULL DEFAULT 0,
    [BarOtherDaen] bit NULL DEFAULT 0,
    [BarOtherMaden] bit NULL DEFAULT 0,
    [BarParty] bit NULL DEFAULT 0,
    [BarPayrollRun] bit NULL DEFAULT 0,
    [BarProject] bit NULL DEFAULT 0,
    [BarProjectAllocation] bit NULL DEFAULT 0,
    [BarProjectHaraka] bit NULL DEFAULT 0,
    [BarProjectVariance] bit NULL DEFAULT 0,
    [BarPurchaseAnalysis] bit NULL DEFAULT 0,
    [BarQaidHaraka] bit NULL DEFAULT 0,
    [BarQaidMaly] bit NULL DEFAULT 0,
    [BarQaidTaswya] bit NULL DEFAULT 0,
    [BarQaidTaswyaCard] bit NULL DEFAULT 0,
    [BarRoom] bit NULL DEFAULT 0,
    [BarRoomHaraka] bit NULL DEFAULT 0,
    [BarSecurity] bit NULL DEFAULT 0,
    [BarSendSMS] bit NULL DEFAULT 0,
    [BarSetting] bit NULL DEFAULT 0,
    [BarSheet] bit NULL DEFAULT 0,
    [BarShiftAnalysis] bit NULL DEFAULT 0,
    [BarShiftArchive] bit NULL DEFAULT 0,
    [BarShiftClose] bit NULL DEFAULT 0,
    [BarShiftJoin] bit NULL DEFAULT 0,
    [BarShiftOpen] bit NULL DEFAULT 0,
    [BarShiftUnlock] bit NULL DEFAULT 0,
    [BarShiftUsers] bit NULL DEFAULT 0,
    [BarSilaAi] bit NULL DEFAULT 0,
    [BarSilaTelegramBot] bit NULL DEFAULT 0,
    [BarSubLedger] bit NULL DEFAULT 0,
    [BarSubLedgerParties] bit NULL DEFAULT 0,
    [BarSubLedgerSetup] bit NULL DEFAULT 0,
    [BarSupplier] bit NULL DEFAULT 0,
    [BarSupplierPerformance] bit NULL DEFAULT 0,
    [BarSupplierPriceList] bit NULL DEFAULT 0,
    [BarTarkeba] bit NULL DEFAULT 0,
    [BarTopSecretDocuments] bit NULL DEFAULT 0,
    [BarTree] bit NULL DEFAULT 0,
    [BarTreeCost] bit NULL DEFAULT 0,
    [BarTreeHaraka] bit NULL DEFAULT 0,
    [BarTreeHarakaKhazena] bit NULL DEFAULT 0,
    [BarTreeMelsavel] bit NULL DEFAULT 0,
    [BarTreeMelsavel_Madenon] bit NULL DEFAULT 0,
    [BarTreeMelsavel_Supplier] bit NULL DEFAULT 0,
    [BarTreeStatic] bit NULL DEFAULT 0,
    [BarUserHistory] bit NULL DEFAULT 0,
    [BarVelratoAi] bit NULL DEFAULT 0,
    [BarWebSyncCenter] bit NULL DEFAULT 0,
    [BarWelvezoDriver] bit NULL DEFAULT 0,
    [BarWelvezoEsalHajez] bit NULL DEFAULT 0,
    [BarWelvezoNaqlList] bit NULL DEFAULT 0,
    [BarWhatsApp] bit NULL DEFAULT 0,
    [CanFatoraPayDon] bit NULL DEFAULT 0,
    [CanFatoraShraDon] bit NULL DEFAULT 0,
    [ChangeBranch] bit NULL DEFAULT 0,
    [ChangeProject] bit NULL DEFAULT 0,
    [ChangeSarPay] bit NULL DEFAULT 0,
    [ChangeStore] bit NULL DEFAULT 0,
    [ChangeTreeCost] bit NULL DEFAULT 0,
    [ChArchiveAddendum] bit NULL DEFAULT 0,
    [ChArchiveComment] bit NULL DEFAULT 0,
    [ChArchiveEdit] bit NULL DEFAULT 0,
    [ChArchiveGeneralManage] bit NULL DEFAULT 0,
    [ChArchiveModerate] bit NULL DEFAULT 0,
    [ChDeleteFat] bit NULL DEFAULT 0,
    [ChDeleteHaraka] bit NULL DEFAULT 0,
    [ChDeleteSick] bit NULL DEFAULT 0,
    [ChEditAlamalyat] bit NULL DEFAULT 0,
    [ChEditFat] bit NULL DEFAULT 0,
    [ChEditHaraka] bit NULL DEFAULT 0,
    [ChEditSick] bit NULL DEFAULT 0,
    [ChPrintComEsal] bit NULL DEFAULT 0,
    [ChRemoveFatoraItem] bit NULL DEFAULT 0,
    [ChStoreImages] bit NULL DEFAULT 0,
    [ChStoreOrders] bit NULL DEFAULT 0,
    [ChStorePrices] bit NULL DEFAULT 0,
    [ChStorePublish] bit NULL DEFAULT 0,
    [ChStoreSettings] bit NULL DEFAULT 0,
    [CurrAlkhasmNisba] nvarchar(250) NULL,
    [FatoraType] int NULL DEFAULT 0,
    [GroupName] nvarchar(250) NULL,
    [HideFatoraDetails] bit NULL DEFAULT 0,
    [RibbonPage_GarmetraAmal] bit NULL DEFAULT 0,
    [RibbonPageAlEsalat] bit NULL DEFAULT 0,
    [RibbonPageAlmakhzon] bit NULL DEFAULT 0,
    [RibbonPageCards] bit NULL DEFAULT 0,
    [RibbonPageFatora] bit NULL DEFAULT 0,
    [RibbonPageFixedAssets] bit NULL DEFAULT 0,
    [RibbonPageGarmetraAmal] bit NULL DEFAULT 0,
    [RibbonPageGroup_Curr] bit NULL DEFAULT 0,
    [RibbonPageGroup_Customer] bit NULL DEFAULT 0,
    [RibbonPageGroup_Esal] bit NULL DEFAULT 0,
    [RibbonPageGroup_EsalReports] bit NULL DEFAULT 0,
    [RibbonPageGroup_Factory] bit NULL DEFAULT 0,
    [RibbonPageGroup_FixedAssetCards] bit NULL DEFAULT 0,
    [RibbonPageGroup_FixedAssetOperations] bit NULL DEFAULT 0,
    [RibbonPageGroup_FixedAssetReports] bit NULL DEFAULT 0,
    [RibbonPageGroup_GarmetraAmal] bit NULL DEFAULT 0,
    [RibbonPageGroup_Hajez] bit NULL DEFAULT 0,
    [RibbonPageGroup_Haraka] bit NULL DEFAULT 0,
    [RibbonPageGroup_Hesabat] bit NULL DEFAULT 0,
    [RibbonPageGroup_HesabatReport] bit NULL DEFAULT 0,
    [RibbonPageGroup_HosbitalCards] bit NULL DEFAULT 0,
    [RibbonPageGroup_HospitalClinics] bit NULL DEFAULT 0,
    [RibbonPageGroup_HospitalClinicsReport] bit NULL DEFAULT 0,
    [RibbonPageGroup_HospitalInpatient] bit NULL DEFAULT 0,
    [RibbonPageGroup_HospitalInpatientReport] bit NULL DEFAULT 0,
    [RibbonPageGroup_HospitalReport] bit NULL DEFAULT 0,
    [RibbonPageGroup_Makhzon] bit NULL DEFAULT 0,
    [RibbonPageGroup_MakhzonFatora] bit NULL DEFAULT 0,
    [RibbonPageGroup_MakhzonReports] bit NULL DEFAULT 0,
    [RibbonPageGroup_Pay] bit NULL DEFAULT 0,
    [RibbonPageGroup_Payroll] bit NULL DEFAULT 0,
    [RibbonPageGroup_Rooms] bit NULL DEFAULT 0,
    [RibbonPageGroup_Security] bit NULL DEFAULT 0,
    [RibbonPageGroup_Setting] bit NULL DEFAULT 0,
    [RibbonPageGroup_ShiftAccounting] bit NULL DEFAULT 0,
    [RibbonPageGroup_ShiftSetting] bit NULL DEFAULT 0,
    [RibbonPageGroup_Shra] bit NULL DEFAULT 0,
    [RibbonPageGroup_TreeCards] bit NULL DEFAULT 0,
    [RibbonPageGroup_Welvezo] bit NULL DEFAULT 0,
    [RibbonPageGroup_ÚStore] bit NULL DEFAULT 0,
    [RibbonPageHesaba] bit NULL DEFAULT 0,
    [RibbonPageHesabat] bit NULL DEFAULT 0,
    [RibbonPageHospitalCard] bit NULL DEFAULT 0,
    [RibbonPageHospitalHaraka] bit NULL DEFAULT 0,
    [RibbonPagePayroll] bit NULL DEFAULT 0,
    [RibbonPageRoom] bit NULL DEFAULT 0,
    [RibbonPageSecurity] bit NULL DEFAULT 0,
    [RibbonPageSetting] bit NULL DEFAULT 0,
    [ShowAllBranches] bit NULL DEFAULT 0,
    [ShowAllDocument] bit NULL DEFAULT 0,
    [ShowAllTree] bit NULL DEFAULT 0,
    [ShowHideProject] bit NULL DEFAULT 0,
    [ShowHideTree] bit NULL DEFAULT 0,
    [ShowHideTreeCost] bit NULL DEFAULT 0,
    [ShowMarbleTechnicianWages] bit NULL DEFAULT 0,
    [ShowSarPay] bit NULL DEFAULT 0,
    [ShowUserShortCutButton] bit NULL DEFAULT 0,
    [SkipFatoraGarmetra] bit NULL DEFAULT 0,
    [SkipMaxMelsavel] bit NULL DEFAULT 0,
    [SkipProjectBudget] bit NULL DEFAULT 0,
    [SkipSerialNo] bit NULL DEFAULT 0,
    [SubLedgerPickMode] int NULL DEFAULT 0,
    [SwitchWorkBranch] bit NULL DEFAULT 0,
    [UserSarType] int NULL DEFAULT 0,
    [UserSkipItemMelsavel] bit NULL DEFAULT 0)
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowApproveFinancialStatements') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowApproveFinancialStatements] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowChangeCardKhazena') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowChangeCardKhazena] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowChangeEsalKhazena') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowChangeEsalKhazena] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowCheckIn') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowCheckIn] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowCheckOut') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowCheckOut] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowCreateFromOrder') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowCreateFromOrder] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowFatoraAjel') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowFatoraAjel] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowFatoraNaqdy') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowFatoraNaqdy] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowFinancialTxnApprove') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowFinancialTxnApprove] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowFiscalYearRollover') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowFiscalYearRollover] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowFiscalYearZeroOnly') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowFiscalYearZeroOnly] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowLockDocument') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowLockDocument] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowOrderApproveLarge') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowOrderApproveLarge] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowOrderClose') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowOrderClose] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowOrderConfirm') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowOrderConfirm] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowOrderOverdeliver') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowOrderOverdeliver] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowOrderPrice') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowOrderPrice] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowOrderReopen') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowOrderReopen] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowPermitFromOrder') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowPermitFromOrder] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowPermitOverdeliver') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowPermitOverdeliver] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowPermitPrices') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowPermitPrices] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowPostPriorYearAdjustment') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowPostPriorYearAdjustment] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowPrepareFinancialStatements') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowPrepareFinancialStatements] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowPrintFatora') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowPrintFatora] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowPrintTalabya') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowPrintTalabya] int NULL DEFAULT 0
-- A right or switch that the program compares with 1 was a bit column (read back as True, -1 as a number): it becomes a number.
IF EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSecurity') AND name=N'AllowPrintFatora' AND system_type_id=104) EXEC(N'DECLARE @d nvarchar(400)=(SELECT N''ALTER TABLE [dbo].[TblSecurity] DROP CONSTRAINT ''+QUOTENAME(d.name) FROM sys.default_constraints d JOIN sys.columns c ON c.object_id=d.parent_object_id AND c.column_id=d.parent_column_id WHERE d.parent_object_id=OBJECT_ID(N''dbo.TblSecurity'') AND c.name=N''AllowPrintFatora''); IF @d IS NOT NULL EXEC(@d); ALTER TABLE [dbo].[TblSecurity] ALTER COLUMN [AllowPrintFatora] int NULL; ALTER TABLE [dbo].[TblSecurity] ADD DEFAULT 0 FOR [AllowPrintFatora]')
IF EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSecurity') AND name=N'AllowPrintTalabya' AND system_type_id=104) EXEC(N'DECLARE @d nvarchar(400)=(SELECT N''ALTER TABLE [dbo].[TblSecurity] DROP CONSTRAINT ''+QUOTENAME(d.name) FROM sys.default_constraints d JOIN sys.columns c ON c.object_id=d.parent_object_id AND c.column_id=d.parent_column_id WHERE d.parent_object_id=OBJECT_ID(N''dbo.TblSecurity'') AND c.name=N''AllowPrintTalabya''); IF @d IS NOT NULL EXEC(@d); ALTER TABLE [dbo].[TblSecurity] ALTER COLUMN [AllowPrintTalabya] int NULL; ALTER TABLE [dbo].[TblSecurity] ADD DEFAULT 0 FOR [AllowPrintTalabya]')
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowPurchaseVarianceAccept') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowPurchaseVarianceAccept] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowReopenFiscalYear') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowReopenFiscalYear] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowSameDatabaseClose') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowSameDatabaseClose] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowSkipTreeNature') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowSkipTreeNature] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowSplitSubPack') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowSplitSubPack] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowTelegramFreeSql') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowTelegramFreeSql] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'AllowWebSyncManage') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [AllowWebSyncManage] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarAccountTransactions') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarAccountTransactions] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarAllowConfirmGarmetraAmal') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarAllowConfirmGarmetraAmal] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarArchiveCenter') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarArchiveCenter] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarBackups') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarBackups] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarBank') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarBank] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarBioTime') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarBioTime] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarBranch') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarBranch] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarBranchReports') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarBranchReports] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarChangeDocumentClassification') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarChangeDocumentClassification] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarConfidentialDocuments') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarConfidentialDocuments] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarCRM') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarCRM] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarCurrencyEsalPay') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarCurrencyEsalPay] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarCurrencyEsalShra') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarCurrencyEsalShra] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarCurrencySarf') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarCurrencySarf] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarCustomer') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarCustomer] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarCustomerGroup') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarCustomerGroup] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarEmployee') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarEmployee] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarEsalHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarEsalHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarEsalQabd') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarEsalQabd] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarEsalSarf') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarEsalSarf] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarEsalTahweel') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarEsalTahweel] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraAndHajez') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraAndHajez] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraEntaj') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraEntaj] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraEstelam') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraEstelam] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraFirst') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraFirst] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraGarmetraPayNo') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraGarmetraPayNo] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraGarmetraShraNo') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraGarmetraShraNo] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraHajez') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraHajez] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraPay') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraPay] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraReturnPay') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraReturnPay] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraReturnShra') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraReturnShra] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraSarf') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraSarf] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraShra') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraShra] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraStore') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraStore] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraTempPay') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraTempPay] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFatoraTempShra') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFatoraTempShra] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFinalReport') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFinalReport] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFinancialStatements') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFinancialStatements] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFinancialTxn') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFinancialTxn] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetCard') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFixedAssetCard] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetCenter') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFixedAssetCenter] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetDepreciation') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFixedAssetDepreciation] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetDisposal') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFixedAssetDisposal] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetInventoryTransfer') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFixedAssetInventoryTransfer] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetMovement') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFixedAssetMovement] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetMovementDelete') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFixedAssetMovementDelete] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetReports') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFixedAssetReports] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetTypes') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarFixedAssetTypes] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarGarmetraAmal') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarGarmetraAmal] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarGarmetraAmalHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarGarmetraAmalHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalAdmissionBoard') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalAdmissionBoard] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalAmalya') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalAmalya] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalAmalyaHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalAmalyaHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalCompany') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalCompany] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalCompanyHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalCompanyHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalCompanyNisba') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalCompanyNisba] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalDoctor') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalDoctor] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalDoctorCard') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalDoctorCard] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalDoctorEiada') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalDoctorEiada] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalDoctorHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalDoctorHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalDoctorItemNisba') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalDoctorItemNisba] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalDoctorNisba') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalDoctorNisba] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalDoctorReport') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalDoctorReport] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalEiada') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalEiada] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalEiadaHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalEiadaHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalEsalSick') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalEsalSick] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalEsteqbalHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalEsteqbalHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalFileEnter') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalFileEnter] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalItem') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalItem] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalKhedma') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalKhedma] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalKhedmaHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalKhedmaHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalLabDevice') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalLabDevice] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalLabNormal') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalLabNormal] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalLabResult') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalLabResult] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalNursing') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalNursing] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalOperationSchedule') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalOperationSchedule] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalOperationScheduleEdit') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalOperationScheduleEdit] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalPriceNisba') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalPriceNisba] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalRooms') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalRooms] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalSick') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalSick] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarHospitalTreeHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarHospitalTreeHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarInfo') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarInfo] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarItem') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarItem] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarItemHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarItemHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarItemJard') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarItemJard] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarItemJardMemo') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarItemJardMemo] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarItemJardValueCorrection') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarItemJardValueCorrection] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarItemMelsavel') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarItemMelsavel] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarKhazena') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarKhazena] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarMakhzonHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarMakhzonHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarMandob') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarMandob] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarMasrof') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarMasrof] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarMezanAlmoraja') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarMezanAlmoraja] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarMojmalDakhl') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarMojmalDakhl] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarOtherDaen') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarOtherDaen] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarOtherMaden') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarOtherMaden] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarParty') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarParty] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarPayrollRun') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarPayrollRun] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarProject') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarProject] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarProjectAllocation') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarProjectAllocation] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarProjectHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarProjectHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarProjectVariance') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarProjectVariance] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarPurchaseAnalysis') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarPurchaseAnalysis] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarQaidHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarQaidHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarQaidMaly') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarQaidMaly] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarQaidTaswya') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarQaidTaswya] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarQaidTaswyaCard') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarQaidTaswyaCard] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarRoom') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarRoom] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarRoomHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarRoomHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSecurity') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSecurity] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSendSMS') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSendSMS] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSetting') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSetting] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSheet') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSheet] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarShiftAnalysis') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarShiftAnalysis] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarShiftArchive') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarShiftArchive] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarShiftClose') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarShiftClose] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarShiftJoin') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarShiftJoin] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarShiftOpen') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarShiftOpen] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarShiftUnlock') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarShiftUnlock] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarShiftUsers') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarShiftUsers] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSilaAi') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSilaAi] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSilaTelegramBot') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSilaTelegramBot] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSubLedger') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSubLedger] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSubLedgerParties') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSubLedgerParties] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSubLedgerSetup') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSubLedgerSetup] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSupplier') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSupplier] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSupplierPerformance') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSupplierPerformance] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarSupplierPriceList') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarSupplierPriceList] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarTarkeba') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarTarkeba] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarTopSecretDocuments') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarTopSecretDocuments] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarTree') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarTree] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarTreeCost') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarTreeCost] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarTreeHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarTreeHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarTreeHarakaKhazena') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarTreeHarakaKhazena] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarTreeMelsavel') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarTreeMelsavel] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarTreeMelsavel_Madenon') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarTreeMelsavel_Madenon] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarTreeMelsavel_Supplier') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarTreeMelsavel_Supplier] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarTreeStatic') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarTreeStatic] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarUserHistory') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarUserHistory] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarVelratoAi') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarVelratoAi] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarWebSyncCenter') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarWebSyncCenter] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarWelvezoDriver') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarWelvezoDriver] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarWelvezoEsalHajez') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarWelvezoEsalHajez] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarWelvezoNaqlList') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarWelvezoNaqlList] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'BarWhatsApp') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [BarWhatsApp] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'CanFatoraPayDon') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [CanFatoraPayDon] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'CanFatoraShraDon') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [CanFatoraShraDon] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChangeBranch') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChangeBranch] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChangeProject') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChangeProject] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChangeSarPay') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChangeSarPay] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChangeStore') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChangeStore] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChangeTreeCost') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChangeTreeCost] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChArchiveAddendum') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChArchiveAddendum] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChArchiveComment') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChArchiveComment] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChArchiveEdit') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChArchiveEdit] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChArchiveGeneralManage') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChArchiveGeneralManage] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChArchiveModerate') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChArchiveModerate] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChDeleteFat') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChDeleteFat] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChDeleteHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChDeleteHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChDeleteSick') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChDeleteSick] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChEditAlamalyat') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChEditAlamalyat] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChEditFat') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChEditFat] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChEditHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChEditHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChEditSick') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChEditSick] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChPrintComEsal') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChPrintComEsal] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChRemoveFatoraItem') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChRemoveFatoraItem] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChStoreImages') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChStoreImages] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChStoreOrders') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChStoreOrders] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChStorePrices') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChStorePrices] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChStorePublish') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChStorePublish] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ChStoreSettings') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ChStoreSettings] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'CurrAlkhasmNisba') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [CurrAlkhasmNisba] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSecurity', N'FatoraType') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [FatoraType] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'GroupName') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [GroupName] nvarchar(250) NULL
IF COL_LENGTH(N'dbo.TblSecurity', N'HideFatoraDetails') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [HideFatoraDetails] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPage_GarmetraAmal') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPage_GarmetraAmal] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageAlEsalat') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageAlEsalat] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageAlmakhzon') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageAlmakhzon] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageCards') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageCards] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageFatora') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageFatora] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageFixedAssets') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageFixedAssets] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGarmetraAmal') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGarmetraAmal] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Curr') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Curr] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Customer') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Customer] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Esal') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Esal] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_EsalReports') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_EsalReports] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Factory') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Factory] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_FixedAssetCards') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_FixedAssetCards] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_FixedAssetOperations') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_FixedAssetOperations] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_FixedAssetReports') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_FixedAssetReports] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_GarmetraAmal') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_GarmetraAmal] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Hajez') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Hajez] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Haraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Haraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Hesabat') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Hesabat] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_HesabatReport') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_HesabatReport] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_HosbitalCards') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_HosbitalCards] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_HospitalClinics') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_HospitalClinics] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_HospitalClinicsReport') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_HospitalClinicsReport] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_HospitalInpatient') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_HospitalInpatient] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_HospitalInpatientReport') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_HospitalInpatientReport] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_HospitalReport') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_HospitalReport] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Makhzon') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Makhzon] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_MakhzonFatora') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_MakhzonFatora] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_MakhzonReports') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_MakhzonReports] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Pay') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Pay] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Payroll') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Payroll] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Rooms') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Rooms] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Security') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Security] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Setting') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Setting] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_ShiftAccounting') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_ShiftAccounting] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_ShiftSetting') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_ShiftSetting] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Shra') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Shra] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_TreeCards') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_TreeCards] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_Welvezo') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_Welvezo] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageGroup_ÚStore') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageGroup_ÚStore] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageHesaba') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageHesaba] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageHesabat') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageHesabat] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageHospitalCard') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageHospitalCard] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageHospitalHaraka') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageHospitalHaraka] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPagePayroll') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPagePayroll] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageRoom') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageRoom] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageSecurity') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageSecurity] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageSetting') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [RibbonPageSetting] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ShowAllBranches') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ShowAllBranches] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ShowAllDocument') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ShowAllDocument] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ShowAllTree') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ShowAllTree] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ShowHideProject') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ShowHideProject] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ShowHideTree') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ShowHideTree] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ShowHideTreeCost') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ShowHideTreeCost] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ShowMarbleTechnicianWages') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ShowMarbleTechnicianWages] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ShowSarPay') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ShowSarPay] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'ShowUserShortCutButton') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [ShowUserShortCutButton] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'SkipFatoraGarmetra') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [SkipFatoraGarmetra] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'SkipMaxMelsavel') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [SkipMaxMelsavel] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'SkipProjectBudget') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [SkipProjectBudget] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'SkipSerialNo') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [SkipSerialNo] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'SubLedgerPickMode') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [SubLedgerPickMode] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'SwitchWorkBranch') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [SwitchWorkBranch] bit NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'UserSarType') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [UserSarType] int NULL DEFAULT 0
IF COL_LENGTH(N'dbo.TblSecurity', N'UserSkipItemMelsavel') IS NULL ALTER TABLE [dbo].[TblSecurity] ADD [UserSkipItemMelsavel] bit NULL DEFAULT 0

--[SilaAiSchedule]
IF OBJECT_ID(N'dbo.SilaAiSchedule', N'U') IS NULL CREATE TABLE [dbo].[SilaAiSchedule] (
    [ScheduleID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [UserNo] bigint NOT NULL,
    [Title] nvarchar(200) NOT NULL,
    [Definition] nvarchar(max) NOT NULL,
    [Every] varchar(10) NOT NULL,
    [AtTime] time(0) NOT NULL,
    [WeekDayNo] tinyint NULL,
    [MonthDayNo] tinyint NULL,
    [Enabled] bit NULL,
    [NextRunAt] datetime2(0) NULL,
    [LastRunAt] datetime2(0) NULL,
    [LastResult] nvarchar(400) NULL,
    [SaveUser] bigint NULL,
    [SaveDate] date NULL,
    [SaveTime] time(0) NULL,
    [Del] int NULL,
    [DeleteUser] bigint NULL,
    [DeleteDate] date NULL,
    [DeleteTime] time(0) NULL)

--[ViewTree]
IF OBJECT_ID(N'dbo.ViewTree') IS NULL EXEC(N'CREATE VIEW [dbo].[ViewTree] AS
WITH Chain AS (
    SELECT t.TreeID AS LeafID, t.TreeID AS AncestorID, t.TreeParentID AS NextID, t.TreeLevel AS AncestorLevel, t.TreeName AS AncestorName, 0 AS Steps
    FROM dbo.TblTree t
    UNION ALL
    SELECT c.LeafID, p.TreeID, p.TreeParentID, p.TreeLevel, p.TreeName, c.Steps + 1
    FROM Chain c JOIN dbo.TblTree p ON p.TreeID = c.NextID
    WHERE c.NextID <> 0 AND c.NextID <> c.AncestorID AND c.Steps < 12
)
SELECT t.TreeID, t.TreeParentID, t.TreeNum, t.TreeNumDoted, t.TreeName, t.TreeType, t.TreeLevel, t.TreeGroup, t.HideTree, t.Del,
    MAX(CASE WHEN c.AncestorLevel = 0 THEN c.AncestorID END) AS TreeID_1,
    MAX(CASE WHEN c.AncestorLevel = 1 THEN c.AncestorID END) AS TreeID_2,
    MAX(CASE WHEN c.AncestorLevel = 2 THEN c.AncestorID END) AS TreeID_3,
    MAX(CASE WHEN c.AncestorLevel = 3 THEN c.AncestorID END) AS TreeID_4,
    MAX(CASE WHEN c.AncestorLevel = 4 THEN c.AncestorID END) AS TreeID_5,
    MAX(CASE WHEN c.AncestorLevel = 5 THEN c.AncestorID END) AS TreeID_6,
    MAX(CASE WHEN c.AncestorLevel = 6 THEN c.AncestorID END) AS TreeID_7,
    MAX(CASE WHEN c.AncestorLevel = 7 THEN c.AncestorID END) AS TreeID_8,
    MAX(CASE WHEN c.AncestorLevel = 8 THEN c.AncestorID END) AS TreeID_9,
    MAX(CASE WHEN c.AncestorLevel = 9 THEN c.AncestorID END) AS TreeID_10,
    MAX(CASE WHEN c.AncestorLevel = 0 THEN c.AncestorName END) AS TreeName_1,
    MAX(CASE WHEN c.AncestorLevel = 1 THEN c.AncestorName END) AS TreeName_2,
    MAX(CASE WHEN c.AncestorLevel = 2 THEN c.AncestorName END) AS TreeName_3,
    MAX(CASE WHEN c.AncestorLevel = 3 THEN c.AncestorName END) AS TreeName_4,
    MAX(CASE WHEN c.AncestorLevel = 4 THEN c.AncestorName END) AS TreeName_5,
    MAX(CASE WHEN c.AncestorLevel = 5 THEN c.AncestorName END) AS TreeName_6,
    MAX(CASE WHEN c.AncestorLevel = 6 THEN c.AncestorName END) AS TreeName_7,
    MAX(CASE WHEN c.AncestorLevel = 7 THEN c.AncestorName END) AS TreeName_8,
    MAX(CASE WHEN c.AncestorLevel = 8 THEN c.AncestorName END) AS TreeName_9,
    MAX(CASE WHEN c.AncestorLevel = 9 THEN c.AncestorName END) AS TreeName_10
FROM dbo.TblTree t JOIN Chain c ON c.LeafID = t.TreeID
GROUP BY t.TreeID, t.TreeParentID, t.TreeNum, t.TreeNumDoted, t.TreeName, t.TreeType, t.TreeLevel, t.TreeGroup, t.HideTree, t.Del')

--[ViewFatora]
IF OBJECT_ID(N'dbo.ViewFatora') IS NULL EXEC(N'CREATE VIEW [dbo].[ViewFatora] AS
SELECT f.FatoraID, f.DocumentType, f.DocumentNo, f.DocumentDate, f.TreeID, t.TreeName, f.StoreID, f.CurrID, f.BranchID,
    f.TreeCostID, f.FatoraTotal, f.FatoraAlkhasm, f.FatoraAlsafy, f.FatoraAlmadfo, f.FatoraAlbaqy, f.Del, f.DocumentWait, f.SaveUser,
    h.IDNumber AS LineID, h.ItemID, ISNULL(h.ItemName, i.ItemName) AS ItemName, h.UnitID, h.Kmia AS Quantity, h.Sar AS Price,
    ISNULL(h.Kmia, 0) * ISNULL(h.Sar, 0) AS Total
FROM dbo.TblFatoraHaraka h
JOIN dbo.TblFatora f ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType
LEFT JOIN dbo.TblItem i ON i.ItemID = h.ItemID
LEFT JOIN dbo.TblTree t ON t.TreeID = f.TreeID')

--[ViewAccountCardMembership]
IF OBJECT_ID(N'dbo.ViewAccountCardMembership') IS NULL EXEC(N'CREATE VIEW [dbo].[ViewAccountCardMembership] AS
WITH Chain AS (
    SELECT t.TreeID AS LeafID, t.TreeID AS AncestorID, COALESCE(t.CardParentOverrideID, t.TreeParentID) AS NextID, t.TreeLevel AS AncestorLevel, 0 AS Steps
    FROM dbo.TblTree t
    UNION ALL
    SELECT c.LeafID, p.TreeID, COALESCE(p.CardParentOverrideID, p.TreeParentID), p.TreeLevel, c.Steps + 1
    FROM Chain c JOIN dbo.TblTree p ON p.TreeID = c.NextID
    WHERE c.NextID <> 0 AND c.NextID <> c.AncestorID AND c.Steps < 12
)
SELECT c.LeafID AS TreeID, c.AncestorID AS CardThirdLevelID,
    CASE WHEN EXISTS (SELECT 1 FROM dbo.TblTree ch WHERE COALESCE(ch.CardParentOverrideID, ch.TreeParentID) = c.LeafID) THEN 0 ELSE 1 END AS IsCardLeaf
FROM Chain c
WHERE c.AncestorLevel = 2')

--[vw_AdmissionNo]
IF OBJECT_ID(N'dbo.vw_AdmissionNo') IS NULL EXEC(N'CREATE VIEW [dbo].[vw_AdmissionNo] AS
SELECT e.EnterNo, e.SickNo, s.SickName, s.TreeID,
    ISNULL(CONVERT(nvarchar(20), t.TreeNum) + N''-'' + t.TreeName, N'''') AS TreeNameText,
    e.EnterDate, e.EiadaNo, e.DocNo
FROM dbo.TblEwa e
JOIN dbo.TblSick s ON s.SickNo = e.SickNo
LEFT JOIN dbo.TblTree t ON t.TreeID = s.TreeID
WHERE ISNULL(e.Del, 0) <> 1')

--[sp_GetWaitUsingDrugsByAdmissionNo]
IF OBJECT_ID(N'dbo.sp_GetWaitUsingDrugsByAdmissionNo') IS NULL EXEC(N'CREATE PROCEDURE [dbo].[sp_GetWaitUsingDrugsByAdmissionNo]
    @EnterNo bigint
AS
BEGIN
    SET NOCOUNT ON;
    SELECT v.PrescriptionID, v.PresLineKey, v.PresItemID,
        ISNULL(it.ItemName, ISNULL(v.MedicationName, N'''')) AS ItemName,
        ISNULL(it.ItemName, ISNULL(v.MedicationName, N'''')) AS EwaaItemName,
        ISNULL(v.PresQuantity, 0) AS PresQuantity,
        ISNULL(v.PresQuantity, 0) AS EwaaQty,
        LTRIM(RTRIM(ISNULL(v.Dose, N'''') + N'' '' + ISNULL(v.Frquency, N''''))) AS EwaaDose,
        v.PrescriptionID AS EwaaPresNo,
        CONVERT(nvarchar(10), p.SaveDate, 23) AS EwaaPresDate,
        it.DefultItemBarcode
    FROM dbo.TblMedicalPrescription p
    JOIN dbo.TblPresVisit v ON v.PrescriptionID = p.PrescriptionID
    LEFT JOIN dbo.TblItem it ON it.ItemID = v.PresItemID
    WHERE p.EnterNo = @EnterNo
        AND ISNULL(p.Del, 0) <> 1 AND ISNULL(v.Del, 0) = 0
        AND ISNULL(v.PresItemID, 0) > 0
        AND v.PresLineKey IS NOT NULL
        AND NOT EXISTS (SELECT 1 FROM dbo.TblMedicalPrescriptionDispense d
                        JOIN dbo.TblFatora f ON f.FatoraID = d.FatoraID AND f.DocumentType = d.DocumentType
                        WHERE d.PrescriptionID = v.PrescriptionID AND d.PresLineKey = v.PresLineKey
                            AND ISNULL(d.Del, 0) <> 1 AND ISNULL(f.Del, 0) <> 1)
    ORDER BY p.PrescriptionID DESC, v.IDNumber;
END')

--[UX_TblVelratoServiceJob_Active]
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_TblVelratoServiceJob_Active' AND object_id = OBJECT_ID(N'dbo.TblVelratoServiceJob'))
EXEC(N'IF NOT EXISTS (SELECT 1 FROM dbo.TblVelratoServiceJob WHERE State IN (''pending'', ''running'') AND Del = 0 GROUP BY Kind, ScopeKey HAVING COUNT(*) > 1) CREATE UNIQUE INDEX UX_TblVelratoServiceJob_Active ON dbo.TblVelratoServiceJob (Kind, ScopeKey) WHERE State IN (''pending'', ''running'') AND Del = 0')

--[UX_TblKhedma_RoomChargeEnterNo]
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_TblKhedma_RoomChargeEnterNo' AND object_id = OBJECT_ID(N'dbo.TblKhedma'))
EXEC(N'IF NOT EXISTS (SELECT 1 FROM dbo.TblKhedma WHERE RoomChargeEnterNo IS NOT NULL GROUP BY RoomChargeEnterNo HAVING COUNT(*) > 1) CREATE UNIQUE INDEX UX_TblKhedma_RoomChargeEnterNo ON dbo.TblKhedma (RoomChargeEnterNo) WHERE RoomChargeEnterNo IS NOT NULL')
