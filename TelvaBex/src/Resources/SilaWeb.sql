-- Sila Web: the sila_web schema that the web worker, the web sync centre and the web reports use.
-- SilaWebRepository runs it batch by batch (split on GO lines) in one transaction; each object is
-- created only where it is missing, so a second run changes nothing.
IF SCHEMA_ID(N'sila_web') IS NULL EXEC(N'CREATE SCHEMA sila_web');
GO
IF OBJECT_ID(N'sila_web.Settings',N'U') IS NULL
CREATE TABLE sila_web.Settings(
    Id int NOT NULL CONSTRAINT PK_SilaWebSettings PRIMARY KEY,
    Enabled bit NOT NULL CONSTRAINT DF_SilaWebSettings_Enabled DEFAULT 0,
    WorkerPollSeconds int NOT NULL CONSTRAINT DF_SilaWebSettings_Poll DEFAULT 3,
    PausedCode nvarchar(60) NULL,
    LastWorkerUtc datetime2(0) NULL,
    WakeRequestedUtc datetime2(3) NULL,
    WakeRequestedBy bigint NULL,
    PublicPriceEnabled bit NOT NULL CONSTRAINT DF_SilaWebSettings_Price DEFAULT 0,
    ShareLinksEnabled bit NOT NULL CONSTRAINT DF_SilaWebSettings_Share DEFAULT 0,
    ShareLinkDays int NOT NULL CONSTRAINT DF_SilaWebSettings_ShareDays DEFAULT 7,
    DictationEngine varchar(10) NULL,
    LastAssistantUtc datetime2(0) NULL,
    AssistantState varchar(40) NULL,
    AssistantQuotaTier varchar(10) NULL,
    AssistantDayLimitUsd decimal(12,4) NULL,
    AssistantDayUsedUsd decimal(12,4) NULL,
    AssistantMonthLimitUsd decimal(12,4) NULL,
    AssistantMonthUsedUsd decimal(12,4) NULL,
    AssistantQuotaScope varchar(10) NULL,
    SeatsRoute varchar(20) NULL,
    SeatsWebTotal int NULL,
    SeatsWebFree int NULL,
    SeatsAiTotal int NULL,
    SeatsAiFree int NULL,
    SeatsOverflow int NULL,
    SeatsCheckedUtc datetime2(0) NULL,
    UpdatedBy bigint NULL,
    UpdatedAt datetime2(0) NOT NULL CONSTRAINT DF_SilaWebSettings_UpdatedAt DEFAULT SYSUTCDATETIME());
GO
IF NOT EXISTS(SELECT 1 FROM sila_web.Settings WHERE Id=1) INSERT sila_web.Settings(Id) VALUES(1);
GO
IF OBJECT_ID(N'sila_web.Audit',N'U') IS NULL
CREATE TABLE sila_web.Audit(
    AuditID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_SilaWebAudit PRIMARY KEY,
    Actor bigint NOT NULL,
    Action nvarchar(60) NOT NULL,
    EntityID nvarchar(100) NOT NULL CONSTRAINT DF_SilaWebAudit_Entity DEFAULT N'',
    Detail nvarchar(max) NULL,
    AtUtc datetime2(3) NOT NULL CONSTRAINT DF_SilaWebAudit_At DEFAULT SYSUTCDATETIME());
GO
IF OBJECT_ID(N'sila_web.UserAccess',N'U') IS NULL
CREATE TABLE sila_web.UserAccess(
    UserNo bigint NOT NULL CONSTRAINT PK_SilaWebUserAccess PRIMARY KEY,
    WebEnabled bit NOT NULL CONSTRAINT DF_SilaWebUserAccess_Web DEFAULT 0,
    AiEnabled bit NOT NULL CONSTRAINT DF_SilaWebUserAccess_Ai DEFAULT 0,
    WebSeatUtc datetime2(0) NULL,
    AiSeatUtc datetime2(0) NULL,
    WebSeatOverflow bit NOT NULL CONSTRAINT DF_SilaWebUserAccess_WebOver DEFAULT 0,
    AiSeatOverflow bit NOT NULL CONSTRAINT DF_SilaWebUserAccess_AiOver DEFAULT 0,
    UpdatedBy bigint NULL,
    UpdatedAt datetime2(0) NOT NULL CONSTRAINT DF_SilaWebUserAccess_UpdatedAt DEFAULT SYSUTCDATETIME());
GO
IF OBJECT_ID(N'sila_web.Session',N'U') IS NULL
CREATE TABLE sila_web.Session(
    SessionID uniqueidentifier NOT NULL CONSTRAINT PK_SilaWebSession PRIMARY KEY,
    UserNo bigint NOT NULL,
    BranchID bigint NULL,
    Origin varchar(10) NULL,
    ClientLabel nvarchar(100) NULL,
    CreatedUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebSession_Created DEFAULT SYSUTCDATETIME(),
    ExpiresUtc datetime2(0) NOT NULL,
    RevokedUtc datetime2(0) NULL,
    RevokedBy bigint NULL,
    RevokedReason nvarchar(60) NULL);
GO
IF OBJECT_ID(N'sila_web.LoginAttempt',N'U') IS NULL
CREATE TABLE sila_web.LoginAttempt(
    AttemptID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_SilaWebLoginAttempt PRIMARY KEY,
    UserName nvarchar(100) NULL,
    Succeeded bit NOT NULL CONSTRAINT DF_SilaWebLoginAttempt_Ok DEFAULT 0,
    AttemptUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebLoginAttempt_At DEFAULT SYSUTCDATETIME());
GO
IF OBJECT_ID(N'sila_web.Request',N'U') IS NULL
CREATE TABLE sila_web.Request(
    RequestID uniqueidentifier NOT NULL CONSTRAINT PK_SilaWebRequest PRIMARY KEY,
    UserNo bigint NOT NULL,
    SessionID uniqueidentifier NULL,
    Kind varchar(60) NOT NULL,
    Payload nvarchar(max) NULL,
    PayloadHash varbinary(32) NULL,
    State varchar(20) NOT NULL CONSTRAINT DF_SilaWebRequest_State DEFAULT 'pending',
    Attempts int NOT NULL CONSTRAINT DF_SilaWebRequest_Attempts DEFAULT 0,
    NextAttemptUtc datetime2(3) NOT NULL CONSTRAINT DF_SilaWebRequest_Next DEFAULT SYSUTCDATETIME(),
    ReceivedUtc datetime2(3) NOT NULL CONSTRAINT DF_SilaWebRequest_Received DEFAULT SYSUTCDATETIME(),
    ProcessedUtc datetime2(3) NULL,
    ErrorCode nvarchar(150) NULL,
    ErrorField nvarchar(100) NULL,
    ErrorMessage nvarchar(1000) NULL,
    ErrorStack nvarchar(max) NULL,
    SheetID bigint NULL,
    DocumentID bigint NULL,
    DocumentNo nvarchar(200) NULL,
    QaidID bigint NULL,
    ResultCode varchar(60) NULL,
    ResultJson nvarchar(max) NULL,
    LastActor bigint NULL,
    Origin varchar(10) NOT NULL CONSTRAINT DF_SilaWebRequest_Origin DEFAULT 'web',
    App varchar(32) NULL,
    OfflineDevice varchar(3) NULL,
    OfflineRef nvarchar(40) NULL,
    Seq bigint NULL,
    CapturedUtc datetime2(3) NULL,
    LocalDate date NULL,
    BranchID bigint NULL,
    ProjectID bigint NULL,
    ReplacesRequestID uniqueidentifier NULL,
    SupersededBy uniqueidentifier NULL,
    AdminEdited bit NOT NULL CONSTRAINT DF_SilaWebRequest_AdminEdited DEFAULT 0);
GO
IF OBJECT_ID(N'sila_web.WorkerLease',N'U') IS NULL
CREATE TABLE sila_web.WorkerLease(
    Id int NOT NULL CONSTRAINT PK_SilaWebWorkerLease PRIMARY KEY,
    Token uniqueidentifier NULL,
    UntilUtc datetime2(3) NULL,
    Machine nvarchar(128) NULL,
    ProcessKind varchar(10) NULL,
    LastState nvarchar(300) NULL,
    LastCycleUtc datetime2(0) NULL);
GO
IF NOT EXISTS(SELECT 1 FROM sila_web.WorkerLease WHERE Id=1) INSERT sila_web.WorkerLease(Id) VALUES(1);
GO
IF OBJECT_ID(N'sila_web.PosDevice',N'U') IS NULL
CREATE TABLE sila_web.PosDevice(
    DeviceCode int NOT NULL CONSTRAINT PK_SilaWebPosDevice PRIMARY KEY,
    DeviceKey uniqueidentifier NOT NULL CONSTRAINT DF_SilaWebPosDevice_Key DEFAULT NEWID(),
    UserNo bigint NOT NULL CONSTRAINT DF_SilaWebPosDevice_User DEFAULT 0,
    Kind varchar(10) NOT NULL CONSTRAINT DF_SilaWebPosDevice_Kind DEFAULT 'pos',
    Machine nvarchar(128) NULL,
    DeviceName nvarchar(60) NULL,
    KitchenStation nvarchar(60) NULL,
    AgentTokenHash varbinary(32) NULL,
    SignKey nvarchar(max) NULL,
    LastSeq bigint NOT NULL CONSTRAINT DF_SilaWebPosDevice_Seq DEFAULT 0,
    GapCount int NOT NULL CONSTRAINT DF_SilaWebPosDevice_Gap DEFAULT 0,
    Stopped bit NOT NULL CONSTRAINT DF_SilaWebPosDevice_Stopped DEFAULT 0,
    StoppedUtc datetime2(0) NULL,
    Released bit NOT NULL CONSTRAINT DF_SilaWebPosDevice_Released DEFAULT 0,
    ReferenceSinceUtc datetime2(0) NULL,
    ReferenceAsOfUtc datetime2(0) NULL,
    LastSeenUtc datetime2(0) NULL,
    CreatedUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebPosDevice_Created DEFAULT SYSUTCDATETIME());
GO
IF OBJECT_ID(N'sila_web.DesktopOfflineKey',N'U') IS NULL
CREATE TABLE sila_web.DesktopOfflineKey(
    Id int NOT NULL CONSTRAINT PK_SilaWebDesktopOfflineKey PRIMARY KEY,
    PublicKey nvarchar(max) NOT NULL,
    PrivateKey nvarchar(max) NOT NULL,
    CreatedUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebDesktopOfflineKey_Created DEFAULT SYSUTCDATETIME());
GO
IF OBJECT_ID(N'sila_web.DesktopOfflineUser',N'U') IS NULL
CREATE TABLE sila_web.DesktopOfflineUser(
    UserNo bigint NOT NULL CONSTRAINT PK_SilaWebDesktopOfflineUser PRIMARY KEY,
    Excluded bit NOT NULL CONSTRAINT DF_SilaWebDesktopOfflineUser_Excluded DEFAULT 0,
    UpdatedBy bigint NULL,
    UpdatedUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebDesktopOfflineUser_Updated DEFAULT SYSUTCDATETIME());
GO
IF OBJECT_ID(N'sila_web.DesktopCostReplay',N'U') IS NULL
CREATE TABLE sila_web.DesktopCostReplay(
    SheetID bigint NOT NULL,
    DocumentID bigint NOT NULL,
    UserNo bigint NOT NULL,
    NotedUtc datetime2(3) NOT NULL CONSTRAINT DF_SilaWebDesktopCostReplay_Noted DEFAULT SYSUTCDATETIME(),
    CONSTRAINT PK_SilaWebDesktopCostReplay PRIMARY KEY(SheetID,DocumentID));
GO
IF OBJECT_ID(N'sila_web.DocumentOrigin',N'U') IS NULL
CREATE TABLE sila_web.DocumentOrigin(
    SheetID bigint NOT NULL,
    DocumentID bigint NOT NULL,
    Family varchar(30) NOT NULL,
    UserNo bigint NOT NULL,
    RequestID uniqueidentifier NULL,
    CreatedUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebDocumentOrigin_Created DEFAULT SYSUTCDATETIME(),
    CONSTRAINT PK_SilaWebDocumentOrigin PRIMARY KEY(SheetID,DocumentID));
GO
IF OBJECT_ID(N'sila_web.ShiftAction',N'U') IS NULL
CREATE TABLE sila_web.ShiftAction(
    RequestID uniqueidentifier NOT NULL,
    Kind varchar(10) NOT NULL,
    UserNo bigint NOT NULL,
    ShiftID bigint NOT NULL CONSTRAINT DF_SilaWebShiftAction_Shift DEFAULT 0,
    BaseShiftID bigint NOT NULL CONSTRAINT DF_SilaWebShiftAction_Base DEFAULT 0,
    State varchar(20) NOT NULL CONSTRAINT DF_SilaWebShiftAction_State DEFAULT 'pending',
    DoneUtc datetime2(0) NULL,
    CONSTRAINT PK_SilaWebShiftAction PRIMARY KEY(RequestID,Kind));
GO
IF OBJECT_ID(N'sila_web.PayrollAction',N'U') IS NULL
CREATE TABLE sila_web.PayrollAction(
    RequestID uniqueidentifier NOT NULL CONSTRAINT PK_SilaWebPayrollAction PRIMARY KEY,
    UserNo bigint NOT NULL,
    PayrollRunID bigint NOT NULL CONSTRAINT DF_SilaWebPayrollAction_Run DEFAULT 0,
    BaseRunID bigint NOT NULL CONSTRAINT DF_SilaWebPayrollAction_Base DEFAULT 0,
    State varchar(20) NOT NULL CONSTRAINT DF_SilaWebPayrollAction_State DEFAULT 'pending',
    DoneUtc datetime2(0) NULL);
GO
IF OBJECT_ID(N'sila_web.AssetAction',N'U') IS NULL
CREATE TABLE sila_web.AssetAction(
    RequestID uniqueidentifier NOT NULL CONSTRAINT PK_SilaWebAssetAction PRIMARY KEY,
    UserNo bigint NOT NULL,
    FixedAssetID bigint NOT NULL,
    MovementType int NOT NULL,
    MovementID bigint NOT NULL CONSTRAINT DF_SilaWebAssetAction_Movement DEFAULT 0,
    BaseMovementID bigint NOT NULL CONSTRAINT DF_SilaWebAssetAction_Base DEFAULT 0,
    State varchar(20) NOT NULL CONSTRAINT DF_SilaWebAssetAction_State DEFAULT 'pending',
    DoneUtc datetime2(0) NULL);
GO
IF OBJECT_ID(N'sila_web.MessageAction',N'U') IS NULL
CREATE TABLE sila_web.MessageAction(
    RequestID uniqueidentifier NOT NULL CONSTRAINT PK_SilaWebMessageAction PRIMARY KEY,
    UserNo bigint NOT NULL,
    Kind varchar(40) NOT NULL,
    Channel varchar(20) NOT NULL,
    AccountID bigint NULL,
    SheetID bigint NULL,
    DocumentID bigint NULL,
    Recipient nvarchar(100) NULL,
    MessageText nvarchar(max) NULL,
    OutboxId bigint NULL,
    State varchar(20) NOT NULL CONSTRAINT DF_SilaWebMessageAction_State DEFAULT 'pending',
    ErrorCode nvarchar(150) NULL,
    ErrorText nvarchar(1000) NULL,
    CreatedUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebMessageAction_Created DEFAULT SYSUTCDATETIME(),
    DoneUtc datetime2(0) NULL);
GO
IF OBJECT_ID(N'sila_web.MessagingStatus',N'U') IS NULL
CREATE TABLE sila_web.MessagingStatus(
    Id int NOT NULL CONSTRAINT PK_SilaWebMessagingStatus PRIMARY KEY,
    WhatsAppReady bit NOT NULL CONSTRAINT DF_SilaWebMessagingStatus_Ready DEFAULT 0,
    WhatsAppReason nvarchar(400) NULL,
    CheckedUtc datetime2(0) NULL);
GO
IF NOT EXISTS(SELECT 1 FROM sila_web.MessagingStatus WHERE Id=1) INSERT sila_web.MessagingStatus(Id) VALUES(1);
GO
IF OBJECT_ID(N'sila_web.FinancialMessageSnapshot',N'U') IS NULL
CREATE TABLE sila_web.FinancialMessageSnapshot(
    RequestID uniqueidentifier NOT NULL CONSTRAINT PK_SilaWebFinancialMessageSnapshot PRIMARY KEY,
    UserNo bigint NOT NULL,
    SessionID uniqueidentifier NOT NULL,
    AccountID bigint NOT NULL,
    Channel varchar(20) NOT NULL,
    Kind nvarchar(40) NOT NULL,
    Recipient nvarchar(100) NULL,
    MessageText nvarchar(max) NULL,
    AmountText nvarchar(100) NULL,
    Pdf varbinary(max) NULL,
    FileName nvarchar(200) NULL,
    AuthorityJson nvarchar(max) NULL,
    CreatedUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebFinancialMessageSnapshot_Created DEFAULT SYSUTCDATETIME());
GO
IF OBJECT_ID(N'sila_web.PrintJob',N'U') IS NULL
CREATE TABLE sila_web.PrintJob(
    JobID uniqueidentifier NOT NULL CONSTRAINT PK_SilaWebPrintJob PRIMARY KEY,
    UserNo bigint NOT NULL,
    SessionID uniqueidentifier NULL,
    Kind varchar(30) NOT NULL,
    State varchar(20) NOT NULL CONSTRAINT DF_SilaWebPrintJob_State DEFAULT 'pending',
    SheetID bigint NULL,
    DocumentID bigint NULL,
    AccountID bigint NULL,
    FromDate date NULL,
    ToDate date NULL,
    ReportKey varchar(60) NULL,
    Event varchar(20) NULL,
    Params nvarchar(max) NULL,
    Json nvarchar(max) NULL,
    Pdf varbinary(max) NULL,
    PaperName nvarchar(60) NULL,
    FileName nvarchar(200) NULL,
    Output varchar(10) NULL,
    ErrorCode nvarchar(150) NULL,
    CreatedUtc datetime2(3) NOT NULL CONSTRAINT DF_SilaWebPrintJob_Created DEFAULT SYSUTCDATETIME(),
    DoneUtc datetime2(3) NULL);
GO
IF OBJECT_ID(N'sila_web.PrintTicket',N'U') IS NULL
CREATE TABLE sila_web.PrintTicket(
    JobID uniqueidentifier NOT NULL,
    TicketNo int NOT NULL,
    Printer nvarchar(200) NULL,
    Role varchar(20) NULL,
    Pages int NULL,
    Pdf varbinary(max) NULL,
    CONSTRAINT PK_SilaWebPrintTicket PRIMARY KEY(JobID,TicketNo));
GO
IF OBJECT_ID(N'sila_web.Branding',N'U') IS NULL
CREATE TABLE sila_web.Branding(
    Id int NOT NULL CONSTRAINT PK_SilaWebBranding PRIMARY KEY,
    Logo varbinary(max) NULL,
    LogoType varchar(40) NULL,
    LogoHash varbinary(32) NULL,
    UpdatedUtc datetime2(0) NULL);
GO
IF NOT EXISTS(SELECT 1 FROM sila_web.Branding WHERE Id=1) INSERT sila_web.Branding(Id) VALUES(1);
GO
IF OBJECT_ID(N'sila_web.ShareLink',N'U') IS NULL
CREATE TABLE sila_web.ShareLink(
    ShareLinkID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_SilaWebShareLink PRIMARY KEY,
    TokenHash varbinary(32) NOT NULL,
    Kind varchar(20) NOT NULL,
    UserNo bigint NOT NULL,
    SheetID bigint NULL,
    DocumentID bigint NULL,
    AccountID bigint NULL,
    FromDate date NULL,
    ToDate date NULL,
    ReportKey varchar(60) NULL,
    Params nvarchar(max) NULL,
    Pdf varbinary(max) NULL,
    FileName nvarchar(200) NULL,
    PartyName nvarchar(300) NULL,
    CurrencyName nvarchar(100) NULL,
    Note nvarchar(500) NULL,
    OpeningBalance decimal(18,3) NULL,
    TotalDebit decimal(18,3) NULL,
    TotalCredit decimal(18,3) NULL,
    ClosingBalance decimal(18,3) NULL,
    DocumentNo nvarchar(200) NULL,
    DocumentDate date NULL,
    Total decimal(18,3) NULL,
    Discount decimal(18,3) NULL,
    Net decimal(18,3) NULL,
    Paid decimal(18,3) NULL,
    Remaining decimal(18,3) NULL,
    LinesTruncated bit NOT NULL CONSTRAINT DF_SilaWebShareLink_Truncated DEFAULT 0,
    PrivacyGeneration bigint NULL,
    CreatedUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebShareLink_Created DEFAULT SYSUTCDATETIME(),
    ExpiresUtc datetime2(0) NOT NULL,
    RevokedUtc datetime2(0) NULL);
GO
IF OBJECT_ID(N'sila_web.ShareLinkLine',N'U') IS NULL
CREATE TABLE sila_web.ShareLinkLine(
    ShareLinkID bigint NOT NULL,
    RowNo int NOT NULL,
    LineDate date NULL,
    Title nvarchar(400) NULL,
    Detail nvarchar(500) NULL,
    FinancialDebit decimal(18,3) NULL,
    FinancialCredit decimal(18,3) NULL,
    Quantity decimal(18,3) NULL,
    Unit nvarchar(60) NULL,
    Price decimal(18,3) NULL,
    Amount decimal(18,3) NULL,
    SheetID bigint NULL,
    DocumentID bigint NULL,
    Family varchar(30) NULL,
    CONSTRAINT PK_SilaWebShareLinkLine PRIMARY KEY(ShareLinkID,RowNo));
GO
IF OBJECT_ID(N'sila_web.ArchiveUploadToken',N'U') IS NULL
CREATE TABLE sila_web.ArchiveUploadToken(
    TokenHash varbinary(32) NOT NULL CONSTRAINT PK_SilaWebArchiveUploadToken PRIMARY KEY,
    UserNo bigint NOT NULL,
    DocumentType bigint NOT NULL,
    DocumentID bigint NOT NULL,
    SourceKey nvarchar(100) NULL,
    Title nvarchar(200) NULL,
    MaxFiles int NOT NULL CONSTRAINT DF_SilaWebArchiveUploadToken_Max DEFAULT 20,
    CreatedUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebArchiveUploadToken_Created DEFAULT SYSUTCDATETIME(),
    ExpiresUtc datetime2(0) NOT NULL,
    ClosedUtc datetime2(0) NULL);
GO
IF OBJECT_ID(N'sila_web.ArchiveUpload',N'U') IS NULL
CREATE TABLE sila_web.ArchiveUpload(
    UploadID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_SilaWebArchiveUpload PRIMARY KEY,
    TokenHash varbinary(32) NOT NULL,
    FileName nvarchar(260) NOT NULL,
    Content varbinary(max) NULL,
    State varchar(20) NOT NULL CONSTRAINT DF_SilaWebArchiveUpload_State DEFAULT 'pending',
    FileID bigint NULL,
    ErrorCode nvarchar(150) NULL,
    ClaimedUtc datetime2(0) NULL,
    ClaimedBy nvarchar(100) NULL,
    ReceivedUtc datetime2(0) NOT NULL CONSTRAINT DF_SilaWebArchiveUpload_Received DEFAULT SYSUTCDATETIME(),
    DoneUtc datetime2(0) NULL);
GO
IF OBJECT_ID(N'sila_web.AssistantTurn',N'U') IS NULL
CREATE TABLE sila_web.AssistantTurn(
    TurnID uniqueidentifier NOT NULL CONSTRAINT PK_SilaWebAssistantTurn PRIMARY KEY,
    UserNo bigint NOT NULL,
    SessionID uniqueidentifier NULL,
    SourceTurnID uniqueidentifier NULL,
    Kind varchar(30) NULL,
    Input nvarchar(max) NULL,
    Context nvarchar(max) NULL,
    State varchar(20) NOT NULL CONSTRAINT DF_SilaWebAssistantTurn_State DEFAULT 'pending',
    Progress nvarchar(400) NULL,
    PartialText nvarchar(max) NULL,
    Reply nvarchar(max) NULL,
    ActionKeys nvarchar(400) NULL,
    ActionsConsumedUtc datetime2(3) NULL,
    ErrorCode varchar(60) NULL,
    LatencyMs int NULL,
    CostUsd decimal(12,6) NULL,
    ReceivedUtc datetime2(3) NOT NULL CONSTRAINT DF_SilaWebAssistantTurn_Received DEFAULT SYSUTCDATETIME(),
    StartedUtc datetime2(3) NULL,
    DoneUtc datetime2(3) NULL);
GO
IF OBJECT_ID(N'sila_web.AssistantLease',N'U') IS NULL
CREATE TABLE sila_web.AssistantLease(
    Id int NOT NULL CONSTRAINT PK_SilaWebAssistantLease PRIMARY KEY,
    Token uniqueidentifier NULL,
    UntilUtc datetime2(3) NULL);
GO
IF NOT EXISTS(SELECT 1 FROM sila_web.AssistantLease WHERE Id=1) INSERT sila_web.AssistantLease(Id) VALUES(1);
GO
IF OBJECT_ID(N'sila_web.AssistantAttachment',N'U') IS NULL
CREATE TABLE sila_web.AssistantAttachment(
    AttachmentID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_SilaWebAssistantAttachment PRIMARY KEY,
    TurnID uniqueidentifier NOT NULL,
    UserNo bigint NOT NULL,
    FileName nvarchar(260) NOT NULL,
    ContentType varchar(100) NULL,
    Content varbinary(max) NULL,
    CreatedUtc datetime2(3) NOT NULL CONSTRAINT DF_SilaWebAssistantAttachment_Created DEFAULT SYSUTCDATETIME(),
    ExpiresUtc datetime2(0) NOT NULL);
GO
IF OBJECT_ID(N'sila_web.FeatureLicense',N'U') IS NULL
CREATE TABLE sila_web.FeatureLicense(
    Feature varchar(30) NOT NULL CONSTRAINT PK_SilaWebFeatureLicense PRIMARY KEY
        CONSTRAINT CK_SilaWebFeatureLicense_Feature CHECK(Feature IN('costcenters','currency','serials','expiry')),
    Available bit NOT NULL CONSTRAINT DF_SilaWebFeatureLicense_Available DEFAULT 0,
    CheckedUtc datetime2(0) NULL);
GO
IF OBJECT_ID(N'sila_web.ModuleLicense',N'U') IS NULL
CREATE TABLE sila_web.ModuleLicense(
    Scope varchar(30) NOT NULL CONSTRAINT PK_SilaWebModuleLicense PRIMARY KEY
        CONSTRAINT CK_SilaWebModuleLicense_Scope CHECK(Scope IN('payroll','fixedassets','workorders','rooms','branches','projects')),
    Available bit NOT NULL CONSTRAINT DF_SilaWebModuleLicense_Available DEFAULT 0,
    CheckedUtc datetime2(0) NULL);
GO
IF OBJECT_ID(N'sila_web.UserCapability',N'U') IS NULL
CREATE TABLE sila_web.UserCapability(
    UserNo bigint NOT NULL,
    PermissionKey nvarchar(100) NOT NULL,
    Allowed bit NOT NULL,
    CONSTRAINT PK_SilaWebUserCapability PRIMARY KEY(UserNo,PermissionKey));
GO
IF OBJECT_ID(N'sila_web.UserCapabilitySync',N'U') IS NULL
CREATE TABLE sila_web.UserCapabilitySync(
    UserNo bigint NOT NULL CONSTRAINT PK_SilaWebUserCapabilitySync PRIMARY KEY,
    Hash varbinary(32) NULL,
    CheckedUtc datetime2(0) NULL);
GO
IF OBJECT_ID(N'sila_web.ReportCatalog',N'U') IS NULL
CREATE TABLE sila_web.ReportCatalog(
    ReportKey varchar(60) NOT NULL CONSTRAINT PK_SilaWebReportCatalog PRIMARY KEY,
    GroupKey varchar(40) NOT NULL,
    Title nvarchar(200) NOT NULL,
    Params nvarchar(max) NULL,
    Source varchar(10) NULL,
    FunctionName nvarchar(128) NULL,
    Columns nvarchar(max) NULL,
    DesktopForm nvarchar(100) NULL,
    Orientation varchar(10) NULL,
    SortOrder int NOT NULL CONSTRAINT DF_SilaWebReportCatalog_Sort DEFAULT 0,
    Enabled bit NOT NULL CONSTRAINT DF_SilaWebReportCatalog_Enabled DEFAULT 1);
GO
-- The session of the connection: the web server sets sila_web_session in SESSION_CONTEXT.
CREATE OR ALTER FUNCTION sila_web.v1_ctx()
RETURNS TABLE
AS RETURN
SELECT s.SessionID,s.UserNo,ISNULL(s.BranchID,0) BranchID
FROM sila_web.Session s
WHERE s.SessionID=TRY_CONVERT(uniqueidentifier,SESSION_CONTEXT(N'sila_web_session'))
  AND s.RevokedUtc IS NULL AND s.ExpiresUtc>SYSUTCDATETIME();
GO
CREATE OR ALTER VIEW sila_web.v1_user_capabilities
AS
SELECT c.PermissionKey CapabilityKey,c.Allowed
FROM sila_web.UserCapability c JOIN sila_web.v1_ctx() x ON x.UserNo=c.UserNo;
GO
-- The reports the web offers (the catalog ships empty: a report is added with its row); cost-only
-- columns stay hidden (no capability grants cost here).
CREATE OR ALTER VIEW sila_web.v1_report_catalog
AS
SELECT ReportKey,GroupKey,Title,Params,Source,FunctionName,Columns,DesktopForm,Orientation,SortOrder,
       CONVERT(bit,0) CanSeeCost
FROM sila_web.ReportCatalog WHERE Enabled=1;
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_dimension_context(@SessionID uniqueidentifier)
RETURNS TABLE
AS RETURN
SELECT CONVERT(bit,ISNULL(p.UseBranches,0)) BranchesOn,
       CONVERT(bigint,CASE WHEN ISNULL(p.UseBranches,0)=0 THEN 0 ELSE ISNULL(s.BranchID,0) END) CurrentBranchID,
       CONVERT(nvarchar(200),ISNULL((SELECT TOP(1) b.BranchName FROM dbo.TblBranch b WHERE b.BranchID=s.BranchID),N'')) CurrentBranchName,
       CONVERT(bigint,ISNULL((SELECT TOP(1) b.BranchID FROM dbo.TblBranch b WHERE b.IsMainBranch=1 AND ISNULL(b.Del,0)=0 ORDER BY b.BranchID),0)) MainBranchID,
       CONVERT(bit,ISNULL(p.UseProjects,0)) ProjectsOn,CONVERT(bit,0) ProjectRequired
FROM sila_web.Session s
OUTER APPLY(SELECT TOP(1) g.UseBranches,g.UseProjects FROM dbo.TblProgSetting g WHERE ISNULL(g.ProgGroupNo,0)=0 ORDER BY g.IDNumber) p
WHERE s.SessionID=@SessionID AND s.RevokedUtc IS NULL AND s.ExpiresUtc>SYSUTCDATETIME();
GO
CREATE OR ALTER FUNCTION sila_web.v1_desktop_admin_dimension_context(@SessionID uniqueidentifier)
RETURNS TABLE
AS RETURN
SELECT d.BranchesOn,d.CurrentBranchID,d.CurrentBranchName,d.MainBranchID,d.ProjectsOn,d.ProjectRequired
FROM sila_web.v1_core_dimension_context(@SessionID) d
JOIN sila_web.Session s ON s.SessionID=@SessionID AND s.Origin='desktop';
GO
-- The branches a session may work in: its own, and the user's allowed branches (a user with
-- none listed works in all).
CREATE OR ALTER FUNCTION sila_web.v1_core_work_branches(@SessionID uniqueidentifier)
RETURNS TABLE
AS RETURN
SELECT CONVERT(bigint,u.BranchID) BranchID,CONVERT(bit,0) AllBranches
FROM sila_web.Session s JOIN dbo.TblUserBranch u ON u.UserNo=s.UserNo AND ISNULL(u.Del,0)=0
WHERE s.SessionID=@SessionID
UNION
SELECT CONVERT(bigint,s.BranchID),CONVERT(bit,0) FROM sila_web.Session s WHERE s.SessionID=@SessionID AND ISNULL(s.BranchID,0)>0
UNION
SELECT CONVERT(bigint,0),CONVERT(bit,1) FROM sila_web.Session s
WHERE s.SessionID=@SessionID AND NOT EXISTS(SELECT 1 FROM dbo.TblUserBranch u WHERE u.UserNo=s.UserNo AND ISNULL(u.Del,0)=0);
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_allowed_branches(@SessionID uniqueidentifier)
RETURNS TABLE
AS RETURN
SELECT w.BranchID FROM sila_web.v1_core_work_branches(@SessionID) w WHERE w.AllBranches=0
UNION
SELECT CONVERT(bigint,b.BranchID) FROM dbo.TblBranch b
WHERE ISNULL(b.Del,0)=0 AND EXISTS(SELECT 1 FROM sila_web.v1_core_work_branches(@SessionID) w WHERE w.AllBranches=1);
GO
-- The sync centre's list: every request with the user's name and how its document stands
-- (the desktop may have posted, kept waiting or deleted it since).
CREATE OR ALTER VIEW sila_web.v1_admin_requests
AS
SELECT r.RequestID,r.UserNo,CONVERT(nvarchar(200),u.UserName) UserName,r.Kind,r.State,r.Attempts,r.NextAttemptUtc,
       r.ReceivedUtc,r.ProcessedUtc,r.CapturedUtc,r.ErrorCode,r.ErrorField,r.ErrorMessage,r.SheetID,r.DocumentID,
       r.DocumentNo,r.ResultCode,r.OfflineDevice,r.OfflineRef,r.ReplacesRequestID,r.SupersededBy,r.LastActor,
       CONVERT(varchar(10),CASE WHEN ISNULL(r.DocumentID,0)=0 THEN '' WHEN d.Del IS NULL THEN 'missing'
            WHEN d.Del=1 THEN 'deleted' WHEN d.Waiting=1 THEN 'waiting' ELSE 'posted' END) DocumentState,
       CONVERT(bit,CASE WHEN r.ErrorStack IS NULL THEN 0 ELSE 1 END) HasStack,
       r.Origin,r.ResultJson ReviewJson
FROM sila_web.Request r
LEFT JOIN dbo.TblUser u ON u.UserNo=r.UserNo
OUTER APPLY(SELECT TOP(1) x.Waiting,x.Del FROM(
    SELECT 1 Rank,CONVERT(int,ISNULL(f.DocumentWait,0)) Waiting,CONVERT(int,ISNULL(f.Del,0)) Del FROM dbo.TblFatora f WHERE f.FatoraID=r.DocumentID AND f.DocumentType=r.SheetID
    UNION ALL SELECT 2,CONVERT(int,ISNULL(e.DocumentWait,0)),CONVERT(int,ISNULL(e.Del,0)) FROM dbo.TblEsal e WHERE e.EsalID=r.DocumentID AND e.DocumentType=r.SheetID
    UNION ALL SELECT 3,CONVERT(int,ISNULL(t.DocumentWait,0)),CONVERT(int,ISNULL(t.Del,0)) FROM dbo.TblFinancialTxn t WHERE t.FinancialTxnID=r.DocumentID AND t.DocumentType=r.SheetID
    UNION ALL SELECT 4,CONVERT(int,ISNULL(q.DocumentWait,0)),CONVERT(int,ISNULL(q.Del,0)) FROM dbo.TblQaidNo q WHERE q.DocumentID=r.DocumentID AND q.DocumentType=r.SheetID) x
    ORDER BY x.Rank) d;
GO
-- Stopping, resuming and naming a desktop device, and choosing who may work offline, are the
-- administrator's (51702 otherwise); 51701 is a device that isn't prepared here.
CREATE OR ALTER PROCEDURE sila_web.v1_desktop_device_stop
    @DeviceKey uniqueidentifier,@Stop bit,@Actor bigint
AS
BEGIN
    SET NOCOUNT ON;
    IF @Actor<>0 AND NOT EXISTS(SELECT 1 FROM dbo.TblUser u JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@Actor AND ISNULL(g.BarSecurity,0)<>0)
        THROW 51702,'WEB_DESKTOP_NOT_ADMIN',1;
    UPDATE sila_web.PosDevice SET Stopped=@Stop,StoppedUtc=CASE WHEN @Stop=1 THEN SYSUTCDATETIME() END
    WHERE DeviceKey=@DeviceKey AND Kind='desktop' AND Released=0;
    IF @@ROWCOUNT=0 THROW 51701,'WEB_DESKTOP_DEVICE_INVALID',1;
    INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(@Actor,CASE WHEN @Stop=1 THEN N'desktop_stop' ELSE N'desktop_resume' END,CONVERT(nvarchar(100),@DeviceKey));
END
GO
-- Answers the device's code and the name saved (NULL when cleared).
CREATE OR ALTER PROCEDURE sila_web.v1_desktop_device_name
    @DeviceKey uniqueidentifier,@Name nvarchar(60),@Actor bigint
AS
BEGIN
    SET NOCOUNT ON;
    IF @Actor<>0 AND NOT EXISTS(SELECT 1 FROM dbo.TblUser u JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@Actor AND ISNULL(g.BarSecurity,0)<>0)
        THROW 51702,'WEB_DESKTOP_NOT_ADMIN',1;
    UPDATE sila_web.PosDevice SET DeviceName=NULLIF(LTRIM(RTRIM(@Name)),N'') WHERE DeviceKey=@DeviceKey AND Kind='desktop' AND Released=0;
    IF @@ROWCOUNT=0 THROW 51701,'WEB_DESKTOP_DEVICE_INVALID',1;
    INSERT sila_web.Audit(Actor,Action,EntityID,Detail) VALUES(@Actor,N'desktop_name',CONVERT(nvarchar(100),@DeviceKey),@Name);
    SELECT CONVERT(int,DeviceCode) DeviceCode,CONVERT(nvarchar(60),DeviceName) DeviceName FROM sila_web.PosDevice WHERE DeviceKey=@DeviceKey AND Kind='desktop';
END
GO
-- A desktop device reports the span of reference data it holds; answers how many devices took it.
CREATE OR ALTER PROCEDURE sila_web.v1_desktop_device_reference
    @DeviceKey uniqueidentifier,@Action varchar(10),@SinceUtc datetime2(0),@AsOfUtc datetime2(0)
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE sila_web.PosDevice SET ReferenceSinceUtc=@SinceUtc,ReferenceAsOfUtc=@AsOfUtc,LastSeenUtc=SYSUTCDATETIME()
    WHERE DeviceKey=@DeviceKey AND Kind='desktop' AND Released=0;
    SELECT CONVERT(int,@@ROWCOUNT);
END
GO
-- Whether a user may work offline on the company's desktops (51705: no such user).
CREATE OR ALTER PROCEDURE sila_web.v1_desktop_user_offline
    @UserNo bigint,@Allowed bit,@Actor bigint
AS
BEGIN
    SET NOCOUNT ON;
    IF @Actor<>0 AND NOT EXISTS(SELECT 1 FROM dbo.TblUser u JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@Actor AND ISNULL(g.BarSecurity,0)<>0)
        THROW 51702,'WEB_DESKTOP_NOT_ADMIN',1;
    IF @UserNo<=0 OR NOT EXISTS(SELECT 1 FROM dbo.TblUser WHERE UserNo=@UserNo) THROW 51705,'WEB_DESKTOP_USER_INVALID',1;
    UPDATE sila_web.DesktopOfflineUser SET Excluded=CASE WHEN @Allowed=1 THEN 0 ELSE 1 END,UpdatedBy=@Actor,UpdatedUtc=SYSUTCDATETIME() WHERE UserNo=@UserNo;
    IF @@ROWCOUNT=0 INSERT sila_web.DesktopOfflineUser(UserNo,Excluded,UpdatedBy) VALUES(@UserNo,CASE WHEN @Allowed=1 THEN 0 ELSE 1 END,@Actor);
    INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(@Actor,CASE WHEN @Allowed=1 THEN N'desktop_user_on' ELSE N'desktop_user_off' END,CONVERT(nvarchar(100),@UserNo));
END
GO
-- A desktop device's registration: its code, its next sequence number and the company key.
-- Refusals carry the numbers the caller maps: 51700 web off, 51701 device released, 51702 the
-- user is no administrator (as the web's own administration demands).
CREATE OR ALTER PROCEDURE sila_web.v1_desktop_device_register
    @DeviceKey uniqueidentifier,@UserNo bigint,@Machine varchar(128),@SignKey nvarchar(max),
    @CompanyPublicKey nvarchar(max)=NULL,@CompanyPrivateKey nvarchar(max)=NULL
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS(SELECT 1 FROM sila_web.Settings WHERE Id=1 AND Enabled=1) THROW 51700,'WEB_DESKTOP_DISABLED',1;
    IF @UserNo<>0 AND NOT EXISTS(SELECT 1 FROM dbo.TblUser u JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@UserNo AND ISNULL(g.BarSecurity,0)<>0)
        THROW 51702,'WEB_DESKTOP_NOT_ADMIN',1;
    IF EXISTS(SELECT 1 FROM sila_web.PosDevice WHERE DeviceKey=@DeviceKey AND Kind='desktop' AND Released=1) THROW 51701,'WEB_DESKTOP_DEVICE_INVALID',1;
    IF NOT EXISTS(SELECT 1 FROM sila_web.DesktopOfflineKey WHERE Id=1)
    BEGIN
        IF @CompanyPublicKey IS NULL OR @CompanyPrivateKey IS NULL THROW 51701,'WEB_DESKTOP_KEY_MISSING',1;
        INSERT sila_web.DesktopOfflineKey(Id,PublicKey,PrivateKey) VALUES(1,@CompanyPublicKey,@CompanyPrivateKey);
    END
    IF EXISTS(SELECT 1 FROM sila_web.PosDevice WHERE DeviceKey=@DeviceKey AND Kind='desktop')
        UPDATE sila_web.PosDevice SET UserNo=@UserNo,Machine=@Machine,SignKey=@SignKey,LastSeenUtc=SYSUTCDATETIME()
        WHERE DeviceKey=@DeviceKey AND Kind='desktop';
    ELSE
        INSERT sila_web.PosDevice(DeviceCode,DeviceKey,UserNo,Kind,Machine,SignKey,LastSeenUtc)
        SELECT ISNULL(MAX(DeviceCode),0)+1,@DeviceKey,@UserNo,'desktop',@Machine,@SignKey,SYSUTCDATETIME() FROM sila_web.PosDevice WITH(UPDLOCK,HOLDLOCK);
    INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(@UserNo,N'desktop_register',CONVERT(nvarchar(100),@DeviceKey));
    SELECT d.DeviceCode,d.LastSeq+1 NextSeq,k.PublicKey CompanyPublicKey
    FROM sila_web.PosDevice d CROSS JOIN sila_web.DesktopOfflineKey k
    WHERE d.DeviceKey=@DeviceKey AND d.Kind='desktop' AND k.Id=1;
END
GO
-- One offline entry of a desktop device into the request queue; answers its Status
-- ('received' or 'already_received'). 51700 web off and 51701 device unknown stop the run;
-- 51705 stopped device and 51411 a different entry under the same id refuse the entry.
CREATE OR ALTER PROCEDURE sila_web.v1_desktop_submit
    @DeviceKey uniqueidentifier,@UserNo bigint,@BranchID bigint,@RequestID uniqueidentifier,@Kind varchar(40),
    @Payload nvarchar(max),@Seq bigint,@PrevSeal varchar(64),@Seal varchar(64),@Signature varchar(1024),@App varchar(32),
    @CapturedUtc datetime2(3),@LocalDate date,@Voided bit,@DepositUtc datetime2(3)=NULL
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @code int,@stopped bit,@last bigint,@device varchar(3),@hash varbinary(32);
    IF NOT EXISTS(SELECT 1 FROM sila_web.Settings WHERE Id=1 AND Enabled=1) THROW 51700,'WEB_DESKTOP_DISABLED',1;
    SELECT @code=DeviceCode,@stopped=Stopped,@last=LastSeq FROM sila_web.PosDevice WITH(UPDLOCK,HOLDLOCK)
    WHERE DeviceKey=@DeviceKey AND Kind='desktop' AND Released=0;
    IF @code IS NULL THROW 51701,'WEB_DESKTOP_DEVICE_INVALID',1;
    SET @hash=HASHBYTES('SHA2_256',CONVERT(varbinary(max),@Payload));
    IF EXISTS(SELECT 1 FROM sila_web.Request WHERE RequestID=@RequestID)
    BEGIN
        IF EXISTS(SELECT 1 FROM sila_web.Request WHERE RequestID=@RequestID AND PayloadHash=@hash) BEGIN SELECT 'already_received' Status; RETURN; END;
        THROW 51411,'WEB_REQUEST_CONFLICT',1;
    END
    IF @stopped=1 THROW 51705,'WEB_DESKTOP_DEVICE_STOPPED',1;
    SET @device=CASE WHEN @code>=100 THEN CONVERT(varchar(3),@code) ELSE RIGHT('0'+CONVERT(varchar(3),@code),2) END;
    INSERT sila_web.Request(RequestID,UserNo,Kind,Payload,PayloadHash,State,Origin,App,OfflineDevice,OfflineRef,Seq,CapturedUtc,LocalDate,BranchID)
    VALUES(@RequestID,@UserNo,@Kind,@Payload,@hash,CASE WHEN @Voided=1 THEN 'cancelled' ELSE 'pending' END,'desktop',@App,
           @device,CONVERT(nvarchar(40),@Seq),@Seq,@CapturedUtc,@LocalDate,NULLIF(@BranchID,0));
    UPDATE sila_web.PosDevice SET LastSeq=CASE WHEN @Seq>LastSeq THEN @Seq ELSE LastSeq END,
        GapCount=GapCount+CASE WHEN @Seq>@last+1 THEN 1 ELSE 0 END,LastSeenUtc=SYSUTCDATETIME()
    WHERE DeviceCode=@code;
    SELECT 'received' Status;
END
GO
-- The state of a device's requests, for the ids (a JSON array) it asks about.
CREATE OR ALTER PROCEDURE sila_web.v1_desktop_status
    @DeviceKey uniqueidentifier,@RequestIDs nvarchar(max)
AS
BEGIN
    SET NOCOUNT ON;
    SELECT r.RequestID,r.State,r.ErrorCode,r.ResultCode,r.DocumentNo
    FROM sila_web.Request r
    JOIN sila_web.PosDevice d ON d.DeviceKey=@DeviceKey AND d.Kind='desktop'
    WHERE r.Origin='desktop' AND r.OfflineDevice=CASE WHEN d.DeviceCode>=100 THEN CONVERT(varchar(3),d.DeviceCode) ELSE RIGHT('0'+CONVERT(varchar(3),d.DeviceCode),2) END
      AND CHARINDEX(LOWER(CONVERT(varchar(36),r.RequestID)),LOWER(@RequestIDs))>0;
END
GO
-- Edit stamps: a web edit carries back the stamp it read; a different stamp means the record
-- changed on the desktop meanwhile.
CREATE OR ALTER FUNCTION sila_web.v1_core_invoice_stamp(@SheetID bigint,@DocumentID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(f.FatoraID,N'|',f.DocumentType,N'|',f.DocumentNo,N'|',CONVERT(nvarchar(30),f.DocumentDate,126),N'|',
       f.FatoraAlsafy,N'|',f.FatoraAlmadfo,N'|',f.DocumentWait,N'|',f.Del)),2) EditStamp
FROM dbo.TblFatora f WHERE f.DocumentType=@SheetID AND f.FatoraID=@DocumentID;
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_receipt_stamp(@SheetID bigint,@DocumentID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(e.EsalID,N'|',e.DocumentType,N'|',e.DocumentNo,N'|',CONVERT(nvarchar(30),e.DocumentDate,126),N'|',
       e.EsalAlQema,N'|',e.DocumentWait,N'|',e.Del)),2) EditStamp
FROM dbo.TblEsal e WHERE e.DocumentType=@SheetID AND e.EsalID=@DocumentID;
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_journal_stamp(@SheetID bigint,@DocumentID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(q.QaidID,N'|',q.DocumentType,N'|',q.DocumentID,N'|',q.DocumentNo,N'|',CONVERT(nvarchar(30),q.DocumentDate,126),N'|',
       q.DocumentWait,N'|',q.Del,N'|',l.Lines,N'|',l.Debit,N'|',l.Credit)),2) EditStamp
FROM dbo.TblQaidNo q
CROSS APPLY(SELECT COUNT(*) Lines,SUM(ISNULL(x.ma,0)) Debit,SUM(ISNULL(x.da,0)) Credit FROM dbo.TblQaid x WHERE x.QaidID=q.QaidID AND ISNULL(x.Del,0)<>1) l
WHERE q.DocumentType=@SheetID AND q.DocumentID=@DocumentID;
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_financialtxn_stamp(@SheetID bigint,@DocumentID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(f.FinancialTxnID,N'|',f.DocumentType,N'|',f.HeaderTreeID,N'|',f.QaidID,N'|',f.Del)),2) EditStamp
FROM dbo.TblFinancialTxn f WHERE f.DocumentType=@SheetID AND f.FinancialTxnID=@DocumentID;
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_item_stamp(@ItemID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(i.ItemID,N'|',i.ItemName)),2) Stamp FROM dbo.TblItem i WHERE i.ItemID=@ItemID;
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_branch_stamp(@BranchID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(b.BranchID,N'|',b.BranchName)),2) Stamp FROM dbo.TblBranch b WHERE b.BranchID=@BranchID;
GO
CREATE OR ALTER FUNCTION sila_web.v1_core_project_stamp(@ProjectID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(64),HASHBYTES('SHA2_256',CONCAT(p.ProjectID,N'|',p.ProjectNo,N'|',p.ProjectName)),2) Stamp FROM dbo.TblProject p WHERE p.ProjectID=@ProjectID;
GO
-- The documents a web session may open (the document-classification scripts narrow these to the
-- session's clearance).
CREATE OR ALTER VIEW sila_web.v1_invoices
AS
SELECT f.DocumentType SheetID,f.FatoraID DocumentID,f.DocumentNo,f.DocumentDate,f.QaidID
FROM dbo.TblFatora f
WHERE ISNULL(f.Del,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx());
GO
CREATE OR ALTER VIEW sila_web.v1_receipts
AS
SELECT e.DocumentType SheetID,e.EsalID DocumentID,e.DocumentNo,e.DocumentDate,e.QaidID
FROM dbo.TblEsal e
WHERE ISNULL(e.Del,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx());
GO
CREATE OR ALTER VIEW sila_web.v1_financialtxns
AS
SELECT f.DocumentType SheetID,f.FinancialTxnID DocumentID,f.QaidID
FROM dbo.TblFinancialTxn f
WHERE ISNULL(f.Del,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx());
GO
CREATE OR ALTER VIEW sila_web.v1_journals
AS
SELECT q.DocumentType SheetID,q.DocumentID,q.QaidID,q.DocumentNo,q.DocumentDate,q.QaidNote Note,
       (SELECT COUNT(*) FROM dbo.TblQaid l WHERE l.QaidID=q.QaidID AND ISNULL(l.Del,0)<>1) LineCount
FROM dbo.TblQaidNo q
WHERE ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx());
GO
-- Stock counts are set up by the desktop, so their views read the count tables only where they exist.
IF OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblItemJardMemoLine',N'U') IS NOT NULL
EXEC(N'CREATE OR ALTER VIEW sila_web.v1_count_sessions
AS
SELECT m.SheetID,m.JardSessionID SessionID,m.DocumentNo,
       (SELECT MAX(l.CountDate) FROM dbo.TblItemJardMemoLine l WHERE l.SessionID=m.JardSessionID AND ISNULL(l.Del,0)<>1) DocumentDate,
       (SELECT COUNT(*) FROM dbo.TblItemJardMemoLine l WHERE l.SessionID=m.JardSessionID AND ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1) CountedLines
FROM dbo.TblItemJardMemo m
WHERE ISNULL(m.Del,0)<>1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx());');
ELSE
EXEC(N'CREATE OR ALTER VIEW sila_web.v1_count_sessions
AS
SELECT CONVERT(bigint,0) SheetID,CONVERT(bigint,0) SessionID,CONVERT(nvarchar(200),NULL) DocumentNo,CONVERT(date,NULL) DocumentDate,CONVERT(int,0) CountedLines
WHERE 1=0;');
GO
IF OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblItemJardMemoLine',N'U') IS NOT NULL
EXEC(N'CREATE OR ALTER VIEW sila_web.v1_count_lines
AS
SELECT l.SessionID,l.JardSessionLineID LineID
FROM dbo.TblItemJardMemoLine l
WHERE ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1 AND EXISTS(SELECT 1 FROM sila_web.v1_ctx());');
ELSE
EXEC(N'CREATE OR ALTER VIEW sila_web.v1_count_lines
AS
SELECT CONVERT(bigint,0) SessionID,CONVERT(bigint,0) LineID
WHERE 1=0;');
GO
-- Sales and returns by day for the web's sales summary (the same figures the desktop reads).
CREATE OR ALTER FUNCTION sila_web.v1_fn_sales_summary(@From date,@To date)
RETURNS TABLE
AS RETURN
SELECT f.DocumentDate Day,CONVERT(int,s.DocumentType) Kind,COUNT(*) Documents,
       SUM(ISNULL(f.FatoraAlsafy,0)) NetBase,SUM(ISNULL(f.FatoraAlmadfo,0)) PaidBase
FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType
WHERE s.DocumentType IN(1,3) AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1 AND f.DocumentDate BETWEEN @From AND @To
  AND EXISTS(SELECT 1 FROM sila_web.v1_ctx())
GROUP BY f.DocumentDate,s.DocumentType;
GO
-- An account's posted balance in one currency, for the session's branch scope.
CREATE OR ALTER FUNCTION sila_web.v1_fn_account_currency_scope_balance(@TreeID bigint,@CurrID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(varchar(20),'complete') BalanceState,
       CONVERT(decimal(18,3),ISNULL((SELECT SUM(ISNULL(q.Currma,0)-ISNULL(q.Currda,0)) FROM dbo.TblQaid q
            WHERE q.TreeID=@TreeID AND q.CurrID=@CurrID AND q.QaidID<>0 AND ISNULL(q.DocumentWait,1)<>1 AND ISNULL(q.Del,0)<>1),0)) Amount,
       CONVERT(bigint,d.CurrentBranchID) ScopeBranchID,d.CurrentBranchName ScopeLabel
FROM sila_web.v1_ctx() c CROSS APPLY sila_web.v1_core_dimension_context(c.SessionID) d
WHERE EXISTS(SELECT 1 FROM dbo.TblTree t WHERE t.TreeID=@TreeID AND ISNULL(t.Del,0)=0);
GO
-- A shift's accounts as closed, for a web close: what each account delivered, and the
-- settlements of the shift's user still waiting for approval. Shifts are set up by the desktop,
-- so the function reads their tables only where they exist.
IF OBJECT_ID(N'dbo.TblUserShift',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblUserShiftAccountClose',N'U') IS NOT NULL
EXEC(N'CREATE OR ALTER FUNCTION sila_web.v1_core_shift_accounts(@ShiftID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(nvarchar(20),a.AccountType) AccountType,CONVERT(bigint,a.TreeID) TreeID,CONVERT(decimal(18,3),ISNULL(a.ActualAmount,0)) Delivered,
       CONVERT(int,(SELECT COUNT(*) FROM sila_web.Request r JOIN dbo.TblUserShift s ON s.UserNo=r.UserNo
            WHERE s.ShiftID=@ShiftID AND r.State=''awaiting_approval'' AND r.Kind IN(''settlement.cash'',''settlement.card''))) PendingSettlements
FROM dbo.TblUserShiftAccountClose a
WHERE a.ShiftID=@ShiftID;');
ELSE
EXEC(N'CREATE OR ALTER FUNCTION sila_web.v1_core_shift_accounts(@ShiftID bigint)
RETURNS TABLE
AS RETURN
SELECT CONVERT(nvarchar(20),NULL) AccountType,CONVERT(bigint,0) TreeID,CONVERT(decimal(18,3),0) Delivered,CONVERT(int,0) PendingSettlements
WHERE 1=0;');
GO
-- A visit to a CRM customer from the web: arrival (checkin) on an open activity of the user's,
-- once per activity, and leaving (checkout) the activity's latest open visit. The arrival time is
-- the server's; a device clock more than ten minutes off is kept as a note. A refused location is
-- stored without coordinates.
CREATE OR ALTER PROCEDURE sila_web.proc_set_crm_visit
    @UserNo bigint,@SessionID uniqueidentifier,@RequestID uniqueidentifier,@Version smallint,@Action nvarchar(16),
    @ActivityID nvarchar(64),@Latitude decimal(9,6)=NULL,@Longitude decimal(9,6)=NULL,@AccuracyMeters int=NULL,
    @CapturedUtc datetime2(3),@Denied bit,@ConnectionString nvarchar(4000)=NULL,@IsConfirmed bit OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    SET @IsConfirmed=0;
    IF OBJECT_ID(N'dbo.TblCrmVisit',N'U') IS NULL OR OBJECT_ID(N'dbo.TblCrmActivity',N'U') IS NULL THROW 51460,'WEB_CRM_UNAVAILABLE',1;
    DECLARE @activity bigint=TRY_CONVERT(bigint,@ActivityID),@party bigint,@status nvarchar(20),@visit bigint,
            @note nvarchar(200)=CASE WHEN ABS(DATEDIFF(minute,@CapturedUtc,SYSUTCDATETIME()))>10
                THEN N'وقت جهاز المندوب: '+CONVERT(nvarchar(16),@CapturedUtc,120) END;
    SELECT @party=PartyId,@status=Status FROM dbo.TblCrmActivity WITH(UPDLOCK,HOLDLOCK)
    WHERE ID=@activity AND OwnerUser=@UserNo AND Archived=0;
    IF @party IS NULL THROW 51433,'WEB_PERMISSION_DENIED',1;
    IF @Action=N'checkin'
    BEGIN
        IF @status<>N'Open' THROW 51411,'WEB_REQUEST_CONFLICT',1;
        IF EXISTS(SELECT 1 FROM dbo.TblCrmVisit WHERE ActivityId=@activity) THROW 51411,'WEB_REQUEST_CONFLICT',1;
        INSERT dbo.TblCrmVisit(ActivityId,PartyId,UserNo,CheckInUtc,CheckInLat,CheckInLng,CheckInAccuracy,CheckInDenied,Source,Notes)
        VALUES(@activity,@party,@UserNo,SYSUTCDATETIME(),CASE WHEN @Denied=0 THEN @Latitude END,CASE WHEN @Denied=0 THEN @Longitude END,
               CASE WHEN @Denied=0 THEN @AccuracyMeters END,@Denied,N'web',@note);
    END
    ELSE IF @Action=N'checkout'
    BEGIN
        SELECT TOP(1) @visit=ID FROM dbo.TblCrmVisit WITH(UPDLOCK,HOLDLOCK) WHERE ActivityId=@activity ORDER BY ID DESC;
        IF @visit IS NULL OR EXISTS(SELECT 1 FROM dbo.TblCrmVisit WHERE ID=@visit AND CheckOutUtc IS NOT NULL) THROW 51411,'WEB_REQUEST_CONFLICT',1;
        UPDATE dbo.TblCrmVisit SET CheckOutUtc=SYSUTCDATETIME(),CheckOutLat=CASE WHEN @Denied=0 THEN @Latitude END,
            CheckOutLng=CASE WHEN @Denied=0 THEN @Longitude END,CheckOutAccuracy=CASE WHEN @Denied=0 THEN @AccuracyMeters END,Source=N'web',
            Notes=CASE WHEN @note IS NULL THEN Notes WHEN Notes IS NULL THEN @note ELSE Notes+CHAR(13)+CHAR(10)+@note END
        WHERE ID=@visit;
    END
    ELSE THROW 51410,'WEB_INVALID_ENVELOPE',1;
    SET @IsConfirmed=1;
END
GO
