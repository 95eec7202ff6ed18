' Builds the alert center's list of warnings and notifications. It runs many SQL SELECT
' statements, each shaped to the same fixed column aliases, and copies their rows into one
' DataTable through ImportAlertRow and AddAlert. LoadAlerts is the entry point: under one lock it
' clears and prefills the schema-probe caches, calls each Add*Alerts method in a fixed order, then
' sorts and numbers the rows. Most queries are narrowed by sheet permissions and by owner, branch,
' store and cost-centre conditions read from the current user's row. LoadBadgeCounts reuses the
' same path with a thread-static collector that captures the SQL instead of running it, so the
' rows can be counted through COUNT(*) wrappers. Database failures are mostly swallowed, so a
' failing query drops only its own alerts.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

''' <summary>
''' All members are shared. The schema caches and the group sheet set persist between calls and are
''' rebuilt only at the start of LoadAlerts.
''' </summary>
Public Module TelvaBexAlertCenterService
    ''' <summary>
    ''' These are the two AlertKind values. AddAlert folds any kind other than the exact string
    ''' Warning into Notification, and the badge count SQL compares against the same literal.
    ''' </summary>
    Public Const AlertKindNotification As String = "Notification"
    Public Const AlertKindWarning As String = "Warning"

    ''' <summary>
    ''' Domain keys group the alerts. Each one is also written as a literal inside its queries, for
    ''' example N'Documents', and DomainName and CanShowDomain switch on the same strings. Renaming
    ''' a constant without changing the SQL text would therefore split a domain in two.
    ''' </summary>
    Private Const DomainSystem As String = "System"
    Private Const DomainDocuments As String = "Documents"
    Private Const DomainReminders As String = "Reminders"
    Private Const DomainReceivables As String = "Receivables"
    Private Const DomainPayables As String = "Payables"
    Private Const DomainDataQuality As String = "DataQuality"
    Private Const DomainInventory As String = "Inventory"
    Private Const DomainWorkOrders As String = "WorkOrders"
    Private Const DomainShifts As String = "Shifts"
    Private Const DomainRooms As String = "Rooms"
    Private Const DomainSync As String = "Sync"

    ''' <summary>
    ''' Holds the sheet IDs assigned to the current user's group, loaded lazily by
    ''' CurrentGroupSheetIds. A value of Nothing with AssignedSheetIdsLoaded False means the set has
    ''' not been read yet during this load.
    ''' </summary>
    Private AssignedSheetIds As HashSet(Of Integer)
    ''' <summary>
    ''' These are the values of the ReminderStatus column. AssignReminderStatus fills only Reminders
    ''' rows that are still blank, so snoozed, done and importer-set rows keep the status they were
    ''' given.
    ''' </summary>
    Public Const ReminderStatusNew As String = "New"
    Public Const ReminderStatusSnoozed As String = "Snoozed"
    Public Const ReminderStatusOverdue As String = "Overdue"
    Public Const ReminderStatusDone As String = "Done"

    ''' <summary>
    ''' Per-thread SQL sink. While LoadBadgeCountsFast has set it, TryAddFromSql appends each query
    ''' here instead of running it. Because it is ThreadStatic, a badge load on one thread cannot
    ''' divert a full load running on another.
    ''' </summary>
    <ThreadStatic>
    Private _badgeSqlCollector As List(Of String)
    ''' <summary>
    ''' Caches table-probe results keyed by table name, or by 'object:schema.name' for
    ''' HasSchemaObject. The keys are case-insensitive, so 'tblfatora' and 'TblFatora' share one
    ''' entry.
    ''' </summary>
    Private ReadOnly TableCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Caches column-probe results keyed as 'Table.Column', or as 'column:schema.table.column' for
    ''' HasSchemaColumn. The prefix keeps the two probe styles from colliding.
    ''' </summary>
    Private ReadOnly ColumnCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' False forces CurrentGroupSheetIds to rebuild AssignedSheetIds on its next call.
    ''' </summary>
    Private AssignedSheetIdsLoaded As Boolean = False
    ''' <summary>
    ''' Serialises LoadAlerts, so the clear-then-prefill of the shared caches and of the group sheet
    ''' set cannot interleave with a second caller's.
    ''' </summary>
    Private ReadOnly RuntimeCacheLock As New Object()
    ''' <summary>
    ''' PrefillSchemaProbeCaches records each of these tables as present or absent after a single
    ''' INFORMATION_SCHEMA read. A table not on this list is still probed on demand by HasTable, at
    ''' one query per name.
    ''' </summary>
    Private ReadOnly SchemaPrefillTableNames As String() = {"TblGarmetraAmal", "TblEsal", "TblFatora", "TblFatoraHaraka", "TblFinancialTxn", "TblGroupAndSheet", "TblItem", "TblQaid", "TblQaidNo", "TblReminder", "TblSheet", "TblSlahiaDate", "TblStore", "TblStoreItem", "TblTreeCost", "TblUser"}
    ''' <summary>
    ''' These 'Table.Column' keys are prefilled the same way. A key is cached True only when the
    ''' prefill query also returned that pair, so the key must pass both the table and the column
    ''' filters written in that SQL.
    ''' </summary>
    Private ReadOnly SchemaPrefillColumnKeys As String() = {"TblGarmetraAmal.ReminderDate", "TblEsal.OfflineRef", "TblEsal.ReminderDate", "TblEsal.TreeID_da", "TblEsal.TreeID_ma", "TblFatora.CheckOutDate", "TblFatora.EstehqaqDate", "TblFatora.FatoraAlbaqy", "TblFatora.OfflineRef", "TblFatora.ReminderDate", "TblFatora.ShiftID", "TblFinancialTxn.ReminderDate", "TblItem.ItemWarning", "TblProgSetting.AgreementReadUser", "TblQaidNo.ReminderDate", "TblReminder.RecipientDoneAt"}

    ''' <summary>
    ''' Builds the empty result schema shared by LoadAlerts and the badge detail path. AddAlert
    ''' writes every column except the reminder ID, Personal*, RecipientRead and ReminderStatus
    ''' columns, which the reminder importers set afterwards. Columns nobody sets stay DBNull.
    ''' </summary>
    Public Function CreateAlertTable() As DataTable
        Dim dt As New DataTable("TelvaBexAlerts")
        With dt.Columns
            .Add("IDNumber", GetType(Integer))
            .Add("AlertKind", GetType(String))
            .Add("AlertKindName", GetType(String))
            .Add("DomainKey", GetType(String))
            .Add("DomainName", GetType(String))
            .Add("CategoryKey", GetType(String))
            .Add("CategoryName", GetType(String))
            .Add("Severity", GetType(Integer))
            .Add("SeverityName", GetType(String))
            .Add("Title", GetType(String))
            .Add("AlertText", GetType(String))
            .Add("CountValue", GetType(Decimal))
            .Add("AmountValue", GetType(Decimal))
            .Add("DocumentDate", GetType(Date))
            .Add("DueDate", GetType(Date))
            .Add("DaysValue", GetType(Integer))
            .Add("UserNo", GetType(Integer))
            .Add("UserName", GetType(String))
            .Add("StoreID", GetType(Integer))
            .Add("StoreName", GetType(String))
            .Add("TreeCostID", GetType(Integer))
            .Add("TreeCostName", GetType(String))
            .Add("DocumentType", GetType(Integer))
            .Add("SheetID", GetType(Integer))
            .Add("DocumentID", GetType(Integer))
            .Add("DocumentNo", GetType(String))
            .Add("TreeID", GetType(Integer))
            .Add("ItemID", GetType(Integer))
            .Add("GarmetraAmalID", GetType(Integer))
            .Add("ActionType", GetType(String))
            .Add("ActionCaption", GetType(String))
            .Add("ActionKey", GetType(String))
            ' ReviewReminderID and BackdatedReminderID are copied from the source row after
            ' import, by ImportManufacturingReviewAlert and ImportBackdatedCostAlert respectively.
            .Add("ReviewReminderID", GetType(Long))
            .Add("BackdatedReminderID", GetType(Long))
            ' The Personal* columns are filled for rows imported from reminder items.
            ' PersonalReminderID is also set on done reminders.
            .Add("PersonalReminderID", GetType(Long))
            .Add("PersonalContextKey", GetType(String))
            .Add("PersonalSourceKind", GetType(String))
            .Add("PersonalSourceID", GetType(Long))
            .Add("PersonalSheetID", GetType(Long))
            .Add("PersonalActionType", GetType(String))
            .Add("PersonalSourceStamp", GetType(String))
            .Add("PersonalOccurrenceToken", GetType(String))
            .Add("RecipientRead", GetType(String))
            ' Holds New, Snoozed, Overdue or Done on Reminders rows and is left DBNull on rows of
            ' other domains.
            .Add("ReminderStatus", GetType(String))
        End With
        Return dt
    End Function

    ''' <summary>
    ''' Loads open alerts only, without done reminders. Both badge count paths call it with a range
    ''' running from today to today plus daysAhead.
    ''' </summary>
    Public Function LoadAllAlerts(fromDate As Date, toDate As Date) As DataTable
        Return LoadAlerts(fromDate, toDate, False)
    End Function

    ''' <summary>
    ''' Builds the full alert list. The swap below lets callers pass the two dates in either order:
    ''' (10th, 1st) is treated as 1st to 10th.
    ''' </summary>
    Public Function LoadAlerts(fromDate As Date, toDate As Date, includeDone As Boolean) As DataTable
        If toDate < fromDate Then
            Dim temp As Date = fromDate
            fromDate = toDate
            toDate = temp
        End If

        ' Everything from here runs under RuntimeCacheLock because the load first wipes the shared
        ' caches and then refills them.
        SyncLock RuntimeCacheLock
        ' The caches are cleared on every load, so a table or column added to the database since
        ' the previous load is seen now.
        ClearRuntimeCaches()
        ' The prefill answers most of the later HasTable and HasColumn calls from one query
        ' instead of one query per name.
        PrefillSchemaProbeCaches()
        Dim alerts As DataTable = CreateAlertTable()
        ' AddReminderAlerts ends by calling AssignReminderStatus. Done reminders are added after
        ' that call and set their own Done status.
        AddSystemAlerts(alerts, toDate)
        ' Reminder rows always reach at least today, even when the requested range ends earlier;
        ' see AddReminderAlerts.
        AddReminderAlerts(alerts, toDate)
        If includeDone Then
            AddDoneReminderAlerts(alerts)
        End If
        AddDocumentAlerts(alerts, fromDate, toDate)
        ' Both the document queries and the aging queries read TblFatora, so one invoice can
        ' appear under Documents and under Receivables or Payables.
        AddDueInvoiceAgingAlerts(alerts, fromDate, toDate)
        AddReceiptAlerts(alerts, fromDate, toDate)
        AddJournalAlerts(alerts, fromDate, toDate)
        ' AddInventoryAlerts and AddWorkOrderAlerts take only toDate, and AddSyncAlerts takes no
        ' range at all.
        AddInventoryAlerts(alerts, toDate)
        AddWorkOrderAlerts(alerts, toDate)
        AddShiftAndRoomAlerts(alerts, fromDate, toDate)
        AddSyncAlerts(alerts)
        ' Runs last so that IDNumber follows the final sorted order.
        NumberAndSort(alerts)
        Return alerts
        End SyncLock
    End Function

    ''' <summary>
    ''' Tries the batched counting path first. Any exception falls back to the legacy path, which
    ''' builds the full alert list and counts it row by row. Both paths return one row with
    ''' WarningCount, NotificationCount and CriticalCount.
    ''' </summary>
    Public Function LoadBadgeCounts(Optional daysAhead As Integer = 0) As DataTable
        Try
            Return LoadBadgeCountsFast(daysAhead)
        Catch
            Return LoadBadgeCountsLegacy(daysAhead)
        End Try
    End Function

    ''' <summary>
    ''' Counts badges without pulling every alert row. While the collector is set, every query meant
    ''' for TryAddFromSql is captured as text. Only alerts that skip TryAddFromSql, such as the
    ''' licence and agreement rows and the imported personal reminders, land in the table.
    ''' </summary>
    Friend Function LoadBadgeCountsFast(Optional daysAhead As Integer = 0) As DataTable
        Dim sqlParts As New List(Of String)
        ' Only TryAddFromSql calls made on this thread are diverted.
        _badgeSqlCollector = sqlParts
        Dim alerts As DataTable
        Try
            ' Math.Max stops a negative daysAhead from producing a range that ends before today:
            ' daysAhead -3 still loads today only.
            alerts = LoadAllAlerts(Date.Today, Date.Today.AddDays(Math.Max(0, daysAhead)))
        Finally
            ' Reset in Finally so that a failure inside LoadAllAlerts cannot leave later loads on
            ' this thread collecting SQL instead of running it.
            _badgeSqlCollector = Nothing
        End Try

        Dim warningCount As Integer = 0
        Dim notificationCount As Integer = 0
        Dim criticalCount As Integer = 0
        ' Counts the rows that were added directly during collection. The counts of the captured
        ' queries are added on top below.
        CountAlertRows(alerts, warningCount, notificationCount, criticalCount)

        Dim countParts As New List(Of String)
        Dim countSourceSql As New List(Of String)
        Dim detailSql As New List(Of String)
        ' Splits the captured statements into those that can be counted on the server and those
        ' that must run in full.
        For Each itemSql In sqlParts
            ' Only a statement starting with SELECT can be wrapped as a derived table. Anything
            ' else is run in full below and counted row by row.
            If If(itemSql, String.Empty).TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
                ' Wraps each query as a derived table so the server returns one row. That row
                ' holds the total, the rows whose trimmed AlertKind is exactly Warning under a
                ' binary collation, and the rows with Severity 3 or more, where NULL or an
                ' unconvertible value counts as 1. The inner TOP stays in place, so a count never
                ' exceeds what the full load would return. For example, 5 rows with 2 Warnings and
                ' 1 at severity 3 give Total 5, WarningTotal 2 and CriticalTotal 1.
                countParts.Add("SELECT COUNT(*) AS Total, ISNULL(SUM(CASE WHEN LTRIM(RTRIM(CONVERT(nvarchar(100),t.AlertKind))) COLLATE Latin1_General_BIN=N'Warning' THEN 1 ELSE 0 END),0) AS WarningTotal, ISNULL(SUM(CASE WHEN ISNULL(TRY_CONVERT(int,t.Severity),1)>=3 THEN 1 ELSE 0 END),0) AS CriticalTotal FROM (" & itemSql & vbCrLf & ") t")
                ' Kept index-aligned with countParts so that a failed count can be re-queued as
                ' its original query.
                countSourceSql.Add(itemSql)
            Else
                detailSql.Add(itemSql)
            End If
        Next

        If countParts.Count > 0 Then
            ' All count queries go in one batch. The result set is read as one table per query, in
            ' the same order.
            Dim countsSet = SilaFastSaveGate.ReadBatch(TelvaBexModule.OBJ.SQLconn.ConnectionString, countParts)
            ' Walks the count results by position to pair each one with its source query.
            For index As Integer = 0 To countParts.Count - 1
                Dim countDt = countsSet.Tables(index)
                ' A table flagged SilaReloadReadFailed, a table without exactly one row, or a
                ' table without a Total column means that count did not come back as expected. The
                ' original SQL is then queued to run in full instead.
                If countDt.Columns.Contains("SilaReloadReadFailed") OrElse countDt.Rows.Count <> 1 OrElse Not countDt.Columns.Contains("Total") Then
                    detailSql.Add(countSourceSql(index))
                    Continue For
                End If
                ' Converted with the invariant culture, so the server's numeric values are read
                ' the same way on any client locale.
                Dim total As Integer = Convert.ToInt32(countDt.Rows(0)("Total"), CultureInfo.InvariantCulture)
                Dim warningTotal As Integer = Convert.ToInt32(countDt.Rows(0)("WarningTotal"), CultureInfo.InvariantCulture)
                warningCount += warningTotal
                ' Every row not counted as Warning is a notification, matching how AddAlert folds
                ' other kinds. For example, Total 5 with WarningTotal 2 adds 3 notifications.
                notificationCount += total - warningTotal
                criticalCount += Convert.ToInt32(countDt.Rows(0)("CriticalTotal"), CultureInfo.InvariantCulture)
            Next
        End If

        ' Runs the non-SELECT statements and the failed counts in full. The collector is already
        ' cleared at this point, so TryAddFromSql executes them. Each gets its own table so that
        ' only its own rows are counted.
        For Each detailItemSql In detailSql
            Dim detailAlerts As DataTable = CreateAlertTable()
            TryAddFromSql(detailAlerts, detailItemSql)
            CountAlertRows(detailAlerts, warningCount, notificationCount, criticalCount)
        Next

        ' Returns the same single-row shape as the legacy path.
        Return CreateBadgeCountsTable(warningCount, notificationCount, criticalCount)
    End Function

    ''' <summary>
    ''' Fallback path. It loads the same alerts with TryAddFromSql running every query, then counts
    ''' the resulting rows. Severity here has already been clamped to 1..3 by AddAlert.
    ''' </summary>
    Friend Function LoadBadgeCountsLegacy(Optional daysAhead As Integer = 0) As DataTable
        Dim alerts As DataTable = LoadAllAlerts(Date.Today, Date.Today.AddDays(Math.Max(0, daysAhead)))
        Dim result As New DataTable("TelvaBexAlertBadgeCounts")
        result.Columns.Add("WarningCount", GetType(Integer))
        result.Columns.Add("NotificationCount", GetType(Integer))
        result.Columns.Add("CriticalCount", GetType(Integer))
        Dim warningCount As Integer = 0
        Dim notificationCount As Integer = 0
        Dim criticalCount As Integer = 0
        ' Uses the same counting rules as CountAlertRows.
        For Each row As DataRow In alerts.Rows
            If SafeString(row, "AlertKind") = AlertKindWarning Then
                warningCount += 1
            Else
                notificationCount += 1
            End If
            If SafeInt(row, "Severity") >= 3 Then criticalCount += 1
        Next
        result.Rows.Add(warningCount, notificationCount, criticalCount)
        Return result
    End Function

    ''' <summary>
    ''' Builds a single-row table with the same columns the legacy path builds, so callers cannot
    ''' tell which path produced the result.
    ''' </summary>
    Private Function CreateBadgeCountsTable(warningCount As Integer, notificationCount As Integer, criticalCount As Integer) As DataTable
        Dim result As New DataTable("TelvaBexAlertBadgeCounts")
        result.Columns.Add("WarningCount", GetType(Integer))
        result.Columns.Add("NotificationCount", GetType(Integer))
        result.Columns.Add("CriticalCount", GetType(Integer))
        result.Rows.Add(warningCount, notificationCount, criticalCount)
        Return result
    End Function

    ''' <summary>
    ''' Adds to the caller's running totals instead of resetting them, which lets
    ''' LoadBadgeCountsFast accumulate across several tables. A row counts as a notification unless
    ''' its AlertKind is exactly Warning. A Severity of 3 or more also counts the row as critical,
    ''' whatever its kind.
    ''' </summary>
    Private Sub CountAlertRows(alerts As DataTable, ByRef warningCount As Integer, ByRef notificationCount As Integer, ByRef criticalCount As Integer)
        If alerts Is Nothing Then Return
        For Each row As DataRow In alerts.Rows
            If SafeString(row, "AlertKind") = AlertKindWarning Then
                warningCount += 1
            Else
                notificationCount += 1
            End If
            If SafeInt(row, "Severity") >= 3 Then criticalCount += 1
        Next
    End Sub

    ''' <summary>
    ''' Answers whether a domain's alerts may be shown to the current user. Empty or unknown keys
    ''' return True. HasAnyPermission returns True for user number 0, so the permission-only domains
    ''' are visible to that user. WorkOrders, Shifts, Rooms and Sync also need their module scope,
    ''' their table or web availability.
    ''' </summary>
    Public Function CanShowDomain(domainKey As String) As Boolean
        Select Case If(domainKey, "")
            Case DomainSystem
                Return True
            Case DomainReminders
                ' The document permission check is an alternative to the listed permissions;
                ' either one is enough.
                Return HasAnyPermission("BarFatoraPay", "BarFatoraShra", "BarEsalQabd", "BarEsalSarf", "BarQaidMaly", "BarGarmetraAmal") OrElse SilaPermissionEvaluator.CanExecuteDocument(14L, "View", False)
            Case DomainDocuments
                Return HasAnyPermission("BarFatoraPay", "BarFatoraShra", "BarFatoraHaraka", "BarFatoraTempPay", "BarFatoraTempShra")
            Case DomainReceivables
                Return HasAnyPermission("BarFatoraPay", "BarFatoraHaraka")
            Case DomainPayables
                Return HasAnyPermission("BarFatoraShra", "BarFatoraHaraka")
            Case DomainDataQuality
                Return HasAnyPermission("BarFatoraPay", "BarFatoraShra", "BarEsalQabd", "BarEsalSarf", "BarEsalTahweel", "BarQaidMaly", "BarQaidHaraka")
            Case DomainInventory
                Return HasAnyPermission("BarItem", "BarItemHaraka", "BarMakhzonHaraka", "BarItemMelsavel")
            Case DomainWorkOrders
                ' WorkOrders also requires TblGarmetraAmal to exist, so both work-order alert
                ' methods skip databases that lack it.
                Return VelratoModuleAccessService.ScopeAvailable(DomainWorkOrders) AndAlso HasTable("TblGarmetraAmal") AndAlso HasAnyPermission("BarGarmetraAmal", "BarGarmetraAmalHaraka")
            Case DomainShifts
                Return VelratoModuleAccessService.ScopeAvailable(DomainShifts) AndAlso HasAnyPermission("BarShiftAnalysis", "BarShiftArchive")
            Case DomainRooms
                Return VelratoModuleAccessService.ScopeAvailable(DomainRooms) AndAlso HasAnyPermission("BarRoomHaraka", "BarFatoraHajez", "BarFatoraPay")
            Case DomainSync
                ' Sync also needs SilaWebAvailability to report the web side as available.
                Return SilaWebAvailability.IsAvailable AndAlso HasAnyPermission("BarWebSyncCenter", "BarSecurity")
            Case Else
                Return True
        End Select
    End Function


    ''' <summary>
    ''' Work-order actions mark by GarmetraAmalID when it is positive, and all others by documentId.
    ''' Nothing is marked for an unknown action kind, a non-positive ID or a missing connection.
    ''' </summary>
    Public Sub MarkReminderOpened(actionType As String, sheetId As Integer, documentId As Integer, garmetraAmalId As Integer)
        Dim kind As String = SilaReminderService.KindForAction(actionType)
        ' The workorder comparison ignores case, so the WorkOrder action used by the work-order
        ' rows qualifies. For example, action WorkOrder with documentId 12 and garmetraAmalId 40
        ' marks entity 40; with garmetraAmalId 0 it falls back to 12.
        Dim entityId As Integer = If(String.Equals(actionType, "workorder", StringComparison.OrdinalIgnoreCase) AndAlso garmetraAmalId > 0, garmetraAmalId, documentId)
        If kind <> "" AndAlso entityId > 0 AndAlso TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing Then
            ' sheetId is passed through as given, so the caller's row SheetID and the chosen
            ' entity ID together identify the source.
            SilaReminderService.MarkReadForSource(TelvaBexModule.OBJ.SQLconn.ConnectionString, kind, sheetId, entityId)
        End If
    End Sub


    ''' <summary>
    ''' Returns the SQL filter fragment that scopes a personal reminder's source document, chosen by
    ''' reminder kind. It reuses the same owner, store and cost-centre conditions as the document
    ''' queries. Unknown kinds get ' AND 1=0', which matches no row, so a reminder of an
    ''' unrecognised kind is hidden rather than shown unscoped.
    ''' </summary>
    Friend Function PersonalReminderScope(kind As String, aliasName As String) As String
        Select Case kind
            Case "DocInvoice", "CalendarDelivery" : Return InvoiceScopeCondition(aliasName)
            Case "DocReceipt" : Return ReceiptScopeCondition(aliasName)
            Case "DocJournal", "DocFinancialTxn" : Return JournalScopeCondition(aliasName)
            ' Work orders use the owner and branch condition without the reservation exception,
            ' plus store and cost-centre filters on the aliased columns. This is the same set that
            ' AddWorkOrderAlerts applies.
            Case "DocWorkOrder" : Return DocumentOwnerScopeCondition(aliasName, False) & StoreScopeCondition(aliasName & ".StoreID") & TreeCostScopeCondition(aliasName & ".TreeCostID")
            Case Else : Return " AND 1=0"
        End Select
    End Function

    ''' <summary>
    ''' Groups alerts into one row per DomainKey, in order of first appearance, and counts blank
    ''' keys under System. The counters follow the same rules as CountAlertRows. MaxSeverity starts
    ''' at 0, and LastDueDate stays DBNull until a row with a DueDate is seen.
    ''' </summary>
    Public Function BuildSummaryTable(alerts As DataTable) As DataTable
        Dim summary As New DataTable("TelvaBexAlertsSummary")
        summary.Columns.Add("DomainKey", GetType(String))
        summary.Columns.Add("DomainName", GetType(String))
        summary.Columns.Add("TotalCount", GetType(Integer))
        summary.Columns.Add("WarningCount", GetType(Integer))
        summary.Columns.Add("NotificationCount", GetType(Integer))
        summary.Columns.Add("CriticalCount", GetType(Integer))
        summary.Columns.Add("MaxSeverity", GetType(Integer))
        summary.Columns.Add("LastDueDate", GetType(Date))

        ' A Nothing input yields the empty schema rather than Nothing, so callers can bind the
        ' result directly.
        If alerts Is Nothing Then Return summary
        ' Case-insensitive, so 'documents' and 'Documents' fold into one summary row keyed by
        ' whichever spelling came first.
        Dim map As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In alerts.Rows
            Dim domainKey As String = SafeString(row, "DomainKey")
            If domainKey = "" Then domainKey = DomainSystem
            Dim srow As DataRow = Nothing
            If Not map.TryGetValue(domainKey, srow) Then
                srow = summary.NewRow()
                srow("DomainKey") = domainKey
                srow("DomainName") = DomainName(domainKey)
                srow("TotalCount") = 0
                srow("WarningCount") = 0
                srow("NotificationCount") = 0
                srow("CriticalCount") = 0
                srow("MaxSeverity") = 0
                summary.Rows.Add(srow)
                map(domainKey) = srow
            End If
            ' SafeInt reads the running counter back from the summary row, which starts at 0.
            srow("TotalCount") = SafeInt(srow, "TotalCount") + 1
            If SafeString(row, "AlertKind") = AlertKindWarning Then
                srow("WarningCount") = SafeInt(srow, "WarningCount") + 1
            Else
                srow("NotificationCount") = SafeInt(srow, "NotificationCount") + 1
            End If
            Dim sev As Integer = SafeInt(row, "Severity")
            If sev >= 3 Then srow("CriticalCount") = SafeInt(srow, "CriticalCount") + 1
            ' Keeps the highest severity seen: severities 1, 3 and 2 leave 3.
            If sev > SafeInt(srow, "MaxSeverity") Then srow("MaxSeverity") = sev
            If Not IsDBNull(row("DueDate")) Then
                ' Keeps the latest due date in the domain, not the due date of the last row read:
                ' due dates on the 5th and then the 2nd leave the 5th.
                If IsDBNull(srow("LastDueDate")) OrElse CDate(row("DueDate")) > CDate(srow("LastDueDate")) Then
                    srow("LastDueDate") = CDate(row("DueDate"))
                End If
            End If
        Next
        Return summary
    End Function

    ''' <summary>
    ''' Adds up to two System alerts built in code rather than SQL: a trial-licence expiry notice
    ''' and an unread-agreement notice. Each block has its own Try, so a failure in the licence
    ''' check does not suppress the agreement check.
    ''' </summary>
    Private Sub AddSystemAlerts(alerts As DataTable, toDate As Date)
        Try
            ' Applies only when the activation type equals Trail Version, compared without regard
            ' to case.
            If String.Equals(GlobalVariables.ActivateionType, "Trail Version", StringComparison.OrdinalIgnoreCase) Then
                ' Counts the days from today to expiry, negative once the date has passed. It is
                ' computed before the date check but used only when an expiry is set.
                Dim days As Integer = CInt(DateDiff(DateInterval.Day, Date.Today, GlobalVariables.ActivationExpireDate.Date))
                ' Reported only when an expiry is set (not the default Date) and falls on or
                ' before the end of the requested range. With toDate 10 days ahead, an expiry 20
                ' days ahead is not reported yet.
                If GlobalVariables.ActivationExpireDate <> Nothing AndAlso GlobalVariables.ActivationExpireDate.Date <= toDate.Date Then
                    ' Severity ladder: expired gives 3, 0 to 7 days left gives 2, more gives 1.
                    ' Five days left is severity 2 and, being 2 or more, becomes a Warning.
                    Dim sev As Integer = If(days < 0, 3, If(days <= 7, 2, 1))
                    Dim kind As String = If(sev >= 2, AlertKindWarning, AlertKindNotification)
                    AddAlert(alerts, kind, DomainSystem, "License", sev,
                             "نسخة تجريبية", "تبقى على انتهاء النسخة التجريبية " & days.ToString(CultureInfo.InvariantCulture) & " يوم",
                             1D, 0D, Nothing, GlobalVariables.ActivationExpireDate.Date, days, 0, "", 0, "", 0, "", 0, 0, 0, "", 0, 0, 0, "None", "")
                End If
            End If
        Catch
        End Try

        Try
            ' Requires the program row, the user row, a non-zero user number and the column itself
            ' before reading it, so a schema without the column produces no agreement alert.
            If Not IsNothing(TelvaBexModule.ProgDr) AndAlso Not IsNothing(TelvaBexModule.UserDr) AndAlso CurrentUserNo() <> 0 AndAlso HasColumn("TblProgSetting", "AgrementReadUser") Then
                ' A zero or missing value in the program settings row is what triggers the notice.
                If SafeRowInt(TelvaBexModule.ProgDr, "AgrementReadUser", 0) = 0 Then
                    Dim securityResult As Integer = 0
                    ' Only a user with the first permission, or failing that the second, gets the
                    ' notice. Each read is wrapped, so a value CInt rejects counts as 0.
                    Try : securityResult = CInt(UserSecurityValue("BarFinalReport", 0)) : Catch : securityResult = 0 : End Try
                    If securityResult = 0 Then
                        Try : securityResult = CInt(UserSecurityValue("BarSecurity", 0)) : Catch : securityResult = 0 : End Try
                    End If
                    If securityResult <> 0 Then
                        AddAlert(alerts, AlertKindNotification, DomainSystem, "Agreement", 1,
                                 "اتفاقية الاستخدام", "يوجد تحديث للشروط والأحكام واتفاقية الاستخدام لم يقرأه المستخدم الحالي.",
                                 1D, 0D, Date.Today, Date.Today, 0, CurrentUserNo(), TelvaBexModule.UserCaption, 0, "", 0, "", 0, 0, 0, "", 0, 0, 0, "None", "")
                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Chooses between two reminder sources. When the personal reminder store is ready, reminders
    ''' come from it plus two service-built row sets, and the per-table ReminderDate queries are
    ''' skipped. Otherwise the per-table queries run. In both cases AssignReminderStatus then fills
    ''' any status still blank.
    ''' </summary>
    Private Sub AddReminderAlerts(alerts As DataTable, toDate As Date)
        ' Reminders due up to today are always included, even when the requested range ended
        ' earlier: toDate yesterday still gives a dueLimit of today.
        Dim dueLimit As Date = If(toDate < Date.Today, Date.Today, toDate)

        If PersonalRemindersAvailable() Then
            AddPersonalReminderAlerts(alerts, dueLimit)
            SilaManufacturingReviewService.AddCenterRows(alerts, dueLimit)
            SilaBackdatedCostReplay.AddCenterRows(alerts, dueLimit)
            AssignReminderStatus(alerts)
            ' The Return keeps the per-table queries below from also running when personal
            ' reminders are in use.
            Return
        End If

        AddInvoiceReminderAlerts(alerts, dueLimit)
        AddReceiptReminderAlerts(alerts, dueLimit)
        AddJournalReminderAlerts(alerts, dueLimit)
        AddFinancialTxnReminderAlerts(alerts, dueLimit)
        AddWorkOrderReminderAlerts(alerts, dueLimit)
        ' AddStoredReminderAlerts also calls SilaManufacturingReviewService.AddCenterRows, so both
        ' branches include those rows.
        AddStoredReminderAlerts(alerts, dueLimit)
        AssignReminderStatus(alerts)
    End Sub

    ''' <summary>
    ''' Adds reminders set on TblFinancialTxn rows, limited to sheets of DocumentType 25 that the
    ''' user may see. Returns early when either table, the ReminderDate column or every allowed
    ''' sheet is missing.
    ''' </summary>
    Private Sub AddFinancialTxnReminderAlerts(alerts As DataTable, dueLimit As Date)
        If Not HasTable("TblFinancialTxn") OrElse Not HasTable("TblSheet") OrElse Not HasColumn("TblFinancialTxn", "ReminderDate") Then Return
        Dim allowedSheets As List(Of Integer) = LoadAllowedSheetIds(25)
        If allowedSheets.Count = 0 Then Return
        ' The caption falls back to FinancialTxnID when DocumentNo is NULL or empty; DocumentNo ''
        ' with ID 51 shows the sheet name followed by 51.
        Dim caption As String = "ISNULL(s.SheetName,N'سند مالي') + N' رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), v.DocumentNo),N''),CONVERT(nvarchar(30),v.FinancialTxnID))"
        ' ReminderNoteExpression appends the reminder note only when the table has a ReminderNote
        ' column.
        Dim noteExpr As String = ReminderNoteExpression("v", "TblFinancialTxn", caption)
        ' A reminder dated before today gets severity 2, others severity 1. DaysValue turns
        ' negative once overdue: a reminder set 3 days ago gives -3. SheetID carries the row's
        ' DocumentType, and DocumentType falls back to 25 when no sheet row matches.
        TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
            " N'Notification' AS AlertKind, N'Reminders' AS DomainKey, N'DocumentReminder' AS CategoryKey," & vbLf &
            " CASE WHEN v.ReminderDate<CAST(GETDATE() AS date) THEN 2 ELSE 1 END AS Severity," & vbLf &
            " N'تذكير سند مالي' AS Title," & vbLf &
            " " & noteExpr & " AS AlertText," & vbLf &
            " CAST(1 AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
            " v.DocumentDate, v.ReminderDate AS DueDate, DATEDIFF(DAY, CAST(GETDATE() AS date), v.ReminderDate) AS DaysValue," & vbLf &
            " ISNULL(v.SaveUser,0) AS UserNo, " & UserNameSelect("v.SaveUser") & " AS UserName," & vbLf &
            " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
            " CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
            " ISNULL(s.DocumentType,25) AS DocumentType, ISNULL(v.DocumentType,0) AS SheetID," & vbLf &
            " ISNULL(v.FinancialTxnID,0) AS DocumentID, CONVERT(nvarchar(200), v.DocumentNo) AS DocumentNo," & vbLf &
            " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
            " N'FinancialTxn' AS ActionType, N'فتح السند وإخفاء التذكير' AS ActionCaption" & vbLf &
            "FROM TblFinancialTxn v" & vbLf &
            "LEFT JOIN TblSheet s ON s.SheetID=v.DocumentType" & vbLf &
            "WHERE ISNULL(v.Del,0)<>1 AND v.ReminderDate IS NOT NULL AND v.ReminderDate<=" & SqlDate(dueLimit) & ReminderNotOpenedCondition("v", "TblFinancialTxn") & SheetCondition("v", allowedSheets) & JournalScopeCondition("v") & vbLf &
            "ORDER BY v.ReminderDate, v.FinancialTxnID DESC")
    End Sub

    ''' <summary>
    ''' Fills ReminderStatus on Reminders rows that have none yet. A row with no due date, or a due
    ''' date of today or later, becomes New; an earlier due date gives Overdue. Rows that already
    ''' carry a status are left alone. A due date yesterday gives Overdue, today gives New.
    ''' </summary>
    Friend Sub AssignReminderStatus(alerts As DataTable)
        If alerts Is Nothing OrElse Not alerts.Columns.Contains("ReminderStatus") Then Return
        For Each row As DataRow In alerts.Rows
            ' Rows of other domains keep a blank status.
            If Not String.Equals(SafeString(row, "DomainKey"), DomainReminders, StringComparison.OrdinalIgnoreCase) Then Continue For
            If SafeString(row, "ReminderStatus") <> "" Then Continue For
            Dim dueDate As Date? = SafeNullableDate(row, "DueDate")
            ' A due date of today still counts as New, because the comparison is on the date part
            ' and uses >=.
            row("ReminderStatus") = If(Not dueDate.HasValue OrElse dueDate.Value.Date >= Date.Today, ReminderStatusNew, ReminderStatusOverdue)
        Next
    End Sub

    ''' <summary>
    ''' Returns the IDs, among the given items, that the user has snoozed into the future. The ID
    ''' list is built from the numeric ReminderIDs formatted in the invariant culture. Any database
    ''' failure yields an empty set, so those reminders just show their normal status.
    ''' </summary>
    Private Function LoadSnoozedReminderIds(items As List(Of VelratoReminderItem), userNo As Long) As HashSet(Of Long)
        Dim result As New HashSet(Of Long)()
        If items Is Nothing OrElse items.Count = 0 Then Return result
        Try
            ' Only numeric IDs formatted invariantly go into the IN list.
            Dim ids As String = String.Join(",", items.Select(Function(item) item.ReminderID.ToString(CultureInfo.InvariantCulture)))
            Using cn As New SqlConnection(TelvaBexModule.OBJ.SQLconn.ConnectionString)
                cn.Open()
                ' State 3 with a SnoozeUntil later than now marks a reminder as snoozed here. Once
                ' SnoozeUntil passes, the item is no longer returned.
                Using cmd As New SqlCommand("SELECT ReminderID FROM dbo.TblReminder WHERE Del=0 AND State=3 AND TargetUserNo=@user AND SnoozeUntil>GETDATE() AND ReminderID IN (" & ids & ")", cn)
                    cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read()
                            ' GetInt64 expects ReminderID to be read as a bigint value.
                            result.Add(dr.GetInt64(0))
                        Loop
                    End Using
                End Using
            End Using
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Opens its own connection to ask SilaReminderService whether the personal reminder tables are
    ''' ready. Any failure, including a missing connection object, returns False, and
    ''' AddReminderAlerts then falls back to the per-table queries.
    ''' </summary>
    Private Function PersonalRemindersAvailable() As Boolean
        Try
            Using cn As New SqlConnection(TelvaBexModule.OBJ.SQLconn.ConnectionString)
                cn.Open()
                Return SilaReminderService.PersonalStateReady(cn, Nothing)
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the user's pending reminders up to dueLimit, imports each one as a row, then marks the
    ''' snoozed ones.
    ''' </summary>
    Private Sub AddPersonalReminderAlerts(alerts As DataTable, dueLimit As Date)
        Dim userNo As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        ' The current user number comes from VelratoWorkspaceAuthorizationService here, not from
        ' CurrentUserNo.
        Dim items As List(Of VelratoReminderItem) = SilaReminderService.LoadPendingForCenter(TelvaBexModule.OBJ.SQLconn.ConnectionString, userNo, dueLimit)
        Dim snoozedIds As HashSet(Of Long) = LoadSnoozedReminderIds(items, userNo)
        ' Each import appends exactly one row, so Rows.Count - 1 below is the row for this item.
        For Each item As VelratoReminderItem In items
            ImportPersonalReminderAlert(alerts, item)
            If snoozedIds.Contains(item.ReminderID) Then
                alerts.Rows(alerts.Rows.Count - 1)("ReminderStatus") = ReminderStatusSnoozed
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a row with every string column set to empty and every numeric column set to 0, so
    ''' ImportAlertRow's Safe* readers see values instead of DBNull. The reminder fields are filled
    ''' in afterwards.
    ''' </summary>
    Friend Sub ImportPersonalReminderAlert(alerts As DataTable, item As VelratoReminderItem)
        Dim row As DataRow = alerts.NewRow()
        For Each column As DataColumn In alerts.Columns
            ' Date columns are not touched by this loop and stay DBNull unless set below.
            If column.DataType Is GetType(String) Then row(column) = ""
            If column.DataType Is GetType(Integer) OrElse column.DataType Is GetType(Long) OrElse column.DataType Is GetType(Decimal) Then row(column) = 0
        Next
        row("AlertKind") = AlertKindNotification
        row("DomainKey") = DomainReminders
        row("CategoryKey") = "StoredReminder"
        ' Severity is 2 once the event time has passed and 1 before it: an event an hour ago gives
        ' 2.
        row("Severity") = If(item.EventAt < Date.Now, 2, 1)
        row("Title") = item.Title
        row("AlertText") = item.AlertText
        row("CountValue") = 1D
        ' DocumentDate is the event date and DueDate the fire date, both without their time.
        row("DocumentDate") = item.EventAt.Date
        row("DueDate") = item.FireAt.Date
        row("ActionType") = "PersonalReminder"
        row("ActionCaption") = "فتح التذكير"
        row("PersonalReminderID") = item.ReminderID
        row("PersonalContextKey") = item.ContextKey
        ' RecipientRead holds one of two Arabic captions, chosen from item.ReadRecorded.
        row("RecipientRead") = If(item.ReadRecorded, "مقروء", "غير مقروء")
        ' ImportAlertRow goes through AddAlert, which does not copy the Personal*, RecipientRead
        ' or status columns, so they are written again onto the newly added row below.
        ImportAlertRow(alerts, row)
        Dim import As DataRow = alerts.Rows(alerts.Rows.Count - 1)
        import("PersonalReminderID") = item.ReminderID
        import("PersonalContextKey") = item.ContextKey
        import("RecipientRead") = row("RecipientRead")
        import("PersonalSourceKind") = item.SourceKind
        import("PersonalSourceID") = item.SourceID
        import("PersonalSheetID") = item.SheetID
        import("PersonalActionType") = item.ActionType
        import("PersonalSourceStamp") = item.SourceStamp
        import("PersonalOccurrenceToken") = item.OccurrenceToken
        ' The status comes from the item's own Overdue flag. Because the row is no longer blank,
        ' AssignReminderStatus leaves it alone.
        import("ReminderStatus") = If(item.Overdue, ReminderStatusOverdue, ReminderStatusNew)
    End Sub

    ''' <summary>
    ''' Adds the reminders the current user has marked done (state 2 with RecipientDoneAt set),
    ''' newest first and capped at 300, for the includeDone view. The completion date serves as
    ''' DueDate. Requires the RecipientDoneAt column; any failure drops these rows without notice.
    ''' </summary>
    Private Sub AddDoneReminderAlerts(alerts As DataTable)
        Try
            If Not HasTable("TblReminder") OrElse Not HasColumn("TblReminder", "RecipientDoneAt") Then Return

            ' Calls ExecuteDataTable directly instead of TryAddFromSql, because each imported row
            ' needs its reminder ID and Done status set from the source row.
            Dim dt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT TOP 300" & vbLf &
                " CONVERT(bigint,r.ReminderID) AS PersonalReminderID," & vbLf &
                " N'Notification' AS AlertKind, N'Reminders' AS DomainKey, N'StoredReminder' AS CategoryKey, 1 AS Severity," & vbLf &
                " ISNULL(r.Title,N'') AS Title," & vbLf &
                " N'الموعد: ' + CONVERT(nvarchar(16),r.EventAt,120) + CASE WHEN ISNULL(r.AlertText,N'')=N'' THEN N'' ELSE N' — ' + LEFT(r.AlertText,400) END AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
                " CONVERT(date,r.EventAt) AS DocumentDate, CONVERT(date,r.RecipientDoneAt) AS DueDate, CAST(0 AS int) AS DaysValue," & vbLf &
                " CONVERT(int,r.TargetUserNo) AS UserNo, " & UserNameSelect("r.TargetUserNo") & " AS UserName," & vbLf &
                " CAST(0 AS int) AS StoreID, N'' AS StoreName, CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
                " CAST(0 AS int) AS DocumentType, CONVERT(int,r.SourceSheetID) AS SheetID, CONVERT(int,r.SourceID) AS DocumentID, N'' AS DocumentNo," & vbLf &
                " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
                " N'None' AS ActionType, N'' AS ActionCaption" & vbLf &
                "FROM TblReminder r" & vbLf &
                "WHERE r.Del=0 AND r.State=2 AND r.RecipientDoneAt IS NOT NULL AND r.TargetUserNo=" & CurrentUserNo().ToString(CultureInfo.InvariantCulture) & vbLf &
                "ORDER BY r.RecipientDoneAt DESC, r.ReminderID DESC", 45)

            For Each dr As DataRow In dt.Rows
                ' Every import appends one row, which is then taken as the last row.
                ImportAlertRow(alerts, dr)
                Dim imported As DataRow = alerts.Rows(alerts.Rows.Count - 1)
                ' PersonalReminderID is copied by hand because AddAlert does not carry it.
                imported("PersonalReminderID") = Convert.ToInt64(dr("PersonalReminderID"), CultureInfo.InvariantCulture)
                imported("ReminderStatus") = ReminderStatusDone
                imported("RecipientRead") = "مقروء"
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Older path for TblReminder rows of the listed source kinds, used only when personal
    ''' reminders are unavailable. States 0, 1 and 3 count as pending. A row must fire on or before
    ''' dueLimit and its event must be no more than 12 hours in the past: an event at 08:00 still
    ''' shows at 19:00 but not at 21:00 the same day.
    ''' </summary>
    Private Sub AddStoredReminderAlerts(alerts As DataTable, dueLimit As Date)
        If Not HasTable("TblReminder") Then Return
        ' Manufacturing review rows are added here too, matching the personal branch in
        ' AddReminderAlerts.
        SilaManufacturingReviewService.AddCenterRows(alerts, dueLimit)
        ' Only the invoice action type maps to CalendarInvoice. Every other action gets an empty
        ' ActionType, which AddAlert keeps as empty rather than turning it into None.
        TryAddFromSql(alerts, "SELECT TOP 300" & vbLf &
            " N'Notification' AS AlertKind, N'Reminders' AS DomainKey, N'StoredReminder' AS CategoryKey," & vbLf &
            " CASE WHEN r.EventAt<GETDATE() THEN 2 ELSE 1 END AS Severity," & vbLf &
            " ISNULL(r.Title,N'') AS Title," & vbLf &
            " N'الموعد: ' + CONVERT(nvarchar(16),r.EventAt,120) + CASE WHEN ISNULL(r.AlertText,N'')=N'' THEN N'' ELSE N' — ' + LEFT(r.AlertText,400) END AS AlertText," & vbLf &
            " CAST(1 AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
            " CONVERT(date,r.EventAt) AS DocumentDate, CONVERT(date,r.FireAt) AS DueDate, DATEDIFF(DAY, CAST(GETDATE() AS date), CONVERT(date,r.EventAt)) AS DaysValue," & vbLf &
            " CONVERT(int,r.TargetUserNo) AS UserNo, " & UserNameSelect("r.TargetUserNo") & " AS UserName," & vbLf &
            " CAST(0 AS int) AS StoreID, N'' AS StoreName, CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
            " CAST(0 AS int) AS DocumentType, CONVERT(int,r.SourceSheetID) AS SheetID, CONVERT(int,r.SourceID) AS DocumentID, N'' AS DocumentNo," & vbLf &
            " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
            " CASE WHEN r.ActionType=N'invoice' THEN N'CalendarInvoice' ELSE N'' END AS ActionType, N'فتح الفاتورة' AS ActionCaption" & vbLf &
            "FROM TblReminder r" & vbLf &
            "WHERE r.Del=0 AND r.State IN (0,1,3) AND r.TargetUserNo=" & CurrentUserNo().ToString(CultureInfo.InvariantCulture) & vbLf &
            " AND r.SourceKind IN (N'CalendarDelivery',N'CrmActivity',N'CrmCase',N'CrmAssigned',N'CrmDealStale',N'OperationSchedule')" & vbLf &
            " AND CONVERT(date,r.FireAt)<=" & SqlDate(dueLimit) & " AND r.EventAt>=DATEADD(HOUR,-12,GETDATE())" & vbLf &
            "ORDER BY r.FireAt")
    End Sub

    ''' <summary>
    ''' Per-table reminder fallback for TblFatora, restricted to allowed sheets of the listed
    ''' document types and to the invoice scope. ReminderNotOpenedCondition hides a reminder once it
    ''' has been opened, unless the document is edited afterwards.
    ''' </summary>
    Private Sub AddInvoiceReminderAlerts(alerts As DataTable, dueLimit As Date)
        If Not HasTable("TblFatora") OrElse Not HasTable("TblSheet") OrElse Not HasColumn("TblFatora", "ReminderDate") Then Return
        ' Uses the same document type list as the pending and deleted document queries in
        ' AddDocumentAlerts.
        Dim allowedSheets As List(Of Integer) = LoadAllowedSheetIds(1, 2, 3, 4, 5, 6, 10, 13, 14, 15, 16, 17, 18)
        If allowedSheets.Count = 0 Then Return
        Dim caption As String = "ISNULL(s.SheetName,N'فاتورة') + N' رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo),N''),CONVERT(nvarchar(30),a.FatoraID))"
        Dim noteExpr As String = ReminderNoteExpression("a", "TblFatora", caption)
        ' AmountValue is FatoraAlbaqy, falling back to FatoraAlsafy and then 0 when NULL.
        TryAddFromSql(alerts, "SELECT TOP 300" & vbLf &
            " N'Notification' AS AlertKind, N'Reminders' AS DomainKey, N'DocumentReminder' AS CategoryKey," & vbLf &
            " CASE WHEN a.ReminderDate<CAST(GETDATE() AS date) THEN 2 ELSE 1 END AS Severity," & vbLf &
            " N'تذكير مستند' AS Title," & vbLf &
            " " & noteExpr & " AS AlertText," & vbLf &
            " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.FatoraAlbaqy, ISNULL(a.FatoraAlsafy,0)) AS decimal(18,3)) AS AmountValue," & vbLf &
            " a.DocumentDate, a.ReminderDate AS DueDate, DATEDIFF(DAY, CAST(GETDATE() AS date), a.ReminderDate) AS DaysValue," & vbLf &
            " ISNULL(a.SaveUser,0) AS UserNo, " & UserNameSelect("a.SaveUser") & " AS UserName," & vbLf &
            " ISNULL(a.StoreID,0) AS StoreID, " & StoreNameSelect("a.StoreID") & " AS StoreName," & vbLf &
            " ISNULL(a.TreeCostID,0) AS TreeCostID, " & TreeCostNameSelect("a.TreeCostID") & " AS TreeCostName," & vbLf &
            " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
            " ISNULL(a.FatoraID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
            " ISNULL(a.TreeID,0) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
            " N'Invoice' AS ActionType, N'فتح المستند وإخفاء التذكير' AS ActionCaption" & vbLf &
            "FROM TblFatora a" & vbLf &
            "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
            "WHERE ISNULL(a.Del,0)<>1 AND a.ReminderDate IS NOT NULL AND a.ReminderDate<=" & SqlDate(dueLimit) & ReminderNotOpenedCondition("a", "TblFatora") & SheetCondition("a", allowedSheets) & InvoiceScopeCondition("a") & vbLf &
            "ORDER BY a.ReminderDate, a.FatoraID DESC")
    End Sub

    ''' <summary>
    ''' Same pattern for TblEsal over document types 8, 9 and 12. TreeCostID takes the first
    ''' non-NULL of TreeCostID, TreeCostID_ma and TreeCostID_da; TreeID takes the first of TreeID_ma
    ''' and TreeID_da, else 0.
    ''' </summary>
    Private Sub AddReceiptReminderAlerts(alerts As DataTable, dueLimit As Date)
        If Not HasTable("TblEsal") OrElse Not HasTable("TblSheet") OrElse Not HasColumn("TblEsal", "ReminderDate") Then Return
        Dim allowedSheets As List(Of Integer) = LoadAllowedSheetIds(8, 9, 12)
        ' With no allowed receipt sheet the query is not run at all.
        If allowedSheets.Count = 0 Then Return
        Dim caption As String = "ISNULL(s.SheetName,N'إيصال') + N' رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo),N''),CONVERT(nvarchar(30),a.EsalID))"
        Dim noteExpr As String = ReminderNoteExpression("a", "TblEsal", caption)
        TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
            " N'Notification' AS AlertKind, N'Reminders' AS DomainKey, N'DocumentReminder' AS CategoryKey," & vbLf &
            " CASE WHEN a.ReminderDate<CAST(GETDATE() AS date) THEN 2 ELSE 1 END AS Severity," & vbLf &
            " N'تذكير إيصال' AS Title," & vbLf &
            " " & noteExpr & " AS AlertText," & vbLf &
            " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.EsalAlQema, ISNULL(a.EsalAlQema_ma,0)) AS decimal(18,3)) AS AmountValue," & vbLf &
            " a.DocumentDate, a.ReminderDate AS DueDate, DATEDIFF(DAY, CAST(GETDATE() AS date), a.ReminderDate) AS DaysValue," & vbLf &
            " ISNULL(a.SaveUser,0) AS UserNo, " & UserNameSelect("a.SaveUser") & " AS UserName," & vbLf &
            " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
            " ISNULL(a.TreeCostID, ISNULL(a.TreeCostID_ma, a.TreeCostID_da)) AS TreeCostID, " & TreeCostNameSelect("ISNULL(a.TreeCostID, ISNULL(a.TreeCostID_ma, a.TreeCostID_da))") & " AS TreeCostName," & vbLf &
            " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
            " ISNULL(a.EsalID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
            " ISNULL(a.TreeID_ma, ISNULL(a.TreeID_da,0)) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
            " N'Receipt' AS ActionType, N'فتح الإيصال وإخفاء التذكير' AS ActionCaption" & vbLf &
            "FROM TblEsal a" & vbLf &
            "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
            "WHERE ISNULL(a.Del,0)<>1 AND a.ReminderDate IS NOT NULL AND a.ReminderDate<=" & SqlDate(dueLimit) & ReminderNotOpenedCondition("a", "TblEsal") & SheetCondition("a", allowedSheets) & ReceiptScopeCondition("a") & vbLf &
            "ORDER BY a.ReminderDate, a.EsalID DESC")
    End Sub

    ''' <summary>
    ''' Same pattern for TblQaidNo over document type 11, using the journal scope. DocumentType
    ''' falls back to 11 when no sheet row matches.
    ''' </summary>
    Private Sub AddJournalReminderAlerts(alerts As DataTable, dueLimit As Date)
        If Not HasTable("TblQaidNo") OrElse Not HasTable("TblSheet") OrElse Not HasColumn("TblQaidNo", "ReminderDate") Then Return
        Dim allowedSheets As List(Of Integer) = LoadAllowedSheetIds(11)
        ' With no allowed journal sheet the query is not run.
        If allowedSheets.Count = 0 Then Return
        Dim caption As String = "ISNULL(s.SheetName,N'قيد مالي') + N' رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), n.DocumentNo),N''),CONVERT(nvarchar(30),n.QaidID))"
        Dim noteExpr As String = ReminderNoteExpression("n", "TblQaidNo", caption)
        TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
            " N'Notification' AS AlertKind, N'Reminders' AS DomainKey, N'DocumentReminder' AS CategoryKey," & vbLf &
            " CASE WHEN n.ReminderDate<CAST(GETDATE() AS date) THEN 2 ELSE 1 END AS Severity," & vbLf &
            " N'تذكير قيد مالي' AS Title," & vbLf &
            " " & noteExpr & " AS AlertText," & vbLf &
            " CAST(1 AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
            " n.DocumentDate, n.ReminderDate AS DueDate, DATEDIFF(DAY, CAST(GETDATE() AS date), n.ReminderDate) AS DaysValue," & vbLf &
            " ISNULL(n.SaveUser,0) AS UserNo, " & UserNameSelect("n.SaveUser") & " AS UserName," & vbLf &
            " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
            " CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
            " ISNULL(s.DocumentType,11) AS DocumentType, ISNULL(n.DocumentType,0) AS SheetID," & vbLf &
            " ISNULL(n.QaidID,0) AS DocumentID, CONVERT(nvarchar(200), n.DocumentNo) AS DocumentNo," & vbLf &
            " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
            " N'Journal' AS ActionType, N'فتح القيد وإخفاء التذكير' AS ActionCaption" & vbLf &
            "FROM TblQaidNo n" & vbLf &
            "LEFT JOIN TblSheet s ON s.SheetID=n.DocumentType" & vbLf &
            "WHERE ISNULL(n.Del,0)<>1 AND n.ReminderDate IS NOT NULL AND n.ReminderDate<=" & SqlDate(dueLimit) & ReminderNotOpenedCondition("n", "TblQaidNo") & SheetCondition("n", allowedSheets) & JournalScopeCondition("n") & vbLf &
            "ORDER BY n.ReminderDate, n.QaidID DESC")
    End Sub

    ''' <summary>
    ''' Work-order reminders have no sheet join. DocumentType and SheetID are the fixed 7777 used by
    ''' the other work-order rows, and DocumentID repeats GarmetraAmalID.
    ''' </summary>
    Private Sub AddWorkOrderReminderAlerts(alerts As DataTable, dueLimit As Date)
        ' CanShowDomain also checks the module scope, the table and the work-order permissions.
        If Not HasTable("TblGarmetraAmal") OrElse Not HasColumn("TblGarmetraAmal", "ReminderDate") OrElse Not CanShowDomain(DomainWorkOrders) Then Return
        Dim caption As String = "N'أمر عمل رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo),N''),CONVERT(nvarchar(30),a.GarmetraAmalID))"
        Dim noteExpr As String = ReminderNoteExpression("a", "TblGarmetraAmal", caption)
        TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
            " N'Notification' AS AlertKind, N'Reminders' AS DomainKey, N'DocumentReminder' AS CategoryKey," & vbLf &
            " CASE WHEN a.ReminderDate<CAST(GETDATE() AS date) THEN 2 ELSE 1 END AS Severity," & vbLf &
            " N'تذكير أمر عمل' AS Title," & vbLf &
            " " & noteExpr & " AS AlertText," & vbLf &
            " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.Sum,0) AS decimal(18,3)) AS AmountValue," & vbLf &
            " a.DocumentDate, a.ReminderDate AS DueDate, DATEDIFF(DAY, CAST(GETDATE() AS date), a.ReminderDate) AS DaysValue," & vbLf &
            " ISNULL(a.SaveUser,0) AS UserNo, " & UserNameSelect("a.SaveUser") & " AS UserName," & vbLf &
            " ISNULL(a.StoreID,0) AS StoreID, " & StoreNameSelect("a.StoreID") & " AS StoreName," & vbLf &
            " ISNULL(a.TreeCostID,0) AS TreeCostID, " & TreeCostNameSelect("a.TreeCostID") & " AS TreeCostName," & vbLf &
            " 7777 AS DocumentType, 7777 AS SheetID, ISNULL(a.GarmetraAmalID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
            " ISNULL(a.TreeID,0) AS TreeID, ISNULL(a.ItemID,0) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
            " N'WorkOrder' AS ActionType, N'فتح أمر العمل وإخفاء التذكير' AS ActionCaption" & vbLf &
            "FROM TblGarmetraAmal a" & vbLf &
            "WHERE ISNULL(a.Del,0)<>1 AND a.ReminderDate IS NOT NULL AND a.ReminderDate<=" & SqlDate(dueLimit) & ReminderNotOpenedCondition("a", "TblGarmetraAmal") & DocumentOwnerScopeCondition("a") & StoreScopeCondition("a.StoreID") & TreeCostScopeCondition("a.TreeCostID") & vbLf &
            "ORDER BY a.ReminderDate, a.GarmetraAmalID DESC")
    End Sub

    ''' <summary>
    ''' Adds four Documents queries over TblFatora, plus a fifth for temporary purchase sheets. The
    ''' Exit Sub when no sheet is allowed skips them all. The scope, the name lookups and the
    ''' web-origin suffix are built once and reused in each SQL string.
    ''' </summary>
    Private Sub AddDocumentAlerts(alerts As DataTable, fromDate As Date, toDate As Date)
        If HasTable("TblFatora") AndAlso HasTable("TblSheet") Then
            Dim allowedSheets As List(Of Integer) = LoadAllowedSheetIds(1, 2, 3, 4, 5, 6, 10, 13, 14, 15, 16, 17, 18)
            ' Exit Sub also skips the temporary purchase query, whose sheet type is part of this
            ' list.
            If allowedSheets.Count = 0 Then Exit Sub
            Dim sheetFilter As String = SheetCondition("a", allowedSheets)
            Dim scope As String = InvoiceScopeCondition("a")
            Dim sqlName As String = UserNameSelect("a.SaveUser")
            Dim sqlStore As String = StoreNameSelect("a.StoreID")
            Dim sqlCost As String = TreeCostNameSelect("a.TreeCostID")
            ' ملحوظة «عبر الويب» للمستندات القادمة من الاتصال
            Dim webSuffix As String = WebOriginSuffix("a.DocumentType", "a.FatoraID", If(HasColumn("TblFatora", "OfflineRef"), "a.OfflineRef", ""))

            ' Lists pending documents (DocumentWait=1), excluding FatoraType 2, whose document
            ' date falls in the range; a NULL document date counts as today. DueDate is the
            ' delivery date and DaysValue the age in days, so a document from 4 days ago shows 4.
            TryAddFromSql(alerts, "SELECT TOP 300" & vbLf &
                " N'Warning' AS AlertKind, N'Documents' AS DomainKey, N'PendingInvoice' AS CategoryKey, 2 AS Severity," & vbLf &
                " N'مستند معلق' AS Title," & vbLf &
                " ISNULL(s.SheetName, N'مستند') + N' رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo), N''), CONVERT(nvarchar(30), a.FatoraID))" & webSuffix & " AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.FatoraAlbaqy, ISNULL(a.FatoraAlsafy,0)) AS decimal(18,3)) AS AmountValue," & vbLf &
                " a.DocumentDate, a.DocumentDateTaslem AS DueDate, DATEDIFF(DAY, a.DocumentDate, GETDATE()) AS DaysValue," & vbLf &
                " ISNULL(a.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                " ISNULL(a.StoreID,0) AS StoreID, " & sqlStore & " AS StoreName," & vbLf &
                " ISNULL(a.TreeCostID,0) AS TreeCostID, " & sqlCost & " AS TreeCostName," & vbLf &
                " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(a.FatoraID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
                " ISNULL(a.TreeID,0) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
                " N'Invoice' AS ActionType, N'فتح المستند' AS ActionCaption" & vbLf &
                "FROM TblFatora a" & vbLf &
                "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
                "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)=1 AND ISNULL(a.FatoraType,0)<>2" & sheetFilter & scope & vbLf &
                "  AND CAST(ISNULL(a.DocumentDate, GETDATE()) AS date) BETWEEN " & SqlDate(fromDate) & " AND " & SqlDate(toDate) & vbLf &
                "ORDER BY a.DocumentDate DESC, a.FatoraID DESC")

            ' Lists deleted documents whose delete date, or document date when no delete date
            ' exists, lies in the range. DueDate is the delete date and DaysValue the number of
            ' days since deletion.
            TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                " N'Warning' AS AlertKind, N'Documents' AS DomainKey, N'DeletedInvoice' AS CategoryKey, 2 AS Severity," & vbLf &
                " N'مستند محذوف' AS Title," & vbLf &
                " ISNULL(s.SheetName, N'مستند') + N' محذوف رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo), N''), CONVERT(nvarchar(30), a.FatoraID)) AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.FatoraAlbaqy, ISNULL(a.FatoraAlsafy,0)) AS decimal(18,3)) AS AmountValue," & vbLf &
                " a.DocumentDate, a.DeleteDate AS DueDate, DATEDIFF(DAY, ISNULL(a.DeleteDate,a.DocumentDate), GETDATE()) AS DaysValue," & vbLf &
                " ISNULL(a.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                " ISNULL(a.StoreID,0) AS StoreID, " & sqlStore & " AS StoreName," & vbLf &
                " ISNULL(a.TreeCostID,0) AS TreeCostID, " & sqlCost & " AS TreeCostName," & vbLf &
                " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(a.FatoraID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
                " ISNULL(a.TreeID,0) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
                " N'Invoice' AS ActionType, N'مراجعة المستند' AS ActionCaption" & vbLf &
                "FROM TblFatora a" & vbLf &
                "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
                "WHERE ISNULL(a.Del,0)=1 AND CAST(ISNULL(a.DeleteDate,a.DocumentDate) AS date) BETWEEN " & SqlDate(fromDate) & " AND " & SqlDate(toDate) & sheetFilter & scope & vbLf &
                "ORDER BY ISNULL(a.DeleteDate,a.DocumentDate) DESC, a.FatoraID DESC")

            ' Lists documents whose delivery date is today, whatever the requested range, so
            ' DaysValue is 0 on every row.
            TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                " N'Notification' AS AlertKind, N'Documents' AS DomainKey, N'DeliveryToday' AS CategoryKey, 1 AS Severity," & vbLf &
                " N'تسليم/استلام اليوم' AS Title," & vbLf &
                " ISNULL(s.SheetName, N'مستند') + N' رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo), N''), CONVERT(nvarchar(30), a.FatoraID)) + N' موعده اليوم' AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.FatoraAlbaqy, ISNULL(a.FatoraAlsafy,0)) AS decimal(18,3)) AS AmountValue," & vbLf &
                " a.DocumentDate, a.DocumentDateTaslem AS DueDate, DATEDIFF(DAY, CAST(GETDATE() AS date), CAST(a.DocumentDateTaslem AS date)) AS DaysValue," & vbLf &
                " ISNULL(a.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                " ISNULL(a.StoreID,0) AS StoreID, " & sqlStore & " AS StoreName," & vbLf &
                " ISNULL(a.TreeCostID,0) AS TreeCostID, " & sqlCost & " AS TreeCostName," & vbLf &
                " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(a.FatoraID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
                " ISNULL(a.TreeID,0) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
                " N'Invoice' AS ActionType, N'فتح المستند' AS ActionCaption" & vbLf &
                "FROM TblFatora a" & vbLf &
                "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
                "WHERE ISNULL(a.Del,0)<>1 AND a.DocumentDateTaslem IS NOT NULL AND CAST(a.DocumentDateTaslem AS date)=CAST(GETDATE() AS date)" & sheetFilter & scope & vbLf &
                "ORDER BY a.DocumentDateTaslem, a.FatoraID DESC")

            ' Lists payment dates from today to toDate and ignores fromDate. DATEDIFF(DAY) counts
            ' date boundaries, so a payment due tomorrow gives 1 even though GETDATE() carries a
            ' time.
            TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                " N'Notification' AS AlertKind, N'Documents' AS DomainKey, N'PaymentDate' AS CategoryKey, 1 AS Severity," & vbLf &
                " N'تاريخ سداد قريب' AS Title," & vbLf &
                " ISNULL(s.SheetName, N'مستند') + N' له تاريخ سداد رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo), N''), CONVERT(nvarchar(30), a.FatoraID)) AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.FatoraAlbaqy,0) AS decimal(18,3)) AS AmountValue," & vbLf &
                " a.DocumentDate, a.DocumentDateSadad AS DueDate, DATEDIFF(DAY, GETDATE(), a.DocumentDateSadad) AS DaysValue," & vbLf &
                " ISNULL(a.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                " ISNULL(a.StoreID,0) AS StoreID, " & sqlStore & " AS StoreName," & vbLf &
                " ISNULL(a.TreeCostID,0) AS TreeCostID, " & sqlCost & " AS TreeCostName," & vbLf &
                " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(a.FatoraID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
                " ISNULL(a.TreeID,0) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
                " N'Invoice' AS ActionType, N'فتح المستند' AS ActionCaption" & vbLf &
                "FROM TblFatora a" & vbLf &
                "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
                "WHERE ISNULL(a.Del,0)<>1 AND a.DocumentDateSadad IS NOT NULL AND a.DocumentDateSadad BETWEEN " & SqlDate(Date.Today) & " AND " & SqlDate(toDate) & sheetFilter & scope & vbLf &
                "ORDER BY a.DocumentDateSadad, a.FatoraID DESC")

            ' Type 13 sheets are loaded separately so this query runs only when at least one is
            ' allowed. A type 13 document due today appears both here and under DeliveryToday,
            ' since that list also includes type 13.
            Dim tempPurchaseSheets As List(Of Integer) = LoadAllowedSheetIds(13)
            If tempPurchaseSheets.Count > 0 Then
                TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                    " N'Notification' AS AlertKind, N'Documents' AS DomainKey, N'TempPurchaseReceipt' AS CategoryKey," & vbLf &
                    " 1 AS Severity," & vbLf &
                    " N'استلام مشتريات مبدئية' AS Title," & vbLf &
                    " ISNULL(s.SheetName, N'مشتريات مبدئية') + N' حان تاريخ استلامها رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo), N''), CONVERT(nvarchar(30), a.FatoraID)) AS AlertText," & vbLf &
                    " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.FatoraAlbaqy, ISNULL(a.FatoraAlsafy,0)) AS decimal(18,3)) AS AmountValue," & vbLf &
                    " a.DocumentDate, a.DocumentDateTaslem AS DueDate, DATEDIFF(DAY, GETDATE(), a.DocumentDateTaslem) AS DaysValue," & vbLf &
                    " ISNULL(a.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                    " ISNULL(a.StoreID,0) AS StoreID, " & sqlStore & " AS StoreName," & vbLf &
                    " ISNULL(a.TreeCostID,0) AS TreeCostID, " & sqlCost & " AS TreeCostName," & vbLf &
                    " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
                    " ISNULL(a.FatoraID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
                    " ISNULL(a.TreeID,0) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
                    " N'Invoice' AS ActionType, N'فتح المستند' AS ActionCaption" & vbLf &
                    "FROM TblFatora a" & vbLf &
                    "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
                    "WHERE ISNULL(a.Del,0)<>1 AND a.DocumentDateTaslem IS NOT NULL AND CAST(a.DocumentDateTaslem AS date)=CAST(GETDATE() AS date)" & SheetCondition("a", tempPurchaseSheets) & scope & vbLf &
                    "ORDER BY a.DocumentDateTaslem, a.FatoraID DESC")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds receivable aging for sales sheets (type 1) and payable aging for purchase sheets (type
    ''' 2), each only when the user has one of the matching permissions. Requires the EstehqaqDate
    ''' and FatoraAlbaqy columns.
    ''' </summary>
    Private Sub AddDueInvoiceAgingAlerts(alerts As DataTable, fromDate As Date, toDate As Date)
        If Not HasTable("TblFatora") OrElse Not HasTable("TblSheet") OrElse Not HasColumn("TblFatora", "EstehqaqDate") OrElse Not HasColumn("TblFatora", "FatoraAlbaqy") Then Exit Sub
        Dim salesSheets As List(Of Integer) = LoadAllowedSheetIds(1)
        Dim purchaseSheets As List(Of Integer) = LoadAllowedSheetIds(2)
        ' The domain key and the party caption passed here are written into the SQL as literals.
        If salesSheets.Count > 0 AndAlso HasAnyPermission("BarFatoraPay", "BarFatoraHaraka") Then AddDueInvoiceAgingForSheets(alerts, salesSheets, DomainReceivables, "Customer", "عميل", fromDate, toDate)
        If purchaseSheets.Count > 0 AndAlso HasAnyPermission("BarFatoraShra", "BarFatoraHaraka") Then AddDueInvoiceAgingForSheets(alerts, purchaseSheets, DomainPayables, "Supplier", "مورد", fromDate, toDate)
    End Sub

    ''' <summary>
    ''' Builds one aging query for the given sheets. ageDays is the number of days since
    ''' EstehqaqDate and is positive once overdue. The buckets are: over 90 is BadDebt, 0 is
    ''' DueToday, 1-30, 31-60 and 61-90 are Overdue, and negative (not yet due) is DueSoon.
    ''' CategoryName maps each prefixed key to its caption.
    ''' </summary>
    Private Sub AddDueInvoiceAgingForSheets(alerts As DataTable, sheetIds As List(Of Integer), domainKey As String, categoryPrefix As String, partyCaption As String, fromDate As Date, toDate As Date)
        ' Also guards direct calls; AddDueInvoiceAgingAlerts checks the count before calling.
        If sheetIds Is Nothing OrElse sheetIds.Count = 0 Then Exit Sub
        Dim sqlName As String = UserNameSelect("a.SaveUser")
        Dim sqlStore As String = StoreNameSelect("a.StoreID")
        Dim sqlCost As String = TreeCostNameSelect("a.TreeCostID")
        Dim sheetFilter As String = SheetCondition("a", sheetIds)
        Dim scope As String = InvoiceScopeCondition("a")
        ' Casting both sides to date drops the time, so an EstehqaqDate of yesterday 23:00 gives
        ' 1.
        Dim ageDays As String = "DATEDIFF(DAY, CAST(a.EstehqaqDate AS date), CAST(GETDATE() AS date))"
        ' With prefix Customer, ageDays 45 gives CustomerOverdue31To60 and ageDays -3 gives
        ' CustomerDueSoon.
        Dim categoryExpr As String = "CASE WHEN " & ageDays & ">90 THEN N'" & categoryPrefix & "BadDebt' WHEN " & ageDays & "=0 THEN N'" & categoryPrefix & "DueToday' WHEN " & ageDays & " BETWEEN 1 AND 30 THEN N'" & categoryPrefix & "Overdue1To30' WHEN " & ageDays & " BETWEEN 31 AND 60 THEN N'" & categoryPrefix & "Overdue31To60' WHEN " & ageDays & " BETWEEN 61 AND 90 THEN N'" & categoryPrefix & "Overdue61To90' ELSE N'" & categoryPrefix & "DueSoon' END"
        Dim titleExpr As String = "CASE WHEN " & ageDays & ">90 THEN N'دين متعثر' WHEN " & ageDays & "=0 THEN N'مستحق اليوم' WHEN " & ageDays & " BETWEEN 1 AND 30 THEN N'متأخر 1-30 يوم' WHEN " & ageDays & " BETWEEN 31 AND 60 THEN N'متأخر 31-60 يوم' WHEN " & ageDays & " BETWEEN 61 AND 90 THEN N'متأخر 61-90 يوم' ELSE N'استحقاق قريب' END"
        ' Payables swap only the titles; the category keys still come from the prefix.
        If String.Equals(domainKey, DomainPayables, StringComparison.OrdinalIgnoreCase) Then titleExpr = "CASE WHEN " & ageDays & ">90 THEN N'التزام مورد متعثر' WHEN " & ageDays & "=0 THEN N'التزام مستحق اليوم' WHEN " & ageDays & " BETWEEN 1 AND 30 THEN N'التزام مورد متأخر 1-30 يوم' WHEN " & ageDays & " BETWEEN 31 AND 60 THEN N'التزام مورد متأخر 31-60 يوم' WHEN " & ageDays & " BETWEEN 61 AND 90 THEN N'التزام مورد متأخر 61-90 يوم' ELSE N'التزام مورد قريب' END"

        ' Due-today and overdue rows are Warnings with severity 2, rising to 3 past 90 days; rows
        ' not yet due are Notifications with severity 1. Only FatoraType 1 invoices that are
        ' neither pending nor deleted and whose due date lies in the range count. AmountValue is
        ' the absolute remaining balance. Rows sort with bad debt first, then due and overdue,
        ' then upcoming.
        TryAddFromSql(alerts, "SELECT TOP 500" & vbLf &
            " CASE WHEN " & ageDays & ">=0 THEN N'Warning' ELSE N'Notification' END AS AlertKind," & vbLf &
            " N'" & domainKey & "' AS DomainKey, " & categoryExpr & " AS CategoryKey," & vbLf &
            " CASE WHEN " & ageDays & ">90 THEN 3 WHEN " & ageDays & ">=31 THEN 2 WHEN " & ageDays & ">=0 THEN 2 ELSE 1 END AS Severity," & vbLf &
            " " & titleExpr & " AS Title," & vbLf &
            " N'" & partyCaption & "' + N' - ' + ISNULL(s.SheetName, N'فاتورة') + N' رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo), N''), CONVERT(nvarchar(30), a.FatoraID)) AS AlertText," & vbLf &
            " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ABS(ISNULL(a.FatoraAlbaqy,0)) AS decimal(18,3)) AS AmountValue," & vbLf &
            " a.DocumentDate, a.EstehqaqDate AS DueDate, " & ageDays & " AS DaysValue," & vbLf &
            " ISNULL(a.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
            " ISNULL(a.StoreID,0) AS StoreID, " & sqlStore & " AS StoreName," & vbLf &
            " ISNULL(a.TreeCostID,0) AS TreeCostID, " & sqlCost & " AS TreeCostName," & vbLf &
            " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
            " ISNULL(a.FatoraID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
            " ISNULL(a.TreeID,0) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
            " N'Invoice' AS ActionType, N'فتح الفاتورة' AS ActionCaption" & vbLf &
            "FROM TblFatora a" & vbLf &
            "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
            "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.FatoraType,0)=1" & vbLf &
            "  AND a.EstehqaqDate IS NOT NULL AND CAST(a.EstehqaqDate AS date) BETWEEN " & SqlDate(fromDate) & " AND " & SqlDate(toDate) & sheetFilter & scope & vbLf &
            "ORDER BY CASE WHEN " & ageDays & ">90 THEN 0 WHEN " & ageDays & ">=0 THEN 1 ELSE 2 END, a.EstehqaqDate, ABS(ISNULL(a.FatoraAlbaqy,0)) DESC")
    End Sub

    ''' <summary>
    ''' Adds DataQuality alerts for TblEsal receipts: pending ones, recently deleted ones and, when
    ''' both party columns exist, ones missing a party. Requires one of the receipt permissions and
    ''' at least one allowed sheet of type 8, 9 or 12.
    ''' </summary>
    Private Sub AddReceiptAlerts(alerts As DataTable, fromDate As Date, toDate As Date)
        If HasTable("TblEsal") AndAlso HasTable("TblSheet") AndAlso HasAnyPermission("BarEsalQabd", "BarEsalSarf", "BarEsalTahweel", "BarEsalHaraka") Then
            Dim allowedSheets As List(Of Integer) = LoadAllowedSheetIds(8, 9, 12)
            ' An empty sheet list exits before any of the three queries runs.
            If allowedSheets.Count = 0 Then Exit Sub
            Dim sheetFilter As String = SheetCondition("a", allowedSheets)
            Dim scope As String = ReceiptScopeCondition("a")
            Dim sqlName As String = UserNameSelect("a.SaveUser")
            Dim sqlCost As String = TreeCostNameSelect("ISNULL(a.TreeCostID, ISNULL(a.TreeCostID_ma, a.TreeCostID_da))")
            ' ملحوظة «عبر الويب» للمستندات القادمة من الاتصال
            Dim webSuffix As String = WebOriginSuffix("a.DocumentType", "a.EsalID", If(HasColumn("TblEsal", "OfflineRef"), "a.OfflineRef", ""))

            ' Pending receipts are not limited by the date range, and DueDate equals the document
            ' date.
            TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                " N'Warning' AS AlertKind, N'DataQuality' AS DomainKey, N'PendingReceipt' AS CategoryKey, 2 AS Severity," & vbLf &
                " N'إيصال معلق' AS Title," & vbLf &
                " ISNULL(s.SheetName, N'إيصال') + N' معلق رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo), N''), CONVERT(nvarchar(30), a.EsalID))" & webSuffix & " AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.EsalAlQema, ISNULL(a.EsalAlQema_ma,0)) AS decimal(18,3)) AS AmountValue," & vbLf &
                " a.DocumentDate, a.DocumentDate AS DueDate, DATEDIFF(DAY, a.DocumentDate, GETDATE()) AS DaysValue," & vbLf &
                " ISNULL(a.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
                " ISNULL(a.TreeCostID, ISNULL(a.TreeCostID_ma, a.TreeCostID_da)) AS TreeCostID, " & sqlCost & " AS TreeCostName," & vbLf &
                " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(a.EsalID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
                " ISNULL(a.TreeID_ma, ISNULL(a.TreeID_da,0)) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
                " N'Receipt' AS ActionType, N'فتح الإيصال' AS ActionCaption" & vbLf &
                "FROM TblEsal a" & vbLf &
                "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
                "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)=1" & sheetFilter & scope & vbLf &
                "ORDER BY a.DocumentDate DESC, a.EsalID DESC")

            ' Deleted receipts are limited only by a look-back starting 30 days before fromDate,
            ' not by toDate, and rows with no delete date are always included. A fromDate of the
            ' 31st includes deletions from the 1st onward.
            TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                " N'Warning' AS AlertKind, N'DataQuality' AS DomainKey, N'DeletedReceipt' AS CategoryKey, 2 AS Severity," & vbLf &
                " N'إيصال محذوف' AS Title," & vbLf &
                " ISNULL(s.SheetName, N'إيصال') + N' محذوف رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo), N''), CONVERT(nvarchar(30), a.EsalID)) AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.EsalAlQema, ISNULL(a.EsalAlQema_ma,0)) AS decimal(18,3)) AS AmountValue," & vbLf &
                " a.DocumentDate, a.DeleteDate AS DueDate, DATEDIFF(DAY, ISNULL(a.DeleteDate,a.DocumentDate), GETDATE()) AS DaysValue," & vbLf &
                " ISNULL(a.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
                " ISNULL(a.TreeCostID, ISNULL(a.TreeCostID_ma, a.TreeCostID_da)) AS TreeCostID, " & sqlCost & " AS TreeCostName," & vbLf &
                " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(a.EsalID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
                " ISNULL(a.TreeID_ma, ISNULL(a.TreeID_da,0)) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
                " N'Receipt' AS ActionType, N'مراجعة الإيصال' AS ActionCaption" & vbLf &
                "FROM TblEsal a" & vbLf &
                "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
                "WHERE ISNULL(a.Del,0)=1 AND (a.DeleteDate IS NULL OR a.DeleteDate>=" & SqlDate(fromDate.AddDays(-30D)) & ")" & sheetFilter & scope & vbLf &
                "ORDER BY ISNULL(a.DeleteDate,a.DocumentDate) DESC, a.EsalID DESC")

            ' Flags a receipt whose TreeID_ma or TreeID_da is zero or NULL. Pending receipts are
            ' excluded here because the pending query already lists them.
            If HasColumn("TblEsal", "TreeID_ma") AndAlso HasColumn("TblEsal", "TreeID_da") Then
                TryAddFromSql(alerts, "SELECT TOP 150" & vbLf &
                    " N'Notification' AS AlertKind, N'DataQuality' AS DomainKey, N'ReceiptMissingParty' AS CategoryKey, 1 AS Severity," & vbLf &
                    " N'إيصال بلا طرف واضح' AS Title," & vbLf &
                    " ISNULL(s.SheetName, N'إيصال') + N' يحتاج مراجعة طرف الحساب رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo), N''), CONVERT(nvarchar(30), a.EsalID)) AS AlertText," & vbLf &
                    " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.EsalAlQema, ISNULL(a.EsalAlQema_ma,0)) AS decimal(18,3)) AS AmountValue," & vbLf &
                    " a.DocumentDate, a.DocumentDate AS DueDate, DATEDIFF(DAY, a.DocumentDate, GETDATE()) AS DaysValue," & vbLf &
                    " ISNULL(a.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                    " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
                    " ISNULL(a.TreeCostID, ISNULL(a.TreeCostID_ma, a.TreeCostID_da)) AS TreeCostID, " & sqlCost & " AS TreeCostName," & vbLf &
                    " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
                    " ISNULL(a.EsalID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
                    " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
                    " N'Receipt' AS ActionType, N'فتح الإيصال' AS ActionCaption" & vbLf &
                    "FROM TblEsal a" & vbLf &
                    "LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType" & vbLf &
                    "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)<>1" & vbLf &
                    "  AND (ISNULL(a.TreeID_ma,0)=0 OR ISNULL(a.TreeID_da,0)=0)" & sheetFilter & scope & vbLf &
                    "ORDER BY a.DocumentDate DESC, a.EsalID DESC")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds DataQuality alerts for the journal headers in TblQaidNo: pending, recently deleted,
    ''' unbalanced and missing a note. TblQaid is also required, for the balance check.
    ''' </summary>
    Private Sub AddJournalAlerts(alerts As DataTable, fromDate As Date, toDate As Date)
        If HasTable("TblQaidNo") AndAlso HasTable("TblQaid") AndAlso HasTable("TblSheet") AndAlso HasAnyPermission("BarQaidMaly", "BarQaidHaraka") Then
            Dim allowedSheets As List(Of Integer) = LoadAllowedSheetIds(11)
            ' With no allowed journal sheet, none of the four queries runs.
            If allowedSheets.Count = 0 Then Exit Sub
            Dim sheetFilter As String = SheetCondition("n", allowedSheets)
            Dim scope As String = JournalScopeCondition("n")
            Dim sqlName As String = UserNameSelect("n.SaveUser")
            ' ملحوظة «عبر الويب» للمستندات القادمة من الاتصال
            Dim webSuffix As String = WebOriginSuffix("n.DocumentType", "n.DocumentID", "")

            ' Lists pending journals without a date-range limit; DaysValue is their age in days.
            TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                " N'Warning' AS AlertKind, N'DataQuality' AS DomainKey, N'PendingJournal' AS CategoryKey, 2 AS Severity," & vbLf &
                " N'قيد معلق' AS Title," & vbLf &
                " ISNULL(s.SheetName, N'قيد مالي') + N' معلق رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), n.DocumentNo), N''), CONVERT(nvarchar(30), n.QaidID))" & webSuffix & " AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
                " n.DocumentDate, n.DocumentDate AS DueDate, DATEDIFF(DAY, n.DocumentDate, GETDATE()) AS DaysValue," & vbLf &
                " ISNULL(n.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
                " CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
                " ISNULL(s.DocumentType,11) AS DocumentType, ISNULL(n.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(n.QaidID,0) AS DocumentID, CONVERT(nvarchar(200), n.DocumentNo) AS DocumentNo," & vbLf &
                " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
                " N'Journal' AS ActionType, N'فتح القيد' AS ActionCaption" & vbLf &
                "FROM TblQaidNo n" & vbLf &
                "LEFT JOIN TblSheet s ON s.SheetID=n.DocumentType" & vbLf &
                "WHERE ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,0)=1" & sheetFilter & scope & vbLf &
                "ORDER BY n.DocumentDate DESC, n.QaidID DESC")

            ' Deleted journals use the same look-back as deleted receipts, starting 30 days before
            ' fromDate, and always include rows with no delete date.
            TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                " N'Warning' AS AlertKind, N'DataQuality' AS DomainKey, N'DeletedJournal' AS CategoryKey, 2 AS Severity," & vbLf &
                " N'قيد محذوف' AS Title," & vbLf &
                " ISNULL(s.SheetName, N'قيد مالي') + N' محذوف رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), n.DocumentNo), N''), CONVERT(nvarchar(30), n.QaidID)) AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
                " n.DocumentDate, n.DeleteDate AS DueDate, DATEDIFF(DAY, ISNULL(n.DeleteDate,n.DocumentDate), GETDATE()) AS DaysValue," & vbLf &
                " ISNULL(n.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
                " CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
                " ISNULL(s.DocumentType,11) AS DocumentType, ISNULL(n.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(n.QaidID,0) AS DocumentID, CONVERT(nvarchar(200), n.DocumentNo) AS DocumentNo," & vbLf &
                " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
                " N'Journal' AS ActionType, N'مراجعة القيد' AS ActionCaption" & vbLf &
                "FROM TblQaidNo n" & vbLf &
                "LEFT JOIN TblSheet s ON s.SheetID=n.DocumentType" & vbLf &
                "WHERE ISNULL(n.Del,0)=1 AND (n.DeleteDate IS NULL OR n.DeleteDate>=" & SqlDate(fromDate.AddDays(-30D)) & ")" & sheetFilter & scope & vbLf &
                "ORDER BY ISNULL(n.DeleteDate,n.DocumentDate) DESC, n.QaidID DESC")

            ' Joins the journal lines and groups them per header. A header is unbalanced when the
            ' absolute sum of ma minus da exceeds 0.01; ma 100 against da 99.5 gives AmountValue
            ' 0.5 at severity 3. CountValue is the number of lines. Every plain column in the
            ' SELECT appears in GROUP BY, so adding a new one needs it there too.
            TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                " N'Warning' AS AlertKind, N'DataQuality' AS DomainKey, N'UnbalancedJournal' AS CategoryKey, 3 AS Severity," & vbLf &
                " N'قيد غير متوازن' AS Title," & vbLf &
                " ISNULL(s.SheetName, N'قيد مالي') + N' غير متوازن رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), n.DocumentNo), N''), CONVERT(nvarchar(30), n.QaidID)) AS AlertText," & vbLf &
                " CAST(COUNT(q.IDNumber) AS decimal(18,3)) AS CountValue, CAST(ABS(ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0)) AS decimal(18,3)) AS AmountValue," & vbLf &
                " n.DocumentDate, n.DocumentDate AS DueDate, DATEDIFF(DAY, n.DocumentDate, GETDATE()) AS DaysValue," & vbLf &
                " ISNULL(n.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
                " CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
                " ISNULL(s.DocumentType,11) AS DocumentType, ISNULL(n.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(n.QaidID,0) AS DocumentID, CONVERT(nvarchar(200), n.DocumentNo) AS DocumentNo," & vbLf &
                " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
                " N'Journal' AS ActionType, N'فتح القيد' AS ActionCaption" & vbLf &
                "FROM TblQaidNo n" & vbLf &
                "JOIN TblQaid q ON q.QaidID=n.QaidID" & vbLf &
                "LEFT JOIN TblSheet s ON s.SheetID=n.DocumentType" & vbLf &
                "WHERE ISNULL(n.Del,0)<>1" & sheetFilter & scope & vbLf &
                "GROUP BY n.QaidID, n.DocumentNo, n.DocumentType, n.DocumentDate, n.SaveUser, s.SheetName, s.DocumentType" & vbLf &
                "HAVING ABS(ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0))>0.01" & vbLf &
                "ORDER BY n.DocumentDate DESC, n.QaidID DESC")

            ' Lists non-pending journals whose QaidNote is NULL, empty or only spaces, capped at
            ' 100.
            TryAddFromSql(alerts, "SELECT TOP 100" & vbLf &
                " N'Notification' AS AlertKind, N'DataQuality' AS DomainKey, N'JournalNote' AS CategoryKey, 1 AS Severity," & vbLf &
                " N'قيد بلا بيان' AS Title," & vbLf &
                " ISNULL(s.SheetName, N'قيد مالي') + N' يحتاج بيان رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), n.DocumentNo), N''), CONVERT(nvarchar(30), n.QaidID)) AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
                " n.DocumentDate, n.DocumentDate AS DueDate, DATEDIFF(DAY, n.DocumentDate, GETDATE()) AS DaysValue," & vbLf &
                " ISNULL(n.SaveUser,0) AS UserNo, " & sqlName & " AS UserName," & vbLf &
                " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
                " CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
                " ISNULL(s.DocumentType,11) AS DocumentType, ISNULL(n.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(n.QaidID,0) AS DocumentID, CONVERT(nvarchar(200), n.DocumentNo) AS DocumentNo," & vbLf &
                " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
                " N'Journal' AS ActionType, N'فتح القيد' AS ActionCaption" & vbLf &
                "FROM TblQaidNo n" & vbLf &
                "LEFT JOIN TblSheet s ON s.SheetID=n.DocumentType" & vbLf &
                "WHERE ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,0)<>1 AND ISNULL(NULLIF(LTRIM(RTRIM(n.QaidNote)),N''),N'')=N''" & sheetFilter & scope & vbLf &
                "ORDER BY n.DocumentDate DESC, n.QaidID DESC")
        End If
    End Sub

    ''' <summary>
    ''' Inventory alerts need one of the item permissions, and each query also needs its own tables.
    ''' AddUnderCostAlerts runs inside the same permission check.
    ''' </summary>
    Private Sub AddInventoryAlerts(alerts As DataTable, toDate As Date)
        If HasAnyPermission("BarItem", "BarItemHaraka", "BarMakhzonHaraka", "BarItemMelsavel") Then
            ' The store filter is built once for the low-stock query; the expiry query builds its
            ' own on sd.StoreID.
            Dim storeCondition As String = StoreScopeCondition("si.StoreID")
            If HasTable("TblStoreItem") AndAlso HasTable("TblItem") Then
                ' A negative balance gives severity 3; a balance at or below a non-zero
                ' ItemMelsavelLow gives severity 2. CountValue holds StoreMelsavel and AmountValue holds
                ' ItemMelsavelLow, not money. The st.StoreID>0 test drops rows whose store is not
                ' found, despite the LEFT JOIN.
                TryAddFromSql(alerts, "SELECT TOP 300" & vbLf &
                    " N'Warning' AS AlertKind, N'Inventory' AS DomainKey, N'LowStock' AS CategoryKey," & vbLf &
                    " CASE WHEN ISNULL(si.StoreMelsavel,0)<0 THEN 3 ELSE 2 END AS Severity," & vbLf &
                    " CASE WHEN ISNULL(si.StoreMelsavel,0)<0 THEN N'رصيد مخزن سالب' ELSE N'رصيد تحت حد الطلب' END AS Title," & vbLf &
                    " ISNULL(i.ItemName,N'صنف') + N' في ' + ISNULL(st.StoreName,N'المخزن') AS AlertText," & vbLf &
                    " CAST(ISNULL(si.StoreMelsavel,0) AS decimal(18,3)) AS CountValue, CAST(ISNULL(i.ItemMelsavelLow,0) AS decimal(18,3)) AS AmountValue," & vbLf &
                    " CAST(NULL AS date) AS DocumentDate, CAST(GETDATE() AS date) AS DueDate, CAST(0 AS int) AS DaysValue," & vbLf &
                    " CAST(0 AS int) AS UserNo, N'' AS UserName," & vbLf &
                    " ISNULL(si.StoreID,0) AS StoreID, ISNULL(st.StoreName,N'') AS StoreName," & vbLf &
                    " CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
                    " CAST(0 AS int) AS DocumentType, CAST(0 AS int) AS SheetID, CAST(0 AS int) AS DocumentID, N'' AS DocumentNo," & vbLf &
                    " CAST(0 AS int) AS TreeID, ISNULL(si.ItemID,0) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
                    " N'ItemMovement' AS ActionType, N'فتح حركة الصنف' AS ActionCaption" & vbLf &
                    "FROM TblStoreItem si" & vbLf &
                    "JOIN TblItem i ON i.ItemID=si.ItemID" & vbLf &
                    "LEFT JOIN TblStore st ON st.StoreID=si.StoreID" & vbLf &
                    "WHERE ISNULL(i.Del,0)<>1 AND st.StoreID>0 AND (ISNULL(si.StoreMelsavel,0)<0 OR (ISNULL(i.ItemMelsavelLow,0)<>0 AND ISNULL(si.StoreMelsavel,0)<=ISNULL(i.ItemMelsavelLow,0)))" & storeCondition & vbLf &
                    "ORDER BY CASE WHEN ISNULL(si.StoreMelsavel,0)<0 THEN 0 ELSE 1 END, i.ItemName, st.StoreName")
            End If

            If HasTable("TblSlahiaDate") AndAlso HasTable("TblItem") Then
                ' Reads batches with stock left and an expiry on or before toDate. Already expired
                ' is a Warning with severity 3; not yet expired is a Notification with severity 2.
                ' CountValue is SlahiaMelsavel.
                TryAddFromSql(alerts, "SELECT TOP 300" & vbLf &
                    " CASE WHEN sd.SlahiaDate<CAST(GETDATE() AS date) THEN N'Warning' ELSE N'Notification' END AS AlertKind, N'Inventory' AS DomainKey, N'Expiry' AS CategoryKey," & vbLf &
                    " CASE WHEN sd.SlahiaDate<CAST(GETDATE() AS date) THEN 3 ELSE 2 END AS Severity," & vbLf &
                    " CASE WHEN sd.SlahiaDate<CAST(GETDATE() AS date) THEN N'صلاحية منتهية' ELSE N'صلاحية قريبة' END AS Title," & vbLf &
                    " ISNULL(i.ItemName,N'صنف') + N' - ' + ISNULL(st.StoreName,N'المخزن') AS AlertText," & vbLf &
                    " CAST(ISNULL(sd.SlahiaMelsavel,0) AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
                    " CAST(NULL AS date) AS DocumentDate, sd.SlahiaDate AS DueDate, DATEDIFF(DAY, CAST(GETDATE() AS date), sd.SlahiaDate) AS DaysValue," & vbLf &
                    " CAST(0 AS int) AS UserNo, N'' AS UserName," & vbLf &
                    " ISNULL(sd.StoreID,0) AS StoreID, ISNULL(st.StoreName,N'') AS StoreName," & vbLf &
                    " CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
                    " CAST(0 AS int) AS DocumentType, CAST(0 AS int) AS SheetID, CAST(0 AS int) AS DocumentID, N'' AS DocumentNo," & vbLf &
                    " CAST(0 AS int) AS TreeID, ISNULL(sd.ItemID,0) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
                    " N'ItemMovement' AS ActionType, N'فتح حركة الصنف' AS ActionCaption" & vbLf &
                    "FROM TblSlahiaDate sd" & vbLf &
                    "JOIN TblItem i ON i.ItemID=sd.ItemID" & vbLf &
                    "LEFT JOIN TblStore st ON st.StoreID=sd.StoreID" & vbLf &
                    "WHERE ISNULL(i.Del,0)<>1 AND st.StoreID>0 AND ISNULL(sd.SlahiaMelsavel,0)>0 AND sd.SlahiaDate<=" & SqlDate(toDate) & StoreScopeCondition("sd.StoreID") & vbLf &
                    "ORDER BY sd.SlahiaDate, i.ItemName")
            End If

            ' Requires the ItemWarning column, which is one of the prefilled keys.
            If HasTable("TblItem") AndAlso HasColumn("TblItem", "ItemWarning") Then
                ' Lists items with non-blank ItemWarning text, cut to 250 characters. No store or
                ' owner scope applies to this query.
                TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                    " N'Notification' AS AlertKind, N'Inventory' AS DomainKey, N'ItemWarning' AS CategoryKey, 1 AS Severity," & vbLf &
                    " N'ملاحظة صنف' AS Title," & vbLf &
                    " ISNULL(i.ItemName,N'صنف') + N' : ' + LEFT(ISNULL(i.ItemWarning,N''), 250) AS AlertText," & vbLf &
                    " CAST(1 AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
                    " CAST(NULL AS date) AS DocumentDate, CAST(GETDATE() AS date) AS DueDate, CAST(0 AS int) AS DaysValue," & vbLf &
                    " CAST(0 AS int) AS UserNo, N'' AS UserName," & vbLf &
                    " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
                    " CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
                    " CAST(0 AS int) AS DocumentType, CAST(0 AS int) AS SheetID, CAST(0 AS int) AS DocumentID, N'' AS DocumentNo," & vbLf &
                    " CAST(0 AS int) AS TreeID, ISNULL(i.ItemID,0) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
                    " N'ItemCard' AS ActionType, N'فتح بطاقة الصنف' AS ActionCaption" & vbLf &
                    "FROM TblItem i" & vbLf &
                    "WHERE ISNULL(i.Del,0)<>1 AND ISNULL(NULLIF(LTRIM(RTRIM(i.ItemWarning)),N''),N'')<>N''" & vbLf &
                    "ORDER BY i.ItemID DESC")
            End If

            ' Checks its own cost-visibility and permission rules before querying.
            AddUnderCostAlerts(alerts)
        End If
    End Sub

    ''' <summary>
    ''' Finds sales invoice lines sold below their recorded cost. Requires cost visibility and one
    ''' of three permissions. AmountValue is the loss per unit.
    ''' </summary>
    Private Sub AddUnderCostAlerts(alerts As DataTable)
        If Not (CanViewCostAndProfit() AndAlso HasAnyPermission("BarFatoraHaraka", "BarMojmalDakhl", "BarFinalReport")) Then Exit Sub
        ' Returns without querying when any of the three joined tables is missing.
        If Not HasTable("TblFatoraHaraka") OrElse Not HasTable("TblFatora") OrElse Not HasTable("TblSheet") Then Exit Sub

        ' Only sales sheets, document type 1, are checked.
        Dim salesSheets As List(Of Integer) = LoadAllowedSheetIds(1)
        If salesSheets.Count = 0 Then Exit Sub

        ' The unit selling price is Sar divided by UnitKmia, or Sar itself when UnitKmia is 0 or
        ' NULL. Sar 120 with UnitKmia 12 gives 10, so an ItemCost of 11 yields AmountValue 1.
        Dim sellUnitExpr As String = "CASE WHEN ISNULL(h.UnitKmia,0)=0 THEN ISNULL(h.Sar,0) ELSE ISNULL(h.Sar,0)/NULLIF(h.UnitKmia,0) END"
        Dim itemNameExpr As String = "ISNULL(i.ItemName, ISNULL(h.ItemName,N'صنف')) + N' في ' + ISNULL(s.SheetName,N'فاتورة') + N' رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), f.DocumentNo),N''),CONVERT(nvarchar(30),f.FatoraID))"
        ' The scope combines the sales sheet list, the invoice owner, store and cost-centre
        ' conditions on the header, and store and cost-centre filters on the line.
        Dim scope As String = SheetCondition("f", salesSheets) & InvoiceScopeCondition("f") & StoreScopeCondition("h.StoreID") & TreeCostScopeCondition("h.TreeCostID")

        ' Joining on both FatoraID and DocumentType ties each line to its own header. Lines with
        ' an ItemCost of 0 or less are skipped, and so are pending or deleted invoices.
        TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
            " N'Warning' AS AlertKind, N'Inventory' AS DomainKey, N'UnderCost' AS CategoryKey, 2 AS Severity," & vbLf &
            " N'بيع أقل من التكلفة' AS Title," & vbLf &
            " " & itemNameExpr & " AS AlertText," & vbLf &
            " CAST(ISNULL(h.Kmia,0) AS decimal(18,3)) AS CountValue, CAST(ISNULL(h.ItemCost,0)-(" & sellUnitExpr & ") AS decimal(18,3)) AS AmountValue," & vbLf &
            " f.DocumentDate, f.DocumentDate AS DueDate, DATEDIFF(DAY, f.DocumentDate, GETDATE()) AS DaysValue," & vbLf &
            " ISNULL(f.SaveUser,0) AS UserNo, " & UserNameSelect("f.SaveUser") & " AS UserName," & vbLf &
            " ISNULL(h.StoreID,0) AS StoreID, " & StoreNameSelect("h.StoreID") & " AS StoreName," & vbLf &
            " ISNULL(h.TreeCostID,0) AS TreeCostID, " & TreeCostNameSelect("h.TreeCostID") & " AS TreeCostName," & vbLf &
            " ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(f.DocumentType,0) AS SheetID," & vbLf &
            " ISNULL(f.FatoraID,0) AS DocumentID, CONVERT(nvarchar(200), f.DocumentNo) AS DocumentNo," & vbLf &
            " ISNULL(f.TreeID,0) AS TreeID, ISNULL(h.ItemID,0) AS ItemID, ISNULL(h.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
            " N'Invoice' AS ActionType, N'فتح الفاتورة' AS ActionCaption" & vbLf &
            "FROM TblFatoraHaraka h" & vbLf &
            "JOIN TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType" & vbLf &
            "LEFT JOIN TblSheet s ON s.SheetID=f.DocumentType" & vbLf &
            "LEFT JOIN TblItem i ON i.ItemID=h.ItemID" & vbLf &
            "WHERE ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(h.ItemCost,0)>0" & vbLf &
            "  AND (" & sellUnitExpr & ")<ISNULL(h.ItemCost,0)" & scope & vbLf &
            "ORDER BY f.DocumentDate DESC, f.FatoraID DESC")
    End Sub

    Private Sub AddWorkOrderAlerts(alerts As DataTable, toDate As Date)
        ' Applies the same owner, branch, store and cost-centre scope as the work-order reminders,
        ' without a date-range limit.
        If HasTable("TblGarmetraAmal") AndAlso CanShowDomain(DomainWorkOrders) Then
            ' Work orders in state 0 or 1 whose GarmetraAmalDateFinish is before now; DaysValue is the
            ' number of days late.
            TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
                " N'Warning' AS AlertKind, N'WorkOrders' AS DomainKey, N'LateWorkOrder' AS CategoryKey, 3 AS Severity," & vbLf &
                " N'أمر عمل متأخر' AS Title," & vbLf &
                " N'أمر عمل رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo),N''), CONVERT(nvarchar(30), a.GarmetraAmalID)) + N' تجاوز تاريخ الإنهاء' AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.Sum,0) AS decimal(18,3)) AS AmountValue," & vbLf &
                " a.DocumentDate, a.GarmetraAmalDateFinish AS DueDate, DATEDIFF(DAY, a.GarmetraAmalDateFinish, GETDATE()) AS DaysValue," & vbLf &
                " ISNULL(a.SaveUser,0) AS UserNo, " & UserNameSelect("a.SaveUser") & " AS UserName," & vbLf &
                " ISNULL(a.StoreID,0) AS StoreID, " & StoreNameSelect("a.StoreID") & " AS StoreName," & vbLf &
                " ISNULL(a.TreeCostID,0) AS TreeCostID, " & TreeCostNameSelect("a.TreeCostID") & " AS TreeCostName," & vbLf &
                " 7777 AS DocumentType, 7777 AS SheetID, ISNULL(a.GarmetraAmalID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
                " ISNULL(a.TreeID,0) AS TreeID, ISNULL(a.ItemID,0) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
                " N'WorkOrder' AS ActionType, N'فتح أمر العمل' AS ActionCaption" & vbLf &
                "FROM TblGarmetraAmal a" & vbLf &
                "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.GarmetraAmalState,0) IN (0,1) AND a.GarmetraAmalDateFinish IS NOT NULL AND a.GarmetraAmalDateFinish<GETDATE()" & DocumentOwnerScopeCondition("a") & StoreScopeCondition("a.StoreID") & TreeCostScopeCondition("a.TreeCostID") & vbLf &
                "ORDER BY a.GarmetraAmalDateFinish, a.GarmetraAmalID DESC")
        End If
    End Sub

    ''' <summary>
    ''' Shift alerts group pending or deleted invoices by ShiftID over a window starting 30 days
    ''' before fromDate. Room alerts list FatoraType 2 documents past their checkout date with no
    ''' real checkout on or after it.
    ''' </summary>
    Private Sub AddShiftAndRoomAlerts(alerts As DataTable, fromDate As Date, toDate As Date)
        ' Requires the ShiftID column, so schemas without shifts produce no shift rows.
        If CanShowDomain(DomainShifts) AndAlso HasTable("TblFatora") AndAlso HasColumn("TblFatora", "ShiftID") Then
            ' Produces one row per shift. CountValue is the number of such documents, and the
            ' dates come from the latest one.
            TryAddFromSql(alerts, "SELECT TOP 50" & vbLf &
                " N'Warning' AS AlertKind, N'Shifts' AS DomainKey, N'ShiftPendingDocuments' AS CategoryKey, 2 AS Severity," & vbLf &
                " N'حركات وردية تحتاج مراجعة' AS Title," & vbLf &
                " N'وردية رقم ' + CONVERT(nvarchar(30), ISNULL(a.ShiftID,0)) + N' تحتوي مستندات معلقة أو محذوفة' AS AlertText," & vbLf &
                " CAST(COUNT(*) AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
                " MAX(a.DocumentDate) AS DocumentDate, MAX(a.DocumentDate) AS DueDate, DATEDIFF(DAY, MAX(a.DocumentDate), GETDATE()) AS DaysValue," & vbLf &
                " CAST(0 AS int) AS UserNo, N'' AS UserName," & vbLf &
                " CAST(0 AS int) AS StoreID, N'' AS StoreName," & vbLf &
                " CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
                " CAST(0 AS int) AS DocumentType, CAST(0 AS int) AS SheetID, CAST(0 AS int) AS DocumentID, N'' AS DocumentNo," & vbLf &
                " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
                " N'ShiftAnalysis' AS ActionType, N'فتح تحليل الوردية' AS ActionCaption" & vbLf &
                "FROM TblFatora a" & vbLf &
                "WHERE ISNULL(a.ShiftID,0)<>0 AND (ISNULL(a.DocumentWait,0)=1 OR ISNULL(a.Del,0)=1)" & vbLf &
                "  AND (a.DocumentDate IS NULL OR a.DocumentDate>=" & SqlDate(fromDate.AddDays(-30D)) & ")" & InvoiceScopeCondition("a") & vbLf &
                "GROUP BY a.ShiftID" & vbLf &
                "HAVING COUNT(*)>0" & vbLf &
                "ORDER BY MAX(a.DocumentDate) DESC")
        End If

        If CanShowDomain(DomainRooms) AndAlso HasTable("TblFatora") AndAlso HasColumn("TblFatora", "CheckOutDate") AndAlso HasAnyPermission("BarRoomHaraka", "BarFatoraHajez", "BarFatoraPay") Then
            ' A stay is late when CheckOutDate is before today and RealCheckOutDate is missing or
            ' earlier than CheckOutDate. A checkout yesterday with no real checkout gives
            ' DaysValue 1 and severity 3. DocumentType is the constant 1 on these rows.
            TryAddFromSql(alerts, "SELECT TOP 100" & vbLf &
                " N'Warning' AS AlertKind, N'Rooms' AS DomainKey, N'RoomCheckout' AS CategoryKey, 3 AS Severity," & vbLf &
                " N'حجز غرفة تجاوز الخروج' AS Title," & vbLf &
                " N'حجز/فاتورة رقم ' + ISNULL(NULLIF(CONVERT(nvarchar(200), a.DocumentNo),N''), CONVERT(nvarchar(30), a.FatoraID)) + N' تجاوز تاريخ الخروج' AS AlertText," & vbLf &
                " CAST(1 AS decimal(18,3)) AS CountValue, CAST(ISNULL(a.FatoraAlbaqy,0) AS decimal(18,3)) AS AmountValue," & vbLf &
                " a.DocumentDate, a.CheckOutDate AS DueDate, DATEDIFF(DAY, a.CheckOutDate, GETDATE()) AS DaysValue," & vbLf &
                " ISNULL(a.SaveUser,0) AS UserNo, " & UserNameSelect("a.SaveUser") & " AS UserName," & vbLf &
                " ISNULL(a.StoreID,0) AS StoreID, " & StoreNameSelect("a.StoreID") & " AS StoreName," & vbLf &
                " ISNULL(a.TreeCostID,0) AS TreeCostID, " & TreeCostNameSelect("a.TreeCostID") & " AS TreeCostName," & vbLf &
                " CAST(1 AS int) AS DocumentType, ISNULL(a.DocumentType,0) AS SheetID," & vbLf &
                " ISNULL(a.FatoraID,0) AS DocumentID, CONVERT(nvarchar(200), a.DocumentNo) AS DocumentNo," & vbLf &
                " ISNULL(a.TreeID,0) AS TreeID, CAST(0 AS int) AS ItemID, ISNULL(a.GarmetraAmalID,0) AS GarmetraAmalID," & vbLf &
                " N'Invoice' AS ActionType, N'فتح الحجز' AS ActionCaption" & vbLf &
                "FROM TblFatora a" & vbLf &
                "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.FatoraType,0)=2 AND a.CheckOutDate IS NOT NULL" & vbLf &
                "  AND a.CheckOutDate<CAST(GETDATE() AS date) AND (a.RealCheckOutDate IS NULL OR a.RealCheckOutDate<a.CheckOutDate)" & InvoiceScopeCondition("a") & vbLf &
                "ORDER BY a.CheckOutDate, a.FatoraID DESC")
        End If
    End Sub

    ''' <summary>
    ''' Returns the caption expression followed by ' - ' and up to 250 characters of ReminderNote,
    ''' when the column exists and the note is not blank, as a single SQL string expression.
    ''' </summary>
    Private Function ReminderNoteExpression(aliasName As String, tableName As String, documentCaptionExpression As String) As String
        If Not HasColumn(tableName, "ReminderNote") Then Return documentCaptionExpression
        Return documentCaptionExpression & " + " &
            "CASE WHEN ISNULL(NULLIF(LTRIM(RTRIM(" & aliasName & ".ReminderNote)),N''),N'')<>N'' " &
            "THEN N' - ' + LEFT(" & aliasName & ".ReminderNote,250) ELSE N'' END"
    End Function

    ' شرط استبعاد التذكير المفتوح (ReminderOpenedDate/ReminderOpenedUser) —
    ' بدون العمودين لا يُستبعد شيء، ويعود التذكير بعد تعديل لاحق للمستند.
    Private Function ReminderNotOpenedCondition(aliasName As String, tableName As String) As String
        ' Builds, for example, ' AND (a.ReminderOpenedDate IS NULL OR (a.EditDate IS NOT NULL AND
        ' a.EditDate>a.ReminderOpenedDate) OR ...)'. Each extra clause appears only when its
        ' columns exist, so on a table without EditDate an opened reminder stays hidden even after
        ' edits.
        If Not (HasColumn(tableName, "ReminderOpenedDate") AndAlso HasColumn(tableName, "ReminderOpenedUser")) Then Return ""
        Dim sql As String = " AND (" & aliasName & ".ReminderOpenedDate IS NULL"
        If HasColumn(tableName, "EditDate") Then
            sql &= " OR (" & aliasName & ".EditDate IS NOT NULL AND " & aliasName & ".EditDate>" & aliasName & ".ReminderOpenedDate)"
            If HasColumn(tableName, "EditTime") AndAlso HasColumn(tableName, "ReminderOpenedTime") Then
                ' A same-day edit compares EditTime, cut to whole seconds, with
                ' ReminderOpenedTime. A missing opened time counts as midnight, so any edit later
                ' that day brings the reminder back.
                Dim timeCondition As String = " OR (" & aliasName & ".EditDate IS NOT NULL AND " & aliasName & ".EditDate=" & aliasName & ".ReminderOpenedDate AND CONVERT(time(0)," & aliasName & ".EditTime)>ISNULL(" & aliasName & ".ReminderOpenedTime,CAST('00:00:00' AS time)))"
                sql &= timeCondition
            End If
        End If
        Return sql & ")"
    End Function

    ''' <summary>
    ''' Single funnel for the SQL-based alerts. In badge mode it only records the SQL. Otherwise it
    ''' runs the query through VelratoReadOnlyDataLoader and imports every row. A failing query is
    ''' swallowed, so that source contributes nothing while the other sources still load.
    ''' </summary>
    Private Sub TryAddFromSql(alerts As DataTable, sql As String)
        If _badgeSqlCollector IsNot Nothing Then
            _badgeSqlCollector.Add(sql)
            Return
        End If
        Try
            Dim dt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable(sql, 45)
            For Each dr As DataRow In dt.Rows
                ImportAlertRow(alerts, dr)
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Copies ReviewReminderID, which AddAlert does not carry, onto the row just added.
    ''' </summary>
    Friend Sub ImportManufacturingReviewAlert(alerts As DataTable, source As DataRow)
        ImportAlertRow(alerts, source)
        alerts.Rows(alerts.Rows.Count - 1)("ReviewReminderID") = source("ReviewReminderID")
    End Sub

    ''' <summary>
    ''' Copies BackdatedReminderID, which AddAlert does not carry, onto the row just added.
    ''' </summary>
    Friend Sub ImportBackdatedCostAlert(alerts As DataTable, source As DataRow)
        ImportAlertRow(alerts, source)
        alerts.Rows(alerts.Rows.Count - 1)("BackdatedReminderID") = source("BackdatedReminderID")
    End Sub

    ''' <summary>
    ''' Maps a source row that uses the fixed column aliases onto AddAlert, with defaults for
    ''' missing or NULL fields: AlertKind Notification, DomainKey System, Severity 1, ActionType
    ''' None, and 0 for numbers. A misspelt alias in any feeding query silently becomes the default.
    ''' </summary>
    Private Sub ImportAlertRow(alerts As DataTable, source As DataRow)
        AddAlert(alerts, SafeString(source, "AlertKind", AlertKindNotification), SafeString(source, "DomainKey", DomainSystem),
                 SafeString(source, "CategoryKey"), SafeInt(source, "Severity", 1), SafeString(source, "Title"),
                 SafeString(source, "AlertText"), SafeDecimal(source, "CountValue", 0D), SafeDecimal(source, "AmountValue", 0D),
                 SafeNullableDate(source, "DocumentDate"), SafeNullableDate(source, "DueDate"), SafeInt(source, "DaysValue", 0),
                 SafeInt(source, "UserNo", 0), SafeString(source, "UserName"), SafeInt(source, "StoreID", 0), SafeString(source, "StoreName"),
                 SafeInt(source, "TreeCostID", 0), SafeString(source, "TreeCostName"), SafeInt(source, "DocumentType", 0), SafeInt(source, "SheetID", 0),
                 SafeInt(source, "DocumentID", 0), SafeString(source, "DocumentNo"), SafeInt(source, "TreeID", 0), SafeInt(source, "ItemID", 0),
                 SafeInt(source, "GarmetraAmalID", 0), SafeString(source, "ActionType", "None"), SafeString(source, "ActionCaption"), SafeString(source, "ActionKey"))
    End Sub

    ''' <summary>
    ''' Appends one normalised row. The kind is folded to Warning or Notification, severity is
    ''' clamped to 1..3 (5 becomes 3, 0 becomes 1), dates are cut to their date part, and null
    ''' strings are stored as empty. Display names are looked up from the keys here, so the SQL
    ''' never supplies them.
    ''' </summary>
    Private Sub AddAlert(alerts As DataTable, alertKind As String, domainKey As String, categoryKey As String,
                         severity As Integer, title As String, alertText As String, countValue As Decimal,
                         amountValue As Decimal, documentDate As Nullable(Of Date), dueDate As Nullable(Of Date),
                         daysValue As Integer, userNo As Integer, userName As String, storeId As Integer,
                         storeName As String, treeCostId As Integer, treeCostName As String, documentType As Integer,
                         sheetId As Integer, documentId As Integer, documentNo As String, treeId As Integer,
                         itemId As Integer, garmetraAmalId As Integer, actionType As String, actionCaption As String,
                         Optional actionKey As String = "")
        If alerts Is Nothing Then Return
        Dim row As DataRow = alerts.NewRow()
        ' Temporary value; NumberAndSort assigns the real sequence.
        row("IDNumber") = 0
        ' The comparison is exact and case-sensitive, so 'warning' becomes Notification.
        row("AlertKind") = If(alertKind = AlertKindWarning, AlertKindWarning, AlertKindNotification)
        row("AlertKindName") = If(alertKind = AlertKindWarning, "تحذير", "إشعار")
        row("DomainKey") = If(domainKey, "")
        row("DomainName") = DomainName(domainKey)
        row("CategoryKey") = If(categoryKey, "")
        row("CategoryName") = CategoryName(categoryKey)
        ' Clamped here so that every SeverityName and every count rule sees only 1, 2 or 3.
        row("Severity") = Math.Max(1, Math.Min(3, severity))
        row("SeverityName") = SeverityName(Math.Max(1, Math.Min(3, severity)))
        row("Title") = If(title, "")
        row("AlertText") = If(alertText, "")
        row("CountValue") = countValue
        row("AmountValue") = amountValue
        ' A missing date leaves the column DBNull instead of writing a default date.
        If documentDate.HasValue Then row("DocumentDate") = documentDate.Value.Date
        If dueDate.HasValue Then row("DueDate") = dueDate.Value.Date
        row("DaysValue") = daysValue
        row("UserNo") = userNo
        row("UserName") = If(userName, "")
        row("StoreID") = storeId
        row("StoreName") = If(storeName, "")
        row("TreeCostID") = treeCostId
        row("TreeCostName") = If(treeCostName, "")
        row("DocumentType") = documentType
        row("SheetID") = sheetId
        row("DocumentID") = documentId
        row("DocumentNo") = If(documentNo, "")
        row("TreeID") = treeId
        row("ItemID") = itemId
        row("GarmetraAmalID") = garmetraAmalId
        ' ActionType becomes None only when it is Nothing; an empty string stays empty.
        row("ActionType") = If(actionType, "None")
        row("ActionCaption") = If(actionCaption, "")
        row("ActionKey") = If(actionKey, "")
        alerts.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Sorts by severity from high to low, then earliest due date, then newest document, and
    ''' refills the same table in that order with IDNumber 1, 2, 3 and so on. The DataTable object
    ''' and its schema stay the same, but DataRow references taken before the call are detached by
    ''' Clear.
    ''' </summary>
    Private Sub NumberAndSort(alerts As DataTable)
        If alerts Is Nothing Then Exit Sub
        Dim view As New DataView(alerts)
        view.Sort = "Severity DESC, DueDate ASC, DocumentDate DESC"
        Dim sorted As DataTable = view.ToTable()
        ' Rows are copied out by ToTable before the Clear, so clearing does not lose them.
        alerts.Clear()
        Dim index As Integer = 1
        For Each row As DataRow In sorted.Rows
            Dim newRow As DataRow = alerts.NewRow()
            For Each column As DataColumn In alerts.Columns
                newRow(column.ColumnName) = row(column.ColumnName)
            Next
            ' Numbering follows the sorted order, starting at 1.
            newRow("IDNumber") = index
            alerts.Rows.Add(newRow)
            index += 1
        Next
    End Sub

    ''' <summary>
    ''' Returns the Arabic display name for each domain key. Unknown keys get a general caption, so
    ''' BuildSummaryTable can still name them.
    ''' </summary>
    Private Function DomainName(domainKey As String) As String
        Select Case If(domainKey, "")
            Case DomainSystem : Return "إشعارات النظام"
            Case DomainDocuments : Return "المستندات والتحصيل"
            Case DomainReminders : Return "تذكيرات المستندات"
            Case DomainReceivables : Return "التحصيل والديون"
            Case DomainPayables : Return "التزامات الموردين"
            Case DomainDataQuality : Return "نواقص بيانات مالية"
            Case DomainInventory : Return "المخزون والصلاحية"
            Case DomainWorkOrders : Return "أوامر العمل والإنتاج"
            Case DomainShifts : Return "الورديات"
            Case DomainRooms : Return "الغرف"
            Case DomainSync : Return "المزامنة"
            Case Else : Return "عام"
        End Select
    End Function

    ''' <summary>
    ''' Returns the Arabic caption for each category key. An unknown key is shown as the key itself;
    ''' StoredReminder, for example, has no entry here.
    ''' </summary>
    Private Function CategoryName(categoryKey As String) As String
        Select Case If(categoryKey, "")
            Case "License" : Return "الترخيص"
            Case "Agreement" : Return "اتفاقية الاستخدام"
            Case "PendingInvoice" : Return "مستندات معلقة"
            Case "DeletedInvoice" : Return "مستندات محذوفة"
            Case "DeliveryToday" : Return "تسليم/استلام اليوم"
            Case "DeliveryOverdue" : Return "تسليم متأخر"
            Case "PaymentDate" : Return "تواريخ سداد"
            Case "TempPurchaseReceipt" : Return "استلام مشتريات"
            Case "DocumentReminder" : Return "تذكيرات المستندات"
            Case "ManufacturingReview" : Return "مراجعة التصنيع"
            Case "CustomerDueSoon" : Return "ذمم قريبة"
            Case "CustomerDueToday" : Return "مستحق اليوم"
            Case "CustomerOverdue1To30" : Return "متأخر 1-30 يوم"
            Case "CustomerOverdue31To60" : Return "متأخر 31-60 يوم"
            Case "CustomerOverdue61To90" : Return "متأخر 61-90 يوم"
            Case "CustomerBadDebt" : Return "ديون متعثرة"
            Case "SupplierDueSoon" : Return "التزامات قريبة"
            Case "SupplierDueToday" : Return "التزامات اليوم"
            Case "SupplierOverdue1To30" : Return "موردين 1-30 يوم"
            Case "SupplierOverdue31To60" : Return "موردين 31-60 يوم"
            Case "SupplierOverdue61To90" : Return "موردين 61-90 يوم"
            Case "SupplierBadDebt" : Return "التزامات متعثرة"
            Case "PendingReceipt" : Return "إيصالات معلقة"
            Case "DeletedReceipt" : Return "إيصالات محذوفة"
            Case "ReceiptMissingParty" : Return "إيصالات ناقصة الطرف"
            Case "PendingJournal" : Return "قيود معلقة"
            Case "DeletedJournal" : Return "قيود محذوفة"
            Case "UnbalancedJournal" : Return "قيود غير متوازنة"
            Case "JournalNote" : Return "بيانات ناقصة"
            Case "LowStock" : Return "حد الطلب"
            Case "Expiry" : Return "الصلاحية"
            Case "ItemWarning" : Return "ملاحظات الأصناف"
            Case "UnderCost" : Return "أقل من التكلفة"
            Case "LateWorkOrder" : Return "أوامر متأخرة"
            Case "ShiftPendingDocuments" : Return "الورديات"
            Case "RoomCheckout" : Return "الغرف"
            Case "SyncFailed" : Return "طلبات مزامنة فاشلة"
            Case Else : Return If(categoryKey, "")
        End Select
    End Function

    ''' <summary>
    ''' Any value other than 2 or 3 gets the low caption. AddAlert clamps the severity before
    ''' calling.
    ''' </summary>
    Private Function SeverityName(severity As Integer) As String
        Select Case severity
            Case 3 : Return "عالية"
            Case 2 : Return "متوسطة"
            Case Else : Return "منخفضة"
        End Select
    End Function

    ''' <summary>
    ''' Returns the sheet IDs of non-deleted sheets whose DocumentType is among formTypes, or any
    ''' type when none are given. Each sheet must also pass its permission and, when the user's
    ''' group has assigned sheets, belong to that set. An empty result makes callers skip their
    ''' queries, and a read failure also gives an empty list.
    ''' </summary>
    Private Function LoadAllowedSheetIds(ParamArray formTypes As Integer()) As List(Of Integer)
        Dim result As New List(Of Integer)
        If Not HasTable("TblSheet") Then Return result
        Dim allowedFormTypes As HashSet(Of Integer) = Nothing
        If formTypes IsNot Nothing AndAlso formTypes.Length > 0 Then
            allowedFormTypes = New HashSet(Of Integer)(formTypes)
        End If
        Try
            ' All calls share one cached sheet query and filter it in memory by type.
            Dim dt As DataTable = VelratoReadOnlyDataLoader.GetCachedDataTable("AlertCenter.Sheets", "SELECT SheetID, DocumentType, TblNoName FROM TblSheet WHERE ISNULL(Del,0)<>1", 30)
            For Each dr As DataRow In dt.Rows
                Dim sheetId As Integer = SafeInt(dr, "SheetID")
                Dim documentType As Integer = SafeInt(dr, "DocumentType")
                If allowedFormTypes IsNot Nothing AndAlso Not allowedFormTypes.Contains(documentType) Then Continue For
                ' The permission depends on both DocumentType and the sheet's TblNoName.
                Dim perm As String = SheetPermissionName(documentType, SafeString(dr, "TblNoName"))
                ' IDs of 0 or less are dropped, after the permission name has been looked up.
                If sheetId <= 0 Then Continue For
                ' An empty permission name, as for unmapped document types, means no permission
                ' check.
                If perm <> "" AndAlso Not HasPermission(perm) Then Continue For
                ' Group assignment narrows the list only when the group has at least one sheet; a
                ' group with none sees every permitted sheet.
                If HasAssignedSheetRows() AndAlso Not CurrentGroupSheetIds().Contains(sheetId) Then Continue For
                If Not result.Contains(sheetId) Then result.Add(sheetId)
            Next
        Catch
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Maps a sheet to the permission that controls it. A sheet whose TblNoName contains Esal or
    ''' Qaid is resolved first by document type 8, 9, 11 or 12, then by keywords in the name; a
    ''' TblNoName containing Qaid with type 20 gives BarQaidTaswya. Other sheets map by document
    ''' type alone, and an unmapped type returns empty.
    ''' </summary>
    Private Function SheetPermissionName(documentType As Integer, tblNoName As String) As String
        Dim name As String = If(tblNoName, "")
        If name.IndexOf("Esal", StringComparison.OrdinalIgnoreCase) >= 0 OrElse name.IndexOf("Qaid", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Select Case documentType
                Case 8 : Return "BarEsalQabd"
                Case 9 : Return "BarEsalSarf"
                Case 11 : Return "BarQaidMaly"
                Case 12 : Return "BarEsalTahweel"
            End Select
            If name.IndexOf("Qabd", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "BarEsalQabd"
            If name.IndexOf("Sarf", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "BarEsalSarf"
            If name.IndexOf("Tahweel", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "BarEsalTahweel"
            If name.IndexOf("Qaid", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "BarQaidTaswya"
        End If
        Select Case documentType
            Case 1 : Return "BarFatoraPay"
            Case 2 : Return "BarFatoraShra"
            Case 3 : Return "BarFatoraReturnPay"
            Case 4 : Return "BarFatoraReturnShra"
            Case 5 : Return "BarFatoraTempPay"
            Case 6 : Return "BarFatoraFirst"
            Case 7 : Return "BarItemJard"
            Case 24 : Return "BarItemJardMemo"
            Case 10 : Return "BarFatoraStore"
            Case 13 : Return "BarFatoraTempShra"
            Case 14 : Return "BarFatoraEntaj"
            Case 15 : Return "BarFatoraSarf"
            Case 16 : Return "BarFatoraEstelam"
            Case 17 : Return "BarFatoraGarmetraPayNo"
            Case 18 : Return "BarFatoraGarmetraShraNo"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns a DocumentType IN filter on the given alias.
    ''' </summary>
    Private Function SheetCondition(aliasName As String, ids As List(Of Integer)) As String
        ' ' AND 1=0' for an empty list makes the query return nothing instead of failing on an
        ' empty IN list.
        If ids Is Nothing OrElse ids.Count = 0 Then Return " AND 1=0"
        Return " AND " & aliasName & ".DocumentType IN (" & JoinIntegers(ids) & ")"
    End Function

    ''' <summary>
    ''' Invoice scope starts with owner and branch, allowing reservations. For a user fixed to one
    ''' store or cost centre (ChangeStore or ChangeTreeCost equal to 0), it then requires the main,
    ''' from or to column to match. Store 3 adds ' AND (ISNULL(a.StoreID,0)=3 OR
    ''' ISNULL(a.FromStoreID,0)=3 OR ISNULL(a.ToStoreID,0)=3)'.
    ''' </summary>
    Private Function InvoiceScopeCondition(aliasName As String) As String
        Dim sql As New StringBuilder()
        sql.Append(DocumentOwnerScopeCondition(aliasName, True))
        Dim storeId As Integer = CurrentStoreId()
        ' A missing ChangeStore column defaults to 1, which means no store restriction.
        If storeId > 0 AndAlso UserSecurityValue("ChangeStore", 1) = 0 Then
            sql.Append(" AND (ISNULL(" & aliasName & ".StoreID,0)=" & storeId.ToString(CultureInfo.InvariantCulture) &
                       " OR ISNULL(" & aliasName & ".FromStoreID,0)=" & storeId.ToString(CultureInfo.InvariantCulture) &
                       " OR ISNULL(" & aliasName & ".ToStoreID,0)=" & storeId.ToString(CultureInfo.InvariantCulture) & ")")
        End If
        Dim treeCostId As Integer = CurrentTreeCostId()
        If treeCostId > 0 AndAlso UserSecurityValue("ChangeTreeCost", 1) = 0 Then
            sql.Append(" AND (ISNULL(" & aliasName & ".TreeCostID,0)=" & treeCostId.ToString(CultureInfo.InvariantCulture) &
                       " OR ISNULL(" & aliasName & ".FromTreeCostID,0)=" & treeCostId.ToString(CultureInfo.InvariantCulture) &
                       " OR ISNULL(" & aliasName & ".ToTreeCostID,0)=" & treeCostId.ToString(CultureInfo.InvariantCulture) & ")")
        End If
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Receipt scope is owner and branch without the reservation exception, plus a cost-centre
    ''' match on any of the three receipt cost-centre columns. Receipts get no store filter.
    ''' </summary>
    Private Function ReceiptScopeCondition(aliasName As String) As String
        Dim sql As New StringBuilder()
        sql.Append(DocumentOwnerScopeCondition(aliasName, False))
        Dim treeCostId As Integer = CurrentTreeCostId()
        If treeCostId > 0 AndAlso UserSecurityValue("ChangeTreeCost", 1) = 0 Then
            sql.Append(" AND (ISNULL(" & aliasName & ".TreeCostID,0)=" & treeCostId.ToString(CultureInfo.InvariantCulture) &
                       " OR ISNULL(" & aliasName & ".TreeCostID_ma,0)=" & treeCostId.ToString(CultureInfo.InvariantCulture) &
                       " OR ISNULL(" & aliasName & ".TreeCostID_da,0)=" & treeCostId.ToString(CultureInfo.InvariantCulture) & ")")
        End If
        Return sql.ToString()
    End Function

    ' نطاق اليومية: مالك المستند مع شرط الفرع.
    Private Function JournalScopeCondition(aliasName As String) As String
        ' Journals use the plain owner and branch condition, with no store or cost-centre filter.
        Return DocumentOwnerScopeCondition(aliasName, False)
    End Function

    Private Function DocumentOwnerScopeCondition(aliasName As String, Optional includeReservation As Boolean = False) As String
        ' Appends whatever VelratoBranchScope returns for the row's BranchID to the owner filter.
        Return OwnerOnlyScopeCondition(aliasName, includeReservation) & VelratoBranchScope.DocumentCondition(aliasName & ".BranchID")
    End Function

    ' يضيف الحجوزات في الفواتير (الحجز من أي مستخدم مسموح به).
    Private Function OwnerOnlyScopeCondition(aliasName As String, Optional includeReservation As Boolean = False) As String
        ' There is no owner filter for user number 0, nor for a user whose ShowAllDocument is
        ' non-zero or missing (the default is 1). Otherwise only the user's own documents pass:
        ' user 7 gives ' AND ISNULL(a.SaveUser,0)=7'.
        If CurrentUserNo() = 0 Then Return ""
        If UserSecurityValue("ShowAllDocument", 1) <> 0 Then Return ""
        ' With includeReservation, FatoraType 2 rows pass for every user as well as the user's own
        ' documents.
        If includeReservation Then Return " AND (ISNULL(" & aliasName & ".SaveUser,0)=" & CurrentUserNo().ToString(CultureInfo.InvariantCulture) & " OR ISNULL(" & aliasName & ".FatoraType,0)=2)"
        Return " AND ISNULL(" & aliasName & ".SaveUser,0)=" & CurrentUserNo().ToString(CultureInfo.InvariantCulture)
    End Function

    Private Function StoreScopeCondition(storeExpression As String) As String
        Dim storeId As Integer = CurrentStoreId()
        ' Restricts to the user's store only when a store is set and ChangeStore is 0. Store 4 on
        ' 'si.StoreID' gives ' AND ISNULL(si.StoreID,0)=4'.
        If storeId <= 0 OrElse UserSecurityValue("ChangeStore", 1) <> 0 Then Return ""
        Return " AND ISNULL(" & storeExpression & ",0)=" & storeId.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Function TreeCostScopeCondition(treeCostExpression As String) As String
        Dim treeCostId As Integer = CurrentTreeCostId()
        ' Same rule for cost centres, using ChangeTreeCost.
        If treeCostId <= 0 OrElse UserSecurityValue("ChangeTreeCost", 1) <> 0 Then Return ""
        Return " AND ISNULL(" & treeCostExpression & ",0)=" & treeCostId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns True for user number 0 without checking anything. For other users it returns True
    ''' when any listed name passes HasPermission, and False for an empty list.
    ''' </summary>
    Private Function HasAnyPermission(ParamArray permissionNames As String()) As Boolean
        If CurrentUserNo() = 0 Then Return True
        For Each permissionName As String In permissionNames
            If HasPermission(permissionName) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Blank names pass. The module-availability check runs before the user-0 shortcut, so a
    ''' permission whose module is unavailable is denied even for user 0 when HasPermission is
    ''' called directly. Otherwise the user row's column decides, defaulting to 1 (granted) when the
    ''' column is missing.
    ''' </summary>
    Private Function HasPermission(permissionName As String) As Boolean
        If String.IsNullOrWhiteSpace(permissionName) Then Return True
        If Not VelratoModuleAccessService.PermissionAvailable(permissionName) Then
            Return False
        End If
        If CurrentUserNo() = 0 Then Return True
        Return UserSecurityValue(permissionName, 1) <> 0
    End Function


    ''' <summary>
    ''' Cost and profit are visible unless ShowSarPay is 0 or HideFatoraDetails is non-zero; user
    ''' number 0 always sees them. Missing columns default to visible.
    ''' </summary>
    Private Function CanViewCostAndProfit() As Boolean
        If CurrentUserNo() = 0 Then Return True
        If UserSecurityValue("ShowSarPay", 1) = 0 Then Return False
        If UserSecurityValue("HideFatoraDetails", 0) <> 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' True when the user's group has any sheet assigned, which switches on sheet filtering in
    ''' LoadAllowedSheetIds.
    ''' </summary>
    Private Function HasAssignedSheetRows() As Boolean
        Return CurrentGroupSheetIds().Count > 0
    End Function

    ''' <summary>
    ''' Loads the set once per LoadAlerts run (ClearRuntimeCaches resets the flag) and then returns
    ''' the same set. A user with no group, or a database without TblGroupAndSheet, gets an empty
    ''' set, meaning no group restriction.
    ''' </summary>
    Private Function CurrentGroupSheetIds() As HashSet(Of Integer)
        If AssignedSheetIdsLoaded AndAlso AssignedSheetIds IsNot Nothing Then Return AssignedSheetIds
        AssignedSheetIds = New HashSet(Of Integer)()
        ' The flag is set before the query, so a failed read leaves an empty set for the rest of
        ' the run instead of retrying on every call.
        AssignedSheetIdsLoaded = True

        Dim groupNo As Integer = CurrentGroupNo()
        If groupNo <= 0 OrElse Not HasTable("TblGroupAndSheet") Then Return AssignedSheetIds
        Try
            ' The cache key includes the group number, so each group's list is cached separately.
            Dim dt As DataTable = VelratoReadOnlyDataLoader.GetCachedDataTable("AlertCenter.GroupSheets." & groupNo.ToString(CultureInfo.InvariantCulture), "SELECT DISTINCT SheetID FROM TblGroupAndSheet WHERE GroupNo=" & groupNo.ToString(CultureInfo.InvariantCulture) & " AND ISNULL(SheetID,0)>0", 30)
            For Each dr As DataRow In dt.Rows
                Dim sheetId As Integer = SafeInt(dr, "SheetID")
                If sheetId > 0 Then AssignedSheetIds.Add(sheetId)
            Next
        Catch
        End Try
        Return AssignedSheetIds
    End Function

    ''' <summary>
    ''' Called at the start of each LoadAlerts while the lock is held, so every probe and the group
    ''' set are rebuilt for that load.
    ''' </summary>
    Private Sub ClearRuntimeCaches()
        TableCache.Clear()
        ColumnCache.Clear()
        AssignedSheetIdsLoaded = False
        AssignedSheetIds = Nothing
    End Sub

    ''' <summary>
    ''' Answers most schema probes with one read of INFORMATION_SCHEMA. Table rows are tagged T,
    ''' column rows C, and sila_web objects are kept apart. Every name in SchemaPrefillTableNames
    ''' and SchemaPrefillColumnKeys is then cached as True or False. If the read fails, nothing is
    ''' cached and each probe queries on its own.
    ''' </summary>
    Private Sub PrefillSchemaProbeCaches()
        Dim tableNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim columnNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim webTableNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim webColumnNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Try
            Dim dt As DataTable = VelratoReadOnlyDataLoader.GetCachedDataTable("AlertCenter.SchemaPrefill",
                "SELECT N'T' AS ProbeKind, TABLE_SCHEMA AS ProbeSchema, TABLE_NAME AS ProbeName, N'' AS ProbeDetail" &
                " FROM INFORMATION_SCHEMA.TABLES" &
                " WHERE TABLE_NAME IN (N'TblGarmetraAmal',N'TblEsal',N'TblFatora',N'TblFatoraHaraka',N'TblFinancialTxn',N'TblGroupAndSheet',N'TblItem',N'TblQaid',N'TblQaidNo',N'TblReminder',N'TblSheet',N'TblSlahiaDate',N'TblStore',N'TblStoreItem',N'TblTreeCost',N'TblUser')" &
                " OR (TABLE_SCHEMA=N'sila_web' AND TABLE_NAME IN (N'Request',N'DocumentOrigin'))" &
                " UNION ALL" &
                " SELECT N'C', TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME" &
                " FROM INFORMATION_SCHEMA.COLUMNS" &
                " WHERE (TABLE_NAME IN (N'TblGarmetraAmal',N'TblEsal',N'TblFatora',N'TblFinancialTxn',N'TblItem',N'TblProgSetting',N'TblQaidNo',N'TblReminder')" &
                " AND COLUMN_NAME IN (N'AgrementReadUser',N'CheckOutDate',N'EstehqaqDate',N'FatoraAlbaqy',N'ItemWarning',N'OfflineRef',N'RecipientDoneAt',N'ReminderDate',N'ShiftID',N'TreeID_da',N'TreeID_ma'))" &
                " OR (TABLE_SCHEMA=N'sila_web' AND TABLE_NAME=N'Request' AND COLUMN_NAME=N'OfflineRef')", 30)
            ' A Nothing result leaves the caches empty, so the probes fall back to one query per
            ' name.
            If dt Is Nothing Then Exit Sub
            For Each dr As DataRow In dt.Rows
                Dim objectName As String = SafeString(dr, "ProbeName").Trim()
                Dim detailName As String = SafeString(dr, "ProbeDetail").Trim()
                Dim webObject As Boolean = String.Equals(SafeString(dr, "ProbeSchema"), "sila_web", StringComparison.OrdinalIgnoreCase)
                If objectName = "" Then Continue For
                If SafeString(dr, "ProbeKind") = "T" Then
                    ' Web rows go into separate sets because they are cached under the object: and
                    ' column: keys read by HasSchemaObject and HasSchemaColumn.
                    If webObject Then webTableNames.Add(objectName) Else tableNames.Add(objectName)
                ElseIf detailName <> "" Then
                    If webObject Then
                        webColumnNames.Add(objectName & "." & detailName)
                    Else
                        columnNames.Add(objectName & "." & detailName)
                    End If
                End If
            Next
            ' Absence is cached too, so a missing table is answered False without another query.
            For Each tableName In SchemaPrefillTableNames
                TableCache(tableName) = tableNames.Contains(tableName)
            Next
            For Each cacheKey In SchemaPrefillColumnKeys
                ColumnCache(cacheKey) = columnNames.Contains(cacheKey)
            Next
            ' These keys must match the ones HasSchemaObject and HasSchemaColumn build, that is
            ' 'object:' or 'column:' followed by the qualified name.
            TableCache("object:sila_web.Request") = webTableNames.Contains("Request")
            TableCache("object:sila_web.DocumentOrigin") = webTableNames.Contains("DocumentOrigin")
            ColumnCache("column:sila_web.Request.OfflineRef") = webColumnNames.Contains("Request.OfflineRef")
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Adds failed sync requests received in the last 24 hours (UTC), whatever the requested range.
    ''' Requires the Sync domain and the sila_web.Request table.
    ''' </summary>
    Private Sub AddSyncAlerts(alerts As DataTable)
        If Not CanShowDomain(DomainSync) OrElse Not HasSchemaObject("sila_web.Request") Then Exit Sub
        ' originRef is either the OfflineRef column or a typed NULL expression, so the CASE in the
        ' query shows an offline reference only when one exists.
        Dim originRef As String = If(HasSchemaColumn("sila_web.Request", "OfflineRef"), "r.OfflineRef", "CAST(NULL AS nvarchar(40))")

        ' طلب مزامنة فشل فعلاً.
        TryAddFromSql(alerts, "SELECT TOP 200" & vbLf &
            " N'Warning' AS AlertKind, N'Sync' AS DomainKey, N'SyncFailed' AS CategoryKey, 2 AS Severity," & vbLf &
            " N'طلب مزامنة فشل' AS Title," & vbLf &
            " N'لم يُحفظ في سيلا: ' + " & SilaWebSyncCenterService.KindLabelSql("r.Kind") & " + ISNULL(N' — ' + r.ErrorCode, N'') +" & vbLf &
            " CASE WHEN " & originRef & " IS NULL THEN N'' ELSE N' (بلا اتصال ' + " & originRef & " + N')' END AS AlertText," & vbLf &
            " CAST(1 AS decimal(18,3)) AS CountValue, CAST(0 AS decimal(18,3)) AS AmountValue," & vbLf &
            " CAST(r.ReceivedUtc AS date) AS DocumentDate, CAST(ISNULL(r.ProcessedUtc, r.ReceivedUtc) AS date) AS DueDate, 0 AS DaysValue," & vbLf &
            " CONVERT(int, r.UserNo) AS UserNo, " & UserNameSelect("r.UserNo") & " AS UserName," & vbLf &
            " CAST(0 AS int) AS StoreID, N'' AS StoreName, CAST(0 AS int) AS TreeCostID, N'' AS TreeCostName," & vbLf &
            " CAST(0 AS int) AS DocumentType, CAST(0 AS int) AS SheetID, CAST(0 AS int) AS DocumentID, CONVERT(nvarchar(200), ISNULL(" & originRef & ", N'')) AS DocumentNo," & vbLf &
            " CAST(0 AS int) AS TreeID, CAST(0 AS int) AS ItemID, CAST(0 AS int) AS GarmetraAmalID," & vbLf &
            " N'SyncRequest' AS ActionType, N'فتح مركز المزامنة' AS ActionCaption, CONVERT(nvarchar(36), r.RequestID) AS ActionKey" & vbLf &
            "FROM sila_web.Request r" & vbLf &
            "WHERE r.State='failed' AND r.ReceivedUtc>=DATEADD(hour,-24,SYSUTCDATETIME())" & vbLf &
            "ORDER BY r.ReceivedUtc DESC")
    End Sub

    ' ملحوظة «عبر الويب» لمستند وصل من الويب — عبر DocumentOrigin أو عمود OfflineRef.
    ' يُرجع '' عند غيابهما.
    Private Function WebOriginSuffix(sheetExpression As String, idExpression As String, offlineRefExpression As String) As String
        ' Returns a SQL fragment starting with ' + ', to be appended to a caption. With
        ' DocumentOrigin present, the first origin row for the sheet and ID decides: a linked
        ' request with an OfflineRef shows that reference, otherwise the web caption is shown.
        ' With no origin row, the OfflineRef text is used, or empty.
        Dim refPart As String = If(offlineRefExpression = "", "", "CASE WHEN " & offlineRefExpression & " IS NULL OR " & offlineRefExpression & "=N'' THEN N'' ELSE N' (بلا اتصال ' + " & offlineRefExpression & " + N')' END")
        ' Without DocumentOrigin only the OfflineRef part can apply, and an empty
        ' offlineRefExpression then yields an empty string.
        If Not HasSchemaObject("sila_web.DocumentOrigin") Then Return If(refPart = "", "", " + " & refPart)
        Dim originRef As String = If(HasSchemaColumn("sila_web.Request", "OfflineRef"), "r.OfflineRef", "CAST(NULL AS nvarchar(40))")
        ' The LEFT JOIN keeps an origin row without a matching request, which then shows the plain
        ' web caption.
        Dim fromWeb As String = "(SELECT TOP(1) CASE WHEN " & originRef & " IS NULL THEN N' (من الويب)' ELSE N' (بلا اتصال ' + " & originRef & " + N')' END FROM sila_web.DocumentOrigin o LEFT JOIN sila_web.Request r ON r.RequestID=o.RequestID WHERE o.SheetID=" & sheetExpression & " AND o.DocumentID=" & idExpression & ")"
        ' ISNULL falls back to the OfflineRef text when no origin row exists for the document.
        Return " + ISNULL(" & fromWeb & ", " & If(refPart = "", "N''", refPart) & ")"
    End Function

    ' كاش وجود كائن «Schema.Table» في قاعدة العميل عبر OBJECT_ID.
    ' يناظر HasTable لكنه يتعدّى INFORMATION_SCHEMA (لجداول sila_web).
    Private Function HasSchemaObject(qualifiedName As String) As Boolean
        ' Checks with OBJECT_ID, which accepts the schema-qualified name. The result, including
        ' False, is cached under an object: key until the next LoadAlerts.
        Dim cacheKey As String = "object:" & qualifiedName
        If TableCache.ContainsKey(cacheKey) Then Return TableCache(cacheKey)
        Dim objectExists As Boolean = False
        Try
            ' SqlText doubles any quote in the name before it is embedded in the N'' literal.
            objectExists = SafeObjectDecimal(VelratoReadOnlyDataLoader.GetCachedScalar("AlertCenter.Object." & qualifiedName, "SELECT CASE WHEN OBJECT_ID(N'" & SqlText(qualifiedName) & "') IS NULL THEN 0 ELSE 1 END", 30)) > 0D
        Catch
            objectExists = False
        End Try
        TableCache(cacheKey) = objectExists
        Return objectExists
    End Function

    Private Function HasSchemaColumn(qualifiedTable As String, columnName As String) As Boolean
        ' Same pattern using COL_LENGTH, which returns NULL when either the table or the column
        ' does not exist.
        Dim cacheKey As String = "column:" & qualifiedTable & "." & columnName
        If ColumnCache.ContainsKey(cacheKey) Then Return ColumnCache(cacheKey)
        Dim columnExists As Boolean = False
        Try
            columnExists = SafeObjectDecimal(VelratoReadOnlyDataLoader.GetCachedScalar("AlertCenter.SchemaColumn." & qualifiedTable & "." & columnName, "SELECT CASE WHEN COL_LENGTH(N'" & SqlText(qualifiedTable) & "',N'" & SqlText(columnName) & "') IS NULL THEN 0 ELSE 1 END", 30)) > 0D
        Catch
            columnExists = False
        End Try
        ColumnCache(cacheKey) = columnExists
        Return columnExists
    End Function

    ''' <summary>
    ''' Matches by table name only, in any schema. Blank names return False without a query.
    ''' </summary>
    Private Function HasTable(tableName As String) As Boolean
        Dim key As String = If(tableName, "").Trim()
        If key = "" Then Return False
        If TableCache.ContainsKey(key) Then Return TableCache(key)
        Dim exists As Boolean = False
        Try
            ' A count above zero means at least one schema holds a table with this name.
            exists = SafeObjectDecimal(VelratoReadOnlyDataLoader.GetCachedScalar("AlertCenter.Table." & key, "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME=N'" & SqlText(key) & "'", 30)) > 0D
        Catch
            exists = False
        End Try
        TableCache(key) = exists
        Return exists
    End Function

    Private Function HasColumn(tableName As String, columnName As String) As Boolean
        ' The key is 'Table.Column' after trimming. When both parts are blank the key is '.', and
        ' the method returns False.
        Dim key As String = If(tableName, "").Trim() & "." & If(columnName, "").Trim()
        If key = "." Then Return False
        If ColumnCache.ContainsKey(key) Then Return ColumnCache(key)
        Dim exists As Boolean = False
        Try
            ' Like HasTable, this matches the table name in any schema.
            exists = SafeObjectDecimal(VelratoReadOnlyDataLoader.GetCachedScalar("AlertCenter.Column." & key, "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=N'" & SqlText(tableName) & "' AND COLUMN_NAME=N'" & SqlText(columnName) & "'", 30)) > 0D
        Catch
            exists = False
        End Try
        ColumnCache(key) = exists
        Return exists
    End Function

    ''' <summary>
    ''' Returns a correlated subquery for the user name, or an empty literal when TblUser is absent,
    ''' so the outer SQL is valid either way.
    ''' </summary>
    Private Function UserNameSelect(userExpression As String) As String
        If HasTable("TblUser") Then Return "ISNULL((SELECT TOP 1 UserName FROM TblUser WHERE UserNo=" & userExpression & "),N'')"
        Return "N''"
    End Function

    ''' <summary>
    ''' Same pattern for store names, with an empty literal when TblStore is absent.
    ''' </summary>
    Private Function StoreNameSelect(storeExpression As String) As String
        If HasTable("TblStore") Then Return "ISNULL((SELECT TOP 1 StoreName FROM TblStore WHERE StoreID=" & storeExpression & "),N'')"
        Return "N''"
    End Function

    ''' <summary>
    ''' Same pattern for cost-centre names, with an empty literal when TblTreeCost is absent.
    ''' </summary>
    Private Function TreeCostNameSelect(treeCostExpression As String) As String
        If HasTable("TblTreeCost") Then Return "ISNULL((SELECT TOP 1 TreeCostName FROM TblTreeCost WHERE TreeCostID=" & treeCostExpression & "),N'')"
        Return "N''"
    End Function

    ''' <summary>
    ''' Reads the user number from TelvaBexModule.User. Anything unreadable becomes 0, which the
    ''' permission helpers treat as unrestricted.
    ''' </summary>
    Private Function CurrentUserNo() As Integer
        Try
            Return CInt(Math.Truncate(SafeObjectDecimal(TelvaBexModule.User)))
        Catch
            Return 0
        End Try
    End Function

    Private Function CurrentGroupNo() As Integer
        ' The group, store and cost centre all come from the current user row and are 0 when
        ' missing.
        Return SafeRowInt(TelvaBexModule.UserDr, "GroupNo")
    End Function

    Private Function CurrentStoreId() As Integer
        Return SafeRowInt(TelvaBexModule.UserDr, "StoreID")
    End Function

    Private Function CurrentTreeCostId() As Integer
        Return SafeRowInt(TelvaBexModule.UserDr, "TreeCostID")
    End Function

    ''' <summary>
    ''' Reads a per-user setting from the user row, returning the given default when the row or
    ''' column is missing or NULL.
    ''' </summary>
    Private Function UserSecurityValue(columnName As String, defaultValue As Integer) As Integer
        Return SafeRowInt(TelvaBexModule.UserDr, columnName, defaultValue)
    End Function

    ''' <summary>
    ''' A missing column or NULL gives the default. Otherwise the value goes through
    ''' SafeObjectDecimal and is truncated toward zero, so 2.9 becomes 2 and -1.5 becomes -1. An
    ''' unparsable value becomes 0, not the default; a value too large for Integer makes CInt throw,
    ''' which returns the default.
    ''' </summary>
    Private Function SafeRowInt(row As DataRow, columnName As String, Optional defaultValue As Integer = 0) As Integer
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return defaultValue
            If row(columnName) Is DBNull.Value Then Return defaultValue
            Return CInt(Math.Truncate(SafeObjectDecimal(row(columnName))))
        Catch
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' A missing column or NULL gives the default, while an empty string stays empty.
    ''' </summary>
    Private Function SafeString(row As DataRow, columnName As String, Optional defaultValue As String = "") As String
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return defaultValue
            If row(columnName) Is DBNull.Value Then Return defaultValue
            ' Trims both ends, so a padded 'Warning ' still equals AlertKindWarning.
            Return Convert.ToString(row(columnName), CultureInfo.CurrentCulture).Trim()
        Catch
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Same conversion as SafeRowInt, applied to any row.
    ''' </summary>
    Private Function SafeInt(row As DataRow, columnName As String, Optional defaultValue As Integer = 0) As Integer
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return defaultValue
            If row(columnName) Is DBNull.Value Then Return defaultValue
            Return CInt(Math.Truncate(SafeObjectDecimal(row(columnName))))
        Catch
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Same missing and NULL handling, without truncation.
    ''' </summary>
    Private Function SafeDecimal(row As DataRow, columnName As String, Optional defaultValue As Decimal = 0D) As Decimal
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return defaultValue
            If row(columnName) Is DBNull.Value Then Return defaultValue
            Return SafeObjectDecimal(row(columnName))
        Catch
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' A CDate failure returns Nothing, the same as a missing column.
    ''' </summary>
    Private Function SafeNullableDate(row As DataRow, columnName As String) As Nullable(Of Date)
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return Nothing
            If row(columnName) Is DBNull.Value Then Return Nothing
            Return CDate(row(columnName))
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts any value to Decimal. Nothing and DBNull give 0, and Boolean True gives 1. Other
    ''' values are parsed from their invariant text first, then from their current-culture text. An
    ''' unparsable value returns 0.
    ''' </summary>
    Private Function SafeObjectDecimal(value As Object) As Decimal
        Try
            If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
            If TypeOf value Is Boolean Then Return If(CBool(value), 1D, 0D)
            Dim result As Decimal
            ' NumberStyles.Any accepts group separators and currency signs, so '1,234.5' parses as
            ' 1234.5 under the invariant culture.
            If Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, result) Then Return result
            If Decimal.TryParse(Convert.ToString(value, CultureInfo.CurrentCulture), NumberStyles.Any, CultureInfo.CurrentCulture, result) Then Return result
        Catch
        End Try
        Return 0D
    End Function

    ''' <summary>
    ''' Produces a quoted yyyy-MM-dd literal with invariant digits. The time part is dropped, so
    ''' comparisons against it treat the date as its midnight.
    ''' </summary>
    Private Function SqlDate(value As Date) As String
        Return "'" & value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can be embedded in an N'...' literal; Nothing becomes
    ''' empty.
    ''' </summary>
    Private Function SqlText(value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Joins the integers with commas using invariant digits. An empty sequence gives '0', so an IN
    ''' list is never empty.
    ''' </summary>
    Private Function JoinIntegers(values As IEnumerable(Of Integer)) As String
        Dim parts As New List(Of String)
        For Each value In values
            parts.Add(value.ToString(CultureInfo.InvariantCulture))
        Next
        If parts.Count = 0 Then Return "0"
        Return String.Join(",", parts.ToArray())
    End Function

End Module
