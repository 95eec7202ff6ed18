' Sets up how this branch records its own changes in the outbox table dbo.TblSilaBranchOutbox, and
' which app version each change kind needs. KindSince maps every kind to the version that first
' carries it, and the shared constructor adds the shift kinds. The spec arrays and CREATE TABLE
' scripts describe what is captured and where it is stored. The shift routines add triggers that
' queue started or deleted shifts as family S, status changes as family C and memberships as
' family M, each keyed past a watermark row. Other helpers list held shift rows and stamp shift
' identity into a payload's offline block.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaBranchOutbox

    ''' <summary>
    ''' Minimum version shared by the slab-related kinds in KindSince.
    ''' </summary>
    Friend Const SlabSince As String = "24.2.7.919"
    Friend Const SlabLineKey As String = "invoice#barcode_ref"
    ''' <summary>
    ''' SlabFieldKeys and EmptySlab line up by index: the three dimensions default to "0.000" and
    ''' pack and subpack default to empty text.
    ''' </summary>
    Private Shared ReadOnly SlabFieldKeys As String() = New String() {"length", "width", "thickness", "pack", "subpack"}
    Private Shared ReadOnly EmptySlab As String() = New String() {"0.000", "0.000", "0.000", "", ""}
    ''' <summary>
    ''' Invariant culture, so numbers, dates and SQL text format the same on every machine whatever
    ''' its regional settings.
    ''' </summary>
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Ordinal lookup from change kind to the minimum app version string that carries it. It is
    ''' filled in two steps: this initializer, then the shared constructor adds the two shift kinds.
    ''' It can refer to constants declared further down because they are compile-time Const values.
    ''' </summary>
    Public Shared ReadOnly KindSince As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"receipt.reservation", "24.2.7.918"},
        {"marble.dailywage", "24.2.7.918"},
        {"manufacturing.create", "24.2.7.918"},
        {"party.create", "24.2.7.918"},
        {ItemCategoryEditKey, "24.2.7.918"},
        {WorkOrderCreateKind, "24.2.7.918"},
        {WorkOrderUpdateKind, "24.2.7.918"},
        {"order.confirm", "24.2.7.918"},
        {"order.close", "24.2.7.918"},
        {"order.reopen", "24.2.7.918"},
        {"sale.invoice#marble", "24.2.7.918"},
        {"sale.return#marble", "24.2.7.918"},
        {PayrollRunKind, "24.2.7.918"},
        {AssetMovementKind, "24.2.7.918"},
        {AssetSaleKind, "24.2.7.918"},
        {OrderPriceKind, SlabSince},
        {SlabLineKey, SlabSince},
        {"item.create#slabs", SlabSince},
        {"item.update#slabs", SlabSince},
        {"stock.jard", "24.2.7.920"},
        {"stock.count.submit#branchcount", "24.2.7.920"},
        {"stock.count.submit#bookref", "24.2.7.938"},
        {"sale.invoice#marblecut", EditSince},
        {"sale.return#marblecut", EditSince},
        {"sale.invoice#marblecutunit", "24.2.7.931"},
        {"sale.return#marblecutunit", "24.2.7.931"},
        {"sale.invoice#marblefreebase", "24.2.7.931"},
        {"sale.return#marblefreebase", "24.2.7.931"},
        {"sale.quotation#marble", "24.2.7.938"},
        {"sale.supplyorder#marble", "24.2.7.938"},
        {"sale.invoice#marblewaste", "24.2.7.938"},
        {"sale.return#marblewaste", "24.2.7.938"},
        {"sale.invoice#marblesketch", "24.2.7.938"},
        {"sale.return#marblesketch", "24.2.7.938"},
        {"sale.quotation#marblesketch", "24.2.7.938"},
        {"sale.supplyorder#marblesketch", "24.2.7.938"},
        {ClassificationFieldKey, ClassificationSince},
        {WorkOrderDeleteKind, EditSince},
        {EditKind, EditSince},
        {DeleteKind, EditSince}}

    Friend Const ItemCategoryEditKey As String = "item.update#category"
    Friend Const ClassificationSince As String = "24.2.7.944"
    ''' <summary>
    ''' Key in KindSince for the classification field rather than a whole kind, gated by
    ''' ClassificationSince.
    ''' </summary>
    Friend Const ClassificationFieldKey As String = "#classification"

    ''' <summary>
    ''' The one capture list. Each unit carries a branch document's header and its lines together; the lines
    ''' are listed here, never discovered from the data.
    ''' </summary>
    Private Shared ReadOnly Specs As CaptureSpec() = New CaptureSpec() {New CaptureSpec With {.Table = "TblFatora", .Family = "F", .Watermark = "FatoraWatermark", .KeysSql = HeaderKeys("IDNumber"), .GuardKey = "IDNumber", .WaitColumn = "DocumentWait", .Content = New String() {"Del", "DocumentWait", "FatoraID", "DocumentType", "DocumentDate", "TreeID", "StoreID", "CurrID", "FatoraTotal", "CurrFatoraTotal"}}, New CaptureSpec With {.Table = "TblFatoraHaraka", .Family = "F", .Watermark = "FatoraWatermark", .KeysSql = "SELECT DISTINCT f.IDNumber FROM (SELECT FatoraID, DocumentType FROM inserted UNION SELECT FatoraID, DocumentType FROM deleted) x " & "JOIN dbo.TblFatora f ON f.FatoraID = x.FatoraID AND f.DocumentType = x.DocumentType WHERE f.IDNumber > @w"}, FatoraLineSpec("TblManufacturingBatch"), FatoraLineSpec("TblManufacturingBatchOutput"), FatoraLineSpec("TblManufacturingBatchContribution"), FatoraLineSpec("TblManufacturingBatchExpenseOrigin"), FatoraLineSpec("TblManufacturingDemandLink"), FatoraLineSpec("TblFatoraExpense"), FatoraLineSpec("TblSerialNumber"), FatoraLineSpec("TblFatoraNisba"), New CaptureSpec With {.Table = "TblEsal", .Family = "E", .Watermark = "EsalWatermark", .KeysSql = HeaderKeys("IDNumber"), .GuardKey = "IDNumber", .WaitColumn = "DocumentWait", .Content = New String() {"Del", "DocumentWait", "EsalID", "DocumentType", "DocumentDate", "EsalAlQema", "TreeID_da", "TreeID_ma", "CurrID"}}, New CaptureSpec With {.Table = "TblCurrencyEsalCharge", .Family = "E", .Watermark = "EsalWatermark", .Required = False, .KeysSql = "SELECT DISTINCT e.IDNumber FROM (SELECT EsalID, DocumentType FROM inserted UNION SELECT EsalID, DocumentType FROM deleted) x " & "JOIN dbo.TblEsal e ON e.EsalID = x.EsalID AND e.DocumentType = x.DocumentType WHERE e.IDNumber > @w"}, New CaptureSpec With {.Table = "TblEsalAndFatora", .Family = "E", .Watermark = "EsalWatermark", .Required = False, .KeysSql = "SELECT DISTINCT e.IDNumber FROM (SELECT EsalID, EsalDocumentType DocumentType FROM inserted UNION SELECT EsalID, EsalDocumentType FROM deleted) x " & "JOIN dbo.TblEsal e ON e.EsalID = x.EsalID AND e.DocumentType = x.DocumentType WHERE e.IDNumber > @w"}, New CaptureSpec With {.Table = "TblQaidNo", .Family = "Q", .Watermark = "QaidWatermark", .KeysSql = HeaderKeys("QaidID"), .GuardKey = "QaidID", .WaitColumn = "DocumentWait", .Content = New String() {"Del", "DocumentWait", "DocumentType", "DocumentDate"}}, New CaptureSpec With {.Table = "TblQaid", .Family = "Q", .Watermark = "QaidWatermark", .KeysSql = "SELECT QaidID FROM inserted WHERE QaidID > @w UNION SELECT QaidID FROM deleted WHERE QaidID > @w"}, New CaptureSpec With {.Table = "TblFinancialTxn", .Family = "T", .Watermark = "FinancialTxnWatermark", .KeysSql = HeaderKeys("IDNumber"), .WaitColumn = "DocumentWait", .Required = False}}

    ''' <summary>
    ''' Card tables captured by column: TblTree as family A and TblItem as family I. Refused lists
    ''' columns excluded from capture. Each Extra pair gives an output name and a SQL expression
    ''' over alias d. "stopped" is '1' when either ItemStopHaraka or HideItem is non-zero.
    ''' "default_unit" takes one trimmed unit name marked UnitDefult=1, and TOP(1) keeps it single
    ''' even when several units carry the flag.
    ''' </summary>
    Private Shared ReadOnly CardSpecs As CardTableSpec() = New CardTableSpec() {New CardTableSpec With {.Table = "TblTree", .Family = "A", .Key = "TreeID", .MarkColumn = "TreeWatermark", .Fields = SilaWebRequests.AccountCardFields, .Refused = New String() {"Del", "TreeNum", "TreeLevel", "TreeParentID"}, .Extra = New KeyValuePair(Of String, String)() {}}, New CardTableSpec With {.Table = "TblItem", .Family = "I", .Key = "ItemID", .MarkColumn = "ItemWatermark", .Fields = SilaWebRequests.ItemCardFields, .ExtraFields = New SilaWebRequests.CardField() {SilaWebRequests.ItemCategoryField}, .Refused = New String() {"Del", "ItemCode", "HideItem", "ItemFilterGroupID", "ItemFilterClassificationID"}, .Extra = New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)("stopped", "CASE WHEN ISNULL(d.ItemStopHaraka,0)<>0 OR ISNULL(d.HideItem,0)<>0 THEN N'1' ELSE N'0' END"), New KeyValuePair(Of String, String)("default_unit", "(SELECT TOP(1) LTRIM(RTRIM(ISNULL(UnitName,N''))) FROM dbo.TblUnity WHERE ItemID=d.ItemID AND UnitDefult=1)")}, .BinaryColumn = "ItemImage"}}

    ''' <summary>
    ''' One outbox row per (Family, KeyId). The OBJECT_ID guard lets the script run again without
    ''' error. IGNORE_DUP_KEY = ON makes a duplicate insert get dropped with a warning instead of
    ''' failing the statement. A new row starts at ChangeNo 1, State 0 and not Frozen.
    ''' </summary>
    Private Shared ReadOnly CreateOutboxTableSql$ = "IF OBJECT_ID(N'dbo.TblSilaBranchOutbox', N'U') IS NULL " & "CREATE TABLE dbo.TblSilaBranchOutbox( " & "Family char(1) NOT NULL, " & "KeyId bigint NOT NULL, " & "ChangeNo bigint NOT NULL CONSTRAINT DF_TblSilaBranchOutbox_ChangeNo DEFAULT (1), " & "FirstUtc datetime2 NOT NULL CONSTRAINT DF_TblSilaBranchOutbox_FirstUtc DEFAULT (SYSUTCDATETIME()), " & "LastUtc datetime2 NOT NULL CONSTRAINT DF_TblSilaBranchOutbox_LastUtc DEFAULT (SYSUTCDATETIME()), " & "ReadyUtc datetime2 NULL, " & "BuiltChangeNo bigint NULL, " & "State tinyint NOT NULL CONSTRAINT DF_TblSilaBranchOutbox_State DEFAULT (0), " & "Reason varchar(40) NULL, " & "Seq bigint NULL, " & "RequestId uniqueidentifier NULL, " & "Ref varchar(24) NULL, " & "Hash char(64) NULL, " & "Gen int NOT NULL CONSTRAINT DF_TblSilaBranchOutbox_Gen DEFAULT (0), " & "SendState varchar(12) NULL, " & "ResultCode varchar(64) NULL, " & "VoidSeq bigint NULL, " & "Frozen bit NOT NULL CONSTRAINT DF_TblSilaBranchOutbox_Frozen DEFAULT (0), " & "CONSTRAINT PK_TblSilaBranchOutbox PRIMARY KEY (Family, KeyId) WITH (IGNORE_DUP_KEY = ON));"
    ''' <summary>
    ''' Stores one stored value per card field, keyed by (Family, CardId, Name), as text or binary.
    ''' Duplicate inserts are ignored the same way as in the outbox.
    ''' </summary>
    Private Shared ReadOnly CreateCardBeforeTableSql$ = "IF OBJECT_ID(N'dbo.TblSilaBranchCardBefore', N'U') IS NULL " & "CREATE TABLE dbo.TblSilaBranchCardBefore( " & "Family char(1) NOT NULL, " & "CardId bigint NOT NULL, " & "Name nvarchar(128) NOT NULL, " & "ValueTxt nvarchar(max) NULL, " & "ValueBin varbinary(max) NULL, " & "CONSTRAINT PK_TblSilaBranchCardBefore PRIMARY KEY (Family, CardId, Name) WITH (IGNORE_DUP_KEY = ON));"
    ''' <summary>
    ''' Keyed by (Family, KeyId) without IGNORE_DUP_KEY, so releasing the same key twice raises a
    ''' key violation.
    ''' </summary>
    Private Shared ReadOnly CreateReleasedTableSql$ = "IF OBJECT_ID(N'dbo.TblSilaBranchReleased', N'U') IS NULL " & "CREATE TABLE dbo.TblSilaBranchReleased( " & "Family char(1) NOT NULL, " & "KeyId bigint NOT NULL, " & "UserNo bigint NOT NULL, " & "ReleasedUtc datetime2 NOT NULL CONSTRAINT DF_TblSilaBranchReleased_ReleasedUtc DEFAULT (SYSUTCDATETIME()), " & "Seq bigint NOT NULL, " & "Ref nvarchar(24) NOT NULL, " & "RequestId uniqueidentifier NULL, " & "CONSTRAINT PK_TblSilaBranchReleased PRIMARY KEY (Family, KeyId));"

    ''' <summary>
    ''' Tables captured by watermark column: item categories as family G and party links as family
    ''' P. Travels lists the columns that are carried along.
    ''' </summary>
    Private Shared ReadOnly BornSpecs As BornSpec() = New BornSpec() {New BornSpec With {.Table = "TblItemCategory", .Family = "G", .Key = "CategoryID", .MarkColumn = "CategoryWatermark", .Travels = New String() {"CategoryName", "ParentCategoryID", "Del"}}, New BornSpec With {.Table = "TblPartyLink", .Family = "P", .Key = "LinkID", .MarkColumn = "PartyLinkWatermark", .Travels = New String() {"PartyID", "TreeID", "ControlTreeID", "Del"}}}

    Friend Shared LastExecSql As String = String.Empty
    Private Shared ReadOnly FixedStamp As New DateTime(2000, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    Private Shared ReadOnly AppVersionText As New Lazy(Of String)(
        Function()
            Try
                Dim version = FileVersionInfo.GetVersionInfo(GetType(SilaBranchOutbox).Assembly.Location).FileVersion
                If SilaOfflineSeal.IsValidApp(version) Then Return version
            Catch
            End Try
            Return "0.0.0.0"
        End Function)

    Public Const EditKind As String = "branch.doc.edit"
    Public Const DeleteKind As String = "branch.doc.delete"
    Friend Const EditSince As String = "24.2.7.927"
    ''' <summary>
    ''' Single-row table with Id = 1 holding the highest ShiftID and MemberID that existed when
    ''' shift capture was installed.
    ''' </summary>
    Public Const ShiftMarkTable As String = "TblSilaBranchShiftMark"
    Friend Const ShiftJoinKind As String = "shift.join"
    Friend Const ShiftCloseKind As String = "shift.close"

    Private Shared ReadOnly ShiftTables As String() = New String() {"TblUserShift", "TblUserShiftMember"}

    ''' <summary>
    ''' Runs only when both shift tables exist and the mark table does not, so an existing mark is
    ''' never reset. The seed stores the current maximum IDs, or 0 for an empty table. Because the
    ''' triggers only queue IDs above these marks, shifts and members from before installation are
    ''' never queued. The seed insert runs as its own dynamic batch through EXEC.
    ''' </summary>
    Private Shared ReadOnly CreateShiftMarkTableSql$ = "IF OBJECT_ID(N'dbo.TblUserShift', N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblUserShiftMember', N'U') IS NOT NULL " &
        "AND OBJECT_ID(N'dbo.TblSilaBranchShiftMark', N'U') IS NULL BEGIN " &
        "CREATE TABLE dbo.TblSilaBranchShiftMark(Id int NOT NULL CONSTRAINT PK_TblSilaBranchShiftMark PRIMARY KEY, ShiftMark bigint NOT NULL, MemberMark bigint NOT NULL, " &
        "MarkedUtc datetime2 NOT NULL CONSTRAINT DF_TblSilaBranchShiftMark_MarkedUtc DEFAULT (SYSUTCDATETIME())); " &
        "EXEC(N'INSERT dbo.TblSilaBranchShiftMark (Id, ShiftMark, MemberMark) SELECT 1, ISNULL((SELECT MAX(ShiftID) FROM dbo.TblUserShift), 0), " &
        "ISNULL((SELECT MAX(MemberID) FROM dbo.TblUserShiftMember), 0)'); END"

    Public Const WorkOrderCreateKind As String = "workorder.create"
    Public Const WorkOrderUpdateKind As String = "workorder.update"
    Public Const WorkOrderDeleteKind As String = "workorder.delete"

    Private Shared ReadOnly WorkOrderTables As String() = New String() {"TblGarmetraAmal", "TblGarmetraAmalAndTree"}

    Public Const OrderPriceKind As String = "order.price"
    Public Const PayrollRunKind As String = "payroll.run"
    Public Const AssetMovementKind As String = "asset.movement"
    Public Const AssetSaleKind As String = "asset.sale"

    ''' <summary>
    ''' Owned documents: payroll runs as family R and fixed-asset movements as family V. Movements
    ''' have no wait column, and their Content lists the columns that are captured.
    ''' </summary>
    Private Shared ReadOnly OwnedSpecs As OwnedSpec() = New OwnedSpec() {New OwnedSpec With {.Table = "TblPayrollRun", .Family = "R", .Key = "PayrollRunID", .MarkKey = 20, .WaitColumn = "DocumentWait", .Content = New String() {"Del", "DocumentWait", "RunStatus", "RunNo", "PeriodStart", "PeriodEnd", "PayrollGroup", "QaidID", "TotalFinalNet"}}, New OwnedSpec With {.Table = "TblFixedAssetMovement", .Family = "V", .Key = "MovementID", .MarkKey = 21, .WaitColumn = Nothing, .Content = New String() {"Del", "FixedAssetID", "MovementType", "MovementDate", "CostAmount", "AccumDepRelease", "BookValueAmount", "ProceedsAmount", "QaidID"}}}

    Friend Shared ReadOnly AssetFiguresSql$ = "SELECT ISNULL(SUM(CASE WHEN MovementType IN ('AcquireDirect','AcquireFromInventory','Addition','ComponentAddition','ReplacementIn') THEN CostAmount ELSE 0 END),0) Capitalized, " &
        "ISNULL(SUM(CASE WHEN MovementType IN ('ReplacementOut','PartialDisposal','FullDisposal','TransferToInventory','DirectSale') THEN CostAmount ELSE 0 END),0) Disposed, " &
        "ISNULL(SUM(CASE WHEN MovementType IN ('ReplacementOut','PartialDisposal','FullDisposal','TransferToInventory','DirectSale') THEN AccumDepRelease ELSE 0 END),0) Released, " &
        "(SELECT ISNULL(SUM(DepAmount),0) FROM dbo.TblFixedAssetDepLine WHERE FixedAssetID = @a AND ISNULL(Del,0) <> 1) Dep " &
        "FROM dbo.TblFixedAssetMovement WHERE FixedAssetID = @a AND ISNULL(Del,0) <> 1 AND MovementID < @before"

    ''' <summary>
    ''' Runs after the field initializers, so KindSince already exists when the shift kinds are
    ''' added.
    ''' </summary>
    Shared Sub New()
        KindSince(ShiftJoinKind) = "24.2.7.918"
        KindSince(ShiftCloseKind) = "24.2.7.918"
    End Sub

    ''' <summary>
    ''' Installs shift capture only when both shift tables exist; otherwise it does nothing. It
    ''' creates the mark table first. Existing triggers are dropped before being recreated because
    ''' CREATE TRIGGER fails when the name is already taken. Every statement runs inside the
    ''' caller's transaction.
    ''' </summary>
    Private Shared Sub EnsureShiftCapture(connection As SqlConnection, transaction As SqlTransaction)
        If TableExists(connection, transaction, "TblUserShift") AndAlso TableExists(connection, transaction, "TblUserShiftMember") Then
            Exec(connection, transaction, CreateShiftMarkTableSql)
            For Each table As String In ShiftTables
                Exec(connection, transaction, "IF OBJECT_ID(N'dbo." & TriggerPrefix & table & "', N'TR') IS NOT NULL DROP TRIGGER dbo." & TriggerPrefix & table & ";")
            Next
            Exec(connection, transaction, ShiftTriggerSql())
            Exec(connection, transaction, MemberTriggerSql())
        End If
    End Sub

    ''' <summary>
    ''' Drops both triggers, then the mark table, outside any transaction. The drops are guarded
    ''' with OBJECT_ID, so missing objects cause no error.
    ''' </summary>
    Private Shared Sub RemoveShiftCapture(connection As SqlConnection)
        For Each table As String In ShiftTables
            Exec(connection, Nothing, "IF OBJECT_ID(N'dbo." & TriggerPrefix & table & "', N'TR') IS NOT NULL DROP TRIGGER dbo." & TriggerPrefix & table & ";")
        Next
        Exec(connection, Nothing, "IF OBJECT_ID(N'dbo.TblSilaBranchShiftMark', N'U') IS NOT NULL DROP TABLE dbo.TblSilaBranchShiftMark;")
    End Sub

    ''' <summary>
    ''' Builds a THROW statement with error number 50741 and state 1. Single quotes are doubled so
    ''' the text stays a valid N'' literal: can't becomes N'can''t'.
    ''' </summary>
    Private Shared Function Throw50741(line As String) As String
        Return "THROW " & (50741).ToString(Inv) & ", N'" & line.Replace("'", "''") & "', 1;"
    End Function

    ''' <summary>
    ''' Trigger body for TblUserShift. It exits early unless TblSilaBranchServer and the mark table
    ''' both exist and the mark row is present. It throws, rolling back the statement, when a closed
    ''' shift whose family C outbox row is Frozen would be reopened or deleted. Pure inserts and
    ''' deletes above the shift mark go to family S with ReadyUtc set. Updates do not reach S,
    ''' because their IDs are present in both inserted and deleted.
    ''' </summary>
    Friend Shared Function ShiftTriggerSql() As String
        Dim outbox As String = "dbo.TblSilaBranchOutbox"
        Dim sql As New StringBuilder()
        sql.Append("CREATE TRIGGER ").Append("dbo.").Append(TriggerPrefix).Append("TblUserShift ON dbo.TblUserShift AFTER INSERT, UPDATE, DELETE AS").Append(vbLf)
        sql.Append("BEGIN").Append(vbLf)
        sql.Append("  SET NOCOUNT ON;").Append(vbLf)
        sql.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchServer").Append("', N'U') IS NULL OR OBJECT_ID(N'dbo.").Append(ShiftMarkTable).Append("', N'U') IS NULL RETURN;").Append(vbLf)
        sql.Append("  DECLARE @w bigint = (SELECT TOP(1) ShiftMark FROM dbo.").Append(ShiftMarkTable).Append(" WHERE Id = 1);").Append(vbLf)
        sql.Append("  IF @w IS NULL RETURN;").Append(vbLf)
        ' "Closed" means ShiftStatus is non-zero. The check fires when the old row was closed and
        ' the new row is missing or back at status 0.
        sql.Append("  IF EXISTS (SELECT 1 FROM deleted d JOIN ").Append(outbox).Append(" x ON x.Family = '").Append("C").Append("' AND x.KeyId = d.ShiftID AND x.Frozen = 1").Append(vbLf)
        sql.Append("             LEFT JOIN inserted i ON i.ShiftID = d.ShiftID WHERE ISNULL(d.ShiftStatus, 0) <> 0 AND (i.ShiftID IS NULL OR ISNULL(i.ShiftStatus, 0) = 0))").Append(vbLf)
        sql.Append("    ").Append(Throw50741(AnsweredLine)).Append(vbLf)
        ' Each queue step bumps ChangeNo on existing rows before inserting missing ones. Together
        ' with NOT EXISTS, this means each key ends up with one row.
        sql.Append("  DECLARE @s TABLE (K bigint NOT NULL PRIMARY KEY);").Append(vbLf)
        sql.Append("  INSERT @s (K) SELECT i.ShiftID FROM inserted i WHERE i.ShiftID > @w AND NOT EXISTS (SELECT 1 FROM deleted d WHERE d.ShiftID = i.ShiftID)").Append(vbLf)
        sql.Append("    UNION SELECT d.ShiftID FROM deleted d WHERE d.ShiftID > @w AND NOT EXISTS (SELECT 1 FROM inserted i WHERE i.ShiftID = d.ShiftID);").Append(vbLf)
        sql.Append("  UPDATE x SET ChangeNo = x.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM ").Append(outbox).Append(" x JOIN @s k ON x.Family = '").Append("S").Append("' AND x.KeyId = k.K;").Append(vbLf)
        sql.Append("  INSERT ").Append(outbox).Append(" (Family, KeyId, ReadyUtc) SELECT '").Append("S").Append("', k.K, SYSUTCDATETIME() FROM @s k").Append(vbLf)
        sql.Append("    WHERE NOT EXISTS (SELECT 1 FROM ").Append(outbox).Append(" x WHERE x.Family = '").Append("S").Append("' AND x.KeyId = k.K);").Append(vbLf)
        ' Status changes only. Closed is 1 when the new status is non-zero. Reopening, or deleting
        ' a closed shift, gives 0. This set takes no mark filter.
        sql.Append("  DECLARE @c TABLE (K bigint NOT NULL PRIMARY KEY, Closed bit NOT NULL);").Append(vbLf)
        sql.Append("  INSERT @c (K, Closed) SELECT i.ShiftID, CASE WHEN ISNULL(i.ShiftStatus, 0) <> 0 THEN 1 ELSE 0 END FROM inserted i JOIN deleted d ON d.ShiftID = i.ShiftID").Append(vbLf)
        sql.Append("    WHERE ISNULL(i.ShiftStatus, 0) <> ISNULL(d.ShiftStatus, 0)").Append(vbLf)
        sql.Append("    UNION SELECT d.ShiftID, 0 FROM deleted d WHERE ISNULL(d.ShiftStatus, 0) <> 0 AND NOT EXISTS (SELECT 1 FROM inserted i WHERE i.ShiftID = d.ShiftID);").Append(vbLf)
        ' CASE without ELSE leaves ReadyUtc NULL on reopen. Example: shift 7 going 0→1 is queued
        ' as C with ReadyUtc set now; going back 1→0 bumps ChangeNo and clears ReadyUtc, unless
        ' the row is Frozen, in which case the trigger throws first.
        sql.Append("  UPDATE x SET ChangeNo = x.ChangeNo + 1, LastUtc = SYSUTCDATETIME(), ReadyUtc = CASE WHEN k.Closed = 1 THEN SYSUTCDATETIME() END FROM ").Append(outbox).Append(" x").Append(vbLf)
        sql.Append("    JOIN @c k ON x.Family = '").Append("C").Append("' AND x.KeyId = k.K;").Append(vbLf)
        sql.Append("  INSERT ").Append(outbox).Append(" (Family, KeyId, ReadyUtc) SELECT '").Append("C").Append("', k.K, CASE WHEN k.Closed = 1 THEN SYSUTCDATETIME() END FROM @c k").Append(vbLf)
        sql.Append("    WHERE NOT EXISTS (SELECT 1 FROM ").Append(outbox).Append(" x WHERE x.Family = '").Append("C").Append("' AND x.KeyId = k.K);").Append(vbLf)
        sql.Append("END")
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Trigger body for TblUserShiftMember, covering inserts and deletes only. It reads both marks
    ''' and queues member IDs above the member mark as family M, ready immediately.
    ''' </summary>
    Friend Shared Function MemberTriggerSql() As String
        Dim outbox As String = "dbo.TblSilaBranchOutbox"
        ' Template filled with alias m or d. It skips a member whose shift is above the shift mark
        ' and whose UserNo equals that shift's user. Using -1 versus -2 as the NULL fallbacks
        ' stops two NULL user numbers from ever matching.
        Dim notOwnShift As String = " AND NOT EXISTS (SELECT 1 FROM dbo.TblUserShift s WHERE s.ShiftID = {0}.ShiftID AND s.ShiftID > @sw AND ISNULL(s.UserNo, -1) = ISNULL({0}.UserNo, -2))"
        Dim sql As New StringBuilder()
        sql.Append("CREATE TRIGGER ").Append("dbo.").Append(TriggerPrefix).Append("TblUserShiftMember ON dbo.TblUserShiftMember AFTER INSERT, DELETE AS").Append(vbLf)
        sql.Append("BEGIN").Append(vbLf)
        sql.Append("  SET NOCOUNT ON;").Append(vbLf)
        sql.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchServer").Append("', N'U') IS NULL OR OBJECT_ID(N'dbo.").Append(ShiftMarkTable).Append("', N'U') IS NULL RETURN;").Append(vbLf)
        sql.Append("  DECLARE @w bigint, @sw bigint;").Append(vbLf)
        sql.Append("  SELECT TOP(1) @w = MemberMark, @sw = ShiftMark FROM dbo.").Append(ShiftMarkTable).Append(" WHERE Id = 1;").Append(vbLf)
        sql.Append("  IF @w IS NULL RETURN;").Append(vbLf)
        sql.Append("  DECLARE @k TABLE (K bigint NOT NULL PRIMARY KEY);").Append(vbLf)
        sql.Append("  INSERT @k (K) SELECT m.MemberID FROM inserted m WHERE m.MemberID > @w").Append(String.Format(Inv, notOwnShift, "m")).Append(vbLf)
        sql.Append("    UNION SELECT d.MemberID FROM deleted d WHERE d.MemberID > @w").Append(String.Format(Inv, notOwnShift, "d")).Append(";").Append(vbLf)
        sql.Append("  UPDATE x SET ChangeNo = x.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM ").Append(outbox).Append(" x JOIN @k k ON x.Family = '").Append("M").Append("' AND x.KeyId = k.K;").Append(vbLf)
        sql.Append("  INSERT ").Append(outbox).Append(" (Family, KeyId, ReadyUtc) SELECT '").Append("M").Append("', k.K, SYSUTCDATETIME() FROM @k k").Append(vbLf)
        sql.Append("    WHERE NOT EXISTS (SELECT 1 FROM ").Append(outbox).Append(" x WHERE x.Family = '").Append("M").Append("' AND x.KeyId = k.K);").Append(vbLf)
        sql.Append("END")
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns empty text when the shift tables are missing, so a caller can always append the
    ''' result. Otherwise it returns three UNION ALL branches, for families S, C and M, limited to
    ''' outbox rows in State 3. Their column list has to match the SELECT it is appended to.
    ''' </summary>
    Private Shared Function ShiftHeldUnionSql(connection As SqlConnection) As String
        If Not TableExists(connection, Nothing, "TblUserShift") OrElse Not TableExists(connection, Nothing, "TblUserShiftMember") Then Return String.Empty
        Dim held$ = " WHERE o.State = " & (3).ToString(Inv)
        Const joinLabel$ = "الدخول في وردية"
        Const closeLabel$ = "إقفال وردية"
        Const openLabel$ = "فتح وردية"
        ' The sixth column is 1 only when a Seq has been assigned and SendState is something other
        ' than 'pending'.
        Dim prefix$ = " UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), ISNULL(o.SendState,''), ISNULL(o.Seq,0), " & "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END,"
        ' The shift number falls back to the ShiftID text when ShiftNo is blank after trimming.
        ' The date is OpenDate for S, CloseDate for C and JoinDate for M.
        Return prefix & " N'" & openLabel & "', ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(s.ShiftNo, N''))), N''), CONVERT(nvarchar(60), s.ShiftID)), s.OpenDate, 0, 0, s.ShiftID " & "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblUserShift s ON o.Family = 'S' AND s.ShiftID = o.KeyId" & held & prefix & " N'" & closeLabel & "', ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(s.ShiftNo, N''))), N''), CONVERT(nvarchar(60), s.ShiftID)), s.CloseDate, 0, 0, s.ShiftID " & "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblUserShift s ON o.Family = 'C' AND s.ShiftID = o.KeyId" & held & prefix & " N'" & joinLabel & "', ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(s.ShiftNo, N''))), N''), CONVERT(nvarchar(60), s.ShiftID)), m.JoinDate, 0, 0, m.ShiftID " & "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblUserShiftMember m ON o.Family = 'M' AND m.MemberID = o.KeyId " & "JOIN dbo.TblUserShift s ON s.ShiftID = m.ShiftID" & held
    End Function

    ''' <summary>
    ''' The moment a shift action happened: the stored day with the stored time of day added when there is one.
    ''' A row without a day takes today's date.
    ''' </summary>
    Friend Shared Function ShiftMomentText(day As Object, time As Object) As String
        ' The day's time part is dropped. A missing day gives today at midnight, local time.
        Dim moment As DateTime = If(day Is Nothing OrElse IsDBNull(day), DateTime.Today, Convert.ToDateTime(day, Inv).Date)
        ' Only a TimeSpan value is added; a time of any other type is ignored. Example: a time of
        ' 08:30 makes the output end in T08:30:00, with no zone suffix.
        If time IsNot Nothing AndAlso Not IsDBNull(time) AndAlso TypeOf time Is TimeSpan Then
            moment = moment.Add(DirectCast(time, TimeSpan))
        End If
        Return moment.ToString("yyyy-MM-dd'T'HH:mm:ss", Inv)
    End Function

    Private Shared Function ShiftOfflineBlock(ref As String, device As String, stamp As DateTime, localDate As String) As JObject
        Dim block As New JObject()
        block("ref") = ref
        block("device") = device
        ' ToUniversalTime treats an Unspecified stamp as local time before the Z-suffixed text is
        ' written.
        block("captured_utc") = stamp.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", Inv)
        ' local_date is omitted entirely when it is empty rather than written as an empty value.
        If Not String.IsNullOrEmpty(localDate) Then
            block("local_date") = localDate
        End If
        Return block
    End Function

    Friend Shared Function WithShift(payload As String, shiftRef As String, shiftId As Long) As String
        ' AndAlso binds tighter than OrElse, so the payload comes back unchanged when it is
        ' Nothing, or when there is no shift ref and the id is not positive.
        If payload Is Nothing OrElse String.IsNullOrEmpty(shiftRef) AndAlso shiftId <= 0 Then Return payload
        Dim root As JObject
        ' DateParseHandling.None keeps date-like strings as raw text, so writing the JSON back
        ' does not reformat them. Nesting deeper than 16 levels makes the reader throw.
        Using reader As New JsonTextReader(New StringReader(payload)) With {.DateParseHandling = DateParseHandling.None, .MaxDepth = 16}
            root = JObject.Load(reader)
        End Using
        Dim offline As JObject = TryCast(root("offline"), JObject)
        ' Without an offline object the original text is returned untouched. Only a changed
        ' payload is re-serialized.
        If offline Is Nothing Then Return payload
        ' shift_ref wins over shift_id; only one of the two is written.
        If Not String.IsNullOrEmpty(shiftRef) Then
            offline("shift_ref") = shiftRef
        Else
            offline("shift_id") = shiftId
        End If
        Return VelratoOfflineCanonicalJson.Write(root)
    End Function

End Class
