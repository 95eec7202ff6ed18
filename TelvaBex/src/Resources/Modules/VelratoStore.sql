-- Online store integration (VelratoStoreRepository.Install). Runs batch by batch, split on GO, in one
-- transaction; every step can run again. The tables live in sila_store (the company template seeds
-- sila_store.Settings and sila_store.WorkerLease); velrato_store holds the same tables as views, except
-- the log, which is a table in velrato_store and a view in sila_store.
IF SCHEMA_ID(N'sila_store') IS NULL EXEC(N'CREATE SCHEMA sila_store');
IF SCHEMA_ID(N'velrato_store') IS NULL EXEC(N'CREATE SCHEMA velrato_store');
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
IF OBJECT_ID(N'sila_store.Product', N'U') IS NULL
CREATE TABLE sila_store.Product(
    ItemID int NOT NULL PRIMARY KEY,
    Published bit NOT NULL DEFAULT 0,
    GuestPrice int NULL,
    MemberPrice int NULL,
    Threshold decimal(18,3) NOT NULL DEFAULT 0,
    UpdatedBy bigint NOT NULL DEFAULT 0,
    UpdatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    Version rowversion);
IF OBJECT_ID(N'sila_store.Image', N'U') IS NULL
CREATE TABLE sila_store.Image(
    ImageID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ItemID int NOT NULL,
    SortOrder int NOT NULL DEFAULT 0,
    Bytes varbinary(max) NOT NULL,
    MimeType nvarchar(50) NOT NULL,
    ContentHash nvarchar(128) NOT NULL,
    AltText nvarchar(300) NULL,
    Published bit NOT NULL DEFAULT 1,
    UpdatedBy bigint NOT NULL DEFAULT 0,
    UpdatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME());
IF OBJECT_ID(N'sila_store.PricePolicy', N'U') IS NULL
CREATE TABLE sila_store.PricePolicy(
    PolicyKind nvarchar(20) NOT NULL,
    PolicyKey nvarchar(200) NOT NULL,
    PriceMode int NOT NULL,
    UpdatedBy bigint NOT NULL,
    PRIMARY KEY(PolicyKind, PolicyKey));
IF OBJECT_ID(N'sila_store.Customer', N'U') IS NULL
CREATE TABLE sila_store.Customer(
    ExternalUserID nvarchar(200) NOT NULL PRIMARY KEY,
    TreeID int NOT NULL,
    Enabled bit NOT NULL,
    UpdatedBy bigint NOT NULL);
IF OBJECT_ID(N'sila_store.Change', N'U') IS NULL
CREATE TABLE sila_store.Change(
    ChangeID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ItemID int NULL,
    Kind nvarchar(20) NOT NULL);
IF OBJECT_ID(N'sila_store.Revision', N'U') IS NULL
CREATE TABLE sila_store.Revision(
    EntityKind nvarchar(40) NOT NULL,
    EntityID nvarchar(100) NOT NULL,
    Revision bigint NOT NULL,
    PRIMARY KEY(EntityKind, EntityID));
IF OBJECT_ID(N'sila_store.Outbox', N'U') IS NULL
CREATE TABLE sila_store.Outbox(
    EventID uniqueidentifier NOT NULL PRIMARY KEY,
    EntityKind nvarchar(40) NOT NULL,
    EntityID nvarchar(100) NOT NULL,
    Revision bigint NOT NULL,
    EventType nvarchar(60) NOT NULL,
    Body nvarchar(max) NOT NULL,
    State nvarchar(20) NOT NULL DEFAULT N'pending',
    Attempts int NOT NULL DEFAULT 0,
    NextAttempt datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    LeaseToken uniqueidentifier NULL,
    LeaseUntil datetime2 NULL,
    LastCode nvarchar(100) NULL,
    DeliveredAt datetime2 NULL,
    CreatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME());
IF OBJECT_ID(N'sila_store.Inbox', N'U') IS NULL
CREATE TABLE sila_store.Inbox(
    RequestID uniqueidentifier NOT NULL PRIMARY KEY,
    ConnectorID uniqueidentifier NOT NULL,
    OrderID nvarchar(100) NOT NULL,
    Payload nvarchar(max) NOT NULL,
    State nvarchar(20) NOT NULL DEFAULT N'pending',
    Status nvarchar(20) NOT NULL DEFAULT N'pending',
    ErrorCode nvarchar(150) NULL,
    PreliminarySheetID int NULL,
    PreliminaryID int NULL,
    PreliminaryNo nvarchar(50) NULL,
    SalesSheetID int NULL,
    SalesID int NULL,
    SalesNo nvarchar(50) NULL,
    ReceivedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    UpdatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME());
IF OBJECT_ID(N'sila_store.Audit', N'U') IS NULL
CREATE TABLE sila_store.Audit(
    AuditID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Actor bigint NOT NULL,
    Action nvarchar(60) NOT NULL,
    EntityID nvarchar(100) NULL,
    AtUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME());
IF OBJECT_ID(N'velrato_store.Log', N'U') IS NULL
CREATE TABLE velrato_store.Log(
    LogID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    AtUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),
    Level nvarchar(10) NOT NULL,
    Source nvarchar(20) NOT NULL,
    Code nvarchar(100) NOT NULL,
    Message nvarchar(1000) NOT NULL,
    Detail nvarchar(4000) NULL,
    Machine nvarchar(100) NULL,
    UserNo bigint NOT NULL DEFAULT 0);
IF NOT EXISTS(SELECT 1 FROM sila_store.Settings WHERE Id=1) INSERT sila_store.Settings(Id) VALUES(1);
IF NOT EXISTS(SELECT 1 FROM sila_store.WorkerLease WHERE Id=1) INSERT sila_store.WorkerLease(Id) VALUES(1);
-- Store order notices (SilaStoreOrderNotifications) cover the orders received from the store's install on.
IF OBJECT_ID(N'dbo.TblStoreOrderNoticeEpoch', N'U') IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblStoreOrderNoticeEpoch)
    INSERT dbo.TblStoreOrderNoticeEpoch(Del, StartedAtUtc) VALUES(0, SYSUTCDATETIME());
GO
CREATE OR ALTER VIEW velrato_store.Settings AS SELECT * FROM sila_store.Settings;
GO
CREATE OR ALTER VIEW velrato_store.WorkerLease AS SELECT * FROM sila_store.WorkerLease;
GO
CREATE OR ALTER VIEW velrato_store.Product AS SELECT * FROM sila_store.Product;
GO
CREATE OR ALTER VIEW velrato_store.Image AS SELECT * FROM sila_store.Image;
GO
CREATE OR ALTER VIEW velrato_store.PricePolicy AS SELECT * FROM sila_store.PricePolicy;
GO
CREATE OR ALTER VIEW velrato_store.Customer AS SELECT * FROM sila_store.Customer;
GO
CREATE OR ALTER VIEW velrato_store.Change AS SELECT * FROM sila_store.Change;
GO
CREATE OR ALTER VIEW velrato_store.Revision AS SELECT * FROM sila_store.Revision;
GO
CREATE OR ALTER VIEW velrato_store.Outbox AS SELECT * FROM sila_store.Outbox;
GO
CREATE OR ALTER VIEW velrato_store.Inbox AS SELECT * FROM sila_store.Inbox;
GO
CREATE OR ALTER VIEW velrato_store.Audit AS SELECT * FROM sila_store.Audit;
GO
CREATE OR ALTER VIEW sila_store.Log AS SELECT * FROM velrato_store.Log;
GO
-- Published items with the store's unit and currency, and the guest and member prices (0 no price,
-- 1..3 the item's first, second or third price) where the item or the settings give one.
CREATE OR ALTER VIEW sila_store.v1_products AS
SELECT p.ItemID, i.ItemName, p.Published, p.Threshold,
       u.UnitID, u.UnitName, c.CurrID CurrencyID, c.CurrName CurrencyName, c.CurrSarf CurrencyRate,
       CASE ISNULL(p.GuestPrice, s.GuestPrice) WHEN 1 THEN i.ItemSar WHEN 2 THEN i.ItemSarJ WHEN 3 THEN i.ItemSarJJ END GuestPrice,
       CASE ISNULL(p.MemberPrice, s.MemberPrice) WHEN 1 THEN i.ItemSar WHEN 2 THEN i.ItemSarJ WHEN 3 THEN i.ItemSarJJ END MemberPrice
FROM sila_store.Product p
JOIN dbo.TblItem i ON i.ItemID = p.ItemID AND ISNULL(i.Del, 0) = 0
JOIN sila_store.Settings s ON s.Id = 1
LEFT JOIN dbo.TblUnity u ON u.ItemID = i.ItemID AND u.UnitDefult = 1
LEFT JOIN dbo.TblCurrency c ON c.CurrID = i.ItemCurrID;
GO
-- Balance in the store's warehouse; what the store may sell keeps the product's threshold back.
CREATE OR ALTER VIEW sila_store.v1_inventory AS
SELECT p.ItemID, b.Balance,
       CASE WHEN ISNULL(b.Balance, 0) - p.Threshold > 0 THEN ISNULL(b.Balance, 0) - p.Threshold ELSE 0 END AvailableQuantity,
       CONVERT(bit, CASE WHEN ISNULL(b.Balance, 0) - p.Threshold > 0 THEN 1 ELSE 0 END) InStock
FROM sila_store.Product p
JOIN sila_store.Settings s ON s.Id = 1
OUTER APPLY (SELECT SUM(si.StoreMelsavel) Balance FROM dbo.TblStoreItem si WHERE si.ItemID = p.ItemID AND si.StoreID = s.StoreID) b;
GO
CREATE OR ALTER VIEW sila_store.v1_order_results AS
SELECT RequestID, OrderID, State, Status, ErrorCode, PreliminarySheetID, PreliminaryID, PreliminaryNo,
       SalesSheetID, SalesID, SalesNo, ReceivedAt, UpdatedAt
FROM sila_store.Inbox;
GO
-- The price of one item for a guest (no external user) or a mapped customer: the customer's account
-- policy, then its group's policy, then the product's or the store's member price. One row: Price
-- (NULL when hidden) and CurrencyRate.
CREATE OR ALTER PROCEDURE sila_store.v1_quote @ItemID int, @ExternalUserID nvarchar(200) = NULL
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @account int, @group nvarchar(200), @mode int;
    IF @ExternalUserID IS NOT NULL
        SELECT @account = t.TreeID, @group = CONVERT(nvarchar(200), t.TreeGroup)
        FROM sila_store.Customer m JOIN dbo.TblTree t ON t.TreeID = m.TreeID
        WHERE m.ExternalUserID = @ExternalUserID AND m.Enabled = 1 AND ISNULL(t.Del, 0) = 0;
    IF @account IS NOT NULL
    BEGIN
        SELECT @mode = PriceMode FROM sila_store.PricePolicy WHERE PolicyKind = N'account' AND PolicyKey = CONVERT(nvarchar(200), @account);
        IF @mode IS NULL
            SELECT @mode = PriceMode FROM sila_store.PricePolicy WHERE PolicyKind = N'group' AND PolicyKey = @group;
        IF @mode IS NULL
            SELECT @mode = ISNULL(p.MemberPrice, s.MemberPrice) FROM sila_store.Product p JOIN sila_store.Settings s ON s.Id = 1 WHERE p.ItemID = @ItemID;
    END
    ELSE
        SELECT @mode = ISNULL(p.GuestPrice, s.GuestPrice) FROM sila_store.Product p JOIN sila_store.Settings s ON s.Id = 1 WHERE p.ItemID = @ItemID;
    SELECT CASE @mode WHEN 1 THEN i.ItemSar WHEN 2 THEN i.ItemSarJ WHEN 3 THEN i.ItemSarJJ END Price,
           ISNULL(c.CurrSarf, 1) CurrencyRate
    FROM dbo.TblItem i LEFT JOIN dbo.TblCurrency c ON c.CurrID = i.ItemCurrID
    WHERE i.ItemID = @ItemID;
END
GO
CREATE OR ALTER PROCEDURE velrato_store.v1_quote @ItemID int, @ExternalUserID nvarchar(200) = NULL
AS
BEGIN
    SET NOCOUNT ON;
    EXEC sila_store.v1_quote @ItemID = @ItemID, @ExternalUserID = @ExternalUserID;
END
GO
-- An order from the store's connector. A request is kept once: a repeat returns the stored row.
CREATE OR ALTER PROCEDURE velrato_store.v1_submit_order @RequestID uniqueidentifier, @ConnectorID uniqueidentifier, @OrderID nvarchar(100), @Payload nvarchar(max)
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS(SELECT 1 FROM sila_store.Settings WHERE Id = 1 AND Enabled = 1 AND ConnectorID = @ConnectorID)
        THROW 51120, 'STORE_CONNECTOR_DISABLED', 1;
    IF NOT EXISTS(SELECT 1 FROM sila_store.Inbox WHERE RequestID = @RequestID)
        INSERT sila_store.Inbox(RequestID, ConnectorID, OrderID, Payload) VALUES(@RequestID, @ConnectorID, @OrderID, @Payload);
    SELECT LOWER(CONVERT(nchar(36),@RequestID)) request_id, OrderID order_id, State state, Status status
    FROM sila_store.Inbox WHERE RequestID = @RequestID;
END
GO
-- The connector's role: it reads the published catalogue and submits orders, nothing else.
IF DATABASE_PRINCIPAL_ID(N'velrato_store_connector') IS NULL CREATE ROLE velrato_store_connector;
IF DATABASE_PRINCIPAL_ID(N'sila_store_connector') IS NULL CREATE ROLE sila_store_connector;
IF IS_ROLEMEMBER(N'velrato_store_connector', N'sila_store_connector') = 0 ALTER ROLE velrato_store_connector ADD MEMBER sila_store_connector;
GRANT SELECT ON sila_store.v1_products TO velrato_store_connector;
GRANT SELECT ON sila_store.v1_inventory TO velrato_store_connector;
GRANT SELECT ON sila_store.v1_order_results TO velrato_store_connector;
GRANT EXECUTE ON sila_store.v1_quote TO velrato_store_connector;
GRANT EXECUTE ON velrato_store.v1_quote TO velrato_store_connector;
GRANT EXECUTE ON velrato_store.v1_submit_order TO velrato_store_connector;
IF OBJECT_ID(N'dbo.TblItemCategory') IS NOT NULL GRANT SELECT ON dbo.TblItemCategory TO velrato_store_connector;
