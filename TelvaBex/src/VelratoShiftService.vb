' Brings a SQL Server database up to the schema the shift feature needs. It adds shift columns to
' existing document and permission tables, creates the shift, shift-member and per-account close
' tables, backfills shift numbers and builds filtered and covering indexes. EnsureShiftSchema
' hands a lambda to VelratoStartupSchemaGate.EnsureOnce, keyed by a fixed name plus the current
' connection string. The lambda runs 22 scripts through ExecuteShiftSchemaCommand as a strict
' chain in which each script starts only after the previous one returned True. Two module fields
' record which connection string has completed the chain. Each script guards its changes with
' existence checks, so a rerun does not repeat changes already applied.
Imports System.Data.SqlClient

Partial Public Module SilaShiftService


    ''' <summary>
    ''' This is one flag for the whole module, cleared when the connection string changes. It becomes True only
    ''' after the last step succeeds (348) or when the gate reports success (373).
    ''' </summary>
    Private _schemaEnsured As Boolean = False
    Private _schemaEnsuredFor As String = Nothing

    ''' <summary>
    ''' Needs no arguments: the target database comes from OBJ.SQLconn, and the outcome is kept only
    ''' in the two module fields and the gate. Callers get no return value, so a failed chain is
    ''' visible only as the flag staying False.
    ''' </summary>
    Public Sub EnsureShiftSchema()
        ' Starts empty so the comparison and the gate key still have a string when no connection
        ' is available.
        Dim cs As String = ""
        ' Both OBJ and its SQLconn are checked, so a missing global connection leaves cs empty
        ' instead of throwing.
        If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then cs = OBJ.SQLconn.ConnectionString
        ' The shared String.Equals is ordinal and case-sensitive, and Nothing never equals a
        ' string. So the first call always clears the flag, and a connection string that differs
        ' even by letter case counts as a different database.
        If Not String.Equals(_schemaEnsuredFor, cs) Then _schemaEnsured = False
        ' The key joins this fixed name with cs, so the gate can track each database separately.
        ' The Boolean it returns decides between the early exit at 379 and the call to
        ' ForgetEnsure at 381.
        If Not VelratoStartupSchemaGate.EnsureOnce("VelratoShiftService.EnsureShiftSchema", cs, Sub()
            ' Once the chain has fully succeeded in this process for this connection string, later
            ' gate runs do no database work.
            If Not _schemaEnsured Then
             ' First script. It adds the shift columns to TblUser, TblFatora, TblEsal, TblQaidNo
             ' and TblSecurity, then creates TblUserShift if it is absent. WITH VALUES writes the
             ' default into existing rows, so old rows get 0, and the six Bar* permission columns
             ' get 1 except BarShiftUnlock, which gets 0. Each ALTER is wrapped in EXEC, so it is
             ' compiled only when its IF branch runs.
             If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUser' AND COLUMN_NAME = 'IsShiftEmployee')
EXEC(N'ALTER TABLE dbo.TblUser ADD IsShiftEmployee int DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblFatora' AND COLUMN_NAME = 'ShiftID')
EXEC(N'ALTER TABLE dbo.TblFatora ADD ShiftID bigint DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblEsal' AND COLUMN_NAME = 'ShiftID')
EXEC(N'ALTER TABLE dbo.TblEsal ADD ShiftID bigint DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblQaidNo' AND COLUMN_NAME = 'ShiftID')
EXEC(N'ALTER TABLE dbo.TblQaidNo ADD ShiftID bigint DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblSecurity' AND COLUMN_NAME = 'BarShiftOpen')
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarShiftOpen int DEFAULT 1 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblSecurity' AND COLUMN_NAME = 'BarShiftClose')
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarShiftClose int DEFAULT 1 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblSecurity' AND COLUMN_NAME = 'BarShiftArchive')
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarShiftArchive int DEFAULT 1 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblSecurity' AND COLUMN_NAME = 'BarShiftAnalysis')
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarShiftAnalysis int DEFAULT 1 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblSecurity' AND COLUMN_NAME = 'BarShiftUsers')
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarShiftUsers int DEFAULT 1 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblSecurity' AND COLUMN_NAME = 'BarShiftJoin')
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarShiftJoin int DEFAULT 1 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblSecurity' AND COLUMN_NAME = 'BarShiftUnlock')
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarShiftUnlock int DEFAULT 0 WITH VALUES')

IF OBJECT_ID(N'dbo.TblUserShift', N'U') IS NULL
CREATE TABLE dbo.TblUserShift(
    ShiftID bigint IDENTITY(1,1) NOT NULL,
    ShiftNo nvarchar(50) NULL DEFAULT '',
    UserNo bigint NULL DEFAULT 0,
    UserName nvarchar(250) NULL DEFAULT '',
    KhazenaID bigint NULL DEFAULT 0,
    KhazenaName nvarchar(250) NULL DEFAULT '',
    CardKhazenaID bigint NULL DEFAULT 0,
    CardKhazenaName nvarchar(250) NULL DEFAULT '',
    OpenDate date NULL,
    OpenTime time(7) NULL,
    CloseDate date NULL,
    CloseTime time(7) NULL,
    OpeningCash decimal(18,3) NULL DEFAULT 0,
    OpeningBank decimal(18,3) NULL DEFAULT 0,
    ExpectedBeforeSettlement decimal(18,3) NULL DEFAULT 0,
    ActualBeforeSettlement decimal(18,3) NULL DEFAULT 0,
    DifferenceBeforeSettlement decimal(18,3) NULL DEFAULT 0,
    SettlementDelivered decimal(18,3) NULL DEFAULT 0,
    SettlementReceived decimal(18,3) NULL DEFAULT 0,
    ExpectedCash decimal(18,3) NULL DEFAULT 0,
    ActualCash decimal(18,3) NULL DEFAULT 0,
    ShiftDifference decimal(18,3) NULL DEFAULT 0,
    ShiftStatus int NULL DEFAULT 0,
    OpenNote nvarchar(max) NULL,
    CloseNote nvarchar(max) NULL,
    CashActualBeforeSettlement decimal(18,3) NULL DEFAULT 0,
    CashRemainingAfterSettlement decimal(18,3) NULL DEFAULT 0,
    CashDifferenceBeforeSettlement decimal(18,3) NULL DEFAULT 0,
    BankExpectedBeforeSettlement decimal(18,3) NULL DEFAULT 0,
    BankActualBeforeSettlement decimal(18,3) NULL DEFAULT 0,
    BankRemainingAfterSettlement decimal(18,3) NULL DEFAULT 0,
    BankDifferenceBeforeSettlement decimal(18,3) NULL DEFAULT 0,
    CashSettlementQaidID bigint NULL DEFAULT 0,
    BankSettlementQaidID bigint NULL DEFAULT 0,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL DEFAULT 0,
    EditDate date NULL,
    EditTime time(7) NULL,
    CONSTRAINT PK_TblUserShift PRIMARY KEY CLUSTERED (ShiftID ASC)
)
") Then

              ' Unlike the first script, this one checks with OBJECT_ID that each table exists
              ' before adding ShiftID, so a database without TblKhedma or TblAlamalyat passes this
              ' step unchanged. It must run before the next script, whose indexes key on these
              ' ShiftID columns.
              If ExecuteShiftSchemaCommand("
IF OBJECT_ID('dbo.TblKhedma','U') IS NOT NULL AND COL_LENGTH('dbo.TblKhedma','ShiftID') IS NULL
EXEC(N'ALTER TABLE dbo.TblKhedma ADD ShiftID bigint DEFAULT 0 WITH VALUES')

IF OBJECT_ID('dbo.TblAlamalyat','U') IS NOT NULL AND COL_LENGTH('dbo.TblAlamalyat','ShiftID') IS NULL
EXEC(N'ALTER TABLE dbo.TblAlamalyat ADD ShiftID bigint DEFAULT 0 WITH VALUES')
") Then

               ' Creates one index per table on (ShiftID, QaidID), with the listed INCLUDE columns
               ' stored at the leaf level. It comes after the first two scripts because every key
               ' column must already exist. A missing table skips only its own index.
               If ExecuteShiftSchemaCommand("
IF OBJECT_ID(N'dbo.TblFatora', N'U') IS NOT NULL
AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblFatora_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblFatora'))
CREATE INDEX IX_TblFatora_ShiftClose ON dbo.TblFatora(ShiftID, QaidID)
INCLUDE (FatoraID, DocumentType, Del, DocumentWait)

IF OBJECT_ID(N'dbo.TblEsal', N'U') IS NOT NULL
AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblEsal_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblEsal'))
CREATE INDEX IX_TblEsal_ShiftClose ON dbo.TblEsal(ShiftID, QaidID)
INCLUDE (EsalID, DocumentType, Del, DocumentWait)

IF OBJECT_ID(N'dbo.TblQaidNo', N'U') IS NOT NULL
AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblQaidNo_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblQaidNo'))
CREATE INDEX IX_TblQaidNo_ShiftClose ON dbo.TblQaidNo(ShiftID, QaidID)
INCLUDE (DocumentID, DocumentType, Del, DocumentWait, QaidDon)

IF OBJECT_ID(N'dbo.TblKhedma', N'U') IS NOT NULL
AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblKhedma_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblKhedma'))
CREATE INDEX IX_TblKhedma_ShiftClose ON dbo.TblKhedma(ShiftID, QaidID)
INCLUDE (FatoraID, Del, PayMethod)

IF OBJECT_ID(N'dbo.TblAlamalyat', N'U') IS NOT NULL
AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblAlamalyat_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblAlamalyat'))
CREATE INDEX IX_TblAlamalyat_ShiftClose ON dbo.TblAlamalyat(ShiftID, QaidID)
INCLUDE (AmalyaNo, Del)
") Then

                ' Creates the shift-member table only when it is absent, so an existing copy keeps
                ' its data; any columns it lacks are added two scripts later.
                If ExecuteShiftSchemaCommand("
IF OBJECT_ID(N'dbo.TblUserShiftMember', N'U') IS NULL
CREATE TABLE dbo.TblUserShiftMember(
    MemberID bigint IDENTITY(1,1) NOT NULL,
    ShiftID bigint NULL DEFAULT 0,
    UserNo bigint NULL DEFAULT 0,
    UserName nvarchar(250) NULL DEFAULT '',
    KhazenaID bigint NULL DEFAULT 0,
    KhazenaName nvarchar(250) NULL DEFAULT '',
    CardKhazenaID bigint NULL DEFAULT 0,
    CardKhazenaName nvarchar(250) NULL DEFAULT '',
    OpeningCash decimal(18,3) NULL DEFAULT 0,
    OpeningBank decimal(18,3) NULL DEFAULT 0,
    JoinDate date NULL,
    JoinTime time(7) NULL,
    LeaveDate date NULL,
    LeaveTime time(7) NULL,
    MemberStatus int NULL DEFAULT 0,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL DEFAULT 0,
    EditDate date NULL,
    EditTime time(7) NULL,
    CONSTRAINT PK_TblUserShiftMember PRIMARY KEY CLUSTERED (MemberID ASC)
)
") Then

                 ' The unique index is filtered on MemberStatus = 0, so each UserNo may have at
                 ' most one member row with that status, while rows with other statuses can
                 ' repeat. For example, a second status-0 row for user 7 is rejected by the
                 ' database. If existing rows already break this rule, the CREATE fails and the
                 ' chain stops here.
                 If ExecuteShiftSchemaCommand("
IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblUserShiftMember_UserOpen' AND object_id = OBJECT_ID(N'dbo.TblUserShiftMember'))
CREATE UNIQUE INDEX IX_TblUserShiftMember_UserOpen ON dbo.TblUserShiftMember(UserNo) WHERE MemberStatus = 0

IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblUserShiftMember_ShiftUser' AND object_id = OBJECT_ID(N'dbo.TblUserShiftMember'))
CREATE INDEX IX_TblUserShiftMember_ShiftUser ON dbo.TblUserShiftMember(ShiftID, UserNo, MemberStatus)
") Then

                  ' Brings an older TblUserShiftMember up to the column set of the CREATE above;
                  ' on a freshly created table every IF is false and nothing changes. The doubled
                  ' quotes inside EXEC produce an empty-string default.
                  If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShiftMember' AND COLUMN_NAME = 'KhazenaID')
EXEC(N'ALTER TABLE dbo.TblUserShiftMember ADD KhazenaID bigint NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShiftMember' AND COLUMN_NAME = 'KhazenaName')
EXEC(N'ALTER TABLE dbo.TblUserShiftMember ADD KhazenaName nvarchar(250) NULL DEFAULT '''' WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShiftMember' AND COLUMN_NAME = 'CardKhazenaID')
EXEC(N'ALTER TABLE dbo.TblUserShiftMember ADD CardKhazenaID bigint NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShiftMember' AND COLUMN_NAME = 'CardKhazenaName')
EXEC(N'ALTER TABLE dbo.TblUserShiftMember ADD CardKhazenaName nvarchar(250) NULL DEFAULT '''' WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShiftMember' AND COLUMN_NAME = 'OpeningCash')
EXEC(N'ALTER TABLE dbo.TblUserShiftMember ADD OpeningCash decimal(18,3) NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShiftMember' AND COLUMN_NAME = 'OpeningBank')
EXEC(N'ALTER TABLE dbo.TblUserShiftMember ADD OpeningBank decimal(18,3) NULL DEFAULT 0 WITH VALUES')
") Then

                   ' Creates the per-account close table only when it is absent; its settlement
                   ' columns are also checked separately at 240 and 245 so that older copies gain
                   ' them.
                   If ExecuteShiftSchemaCommand("
IF OBJECT_ID(N'dbo.TblUserShiftAccountClose', N'U') IS NULL
CREATE TABLE dbo.TblUserShiftAccountClose(
    ShiftAccountCloseID bigint IDENTITY(1,1) NOT NULL,
    ShiftID bigint NULL DEFAULT 0,
    UserNo bigint NULL DEFAULT 0,
    UserName nvarchar(250) NULL DEFAULT '',
    AccountType nvarchar(20) NULL DEFAULT '',
    TreeID bigint NULL DEFAULT 0,
    TreeName nvarchar(250) NULL DEFAULT '',
    SettlementTreeID bigint NULL DEFAULT 0,
    SettlementTreeName nvarchar(250) NULL DEFAULT '',
    OpeningBalance decimal(18,3) NULL DEFAULT 0,
    OperatingDebit decimal(18,3) NULL DEFAULT 0,
    OperatingCredit decimal(18,3) NULL DEFAULT 0,
    BookBalance decimal(18,3) NULL DEFAULT 0,
    ActualAmount decimal(18,3) NULL DEFAULT 0,
    RemainingAmount decimal(18,3) NULL DEFAULT 0,
    DifferenceAmount decimal(18,3) NULL DEFAULT 0,
    AjezAmount decimal(18,3) NULL DEFAULT 0,
    FaiedAmount decimal(18,3) NULL DEFAULT 0,
    SettlementQaidID bigint NULL DEFAULT 0,
    AccountNote nvarchar(max) NULL,
    CloseStatus int NULL DEFAULT 0,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL DEFAULT 0,
    EditDate date NULL,
    EditTime time(7) NULL,
    CONSTRAINT PK_TblUserShiftAccountClose PRIMARY KEY CLUSTERED (ShiftAccountCloseID ASC)
)
") Then

                    ' Adds two plain, non-unique indexes, so repeated ShiftID and TreeID pairs are
                    ' allowed; they only need the table from the previous script to exist.
                    If ExecuteShiftSchemaCommand("
IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblUserShiftAccountClose_ShiftTree' AND object_id = OBJECT_ID(N'dbo.TblUserShiftAccountClose'))
CREATE INDEX IX_TblUserShiftAccountClose_ShiftTree ON dbo.TblUserShiftAccountClose(ShiftID, TreeID, AccountType)

IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblUserShiftAccountClose_ShiftStatus' AND object_id = OBJECT_ID(N'dbo.TblUserShiftAccountClose'))
CREATE INDEX IX_TblUserShiftAccountClose_ShiftStatus ON dbo.TblUserShiftAccountClose(ShiftID, CloseStatus)
") Then

                     ' Adds ShiftSettlementTreeID to TblTree; like the first script, it checks
                     ' only the column, not the table.
                     If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblTree' AND COLUMN_NAME = 'ShiftSettlementTreeID')
EXEC(N'ALTER TABLE dbo.TblTree ADD ShiftSettlementTreeID bigint NULL DEFAULT 0 WITH VALUES')
") Then

                      ' No-op on a table created by the script at 193, which already has this
                      ' column; it matters only for copies created before the column existed.
                      If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShiftAccountClose' AND COLUMN_NAME = 'SettlementTreeID')
EXEC(N'ALTER TABLE dbo.TblUserShiftAccountClose ADD SettlementTreeID bigint NULL DEFAULT 0 WITH VALUES')
") Then

                       ' Same role as the previous script, for SettlementTreeName, defaulting
                       ' existing rows to an empty string.
                       If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShiftAccountClose' AND COLUMN_NAME = 'SettlementTreeName')
EXEC(N'ALTER TABLE dbo.TblUserShiftAccountClose ADD SettlementTreeName nvarchar(250) NULL DEFAULT '''' WITH VALUES')
") Then

                        ' This ALTER has no WITH VALUES, so existing rows get NULL here rather
                        ' than the empty default. The backfill at 320 treats NULL and empty alike,
                        ' so those rows are numbered there.
                        If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'ShiftNo')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD ShiftNo nvarchar(50) NULL DEFAULT ''''')
") Then

                         ' This and the following single-column scripts up to 280 each add one
                         ' TblUserShift column that the CREATE in the first script already
                         ' contains, so they act only on older copies of the table.
                         If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'ExpectedBeforeSettlement')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD ExpectedBeforeSettlement decimal(18,3) NULL DEFAULT 0 WITH VALUES')
") Then

                          ' Existing shifts get 0 here through WITH VALUES, not NULL.
                          If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'ActualBeforeSettlement')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD ActualBeforeSettlement decimal(18,3) NULL DEFAULT 0 WITH VALUES')
") Then

                           ' OpeningBank: same pattern as the column scripts above it.
                           If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'OpeningBank')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD OpeningBank decimal(18,3) NULL DEFAULT 0 WITH VALUES')
") Then

                            ' DifferenceBeforeSettlement: same pattern as the column scripts above
                            ' it.
                            If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'DifferenceBeforeSettlement')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD DifferenceBeforeSettlement decimal(18,3) NULL DEFAULT 0 WITH VALUES')
") Then

                             ' SettlementDelivered: same pattern as the column scripts above it.
                             If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'SettlementDelivered')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD SettlementDelivered decimal(18,3) NULL DEFAULT 0 WITH VALUES')
") Then

                              ' SettlementReceived: same pattern as the column scripts above it.
                              If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'SettlementReceived')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD SettlementReceived decimal(18,3) NULL DEFAULT 0 WITH VALUES')
") Then

                               ' Adds the card-safe, cash/bank split and settlement-entry columns
                               ' in one batch. Every one of them appears in the first script's
                               ' CREATE, so on a new database all twelve IFs are false.
                               If ExecuteShiftSchemaCommand("
IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'CardKhazenaID')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD CardKhazenaID bigint NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'CardKhazenaName')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD CardKhazenaName nvarchar(250) NULL DEFAULT '''' WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'CashActualBeforeSettlement')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD CashActualBeforeSettlement decimal(18,3) NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'CashRemainingAfterSettlement')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD CashRemainingAfterSettlement decimal(18,3) NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'CashDifferenceBeforeSettlement')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD CashDifferenceBeforeSettlement decimal(18,3) NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'BankExpectedBeforeSettlement')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD BankExpectedBeforeSettlement decimal(18,3) NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'BankActualBeforeSettlement')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD BankActualBeforeSettlement decimal(18,3) NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'BankRemainingAfterSettlement')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD BankRemainingAfterSettlement decimal(18,3) NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'BankDifferenceBeforeSettlement')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD BankDifferenceBeforeSettlement decimal(18,3) NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'CashSettlementQaidID')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD CashSettlementQaidID bigint NULL DEFAULT 0 WITH VALUES')

IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'BankSettlementQaidID')
EXEC(N'ALTER TABLE dbo.TblUserShift ADD BankSettlementQaidID bigint NULL DEFAULT 0 WITH VALUES')
") Then

                                ' Numbers every shift whose ShiftNo is NULL or empty as
                                ' yyyymm-UserNo-NNN. The month comes from OpenDate, else SaveDate,
                                ' else the current date, cut to six characters of style 112. NNN
                                ' is the row order by ShiftID within the same user and month,
                                ' counting only shifts still unnumbered. For example, user 12's
                                ' third such shift in a month gets sequence 3, and RIGHT(N'0003',
                                ' 3) gives 003. A sequence above 999 keeps only its last three
                                ' digits, so 1005 becomes 005. A NULL UserNo is treated as 0.
                                If ExecuteShiftSchemaCommand("
IF EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'ShiftNo')
BEGIN
;WITH ShiftNoSource AS (
    SELECT ShiftID,
           CONVERT(nvarchar(6), ISNULL(OpenDate, ISNULL(SaveDate, GETDATE())), 112) AS ShiftMonth,
           ISNULL(UserNo, 0) AS UserNo,
           ROW_NUMBER() OVER (PARTITION BY ISNULL(UserNo, 0), CONVERT(nvarchar(6), ISNULL(OpenDate, ISNULL(SaveDate, GETDATE())), 112) ORDER BY ShiftID) AS ShiftSeq
    FROM TblUserShift
    WHERE ISNULL(ShiftNo, N'') = N''
)
UPDATE s
SET ShiftNo = x.ShiftMonth + N'-' + CONVERT(nvarchar(20), x.UserNo) + N'-' + RIGHT(N'000' + CONVERT(nvarchar(10), x.ShiftSeq), 3)
FROM TblUserShift s
JOIN ShiftNoSource x ON s.ShiftID = x.ShiftID
END
") Then

                                 ' The filtered unique index allows each UserNo at most one shift
                                 ' with ShiftStatus = 0; existing duplicates make the CREATE fail
                                 ' and stop the chain before the flag is set.
                                 If ExecuteShiftSchemaCommand("
IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblUserShift_UserOpen' AND object_id = OBJECT_ID(N'dbo.TblUserShift'))
CREATE UNIQUE INDEX IX_TblUserShift_UserOpen ON dbo.TblUserShift(UserNo) WHERE ShiftStatus = 0
") Then

                                  ' Runs after the backfill so that rows previously empty already
                                  ' hold numbers. The filter excludes NULL and empty values, so
                                  ' only real numbers must be unique; any duplicate numbers in the
                                  ' table make this CREATE fail.
                                  If ExecuteShiftSchemaCommand("
IF EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblUserShift' AND COLUMN_NAME = 'ShiftNo')
AND NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblUserShift_ShiftNo' AND object_id = OBJECT_ID(N'dbo.TblUserShift'))
BEGIN
CREATE UNIQUE INDEX IX_TblUserShift_ShiftNo ON dbo.TblUserShift(ShiftNo) WHERE ShiftNo IS NOT NULL AND ShiftNo <> N''
END
") Then

                                   ' Reached only when all 22 scripts returned True in this run.
                                   _schemaEnsured = True
                                   _schemaEnsuredFor = cs
                                  End If
                                 End If
                                End If
                               End If
                              End If
                             End If
                            End If
                           End If
                          End If
                         End If
                        End If
                       End If
                      End If
                     End If
                    End If
                   End If
                  End If
                 End If
                End If
               End If
              End If
             End If
            End If
        End Sub) Then
            ' The gate reported success even if the lambda was not run this time, so the flag is
            ' set from the gate's answer as well.
            _schemaEnsured = True
            _schemaEnsuredFor = cs
            Exit Sub
        End If
        ' Runs only when the gate returned False and no full chain has succeeded; it passes the
        ' same key and connection string back to the gate. If the lambda finished but the gate
        ' still returned False, the flag is True and this call is skipped.
        If _schemaEnsured = False Then VelratoStartupSchemaGate.ForgetEnsure("VelratoShiftService.EnsureShiftSchema", cs)
    End Sub


End Module
