-- Rows and objects that a new company needs right after its schema (SilaCompanyTemplate.SeedModules runs this first,
-- then adds the first user and the store's settings and lease rows). Every step can run again.
IF SCHEMA_ID(N'sila_store') IS NULL EXEC(N'CREATE SCHEMA sila_store');
GO
IF OBJECT_ID(N'sila_store.Settings', N'U') IS NULL
CREATE TABLE sila_store.Settings(
    Id int NOT NULL PRIMARY KEY,
    Enabled bit NOT NULL DEFAULT 0,
    Endpoint nvarchar(400) NOT NULL DEFAULT N'',
    ConnectorID uniqueidentifier NOT NULL DEFAULT '00000000-0000-0000-0000-000000000000',
    StoreID int NULL,
    PreliminarySheetID int NULL,
    SalesSheetID int NULL,
    GuestAccountID int NULL,
    GuestPrice int NOT NULL DEFAULT 1,
    MemberPrice int NOT NULL DEFAULT 1,
    ShippingItemID int NULL,
    BootstrapConfirmed bit NOT NULL DEFAULT 0,
    SetupMode int NULL,
    PausedCode nvarchar(100) NULL,
    AllowLocalHttp bit NOT NULL DEFAULT 0,
    SqlLoginName nvarchar(128) NULL,
    SqlLoginCreatedUtc datetime2 NULL,
    LastWorkerUtc datetime2 NULL,
    LastWorkerMachine nvarchar(100) NULL,
    WorkerSecretState int NULL,
    LastReconcileUtc datetime2 NULL,
    LastHttpUtc datetime2 NULL,
    LastHttpCode nvarchar(100) NULL,
    LastHttpStoreCode nvarchar(100) NULL,
    LastHttpServerDate datetime2 NULL,
    LastHttpTestUtc datetime2 NULL,
    LastHttpTestCode nvarchar(100) NULL,
    LastHttpTestResult nvarchar(1000) NULL,
    LastHttpTestMachine nvarchar(100) NULL,
    UpdatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME());
IF OBJECT_ID(N'sila_store.WorkerLease', N'U') IS NULL
CREATE TABLE sila_store.WorkerLease(
    Id int NOT NULL PRIMARY KEY,
    Token uniqueidentifier NULL,
    UntilUtc datetime2 NULL);
GO
-- The item taxonomy of a new company starts in its final form (categories, no legacy groups), so the taxonomy
-- migration's marker is recorded as applied: the sign-in's check for it (SilaItemTaxonomyMigrationService) then finds
-- nothing to migrate. The table is the one that migration creates.
IF OBJECT_ID(N'dbo.TblSchemaMigration', N'U') IS NULL
CREATE TABLE dbo.TblSchemaMigration(MigrationKey nvarchar(100) NOT NULL PRIMARY KEY,ApplicationVersion nvarchar(100) NOT NULL,AppliedAt datetime2(7) NOT NULL,AppliedUser bigint NOT NULL,BackupPath nvarchar(1000) NULL,ItemCount int NOT NULL,GroupCount int NOT NULL,ClassificationCount int NOT NULL);
IF NOT EXISTS (SELECT 1 FROM dbo.TblSchemaMigration WHERE MigrationKey = N'InventoryItemTaxonomyV2')
INSERT dbo.TblSchemaMigration(MigrationKey, ApplicationVersion, AppliedAt, AppliedUser, BackupPath, ItemCount, GroupCount, ClassificationCount)
VALUES (N'InventoryItemTaxonomyV2', N'', SYSDATETIME(), 0, NULL, 0, 0, 0);
GO
