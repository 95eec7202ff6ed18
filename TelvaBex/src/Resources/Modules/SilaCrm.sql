-- Customer relations (SilaCrmService.Install): one batch, run when a CRM screen opens on a database
-- without TblCrmSettings or with a schema version below 2. Every step can run again.
SET NOCOUNT ON;
IF OBJECT_ID(N'dbo.TblCrmSettings', N'U') IS NULL
CREATE TABLE dbo.TblCrmSettings(
    ID int NOT NULL PRIMARY KEY,
    Enabled bit NOT NULL DEFAULT 0,
    Version int NOT NULL DEFAULT 2,
    StaleDealDays int NOT NULL DEFAULT 14,
    VisitProofEnabled bit NOT NULL DEFAULT 0,
    VisitMatchMeters int NOT NULL DEFAULT 300,
    DefaultCreditDays int NOT NULL DEFAULT 0);
IF OBJECT_ID(N'dbo.TblCrmLookup', N'U') IS NULL
CREATE TABLE dbo.TblCrmLookup(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Kind nvarchar(30) NOT NULL,
    Name nvarchar(200) NOT NULL,
    SortOrder int NOT NULL DEFAULT 0,
    Body nvarchar(max) NULL,
    ColorKey nvarchar(20) NOT NULL DEFAULT N'Primary',
    Archived bit NOT NULL DEFAULT 0,
    RowVersion rowversion);
IF OBJECT_ID(N'dbo.TblCrmAccess', N'U') IS NULL
CREATE TABLE dbo.TblCrmAccess(
    UserNo bigint NOT NULL PRIMARY KEY,
    TeamId bigint NOT NULL DEFAULT 0,
    RoleCode nvarchar(20) NOT NULL DEFAULT N'Employee',
    Enabled bit NOT NULL DEFAULT 1,
    CanAmounts bit NOT NULL DEFAULT 0,
    CanExport bit NOT NULL DEFAULT 0,
    CanSend bit NOT NULL DEFAULT 0,
    CanArchive bit NOT NULL DEFAULT 0,
    CanAssign bit NOT NULL DEFAULT 0,
    RowVersion rowversion);
IF OBJECT_ID(N'dbo.TblCrmParty', N'U') IS NULL
CREATE TABLE dbo.TblCrmParty(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PartyID int NULL,
    Name nvarchar(200) NOT NULL,
    PartyType nvarchar(30) NULL,
    City nvarchar(100) NULL,
    Area nvarchar(100) NULL,
    Phone nvarchar(30) NULL,
    SourceId bigint NULL,
    Tags nvarchar(400) NULL,
    Notes nvarchar(max) NULL,
    TreeID int NULL,
    OwnerUser bigint NOT NULL DEFAULT 0,
    TeamId bigint NOT NULL DEFAULT 0,
    Archived bit NOT NULL DEFAULT 0,
    CreditDays int NULL,
    PromisedPayDate date NULL,
    Lat float NULL,
    Lng float NULL,
    LocationUtc datetime2 NULL,
    LocationSource nvarchar(20) NULL,
    CreatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    UpdatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    RowVersion rowversion);
IF OBJECT_ID(N'dbo.TblCrmContact', N'U') IS NULL
CREATE TABLE dbo.TblCrmContact(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PartyId bigint NOT NULL,
    PartyContactID bigint NULL,
    Name nvarchar(200) NOT NULL,
    ContactRole nvarchar(100) NULL,
    Phone nvarchar(30) NULL,
    WhatsApp nvarchar(30) NULL,
    Consent nvarchar(20) NOT NULL DEFAULT N'Unknown',
    Evidence nvarchar(400) NULL,
    EvidenceUtc datetime2 NULL,
    Preferred bit NOT NULL DEFAULT 0,
    Archived bit NOT NULL DEFAULT 0,
    CreatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    RowVersion rowversion);
IF OBJECT_ID(N'dbo.TblCrmDeal', N'U') IS NULL
CREATE TABLE dbo.TblCrmDeal(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PartyId bigint NOT NULL,
    Name nvarchar(200) NOT NULL,
    Description nvarchar(max) NULL,
    IsQualified bit NOT NULL DEFAULT 0,
    QualifiedUtc datetime2 NULL,
    StageId bigint NULL,
    TagId bigint NULL,
    Status nvarchar(20) NOT NULL DEFAULT N'Open',
    SourceId bigint NULL,
    Priority nvarchar(20) NULL,
    ExpectedValue decimal(18,3) NULL,
    CurrencyId int NULL,
    ExpectedDate datetime2 NULL,
    ResumeDate datetime2 NULL,
    Reason nvarchar(400) NULL,
    Agreement nvarchar(max) NULL,
    ClosedUtc datetime2 NULL,
    OwnerUser bigint NOT NULL DEFAULT 0,
    TeamId bigint NOT NULL DEFAULT 0,
    Archived bit NOT NULL DEFAULT 0,
    CreatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    UpdatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    RowVersion rowversion);
IF OBJECT_ID(N'dbo.TblCrmCase', N'U') IS NULL
CREATE TABLE dbo.TblCrmCase(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PartyId bigint NOT NULL,
    Name nvarchar(200) NOT NULL,
    CategoryId bigint NULL,
    Description nvarchar(max) NULL,
    Priority nvarchar(20) NULL,
    Status nvarchar(20) NOT NULL DEFAULT N'New',
    DueDate datetime2 NULL,
    Solution nvarchar(max) NULL,
    CustomerAcknowledgment nvarchar(400) NULL,
    ClosureReason nvarchar(400) NULL,
    ReopenCount int NOT NULL DEFAULT 0,
    OwnerUser bigint NOT NULL DEFAULT 0,
    TeamId bigint NOT NULL DEFAULT 0,
    Archived bit NOT NULL DEFAULT 0,
    CreatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    UpdatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    RowVersion rowversion);
IF OBJECT_ID(N'dbo.TblCrmActivity', N'U') IS NULL
CREATE TABLE dbo.TblCrmActivity(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PartyId bigint NOT NULL,
    DealId bigint NULL,
    CaseId bigint NULL,
    Name nvarchar(200) NOT NULL,
    ActivityTypeId bigint NULL,
    DueDate datetime2 NOT NULL,
    Priority nvarchar(20) NOT NULL DEFAULT N'Normal',
    Status nvarchar(20) NOT NULL DEFAULT N'Open',
    Result nvarchar(max) NULL,
    Notes nvarchar(max) NULL,
    ChangeReason nvarchar(400) NULL,
    CompletedUtc datetime2 NULL,
    AssignedBy bigint NULL,
    AssignedUtc datetime2 NULL,
    AcknowledgedUtc datetime2 NULL,
    OwnerUser bigint NOT NULL DEFAULT 0,
    TeamId bigint NOT NULL DEFAULT 0,
    Archived bit NOT NULL DEFAULT 0,
    CreatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    UpdatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    RowVersion rowversion);
IF OBJECT_ID(N'dbo.TblCrmField', N'U') IS NULL
CREATE TABLE dbo.TblCrmField(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    EntityKind nvarchar(20) NOT NULL,
    Name nvarchar(200) NOT NULL,
    FieldType nvarchar(20) NOT NULL,
    Choices nvarchar(max) NULL,
    Archived bit NOT NULL DEFAULT 0,
    RowVersion rowversion);
IF OBJECT_ID(N'dbo.TblCrmFieldValue', N'U') IS NULL
CREATE TABLE dbo.TblCrmFieldValue(
    FieldId bigint NOT NULL,
    EntityId bigint NOT NULL,
    Value nvarchar(max) NULL,
    PRIMARY KEY(FieldId, EntityId));
IF OBJECT_ID(N'dbo.TblCrmEvent', N'U') IS NULL
CREATE TABLE dbo.TblCrmEvent(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PartyId bigint NULL,
    EntityKind nvarchar(20) NOT NULL,
    EntityId bigint NOT NULL,
    Action nvarchar(200) NOT NULL,
    Details nvarchar(max) NULL,
    UserNo bigint NOT NULL,
    OccurredUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME());
IF OBJECT_ID(N'dbo.TblCrmMessage', N'U') IS NULL
CREATE TABLE dbo.TblCrmMessage(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    RequestId uniqueidentifier NOT NULL,
    PartyId bigint NULL,
    EntityKind nvarchar(20) NOT NULL,
    EntityId bigint NOT NULL,
    ContactId bigint NULL,
    Recipient nvarchar(30) NOT NULL,
    UserNo bigint NOT NULL,
    CreatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME());
IF OBJECT_ID(N'dbo.TblCrmDocument', N'U') IS NULL
CREATE TABLE dbo.TblCrmDocument(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PartyId bigint NULL,
    EntityKind nvarchar(20) NOT NULL,
    EntityId bigint NOT NULL,
    DatabaseName nvarchar(128) NOT NULL,
    DocumentType int NOT NULL,
    DocumentId bigint NOT NULL,
    Caption nvarchar(200) NULL,
    PeriodLabel nvarchar(100) NULL,
    Available bit NOT NULL DEFAULT 1,
    CreatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME());
IF OBJECT_ID(N'dbo.TblCrmPreference', N'U') IS NULL
CREATE TABLE dbo.TblCrmPreference(
    UserNo bigint NOT NULL,
    Kind nvarchar(30) NOT NULL,
    Name nvarchar(200) NOT NULL,
    Value nvarchar(max) NULL,
    RowVersion rowversion,
    PRIMARY KEY(UserNo, Kind, Name));
IF OBJECT_ID(N'dbo.TblCrmVisit', N'U') IS NULL
CREATE TABLE dbo.TblCrmVisit(
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ActivityId bigint NOT NULL,
    PartyId bigint NOT NULL,
    UserNo bigint NOT NULL,
    CheckInUtc datetime2 NOT NULL,
    CheckInLat float NULL,
    CheckInLng float NULL,
    CheckInAccuracy float NULL,
    CheckInDenied bit NOT NULL DEFAULT 0,
    CheckOutUtc datetime2 NULL,
    CheckOutLat float NULL,
    CheckOutLng float NULL,
    CheckOutAccuracy float NULL,
    DistanceMeters int NULL,
    PhotoFileID bigint NULL,
    Source nvarchar(20) NULL,
    Notes nvarchar(max) NULL);
IF NOT EXISTS(SELECT 1 FROM dbo.TblCrmSettings WHERE ID = 1)
    INSERT dbo.TblCrmSettings(ID, Enabled, Version) VALUES(1, 0, 2);
UPDATE dbo.TblCrmSettings SET Version = 2 WHERE ID = 1 AND Version < 2;
-- The first team, the pipeline stages and the activity types (collection, تحصيل, is the one the
-- collections list looks for), kept once each.
IF NOT EXISTS(SELECT 1 FROM dbo.TblCrmLookup)
    INSERT dbo.TblCrmLookup(Kind, Name, SortOrder, ColorKey) VALUES
        (N'Team', N'فريق المبيعات', 10, N'Primary'),
        (N'Stage', N'جديد', 10, N'Info'),
        (N'Stage', N'تواصل', 20, N'Primary'),
        (N'Stage', N'عرض سعر', 30, N'Warning'),
        (N'Stage', N'تفاوض', 40, N'Success'),
        (N'Source', N'زيارة', 10, N'Neutral'),
        (N'Source', N'هاتف', 20, N'Neutral'),
        (N'Source', N'واتساب', 30, N'Neutral'),
        (N'Activity', N'اتصال', 10, N'Primary'),
        (N'Activity', N'زيارة', 20, N'Info'),
        (N'Activity', N'تحصيل', 30, N'Warning'),
        (N'Category', N'استفسار', 10, N'Info'),
        (N'Category', N'شكوى', 20, N'Danger');
