-- What a web user may read, captured from the desktop's permissions (SilaWebNativeReadScope):
-- capabilities, resources and their branch scope rows, under one epoch per company.
IF OBJECT_ID(N'sila_web.NativeReadEpoch',N'U') IS NULL
CREATE TABLE sila_web.NativeReadEpoch(
    ID int NOT NULL CONSTRAINT PK_SilaWebNativeReadEpoch PRIMARY KEY,
    Epoch uniqueidentifier NOT NULL);
GO
IF NOT EXISTS(SELECT 1 FROM sila_web.NativeReadEpoch WHERE ID=1) INSERT sila_web.NativeReadEpoch(ID,Epoch) VALUES(1,NEWID());
GO
IF OBJECT_ID(N'sila_web.NativeReadSync',N'U') IS NULL
CREATE TABLE sila_web.NativeReadSync(
    UserNo bigint NOT NULL CONSTRAINT PK_SilaWebNativeReadSync PRIMARY KEY,
    Epoch uniqueidentifier NOT NULL,
    UserInstance uniqueidentifier NULL,
    NativeGeneration nvarchar(100) NULL,
    SourceBinding nvarchar(400) NULL,
    ServerName nvarchar(128) NULL,
    DatabaseName nvarchar(128) NULL,
    DatabaseID int NULL,
    DatabaseCreatedUtc datetime NULL,
    CheckedUtc datetime2(0) NOT NULL);
GO
IF OBJECT_ID(N'sila_web.NativeReadCapability',N'U') IS NULL
CREATE TABLE sila_web.NativeReadCapability(
    UserNo bigint NOT NULL,
    PermissionKey nvarchar(100) NOT NULL,
    Allowed bit NOT NULL,
    CONSTRAINT PK_SilaWebNativeReadCapability PRIMARY KEY(UserNo,PermissionKey));
GO
IF OBJECT_ID(N'sila_web.NativeReadResource',N'U') IS NULL
CREATE TABLE sila_web.NativeReadResource(
    UserNo bigint NOT NULL,
    ResourceKey nvarchar(100) NOT NULL,
    Allowed bit NOT NULL,
    CONSTRAINT PK_SilaWebNativeReadResource PRIMARY KEY(UserNo,ResourceKey));
GO
IF OBJECT_ID(N'sila_web.NativeReadScopeRow',N'U') IS NULL
CREATE TABLE sila_web.NativeReadScopeRow(
    UserNo bigint NOT NULL,
    ResourceKey nvarchar(100) NOT NULL,
    BranchOrdinal int NOT NULL,
    GroupNo bigint NULL,
    IsPrimary bit NOT NULL,
    OwnRowsOnly bit NOT NULL,
    SheetID bigint NULL);
GO
CREATE OR ALTER VIEW sila_web.v1_native_scope_identity
AS
SELECT c.UserNo,c.SessionID
FROM sila_web.v1_ctx() c
WHERE EXISTS(SELECT 1 FROM sila_web.NativeReadSync n JOIN sila_web.NativeReadEpoch e ON e.ID=1 AND e.Epoch=n.Epoch WHERE n.UserNo=c.UserNo);
GO
