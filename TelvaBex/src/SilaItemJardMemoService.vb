' Creates and upgrades the SQL Server tables used by the count-memo service: the session header
' table, its line table and a value-correction table, plus extra columns on the movement and
' security tables. A single Sub opens one connection and runs its statements in a fixed order.
' Each statement is guarded by an existence check on its table, column or index, so the routine
' can run again on a current database and only does the missing work. Table creation comes first,
' then column additions for older databases, then a cost-column widening, then data backfills, and
' last the line indexes.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaItemJardMemoService

#Region "SQL schema migration"

    ''' <summary>
    ''' No transaction is opened here, so each statement stands alone and if one fails the earlier
    ''' ones stay applied. Because every step checks before it acts, running it again resumes from
    ''' what is still missing. Later steps depend on earlier ones: the backfill updates near the end
    ''' read columns that the ALTER steps add to older line tables.
    ''' </summary>
    Private Shared Sub EnsureSchemaCore(connectionString As String)
        ' Every statement shares this one connection. The Using block closes it even when a
        ' statement throws partway through.
        Using canonCon As New SqlConnection(connectionString)
            canonCon.Open()
            ' The header table is created only when it is absent, so the columns listed here reach
            ' new databases only; older tables get them through the guarded ALTER steps below. New
            ' sessions default to status N'Draft' and CalcVersion 3. Totals use decimal(18,3), and
            ' most flag and id columns default to 0.
            ExecuteSchemaNonQuery(canonCon, "
IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NULL
BEGIN
    CREATE TABLE dbo.TblItemJardMemo(
        JardSessionID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblItemJardMemo PRIMARY KEY,
        FormTypeNumber bigint NULL CONSTRAINT DF_TblItemJardMemo_FormTypeNumber DEFAULT 24,
        DocumentType bigint NULL CONSTRAINT DF_TblItemJardMemo_DocumentType DEFAULT 0,
        SheetID bigint NULL CONSTRAINT DF_TblItemJardMemo_SheetID DEFAULT 0,
        SheetName nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemo_SheetName DEFAULT N'',
        TblNoName nvarchar(200) NULL CONSTRAINT DF_TblItemJardMemo_TblNoName DEFAULT N'',
        StopFatoraQaid bigint NULL CONSTRAINT DF_TblItemJardMemo_StopFatoraQaid DEFAULT 0,
        SheetTreeID_AjezFaiedStore bigint NULL CONSTRAINT DF_TblItemJardMemo_SheetTreeID_AjezFaiedStore DEFAULT 0,
        SkipSetItemOrHesabMelsavel bigint NULL CONSTRAINT DF_TblItemJardMemo_SkipSetItemOrHesabMelsavel DEFAULT 0,
        FatoraID bigint NULL CONSTRAINT DF_TblItemJardMemo_FatoraID DEFAULT 0,
        DocumentNo nvarchar(200) NULL CONSTRAINT DF_TblItemJardMemo_DocumentNo DEFAULT N'',
        QaidID bigint NULL CONSTRAINT DF_TblItemJardMemo_QaidID DEFAULT 0,
        StoreID bigint NULL CONSTRAINT DF_TblItemJardMemo_StoreID DEFAULT 0,
        StoreName nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemo_StoreName DEFAULT N'',
        TreeCostID bigint NULL CONSTRAINT DF_TblItemJardMemo_TreeCostID DEFAULT 0,
        TreeCostName nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemo_TreeCostName DEFAULT N'',
        ShiftID bigint NULL CONSTRAINT DF_TblItemJardMemo_ShiftID DEFAULT 0,
        SessionStatus nvarchar(50) NULL CONSTRAINT DF_TblItemJardMemo_SessionStatus DEFAULT N'Draft',
        TotalAjez decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemo_TotalAjez DEFAULT 0,
        TotalZyada decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemo_TotalZyada DEFAULT 0,
        TotalAjezValue decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemo_TotalAjezValue DEFAULT 0,
        TotalZyadaValue decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemo_TotalZyadaValue DEFAULT 0,
        LineCount bigint NULL CONSTRAINT DF_TblItemJardMemo_LineCount DEFAULT 0,
        CalcVersion bigint NULL CONSTRAINT DF_TblItemJardMemo_CalcVersion DEFAULT 3,
        ApprovalMovementID bigint NULL CONSTRAINT DF_TblItemJardMemo_ApprovalMovementID DEFAULT 0,
        ApprovalDate date NULL,
        ApprovalTime time(7) NULL,
        ApprovedWithWarning bigint NULL CONSTRAINT DF_TblItemJardMemo_ApprovedWithWarning DEFAULT 0,
        ApprovalWarningText nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemo_ApprovalWarningText DEFAULT N'',
        ApprovalWarningUser bigint NULL CONSTRAINT DF_TblItemJardMemo_ApprovalWarningUser DEFAULT 0,
        ApprovalWarningDate date NULL,
        ApprovalWarningTime time(7) NULL,
        UnapproveCount bigint NULL CONSTRAINT DF_TblItemJardMemo_UnapproveCount DEFAULT 0,
        LastUnapproveUser bigint NULL CONSTRAINT DF_TblItemJardMemo_LastUnapproveUser DEFAULT 0,
        LastUnapproveDate date NULL,
        LastUnapproveTime time(7) NULL,
        LastUnapproveFatoraID bigint NULL CONSTRAINT DF_TblItemJardMemo_LastUnapproveFatoraID DEFAULT 0,
        LastUnapproveDocumentNo nvarchar(200) NULL CONSTRAINT DF_TblItemJardMemo_LastUnapproveDocumentNo DEFAULT N'',
        LastUnapproveQaidID bigint NULL CONSTRAINT DF_TblItemJardMemo_LastUnapproveQaidID DEFAULT 0,
        Note nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemo_Note DEFAULT N'',
        SaveUser bigint NULL CONSTRAINT DF_TblItemJardMemo_SaveUser DEFAULT 0,
        SaveDate date NULL,
        SaveTime time(0) NULL,
        EditUser bigint NULL CONSTRAINT DF_TblItemJardMemo_EditUser DEFAULT 0,
        EditDate date NULL,
        EditTime time(0) NULL,
        DeleteUser bigint NULL CONSTRAINT DF_TblItemJardMemo_DeleteUser DEFAULT 0,
        DeleteDate date NULL,
        DeleteTime time(0) NULL,
        Del bigint NULL CONSTRAINT DF_TblItemJardMemo_Del DEFAULT 0
    )
END")
            ' The line table holds one row per item and expiry date within a session. SlahiaDate
            ' is nullable, and the readiness query matches lines where both dates are null or both
            ' are equal. Quantities are decimal(18,3), while ItemCost and JardCost are
            ' decimal(21,6), matching the precision 21, scale 6 parameters the line update builds.
            ' CountRevision starts at 1, SourceKind at N'Manual' and CalcVersion at 3.
            ' ItemCategoryID has no default and stays null until written.
            ExecuteSchemaNonQuery(canonCon, "
IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NULL
BEGIN
    CREATE TABLE dbo.TblItemJardMemoLine(
        JardSessionLineID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblItemJardMemoLine PRIMARY KEY,
        SessionID bigint NULL CONSTRAINT DF_TblItemJardMemoLine_SessionID DEFAULT 0,
        StoreID bigint NULL CONSTRAINT DF_TblItemJardMemoLine_StoreID DEFAULT 0,
        TreeCostID bigint NULL CONSTRAINT DF_TblItemJardMemoLine_TreeCostID DEFAULT 0,
        TreeCostName nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemoLine_TreeCostName DEFAULT N'',
        ItemID bigint NULL CONSTRAINT DF_TblItemJardMemoLine_ItemID DEFAULT 0,
        ItemName nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemoLine_ItemName DEFAULT N'',
        ItemCategoryID bigint NULL,
        ItemAlwasf nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemoLine_ItemAlwasf DEFAULT N'',
        UnitID bigint NULL CONSTRAINT DF_TblItemJardMemoLine_UnitID DEFAULT 0,
        UnitName nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemoLine_UnitName DEFAULT N'',
        UnitKmia decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_UnitKmia DEFAULT 1,
        SlahiaDate date NULL,
        BookKmia decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_BookKmia DEFAULT 0,
        OriginalBookKmia decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_OriginalBookKmia DEFAULT 0,
        PhysicalKmia decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_PhysicalKmia DEFAULT 0,
        FatoraKmia decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_FatoraKmia DEFAULT 0,
        KmiaJard decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_KmiaJard DEFAULT 0,
        Ajez decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_Ajez DEFAULT 0,
        Zyada decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_Zyada DEFAULT 0,
        ItemCost decimal(21,6) NULL CONSTRAINT DF_TblItemJardMemoLine_ItemCost DEFAULT 0,
        JardCost decimal(21,6) NULL CONSTRAINT DF_TblItemJardMemoLine_JardCost DEFAULT 0,
        AljardQema decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_AljardQema DEFAULT 0,
        KmiaType nvarchar(50) NULL CONSTRAINT DF_TblItemJardMemoLine_KmiaType DEFAULT N'',
        JardDone bigint NULL CONSTRAINT DF_TblItemJardMemoLine_JardDone DEFAULT 0,
        SourceKind nvarchar(50) NULL CONSTRAINT DF_TblItemJardMemoLine_SourceKind DEFAULT N'Manual',
        ChangedFromBookKmia bigint NULL CONSTRAINT DF_TblItemJardMemoLine_ChangedFromBookKmia DEFAULT 0,
        BalanceRefreshCount bigint NULL CONSTRAINT DF_TblItemJardMemoLine_BalanceRefreshCount DEFAULT 0,
        LastBalanceCheckUser bigint NULL CONSTRAINT DF_TblItemJardMemoLine_LastBalanceCheckUser DEFAULT 0,
        LastBalanceCheckDate date NULL,
        LastBalanceCheckTime time(0) NULL,
        LedgerKmiaAtCount decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_LedgerKmiaAtCount DEFAULT 0,
        CountMovementID bigint NULL CONSTRAINT DF_TblItemJardMemoLine_CountMovementID DEFAULT 0,
        CountUser bigint NULL CONSTRAINT DF_TblItemJardMemoLine_CountUser DEFAULT 0,
        CountDate date NULL,
        CountTime time(7) NULL,
        CountRevision bigint NULL CONSTRAINT DF_TblItemJardMemoLine_CountRevision DEFAULT 1,
        MovementAfterCount decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_MovementAfterCount DEFAULT 0,
        RolledPhysicalKmia decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_RolledPhysicalKmia DEFAULT 0,
        LastRollForwardUser bigint NULL CONSTRAINT DF_TblItemJardMemoLine_LastRollForwardUser DEFAULT 0,
        LastRollForwardDate date NULL,
        LastRollForwardTime time(7) NULL,
        PreviousItemCost decimal(21,6) NULL,
        CalcVersion bigint NULL CONSTRAINT DF_TblItemJardMemoLine_CalcVersion DEFAULT 3,
        Note nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemoLine_Note DEFAULT N'',
        SaveUser bigint NULL CONSTRAINT DF_TblItemJardMemoLine_SaveUser DEFAULT 0,
        SaveDate date NULL,
        SaveTime time(0) NULL,
        EditUser bigint NULL CONSTRAINT DF_TblItemJardMemoLine_EditUser DEFAULT 0,
        EditDate date NULL,
        EditTime time(0) NULL,
        DeleteUser bigint NULL CONSTRAINT DF_TblItemJardMemoLine_DeleteUser DEFAULT 0,
        DeleteDate date NULL,
        DeleteTime time(0) NULL,
        Del bigint NULL CONSTRAINT DF_TblItemJardMemoLine_Del DEFAULT 0
    )
END")
            ' Supports finding sessions by status while skipping deleted rows. The name check
            ' keeps a second run from creating a duplicate index.
            ExecuteSchemaNonQuery(canonCon, "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblItemJardMemo_Status' AND object_id=OBJECT_ID('dbo.TblItemJardMemo')) CREATE INDEX IX_TblItemJardMemo_Status ON dbo.TblItemJardMemo(SessionStatus, Del)")
            ' Supports finding sessions for a store and sheet. The check goes by index name and
            ' table only, so an existing index with this name but different columns is left as it
            ' is.
            ExecuteSchemaNonQuery(canonCon, "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblItemJardMemo_Store' AND object_id=OBJECT_ID('dbo.TblItemJardMemo')) CREATE INDEX IX_TblItemJardMemo_Store ON dbo.TblItemJardMemo(StoreID, SheetID, Del)")
            ' From here the ALTER steps bring older tables up to the column set the CREATE
            ' statements above already contain. COL_LENGTH returns null only when the column is
            ' missing, so each step is a one-time change. WITH VALUES writes the default into
            ' existing rows, so sessions created before this column existed read CalcVersion 3
            ' instead of null.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','CalcVersion') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD CalcVersion bigint NULL CONSTRAINT DF_TblItemJardMemo_CalcVersion DEFAULT 3 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ApprovalMovementID') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ApprovalMovementID bigint NULL CONSTRAINT DF_TblItemJardMemo_ApprovalMovementID DEFAULT 0 WITH VALUES")
            ' Date and time columns are added without a default, so existing sessions read null
            ' for them.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ApprovalDate') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ApprovalDate date NULL")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ApprovalTime') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ApprovalTime time(7) NULL")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ApprovedWithWarning') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ApprovedWithWarning bigint NULL CONSTRAINT DF_TblItemJardMemo_ApprovedWithWarning DEFAULT 0 WITH VALUES")
            ' Text columns added with DEFAULT N'' and WITH VALUES give older rows an empty string
            ' rather than null.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ApprovalWarningText') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ApprovalWarningText nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemo_ApprovalWarningText DEFAULT N'' WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ApprovalWarningUser') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ApprovalWarningUser bigint NULL CONSTRAINT DF_TblItemJardMemo_ApprovalWarningUser DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ApprovalWarningDate') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ApprovalWarningDate date NULL")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ApprovalWarningTime') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ApprovalWarningTime time(7) NULL")
            ' WITH VALUES gives existing sessions an UnapproveCount of 0 rather than null.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','UnapproveCount') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD UnapproveCount bigint NULL CONSTRAINT DF_TblItemJardMemo_UnapproveCount DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','LastUnapproveUser') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD LastUnapproveUser bigint NULL CONSTRAINT DF_TblItemJardMemo_LastUnapproveUser DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','LastUnapproveDate') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD LastUnapproveDate date NULL")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','LastUnapproveTime') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD LastUnapproveTime time(7) NULL")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','LastUnapproveFatoraID') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD LastUnapproveFatoraID bigint NULL CONSTRAINT DF_TblItemJardMemo_LastUnapproveFatoraID DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','LastUnapproveDocumentNo') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD LastUnapproveDocumentNo nvarchar(200) NULL CONSTRAINT DF_TblItemJardMemo_LastUnapproveDocumentNo DEFAULT N'' WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','LastUnapproveQaidID') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD LastUnapproveQaidID bigint NULL CONSTRAINT DF_TblItemJardMemo_LastUnapproveQaidID DEFAULT 0 WITH VALUES")
            ' The three Proof columns are not in the CREATE TABLE above, so these ALTER steps add
            ' them on new databases as well as old ones. Both kinds of header end up with 0 in
            ' each.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ProofInventoryTreeID') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ProofInventoryTreeID bigint NULL CONSTRAINT DF_TblItemJardMemo_ProofInventoryTreeID DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ProofVarianceTreeID') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ProofVarianceTreeID bigint NULL CONSTRAINT DF_TblItemJardMemo_ProofVarianceTreeID DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemo','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemo','ProofCurrID') IS NULL ALTER TABLE dbo.TblItemJardMemo ADD ProofCurrID bigint NULL CONSTRAINT DF_TblItemJardMemo_ProofCurrID DEFAULT 0 WITH VALUES")
            ' The line-table additions follow the same guarded pattern. TreeCostID and
            ' TreeCostName are the columns the line insert and update fill from the session
            ' header.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','TreeCostID') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD TreeCostID bigint NULL CONSTRAINT DF_TblItemJardMemoLine_TreeCostID DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','TreeCostName') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD TreeCostName nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemoLine_TreeCostName DEFAULT N'' WITH VALUES")
            ' ItemCategoryID is added with no default and no WITH VALUES, so older lines keep
            ' null. This fits the nullable value the insert and update pass through
            ' SafeNullableLong.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','ItemCategoryID') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD ItemCategoryID bigint NULL")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','ItemAlwasf') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD ItemAlwasf nvarchar(max) NULL CONSTRAINT DF_TblItemJardMemoLine_ItemAlwasf DEFAULT N'' WITH VALUES")
            ' Older lines get an OriginalBookKmia of 0 here. The version-1 backfill further down
            ' then copies BookKmia into it for rows whose CalcVersion is null or 0.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','OriginalBookKmia') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD OriginalBookKmia decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_OriginalBookKmia DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','BalanceRefreshCount') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD BalanceRefreshCount bigint NULL CONSTRAINT DF_TblItemJardMemoLine_BalanceRefreshCount DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','LastBalanceCheckUser') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD LastBalanceCheckUser bigint NULL CONSTRAINT DF_TblItemJardMemoLine_LastBalanceCheckUser DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','LastBalanceCheckDate') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD LastBalanceCheckDate date NULL")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','LastBalanceCheckTime') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD LastBalanceCheckTime time(0) NULL")
            ' Unlike the other defaulted additions, this one has no WITH VALUES, so existing lines
            ' get null rather than 3. The backfill below selects rows whose CalcVersion is null or
            ' 0, marks them as version 1 and copies BookKmia into OriginalBookKmia. Rows inserted
            ' later without a value still get the default 3.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','CalcVersion') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD CalcVersion bigint NULL CONSTRAINT DF_TblItemJardMemoLine_CalcVersion DEFAULT 3")
            ' LedgerKmiaAtCount and the Count columns below are added with neutral values. For
            ' counted lines that still lack a CountDate, the backfill further down replaces them
            ' with values taken from the line's save fields.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','LedgerKmiaAtCount') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD LedgerKmiaAtCount decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_LedgerKmiaAtCount DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','CountMovementID') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD CountMovementID bigint NULL CONSTRAINT DF_TblItemJardMemoLine_CountMovementID DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','CountUser') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD CountUser bigint NULL CONSTRAINT DF_TblItemJardMemoLine_CountUser DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','CountDate') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD CountDate date NULL")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','CountTime') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD CountTime time(7) NULL")
            ' CountRevision defaults to 1 rather than 0, and the backfill also lifts any value
            ' below 1 to 1, so every row it touches holds at least 1.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','CountRevision') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD CountRevision bigint NULL CONSTRAINT DF_TblItemJardMemoLine_CountRevision DEFAULT 1 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','MovementAfterCount') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD MovementAfterCount decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_MovementAfterCount DEFAULT 0 WITH VALUES")
            ' Older lines get a RolledPhysicalKmia of 0. The backfill treats 0 like null and takes
            ' KmiaJard instead.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','RolledPhysicalKmia') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD RolledPhysicalKmia decimal(18,3) NULL CONSTRAINT DF_TblItemJardMemoLine_RolledPhysicalKmia DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','LastRollForwardUser') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD LastRollForwardUser bigint NULL CONSTRAINT DF_TblItemJardMemoLine_LastRollForwardUser DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','LastRollForwardDate') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD LastRollForwardDate date NULL")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','LastRollForwardTime') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD LastRollForwardTime time(7) NULL")
            ' PreviousItemCost is added at decimal(21,6) with no default, so it stays null on
            ' older lines.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblItemJardMemoLine','PreviousItemCost') IS NULL ALTER TABLE dbo.TblItemJardMemoLine ADD PreviousItemCost decimal(21,6) NULL")
            ' Widens ItemCost, JardCost and PreviousItemCost to six decimal places where they are
            ' still decimal or numeric (type ids 106, 108) with scale below 6. The new precision
            ' keeps the integer digits (precision + 6 - scale), raised to at least 21. For
            ' example, decimal(18,3) gives 18+6-3 = 21, so decimal(21,6), and decimal(30,2) gives
            ' 34. A result above 38 stops the batch with error 51000, though columns altered
            ' earlier in the loop stay altered. Nullability is carried over. Columns already at
            ' scale 6 are not selected, so reruns change nothing.
            ExecuteSchemaNonQuery(canonCon, "
DECLARE @costColumn sysname, @costPrecision int, @costNullable bit, @costSql nvarchar(max);
DECLARE jardCostCursor CURSOR LOCAL FAST_FORWARD FOR
SELECT c.name, c.precision + 6 - c.scale, c.is_nullable
FROM sys.columns c
WHERE c.object_id=OBJECT_ID(N'dbo.TblItemJardMemoLine')
  AND c.name IN (N'ItemCost',N'JardCost',N'PreviousItemCost')
  AND c.system_type_id IN (106,108) AND c.scale<6;
OPEN jardCostCursor;
FETCH NEXT FROM jardCostCursor INTO @costColumn,@costPrecision,@costNullable;
WHILE @@FETCH_STATUS=0
BEGIN
    SET @costPrecision=CASE WHEN @costPrecision<21 THEN 21 ELSE @costPrecision END;
    IF @costPrecision>38 THROW 51000, N'توسعة دقة تكلفة الجرد تتجاوز دقة SQL Server.', 1;
    SET @costSql=N'ALTER TABLE dbo.TblItemJardMemoLine ALTER COLUMN '+QUOTENAME(@costColumn)
        +N' decimal('+CONVERT(nvarchar(10),@costPrecision)+N',6) '+CASE WHEN @costNullable=1 THEN N'NULL' ELSE N'NOT NULL' END;
    EXEC sys.sp_executesql @costSql;
    FETCH NEXT FROM jardCostCursor INTO @costColumn,@costPrecision,@costNullable;
END;
CLOSE jardCostCursor;
DEALLOCATE jardCostCursor;")
            ' Movement-table columns are added only when that table exists; the table is never
            ' created here. Existing movements get 0 or null in each new column.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblFatoraHaraka','U') IS NOT NULL AND COL_LENGTH('dbo.TblFatoraHaraka','JardCalcVersion') IS NULL ALTER TABLE dbo.TblFatoraHaraka ADD JardCalcVersion bigint NULL CONSTRAINT DF_TblFatoraHaraka_JardCalcVersion DEFAULT 0 WITH VALUES")
            ' Movements saved before this column existed carry 0 for JardSourceLineID through WITH
            ' VALUES.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblFatoraHaraka','U') IS NOT NULL AND COL_LENGTH('dbo.TblFatoraHaraka','JardSourceLineID') IS NULL ALTER TABLE dbo.TblFatoraHaraka ADD JardSourceLineID bigint NULL CONSTRAINT DF_TblFatoraHaraka_JardSourceLineID DEFAULT 0 WITH VALUES")
            ' The count quantities added to movements use decimal(18,3), the same type as the
            ' line-table quantity columns.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblFatoraHaraka','U') IS NOT NULL AND COL_LENGTH('dbo.TblFatoraHaraka','JardBookKmiaAtCount') IS NULL ALTER TABLE dbo.TblFatoraHaraka ADD JardBookKmiaAtCount decimal(18,3) NULL CONSTRAINT DF_TblFatoraHaraka_JardBookKmiaAtCount DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblFatoraHaraka','U') IS NOT NULL AND COL_LENGTH('dbo.TblFatoraHaraka','JardRawCountKmia') IS NULL ALTER TABLE dbo.TblFatoraHaraka ADD JardRawCountKmia decimal(18,3) NULL CONSTRAINT DF_TblFatoraHaraka_JardRawCountKmia DEFAULT 0 WITH VALUES")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblFatoraHaraka','U') IS NOT NULL AND COL_LENGTH('dbo.TblFatoraHaraka','JardMovementAfterCount') IS NULL ALTER TABLE dbo.TblFatoraHaraka ADD JardMovementAfterCount decimal(18,3) NULL CONSTRAINT DF_TblFatoraHaraka_JardMovementAfterCount DEFAULT 0 WITH VALUES")
            ' Count date and time on movements use date and time(7), the same types as CountDate
            ' and CountTime on the line table.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblFatoraHaraka','U') IS NOT NULL AND COL_LENGTH('dbo.TblFatoraHaraka','JardCountDate') IS NULL ALTER TABLE dbo.TblFatoraHaraka ADD JardCountDate date NULL")
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblFatoraHaraka','U') IS NOT NULL AND COL_LENGTH('dbo.TblFatoraHaraka','JardCountTime') IS NULL ALTER TABLE dbo.TblFatoraHaraka ADD JardCountTime time(7) NULL")
            ' Adds an int flag column to TblSecurity. WITH VALUES sets it to 0 on existing rows.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblSecurity','U') IS NOT NULL AND COL_LENGTH('dbo.TblSecurity','BarItemJardValueCorrection') IS NULL ALTER TABLE dbo.TblSecurity ADD BarItemJardValueCorrection int NULL CONSTRAINT DF_TblSecurity_BarItemJardValueCorrection DEFAULT 0 WITH VALUES")
            ' Sets the flag to 1 on rows with GroupNo 1 that hold 0 or null, and never touches
            ' other groups. This runs on every call, so a GroupNo 1 row set back to 0 is turned on
            ' again the next time the schema routine runs.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblSecurity','U') IS NOT NULL UPDATE dbo.TblSecurity SET BarItemJardValueCorrection=1 WHERE GroupNo=1 AND ISNULL(BarItemJardValueCorrection,0)=0")
            ' The correction table is created only when absent. Its values are decimal(18,3), and
            ' CorrectionStatus and Note default to empty strings.
            ExecuteSchemaNonQuery(canonCon, "
IF OBJECT_ID('dbo.TblItemJardValueCorrection','U') IS NULL
BEGIN
    CREATE TABLE dbo.TblItemJardValueCorrection(
        JardValueCorrectionID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblItemJardValueCorrection PRIMARY KEY,
        FatoraID bigint NULL CONSTRAINT DF_TblItemJardValueCorrection_FatoraID DEFAULT 0,
        DocumentType bigint NULL CONSTRAINT DF_TblItemJardValueCorrection_DocumentType DEFAULT 0,
        SourceQaidID bigint NULL CONSTRAINT DF_TblItemJardValueCorrection_SourceQaidID DEFAULT 0,
        CorrectionQaidID bigint NULL CONSTRAINT DF_TblItemJardValueCorrection_CorrectionQaidID DEFAULT 0,
        ActualValue decimal(18,3) NULL CONSTRAINT DF_TblItemJardValueCorrection_ActualValue DEFAULT 0,
        CorrectValue decimal(18,3) NULL CONSTRAINT DF_TblItemJardValueCorrection_CorrectValue DEFAULT 0,
        DifferenceValue decimal(18,3) NULL CONSTRAINT DF_TblItemJardValueCorrection_DifferenceValue DEFAULT 0,
        CorrectionStatus nvarchar(50) NULL CONSTRAINT DF_TblItemJardValueCorrection_Status DEFAULT N'',
        Note nvarchar(max) NULL CONSTRAINT DF_TblItemJardValueCorrection_Note DEFAULT N'',
        SaveUser bigint NULL CONSTRAINT DF_TblItemJardValueCorrection_SaveUser DEFAULT 0,
        SaveDate date NULL,
        SaveTime time(0) NULL,
        Del bigint NULL CONSTRAINT DF_TblItemJardValueCorrection_Del DEFAULT 0
    )
END")
            ' The unique index allows at most one correction row per FatoraID and DocumentType,
            ' deleted rows included, since Del is not in the key. If duplicates already exist,
            ' CREATE UNIQUE INDEX fails and the routine stops here, leaving the backfills and line
            ' indexes below unapplied.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardValueCorrection','U') IS NOT NULL AND NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID('dbo.TblItemJardValueCorrection') AND name='UX_TblItemJardValueCorrection_Document') CREATE UNIQUE INDEX UX_TblItemJardValueCorrection_Document ON dbo.TblItemJardValueCorrection(FatoraID,DocumentType)")
            ' Marks lines with a null or 0 CalcVersion as version 1 and copies BookKmia, or 0 when
            ' it is null, into OriginalBookKmia. It must run after CalcVersion is added above and
            ' before the next backfill. In the other order, counted lines would reach version 2
            ' first and skip the OriginalBookKmia copy. After one run, later runs only touch rows
            ' inserted with a CalcVersion of 0 or null.
            ExecuteSchemaNonQuery(canonCon, "IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL UPDATE dbo.TblItemJardMemoLine SET OriginalBookKmia=ISNULL(BookKmia,0), CalcVersion=1 WHERE ISNULL(CalcVersion,0)=0")
            ' Fills count fields on counted lines (JardDone 1) that still lack a CountDate, using
            ' the line's own save fields. A CountMovementID of 0 or null becomes the highest
            ' movement IDNumber among movements whose invoices were saved up to the line's save
            ' moment. An invoice with no SaveDate uses DocumentDate. A missing or unparseable
            ' invoice time counts as midnight and a line time as 23:59:59, so same-day movements
            ' fall before the line. A line with a null SaveDate keeps a null CountDate and is
            ' picked again next run. CalcVersion rises to at least 2.
            ExecuteSchemaNonQuery(canonCon, "
IF OBJECT_ID('dbo.TblItemJardMemoLine','U') IS NOT NULL
BEGIN
    UPDATE l
    SET LedgerKmiaAtCount=ISNULL(l.BookKmia,0),
        CountMovementID=CASE WHEN ISNULL(l.CountMovementID,0)=0 THEN ISNULL(w.MovementID,0) ELSE l.CountMovementID END,
        CountUser=ISNULL(NULLIF(l.CountUser,0),l.SaveUser),
        CountDate=ISNULL(l.CountDate,l.SaveDate),
        CountTime=ISNULL(l.CountTime,CONVERT(time(7),l.SaveTime)),
        CountRevision=CASE WHEN ISNULL(l.CountRevision,0)<1 THEN 1 ELSE l.CountRevision END,
        MovementAfterCount=ISNULL(l.MovementAfterCount,0),
        RolledPhysicalKmia=ISNULL(NULLIF(l.RolledPhysicalKmia,0),l.KmiaJard),
        CalcVersion=CASE WHEN ISNULL(l.CalcVersion,0)<2 THEN 2 ELSE l.CalcVersion END
    FROM dbo.TblItemJardMemoLine l
    OUTER APPLY (
        SELECT MAX(h.IDNumber) AS MovementID
        FROM dbo.TblFatoraHaraka h
        INNER JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType
        WHERE ISNULL(f.SaveDate,f.DocumentDate)<l.SaveDate OR
              (ISNULL(f.SaveDate,f.DocumentDate)=l.SaveDate AND ISNULL(TRY_CONVERT(time(7),f.SaveTime),'00:00:00')<=ISNULL(TRY_CONVERT(time(7),l.SaveTime),'23:59:59'))
    ) w
    WHERE ISNULL(l.JardDone,0)=1 AND l.CountDate IS NULL
END")
            ' The line indexes are created last, after the backfills have updated their rows. This
            ' one covers reads of a session's lines that skip deleted rows.
            ExecuteSchemaNonQuery(canonCon, "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblItemJardMemoLine_Session' AND object_id=OBJECT_ID('dbo.TblItemJardMemoLine')) CREATE INDEX IX_TblItemJardMemoLine_Session ON dbo.TblItemJardMemoLine(SessionID, Del)")
            ' Supports finding one item's lines within a store.
            ExecuteSchemaNonQuery(canonCon, "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblItemJardMemoLine_Item' AND object_id=OBJECT_ID('dbo.TblItemJardMemoLine')) CREATE INDEX IX_TblItemJardMemoLine_Item ON dbo.TblItemJardMemoLine(ItemID, StoreID, Del)")
            ' Matches the readiness query's lookups by session, item and expiry date, where the
            ' latest line for each item and SlahiaDate is chosen by JardSessionLineID.
            ExecuteSchemaNonQuery(canonCon, "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblItemJardMemoLine_SessionItemSlahia' AND object_id=OBJECT_ID('dbo.TblItemJardMemoLine')) CREATE INDEX IX_TblItemJardMemoLine_SessionItemSlahia ON dbo.TblItemJardMemoLine(SessionID, ItemID, SlahiaDate, Del)")
        End Using
    End Sub

#End Region

End Class
