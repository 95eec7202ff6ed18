' Keeps a fixed-asset register in SQL Server tables that this module creates and extends on
' demand, and recomputes an asset's cost, accumulated depreciation and book value from its
' movement rows and depreciation lines. Writes go through AddMovementCore and the asset and type
' savers; AddMovementCore and the edit path of SaveAsset end by calling RecalculateAssetBalances.
' Status changes are recorded as movements, so deleting one can roll the status back to the latest
' remaining status movement. The depreciation preview reads the recomputed balances, skips assets
' that already have a Monthly line for the month, and feeds grid tables and a journal preview
' without writing anything. Two pieces of module state are shared: the schema-ready flag tied to
' one connection string, and a cache of columns known to exist, which lets read queries fall back
' on older schemas.
Option Strict Off
Option Explicit On

''' <summary>
''' Fixed-asset register logic: schema upkeep, assets and types, movements, balance recalculation,
''' and the monthly depreciation preview. Public write methods wrap themselves in an
''' FendaTraedAssetUnitOfWork when none is active, so nested calls share the caller's.
''' </summary>
Public Module FendaTraedAssetService
    ''' <summary>
    ''' Values stored in TblFixedAsset.AssetStatus. SetAssetStatus also writes them as the
    ''' MovementType of a zero-amount movement, which is why MovementToAssetStatus and
    ''' ResetAssetStatusAfterMovementDelete accept status names as well as movement names.
    ''' PreviewDepreciation only considers assets whose status is StatusActive.
    ''' </summary>
    Public Const StatusDraft As String = "Draft"
    Public Const StatusInStoreNotInUse As String = "InStoreNotInUse"
    Public Const StatusActive As String = "Active"
    Public Const StatusSuspended As String = "Suspended"
    Public Const StatusHeldForSale As String = "HeldForSale"
    Public Const StatusTransferredToInventory As String = "TransferredToInventory"
    Public Const StatusSold As String = "Sold"
    Public Const StatusDisposed As String = "Disposed"

    ''' <summary>
    ''' Values stored in TblFixedAssetMovement.MovementType. RecalculateAssetBalances adds the
    ''' CostAmount of AcquireDirect, AcquireFromInventory, Addition, ComponentAddition and
    ''' ReplacementIn, and subtracts CostAmount and releases AccumDepRelease for ReplacementOut,
    ''' PartialDisposal, FullDisposal, TransferToInventory and DirectSale. Activate,
    ''' InventorySaleLink and EstimateChange fall in neither list, so their amounts never change the
    ''' balances. Activate, TransferToInventory, DirectSale and FullDisposal also change the asset's
    ''' status in AddMovementCore.
    ''' </summary>
    Public Const MovementAcquireDirect As String = "AcquireDirect"
    Public Const MovementAcquireFromInventory As String = "AcquireFromInventory"
    Public Const MovementActivate As String = "Activate"
    Public Const MovementAddition As String = "Addition"
    Public Const MovementComponentAddition As String = "ComponentAddition"
    Public Const MovementReplacementIn As String = "ReplacementIn"
    Public Const MovementReplacementOut As String = "ReplacementOut"
    Public Const MovementPartialDisposal As String = "PartialDisposal"
    Public Const MovementFullDisposal As String = "FullDisposal"
    Public Const MovementTransferToInventory As String = "TransferToInventory"
    Public Const MovementInventorySaleLink As String = "InventorySaleLink"
    Public Const MovementDirectSale As String = "DirectSale"
    Public Const MovementEstimateChange As String = "EstimateChange"
    ''' <summary>
    ''' Values for TblFixedAssetDepRun.RunSource. HasPostedDepreciation ignores Adjustment runs, and
    ''' the read queries show Manual when the column is missing or holds NULL; the schema batch also
    ''' rewrites empty RunSource values to Manual.
    ''' </summary>
    Public Const DepRunSourceManual As String = "Manual"
    Public Const DepRunSourceAutomatic As String = "Automatic"
    Public Const DepRunSourceAdjustment As String = "Adjustment"
    ''' <summary>
    ''' Values for TblFixedAssetDepLine.LineType. Only Monthly lines count in
    ''' PostedAssetMonthlyDepreciationRow and in the filtered unique index the schema batch tries to
    ''' create, so once that index exists an asset can hold only one live Monthly line per period,
    ''' while Adjustment lines are not limited that way.
    ''' </summary>
    Public Const DepLineTypeMonthly As String = "Monthly"
    Public Const DepLineTypeAdjustment As String = "Adjustment"
    ''' <summary>
    ''' Codes placed in the DepRowStatusCode column of the grid tables: DepreciationEligibilityTable
    ''' uses Eligible, Problem and Posted, DepreciationPreviewTable marks every row Eligible, the
    ''' runs table uses Run and both line tables use Line.
    ''' </summary>
    Public Const DepRowStatusEligible As String = "Eligible"
    Public Const DepRowStatusProblem As String = "Problem"
    Public Const DepRowStatusPosted As String = "Posted"
    Public Const DepRowStatusRun As String = "Run"
    Public Const DepRowStatusLine As String = "Line"
    Public Const DepRowStatusJournal As String = "Journal"

    ''' <summary>
    ''' True once the schema batch succeeded for the connection string held in
    ''' _schemaConnectionString. The callback in EnsureFixedAssetSchema only trusts the flag when
    ''' the current connection string matches, so pointing OBJ.SQLconn at another database makes the
    ''' batch run again whenever the gate invokes the callback.
    ''' </summary>
    Private _schemaEnsured As Boolean = False
    ''' <summary>
    ''' Connection string the schema flag belongs to; it is compared ordinally, so any textual
    ''' difference counts as a different database.
    ''' </summary>
    Private _schemaConnectionString As String = ""
    ''' <summary>
    ''' Lock object for ColumnExistsPositive; HashSet(Of T) does not support concurrent writers, so
    ''' every Contains and Add goes through this lock.
    ''' </summary>
    Private ReadOnly ColumnExistsSync As New Object
    ''' <summary>
    ''' Keys of the form connection|table|column for columns known to exist. Only positive answers
    ''' are stored: a missing column is queried again on each check, so it is picked up as soon as a
    ''' later schema run adds it. Ordinal comparison means the key must match exactly, including
    ''' case.
    ''' </summary>
    Private ReadOnly ColumnExistsPositive As New HashSet(Of String)(StringComparer.Ordinal)

    ''' <summary>
    ''' Builds an N-prefixed T-SQL Unicode literal by doubling single quotes, so the text it's
    ''' becomes N'it''s'. Any non-null object is first turned into text with Convert.ToString, which
    ''' uses the current culture for numbers and dates; the code below formats those with SqlDate or
    ''' invariant ToString instead.
    ''' </summary>
    Public Function SqlText(value As Object) As String
        ' Nothing and DBNull both become an empty Unicode literal, never SQL NULL, which matches
        ' the empty-string defaults of the text columns.
        If value Is Nothing OrElse IsDBNull(value) Then Return "N''"
        Return "N'" & Convert.ToString(value).Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Quoted yyyy-MM-dd literal for date columns. InvariantCulture fixes the Gregorian calendar
    ''' and Latin digits, so a current culture with another calendar or native digits cannot change
    ''' the text. The time part of value is dropped.
    ''' </summary>
    Public Function SqlDate(value As Date) As String
        Return "'" & value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "'"
    End Function

    ''' <summary>
    ''' Same as SqlDate but keeps hours, minutes and seconds on a 24-hour clock; fractions of a
    ''' second are dropped.
    ''' </summary>
    Public Function SqlDateTime(value As Date) As String
        Return "'" & value.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
    End Function

    ''' <summary>
    ''' Turns a cell or object into a Long through OBJ.ToDec followed by CLng. Any exception from
    ''' either step yields 0, so callers cannot tell a failed conversion from a stored zero. CLng
    ''' rounds a fraction to the nearest even integer, so 2.5 gives 2 and 3.5 gives 4.
    ''' </summary>
    Public Function ToLong(value As Object) As Long
        Try
            Return CLng(OBJ.ToDec(value, Nothing))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Integer counterpart of ToLong with the same 0 on failure; a value beyond the Integer range
    ''' overflows inside CInt and also comes back as 0.
    ''' </summary>
    Public Function ToInt(value As Object) As Integer
        Try
            Return CInt(OBJ.ToDec(value, Nothing))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Decimal counterpart of ToLong: whatever OBJ.ToDec returns goes through CDec, and any
    ''' exception gives 0D.
    ''' </summary>
    Public Function ToDecimalSafe(value As Object) As Decimal
        Try
            Return CDec(OBJ.ToDec(value, Nothing))
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Day 1 of the month after value's month. SaveAsset, AddMovementCore and
    ''' ApplyAssetStatusFromMovement use it to turn an in-service date into the depreciation start
    ''' date, so the month in which an asset goes into service is never itself depreciated.
    ''' </summary>
    Public Function FirstDayOfNextMonth(value As Date) As Date
        ' Stepping from day 1 keeps AddMonths from clamping: the 31st of one month plus one month
        ' would land on the 30th of a 30-day month, whereas day 1 plus one month is always day 1.
        ' For a December date, AddMonths carries into January of the next year.
        Dim monthStart As New Date(value.Year, value.Month, 1)
        Return monthStart.AddMonths(1)
    End Function

    ''' <summary>
    ''' Last calendar day of the month, with leap years taken from Date.DaysInMonth: month 2 ends on
    ''' day 29 in a leap year and on day 28 otherwise. An out-of-range month throws, which is why
    ''' PreviewDepreciation and DepreciationEligibilityTable validate monthNo first.
    ''' </summary>
    Public Function EndOfMonth(yearNo As Integer, monthNo As Integer) As Date
        Return New Date(yearNo, monthNo, Date.DaysInMonth(yearNo, monthNo))
    End Function

    ''' <summary>
    ''' Annual straight-line rate in percent, derived only from the useful life: 60 months gives
    ''' 12/60*100 = 20.000, and 7 months gives 171.428571..., rounded half away from zero to
    ''' 171.429. A zero or negative life gives 0 instead of dividing by zero.
    ''' </summary>
    Public Function CalculateAnnualRate(usefulLifeMonths As Integer) As Decimal
        If usefulLifeMonths <= 0 Then Return 0D
        Return Math.Round((12D / CDec(usefulLifeMonths)) * 100D, 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Monthly straight-line charge: (cost - salvage) / life, rounded to three decimals half away
    ''' from zero. Cost 10000, salvage 1000 and 36 months give 9000/36 = 250.000; cost 1000, no
    ''' salvage and 7 months give 142.857. Returns 0 for a non-positive life or when salvage is at
    ''' least the cost. It does not cap the charge at the remaining value; PreviewDepreciation
    ''' applies that cap.
    ''' </summary>
    Public Function CalculateStraightLineMonthly(costAmount As Decimal, salvageValue As Decimal, usefulLifeMonths As Integer) As Decimal
        If usefulLifeMonths <= 0 Then Return 0D
        Dim depreciableAmount As Decimal = Math.Max(costAmount - salvageValue, 0D)
        If depreciableAmount <= 0D Then Return 0D
        Return Math.Round(depreciableAmount / CDec(usefulLifeMonths), 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Creates or upgrades the fixed-asset tables through VelratoStartupSchemaGate.EnsureOnce,
    ''' keyed by a fixed name plus the current connection string, and leaves _schemaEnsured telling
    ''' callers whether the schema can be relied on. Most public methods call this first; once it
    ''' has succeeded for a connection string, the callback returns at once when invoked again.
    ''' </summary>
    Public Sub EnsureFixedAssetSchema(Optional showMessage As Boolean = True)
        Dim connectionString As String = ""
        ' Without OBJ or its SQLconn the connection string stays empty, so the gate key and the
        ' flag are then tied to an empty string.
        If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
            connectionString = OBJ.SQLconn.ConnectionString
        End If
        ' Captured by the callback so the code after the gate can tell that this call's batch
        ' failed, even when the gate itself reports success.
        Dim schemaFailed As Boolean = False

        If Not VelratoStartupSchemaGate.EnsureOnce("FendaTraedAssetService.EnsureFixedAssetSchema", connectionString,
            Sub()
                If _schemaEnsured AndAlso String.Equals(_schemaConnectionString, connectionString, StringComparison.Ordinal) Then Exit Sub
                ' Cleared before running the batch so that a failure, or an exception thrown out
                ' of ExecuteSchemaSql, leaves the module marked as not ready instead of keeping
                ' another connection's earlier success.
                _schemaEnsured = False
                ' GetFixedAssetSchemaSql is sent as one batch; ExecuteSchemaSql returns error
                ' text, and any non-blank text is treated as failure.
                Dim err As String = SilaDatabaseSchemaUpdateService.ExecuteSchemaSql(GetFixedAssetSchemaSql(), "لم يتم تجهيز جداول الأصول الثابتة.")
                If err.Trim <> "" Then
                    ' showMessage lets read-only callers such as HasPostedDepreciation and the
                    ' preview tables fail quietly with False or an empty result instead of raising
                    ' a dialog.
                    If showMessage Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", err, "FendaTraedAssetService.EnsureFixedAssetSchema", Nothing, MessageBoxIcon.Exclamation)
                    End If
                    schemaFailed = True
                    Exit Sub
                End If
                ' The flags are set inside the callback only after the batch reported no error, so
                ' later calls on the same connection skip the batch.
                _schemaConnectionString = connectionString
                _schemaEnsured = True
            End Sub) Then
            ' Set on every success the gate reports, whether or not the callback ran during this
            ' call, unless the batch failed during this call.
            If Not schemaFailed Then
                _schemaConnectionString = connectionString
                _schemaEnsured = True
                Exit Sub
            End If
        End If

        ' When the gate reports failure or the batch failed, and the flags were not set, its entry
        ' for this key and connection string is dropped so the outcome is not kept against that
        ' connection.
        If Not _schemaEnsured Then
            VelratoStartupSchemaGate.ForgetEnsure("FendaTraedAssetService.EnsureFixedAssetSchema", connectionString)
        End If
    End Sub

    ''' <summary>
    ''' Runs the schema check and reports the resulting flag, so callers get False rather than an
    ''' exception when the tables could not be prepared.
    ''' </summary>
    Public Function EnsureFixedAssetSchemaReady(Optional showMessage As Boolean = True) As Boolean
        EnsureFixedAssetSchema(showMessage)
        Return _schemaEnsured
    End Function

    ''' <summary>
    ''' Checks through COL_LENGTH whether dbo.&lt;table&gt; has a column, letting the read queries
    ''' use newer columns such as LineType or RunSource when present and fall back to literals or
    ''' DepAmount when not. Blank names answer False without a query.
    ''' </summary>
    Private Function FixedAssetColumnExists(tableName As String, columnName As String) As Boolean
        ' Appending an empty string turns Nothing into an empty string, and quotes are doubled
        ' because both names are spliced into N'...' literals below.
        tableName = (tableName & "").Replace("'", "''")
        columnName = (columnName & "").Replace("'", "''")
        If tableName = "" OrElse columnName = "" Then Return False
        Dim connectionString As String = ""
        If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
            connectionString = OBJ.SQLconn.ConnectionString
        End If
        ' The connection string is part of the key, so a column seen in one database is not
        ' assumed in another; the names in the key are the quote-doubled forms.
        Dim cacheKey As String = connectionString & "|" & tableName & "|" & columnName
        ' Only the set lookup is inside the lock; the database query below runs unlocked, so two
        ' threads may both query the same column, and the second Add changes nothing because
        ' HashSet.Add ignores a key already present.
        SyncLock ColumnExistsSync
            If ColumnExistsPositive.Contains(cacheKey) Then Return True
        End SyncLock

        Dim exists As Boolean =
            FendaTraedAssetUnitOfWork.Exists("SELECT 1 WHERE COL_LENGTH(N'dbo." & tableName & "', N'" & columnName & "') IS NOT NULL")
        ' Only found columns are cached; a negative answer is asked again next time.
        If exists Then
            SyncLock ColumnExistsSync
                ColumnExistsPositive.Add(cacheKey)
            End SyncLock
        End If
        Return exists
    End Function

    ''' <summary>
    ''' Builds the T-SQL batch run by EnsureFixedAssetSchema: create each of the six tables when
    ''' missing, add each column missing from older versions, backfill the Qaid document type and id
    ''' from TblQaidNo where a QaidID is set but either companion is 0, add the TblSecurity
    ''' permission columns, default empty RunSource and LineType, copy DepAmount into empty
    ''' OriginalDepAmount and ManualDepAmount, and create the indexes that do not yet exist. Every
    ''' step is guarded by an existence test or a WHERE filter, so repeated runs only touch rows
    ''' that still need a backfill.
    ''' </summary>
    Public Function GetFixedAssetSchemaSql() As String
        ' Statements that reference a column added earlier in the same batch go through EXEC,
        ' because SQL Server compiles the whole batch before any ALTER runs and would reject the
        ' unknown column, while EXEC compiles its text only when reached. The unique filtered
        ' index on Monthly lines per asset and period is created only when no duplicate live
        ' Monthly lines exist; otherwise it is skipped without error and tried again on the next
        ' run. DocumentClassification columns are limited to 0 through 2 by a CHECK constraint.
        Return "
IF OBJECT_ID(N'dbo.TblFixedAssetType', N'U') IS NULL
CREATE TABLE dbo.TblFixedAssetType(
    FixedAssetTypeID bigint IDENTITY(1,1) NOT NULL,
    TypeName nvarchar(250) NULL DEFAULT '',
    AssetTreeID bigint NULL DEFAULT 0,
    AccumDepTreeID bigint NULL DEFAULT 0,
    DepExpenseTreeID bigint NULL DEFAULT 0,
    GainTreeID bigint NULL DEFAULT 0,
    LossTreeID bigint NULL DEFAULT 0,
    InventoryTreeID bigint NULL DEFAULT 0,
    DefaultUsefulLifeMonths int NULL DEFAULT 0,
    DefaultSalvageValue decimal(18,3) NULL DEFAULT 0,
    DefaultDepRateAnnual decimal(18,3) NULL DEFAULT 0,
    TypeNote nvarchar(max) NULL,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL DEFAULT 0,
    EditDate date NULL,
    EditTime time(7) NULL,
    DeleteUser bigint NULL DEFAULT 0,
    DeleteDate date NULL,
    DeleteTime time(7) NULL,
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblFixedAssetType PRIMARY KEY CLUSTERED (FixedAssetTypeID ASC)
)

IF OBJECT_ID(N'dbo.TblFixedAsset', N'U') IS NULL
CREATE TABLE dbo.TblFixedAsset(
    FixedAssetID bigint IDENTITY(1,1) NOT NULL,
    AssetCode nvarchar(100) NULL DEFAULT '',
    AssetName nvarchar(250) NULL DEFAULT '',
    FixedAssetTypeID bigint NULL DEFAULT 0,
    ParentAssetID bigint NULL DEFAULT 0,
    AssetStatus nvarchar(50) NULL DEFAULT 'Draft',
    AcquisitionDate date NULL,
    InServiceDate date NULL,
    DepStartDate date NULL,
    UsefulLifeMonths int NULL DEFAULT 0,
    SalvageValue decimal(18,3) NULL DEFAULT 0,
    DepRateAnnual decimal(18,3) NULL DEFAULT 0,
    OriginalCost decimal(18,3) NULL DEFAULT 0,
    CapitalizedCost decimal(18,3) NULL DEFAULT 0,
    DisposedCost decimal(18,3) NULL DEFAULT 0,
    AccumulatedDepreciation decimal(18,3) NULL DEFAULT 0,
    CurrentBookValue decimal(18,3) NULL DEFAULT 0,
    AssetTreeID bigint NULL DEFAULT 0,
    AccumDepTreeID bigint NULL DEFAULT 0,
    DepExpenseTreeID bigint NULL DEFAULT 0,
    GainTreeID bigint NULL DEFAULT 0,
    LossTreeID bigint NULL DEFAULT 0,
    InventoryTreeID bigint NULL DEFAULT 0,
    TreeCostID bigint NULL DEFAULT 0,
    StoreID bigint NULL DEFAULT 0,
    CustodyName nvarchar(250) NULL DEFAULT '',
    ItemID bigint NULL DEFAULT 0,
    UnitID bigint NULL DEFAULT 0,
    SourceFatoraID bigint NULL DEFAULT 0,
    SourceDocumentType bigint NULL DEFAULT 0,
    SourceQaidID bigint NULL DEFAULT 0,
    SourceQaidDocumentType bigint NULL DEFAULT 0,
    SourceQaidDocumentID bigint NULL DEFAULT 0,
    DirectSaleQaidID bigint NULL DEFAULT 0,
    DirectSaleQaidDocumentType bigint NULL DEFAULT 0,
    DirectSaleQaidDocumentID bigint NULL DEFAULT 0,
    SoldDate date NULL,
    DisposedDate date NULL,
    AssetNote nvarchar(max) NULL,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL DEFAULT 0,
    EditDate date NULL,
    EditTime time(7) NULL,
    DeleteUser bigint NULL DEFAULT 0,
    DeleteDate date NULL,
    DeleteTime time(7) NULL,
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblFixedAsset PRIMARY KEY CLUSTERED (FixedAssetID ASC)
)

IF OBJECT_ID(N'dbo.TblFixedAssetMovement', N'U') IS NULL
CREATE TABLE dbo.TblFixedAssetMovement(
    MovementID bigint IDENTITY(1,1) NOT NULL,
    FixedAssetID bigint NULL DEFAULT 0,
    ParentAssetID bigint NULL DEFAULT 0,
    MovementType nvarchar(50) NULL DEFAULT '',
    MovementDate date NULL,
    CostAmount decimal(18,3) NULL DEFAULT 0,
    AccumDepRelease decimal(18,3) NULL DEFAULT 0,
    BookValueAmount decimal(18,3) NULL DEFAULT 0,
    ProceedsAmount decimal(18,3) NULL DEFAULT 0,
    Quantity decimal(18,3) NULL DEFAULT 0,
    QaidID bigint NULL DEFAULT 0,
    QaidDocumentType bigint NULL DEFAULT 0,
    QaidDocumentID bigint NULL DEFAULT 0,
    FatoraID bigint NULL DEFAULT 0,
    DocumentType bigint NULL DEFAULT 0,
    StoreID bigint NULL DEFAULT 0,
    ItemID bigint NULL DEFAULT 0,
    UnitID bigint NULL DEFAULT 0,
    TreeCostID bigint NULL DEFAULT 0,
    IsPosted int NULL DEFAULT 0,
    IsApproved int NULL DEFAULT 1,
    MovementNote nvarchar(max) NULL,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL DEFAULT 0,
    EditDate date NULL,
    EditTime time(7) NULL,
    DeleteUser bigint NULL DEFAULT 0,
    DeleteDate date NULL,
    DeleteTime time(7) NULL,
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblFixedAssetMovement PRIMARY KEY CLUSTERED (MovementID ASC)
)

IF OBJECT_ID(N'dbo.TblFixedAssetDepRun', N'U') IS NULL
CREATE TABLE dbo.TblFixedAssetDepRun(
    DepRunID bigint IDENTITY(1,1) NOT NULL,
    DepYear int NULL DEFAULT 0,
    DepMonth int NULL DEFAULT 0,
    PeriodStart date NULL,
    PeriodEnd date NULL,
    RunDate date NULL,
    RunSource nvarchar(50) NULL DEFAULT 'Manual',
    RunStatus nvarchar(50) NULL DEFAULT 'Preview',
    QaidID bigint NULL DEFAULT 0,
    QaidDocumentType bigint NULL DEFAULT 0,
    QaidDocumentID bigint NULL DEFAULT 0,
    TotalDepreciation decimal(18,3) NULL DEFAULT 0,
    DocumentWait int NULL DEFAULT 1,
    RunNote nvarchar(max) NULL,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL DEFAULT 0,
    EditDate date NULL,
    EditTime time(7) NULL,
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblFixedAssetDepRun PRIMARY KEY CLUSTERED (DepRunID ASC)
)

IF OBJECT_ID(N'dbo.TblFixedAssetDepLine', N'U') IS NULL
CREATE TABLE dbo.TblFixedAssetDepLine(
    DepLineID bigint IDENTITY(1,1) NOT NULL,
    DepRunID bigint NULL DEFAULT 0,
    FixedAssetID bigint NULL DEFAULT 0,
    PeriodStart date NULL,
    PeriodEnd date NULL,
    CostAmount decimal(18,3) NULL DEFAULT 0,
    SalvageValue decimal(18,3) NULL DEFAULT 0,
    AccumulatedBefore decimal(18,3) NULL DEFAULT 0,
    BookValueBefore decimal(18,3) NULL DEFAULT 0,
    DepAmount decimal(18,3) NULL DEFAULT 0,
    LineType nvarchar(50) NULL DEFAULT 'Monthly',
    OriginalDepAmount decimal(18,3) NULL DEFAULT 0,
    ManualDepAmount decimal(18,3) NULL DEFAULT 0,
    ManualReason nvarchar(max) NULL,
    AccumulatedAfter decimal(18,3) NULL DEFAULT 0,
    BookValueAfter decimal(18,3) NULL DEFAULT 0,
    TreeCostID bigint NULL DEFAULT 0,
    DepExpenseTreeID bigint NULL DEFAULT 0,
    AccumDepTreeID bigint NULL DEFAULT 0,
    QaidID bigint NULL DEFAULT 0,
    QaidDocumentType bigint NULL DEFAULT 0,
    QaidDocumentID bigint NULL DEFAULT 0,
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblFixedAssetDepLine PRIMARY KEY CLUSTERED (DepLineID ASC)
)

IF OBJECT_ID(N'dbo.TblFixedAssetLink', N'U') IS NULL
CREATE TABLE dbo.TblFixedAssetLink(
    LinkID bigint IDENTITY(1,1) NOT NULL,
    FixedAssetID bigint NULL DEFAULT 0,
    MovementID bigint NULL DEFAULT 0,
    LinkType nvarchar(50) NULL DEFAULT '',
    LinkTable nvarchar(100) NULL DEFAULT '',
    LinkIDNumber bigint NULL DEFAULT 0,
    QaidID bigint NULL DEFAULT 0,
    QaidDocumentType bigint NULL DEFAULT 0,
    QaidDocumentID bigint NULL DEFAULT 0,
    FatoraID bigint NULL DEFAULT 0,
    DocumentType bigint NULL DEFAULT 0,
    LinkNote nvarchar(max) NULL,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime time(7) NULL,
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblFixedAssetLink PRIMARY KEY CLUSTERED (LinkID ASC)
)

IF OBJECT_ID('dbo.TblFixedAssetType','U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.TblFixedAssetType','TypeName') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD TypeName nvarchar(250) NULL DEFAULT N'' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','AssetTreeID') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD AssetTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','AccumDepTreeID') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD AccumDepTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','DepExpenseTreeID') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD DepExpenseTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','GainTreeID') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD GainTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','LossTreeID') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD LossTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','InventoryTreeID') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD InventoryTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','DefaultUsefulLifeMonths') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD DefaultUsefulLifeMonths int NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','DefaultSalvageValue') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD DefaultSalvageValue decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','DefaultDepRateAnnual') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD DefaultDepRateAnnual decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','TypeNote') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD TypeNote nvarchar(max) NULL
    IF COL_LENGTH('dbo.TblFixedAssetType','SaveUser') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD SaveUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','SaveDate') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD SaveDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetType','SaveTime') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD SaveTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAssetType','EditUser') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD EditUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','EditDate') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD EditDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetType','EditTime') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD EditTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAssetType','DeleteUser') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD DeleteUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetType','DeleteDate') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD DeleteDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetType','DeleteTime') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD DeleteTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAssetType','Del') IS NULL ALTER TABLE dbo.TblFixedAssetType ADD Del int NULL DEFAULT 0 WITH VALUES
END

IF OBJECT_ID('dbo.TblFixedAsset','U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.TblFixedAsset','AssetCode') IS NULL ALTER TABLE dbo.TblFixedAsset ADD AssetCode nvarchar(100) NULL DEFAULT N'' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','AssetName') IS NULL ALTER TABLE dbo.TblFixedAsset ADD AssetName nvarchar(250) NULL DEFAULT N'' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','FixedAssetTypeID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD FixedAssetTypeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','ParentAssetID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD ParentAssetID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','AssetStatus') IS NULL ALTER TABLE dbo.TblFixedAsset ADD AssetStatus nvarchar(50) NULL DEFAULT N'Draft' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','AcquisitionDate') IS NULL ALTER TABLE dbo.TblFixedAsset ADD AcquisitionDate date NULL
    IF COL_LENGTH('dbo.TblFixedAsset','InServiceDate') IS NULL ALTER TABLE dbo.TblFixedAsset ADD InServiceDate date NULL
    IF COL_LENGTH('dbo.TblFixedAsset','DepStartDate') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DepStartDate date NULL
    IF COL_LENGTH('dbo.TblFixedAsset','UsefulLifeMonths') IS NULL ALTER TABLE dbo.TblFixedAsset ADD UsefulLifeMonths int NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','SalvageValue') IS NULL ALTER TABLE dbo.TblFixedAsset ADD SalvageValue decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','DepRateAnnual') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DepRateAnnual decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','OriginalCost') IS NULL ALTER TABLE dbo.TblFixedAsset ADD OriginalCost decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','CapitalizedCost') IS NULL ALTER TABLE dbo.TblFixedAsset ADD CapitalizedCost decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','DisposedCost') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DisposedCost decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','AccumulatedDepreciation') IS NULL ALTER TABLE dbo.TblFixedAsset ADD AccumulatedDepreciation decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','CurrentBookValue') IS NULL ALTER TABLE dbo.TblFixedAsset ADD CurrentBookValue decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','AssetTreeID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD AssetTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','AccumDepTreeID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD AccumDepTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','DepExpenseTreeID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DepExpenseTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','GainTreeID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD GainTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','LossTreeID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD LossTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','InventoryTreeID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD InventoryTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','TreeCostID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD TreeCostID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','StoreID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD StoreID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','CustodyName') IS NULL ALTER TABLE dbo.TblFixedAsset ADD CustodyName nvarchar(250) NULL DEFAULT N'' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','ItemID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD ItemID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','UnitID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD UnitID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','SourceFatoraID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD SourceFatoraID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','SourceDocumentType') IS NULL ALTER TABLE dbo.TblFixedAsset ADD SourceDocumentType bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','SourceQaidID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD SourceQaidID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','SourceQaidDocumentType') IS NULL ALTER TABLE dbo.TblFixedAsset ADD SourceQaidDocumentType bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','SourceQaidDocumentID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD SourceQaidDocumentID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','DirectSaleQaidID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DirectSaleQaidID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','DirectSaleQaidDocumentType') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DirectSaleQaidDocumentType bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','DirectSaleQaidDocumentID') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DirectSaleQaidDocumentID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','SoldDate') IS NULL ALTER TABLE dbo.TblFixedAsset ADD SoldDate date NULL
    IF COL_LENGTH('dbo.TblFixedAsset','DisposedDate') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DisposedDate date NULL
    IF COL_LENGTH('dbo.TblFixedAsset','AssetNote') IS NULL ALTER TABLE dbo.TblFixedAsset ADD AssetNote nvarchar(max) NULL
    IF COL_LENGTH('dbo.TblFixedAsset','SaveUser') IS NULL ALTER TABLE dbo.TblFixedAsset ADD SaveUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','SaveDate') IS NULL ALTER TABLE dbo.TblFixedAsset ADD SaveDate date NULL
    IF COL_LENGTH('dbo.TblFixedAsset','SaveTime') IS NULL ALTER TABLE dbo.TblFixedAsset ADD SaveTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAsset','EditUser') IS NULL ALTER TABLE dbo.TblFixedAsset ADD EditUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','EditDate') IS NULL ALTER TABLE dbo.TblFixedAsset ADD EditDate date NULL
    IF COL_LENGTH('dbo.TblFixedAsset','EditTime') IS NULL ALTER TABLE dbo.TblFixedAsset ADD EditTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAsset','DeleteUser') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DeleteUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAsset','DeleteDate') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DeleteDate date NULL
    IF COL_LENGTH('dbo.TblFixedAsset','DeleteTime') IS NULL ALTER TABLE dbo.TblFixedAsset ADD DeleteTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAsset','Del') IS NULL ALTER TABLE dbo.TblFixedAsset ADD Del int NULL DEFAULT 0 WITH VALUES
END

IF OBJECT_ID('dbo.TblFixedAssetMovement','U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.TblFixedAssetMovement','FixedAssetID') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD FixedAssetID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','ParentAssetID') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD ParentAssetID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','MovementType') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD MovementType nvarchar(50) NULL DEFAULT N'' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','MovementDate') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD MovementDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetMovement','CostAmount') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD CostAmount decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','AccumDepRelease') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD AccumDepRelease decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','BookValueAmount') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD BookValueAmount decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','ProceedsAmount') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD ProceedsAmount decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','Quantity') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD Quantity decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','QaidID') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD QaidID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','QaidDocumentType') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD QaidDocumentType bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','QaidDocumentID') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD QaidDocumentID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','FatoraID') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD FatoraID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','DocumentType') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD DocumentType bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','StoreID') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD StoreID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','ItemID') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD ItemID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','UnitID') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD UnitID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','TreeCostID') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD TreeCostID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','IsPosted') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD IsPosted int NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','IsApproved') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD IsApproved int NULL DEFAULT 1 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','MovementNote') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD MovementNote nvarchar(max) NULL
    IF COL_LENGTH('dbo.TblFixedAssetMovement','SaveUser') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD SaveUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','SaveDate') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD SaveDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetMovement','SaveTime') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD SaveTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAssetMovement','EditUser') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD EditUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','EditDate') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD EditDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetMovement','EditTime') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD EditTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAssetMovement','DeleteUser') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD DeleteUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','DeleteDate') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD DeleteDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetMovement','DeleteTime') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD DeleteTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAssetMovement','Del') IS NULL ALTER TABLE dbo.TblFixedAssetMovement ADD Del int NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetMovement','DocumentClassification') IS NULL EXEC(N'ALTER TABLE dbo.TblFixedAssetMovement ADD DocumentClassification tinyint NULL CONSTRAINT DF_TblFixedAssetMovement_DocumentClassification DEFAULT(0) WITH VALUES, CONSTRAINT CK_TblFixedAssetMovement_DocumentClassification CHECK(DocumentClassification BETWEEN 0 AND 2)')
END

IF OBJECT_ID('dbo.TblFixedAssetDepRun','U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','DepYear') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD DepYear int NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','DepMonth') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD DepMonth int NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','PeriodStart') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD PeriodStart date NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','PeriodEnd') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD PeriodEnd date NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','RunDate') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD RunDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','RunSource') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD RunSource nvarchar(50) NULL DEFAULT N'Manual' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','RunStatus') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD RunStatus nvarchar(50) NULL DEFAULT N'Preview' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','QaidID') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD QaidID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','QaidDocumentType') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD QaidDocumentType bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','QaidDocumentID') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD QaidDocumentID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','TotalDepreciation') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD TotalDepreciation decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','DocumentWait') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD DocumentWait int NULL DEFAULT 1 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','RunNote') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD RunNote nvarchar(max) NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','SaveUser') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD SaveUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','SaveDate') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD SaveDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','SaveTime') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD SaveTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','EditUser') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD EditUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','EditDate') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD EditDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','EditTime') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD EditTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','Del') IS NULL ALTER TABLE dbo.TblFixedAssetDepRun ADD Del int NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepRun','DocumentClassification') IS NULL EXEC(N'ALTER TABLE dbo.TblFixedAssetDepRun ADD DocumentClassification tinyint NULL CONSTRAINT DF_TblFixedAssetDepRun_DocumentClassification DEFAULT(0) WITH VALUES, CONSTRAINT CK_TblFixedAssetDepRun_DocumentClassification CHECK(DocumentClassification BETWEEN 0 AND 2)')
END

IF OBJECT_ID('dbo.TblFixedAssetDepLine','U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','DepRunID') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD DepRunID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','FixedAssetID') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD FixedAssetID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','PeriodStart') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD PeriodStart date NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','PeriodEnd') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD PeriodEnd date NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','CostAmount') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD CostAmount decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','SalvageValue') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD SalvageValue decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','AccumulatedBefore') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD AccumulatedBefore decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','BookValueBefore') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD BookValueBefore decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','DepAmount') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD DepAmount decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','LineType') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD LineType nvarchar(50) NULL DEFAULT N'Monthly' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','OriginalDepAmount') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD OriginalDepAmount decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','ManualDepAmount') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD ManualDepAmount decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','ManualReason') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD ManualReason nvarchar(max) NULL
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','AccumulatedAfter') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD AccumulatedAfter decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','BookValueAfter') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD BookValueAfter decimal(18,3) NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','TreeCostID') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD TreeCostID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','DepExpenseTreeID') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD DepExpenseTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','AccumDepTreeID') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD AccumDepTreeID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','QaidID') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD QaidID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','QaidDocumentType') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD QaidDocumentType bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','QaidDocumentID') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD QaidDocumentID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetDepLine','Del') IS NULL ALTER TABLE dbo.TblFixedAssetDepLine ADD Del int NULL DEFAULT 0 WITH VALUES
END

IF OBJECT_ID('dbo.TblFixedAssetLink','U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.TblFixedAssetLink','FixedAssetID') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD FixedAssetID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','MovementID') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD MovementID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','LinkType') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD LinkType nvarchar(50) NULL DEFAULT N'' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','LinkTable') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD LinkTable nvarchar(100) NULL DEFAULT N'' WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','LinkIDNumber') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD LinkIDNumber bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','QaidID') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD QaidID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','QaidDocumentType') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD QaidDocumentType bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','QaidDocumentID') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD QaidDocumentID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','FatoraID') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD FatoraID bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','DocumentType') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD DocumentType bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','LinkNote') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD LinkNote nvarchar(max) NULL
    IF COL_LENGTH('dbo.TblFixedAssetLink','SaveUser') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD SaveUser bigint NULL DEFAULT 0 WITH VALUES
    IF COL_LENGTH('dbo.TblFixedAssetLink','SaveDate') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD SaveDate date NULL
    IF COL_LENGTH('dbo.TblFixedAssetLink','SaveTime') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD SaveTime time(7) NULL
    IF COL_LENGTH('dbo.TblFixedAssetLink','Del') IS NULL ALTER TABLE dbo.TblFixedAssetLink ADD Del int NULL DEFAULT 0 WITH VALUES
END

IF OBJECT_ID('dbo.TblFixedAsset','U') IS NOT NULL
AND OBJECT_ID('dbo.TblQaidNo','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAsset','SourceQaidID') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAsset','SourceQaidDocumentType') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAsset','SourceQaidDocumentID') IS NOT NULL
EXEC(N'UPDATE a SET SourceQaidDocumentType=ISNULL(n.DocumentType,0), SourceQaidDocumentID=ISNULL(n.DocumentID,0)
FROM dbo.TblFixedAsset a
JOIN dbo.TblQaidNo n ON n.QaidID=a.SourceQaidID
WHERE ISNULL(a.SourceQaidID,0)<>0 AND (ISNULL(a.SourceQaidDocumentType,0)=0 OR ISNULL(a.SourceQaidDocumentID,0)=0)')

IF OBJECT_ID('dbo.TblFixedAsset','U') IS NOT NULL
AND OBJECT_ID('dbo.TblQaidNo','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAsset','DirectSaleQaidID') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAsset','DirectSaleQaidDocumentType') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAsset','DirectSaleQaidDocumentID') IS NOT NULL
EXEC(N'UPDATE a SET DirectSaleQaidDocumentType=ISNULL(n.DocumentType,0), DirectSaleQaidDocumentID=ISNULL(n.DocumentID,0)
FROM dbo.TblFixedAsset a
JOIN dbo.TblQaidNo n ON n.QaidID=a.DirectSaleQaidID
WHERE ISNULL(a.DirectSaleQaidID,0)<>0 AND (ISNULL(a.DirectSaleQaidDocumentType,0)=0 OR ISNULL(a.DirectSaleQaidDocumentID,0)=0)')

IF OBJECT_ID('dbo.TblFixedAssetMovement','U') IS NOT NULL
AND OBJECT_ID('dbo.TblQaidNo','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetMovement','QaidID') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetMovement','QaidDocumentType') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetMovement','QaidDocumentID') IS NOT NULL
EXEC(N'UPDATE m SET QaidDocumentType=ISNULL(n.DocumentType,0), QaidDocumentID=ISNULL(n.DocumentID,0)
FROM dbo.TblFixedAssetMovement m
JOIN dbo.TblQaidNo n ON n.QaidID=m.QaidID
WHERE ISNULL(m.QaidID,0)<>0 AND (ISNULL(m.QaidDocumentType,0)=0 OR ISNULL(m.QaidDocumentID,0)=0)')

IF OBJECT_ID('dbo.TblFixedAssetDepRun','U') IS NOT NULL
AND OBJECT_ID('dbo.TblQaidNo','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepRun','QaidID') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepRun','QaidDocumentType') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepRun','QaidDocumentID') IS NOT NULL
EXEC(N'UPDATE r SET QaidDocumentType=ISNULL(n.DocumentType,0), QaidDocumentID=ISNULL(n.DocumentID,0)
FROM dbo.TblFixedAssetDepRun r
JOIN dbo.TblQaidNo n ON n.QaidID=r.QaidID
WHERE ISNULL(r.QaidID,0)<>0 AND (ISNULL(r.QaidDocumentType,0)=0 OR ISNULL(r.QaidDocumentID,0)=0)')

IF OBJECT_ID('dbo.TblFixedAssetDepLine','U') IS NOT NULL
AND OBJECT_ID('dbo.TblQaidNo','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','QaidID') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','QaidDocumentType') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','QaidDocumentID') IS NOT NULL
EXEC(N'UPDATE l SET QaidDocumentType=ISNULL(n.DocumentType,0), QaidDocumentID=ISNULL(n.DocumentID,0)
FROM dbo.TblFixedAssetDepLine l
JOIN dbo.TblQaidNo n ON n.QaidID=l.QaidID
WHERE ISNULL(l.QaidID,0)<>0 AND (ISNULL(l.QaidDocumentType,0)=0 OR ISNULL(l.QaidDocumentID,0)=0)')

IF OBJECT_ID('dbo.TblFixedAssetLink','U') IS NOT NULL
AND OBJECT_ID('dbo.TblQaidNo','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetLink','QaidID') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetLink','QaidDocumentType') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetLink','QaidDocumentID') IS NOT NULL
EXEC(N'UPDATE l SET QaidDocumentType=ISNULL(n.DocumentType,0), QaidDocumentID=ISNULL(n.DocumentID,0)
FROM dbo.TblFixedAssetLink l
JOIN dbo.TblQaidNo n ON n.QaidID=l.QaidID
WHERE ISNULL(l.QaidID,0)<>0 AND (ISNULL(l.QaidDocumentType,0)=0 OR ISNULL(l.QaidDocumentID,0)=0)')

IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetCenter') IS NULL
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarFixedAssetCenter int DEFAULT 1 WITH VALUES')

IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'RibbonPageFixedAssets') IS NULL
EXEC(N'ALTER TABLE dbo.TblSecurity ADD RibbonPageFixedAssets int DEFAULT 1 WITH VALUES')

IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetTypes') IS NULL
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarFixedAssetTypes int DEFAULT 1 WITH VALUES')

IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetCard') IS NULL
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarFixedAssetCard int DEFAULT 1 WITH VALUES')

IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetMovement') IS NULL
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarFixedAssetMovement int DEFAULT 1 WITH VALUES')

IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetMovementDelete') IS NULL
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarFixedAssetMovementDelete int DEFAULT 1 WITH VALUES')

IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetDepreciation') IS NULL
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarFixedAssetDepreciation int DEFAULT 1 WITH VALUES')

IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetDisposal') IS NULL
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarFixedAssetDisposal int DEFAULT 1 WITH VALUES')

IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetInventoryTransfer') IS NULL
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarFixedAssetInventoryTransfer int DEFAULT 1 WITH VALUES')

IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'BarFixedAssetReports') IS NULL
EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarFixedAssetReports int DEFAULT 1 WITH VALUES')

IF OBJECT_ID('dbo.TblFixedAssetDepRun','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepRun','DepYear') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepRun','DepMonth') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepRun','RunStatus') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepRun','Del') IS NOT NULL
AND NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblFixedAssetDepRun_Period' AND object_id = OBJECT_ID(N'dbo.TblFixedAssetDepRun'))
EXEC(N'CREATE INDEX IX_TblFixedAssetDepRun_Period ON dbo.TblFixedAssetDepRun(DepYear, DepMonth, RunStatus, Del)')

IF OBJECT_ID('dbo.TblFixedAssetDepRun','U') IS NOT NULL AND COL_LENGTH('dbo.TblFixedAssetDepRun','RunSource') IS NOT NULL
EXEC(N'UPDATE dbo.TblFixedAssetDepRun SET RunSource=N''Manual'' WHERE ISNULL(RunSource,N'''')=N''''')

IF OBJECT_ID('dbo.TblFixedAssetDepLine','U') IS NOT NULL AND COL_LENGTH('dbo.TblFixedAssetDepLine','LineType') IS NOT NULL
EXEC(N'UPDATE dbo.TblFixedAssetDepLine SET LineType=N''Monthly'' WHERE ISNULL(LineType,N'''')=N''''')

IF OBJECT_ID('dbo.TblFixedAssetDepLine','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','OriginalDepAmount') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','DepAmount') IS NOT NULL
EXEC(N'UPDATE dbo.TblFixedAssetDepLine SET OriginalDepAmount=DepAmount WHERE ISNULL(OriginalDepAmount,0)=0 AND ISNULL(DepAmount,0)<>0')

IF OBJECT_ID('dbo.TblFixedAssetDepLine','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','ManualDepAmount') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','DepAmount') IS NOT NULL
EXEC(N'UPDATE dbo.TblFixedAssetDepLine SET ManualDepAmount=DepAmount WHERE ISNULL(ManualDepAmount,0)=0 AND ISNULL(DepAmount,0)<>0')

IF OBJECT_ID('dbo.TblFixedAssetDepLine','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','FixedAssetID') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','PeriodStart') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','PeriodEnd') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','LineType') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','Del') IS NOT NULL
AND NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblFixedAssetDepLine_AssetPeriod' AND object_id = OBJECT_ID(N'dbo.TblFixedAssetDepLine'))
EXEC(N'CREATE INDEX IX_TblFixedAssetDepLine_AssetPeriod ON dbo.TblFixedAssetDepLine(FixedAssetID, PeriodStart, PeriodEnd, LineType, Del)')

IF OBJECT_ID('dbo.TblFixedAssetDepLine','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','FixedAssetID') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','PeriodStart') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','PeriodEnd') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','LineType') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetDepLine','Del') IS NOT NULL
AND NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'UX_TblFixedAssetDepLine_MonthlyAssetPeriod' AND object_id = OBJECT_ID(N'dbo.TblFixedAssetDepLine'))
EXEC(N'
IF NOT EXISTS (
    SELECT FixedAssetID, PeriodStart, PeriodEnd
    FROM dbo.TblFixedAssetDepLine
    WHERE ISNULL(Del,0)<>1 AND ISNULL(LineType,N''Monthly'')=N''Monthly''
    GROUP BY FixedAssetID, PeriodStart, PeriodEnd
    HAVING COUNT(*) > 1
)
CREATE UNIQUE INDEX UX_TblFixedAssetDepLine_MonthlyAssetPeriod
ON dbo.TblFixedAssetDepLine(FixedAssetID, PeriodStart, PeriodEnd)
WHERE Del = 0 AND LineType = N''Monthly''')

IF OBJECT_ID('dbo.TblFixedAssetMovement','U') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetMovement','FixedAssetID') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetMovement','MovementDate') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetMovement','MovementType') IS NOT NULL
AND COL_LENGTH('dbo.TblFixedAssetMovement','Del') IS NOT NULL
AND NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblFixedAssetMovement_Asset' AND object_id = OBJECT_ID(N'dbo.TblFixedAssetMovement'))
EXEC(N'CREATE INDEX IX_TblFixedAssetMovement_Asset ON dbo.TblFixedAssetMovement(FixedAssetID, MovementDate, MovementType, Del)')
"
    End Function

    ''' <summary>
    ''' Fills in the document type and id behind a journal QaidID. When all three values are
    ''' non-zero they are taken as given and Found is True without a query; a zero QaidID returns at
    ''' once with Found False. Otherwise the first TblQaidNo row for the QaidID supplies both
    ''' values, and Found is True only if both are non-zero.
    ''' </summary>
    Public Function ResolveQaidReference(qaidId As Long, Optional qaidDocumentType As Long = 0, Optional qaidDocumentId As Long = 0) As FendaTraedAssetQaidReference
        Dim result As New FendaTraedAssetQaidReference With {
            .QaidID = qaidId,
            .QaidDocumentType = qaidDocumentType,
            .QaidDocumentID = qaidDocumentId,
            .Found = qaidId <> 0 AndAlso qaidDocumentType <> 0 AndAlso qaidDocumentId <> 0
        }
        If qaidId = 0 OrElse result.Found Then Return result

        ' A known document type narrows the lookup; with type 0 any row for the QaidID matches.
        Dim docClause As String = If(qaidDocumentType = 0, "", " AND DocumentType=" & qaidDocumentType)
        Dim reader As Data.DataTable =
            FendaTraedAssetUnitOfWork.Query("SELECT TOP(1) QaidID, DocumentType, DocumentID FROM TblQaidNo WHERE QaidID=" & qaidId & docClause & " ORDER BY QaidID DESC")
        ' No matching row leaves the caller's values in place with Found False, so AddMovementCore
        ' still stores whatever type and id it was given.
        If reader Is Nothing OrElse reader.Rows.Count = 0 Then Return result

        ' Both values are overwritten from the row even when they come back as 0, so once a lookup
        ' runs a caller-supplied document id is replaced by the table's value.
        result.QaidDocumentType = ToLong(reader.Rows(0)("DocumentType"))
        result.QaidDocumentID = ToLong(reader.Rows(0)("DocumentID"))
        result.Found = result.QaidDocumentType <> 0 AndAlso result.QaidDocumentID <> 0
        Return result
    End Function

    ''' <summary>
    ''' Inserts a new asset type when typeId is 0, otherwise updates that row; returns empty text on
    ''' success or an error message. The annual rate is not taken from the caller but recomputed
    ''' from defaultUsefulLifeMonths, and the account ids are stored as given without checking them
    ''' against TblTree.
    ''' </summary>
    Public Function SaveAssetType(typeId As Long,
                                  typeName As String,
                                  assetTreeId As Long,
                                  accumDepTreeId As Long,
                                  depExpenseTreeId As Long,
                                  gainTreeId As Long,
                                  lossTreeId As Long,
                                  inventoryTreeId As Long,
                                  defaultUsefulLifeMonths As Integer,
                                  defaultSalvageValue As Decimal,
                                  note As String) As String
        ' Re-enters itself inside RunText when no unit of work is active, so everything below runs
        ' with one; the lambda repeats the full argument list, so a new parameter has to be added
        ' in both places.
        If Not FendaTraedAssetUnitOfWork.IsActive Then Return FendaTraedAssetUnitOfWork.RunText(Function() SaveAssetType(typeId, typeName, assetTreeId, accumDepTreeId, depExpenseTreeId, gainTreeId, lossTreeId, inventoryTreeId, defaultUsefulLifeMonths, defaultSalvageValue, note))

        EnsureFixedAssetSchema()
        ' A blank or whitespace-only name returns a validation message before anything is written.
        If typeName.Trim = "" Then Return "الرجاء إدخال اسم نوع الأصل."

        Dim annualRate As Decimal = CalculateAnnualRate(defaultUsefulLifeMonths)
        ' Decimals are formatted with InvariantCulture so the SQL always receives a dot as decimal
        ' separator, whatever the current culture.
        Dim salvageText As String = defaultSalvageValue.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim rateText As String = annualRate.ToString(Globalization.CultureInfo.InvariantCulture)
        ' User converted through ToLong; 0 is written when it does not convert.
        Dim userNo As Long = ToLong(User)
        Dim saveDate As String = SqlDate(Date.Today)
        Dim saveTime As String = Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim sql As String
        ' An insert writes the Save audit columns and Del=0; an update writes only the Edit audit
        ' columns, so SaveUser and SaveDate keep their first values.
        If typeId = 0 Then
            sql = "INSERT INTO TblFixedAssetType(TypeName, AssetTreeID, AccumDepTreeID, DepExpenseTreeID, GainTreeID, LossTreeID, InventoryTreeID, DefaultUsefulLifeMonths, DefaultSalvageValue, DefaultDepRateAnnual, TypeNote, SaveUser, SaveDate, SaveTime, Del) VALUES(" &
                SqlText(typeName) & ", " & assetTreeId & ", " & accumDepTreeId & ", " & depExpenseTreeId & ", " & gainTreeId & ", " & lossTreeId & ", " & inventoryTreeId & ", " & defaultUsefulLifeMonths & ", " & salvageText & ", " & rateText & ", " & SqlText(note) & ", " & userNo & ", " & saveDate & ", '" & saveTime & "', 0)"
        Else
            sql = "UPDATE TblFixedAssetType SET TypeName=" & SqlText(typeName) & ", AssetTreeID=" & assetTreeId & ", AccumDepTreeID=" & accumDepTreeId & ", DepExpenseTreeID=" & depExpenseTreeId & ", GainTreeID=" & gainTreeId & ", LossTreeID=" & lossTreeId & ", InventoryTreeID=" & inventoryTreeId & ", DefaultUsefulLifeMonths=" & defaultUsefulLifeMonths & ", DefaultSalvageValue=" & salvageText & ", DefaultDepRateAnnual=" & rateText & ", TypeNote=" & SqlText(note) & ", EditUser=" & userNo & ", EditDate=" & saveDate & ", EditTime='" & saveTime & "' WHERE FixedAssetTypeID=" & typeId
        End If
        ' The error text from Execute is the method's result; empty means success.
        Return FendaTraedAssetUnitOfWork.Execute(sql)
    End Function

    ''' <summary>
    ''' Inserts or updates one asset and returns empty text on success or an error message; the
    ''' saved id comes back through savedAssetId. A new asset with a positive original cost also
    ''' gets an AcquireDirect movement, and an edited asset has its balances recomputed, so
    ''' CapitalizedCost and CurrentBookValue end up derived from movements rather than from
    ''' originalCost alone.
    ''' </summary>
    Public Function SaveAsset(assetId As Long,
                              assetCode As String,
                              assetName As String,
                              fixedAssetTypeId As Long,
                              parentAssetId As Long,
                              assetStatus As String,
                              acquisitionDate As Date,
                              inServiceDate As Date?,
                              usefulLifeMonths As Integer,
                              salvageValue As Decimal,
                              originalCost As Decimal,
                              assetTreeId As Long,
                              accumDepTreeId As Long,
                              depExpenseTreeId As Long,
                              gainTreeId As Long,
                              lossTreeId As Long,
                              inventoryTreeId As Long,
                              treeCostId As Long,
                              storeId As Long,
                              custodyName As String,
                              itemId As Long,
                              unitId As Long,
                              note As String,
                              Optional ByRef savedAssetId As Long = 0) As String
        ' Cleared first so a failed call does not leave an earlier id in the caller's variable.
        savedAssetId = 0
        If Not FendaTraedAssetUnitOfWork.IsActive Then
            ' VB does not allow a ByRef parameter inside a lambda, so the nested call writes to
            ' this local and the value is copied out only when RunText returns empty text.
            Dim innerSavedAssetId As Long = 0
            Dim result As String = FendaTraedAssetUnitOfWork.RunText(
                Function() SaveAsset(assetId, assetCode, assetName, fixedAssetTypeId, parentAssetId, assetStatus, acquisitionDate,
                                     inServiceDate, usefulLifeMonths, salvageValue, originalCost, assetTreeId, accumDepTreeId,
                                     depExpenseTreeId, gainTreeId, lossTreeId, inventoryTreeId, treeCostId, storeId, custodyName,
                                     itemId, unitId, note, innerSavedAssetId))
            If String.IsNullOrWhiteSpace(result) Then savedAssetId = innerSavedAssetId
            Return result
        End If

        EnsureFixedAssetSchema()
        If String.IsNullOrWhiteSpace(assetName) Then Return "الرجاء إدخال اسم الأصل."
        ' A blank status defaults to Active; Convert.ToString turns Nothing into an empty string,
        ' so a Nothing status is handled as well.
        If Convert.ToString(assetStatus).Trim = "" Then assetStatus = StatusActive
        ' Negative lives are stored as 0, which CalculateAnnualRate and the depreciation code
        ' treat as no life, so such an asset gets no monthly charge.
        If usefulLifeMonths < 0 Then usefulLifeMonths = 0

        Dim inServiceSql As String = "NULL"
        Dim depStartSql As String = "NULL"
        ' InServiceDate and DepStartDate are written as NULL together when no in-service date is
        ' given, and on update this clears earlier values. With an in-service date, depreciation
        ' starts on day 1 of the following month: going into service on any day of month 3 starts
        ' depreciation on day 1 of month 4.
        If inServiceDate.HasValue Then
            inServiceSql = SqlDate(inServiceDate.Value)
            depStartSql = SqlDate(FirstDayOfNextMonth(inServiceDate.Value))
        End If

        Dim annualRate As Decimal = CalculateAnnualRate(usefulLifeMonths)
        Dim salvageText As String = salvageValue.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim rateText As String = annualRate.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim originalCostText As String = originalCost.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim userNo As Long = ToLong(User)
        Dim saveDate As String = SqlDate(Date.Today)
        Dim saveTime As String = Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim sql As String
        ' A new row starts with OriginalCost, CapitalizedCost and CurrentBookValue all equal to
        ' originalCost; the AcquireDirect movement added below then makes RecalculateAssetBalances
        ' reproduce the same CapitalizedCost, so the stored value and the movement history agree.
        If assetId = 0 Then
            sql = "INSERT INTO TblFixedAsset(AssetCode, AssetName, FixedAssetTypeID, ParentAssetID, AssetStatus, AcquisitionDate, InServiceDate, DepStartDate, UsefulLifeMonths, SalvageValue, DepRateAnnual, OriginalCost, CapitalizedCost, CurrentBookValue, AssetTreeID, AccumDepTreeID, DepExpenseTreeID, GainTreeID, LossTreeID, InventoryTreeID, TreeCostID, StoreID, CustodyName, ItemID, UnitID, AssetNote, SaveUser, SaveDate, SaveTime, Del) VALUES(" &
                SqlText(assetCode) & ", " & SqlText(assetName) & ", " & fixedAssetTypeId & ", " & parentAssetId & ", " & SqlText(assetStatus) & ", " & SqlDate(acquisitionDate) & ", " & inServiceSql & ", " & depStartSql & ", " & usefulLifeMonths & ", " & salvageText & ", " & rateText & ", " & originalCostText & ", " & originalCostText & ", " & originalCostText & ", " & assetTreeId & ", " & accumDepTreeId & ", " & depExpenseTreeId & ", " & gainTreeId & ", " & lossTreeId & ", " & inventoryTreeId & ", " & treeCostId & ", " & storeId & ", " & SqlText(custodyName) & ", " & itemId & ", " & unitId & ", " & SqlText(note) & ", " & userNo & ", " & saveDate & ", '" & saveTime & "', 0)"
        Else
            ' The update leaves CapitalizedCost, DisposedCost, AccumulatedDepreciation and
            ' CurrentBookValue alone and adds no movement, so changing originalCost on an existing
            ' asset changes only OriginalCost; the recomputation below rebuilds the other balances
            ' from movements and depreciation lines.
            sql = "UPDATE TblFixedAsset SET AssetCode=" & SqlText(assetCode) & ", AssetName=" & SqlText(assetName) & ", FixedAssetTypeID=" & fixedAssetTypeId & ", ParentAssetID=" & parentAssetId & ", AssetStatus=" & SqlText(assetStatus) & ", AcquisitionDate=" & SqlDate(acquisitionDate) & ", InServiceDate=" & inServiceSql & ", DepStartDate=" & depStartSql & ", UsefulLifeMonths=" & usefulLifeMonths & ", SalvageValue=" & salvageText & ", DepRateAnnual=" & rateText & ", OriginalCost=" & originalCostText & ", AssetTreeID=" & assetTreeId & ", AccumDepTreeID=" & accumDepTreeId & ", DepExpenseTreeID=" & depExpenseTreeId & ", GainTreeID=" & gainTreeId & ", LossTreeID=" & lossTreeId & ", InventoryTreeID=" & inventoryTreeId & ", TreeCostID=" & treeCostId & ", StoreID=" & storeId & ", CustodyName=" & SqlText(custodyName) & ", ItemID=" & itemId & ", UnitID=" & unitId & ", AssetNote=" & SqlText(note) & ", EditUser=" & userNo & ", EditDate=" & saveDate & ", EditTime='" & saveTime & "' WHERE FixedAssetID=" & assetId
        End If

        Dim saveError As String = ""
        ' Edits stop at the first error; savedAssetId is set only when both the update and the
        ' recomputation succeed.
        If assetId <> 0 Then
            saveError = FendaTraedAssetUnitOfWork.Execute(sql)
            If saveError.Trim <> "" Then Return saveError
            saveError = RecalculateAssetBalances(assetId)
            If saveError.Trim = "" Then savedAssetId = assetId
            Return saveError
        End If

        ' InsertIdentity returns the new FixedAssetID and savedAssetId is set before the
        ' acquisition movement, so inside an existing unit of work the caller sees the id even
        ' when the movement step fails; through the RunText path above it is copied out only on
        ' success. When InsertIdentity yields 0, no movement is added and savedAssetId stays 0.
        Dim newAssetId As Long = FendaTraedAssetUnitOfWork.InsertIdentity(sql, "FixedAssetID")
        savedAssetId = newAssetId
        ' Only a positive cost gets the opening AcquireDirect movement, dated on the acquisition
        ' date, with cost and book value equal to originalCost and quantity 1. A zero-cost asset
        ' gets no movement, so CanDeleteAsset's movement check does not block it.
        If originalCost > 0D AndAlso newAssetId <> 0 Then
            saveError = AddMovement(newAssetId, MovementAcquireDirect, acquisitionDate, originalCost, 0D, originalCost, 0D, 1D, 0, 0, 0, storeId, itemId, unitId, treeCostId, False, "قيمة اقتناء الأصل الافتتاحية")
            If saveError.Trim <> "" Then Return saveError
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Decides whether an asset may be soft-deleted, returning False with a message in reason for
    ''' the first rule that fails: the asset must exist and not be deleted, and it must have no live
    ''' movements, depreciation lines, link rows, child assets, or source or sale document
    ''' references. Soft-deleted rows are ignored in every count. Because SaveAsset records an
    ''' AcquireDirect movement for any positive cost, such an asset cannot be deleted until that
    ''' movement is deleted.
    ''' </summary>
    Public Function CanDeleteAsset(assetId As Long, ByRef reason As String) As Boolean
        EnsureFixedAssetSchema()
        reason = ""

        If assetId = 0 Then
            reason = "لم يتم اختيار الأصل."
            Return False
        End If

        ' Counting instead of fetching the row means a missing asset and an already deleted one
        ' both give 0 and the same not-found reason.
        If ToLong(FendaTraedAssetUnitOfWork.Value("SELECT COUNT(1) AS C FROM TblFixedAsset WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1", "C")) = 0 Then
            reason = "لم يتم العثور على الأصل."
            Return False
        End If

        If ToLong(FendaTraedAssetUnitOfWork.Value("SELECT COUNT(1) AS C FROM TblFixedAssetMovement WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1", "C")) <> 0 Then
            reason = "لا يمكن حذف الأصل لأنه يحتوي على حركات."
            Return False
        End If

        If ToLong(FendaTraedAssetUnitOfWork.Value("SELECT COUNT(1) AS C FROM TblFixedAssetDepLine WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1", "C")) <> 0 Then
            reason = "لا يمكن حذف الأصل لأنه يحتوي على سطور إهلاك."
            Return False
        End If

        If ToLong(FendaTraedAssetUnitOfWork.Value("SELECT COUNT(1) AS C FROM TblFixedAssetLink WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1", "C")) <> 0 Then
            reason = "لا يمكن حذف الأصل لأنه مرتبط بمستندات أو قيود."
            Return False
        End If

        ' Child assets are those whose ParentAssetID points at this asset; deleting the parent
        ' first would leave them pointing at a deleted row.
        If ToLong(FendaTraedAssetUnitOfWork.Value("SELECT COUNT(1) AS C FROM TblFixedAsset WHERE ParentAssetID=" & assetId & " AND ISNULL(Del,0)<>1", "C")) <> 0 Then
            reason = "لا يمكن حذف الأصل لأنه يحتوي على أصول فرعية."
            Return False
        End If

        ' Any non-zero source invoice, source journal, direct-sale journal or source document type
        ' blocks deletion, even when no movement refers to it.
        If ToLong(FendaTraedAssetUnitOfWork.Value("SELECT COUNT(1) AS C FROM TblFixedAsset WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1 AND (ISNULL(SourceFatoraID,0)<>0 OR ISNULL(SourceQaidID,0)<>0 OR ISNULL(DirectSaleQaidID,0)<>0 OR ISNULL(SourceDocumentType,0)<>0)", "C")) <> 0 Then
            reason = "لا يمكن حذف الأصل لأنه مرتبط بقيد أو مستند مصدر."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Soft-deletes an asset after CanDeleteAsset agrees, stamping the Delete audit columns, and
    ''' records a history entry only when the update returned no error.
    ''' </summary>
    Public Function DeleteAsset(assetId As Long) As String
        If Not FendaTraedAssetUnitOfWork.IsActive Then Return FendaTraedAssetUnitOfWork.RunText(Function() DeleteAsset(assetId))

        Dim reason As String = ""
        If Not CanDeleteAsset(assetId, reason) Then Return reason

        ' The name is read before the update so the history text can still show it; this query
        ' does not filter on Del, but CanDeleteAsset has already required a live row.
        Dim assetName As String = Convert.ToString(FendaTraedAssetUnitOfWork.Value("SELECT TOP(1) AssetName FROM TblFixedAsset WHERE FixedAssetID=" & assetId, "AssetName"))
        ' The Del guard in the WHERE clause makes a second call change no row.
        Dim delError As String = FendaTraedAssetUnitOfWork.Execute("UPDATE TblFixedAsset SET Del=1, DeleteUser=" & ToLong(User) & ", DeleteDate=" & SqlDate(Date.Today) & ", DeleteTime='" & Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "' WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1")
        If delError.Trim = "" Then
            FendaTraedAssetUnitOfWork.CaptureHistory(0, assetId, "حذف أصل ثابت", "حذف الأصل الثابت [ " & assetName & " ] رقم: [ " & assetId & " ] عند الساعة: " & Now)
        End If
        Return delError
    End Function

    ''' <summary>
    ''' Decides whether a movement may be soft-deleted from the movement screen. assetId is filled
    ''' through ByRef as soon as the row is read, even when a later rule fails, and reason holds the
    ''' message of the first failing rule.
    ''' </summary>
    Public Function CanDeleteMovement(movementId As Long, ByRef reason As String, ByRef assetId As Long) As Boolean
        EnsureFixedAssetSchema()
        reason = ""
        assetId = 0

        If movementId = 0 Then
            reason = "الرجاء اختيار حركة أصل أولاً."
            Return False
        End If

        Dim reader As Data.DataTable =
            FendaTraedAssetUnitOfWork.Query("SELECT TOP(1) MovementID, FixedAssetID, MovementType, MovementDate, QaidID, FatoraID, DocumentType, StoreID, ItemID, UnitID, IsPosted FROM TblFixedAssetMovement WHERE MovementID=" & movementId & " AND ISNULL(Del,0)<>1")
        If reader Is Nothing OrElse reader.Rows.Count = 0 Then
            reason = "لم يتم العثور على حركة الأصل."
            Return False
        End If

        Dim row As Data.DataRow = reader.Rows(0)
        assetId = ToLong(row("FixedAssetID"))
        If assetId = 0 Then
            reason = "حركة الأصل غير مرتبطة بأصل صحيح."
            Return False
        End If
        ' A movement without a date cannot be compared with depreciation periods below, so it is
        ' refused here instead of being converted.
        If row.IsNull("MovementDate") Then
            reason = "تاريخ الحركة غير محدد."
            Return False
        End If

        Dim qaidId As Long = ToLong(row("QaidID"))
        Dim fatoraId As Long = ToLong(row("FatoraID"))
        Dim documentType As Long = ToLong(row("DocumentType"))
        Dim storeId As Long = ToLong(row("StoreID"))
        Dim itemId As Long = ToLong(row("ItemID"))
        Dim unitId As Long = ToLong(row("UnitID"))
        Dim isPosted As Long = ToLong(row("IsPosted"))
        ' Any invoice, document type, store, item or unit reference ties the movement to an
        ' invoice or inventory document, and even one non-zero value refuses the delete here.
        If fatoraId <> 0 OrElse documentType <> 0 OrElse storeId <> 0 OrElse itemId <> 0 OrElse unitId <> 0 Then
            reason = "لا يمكن حذف حركة مرتبطة بفاتورة أو مستند مخزون من شاشة حركات الأصول. عالجها من مصدرها أو بحركة عكسية."
            Return False
        End If
        ' A posted movement needs a QaidID so its journal can be deleted along with it; posted
        ' without one is refused.
        If isPosted <> 0 AndAlso qaidId = 0 Then
            reason = "لا يمكن حذف حركة مرحلة لا يوجد لها قيد مرتبط واضح."
            Return False
        End If
        ' A QaidID that no longer exists in TblQaidNo is refused, so the movement is not deleted
        ' while its journal reference points nowhere.
        If qaidId <> 0 AndAlso ToLong(FendaTraedAssetUnitOfWork.Value("SELECT COUNT(1) AS C FROM TblQaidNo WHERE QaidID=" & qaidId, "C")) = 0 Then
            reason = "لا يمكن حذف الحركة لأن القيد المرتبط بها غير موجود في سجل القيود."
            Return False
        End If
        ' With qaidId 0 the second test reads QaidID<>0 AND QaidID=0, which no row can satisfy, so
        ' only a link to this MovementID matters; with a real QaidID, any live link to that
        ' journal also blocks the delete.
        If ToLong(FendaTraedAssetUnitOfWork.Value("SELECT COUNT(1) AS C FROM TblFixedAssetLink WHERE ISNULL(Del,0)<>1 AND (MovementID=" & movementId & " OR (QaidID<>0 AND QaidID=" & qaidId & "))", "C")) <> 0 Then
            reason = "لا يمكن حذف الحركة لأنها مرتبطة بمستندات أو قيود في سجل ربط الأصول."
            Return False
        End If

        ' Any live depreciation line of the asset whose period ends on or after the movement date
        ' blocks the delete, whatever its line type: a movement dated the 10th of a month whose
        ' line already exists, with a period end on the last day, is refused, since that line was
        ' computed with the movement in place.
        Dim movementDate As Date = CDate(row("MovementDate"))
        If ToLong(FendaTraedAssetUnitOfWork.Value("SELECT COUNT(1) AS C FROM TblFixedAssetDepLine WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1 AND PeriodEnd>=" & SqlDate(movementDate), "C")) <> 0 Then
            reason = "لا يمكن حذف الحركة لأنها تسبق إهلاكاً مرحلاً أو تؤثر عليه."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Soft-deletes a movement after CanDeleteMovement agrees: it deletes the linked journal first,
    ''' then marks the movement deleted, recomputes the asset's balances, rolls the status back if
    ''' the movement set it, and records history. Any step's error is returned at once and the later
    ''' steps are skipped.
    ''' </summary>
    Public Function DeleteMovement(movementId As Long) As String
        If Not FendaTraedAssetUnitOfWork.IsActive Then Return FendaTraedAssetUnitOfWork.RunText(Function() DeleteMovement(movementId))

        Dim reason As String = ""
        Dim assetId As Long = 0
        If Not CanDeleteMovement(movementId, reason, assetId) Then Return reason

        ' Type, QaidID and a display name are read again after the check; the name is AssetCode,
        ' or the id when the code is empty, followed by a dash and AssetName.
        Dim movementContext As Data.DataTable =
            FendaTraedAssetUnitOfWork.Query("SELECT TOP(1) m.MovementType, m.QaidID, ISNULL(NULLIF(a.AssetCode,N''),CONVERT(nvarchar,a.FixedAssetID)) + N'-' + a.AssetName AS FixedAssetName FROM TblFixedAssetMovement m LEFT JOIN TblFixedAsset a ON m.FixedAssetID=a.FixedAssetID WHERE m.MovementID=" & movementId)
        Dim movementType As String = ""
        Dim linkedQaidId As Long = 0
        Dim assetName As String = ""
        If movementContext IsNot Nothing AndAlso movementContext.Rows.Count <> 0 Then
            movementType = Convert.ToString(movementContext.Rows(0)("MovementType"))
            linkedQaidId = ToLong(movementContext.Rows(0)("QaidID"))
            assetName = Convert.ToString(movementContext.Rows(0)("FixedAssetName"))
        End If

        ' The journal is removed before the movement so that a failure there returns before the
        ' movement row is touched.
        If linkedQaidId <> 0 Then
            Dim qaidDeleteError As String = DeleteLinkedQaidForMovement(linkedQaidId, movementId, assetId, assetName, movementType)
            If qaidDeleteError.Trim <> "" Then Return qaidDeleteError
        End If

        ' Soft delete with the Delete audit columns; the Del guard keeps a repeated delete from
        ' stamping them again.
        Dim delError As String = FendaTraedAssetUnitOfWork.Execute("UPDATE TblFixedAssetMovement SET Del=1, DeleteUser=" & ToLong(User) & ", DeleteDate=" & SqlDate(Date.Today) & ", DeleteTime='" & Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "' WHERE MovementID=" & movementId & " AND ISNULL(Del,0)<>1")
        If delError.Trim <> "" Then Return delError

        ' Both follow-up steps must run after the movement is marked deleted so it no longer
        ' counts; the status reset reads only the remaining movements, not the balances, so the
        ' two do not depend on each other's result.
        delError = RecalculateAssetBalances(assetId)
        If delError.Trim <> "" Then Return delError
        delError = ResetAssetStatusAfterMovementDelete(assetId, movementType)
        If delError.Trim <> "" Then Return delError

        ' The journal is mentioned in the history text only when one was deleted.
        Dim qaidText As String = If(linkedQaidId <> 0, " والقيد المرتبط رقم [ " & linkedQaidId & " ]", "")
        Dim historyText As String = "حذف حركة أصل رقم [ " & movementId & " ] للأصل [ " & assetName & " ] نوع الحركة [ " & movementType & " ]" & qaidText & " عند الساعة: " & Now
        FendaTraedAssetUnitOfWork.CaptureHistory(0, assetId, "حذف حركة أصل", historyText)

        Return ""
    End Function

    ''' <summary>
    ''' Soft-deletes a journal by its QaidID in both TblQaid and TblQaidNo, setting DocumentWait=1
    ''' on each, then optionally runs SetTreeMelsavelByQaidSync and writes a history row. Returns
    ''' the first error, or empty text; a QaidID of 0 does nothing.
    ''' </summary>
    Private Function DeleteLinkedQaidForMovement(qaidId As Long,
                                                 movementId As Long,
                                                 assetId As Long,
                                                 assetName As String,
                                                 movementType As String) As String
        If qaidId = 0 Then Return ""
        ' TblQaid and TblQaidNo are updated by separate statements; the second runs only if the
        ' first returned no error.
        Dim delError As String = FendaTraedAssetUnitOfWork.Execute("UPDATE TblQaid SET Del=1, DocumentWait=1 WHERE QaidID=" & qaidId)
        If delError.Trim <> "" Then Return delError
        delError = FendaTraedAssetUnitOfWork.Execute("UPDATE TblQaidNo SET Del=1, DocumentWait=1 WHERE QaidID=" & qaidId)
        If delError.Trim <> "" Then Return delError

        ' The unit of work's connection and transaction are passed so SetTreeMelsavelByQaidSync
        ' works on the same connection and transaction as the updates above;
        ' ShouldResetTreeBalanceAfterQaidDelete decides whether it runs at all.
        If ShouldResetTreeBalanceAfterQaidDelete() Then
            SetTreeMelsavelByQaidSync(qaidId, FendaTraedAssetUnitOfWork.Connection, FendaTraedAssetUnitOfWork.Transaction)
        End If
        Dim qaidHistoryText As String = "حذف القيد المالي رقم [ " & qaidId & " ] المرتبط بحركة أصل رقم [ " & movementId & " ] للأصل [ " & assetName & " ] نوع الحركة [ " & movementType & " ] عند الساعة: " & Now
        FendaTraedAssetUnitOfWork.CaptureHistory(0, assetId, "حذف قيد حركة أصل", qaidHistoryText)
        Return ""
    End Function

    ''' <summary>
    ''' Returns True unless the settings row has a SkipSetItemOrHesabMelsavel column holding a non-zero
    ''' value. A missing ProgDr, a missing column or any read error also gives True, and a value
    ''' that does not convert reads as 0.
    ''' </summary>
    Private Function ShouldResetTreeBalanceAfterQaidDelete() As Boolean
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("SkipSetItemOrHesabMelsavel") Then
                Return ToLong(ProgDr("SkipSetItemOrHesabMelsavel")) = 0
            End If
        Catch
        End Try
        Return True
    End Function

    ''' <summary>
    ''' After a status-setting movement is deleted, restores the status implied by the latest
    ''' remaining status movement, or a fallback when none remains. A deleted movement that maps to
    ''' no status returns at once and leaves AssetStatus alone.
    ''' </summary>
    Private Function ResetAssetStatusAfterMovementDelete(assetId As Long, deletedMovementType As String) As String
        If assetId = 0 Then Return ""
        If Not IsStatusMovement(deletedMovementType) Then Return ""

        ' Both movement names and plain status names are listed because SetAssetStatus records
        ' status changes as movements typed with the status name. Latest means highest
        ' MovementDate, ties broken by the higher MovementID. With Activate in month 1 and
        ' Suspended in month 3, deleting Suspended finds Activate and sets Active again with
        ' Activate's dates.
        Dim previousMovement As Data.DataTable =
            FendaTraedAssetUnitOfWork.Query("SELECT TOP(1) MovementType, MovementDate FROM TblFixedAssetMovement WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1 AND MovementType IN (N'" & MovementActivate & "',N'" & MovementTransferToInventory & "',N'" & MovementDirectSale & "',N'" & MovementFullDisposal & "',N'" & StatusDraft & "',N'" & StatusInStoreNotInUse & "',N'" & StatusActive & "',N'" & StatusSuspended & "',N'" & StatusHeldForSale & "',N'" & StatusTransferredToInventory & "',N'" & StatusSold & "',N'" & StatusDisposed & "') ORDER BY MovementDate DESC, MovementID DESC")
        If previousMovement IsNot Nothing AndAlso previousMovement.Rows.Count <> 0 Then
            Dim movementRow As Data.DataRow = previousMovement.Rows(0)
            Dim previousType As String = Convert.ToString(movementRow("MovementType"))
            Dim previousDate As Date? = Nothing
            If Not movementRow.IsNull("MovementDate") Then previousDate = CDate(movementRow("MovementDate"))
            Return ApplyAssetStatusFromMovement(assetId, previousType, previousDate)
        End If

        ' With no status movement left, an asset that still has an InServiceDate goes back to
        ' Active, otherwise to InStoreNotInUse. When the deleted movement was Activate, the
        ' fallback is InStoreNotInUse and the dates it set are cleared below.
        Dim fallbackStatus As String = StatusInStoreNotInUse
        If deletedMovementType <> MovementActivate AndAlso FendaTraedAssetUnitOfWork.Exists("SELECT FixedAssetID FROM TblFixedAsset WHERE FixedAssetID=" & assetId & " AND InServiceDate IS NOT NULL") Then
            fallbackStatus = StatusActive
        End If
        ' Clears the fields the deleted movement had filled: Activate's in-service and
        ' depreciation start dates, DirectSale's sold date and sale journal reference,
        ' FullDisposal's disposal date. These clears apply only on this fallback path; when an
        ' earlier status movement is found above, the fields are left as they are unless that
        ' status sets them again.
        Dim activationClear As String = ""
        If deletedMovementType = MovementActivate Then
            activationClear = ", InServiceDate=NULL, DepStartDate=NULL"
        End If
        If deletedMovementType = MovementDirectSale Then
            activationClear &= ", SoldDate=NULL, DirectSaleQaidID=0, DirectSaleQaidDocumentType=0, DirectSaleQaidDocumentID=0"
        End If
        If deletedMovementType = MovementFullDisposal Then
            activationClear &= ", DisposedDate=NULL"
        End If
        Return FendaTraedAssetUnitOfWork.Execute("UPDATE TblFixedAsset SET AssetStatus=" & SqlText(fallbackStatus) & activationClear & ", EditUser=" & ToLong(User) & ", EditDate=" & SqlDate(Date.Today) & ", EditTime='" & Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "' WHERE FixedAssetID=" & assetId)
    End Function

    ''' <summary>
    ''' Sets AssetStatus from a movement type or status name, plus the date column that status
    ''' carries when the date is known: Active writes InServiceDate and a DepStartDate of day 1 of
    ''' the next month, Sold writes SoldDate and Disposed writes DisposedDate. Types that map to no
    ''' status change nothing and return empty text.
    ''' </summary>
    Private Function ApplyAssetStatusFromMovement(assetId As Long, movementType As String, movementDate As Date?) As String
        Dim newStatus As String = MovementToAssetStatus(movementType)
        If newStatus = "" Then Return ""

        Dim statusDateClause As String = ""
        If newStatus = StatusActive AndAlso movementDate.HasValue Then
            statusDateClause = ", InServiceDate=" & SqlDate(movementDate.Value) & ", DepStartDate=" & SqlDate(FirstDayOfNextMonth(movementDate.Value))
        ElseIf newStatus = StatusSold AndAlso movementDate.HasValue Then
            statusDateClause = ", SoldDate=" & SqlDate(movementDate.Value)
        ElseIf newStatus = StatusDisposed AndAlso movementDate.HasValue Then
            statusDateClause = ", DisposedDate=" & SqlDate(movementDate.Value)
        End If
        Return FendaTraedAssetUnitOfWork.Execute("UPDATE TblFixedAsset SET AssetStatus=" & SqlText(newStatus) & statusDateClause & ", EditUser=" & ToLong(User) & ", EditDate=" & SqlDate(Date.Today) & ", EditTime='" & Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "' WHERE FixedAssetID=" & assetId)
    End Function

    ''' <summary>
    ''' True when the type, either a movement name or a status name, maps to a status in
    ''' MovementToAssetStatus.
    ''' </summary>
    Private Function IsStatusMovement(movementType As String) As Boolean
        Return MovementToAssetStatus(movementType) <> ""
    End Function

    ''' <summary>
    ''' Maps a movement type or status name to the status it leaves the asset in: Activate and
    ''' Active both give Active, DirectSale and Sold both give Sold. Cost movements such as
    ''' Addition, and Nothing, give an empty string.
    ''' </summary>
    Private Function MovementToAssetStatus(movementType As String) As String
        Select Case System.Convert.ToString(movementType)
            Case MovementActivate, StatusActive
                Return StatusActive
            Case MovementTransferToInventory, StatusTransferredToInventory
                Return StatusTransferredToInventory
            Case MovementDirectSale, StatusSold
                Return StatusSold
            Case MovementFullDisposal, StatusDisposed
                Return StatusDisposed
            Case StatusDraft
                Return StatusDraft
            Case StatusInStoreNotInUse
                Return StatusInStoreNotInUse
            Case StatusSuspended
                Return StatusSuspended
            Case StatusHeldForSale
                Return StatusHeldForSale
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Records a movement with documentClassification -1, the value AddMovementCore passes to the
    ''' validation and header-level steps when a caller gives no classification. The two optional
    ''' journal arguments let callers give only the QaidID and have the type and id looked up.
    ''' </summary>
    Public Function AddMovement(assetId As Long,
                                movementType As String,
                                movementDate As Date,
                                costAmount As Decimal,
                                accumDepRelease As Decimal,
                                bookValueAmount As Decimal,
                                proceedsAmount As Decimal,
                                quantity As Decimal,
                                qaidId As Long,
                                fatoraId As Long,
                                documentType As Long,
                                storeId As Long,
                                itemId As Long,
                                unitId As Long,
                                treeCostId As Long,
                                isPosted As Boolean,
                                note As String,
                                Optional qaidDocumentType As Long = 0,
                                Optional qaidDocumentID As Long = 0) As String
        Return AddMovementCore(assetId, movementType, movementDate, costAmount, accumDepRelease, bookValueAmount, proceedsAmount, quantity, qaidId, fatoraId, documentType, storeId, itemId, unitId, treeCostId, isPosted, note, qaidDocumentType, qaidDocumentID, -1)
    End Function

    ''' <summary>
    ''' Same as the overload above, but the journal type, id and classification are required; a
    ''' 20-argument call binds here and shorter calls bind to the overload above.
    ''' </summary>
    Public Function AddMovement(assetId As Long,
                                movementType As String,
                                movementDate As Date,
                                costAmount As Decimal,
                                accumDepRelease As Decimal,
                                bookValueAmount As Decimal,
                                proceedsAmount As Decimal,
                                quantity As Decimal,
                                qaidId As Long,
                                fatoraId As Long,
                                documentType As Long,
                                storeId As Long,
                                itemId As Long,
                                unitId As Long,
                                treeCostId As Long,
                                isPosted As Boolean,
                                note As String,
                                qaidDocumentType As Long,
                                qaidDocumentID As Long,
                                documentClassification As Integer) As String
        Return AddMovementCore(assetId, movementType, movementDate, costAmount, accumDepRelease, bookValueAmount, proceedsAmount, quantity, qaidId, fatoraId, documentType, storeId, itemId, unitId, treeCostId, isPosted, note, qaidDocumentType, qaidDocumentID, documentClassification)
    End Function

    ''' <summary>
    ''' Inserts one movement row for a live asset, applies the header-level classification, updates
    ''' the asset's status and dates for the status-changing types, and recomputes balances. Returns
    ''' the first error, or the result of RecalculateAssetBalances, so empty text means every step
    ''' succeeded.
    ''' </summary>
    Private Function AddMovementCore(assetId As Long,
                                     movementType As String,
                                     movementDate As Date,
                                     costAmount As Decimal,
                                     accumDepRelease As Decimal,
                                     bookValueAmount As Decimal,
                                     proceedsAmount As Decimal,
                                     quantity As Decimal,
                                     qaidId As Long,
                                     fatoraId As Long,
                                     documentType As Long,
                                     storeId As Long,
                                     itemId As Long,
                                     unitId As Long,
                                     treeCostId As Long,
                                     isPosted As Boolean,
                                     note As String,
                                     qaidDocumentType As Long,
                                     qaidDocumentID As Long,
                                     documentClassification As Integer) As String
        If Not FendaTraedAssetUnitOfWork.IsActive Then
            Return FendaTraedAssetUnitOfWork.RunText(Function() AddMovementCore(assetId, movementType, movementDate, costAmount, accumDepRelease, bookValueAmount, proceedsAmount, quantity, qaidId, fatoraId, documentType, storeId, itemId, unitId, treeCostId, isPosted, note, qaidDocumentType, qaidDocumentID, documentClassification))
        End If

        EnsureFixedAssetSchema()
        If assetId = 0 Then Return "لم يتم اختيار الأصل."
        ' The classification is validated before anything is written; a non-empty message aborts
        ' the call.
        Dim classificationError As String = VelratoDocumentClassificationFamilies.Validate(documentClassification)
        If classificationError <> "" Then Return classificationError

        ' The stored journal type and id come from ResolveQaidReference, so a caller passing only
        ' a QaidID still gets both companions when TblQaidNo has them.
        Dim qaidReference As FendaTraedAssetQaidReference = ResolveQaidReference(qaidId, qaidDocumentType, qaidDocumentID)
        qaidDocumentType = qaidReference.QaidDocumentType
        qaidDocumentID = qaidReference.QaidDocumentID

        Dim movementDateText As String = SqlDate(movementDate)
        Dim costText As String = costAmount.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim accumText As String = accumDepRelease.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim bookText As String = bookValueAmount.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim proceedsText As String = proceedsAmount.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim quantityText As String = quantity.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim userNo As Long = ToLong(User)
        Dim saveDate As String = SqlDate(Date.Today)
        Dim saveTime As String = Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim postedFlag As Integer = If(isPosted, 1, 0)
        ' INSERT ... SELECT from TblFixedAsset copies the asset's ParentAssetID into the movement
        ' and inserts nothing when the asset is missing or soft-deleted. IsApproved is written as
        ' 1 and Del as 0, and all amounts use invariant formatting.
        Dim movementId As Long = FendaTraedAssetUnitOfWork.InsertIdentity(
            "INSERT INTO TblFixedAssetMovement(FixedAssetID, ParentAssetID, MovementType, MovementDate, CostAmount, AccumDepRelease, BookValueAmount, ProceedsAmount, Quantity, QaidID, QaidDocumentType, QaidDocumentID, FatoraID, DocumentType, StoreID, ItemID, UnitID, TreeCostID, IsPosted, IsApproved, MovementNote, SaveUser, SaveDate, SaveTime, Del) " &
            "SELECT FixedAssetID, ParentAssetID, " & SqlText(movementType) & ", " & movementDateText & ", " & costText & ", " & accumText & ", " & bookText & ", " & proceedsText & ", " & quantityText & ", " & qaidId & ", " & qaidDocumentType & ", " & qaidDocumentID & ", " & fatoraId & ", " & documentType & ", " & storeId & ", " & itemId & ", " & unitId & ", " & treeCostId & ", " & postedFlag & ", 1, " & SqlText(note) & ", " & userNo & ", " & saveDate & ", '" & saveTime & "', 0 FROM TblFixedAsset WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1",
            "MovementID")

        Dim movementError As String = ""
        ' A zero id means the SELECT found no live asset, which is reported as asset not found.
        If movementId = 0 Then Return "لم يتم العثور على الأصل."
        If movementError.Trim <> "" Then Return movementError
        ' Applies the classification to the new row through
        ' FendaTraedAssetPostingService.ApplyHeaderLevel, which receives the table, key column and
        ' id.
        movementError = FendaTraedAssetPostingService.ApplyHeaderLevel("TblFixedAssetMovement", "MovementID", movementId, documentClassification)
        If movementError.Trim <> "" Then Return movementError

        ' Activate sets status Active, InServiceDate to the movement date and DepStartDate to day
        ' 1 of the next month; TransferToInventory, DirectSale and FullDisposal set their
        ' statuses, DirectSale also stores the sold date and the resolved journal reference, and
        ' FullDisposal the disposal date. Other types, including status names recorded by
        ' SetAssetStatus, leave the asset row alone here.
        If movementType = MovementActivate Then
            Dim depStartDate As Date = FirstDayOfNextMonth(movementDate)
            movementError = FendaTraedAssetUnitOfWork.Execute("UPDATE TblFixedAsset SET AssetStatus=" & SqlText(StatusActive) & ", InServiceDate=" & movementDateText & ", DepStartDate=" & SqlDate(depStartDate) & " WHERE FixedAssetID=" & assetId)
            If movementError.Trim = "" Then
            Else
                Return movementError
            End If
        ElseIf movementType = MovementTransferToInventory Then
            movementError = FendaTraedAssetUnitOfWork.Execute("UPDATE TblFixedAsset SET AssetStatus=" & SqlText(StatusTransferredToInventory) & " WHERE FixedAssetID=" & assetId)
            If movementError.Trim = "" Then
            Else
                Return movementError
            End If
        ElseIf movementType = MovementDirectSale Then
            movementError = FendaTraedAssetUnitOfWork.Execute("UPDATE TblFixedAsset SET AssetStatus=" & SqlText(StatusSold) & ", SoldDate=" & movementDateText & ", DirectSaleQaidID=" & qaidId & ", DirectSaleQaidDocumentType=" & qaidDocumentType & ", DirectSaleQaidDocumentID=" & qaidDocumentID & " WHERE FixedAssetID=" & assetId)
            If movementError.Trim = "" Then
            Else
                Return movementError
            End If
        ElseIf movementType = MovementFullDisposal Then
            movementError = FendaTraedAssetUnitOfWork.Execute("UPDATE TblFixedAsset SET AssetStatus=" & SqlText(StatusDisposed) & ", DisposedDate=" & SqlDate(movementDate) & " WHERE FixedAssetID=" & assetId)
            If movementError.Trim = "" Then
            Else
                Return movementError
            End If
        End If

        ' Balances are recomputed last so they include the new row; for the disposal and sale
        ' types this subtracts the costAmount and releases the accumDepRelease passed in.
        Return RecalculateAssetBalances(assetId)
    End Function

    ''' <summary>
    ''' Changes an asset's status and records it as a zero-amount movement. Active goes through an
    ''' Activate movement so the in-service and depreciation start dates are set; every other status
    ''' is written directly and then recorded with the status name itself as MovementType, which
    ''' RecalculateAssetBalances counts in neither of its lists.
    ''' </summary>
    Public Function SetAssetStatus(assetId As Long,
                                   newStatus As String,
                                   movementDate As Date,
                                   Optional note As String = "") As String
        If Not FendaTraedAssetUnitOfWork.IsActive Then Return FendaTraedAssetUnitOfWork.RunText(Function() SetAssetStatus(assetId, newStatus, movementDate, note))
        If assetId = 0 Then Return "لم يتم اختيار الأصل."
        If newStatus = StatusActive Then
            Return AddMovement(assetId, MovementActivate, movementDate, 0D, 0D, 0D, 0D, 0D, 0, 0, 0, 0, 0, 0, 0, False, note)
        End If

        Dim statusError As String = FendaTraedAssetUnitOfWork.Execute("UPDATE TblFixedAsset SET AssetStatus=" & SqlText(newStatus) & ", EditUser=" & ToLong(User) & ", EditDate=" & SqlDate(Date.Today) & ", EditTime='" & Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "' WHERE FixedAssetID=" & assetId)
        If statusError.Trim = "" Then
            ' The movement is added only after the status update succeeds. Because its type is the
            ' status name rather than DirectSale or FullDisposal, setting Sold or Disposed here
            ' writes no SoldDate or DisposedDate.
            Return AddMovement(assetId, newStatus, movementDate, 0D, 0D, 0D, 0D, 0D, 0, 0, 0, 0, 0, 0, 0, False, note)
        End If
        Return statusError
    End Function

    ''' <summary>
    ''' Recomputes one asset's stored balances from its live movements and depreciation lines in a
    ''' single SQL batch, so the stored columns can always be rebuilt from history. An assetId of 0
    ''' does nothing and returns empty text.
    ''' </summary>
    Public Function RecalculateAssetBalances(assetId As Long) As String
        If Not FendaTraedAssetUnitOfWork.IsActive Then Return FendaTraedAssetUnitOfWork.RunText(Function() RecalculateAssetBalances(assetId))

        EnsureFixedAssetSchema()
        If assetId = 0 Then Return ""

        ' Worked example: AcquireDirect 10000 plus Addition 2000 give @Capitalized 12000; a
        ' PartialDisposal with cost 3000 releasing 500 gives @Disposed 3000 and @Released 500;
        ' depreciation lines totalling 1800 give @Dep 1800. AccumulatedDepreciation = 1800 - 500 =
        ' 1300 and CurrentBookValue = 12000 - 3000 - 1300 = 7700. If releases exceed depreciation,
        ' say 500 against 200, accumulated is floored at 0 and the book value is 9000.
        ' Depreciation lines count whatever their type or run status.
        Dim sql As String =
            vbCrLf & "DECLARE @Capitalized decimal(18,3) = 0" &
            vbCrLf & "DECLARE @Disposed decimal(18,3) = 0" &
            vbCrLf & "DECLARE @Released decimal(18,3) = 0" &
            vbCrLf & "DECLARE @Dep decimal(18,3) = 0" &
            vbCrLf & vbCrLf & "SELECT" &
            vbCrLf & "    @Capitalized = ISNULL(SUM(CASE WHEN MovementType IN ('" & MovementAcquireDirect & "','" & MovementAcquireFromInventory & "','" & MovementAddition & "','" & MovementComponentAddition & "','" & MovementReplacementIn & "') THEN CostAmount ELSE 0 END),0)," &
            vbCrLf & "    @Disposed = ISNULL(SUM(CASE WHEN MovementType IN ('" & MovementReplacementOut & "','" & MovementPartialDisposal & "','" & MovementFullDisposal & "','" & MovementTransferToInventory & "','" & MovementDirectSale & "') THEN CostAmount ELSE 0 END),0)," &
            vbCrLf & "    @Released = ISNULL(SUM(CASE WHEN MovementType IN ('" & MovementReplacementOut & "','" & MovementPartialDisposal & "','" & MovementFullDisposal & "','" & MovementTransferToInventory & "','" & MovementDirectSale & "') THEN AccumDepRelease ELSE 0 END),0)" &
            vbCrLf & "FROM TblFixedAssetMovement" &
            vbCrLf & "WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1" &
            vbCrLf &
            vbCrLf & "SELECT @Dep = ISNULL(SUM(DepAmount),0)" &
            vbCrLf & "FROM TblFixedAssetDepLine" &
            vbCrLf & "WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1" &
            vbCrLf &
            vbCrLf & "UPDATE TblFixedAsset" &
            vbCrLf & "SET CapitalizedCost=@Capitalized," &
            vbCrLf & "    DisposedCost=@Disposed," &
            vbCrLf & "    AccumulatedDepreciation=CASE WHEN (@Dep - @Released) < 0 THEN 0 ELSE (@Dep - @Released) END," &
            vbCrLf & "    CurrentBookValue=@Capitalized - @Disposed - CASE WHEN (@Dep - @Released) < 0 THEN 0 ELSE (@Dep - @Released) END" &
            vbCrLf & "WHERE FixedAssetID=" & assetId
        Return FendaTraedAssetUnitOfWork.Execute(sql)
    End Function

    ''' <summary>
    ''' True when a live movement has IsApproved 0 or NULL. AddMovementCore always writes 1, so only
    ''' rows written by other code can make this True.
    ''' </summary>
    Public Function HasUnapprovedMovement(assetId As Long) As Boolean
        EnsureFixedAssetSchema()
        Return FendaTraedAssetUnitOfWork.Exists("SELECT TOP(1) MovementID FROM TblFixedAssetMovement WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1 AND ISNULL(IsApproved,0)=0")
    End Function

    ''' <summary>
    ''' True when a live run for the year and month has RunStatus Posted and is not an Adjustment
    ''' run; a NULL RunSource counts as Manual. Returns False when the schema is not ready, so False
    ''' here does not prove the month is free.
    ''' </summary>
    Public Function HasPostedDepreciation(yearNo As Integer, monthNo As Integer) As Boolean
        If Not EnsureFixedAssetSchemaReady(False) Then Return False
        Dim manualOnlyClause As String = ""
        ' Without the RunSource column every posted run counts.
        If FixedAssetColumnExists("TblFixedAssetDepRun", "RunSource") Then
            manualOnlyClause = " AND ISNULL(RunSource,N'Manual')<>N'" & DepRunSourceAdjustment & "'"
        End If
        Return FendaTraedAssetUnitOfWork.Exists("SELECT TOP(1) DepRunID FROM TblFixedAssetDepRun WHERE DepYear=" & yearNo & " AND DepMonth=" & monthNo & " AND RunStatus=N'Posted'" & manualOnlyClause & " AND ISNULL(Del,0)<>1")
    End Function

    Public Function HasPostedAssetMonthlyDepreciation(assetId As Long, periodStart As Date, periodEnd As Date) As Boolean
        Return PostedAssetMonthlyDepreciationRow(assetId, periodStart, periodEnd) IsNot Nothing
    End Function

    ''' <summary>
    ''' Finds the newest live Monthly line for the asset whose PeriodStart and PeriodEnd equal the
    ''' given bounds exactly; the run's status is not checked, so any live line counts. Returns
    ''' Nothing when the schema is not ready, the id is 0 or no line matches.
    ''' </summary>
    Public Function PostedAssetMonthlyDepreciationRow(assetId As Long, periodStart As Date, periodEnd As Date) As Data.DataRow
        If Not EnsureFixedAssetSchemaReady(False) OrElse assetId = 0 Then Return Nothing

        ' When LineType exists, NULL is read as Monthly, matching the schema default; without the
        ' column every line counts.
        Dim monthlyOnlyClause As String = ""
        If FixedAssetColumnExists("TblFixedAssetDepLine", "LineType") Then
            monthlyOnlyClause = " AND ISNULL(l.LineType,N'" & DepLineTypeMonthly & "')=N'" & DepLineTypeMonthly & "'"
        End If

        ' Journal columns prefer the line's own non-zero values and fall back to the run's: NULLIF
        ' turns a 0 on the line into NULL so ISNULL picks the run's value, and a missing run gives
        ' 0.
        Dim reader As Data.DataTable =
            FendaTraedAssetUnitOfWork.Query("
SELECT TOP(1)
    l.DepLineID,
    l.DepRunID,
    ISNULL(NULLIF(l.QaidID,0),ISNULL(r.QaidID,0)) AS QaidID,
    ISNULL(NULLIF(l.QaidDocumentType,0),ISNULL(r.QaidDocumentType,0)) AS QaidDocumentType,
    ISNULL(NULLIF(l.QaidDocumentID,0),ISNULL(r.QaidDocumentID,0)) AS QaidDocumentID
FROM TblFixedAssetDepLine l
LEFT JOIN TblFixedAssetDepRun r ON r.DepRunID=l.DepRunID
WHERE l.FixedAssetID=" & assetId & "
  AND l.PeriodStart=" & SqlDate(periodStart) & "
  AND l.PeriodEnd=" & SqlDate(periodEnd) & "
  " & monthlyOnlyClause & "
  AND ISNULL(l.Del,0)<>1
ORDER BY l.DepLineID DESC")
        If reader Is Nothing OrElse reader.Rows.Count = 0 Then Return Nothing
        Return reader.Rows(0)
    End Function

    ''' <summary>
    ''' Computes, without writing, the monthly straight-line charge for each live Active asset whose
    ''' DepStartDate is on or before the month's last day and which has no Monthly line for that
    ''' month yet. The amount is capped so accumulated depreciation never passes cost minus salvage.
    ''' Assets lacking a positive cost, a useful life, remaining value or either account are skipped
    ''' without a message; DepreciationEligibilityTable reports why.
    ''' </summary>
    Public Function PreviewDepreciation(yearNo As Integer, monthNo As Integer, Optional showSchemaMessage As Boolean = True) As List(Of FendaTraedAssetDepreciationLine)
        If Not EnsureFixedAssetSchemaReady(showSchemaMessage) Then Return New List(Of FendaTraedAssetDepreciationLine)
        Dim result As New List(Of FendaTraedAssetDepreciationLine)
        ' Invalid months and years before 1900 give an empty list; they are checked before New
        ' Date so it cannot throw.
        If monthNo < 1 OrElse monthNo > 12 OrElse yearNo < 1900 Then Return result

        Dim monthStart As Date = New Date(yearNo, monthNo, 1)
        Dim monthEnd As Date = EndOfMonth(yearNo, monthNo)
        Dim monthEndText As String = SqlDate(monthEnd)

        ' Filtering on DepStartDate up to the month end means a month before depreciation starts
        ' yields nothing; there is no lower bound, and only this month's line is computed, so
        ' earlier months without a line are not filled in here.
        Dim assets As Data.DataTable =
            FendaTraedAssetUnitOfWork.Query("SELECT * FROM TblFixedAsset WHERE ISNULL(Del,0)<>1 AND AssetStatus=N'" & StatusActive & "' AND DepStartDate IS NOT NULL AND DepStartDate<=" & monthEndText & " ORDER BY FixedAssetID")
        If assets Is Nothing Then Return result

        For Each assetRow As Data.DataRow In assets.Rows
            Dim assetId As Long = ToLong(assetRow("FixedAssetID"))
            ' An existing Monthly line with exactly this month's bounds excludes the asset, so a
            ' second preview of an already recorded month proposes nothing for it.
            If HasPostedAssetMonthlyDepreciation(assetId, monthStart, monthEnd) Then Continue For

            ' The cost basis is capitalized minus disposed cost as last stored by
            ' RecalculateAssetBalances, so balances must be current before previewing.
            Dim costAmount As Decimal = ToDecimalSafe(assetRow("CapitalizedCost")) - ToDecimalSafe(assetRow("DisposedCost"))
            Dim salvageValue As Decimal = ToDecimalSafe(assetRow("SalvageValue"))
            Dim usefulLifeMonths As Integer = ToInt(assetRow("UsefulLifeMonths"))
            Dim accumulatedBefore As Decimal = ToDecimalSafe(assetRow("AccumulatedDepreciation"))
            Dim maxAllowed As Decimal = Math.Max(costAmount - salvageValue - accumulatedBefore, 0D)
            If costAmount <= 0D OrElse usefulLifeMonths <= 0 OrElse maxAllowed <= 0D Then Continue For
            If ToLong(assetRow("DepExpenseTreeID")) = 0 OrElse ToLong(assetRow("AccumDepTreeID")) = 0 Then Continue For

            ' Example: capitalized 12000, nothing disposed, salvage 1200, life 60 months,
            ' accumulated 10710. Straight-line gives (12000 - 1200) / 60 = 180 and maxAllowed is
            ' 12000 - 1200 - 10710 = 90, so the amount is 90. Book value before is 1290,
            ' accumulated after 10800, and book value after 1200, exactly the salvage. The charge
            ' divides the whole current cost over the whole life each month, so after a partial
            ' disposal it drops with the reduced cost.
            Dim amount As Decimal = Math.Min(CalculateStraightLineMonthly(costAmount, salvageValue, usefulLifeMonths), maxAllowed)
            amount = Math.Round(amount, 3, MidpointRounding.AwayFromZero)
            If amount <= 0D Then Continue For

            ' The before and after values ignore salvage: book value is simply cost minus
            ' accumulated depreciation.
            Dim bookBefore As Decimal = costAmount - accumulatedBefore
            Dim accumulatedAfter As Decimal = accumulatedBefore + amount
            Dim bookAfter As Decimal = costAmount - accumulatedAfter

            ' Original and manual amounts start equal to the computed amount; a grid can change
            ' ManualDepreciationAmount, and DepreciationJournalPreviewTable then uses it.
            result.Add(New FendaTraedAssetDepreciationLine With {
                .FixedAssetID = assetId,
                .AssetCode = Convert.ToString(assetRow("AssetCode")),
                .AssetName = Convert.ToString(assetRow("AssetName")),
                .DepExpenseTreeID = ToLong(assetRow("DepExpenseTreeID")),
                .AccumDepTreeID = ToLong(assetRow("AccumDepTreeID")),
                .TreeCostID = ToLong(assetRow("TreeCostID")),
                .CostAmount = costAmount,
                .SalvageValue = salvageValue,
                .AccumulatedBefore = accumulatedBefore,
                .BookValueBefore = bookBefore,
                .DepreciationAmount = amount,
                .OriginalDepreciationAmount = amount,
                .ManualDepreciationAmount = amount,
                .ManualReason = "",
                .LineType = DepLineTypeMonthly,
                .AccumulatedAfter = accumulatedAfter,
                .BookValueAfter = bookAfter,
                .UsefulLifeMonths = usefulLifeMonths
            })
        Next

        Return result
    End Function

    ''' <summary>
    ''' Flattens PreviewDepreciation into a DataTable for a grid, with every row marked Eligible.
    ''' The values passed to Rows.Add are positional, so their order must match the column order
    ''' above. PreviewDepreciation runs with its default showSchemaMessage True, so a schema failure
    ''' shows a message and gives an empty table with these columns.
    ''' </summary>
    Public Function DepreciationPreviewTable(yearNo As Integer, monthNo As Integer) As Data.DataTable
        Dim table As New Data.DataTable
        table.Columns.Add("FixedAssetID", GetType(Long))
        table.Columns.Add("AssetCode", GetType(String))
        table.Columns.Add("AssetName", GetType(String))
        table.Columns.Add("DepRowStatusCode", GetType(String))
        table.Columns.Add("CostAmount", GetType(Decimal))
        table.Columns.Add("SalvageValue", GetType(Decimal))
        table.Columns.Add("AccumulatedBefore", GetType(Decimal))
        table.Columns.Add("BookValueBefore", GetType(Decimal))
        table.Columns.Add("DepreciationAmount", GetType(Decimal))
        table.Columns.Add("OriginalDepreciationAmount", GetType(Decimal))
        table.Columns.Add("ManualDepreciationAmount", GetType(Decimal))
        table.Columns.Add("ManualReason", GetType(String))
        table.Columns.Add("AccumulatedAfter", GetType(Decimal))
        table.Columns.Add("BookValueAfter", GetType(Decimal))
        table.Columns.Add("DepExpenseTreeID", GetType(Long))
        table.Columns.Add("AccumDepTreeID", GetType(Long))
        table.Columns.Add("TreeCostID", GetType(Long))

        For Each line As FendaTraedAssetDepreciationLine In PreviewDepreciation(yearNo, monthNo)
            table.Rows.Add(
                line.FixedAssetID,
                line.AssetCode,
                line.AssetName,
                DepRowStatusEligible,
                line.CostAmount,
                line.SalvageValue,
                line.AccumulatedBefore,
                line.BookValueBefore,
                line.DepreciationAmount,
                line.OriginalDepreciationAmount,
                line.ManualDepreciationAmount,
                line.ManualReason,
                line.AccumulatedAfter,
                line.BookValueAfter,
                line.DepExpenseTreeID,
                line.AccumDepTreeID,
                line.TreeCostID)
        Next

        Return table
    End Function

    ''' <summary>
    ''' Lists every live asset for a month with one reason and a status code, explaining why each is
    ''' or is not depreciated. The tests run in a fixed order and the first match wins; they test
    ''' the same conditions as PreviewDepreciation, and an asset that already has a Monthly line
    ''' shows Posted with its run, line and journal ids.
    ''' </summary>
    Public Function DepreciationEligibilityTable(yearNo As Integer, monthNo As Integer) As Data.DataTable
        Dim table As New Data.DataTable
        table.Columns.Add("FixedAssetID", GetType(Long))
        table.Columns.Add("AssetCode", GetType(String))
        table.Columns.Add("AssetName", GetType(String))
        table.Columns.Add("DepRowStatusCode", GetType(String))
        table.Columns.Add("DepRunID", GetType(Long))
        table.Columns.Add("DepLineID", GetType(Long))
        table.Columns.Add("QaidID", GetType(Long))
        table.Columns.Add("QaidDocumentType", GetType(Long))
        table.Columns.Add("QaidDocumentID", GetType(Long))
        table.Columns.Add("AssetStatus", GetType(String))
        table.Columns.Add("DepStartDate", GetType(String))
        table.Columns.Add("UsefulLifeMonths", GetType(Integer))
        table.Columns.Add("CostAmount", GetType(Decimal))
        table.Columns.Add("SalvageValue", GetType(Decimal))
        table.Columns.Add("AccumulatedBefore", GetType(Decimal))
        table.Columns.Add("BookValueBefore", GetType(Decimal))
        table.Columns.Add("DepExpenseTreeID", GetType(Long))
        table.Columns.Add("AccumDepTreeID", GetType(Long))
        table.Columns.Add("DepreciationEligibilityReason", GetType(String))

        ' Columns are defined before the schema and month checks so callers always get the same
        ' shape, empty on failure.
        If Not EnsureFixedAssetSchemaReady(False) Then Return table
        If monthNo < 1 OrElse monthNo > 12 OrElse yearNo < 1900 Then Return table

        Dim monthStart As Date = New Date(yearNo, monthNo, 1)
        Dim monthEnd As Date = EndOfMonth(yearNo, monthNo)

        Dim assets As Data.DataTable =
            FendaTraedAssetUnitOfWork.Query("SELECT FixedAssetID, AssetCode, AssetName, AssetStatus, DepStartDate, UsefulLifeMonths, SalvageValue, CapitalizedCost, DisposedCost, AccumulatedDepreciation, DepExpenseTreeID, AccumDepTreeID FROM TblFixedAsset WHERE ISNULL(Del,0)<>1 ORDER BY FixedAssetID")
        If assets Is Nothing Then Return table

        For Each assetRow As Data.DataRow In assets.Rows
            Dim assetId As Long = ToLong(assetRow("FixedAssetID"))
            Dim assetStatus As String = Convert.ToString(assetRow("AssetStatus"))
            Dim capitalizedCost As Decimal = ToDecimalSafe(assetRow("CapitalizedCost"))
            Dim disposedCost As Decimal = ToDecimalSafe(assetRow("DisposedCost"))
            Dim costAmount As Decimal = capitalizedCost - disposedCost
            Dim salvageValue As Decimal = ToDecimalSafe(assetRow("SalvageValue"))
            Dim usefulLifeMonths As Integer = ToInt(assetRow("UsefulLifeMonths"))
            Dim accumulatedBefore As Decimal = ToDecimalSafe(assetRow("AccumulatedDepreciation"))
            Dim bookBefore As Decimal = costAmount - accumulatedBefore
            Dim maxAllowed As Decimal = Math.Max(costAmount - salvageValue - accumulatedBefore, 0D)
            Dim reason As String = ""
            Dim rowStatus As String = DepRowStatusProblem
            Dim depRunId As Long = 0
            Dim depLineId As Long = 0
            Dim qaidId As Long = 0
            Dim qaidDocumentType As Long = 0
            Dim qaidDocumentId As Long = 0
            Dim startText As String = ""
            ' startDate stays Nothing, which for a Date is Date.MinValue, when DepStartDate is
            ' NULL or cannot be converted, and the chain below then reports the missing start
            ' date.
            Dim startDate As Date = Nothing
            Dim existingRow As Data.DataRow = Nothing

            If Not assetRow.IsNull("DepStartDate") Then
                Try
                    startDate = CDate(assetRow("DepStartDate"))
                    startText = startDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                Catch
                    startDate = Nothing
                End Try
            End If

            ' Looked up for every asset, but its result is used only when the earlier tests pass,
            ' so an inactive asset with a recorded line still shows as not active.
            existingRow = PostedAssetMonthlyDepreciationRow(assetId, monthStart, monthEnd)

            ' Order matters: status, start date and start month are checked before the posted
            ' line, so only an Active asset that has already started can show Posted, and it shows
            ' Posted even if its remaining value has since run out.
            If assetStatus <> StatusActive Then
                reason = "الأصل ليس نشطاً للإهلاك"
            ElseIf startDate = Nothing Then
                reason = "لم يتم تحديد تاريخ بدء الإهلاك"
            ElseIf startDate > monthEnd Then
                reason = "الإهلاك يبدأ بعد هذا الشهر"
            ElseIf existingRow IsNot Nothing Then
                ' Posted rows carry the existing run, line and journal ids, with the journal
                ' values already falling back to the run's inside
                ' PostedAssetMonthlyDepreciationRow.
                reason = "تم ترحيل إهلاك هذا الأصل لهذا الشهر"
                rowStatus = DepRowStatusPosted
                depRunId = ToLong(existingRow("DepRunID"))
                depLineId = ToLong(existingRow("DepLineID"))
                qaidId = ToLong(existingRow("QaidID"))
                qaidDocumentType = ToLong(existingRow("QaidDocumentType"))
                qaidDocumentId = ToLong(existingRow("QaidDocumentID"))
            ElseIf costAmount <= 0D Then
                reason = "تكلفة الأصل غير موجبة"
            ElseIf usefulLifeMonths <= 0 Then
                reason = "العمر الإنتاجي بالشهور غير محدد"
            ElseIf maxAllowed <= 0D Then
                reason = "القيمة القابلة للإهلاك منتهية"
            ElseIf ToLong(assetRow("DepExpenseTreeID")) = 0 OrElse ToLong(assetRow("AccumDepTreeID")) = 0 Then
                reason = "حساب مصروف الإهلاك أو مجمع الإهلاك غير محدد"
            ElseIf CalculateStraightLineMonthly(costAmount, salvageValue, usefulLifeMonths) <= 0D Then
                reason = "قسط الإهلاك صفر"
            Else
                reason = "مؤهل للإهلاك"
                rowStatus = DepRowStatusEligible
            End If

            ' Positional values must follow the column order defined above.
            table.Rows.Add(
                assetId,
                Convert.ToString(assetRow("AssetCode")),
                Convert.ToString(assetRow("AssetName")),
                rowStatus,
                depRunId,
                depLineId,
                qaidId,
                qaidDocumentType,
                qaidDocumentId,
                assetStatus,
                startText,
                usefulLifeMonths,
                costAmount,
                salvageValue,
                accumulatedBefore,
                bookBefore,
                ToLong(assetRow("DepExpenseTreeID")),
                ToLong(assetRow("AccumDepTreeID")),
                reason)
        Next

        Return table
    End Function

    ''' <summary>
    ''' Lists all live depreciation runs, newest period first, with the saving user's name from
    ''' TblUser; a run whose user is missing shows an empty name. RunSource falls back to Manual
    ''' when the column is missing or NULL.
    ''' </summary>
    Public Function DepreciationRunsTable() As Data.DataTable
        If Not EnsureFixedAssetSchemaReady(True) Then Return New Data.DataTable
        Dim sourceSelect As String = "N'" & DepRunSourceManual & "'"
        If FixedAssetColumnExists("TblFixedAssetDepRun", "RunSource") Then
            sourceSelect = "ISNULL(r.RunSource,N'" & DepRunSourceManual & "')"
        End If
        Return FendaTraedAssetUnitOfWork.Query("
SELECT
    N'" & DepRowStatusRun & "' AS DepRowStatusCode,
    r.DepRunID,
    r.DepYear,
    r.DepMonth,
    r.PeriodStart,
    r.PeriodEnd,
    r.RunDate,
    " & sourceSelect & " AS RunSource,
    r.RunStatus,
    r.QaidID,
    r.QaidDocumentType,
    r.QaidDocumentID,
    r.TotalDepreciation,
    r.RunNote,
    r.SaveUser,
    ISNULL(u.UserName,N'') AS UserName
FROM TblFixedAssetDepRun r
LEFT JOIN TblUser u ON u.UserNo=r.SaveUser
WHERE ISNULL(r.Del,0)<>1
ORDER BY r.DepYear DESC, r.DepMonth DESC, r.DepRunID DESC")
    End Function

    ''' <summary>
    ''' Lists the live lines of one run in insertion order, joined to the asset for code and name
    ''' and to the run for the journal fallback. On schemas without the LineType, OriginalDepAmount,
    ''' ManualDepAmount or ManualReason columns, the query substitutes Monthly, DepAmount, DepAmount
    ''' and an empty reason, so the result keeps the same columns.
    ''' </summary>
    Public Function DepreciationRunLinesTable(depRunId As Long) As Data.DataTable
        If Not EnsureFixedAssetSchemaReady(True) Then Return New Data.DataTable
        If depRunId = 0 Then Return New Data.DataTable

        Dim lineTypeSelect As String = "N'" & DepLineTypeMonthly & "'"
        Dim originalAmountSelect As String = "l.DepAmount"
        Dim manualAmountSelect As String = "l.DepAmount"
        Dim manualReasonSelect As String = "N''"
        If FixedAssetColumnExists("TblFixedAssetDepLine", "LineType") Then
            lineTypeSelect = "ISNULL(l.LineType,N'" & DepLineTypeMonthly & "')"
        End If
        If FixedAssetColumnExists("TblFixedAssetDepLine", "OriginalDepAmount") Then
            originalAmountSelect = "l.OriginalDepAmount"
        End If
        If FixedAssetColumnExists("TblFixedAssetDepLine", "ManualDepAmount") Then
            manualAmountSelect = "l.ManualDepAmount"
        End If
        If FixedAssetColumnExists("TblFixedAssetDepLine", "ManualReason") Then
            manualReasonSelect = "l.ManualReason"
        End If

        Return FendaTraedAssetUnitOfWork.Query("
SELECT
    N'" & DepRowStatusLine & "' AS DepRowStatusCode,
    l.DepLineID,
    l.DepRunID,
    l.FixedAssetID,
    ISNULL(a.AssetCode,N'') AS AssetCode,
    ISNULL(a.AssetName,N'') AS AssetName,
    l.PeriodStart,
    l.PeriodEnd,
    " & lineTypeSelect & " AS LineType,
    l.CostAmount,
    l.SalvageValue,
    l.AccumulatedBefore,
    l.BookValueBefore,
    l.DepAmount AS DepreciationAmount,
    " & originalAmountSelect & " AS OriginalDepAmount,
    " & manualAmountSelect & " AS ManualDepAmount,
    " & manualReasonSelect & " AS ManualReason,
    l.AccumulatedAfter,
    l.BookValueAfter,
    l.TreeCostID,
    l.DepExpenseTreeID,
    l.AccumDepTreeID,
    ISNULL(NULLIF(l.QaidID,0),ISNULL(r.QaidID,0)) AS QaidID,
    ISNULL(NULLIF(l.QaidDocumentType,0),ISNULL(r.QaidDocumentType,0)) AS QaidDocumentType,
    ISNULL(NULLIF(l.QaidDocumentID,0),ISNULL(r.QaidDocumentID,0)) AS QaidDocumentID
FROM TblFixedAssetDepLine l
LEFT JOIN TblFixedAssetDepRun r ON r.DepRunID=l.DepRunID
LEFT JOIN TblFixedAsset a ON a.FixedAssetID=l.FixedAssetID
WHERE l.DepRunID=" & depRunId & " AND ISNULL(l.Del,0)<>1
ORDER BY l.DepLineID")
    End Function

    ''' <summary>
    ''' Linear search of a grid table for the first row with the given FixedAssetID; Nothing when
    ''' the table is missing, lacks the column or has no such row. Ids are compared through ToLong,
    ''' so a row with an unreadable id counts as 0.
    ''' </summary>
    Private Function PreviewTableRow(table As Data.DataTable, assetId As Long) As Data.DataRow
        If table Is Nothing OrElse Not table.Columns.Contains("FixedAssetID") Then Return Nothing
        For Each row As Data.DataRow In table.Rows
            If ToLong(row("FixedAssetID")) = assetId Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Display text TreeNum-TreeName for an account id, or empty text for 0; each call runs one
    ''' query.
    ''' </summary>
    Private Function TreeDisplayName(treeId As Long) As String
        If treeId = 0 Then Return ""
        Return Convert.ToString(FendaTraedAssetUnitOfWork.Value("SELECT TOP(1) CONVERT(nvarchar,TreeNum) + N'-' + TreeName AS DisplayName FROM TblTree WHERE TreeID=" & treeId, "DisplayName"))
    End Function

    ''' <summary>
    ''' TreeCostName for a TreeCostID, or empty text for 0; each call runs one query.
    ''' </summary>
    Private Function TreeCostDisplayName(treeCostId As Long) As String
        If treeCostId = 0 Then Return ""
        Return Convert.ToString(FendaTraedAssetUnitOfWork.Value("SELECT TOP(1) TreeCostName FROM TblTreeCost WHERE TreeCostID=" & treeCostId, "TreeCostName"))
    End Function

    ''' <summary>
    ''' Builds the balanced journal the month's depreciation would produce: one debit row per
    ''' expense account and TreeCostID, one credit row per accumulated-depreciation account and
    ''' TreeCostID. Lines come from a fresh PreviewDepreciation; when previewTable is given, an
    ''' asset's amount is taken from its row there, so manual edits in the grid flow into the
    ''' totals.
    ''' </summary>
    Public Function DepreciationJournalPreviewTable(yearNo As Integer, monthNo As Integer, Optional previewTable As Data.DataTable = Nothing) As Data.DataTable
        Dim table As New Data.DataTable
        table.Columns.Add("EntrySide", GetType(String))
        table.Columns.Add("TreeID", GetType(Long))
        table.Columns.Add("TreeDisplay", GetType(String))
        table.Columns.Add("TreeCostID", GetType(Long))
        table.Columns.Add("TreeCostName", GetType(String))
        table.Columns.Add("Debit", GetType(Decimal))
        table.Columns.Add("Credit", GetType(Decimal))
        table.Columns.Add("JournalNote", GetType(String))

        ' Quiet schema check and preview; no lines gives an empty table with the columns above.
        If Not EnsureFixedAssetSchemaReady(False) Then Return table
        Dim lines As List(Of FendaTraedAssetDepreciationLine) = PreviewDepreciation(yearNo, monthNo, False)
        If lines.Count = 0 Then Return table

        Dim totals As New Dictionary(Of String, Decimal)
        For Each line As FendaTraedAssetDepreciationLine In lines
            ' Math.Round without a mode rounds half to even, unlike the away-from-zero rounding
            ' elsewhere in the module: a manual 1.2345 becomes 1.234 here.
            Dim amount As Decimal = Math.Round(line.DepreciationAmount, 3)
            Dim previewRow As Data.DataRow = PreviewTableRow(previewTable, line.FixedAssetID)
            ' ManualDepreciationAmount wins over DepreciationAmount when both columns exist; an
            ' asset missing from previewTable keeps its computed amount, and rows in previewTable
            ' for assets no longer in the fresh preview are ignored.
            If previewRow IsNot Nothing Then
                If previewTable.Columns.Contains("ManualDepreciationAmount") Then
                    amount = Math.Round(ToDecimalSafe(previewRow("ManualDepreciationAmount")), 3)
                ElseIf previewTable.Columns.Contains("DepreciationAmount") Then
                    amount = Math.Round(ToDecimalSafe(previewRow("DepreciationAmount")), 3)
                End If
            End If
            ' An amount of zero or less drops the asset from both sides of the journal.
            If amount <= 0D Then Continue For

            ' Keys are side|account|TreeCostID, so assets sharing an expense account and
            ' TreeCostID add into one debit. Two assets with expense account 5, accumulated
            ' accounts 7 and 8, TreeCostID 0 and amounts 90 and 180 give D|5|0 = 270, C|7|0 = 90
            ' and C|8|0 = 180. Each amount is added to one debit and one credit key, so total
            ' debits equal total credits.
            Dim debitKey As String = "D|" & line.DepExpenseTreeID & "|" & line.TreeCostID
            Dim creditKey As String = "C|" & line.AccumDepTreeID & "|" & line.TreeCostID
            If Not totals.ContainsKey(debitKey) Then totals(debitKey) = 0D
            If Not totals.ContainsKey(creditKey) Then totals(creditKey) = 0D
            totals(debitKey) = totals(debitKey) + amount
            totals(creditKey) = totals(creditKey) + amount
        Next

        ' Splitting the key gives the side in parts(0), the account in parts(1) and the TreeCostID
        ' in parts(2); each row then runs up to two name queries.
        For Each pair As KeyValuePair(Of String, Decimal) In totals
            Dim parts() As String = pair.Key.Split("|"c)
            Dim treeId As Long = CLng(parts(1))
            Dim treeCostId As Long = CLng(parts(2))
            Dim amount As Decimal = Math.Round(pair.Value, 3)
            If amount <= 0D Then Continue For
            ' Debit rows put the amount in Debit and 0 in Credit, credit rows the reverse; the
            ' note ends with the month and year separated by a slash.
            If parts(0) = "D" Then
                table.Rows.Add("مدين", treeId, TreeDisplayName(treeId), treeCostId, TreeCostDisplayName(treeCostId), amount, 0D, "إهلاك أصول ثابتة " & monthNo & "/" & yearNo)
            Else
                table.Rows.Add("دائن", treeId, TreeDisplayName(treeId), treeCostId, TreeCostDisplayName(treeCostId), 0D, amount, "مجمع إهلاك أصول ثابتة " & monthNo & "/" & yearNo)
            End If
        Next

        Return table
    End Function

    ''' <summary>
    ''' Lists every live depreciation line of one asset across runs, newest period first, with the
    ''' run's year, month, date, source and status. It uses the same column fallbacks as
    ''' DepreciationRunLinesTable, plus Manual when the RunSource column is missing.
    ''' </summary>
    Public Function DepreciationAssetLinesTable(assetId As Long) As Data.DataTable
        If Not EnsureFixedAssetSchemaReady(True) Then Return New Data.DataTable
        If assetId = 0 Then Return New Data.DataTable

        Dim lineTypeSelect As String = "N'" & DepLineTypeMonthly & "'"
        Dim originalAmountSelect As String = "l.DepAmount"
        Dim manualAmountSelect As String = "l.DepAmount"
        Dim manualReasonSelect As String = "N''"
        Dim runSourceSelect As String = "N'" & DepRunSourceManual & "'"
        If FixedAssetColumnExists("TblFixedAssetDepLine", "LineType") Then
            lineTypeSelect = "ISNULL(l.LineType,N'" & DepLineTypeMonthly & "')"
        End If
        If FixedAssetColumnExists("TblFixedAssetDepLine", "OriginalDepAmount") Then
            originalAmountSelect = "l.OriginalDepAmount"
        End If
        If FixedAssetColumnExists("TblFixedAssetDepLine", "ManualDepAmount") Then
            manualAmountSelect = "l.ManualDepAmount"
        End If
        If FixedAssetColumnExists("TblFixedAssetDepLine", "ManualReason") Then
            manualReasonSelect = "l.ManualReason"
        End If
        If FixedAssetColumnExists("TblFixedAssetDepRun", "RunSource") Then
            runSourceSelect = "ISNULL(r.RunSource,N'" & DepRunSourceManual & "')"
        End If

        ' Run columns come through a LEFT JOIN, so a line whose run row is missing still appears,
        ' with NULL run fields and journal values taken from the line alone.
        Return FendaTraedAssetUnitOfWork.Query("
SELECT
    N'" & DepRowStatusLine & "' AS DepRowStatusCode,
    l.DepLineID,
    l.DepRunID,
    l.FixedAssetID,
    ISNULL(a.AssetCode,N'') AS AssetCode,
    ISNULL(a.AssetName,N'') AS AssetName,
    r.DepYear,
    r.DepMonth,
    r.RunDate,
    " & runSourceSelect & " AS RunSource,
    r.RunStatus,
    l.PeriodStart,
    l.PeriodEnd,
    " & lineTypeSelect & " AS LineType,
    l.CostAmount,
    l.SalvageValue,
    l.AccumulatedBefore,
    l.BookValueBefore,
    l.DepAmount AS DepreciationAmount,
    " & originalAmountSelect & " AS OriginalDepAmount,
    " & manualAmountSelect & " AS ManualDepAmount,
    " & manualReasonSelect & " AS ManualReason,
    l.AccumulatedAfter,
    l.BookValueAfter,
    l.TreeCostID,
    l.DepExpenseTreeID,
    l.AccumDepTreeID,
    ISNULL(NULLIF(l.QaidID,0),ISNULL(r.QaidID,0)) AS QaidID,
    ISNULL(NULLIF(l.QaidDocumentType,0),ISNULL(r.QaidDocumentType,0)) AS QaidDocumentType,
    ISNULL(NULLIF(l.QaidDocumentID,0),ISNULL(r.QaidDocumentID,0)) AS QaidDocumentID
FROM TblFixedAssetDepLine l
LEFT JOIN TblFixedAssetDepRun r ON r.DepRunID=l.DepRunID
LEFT JOIN TblFixedAsset a ON a.FixedAssetID=l.FixedAssetID
WHERE l.FixedAssetID=" & assetId & " AND ISNULL(l.Del,0)<>1
ORDER BY l.PeriodEnd DESC, l.DepLineID DESC")
    End Function

    ''' <summary>
    ''' Returns the live asset row with every column, or Nothing when the id does not exist or the
    ''' row is soft-deleted.
    ''' </summary>
    Public Function GetAssetRow(assetId As Long) As Data.DataRow
        EnsureFixedAssetSchema()
        Dim reader As Data.DataTable =
            FendaTraedAssetUnitOfWork.Query("SELECT * FROM TblFixedAsset WHERE FixedAssetID=" & assetId & " AND ISNULL(Del,0)<>1")
        If reader Is Nothing OrElse reader.Rows.Count = 0 Then Return Nothing
        Return reader.Rows(0)
    End Function

End Module
