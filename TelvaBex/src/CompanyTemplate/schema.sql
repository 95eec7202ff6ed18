-- The company database's own tables, views and procedures, as a new company gets them (SilaCompanyTemplate.CreateSchema).
-- Batches are split on GO lines and run in one transaction. Tables that the program creates itself when it first needs
-- them (IF OBJECT_ID(...) IS NULL CREATE TABLE ...) are left to it. Columns are nullable; flags and amounts default to 0.

CREATE TABLE [dbo].[TblAccountTransaction] (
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
    [UserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblAccountTxnCategory] (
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
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblAlamalyat] (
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
    [UserName] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblAlamalyatHaraka] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AmalyaNo] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DocAlqema] decimal(18,3) NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [DocType] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblAlqesm] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AlqesmName] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblArchiveFileMetadata] (
    [Description] nvarchar(max) NULL,
    [EditedAt] datetime NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [FileID] bigint NULL DEFAULT 0,
    [NormalizedText] nvarchar(max) NULL,
    [StorageKind] bigint NULL DEFAULT 0,
    [Title] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblArchiveGeneralEvent] (
    [Action] char(1) NULL,
    [Description] nvarchar(max) NULL,
    [FileID] bigint NULL DEFAULT 0,
    [FolderID] bigint NULL DEFAULT 0,
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblArchiveIndexJob] (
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
    [UpdatedAt] datetime2(7) NULL
)
GO

CREATE TABLE [dbo].[TblArchiveSearchPart] (
    [PartID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Confidence] nvarchar(250) NULL,
    [IsOcr] bit NULL DEFAULT 0,
    [JobID] bigint NULL DEFAULT 0,
    [Location] nvarchar(250) NULL,
    [OriginalText] nvarchar(max) NULL,
    [Position] nvarchar(250) NULL,
    [SearchText] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[TblBarcode] (
    [BarcodeID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Alard] decimal(18,3) NULL DEFAULT 0,
    [Alertefa] decimal(18,3) NULL DEFAULT 0,
    [Alhozma] nvarchar(250) NULL,
    [Altol] decimal(18,3) NULL DEFAULT 0,
    [BarcodeSale] decimal(18,3) NULL DEFAULT 0,
    [BarcodeUnitID] bigint NULL DEFAULT 0,
    [ItemBarcode] nvarchar(250) NULL,
    [ItemID] bigint NULL DEFAULT 0,
    [SubPackCode] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblBarcodeCreator] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Barcode] nvarchar(250) NULL,
    [ChHideSar] bit NULL DEFAULT 0,
    [Text1] nvarchar(max) NULL,
    [Text2] nvarchar(max) NULL,
    [Titel] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblBranch] (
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
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblBranchMigrationRow] (
    [RunID] bigint NULL,
    [TableCode] int NULL,
    [RowKey] bigint NULL,
    [BranchID] bigint NULL
)
GO

CREATE TABLE [dbo].[TblBranchMigrationRun] (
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
    [UndoneUser] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblClinicalRecordRevision] (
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
    [SnapshotJson] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[TblCompany] (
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
    [MandobMobile] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblCurrency] (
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
    [Sheet_EsalCurrID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblCurrencyEsalCharge] (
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
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblCustomerGroup] (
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
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblCustomerGroupTree] (
    [CustomerGroupID] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblDocEiada] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [DocNo] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [IDNumber] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblDoctor] (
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
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [Takhasos] nvarchar(250) NULL,
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblDoctorEncounter] (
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
    [VersionNo] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblDoctorEncounterAudit] (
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
    [UserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblDoctorEncounterDiagnosis] (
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
    [VerificationStatus] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblDoctorEncounterFieldValue] (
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
    [ValueType] nvarchar(50) NULL
)
GO

CREATE TABLE [dbo].[TblDocType] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DocType] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblDocumentLink] (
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
    [TargetLineID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblDocumentType] (
    [DocumentType] bigint NULL DEFAULT 0,
    [DocumentTypeName] nvarchar(250) NULL,
    [TblNoName] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblEiada] (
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
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblEiadaType] (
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
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblEsal] (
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
    [WelvezoReturnQaidID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblEsalAndFatora] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [EsalDocumentType] bigint NULL DEFAULT 0,
    [EsalID] bigint NULL DEFAULT 0,
    [FatoraDocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblEwa] (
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
    [SickNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblFatora] (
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
    [FatoraGarmetraPayShraType] nvarchar(250) NULL,
    [FatoraGridNote] nvarchar(max) NULL,
    [FatoraID] bigint NULL DEFAULT 0,
    [FatoraNote] nvarchar(max) NULL,
    [FatoraPayShraID] bigint NULL DEFAULT 0,
    [FatoraPayShraType] nvarchar(250) NULL,
    [FatoraPrinted] int NULL DEFAULT 0,
    [FatoraSarType] bigint NULL DEFAULT 0,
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
    [ShippingAdress] nvarchar(max) NULL,
    [ShippingComID] bigint NULL DEFAULT 0,
    [ShippingCustomerMobile] nvarchar(max) NULL,
    [ShippingCustomerName] nvarchar(max) NULL,
    [ShippingItemDetails] nvarchar(max) NULL,
    [ShippingKmia] nvarchar(100) NULL,
    [ShippingNote] nvarchar(max) NULL,
    [ShippingRajaa] nvarchar(100) NULL,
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
    [VarianceAwaiting] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblFatoraCostSource] (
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
    [SourceTreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblFatoraExpense] (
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
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblFatoraHaraka] (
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
    [WorkspaceMovement] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblFatoraNisba] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraHarakaID] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [ItemNisbaID] bigint NULL DEFAULT 0,
    [NisbaNote] nvarchar(max) NULL,
    [NisbaQema] nvarchar(250) NULL,
    [OldID] bigint NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblFatoraOrderPath] (
    [OrderPathID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CurrentStatus] tinyint NULL,
    [LastChangedAt] datetime2(7) NULL,
    [LastChangedByUserNo] bigint NULL,
    [LastChangedByUserName] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblFatoraOrderPathHistory] (
    [HistoryID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [OrderPathID] bigint NOT NULL,
    [PreviousStatus] tinyint NULL,
    [NewStatus] tinyint NOT NULL,
    [ChangedAt] datetime2(7) NOT NULL DEFAULT SYSDATETIME(),
    [ChangedByUserNo] bigint NOT NULL,
    [ChangedByUserName] nvarchar(250) NOT NULL
)
GO

CREATE TABLE [dbo].[TblFinancialTxn] (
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
    [SaveToken] uniqueidentifier NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [ShiftID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblFingerPrint] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblGarmetraAmal] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AltahmelQema] decimal(18,3) NULL DEFAULT 0,
    [AmarAmalWasf] nvarchar(max) NULL,
    [AsasAltahmel] bigint NULL DEFAULT 0,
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
    [GarmetraAmalDateStart] datetime NULL,
    [GarmetraAmalID] bigint NULL DEFAULT 0,
    [GarmetraAmalName] nvarchar(250) NULL,
    [GarmetraAmalState] bigint NULL DEFAULT 0,
    [GarmetraAmalTahmelValue] decimal(18,3) NULL DEFAULT 0,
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
    [UnitID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblGarmetraAmalAndTree] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AmalNote] nvarchar(max) NULL,
    [AmalQema] decimal(18,3) NULL DEFAULT 0,
    [AmalTreeID] bigint NULL DEFAULT 0,
    [GarmetraAmalID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblGeneralArchiveAcl] (
    [FolderID] bigint NULL DEFAULT 0,
    [GroupNo] bigint NULL DEFAULT 0,
    [Rights] int NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblGeneralArchiveFile] (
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
    [DeleteTime] time NULL
)
GO

CREATE TABLE [dbo].[TblGeneralArchiveFolder] (
    [FolderID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [InheritPermissions] bit NULL DEFAULT 1,
    [Name] nvarchar(250) NULL,
    [ParentID] bigint NULL DEFAULT 0,
    [SaveUser] bigint NULL DEFAULT 0,
    [CreatedAt] datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    [Version] rowversion NOT NULL
)
GO

CREATE TABLE [dbo].[TblGroupAndSheet] (
    [DocumentType] bigint NULL DEFAULT 0,
    [GroupNo] bigint NULL DEFAULT 0,
    [SheetID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblHospitalTemplateMap] (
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
    [TemplateKey] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblHospitalTemplateState] (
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
    [TemplateVersion] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblInfo] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Adress] nvarchar(max) NULL,
    [Adress_2] nvarchar(max) NULL,
    [ClientName] nvarchar(250) NULL,
    [ImagePath] nvarchar(250) NULL,
    [LogoSetting] int NULL,
    [Note] nvarchar(max) NULL,
    [SubTitel] nvarchar(250) NULL,
    [SubTitel_2] nvarchar(250) NULL,
    [Titel] nvarchar(250) NULL,
    [Titel_2] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblInventoryEffectiveMovementLink] (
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
    [ValueDirection] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblInventoryRevaluationAudit] (
    [MovementID] bigint NULL DEFAULT 0,
    [NewCostTotal] decimal(18,3) NULL DEFAULT 0,
    [NewUnitCost] decimal(18,3) NULL DEFAULT 0,
    [OccurredAt] datetime2(7) NULL,
    [OldCostTotal] decimal(18,3) NULL DEFAULT 0,
    [OldUnitCost] decimal(18,3) NULL DEFAULT 0,
    [TriggerDocumentType] bigint NULL DEFAULT 0,
    [TriggerFatoraID] bigint NULL DEFAULT 0,
    [UserID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblInvoiceAdmissionLink] (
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
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblInvoiceJournalCostLeg] (
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [JournalLineID] bigint NULL DEFAULT 0,
    [OutputLineID] bigint NULL DEFAULT 0,
    [QaidID] bigint NULL DEFAULT 0,
    [Role] nvarchar(250) NULL,
    [SourceKind] nvarchar(50) NULL,
    [SourceLineID] bigint NULL DEFAULT 0,
    [StoreID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblInvoicePaymentPreference] (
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
    [ShowPaymentForm] bit NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblItem] (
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
    [ItemAlmaqas] nvarchar(250) NULL,
    [ItemAlraqmAltejary] nvarchar(250) NULL,
    [ItemAlwasf] nvarchar(max) NULL,
    [ItemBarcode] nvarchar(250) NULL,
    [ItemBarPrinter] nvarchar(250) NULL,
    [ItemCarModel] nvarchar(250) NULL,
    [ItemCarName] nvarchar(250) NULL,
    [ItemCost] decimal(21,6) NULL DEFAULT 0,
    [ItemCurrID] bigint NULL DEFAULT 0,
    [ItemForma] nvarchar(250) NULL,
    [ItemFullName] nvarchar(250) NULL,
    [ItemGlassColor] nvarchar(250) NULL,
    [ItemGlassType] nvarchar(250) NULL,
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
    [ItemMadeYear] nvarchar(250) NULL,
    [ItemMelsavel] decimal(18,3) NULL DEFAULT 0,
    [ItemMelsavelLow] decimal(18,3) NULL DEFAULT 0,
    [ItemModel] nvarchar(250) NULL,
    [ItemName] nvarchar(max) NULL,
    [ItemNo] nvarchar(250) NULL,
    [ItemNote] nvarchar(max) NULL,
    [ItemOnPay] decimal(18,3) NULL DEFAULT 0,
    [ItemPartNumber] nvarchar(250) NULL,
    [ItemSar] decimal(18,3) NULL DEFAULT 0,
    [ItemSarJ] decimal(18,3) NULL DEFAULT 0,
    [ItemSarJJ] decimal(18,3) NULL DEFAULT 0,
    [ItemSecondName] nvarchar(250) NULL,
    [ItemStopHaraka] decimal(18,3) NULL DEFAULT 0,
    [ItemStopPay] decimal(18,3) NULL DEFAULT 0,
    [ItemStoreName] nvarchar(250) NULL,
    [ItemTalabyaPrinter] nvarchar(250) NULL,
    [ItemTreeID] bigint NULL,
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
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SmartDeviceID] bigint NULL DEFAULT 0,
    [SortOrder] int NULL DEFAULT 0,
    [Stock] nvarchar(250) NULL,
    [TreeID] bigint NULL DEFAULT 0,
    [UnitID] bigint NULL DEFAULT 0,
    [Value] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblItemGift] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ItemID] bigint NULL DEFAULT 0,
    [ItemIDGift] nvarchar(250) NULL,
    [ItemKmiaGift] decimal(18,3) NULL DEFAULT 0,
    [ItemKmiaToGift] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblItemShortcutButton] (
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
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblItemShortcutPage] (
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
    [SheetID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblKhedma] (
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
    [VisitType] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblLabAssayProfile] (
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
    [UnitLabel] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblLabDeviceCodeMap] (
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
    [UnitFactor] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabDeviceMessage] (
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
    [TotalLength] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabDeviceResult] (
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
    [TemplateFieldID] bigint NULL DEFAULT 0
)
GO

-- A lab-to-lab case's number is its invoice number as well, in the one number space of the medical invoices (their
-- publication state, and the lookups that try TblKhedma first): it starts where TblKhedmaNo's service invoices never reach.
CREATE TABLE [dbo].[TblLabExternalRequest] (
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
    [SupplierTreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabInstrument] (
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
    [SerialNumber] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblLabMahlol] (
    [LabMahlolNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [LabMahlolName] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabNormalValue] (
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [EiadaTypeNo] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [LabMahlolNo] bigint NULL DEFAULT 0,
    [LabNormalValue] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabProfileReference] (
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
    [SourceNote] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[TblLabQcRecord] (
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
    [TargetText] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[TblLabReagentLot] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [ExpiryDate] datetime NULL,
    [IsActive] bit NULL DEFAULT 0,
    [LotNumber] nvarchar(250) NULL,
    [ProfileID] bigint NULL DEFAULT 0,
    [ReagentName] nvarchar(250) NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabReferenceRange] (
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
    [UnitLabel] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblLabReportGroup] (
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
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabResultApproval] (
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
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabResultLineApproval] (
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
    [ValueID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabResultReport] (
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
    [TestNameSnapshot] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblLabResultTemplate] (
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
    [TubeTypeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabResultTemplateField] (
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
    [UnitLabel] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblLabResultValue] (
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
    [ValueText] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[TblLabServiceOrder] (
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
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabServiceReportGroup] (
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [GroupID] bigint NULL DEFAULT 0,
    [IsCustomized] bit NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabServiceTemplateMap] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [TemplateID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabSpecimen] (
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
    [TubeTypeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabSpecimenDayNo] (
    [DailyDate] datetime NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [EiadaNo] bigint NULL DEFAULT 0,
    [LastNo] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabSpecimenNo] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabSpecimenService] (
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
    [SpecimenID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblLabTubeType] (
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
    [TubeName] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblMainDeviceClaim] (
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
    [WorkersJson] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[TblManufacturingBatch] (
    [AllocationMode] bigint NULL DEFAULT 0,
    [AnchorMovementID] bigint NULL DEFAULT 0,
    [DiscountPercent] decimal(18,3) NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [RelativeValueAllocation] bit NULL DEFAULT 0,
    [Version] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblManufacturingBatchContribution] (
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
    [SlahiaDate] date NULL
)
GO

CREATE TABLE [dbo].[TblManufacturingBatchExpenseOrigin] (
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
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblManufacturingBatchOutput] (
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
    [SortOrder] int NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblManufacturingDemandLink] (
    [DemandLinkID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [IsCommitted] bit NULL DEFAULT 0,
    [OutputLineID] bigint NULL DEFAULT 0,
    [Quantity] decimal(18,3) NULL DEFAULT 0,
    [SourceDocumentType] bigint NULL DEFAULT 0,
    [SourceFatoraID] bigint NULL DEFAULT 0,
    [SourceMovementID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblManufacturingDemandReturnMap] (
    [ReturnMapID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [Quantity] decimal(18,3) NULL DEFAULT 0,
    [ReturnDocumentType] bigint NULL DEFAULT 0,
    [ReturnFatoraID] bigint NULL DEFAULT 0,
    [ReturnMovementID] bigint NULL DEFAULT 0,
    [SourceDocumentType] bigint NULL DEFAULT 0,
    [SourceFatoraID] bigint NULL DEFAULT 0,
    [SourceMovementID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblManufacturingOperationAudit] (
    [AfterSnapshot] nvarchar(250) NULL,
    [BeforeSnapshot] nvarchar(250) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [OccurredAt] datetime2(7) NULL,
    [Operation] nvarchar(16) NULL,
    [UserID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblManufacturingReviewOccurrence] (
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
    [TargetUserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblManufacturingSourceRevision] (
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
    [RootFatoraID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblManufacturingSourceRevisionRow] (
    [RevisionRowID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ChildMovementID] bigint NULL DEFAULT 0,
    [LogicalOrderMovementID] bigint NULL DEFAULT 0,
    [ParentMovementID] bigint NULL DEFAULT 0,
    [RevisionID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblMarbleAccrual] (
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
    [TotalCurrency] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblMarbleCutWage] (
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
    [WageRate] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblMarbleDailyWage] (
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
    [WorkDate] datetime NULL
)
GO

CREATE TABLE [dbo].[TblMarbleGroup] (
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
    [WidthCm] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblMarbleOperation] (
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
    [WageUnit] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblMarbleService] (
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
    [ServiceItemID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblMarbleTechnicianRate] (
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
    [WageUnit] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblMarbleWasteAllocation] (
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [ProductionLineID] bigint NULL DEFAULT 0,
    [WasteSourceLineID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblMarbleWastePosting] (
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
    [TotalBase] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblMedicalMedicationEvent] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CreatedAt] datetime2 NULL,
    [CreatedBy] nvarchar(100) NULL,
    [EventType] nvarchar(40) NULL,
    [NewStatus] nvarchar(250) NULL,
    [OldStatus] nvarchar(250) NULL,
    [PrescriptionID] bigint NULL DEFAULT 0,
    [Reason] varchar(40) NULL,
    [ScheduleID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblMedicalMedicationSchedule] (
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
    [Status] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblMedicalNursingNote] (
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
    [Temperature] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblMedicalPrescription] (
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
    [Status] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblMedicalPrescriptionDispense] (
    [DispenseID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [PrescriptionID] bigint NULL DEFAULT 0,
    [PresLineKey] uniqueidentifier NULL,
    [Qty] decimal(18,3) NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblMedicalServiceEvent] (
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
    [Reason] varchar(40) NULL
)
GO

CREATE TABLE [dbo].[TblMedicalServiceExecution] (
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
    [UpdatedBy] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblMedicalServiceInvoiceState] (
    [AttemptID] uniqueidentifier NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [IsPublishing] bit NULL DEFAULT 0,
    [SickNo] bigint NULL DEFAULT 0,
    [SnapshotXml] nvarchar(max) NULL,
    [UpdatedAt] datetime2(7) NULL,
    [UpdatedBy] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblMedicalSpecialtyModule] (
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
    [SortOrder] int NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblMedicalTextTemplate] (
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
    [UseCount] int NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblNisba] (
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
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblOperationSchedule] (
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
    [TimeTo] time(7) NULL
)
GO

CREATE TABLE [dbo].[TblParty] (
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
    [TaxNo] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblPartyContact] (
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
    [WhatsApp] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblPartyLink] (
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
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblPatientClinicalForm] (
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
    [VersionNo] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblPatientClinicalFormApproval] (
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
    [ValidRevisionNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblPatientClinicalFormValue] (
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
    [ValueType] nvarchar(50) NULL
)
GO

CREATE TABLE [dbo].[TblPatientProblemList] (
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
    [Status] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblPresDose] (
    [Dose] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblPresDuration] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [Duration] nvarchar(250) NULL,
    [DurationCode] nvarchar(250) NULL,
    [DurationDays] int NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblPresFrquency] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DefaultTimes] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [FrequencyCode] nvarchar(250) NULL,
    [Frquency] nvarchar(250) NULL,
    [IntervalHours] bigint NULL DEFAULT 0,
    [IsAsNeeded] bit NULL DEFAULT 0,
    [IsStat] bit NULL DEFAULT 0,
    [TimesPerDay] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblPresName] (
    [Del] int NULL DEFAULT 0,
    [MedicationId] bigint NULL DEFAULT 0,
    [MedicationName] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblPresRoute] (
    [Route] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblPresVisit] (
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
    [Route] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblPrice] (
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
    [DeleteTime] time(7) NULL
)
GO

CREATE TABLE [dbo].[TblPriceExam] (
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
    [SickNisba] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblPriceExamNo] (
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
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblProgSetting] (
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
    [MarbleSchemaReady] bit NULL DEFAULT 1,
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
    [YearStartDate] datetime NULL
)
GO

CREATE TABLE [dbo].[TblProject] (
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
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblProjectItem] (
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
    [SortOrder] int NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblPurchaseVariance] (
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
    [WithinTolerance] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblQaid] (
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
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblQaidNo] (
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
    [ShiftID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblReminder] (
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
    [Title] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblReports] (
    [CreatedBy] nvarchar(250) NULL,
    [CreatedOn] datetime2(0) NULL,
    [DocumentType] bigint NULL DEFAULT 0,
    [ReportId] bigint NULL DEFAULT 0,
    [ReportLayout] varbinary(max) NULL,
    [ReportName] nvarchar(250) NULL,
    [UpdatedBy] nvarchar(250) NULL,
    [UpdatedOn] datetime2(0) NULL
)
GO

CREATE TABLE [dbo].[TblRfqQuote] (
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
    [ValidUntil] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblRfqQuoteLine] (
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
    [SourceLineID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblRfqSupplier] (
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
    [SupplierTreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblRoom] (
    [RoomID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [RoomName] nvarchar(250) NULL,
    [RoomSar] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblRoomAttachedService] (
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
    [ServiceItemID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblScanner] (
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
    [ScanType] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblSecurity] (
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
    [RibbonPageGroup_ٍStore] bit NULL DEFAULT 0,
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
    [UserSkipItemMelsavel] bit NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblSerialNumber] (
    [SerialID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocumentType] bigint NULL DEFAULT 0,
    [FatoraID] bigint NULL DEFAULT 0,
    [ItemIDNumber] bigint NULL DEFAULT 0,
    [SerialItemID] bigint NULL DEFAULT 0,
    [SerialKmiaPay] decimal(18,3) NULL DEFAULT 0,
    [SerialKmiaShra] decimal(18,3) NULL DEFAULT 0,
    [SerialNumber] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblSheet] (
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
    [ShowUserShortCutButton] bit NULL DEFAULT 0,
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
    [YearNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblShippingCompany] (
    [Del] int NULL DEFAULT 0,
    [ShippingComID] bigint NULL DEFAULT 0,
    [ShippingComName] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblShortCut] (
    [ButtonName] nvarchar(250) NULL,
    [ItemID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblSick] (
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
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblSickNo] (
    [SickNo] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblSilaBranchLocalCopy] (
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
    [ServerName] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblSilaBranchSeedLink] (
    [CompanyDatabase] nvarchar(128) NULL,
    [CompanyEngine] nvarchar(256) NULL,
    [CompanyLogin] nvarchar(128) NULL,
    [CompanyPassword] nvarchar(250) NULL,
    [SeedId] uniqueidentifier NULL
)
GO

CREATE TABLE [dbo].[TblSlahiaDate] (
    [ItemID] bigint NULL DEFAULT 0,
    [SlahiaDate] date NULL,
    [SlahiaMelsavel] decimal(18,3) NULL DEFAULT 0,
    [StoreID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblStore] (
    [StoreID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BranchID] bigint NULL DEFAULT 0,
    [FixedAssetID] bigint NULL DEFAULT 0,
    [ItemID] bigint NULL DEFAULT 0,
    [Name] nvarchar(250) NULL,
    [NetPeriodBaseQuantity] decimal(18,3) NULL DEFAULT 0,
    [StoreName] nvarchar(250) NULL,
    [StoreTreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblStoreItem] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ItemID] bigint NULL DEFAULT 0,
    [Qty] decimal(18,3) NULL DEFAULT 0,
    [StoreID] bigint NULL DEFAULT 0,
    [StoreMelsavel] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblStoreOrderNotice] (
    [NoticeID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ConnectorID] uniqueidentifier NULL,
    [Del] int NULL DEFAULT 0,
    [OrderID] nvarchar(100) NULL,
    [ReceivedAtUtc] datetime2(7) NULL,
    [RequestID] uniqueidentifier NULL,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblStoreOrderNoticeEpoch] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [StartedAtUtc] datetime2(7) NULL
)
GO

CREATE TABLE [dbo].[TblSubLedgerControl] (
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
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblSubLedgerType] (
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
    [TypeCode] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblSupplierPriceList] (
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
    [UnitID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblTabControl] (
    [TabName] nvarchar(250) NULL,
    [TabText] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[TblTarkeba] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [EnterKmia] nvarchar(250) NULL,
    [ItemID] bigint NULL DEFAULT 0,
    [ItemKmia] decimal(18,3) NULL DEFAULT 0,
    [ItemType] bigint NULL DEFAULT 0,
    [Kmia] decimal(18,3) NULL DEFAULT 0,
    [MontajID] bigint NULL DEFAULT 0,
    [MontajKmia] decimal(18,3) NULL DEFAULT 0,
    [MontajUnitID] bigint NULL DEFAULT 0,
    [UnitID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblTarkebaExpense] (
    [TemplateExpenseID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CurrID] bigint NULL DEFAULT 0,
    [MontajID] bigint NULL DEFAULT 0,
    [Note] nvarchar(max) NULL,
    [RowVersion] rowversion NOT NULL,
    [SortOrder] int NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblTelegramBotUsageLimit] (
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
    [UserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblTelegramBotUser] (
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
    [UserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblTelegramConversation] (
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
    [UserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblTelegramMessage] (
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
    [ToolName] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblTelegramUserPreference] (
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
    [UserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblTree] (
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
    [EmpPayrollActive] int NULL DEFAULT 1,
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
    [WelvezoDriverTreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblTreeCost] (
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
    [TreeCostTreeID] bigint NULL DEFAULT 0,
    [TreeGroup] nvarchar(250) NULL,
    [TreeID] bigint NULL DEFAULT 0,
    [TreeLevel] bigint NULL DEFAULT 0,
    [TreeMelsavel] decimal(18,3) NULL DEFAULT 0,
    [TreeName] nvarchar(250) NULL,
    [TreeNote] nvarchar(max) NULL,
    [TreeNum] nvarchar(250) NULL,
    [TreeNumDoted] nvarchar(250) NULL,
    [TreeParentID] bigint NULL DEFAULT 0,
    [TreeType] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblTreeMelsavel] (
    [AvgCurrSarf] decimal(18,3) NULL DEFAULT 0,
    [CurrID] bigint NULL DEFAULT 0,
    [TreeCostID] bigint NULL DEFAULT 0,
    [TreeCurrMelsavel] decimal(18,3) NULL DEFAULT 0,
    [TreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblTreeStatic] (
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
    [TreeID_TotalShra] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblUnity] (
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
    [UnitSar] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblUser] (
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
    [UserSingPath] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblUserActiveSession] (
    [ComputerName] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(0) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SessionID] uniqueidentifier NULL,
    [Source] nvarchar(250) NULL,
    [StartedUtc] datetime NULL,
    [UserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblUserBranch] (
    [BranchID] bigint NULL DEFAULT 0,
    [Del] int NULL DEFAULT 0,
    [DeleteDate] date NULL,
    [DeleteTime] time(7) NULL,
    [DeleteUser] bigint NULL DEFAULT 0,
    [IsDefault] bit NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [UserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblUserHitory] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ComputerName] nvarchar(250) NULL,
    [DayName] nvarchar(250) NULL,
    [DocumentID] bigint NULL DEFAULT 0,
    [DocumentType] bigint NULL DEFAULT 0,
    [EventDate] date NULL,
    [EventTime] time(7) NULL,
    [HarakaType] nvarchar(250) NULL,
    [HarakaWasf] nvarchar(250) NULL,
    [UserNo] bigint NULL DEFAULT 0,
    [VerNumber] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblUserScreenOption] (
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
    [UserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblVelratoBranchCardBefore] (
    [CardId] bigint NULL DEFAULT 0,
    [Family] nvarchar(250) NULL,
    [Name] nvarchar(250) NULL,
    [ValueBin] varbinary(max) NULL,
    [ValueTxt] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[TblVelratoBranchOutbox] (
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
    [State] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblVelratoBranchSeedState] (
    [Id] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LoginName] nvarchar(250) NULL,
    [RegistryDatabase] nvarchar(128) NULL,
    [RollbackBackupPath] nvarchar(250) NULL,
    [RollbackMadeUtc] datetime2 NULL,
    [SecondBackupPath] nvarchar(250) NULL,
    [SeedBackupFile] nvarchar(400) NULL,
    [SeedId] uniqueidentifier NULL,
    [SeedProgramVersion] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblVelratoBranchSeedTouch] (
    [Action] char(1) NULL,
    [BeforePrint] char(64) NULL,
    [Family] nvarchar(250) NULL,
    [HeaderKey] bigint NULL DEFAULT 0,
    [UserNo] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblVelratoBranchServer] (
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
    [State] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblVelratoInvoiceAdmission] (
    [DocumentType] bigint NULL DEFAULT 0,
    [EnterNo] bigint NULL DEFAULT 0,
    [InvoiceNumber] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblVelratoServiceJob] (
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
    [State] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblVelratoServiceJobKind] (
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
    [NextRunUtc] datetime2(7) NULL
)
GO

CREATE TABLE [dbo].[TblVelratoServiceJobWorker] (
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
    [UntilUtc] datetime NULL
)
GO

CREATE TABLE [dbo].[TblWelvezoDriver] (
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
    [WelvezoDriverTreeID] bigint NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblWelvezoNaqlCity] (
    [WelvezoNaqlCityID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Del] int NULL DEFAULT 0,
    [WelvezoNaqlCityName] nvarchar(250) NULL
)
GO

CREATE TABLE [dbo].[TblWelvezoNaqlList] (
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
    [WelvezoNaqlQema] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblWelvezoNaqlListPrice] (
    [IDNumber] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [WelvezoHajezKmia] nvarchar(250) NULL,
    [WelvezoNaqlCityID] bigint NULL DEFAULT 0,
    [WelvezoNaqlListID] bigint NULL DEFAULT 0,
    [WelvezoNaqlQema] decimal(18,3) NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[TblWorkspaceGroupHomeSection] (
    [Collapsed] nvarchar(250) NULL,
    [Del] int NULL DEFAULT 0,
    [EditDate] date NULL,
    [EditTime] time(7) NULL,
    [EditUser] bigint NULL DEFAULT 0,
    [GroupNo] bigint NULL DEFAULT 0,
    [SaveDate] date NULL,
    [SaveTime] time(7) NULL,
    [SaveUser] bigint NULL DEFAULT 0,
    [SectionKey] nvarchar(250) NULL
)
GO

-- Document number tables: a row per document, its identity is the next number (SilaBookService.NumberingTableBase).
CREATE TABLE [dbo].[TblFatoraPayNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraShraNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraReturnPayNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraReturnShraNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraTempPayNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraFirstNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraJardNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraStoreNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraTempShraNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraEntajNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraSarfNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraEstelamNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraGarmetraPayNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraGarmetraShraNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraJardMemoNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFatoraRfqNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblKhedmaNo] (
    [FatoraID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblEsalQabdNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblEsalSarfNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblEsalTahweelNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblCurrencyEsalShraNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblCurrencyEsalPayNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblEsalHajezNo] (
    [EsalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblQaidMalyNo] (
    [QaidMalyID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblFinancialTxnNo] (
    [FinancialTxnID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblTalabyaNo] (
    [TalabyaID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

CREATE TABLE [dbo].[TblGarmetraAmalNo] (
    [GarmetraAmalID] bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [SaveUser] bigint NULL
)
GO

-- ViewTree: each account, with its stored balance (TreeMelsavel), and its ancestors by level. TreeID_n/TreeName_n hold the account at TreeLevel n-1 on the path
-- from the root to the account (the account itself at its own level).
CREATE VIEW [dbo].[ViewTree] AS
WITH Chain AS (
    SELECT t.TreeID AS LeafID, t.TreeID AS AncestorID, t.TreeParentID AS NextID, t.TreeLevel AS AncestorLevel, t.TreeName AS AncestorName, 0 AS Steps
    FROM dbo.TblTree t
    UNION ALL
    SELECT c.LeafID, p.TreeID, p.TreeParentID, p.TreeLevel, p.TreeName, c.Steps + 1
    FROM Chain c JOIN dbo.TblTree p ON p.TreeID = c.NextID
    WHERE c.NextID <> 0 AND c.NextID <> c.AncestorID AND c.Steps < 12
)
SELECT t.TreeID, t.TreeParentID, t.TreeNum, t.TreeNumDoted, t.TreeName, t.TreeType, t.TreeLevel, t.TreeGroup, t.HideTree, t.Del, t.TreeMelsavel,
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
GROUP BY t.TreeID, t.TreeParentID, t.TreeNum, t.TreeNumDoted, t.TreeName, t.TreeType, t.TreeLevel, t.TreeGroup, t.HideTree, t.Del, t.TreeMelsavel
GO

-- ViewFatora: one row per invoice line with its invoice, item and account.
CREATE VIEW [dbo].[ViewFatora] AS
SELECT f.FatoraID, f.DocumentType, f.DocumentNo, f.DocumentDate, f.TreeID, t.TreeName, f.StoreID, f.CurrID, f.BranchID,
    f.TreeCostID, f.FatoraTotal, f.FatoraAlkhasm, f.FatoraAlsafy, f.FatoraAlmadfo, f.FatoraAlbaqy, f.Del, f.DocumentWait, f.SaveUser,
    h.IDNumber AS LineID, h.ItemID, ISNULL(h.ItemName, i.ItemName) AS ItemName, h.UnitID, h.Kmia AS Quantity, h.Sar AS Price,
    ISNULL(h.Kmia, 0) * ISNULL(h.Sar, 0) AS Total
FROM dbo.TblFatoraHaraka h
JOIN dbo.TblFatora f ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType
LEFT JOIN dbo.TblItem i ON i.ItemID = h.ItemID
LEFT JOIN dbo.TblTree t ON t.TreeID = f.TreeID
GO

-- ViewAccountCardMembership: each account with the third-level card it belongs to, following the card parent that
-- overrides the tree parent (CardParentOverrideID) where one is set; IsCardLeaf marks accounts with no children.
CREATE VIEW [dbo].[ViewAccountCardMembership] AS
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
WHERE c.AncestorLevel = 2
GO

-- vw_AdmissionNo: each admission with its patient's account; TreeNameText is "TreeNum-TreeName".
CREATE VIEW [dbo].[vw_AdmissionNo] AS
SELECT e.EnterNo, e.SickNo, s.SickName, s.TreeID,
    ISNULL(CONVERT(nvarchar(20), t.TreeNum) + N'-' + t.TreeName, N'') AS TreeNameText,
    e.EnterDate, e.EiadaNo, e.DocNo
FROM dbo.TblEwa e
JOIN dbo.TblSick s ON s.SickNo = e.SickNo
LEFT JOIN dbo.TblTree t ON t.TreeID = s.TreeID
WHERE ISNULL(e.Del, 0) <> 1
GO

-- sp_GetWaitUsingDrugsByAdmissionNo: the prescribed medicines of an admission that no live invoice has dispensed yet.
CREATE PROCEDURE [dbo].[sp_GetWaitUsingDrugsByAdmissionNo]
    @EnterNo bigint
AS
BEGIN
    SET NOCOUNT ON;
    SELECT v.PrescriptionID, v.PresLineKey, v.PresItemID,
        ISNULL(it.ItemName, ISNULL(v.MedicationName, N'')) AS ItemName,
        ISNULL(it.ItemName, ISNULL(v.MedicationName, N'')) AS EwaaItemName,
        ISNULL(v.PresQuantity, 0) AS PresQuantity,
        ISNULL(v.PresQuantity, 0) AS EwaaQty,
        LTRIM(RTRIM(ISNULL(v.Dose, N'') + N' ' + ISNULL(v.Frquency, N''))) AS EwaaDose,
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
END
GO

-- Keys that the code's duplicate-key handling relies on: one active job per kind and scope
-- (VelratoServiceJobRepository.Enqueue), one room-charge invoice per admission (FrmSickFatora).
CREATE UNIQUE INDEX UX_TblVelratoServiceJob_Active ON dbo.TblVelratoServiceJob (Kind, ScopeKey) WHERE State IN ('pending', 'running') AND Del = 0
GO
CREATE UNIQUE INDEX UX_TblKhedma_RoomChargeEnterNo ON dbo.TblKhedma (RoomChargeEnterNo) WHERE RoomChargeEnterNo IS NOT NULL
GO
