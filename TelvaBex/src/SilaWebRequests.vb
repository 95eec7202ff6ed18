' Gathers the constants and per-thread fields shared by the SilaWebRequests partial class:
' rejection codes returned as request results, request kind strings, batch service names,
' permission keys, import bounds, compile-time feature switches, Arabic text shown to users, and
' SQL batches. Kind constants feed BatchApproveServiceKind, which turns a request kind into the
' batch service that approves it, and several service names equal kinds. The SQL texts test new
' columns and tables with COL_LENGTH or OBJECT_ID and run the dependent query through
' sp_executesql, so a database with an older schema still compiles the batch and simply gets no
' result set. SyncApprovals embeds its own copy of the shift and memo approval queries, so editing
' DesktopShiftApprovalSql or CountMemoApprovalSql does not change what it runs. The ThreadStatic
' fields hold state for the desktop request running on the current thread and are seen only there.
Partial Public NotInheritable Class SilaWebRequests
    ''' <summary>
    ''' Codes are compared as literal text; StockWaitersSql matches ResultCode against
    ''' WEB_INSUFFICIENT_STOCK, so a code used that way must keep its exact spelling.
    ''' </summary>
    Friend Const ClassifyArchivedCode As String = "WEB_CLASSIFY_ARCHIVED"
    Friend Const ClassifyBusyCode As String = "WEB_CLASSIFY_BUSY"
    Friend Const ClassifyFailedCode As String = "WEB_CLASSIFY_FAILED"
    ''' <summary>
    ''' As a Public Const, the value 3 is copied into each compiled caller, so code in another
    ''' assembly keeps the old number until it is rebuilt.
    ''' </summary>
    Public Const MaxTechnicalAttempts As Integer = 3
    ''' <summary>
    ''' Lists up to 200 stock-count submissions awaiting approval whose memo has left Draft or
    ''' was deleted, oldest first. MemoCancelled is 0 only for an Approved memo that is not
    ''' deleted. A NULL status reads as Draft, so such memos are listed only when deleted. The
    ''' dynamic SQL lets the batch compile where TblItemJardMemo is absent; in that case no
    ''' result set is returned.
    ''' </summary>
    Private Const CountMemoApprovalSql = _
";IF OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NOT NULL " & _
"EXEC sys.sp_executesql N'SELECT TOP(200) r.RequestID,r.Kind,ISNULL(r.SheetID,0) SheetID,ISNULL(r.DocumentID,0) DocumentID," & _
"CONVERT(int,CASE WHEN ISNULL(m.Del,0)=1 OR ISNULL(m.SessionStatus,N''Draft'')<>N''Approved'' THEN 1 ELSE 0 END) MemoCancelled " & _
"FROM sila_web.Request r JOIN dbo.TblItemJardMemo m ON m.JardSessionID=r.DocumentID AND m.SheetID=r.SheetID " & _
"WHERE r.State=''awaiting_approval'' AND r.Kind=''stock.count.submit'' AND ISNULL(r.DocumentID,0)>0 " & _
"AND (ISNULL(m.Del,0)=1 OR ISNULL(m.SessionStatus,N''Draft'')<>N''Draft'') ORDER BY r.ReceivedUtc'"
    ''' <summary>
    ''' BatchApproveServiceKind returns this for "stock.count.submit", the same kind whose memo
    ''' outcome SyncApprovals resolves to done or cancelled.
    ''' </summary>
    Friend Const BatchCountService As String = "count.approve"
    ''' <summary>
    ''' This value is both a Case label and the returned service in BatchApproveServiceKind, so
    ''' editing it changes which request kind is matched as well as the service name; "shift.open"
    ''' stays unmapped either way.
    ''' </summary>
    Friend Const BatchShiftService As String = "shift.close"
    Friend Const BatchShiftWaitingCode As String = "WEB_SHIFT_CLOSE_WAITING"
    ''' <summary>
    ''' ThreadStatic gives each thread its own copy, starting at False. A value left set stays
    ''' on that thread for later work it runs, and code resumed on another thread does not see
    ''' it.
    ''' </summary>
    <ThreadStatic> Private Shared batchApproveActive As Boolean
    Friend Const BatchCountRejectedCode As String = "WEB_COUNT_REJECTED"
    ''' <summary>
    ''' Permission keys are whole strings: this one and CountCreateKey share the inventory.countmemo
    ''' prefix, while JardCreateKey is inventory.count.create, a different key.
    ''' </summary>
    Private Const CountApproveKey As String = "inventory.countmemo.approve"
    Friend Const DesktopApproveOrderCode As String = "WEB_DESKTOP_APPROVE_ORDER"
    Friend Const DesktopApproveRightCode As String = "WEB_DESKTOP_APPROVE_RIGHT"
    Private Const StockWaitersPerArrival As Integer = 20
    Private Const StockWaitersSql As String = _
"IF COL_LENGTH(N'sila_web.Request',N'ResultJson') IS NOT NULL AND COL_LENGTH(N'sila_web.Request',N'Origin') IS NOT NULL " & _
"EXEC sys.sp_executesql N'SELECT TOP(@n) r.* FROM sila_web.Request r WHERE r.State=''awaiting_approval'' AND r.Origin=''desktop'' " & _
"AND r.OfflineDevice=@dev AND r.RequestID<>@id " & _
"AND r.Kind IN(''sale.invoice'',''purchase.return'',''stock.issue'',''stock.transfer'') " & _
"AND r.ResultCode=''WEB_INSUFFICIENT_STOCK'' " & _
"AND r.Payload LIKE N''%""approve"":true%'' " & _
"AND EXISTS(SELECT 1 FROM dbo.TblFatora a WHERE a.FatoraID=@d AND a.DocumentType=@s " & _
"AND ISNULL(a.DocumentWait,0)=0 AND ISNULL(a.Del,0)<>1) " & _
"AND EXISTS(SELECT 1 FROM dbo.TblFatora w WHERE w.FatoraID=ISNULL(r.DocumentID,0) " & _
"AND w.DocumentType=ISNULL(r.SheetID,0) AND ISNULL(w.DocumentWait,0)=1 AND ISNULL(w.Del,0)<>1) " & _
"AND EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka wh " & _
"JOIN dbo.TblFatoraHaraka ah ON ah.ItemID=wh.ItemID AND ah.StoreID=wh.StoreID " & _
"WHERE wh.FatoraID=ISNULL(r.DocumentID,0) AND wh.DocumentType=ISNULL(r.SheetID,0) " & _
"AND ISNULL(wh.KmiaPay,0)>0 AND ah.FatoraID=@d AND ah.DocumentType=@s AND ISNULL(ah.KmiaShra,0)>0) " & _
"ORDER BY r.CapturedUtc,r.ReceivedUtc',N'@n int,@dev varchar(3),@id uniqueidentifier,@d bigint,@s bigint'," & _
"@n=@n,@dev=@dev,@id=@id,@d=@d,@s=@s"
    ''' <summary>
    ''' The Allow switches are Const, so any If on them is fixed when compiled; turning a feature
    ''' off means changing the value and rebuilding.
    ''' </summary>
    Private Const AllowWebHotel As Boolean = True
    ''' <summary>
    ''' Prices are for the requested unit: a per-base-unit price times u.UnitKmia. The base
    ''' price is the latest posted incoming purchase line in the same currency, divided by that
    ''' line's unit factor (a factor of 0 counts as 1). If there is none, or it is 0, ItemCost
    ''' divided by CurrSarf is used instead. Example: CurrSar 120 at factor 12 gives 10.000, so
    ''' a factor-6 unit costs 60.000. With no purchase, ItemCost 50 and CurrSarf 2.5 give
    ''' 120.000. A CurrSarf of 0 yields NULL, and a missing item, unit or currency yields no
    ''' row. Documents with NULL DocumentWait or Del fail the &lt;&gt;1 tests and are never
    ''' used.
    ''' </summary>
    Friend Const DefaultPriceSql As String = _
"SELECT CONVERT(decimal(18,3),ROUND(ISNULL(NULLIF(lp.LastPrice,0),i.ItemCost/NULLIF(cu.CurrSarf,0))*u.UnitKmia,3)) PurchasePrice," & _
"CONVERT(decimal(18,3),ROUND(ISNULL(i.ItemCost,0)/NULLIF(cu.CurrSarf,0)*u.UnitKmia,3)) CostPrice," & _
"CONVERT(decimal(28,6),ROUND(ISNULL(NULLIF(lp.LastPrice,0),i.ItemCost/NULLIF(cu.CurrSarf,0))*u.UnitKmia,6)) PurchasePrice6 " & _
"FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID " & _
"JOIN dbo.TblCurrency cu ON cu.CurrID=@c " & _
"OUTER APPLY(SELECT TOP(1) ROUND(a.CurrSar/ISNULL(NULLIF(a.UnitKmia,0),1),3) LastPrice FROM dbo.TblFatoraHaraka a " & _
"JOIN dbo.TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType " & _
"JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID " & _
"WHERE a.ItemID=i.ItemID AND a.CurrID=cu.CurrID AND s.DocumentType IN(2,6,14) " & _
"AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 " & _
"AND b.DocumentWait<>1 AND b.Del<>1 ORDER BY b.DocumentDate DESC,a.IDNumber DESC) lp " & _
"WHERE i.ItemID=@i AND u.UnitID=@u"
    ''' <summary>
    ''' This fragment needs the document aliased as b. OUTER APPLY keeps every document, and
    ''' dr.CapturedUtc is NULL when no desktop request with a capture time matches.
    ''' </summary>
    Friend Const DesktopCaptureApplySql As String = _
"OUTER APPLY(SELECT TOP(1) r.CapturedUtc FROM sila_web.Request r WHERE r.Origin='desktop' " & _
"AND r.SheetID=b.DocumentType AND r.DocumentID=b.FatoraID AND r.CapturedUtc IS NOT NULL) dr "
    Friend Const DesktopCaptureBeforeSql As String = _
"1=CASE WHEN dr.CapturedUtc IS NOT NULL THEN CASE WHEN dr.CapturedUtc<@cap THEN 1 ELSE 0 END " & _
"WHEN b.SaveDate IS NULL THEN 1 WHEN DATEADD(minute,-DATEDIFF(minute,SYSUTCDATETIME(),SYSDATETIME()),CAST(b.SaveDate AS datetime)+CAST(ISNULL(b.SaveTime,CAST('00:00' AS time)) AS datetime))<@cap THEN 1 ELSE 0 END "
    Friend Const InvoiceHeaderV2Schema As String = "invoice.header.v2"
    Private Const AllowWebCardPayment As Boolean = True
    Friend Const OfflineDependencyCode As String = "WEB_OFFLINE_DEPENDENCY"
    ''' <summary>
    ''' Permission keys like this one are plain strings handed to checks such as WebUser.CanContext,
    ''' which passes its key unchanged to SilaPermissionEvaluator.EvaluateFor.
    ''' </summary>
    Private Const AccountTxnKey As String = "accounting.accounttransactions.access"
    Private Const AllowWebPurchasePosting As Boolean = True
    Private Const AllowWebExpenseBookPosting As Boolean = True
    Private Const AllowWebDesktopOriginLifecycle As Boolean = True
    Private Const AllowWebMarbleLifecycle As Boolean = True
    Private Const AllowWebManufacturingLifecycle As Boolean = True
    Private Const LockFamilyInvoice As String = "invoice"
    Private Const LockFamilyReceipt As String = "receipt"
    ''' <summary>
    ''' FinancialTxnKind is an Integer, unlike the text kinds such as "financialtxn.entry" that
    ''' BatchApproveServiceKind routes to "financialtxn.approve".
    ''' </summary>
    Private Const FinancialTxnKind As Integer = 25
    Friend Const FinancialTxnBusyCode As String = "WEB_FINANCIALTXN_BUSY"
    Private Const CountCreateKey As String = "inventory.countmemo.create"
    Private Const ChartPermission As String = "accounting.accounts.access"
    Private Const AllowWebShiftDifference As Boolean = True
    ''' <summary>
    ''' Returns one row: 1 when any shift column, table, index or web object is missing,
    ''' otherwise 0. TblKhedma and TblAlamalyat are checked only if those tables exist. Any new
    ''' shift schema element needs its own line here, or a database lacking it reads as current.
    ''' The last test needs v1_core_shift_accounts to be an inline table-valued function ('IF').
    ''' </summary>
    Private Const ShiftSchemaCheckSql As String = _
     "DECLARE @NeedsUpdate int = 0" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUser', 'IsShiftEmployee') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblFatora', 'ShiftID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblEsal', 'ShiftID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblQaidNo', 'ShiftID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblTree', 'ShiftSettlementTreeID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblFatora_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblFatora')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblEsal_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblEsal')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblQaidNo_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblQaidNo')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF OBJECT_ID(N'dbo.TblKhedma', N'U') IS NOT NULL AND COL_LENGTH('dbo.TblKhedma','ShiftID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF OBJECT_ID(N'dbo.TblAlamalyat', N'U') IS NOT NULL AND COL_LENGTH('dbo.TblAlamalyat','ShiftID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF OBJECT_ID(N'dbo.TblKhedma', N'U') IS NOT NULL AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblKhedma_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblKhedma')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF OBJECT_ID(N'dbo.TblAlamalyat', N'U') IS NOT NULL AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblAlamalyat_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblAlamalyat')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblSecurity', 'BarShiftOpen') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblSecurity', 'BarShiftClose') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblSecurity', 'BarShiftArchive') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblSecurity', 'BarShiftAnalysis') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblSecurity', 'BarShiftUsers') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblSecurity', 'BarShiftJoin') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblSecurity', 'BarShiftUnlock') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF OBJECT_ID(N'dbo.TblUserShift', 'U') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'ShiftNo') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'OpeningBank') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'ExpectedBeforeSettlement') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'ActualBeforeSettlement') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'DifferenceBeforeSettlement') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'SettlementDelivered') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'SettlementReceived') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'CardKhazenaID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'CardKhazenaName') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'CashActualBeforeSettlement') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'CashRemainingAfterSettlement') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'CashDifferenceBeforeSettlement') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'BankExpectedBeforeSettlement') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'BankActualBeforeSettlement') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'BankRemainingAfterSettlement') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'BankDifferenceBeforeSettlement') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'CashSettlementQaidID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShift', 'BankSettlementQaidID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF OBJECT_ID(N'dbo.TblUserShiftMember', 'U') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShiftMember', 'KhazenaID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShiftMember', 'KhazenaName') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShiftMember', 'CardKhazenaID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShiftMember', 'CardKhazenaName') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShiftMember', 'OpeningCash') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShiftMember', 'OpeningBank') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF OBJECT_ID(N'dbo.TblUserShiftAccountClose', 'U') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShiftAccountClose', 'SettlementTreeID') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF COL_LENGTH('dbo.TblUserShiftAccountClose', 'SettlementTreeName') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShiftMember_UserOpen' AND object_id = OBJECT_ID(N'dbo.TblUserShiftMember')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShiftMember_ShiftUser' AND object_id = OBJECT_ID(N'dbo.TblUserShiftMember')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShiftAccountClose_ShiftTree' AND object_id = OBJECT_ID(N'dbo.TblUserShiftAccountClose')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShiftAccountClose_ShiftStatus' AND object_id = OBJECT_ID(N'dbo.TblUserShiftAccountClose')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShift_UserOpen' AND object_id = OBJECT_ID(N'dbo.TblUserShift')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShift_ShiftNo' AND object_id = OBJECT_ID(N'dbo.TblUserShift')) SET @NeedsUpdate = 1" & vbCrLf & _
     "IF OBJECT_ID(N'sila_web.ShiftAction', 'U') IS NULL OR OBJECT_ID(N'sila_web.v1_core_shift_accounts', 'IF') IS NULL SET @NeedsUpdate = 1" & vbCrLf & _
     "SELECT @NeedsUpdate"
    ''' <summary>
    ''' These are Shared, not ThreadStatic, so an assignment is seen by every thread. Both are
    ''' Nothing until set.
    ''' </summary>
    Friend Shared SmsSendOverride As Func(Of VelratoSmsDebtRow, VelratoSmsSendResult)
    Friend Shared WhatsAppEntitlementOverride As Func(Of Boolean)
    Private Const AllowWebCurrencyDocuments As Boolean = True

    Private Const AttachmentLicense As String = "الأرشيف الالكتروني"
    Private Const AttachmentAccountType As Long = 7777777L
    Private Const AttachmentItemType As Long = 88888888L
    Private Const AttachmentItemSource As String = "item"

    ' Bound attached-data import batches before base64 decoding and cell scanning.
    Private Const ImportMaxBase64Chars As Integer = 1000000
    ''' <summary>
    ''' At most 2,000 × 100 = 200,000 cells of up to 4,000 characters each are allowed. The
    ''' 1,000,000-character base64 bound decodes to at most 750,000 bytes.
    ''' </summary>
    Private Const ImportMaxSheetRows As Integer = 2000
    Private Const ImportMaxColumns As Integer = 100
    ' Cards stay below the server JSON-response proof budget; documents stay numerous but line-bounded.
    Private Const ImportMaxCardRows As Integer = 2000
    ''' <summary>
    ''' Sent to clients as max_lines.
    ''' </summary>
    Private Const ImportMaxDocumentRows As Integer = 200

    ' Lifecycle-blocking rejections keyed on Request.Origin.
    Friend Const DesktopOrigin As String = "desktop"
    ''' <summary>
    ''' Desktop lifecycle codes start with WEB_DESKTOP_, the same prefix as the branch document and
    ''' reservation codes further down, so the prefix alone does not tell these groups apart.
    ''' </summary>
    Friend Const DesktopDisabledCode As String = "WEB_DESKTOP_DISABLED"
    Friend Const DesktopDeviceInvalidCode As String = "WEB_DESKTOP_DEVICE_INVALID"
    Friend Const DesktopDeviceStoppedCode As String = "WEB_DESKTOP_DEVICE_STOPPED"
    Friend Const DesktopSealInvalidCode As String = "WEB_DESKTOP_SEAL_INVALID"
    Friend Const DesktopVoidAfterPostCode As String = "WEB_DESKTOP_VOID_AFTER_POST"
    Friend Const DesktopVoidTargetMissingCode As String = "WEB_DESKTOP_VOID_TARGET_MISSING"
    Friend Const DesktopVoidedCode As String = "WEB_DESKTOP_VOIDED"
    ''' <summary>
    ''' None of the three desktop.* kinds has a Case in BatchApproveServiceKind, so each maps to ""
    ''' and gets no batch service.
    ''' </summary>
    Friend Const DesktopGapKind As String = "desktop.gap"
    Friend Const DesktopVoidKind As String = "desktop.void"
    Friend Const DesktopNoteKind As String = "desktop.note"
    ''' <summary>
    ''' Returns no row when settings row 1 is missing or disabled, so the two cases look the
    ''' same.
    ''' </summary>
    Private Const WebSettingsSql As String = _
"SELECT * FROM sila_web.Settings WHERE Id=1 AND Enabled=1"
    ''' <summary>
    ''' The ThreadStatic fields below are per-thread as well. Reference-typed ones, such as
    ''' desktopLaneReasons, desktopSlabDraft and desktopSlabLines, are Nothing on each thread
    ''' until assigned there.
    ''' </summary>
    <ThreadStatic>
    Private Shared desktopRequestActive As Boolean
    Friend Const DesktopNumberUsedCode As String = "WEB_DESKTOP_NUMBER_USED"
    Friend Const BookOnLoanCode As String = "WEB_BOOK_ON_LOAN"
    ''' <summary>
    ''' desktopNumber pairs with desktopNumberSheet, which starts at 0 on every thread; they are
    ''' separate fields, so one can be set without the other and a reader must check both.
    ''' </summary>
    <ThreadStatic>
    Private Shared desktopNumber As String
    <ThreadStatic>
    Private Shared desktopNumberSheet As Long
    <ThreadStatic>
    Private Shared desktopLaneReasons As List(Of SilaWebRejection)

    Friend Const DesktopFreeDocumentCode As String = "WEB_DESKTOP_FREE_DOCUMENT"
    Friend Const DesktopSameAccountCode As String = "WEB_DESKTOP_SAME_ACCOUNT"
    Friend Const DesktopNegativeLineCode As String = "WEB_DESKTOP_NEGATIVE_LINE"
    Friend Const DesktopCostCenterRightCode As String = "WEB_DESKTOP_COST_CENTER_RIGHT"
    Friend Const DesktopProjectRightCode As String = "WEB_DESKTOP_PROJECT_RIGHT"
    Friend Const DesktopBranchRightCode As String = "WEB_DESKTOP_BRANCH_RIGHT"
    Friend Const DesktopKindRightCode As String = "WEB_DESKTOP_KIND_RIGHT"
    Friend Const DesktopPostingRefusedCode As String = "WEB_DESKTOP_POSTING_REFUSED"
    Friend Const DesktopPeriodLockedCode As String = "WEB_DESKTOP_PERIOD_LOCKED"
    Friend Const DesktopDateFutureCode As String = "WEB_DESKTOP_DATE_FUTURE"
    Friend Const DesktopClockDriftCode As String = "WEB_DESKTOP_CLOCK_DRIFT"
    Friend Const DesktopUserStoppedCode As String = "WEB_DESKTOP_USER_STOPPED"
    Friend Const DesktopNoShiftCode As String = "WEB_DESKTOP_NO_SHIFT"
    Friend Const DesktopCurrencyOrderCode As String = "WEB_DESKTOP_CURRENCY_ORDER"
    ''' <summary>
    ''' 900 seconds is 15 minutes.
    ''' </summary>
    Private Const DesktopClockDriftLimitSeconds As Long = 900L
    Friend Const DesktopCountDraftCode As String = "WEB_DESKTOP_COUNT_DRAFT"
    Friend Const DesktopCountMovedCode As String = "WEB_DESKTOP_COUNT_MOVED"
    Friend Const DesktopCountNotApprovedCode As String = "WEB_DESKTOP_COUNT_NOT_APPROVED"
    Friend Const DesktopCountBookDiffersCode As String = "WEB_DESKTOP_COUNT_BOOK_DIFFERS"
    Friend Const DesktopSettlementBalanceCode As String = "WEB_DESKTOP_SETTLEMENT_BALANCE"
    Private Const DesktopCountMovedLimit As Integer = 20
    Private Const JardCreateKey As String = "inventory.count.create"
    Private Const CountApproveRightLine As String = "ليست لدى المستخدم صلاحية اعتماد مذكرة الجرد."
    Private Const CountApproveRefusedLine As String = "لم تُعتمد مذكرة الجرد. راجعها في مذكرة الجرد ثم اعتمدها."
    Private Const DesktopCountSessionAction As String = "desktop_count_session"
    Friend Const DesktopShiftAlreadyOpenCode As String = "WEB_DESKTOP_SHIFT_ALREADY_OPEN"
    Friend Const DesktopShiftCountedCode As String = "WEB_DESKTOP_SHIFT_COUNTED"
    Friend Const DesktopShiftNotOpenedCode As String = "WEB_DESKTOP_SHIFT_NOT_OPENED"
    Friend Const DesktopShiftNotCurrentCode As String = "WEB_DESKTOP_SHIFT_NOT_CURRENT"
    ''' <summary>
    ''' The constant name and its text differ (the text adds DOCS), so searching for one does not
    ''' find the other; the same holds for DesktopShiftBookCode, whose text ends in BOOK_DIFFERS.
    ''' </summary>
    Friend Const DesktopShiftMissingCode As String = "WEB_DESKTOP_SHIFT_DOCS_MISSING"
    Friend Const DesktopShiftWaitingDocsCode As String = "WEB_DESKTOP_SHIFT_DOCS_WAITING"
    Friend Const DesktopShiftLateDocsCode As String = "WEB_DESKTOP_SHIFT_LATE_DOCS"
    ''' <summary>
    ''' Lists up to 200 desktop shift.open and shift.close requests awaiting approval whose
    ''' shift has a nonzero ShiftStatus, oldest first. It returns no result set until the Origin
    ''' column and TblUserShift exist.
    ''' </summary>
    Private Const DesktopShiftApprovalSql As String = _
     "IF COL_LENGTH(N'sila_web.Request',N'Origin') IS NOT NULL AND OBJECT_ID(N'dbo.TblUserShift',N'U') IS NOT NULL " & _
     "EXEC sys.sp_executesql N'SELECT TOP(200) r.RequestID,r.Kind,ISNULL(r.SheetID,0) SheetID,ISNULL(r.DocumentID,0) DocumentID " & _
     "FROM sila_web.Request r JOIN dbo.TblUserShift s ON s.ShiftID=r.DocumentID AND ISNULL(s.ShiftStatus,0)<>0 " & _
     "WHERE r.State=''awaiting_approval'' AND r.Origin=''desktop'' AND r.Kind IN(''shift.open'',''shift.close'') " & _
     "AND ISNULL(r.DocumentID,0)>0 ORDER BY r.ReceivedUtc'"
    Private Const BatchShiftCloseNote As String = "فرق اعتُمد من مركز المزامنة"

    Friend Const DesktopInvoiceWaitingCode As String = "WEB_DESKTOP_INVOICE_WAITING"
    Friend Const DesktopInvoiceMissingCode As String = "WEB_DESKTOP_INVOICE_MISSING"
    ''' <summary>
    ''' This is a quoted list for use inside IN(...). DesktopLinkRefSql repeats these kinds
    ''' literally, so both lists must stay equal.
    ''' </summary>
    Private Const DesktopInvoiceKindsSql As String = _
"'sale.invoice','sale.return','purchase.invoice','purchase.return','sale.quotation','sale.supplyorder'," & _
"'purchase.quotation','purchase.order','stock.transfer','stock.issue','stock.receipt','stock.opening','manufacturing.create'"
    Friend Const DesktopCardChangedCode As String = "WEB_DESKTOP_CARD_CHANGED"
    Friend Const DesktopCardDeletedCode As String = "WEB_DESKTOP_CARD_DELETED"
    Friend Const DesktopCardStoppedCode As String = "WEB_DESKTOP_CARD_STOPPED"
    Friend Const DesktopCardNoRightCode As String = "WEB_DESKTOP_CARD_NO_RIGHT"
    Friend Const DesktopCardRowRefusedCode As String = "WEB_DESKTOP_CARD_ROW_REFUSED"
    ''' <summary>
    ''' BatchApproveServiceKind returns this for both CardAccountKind and CardItemKind, so account
    ''' and item card updates share one batch service.
    ''' </summary>
    Friend Const BatchCardService As String = "card.apply"
    ''' <summary>
    ''' Though Private, these kinds serve as Case labels in BatchApproveServiceKind because that
    ''' function belongs to the same class.
    ''' </summary>
    Private Const CardAccountKind As String = "account.update"
    Private Const CardItemKind As String = "item.update"
    Private Const ItemImageCaption As String = "صورة الصنف"
    ''' <summary>
    ''' 1048576 bytes is 1 MiB (1024 × 1024).
    ''' </summary>
    Private Const ItemImageMaxBytes As Integer = 1048576
    ''' <summary>
    ''' Both branch document kinds map to BatchBranchDocService in BatchApproveServiceKind.
    ''' </summary>
    Friend Const BranchDocEditKind As String = "branch.doc.edit"
    Friend Const BranchDocDeleteKind As String = "branch.doc.delete"
    ''' <summary>
    ''' These codes have no BRANCH in their text, and BranchDocLockedCode is WEB_DOCUMENT_LOCKED
    ''' without the desktop prefix, so a match on the text must use the exact values.
    ''' </summary>
    Friend Const BranchDocChangedCode As String = "WEB_DESKTOP_DOC_CHANGED"
    Friend Const BranchDocGoneCode As String = "WEB_DESKTOP_DOC_GONE"
    Friend Const BranchDocLaterCode As String = "WEB_DESKTOP_DOC_LATER"
    Friend Const BranchDocKeptCode As String = "WEB_DESKTOP_DOC_KEPT"
    Friend Const BatchBranchDocService As String = "branchdoc.apply"
    Private Const BranchDocSavePoint As String = "SilaBranchDoc"
    Friend Const BranchDocApplyFailedCode As String = "WEB_DESKTOP_APPLY_FAILED"
    Friend Const BranchDocLockedCode As String = "WEB_DOCUMENT_LOCKED"
    ''' <summary>
    ''' This kind, BatchWorkOrderDeleteService and the Case in BatchApproveServiceKind all hold
    ''' "workorder.delete", but that Case is written as a literal, so changing either constant does
    ''' not change the mapping.
    ''' </summary>
    Friend Const DesktopWorkOrderDeleteKind As String = "workorder.delete"
    Friend Const DesktopWorkOrderDeleteLabel As String = "حذف أمر عمل من الفرع"
    Friend Const WorkOrderMovesCode As String = "WEB_DESKTOP_WORK_ORDER_MOVES"
    Friend Const BatchWorkOrderDeleteService As String = "workorder.delete"
    Friend Const WorkOrderDeleteRightKey As String = "workorders.order.delete"
    ''' <summary>
    ''' "receipt.reservation" has no Case in BatchApproveServiceKind, so a reservation request maps
    ''' to "" rather than to the receipt.approve service of the other receipt kinds.
    ''' </summary>
    Friend Const ReservationKind As String = "receipt.reservation"
    Friend Const DesktopReservationMissingCode As String = "WEB_DESKTOP_RESERVATION_MISSING"
    ''' <summary>
    ''' These three notes repeat the literals that ReservationJournalLines joins with the document
    ''' number; that function does not read these constants, so a wording change has to be made in
    ''' both places for the notes to stay equal.
    ''' </summary>
    Friend Const ReservationNaqabaNote As String = "عوائد النقابة في إيصال حجز رقم: "
    Friend Const ReservationBaladyNote As String = "عوائد البلدي في إيصال حجز رقم: "
    Friend Const ReservationDriverNote As String = "مستحقات السائق في إيصال حجز رقم: "
    ''' <summary>
    ''' BatchApproveServiceKind routes this kind to "journal.post" alongside the journal and
    ''' settlement kinds.
    ''' </summary>
    Friend Const MarbleWageKind As String = "marble.dailywage"
    Friend Const MarbleWageRefusedCode As String = "WEB_MARBLE_WAGE_REFUSED"
    Friend Const DesktopShiftMismatchCode As String = "WEB_DESKTOP_SHIFT_MISMATCH"
    Friend Const DesktopShiftBookCode As String = "WEB_DESKTOP_SHIFT_BOOK_DIFFERS"
    ''' <summary>
    ''' The shift fields start as Nothing, 0 and False on each thread; desktopShiftId and
    ''' desktopShiftNoted are value types and never hold Nothing.
    ''' </summary>
    <ThreadStatic>
    Private Shared desktopShiftRef As String
    <ThreadStatic>
    Private Shared desktopShiftId As Long
    <ThreadStatic>
    Private Shared desktopShiftNoted As Boolean

    ''' <summary>
    ''' This text is a Case routing to "invoice.approve" in BatchApproveServiceKind and also appears
    ''' literally inside DesktopInvoiceKindsSql, which does not read the constant.
    ''' </summary>
    Friend Const ManufacturingCreateKind As String = "manufacturing.create"
    Friend Const DesktopDemandLinkCode As String = "WEB_DESKTOP_DEMAND_LINK"
    Friend Const DesktopWaitsExpenseCode As String = "WEB_DESKTOP_WAITS_EXPENSE"
    ''' <summary>
    ''' A per-thread flag that starts False, like batchApproveActive.
    ''' </summary>
    <ThreadStatic>
    Private Shared manufacturingLaneApprove As Boolean

    Friend Const DesktopWorkOrderChangedCode As String = "WEB_DESKTOP_WORK_ORDER_CHANGED"
    Friend Const DesktopOrderLinkCode As String = "WEB_DESKTOP_ORDER_LINK"


    ''' <summary>
    ''' Only DesktopWorkOrderCreateKind maps to this service; DesktopWorkOrderUpdateKind has no Case
    ''' in BatchApproveServiceKind and returns "".
    ''' </summary>
    Friend Const BatchWorkOrderService As String = "workorder.number"
    Friend Const DesktopWorkOrderCreateKind As String = "workorder.create"
    Friend Const DesktopWorkOrderUpdateKind As String = "workorder.update"
    ''' <summary>
    ''' Same quoted, comma-separated form as DesktopInvoiceKindsSql, ready to place inside IN(...).
    ''' </summary>
    Private Const DesktopWorkOrderKindsSql As String = _
     "'workorder.create','workorder.update'"
    ''' <summary>
    ''' All four of these kinds also appear in DesktopInvoiceKindsSql, so a request of any of them
    ''' matches both lists.
    ''' </summary>
    Private Const DesktopOrderKindsSql As String = _
     "'sale.supplyorder','purchase.order','sale.quotation','purchase.quotation'"
    ''' <summary>
    ''' Per-thread like the other desktop fields; each thread sees only the value it assigned
    ''' itself.
    ''' </summary>
    <ThreadStatic>
    Private Shared desktopWorkOrderPending As DesktopWorkOrderFields
    Friend Const DesktopPayrollEmployeePaidCode As String = "WEB_DESKTOP_PAYROLL_EMPLOYEE_PAID"
    Friend Const DesktopJournalChangedCode As String = "WEB_DESKTOP_JOURNAL_CHANGED"
    Friend Const DesktopPayrollNotPostedCode As String = "WEB_DESKTOP_PAYROLL_NOT_POSTED"
    Friend Const DesktopAssetChangedCode As String = "WEB_DESKTOP_ASSET_CHANGED"
    Private Const PayrollExpenseCaption As String = "حساب مصروف المرتبات"
    Private Const JournalBookCaption As String = "دفتر القيد"
    Friend Const DesktopTotalsDifferCode As String = "WEB_DESKTOP_TOTALS_DIFFER"
    Friend Const DesktopLinkMissingCode As String = "WEB_DESKTOP_LINK_MISSING"
    Friend Const DesktopLinkWaitingCode As String = "WEB_DESKTOP_LINK_WAITING"
    Friend Const DesktopExpensesNotWrittenCode As String = "WEB_DESKTOP_EXPENSES_NOT_WRITTEN"
    Friend Const DesktopExpensesRightCode As String = "WEB_DESKTOP_EXPENSES_RIGHT"
    Friend Const DesktopMarbleReviewCode As String = "WEB_DESKTOP_MARBLE_REVIEW"
    Friend Const DesktopSlabMissingCode As String = "WEB_DESKTOP_SLAB_MISSING"
    Friend Const DesktopSlabSoldCode As String = "WEB_DESKTOP_SLAB_SOLD"
    Friend Const DesktopSlabQuantityCode As String = "WEB_DESKTOP_SLAB_QUANTITY"
    Private Const MaxSlabRows As Integer = 5000
    <ThreadStatic>
    Private Shared desktopSlabDraft As VelratoInvoiceEntryDraft
    ''' <summary>
    ''' The HashSet decides duplicates through VelratoInvoiceEntryLineDraft's Equals and
    ''' GetHashCode, so a line added twice is kept once.
    ''' </summary>
    <ThreadStatic>
    Private Shared desktopSlabLines As HashSet(Of VelratoInvoiceEntryLineDraft)

End Class
