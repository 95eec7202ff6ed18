' Manages inventory count memo sessions: creating a draft header row, changing its classification
' level, and listing, searching and navigating sessions in TblItemJardMemo. Every entry point
' calls EnsureSchema first and then does its database work on its own connection inside a
' transaction. Access is enforced in two layers: a per-sheet check
' (EnsureSheetAllowedForCurrentUser) and a store/cost-center scope taken from the current user row
' UserDr. Writes use Serializable transactions so that checks and the write see one consistent
' state; reads use ReadCommitted and still commit at the end. Draft-only operations rely on the
' StatusDraft and StatusApproved values, which also appear as literals in the SQL text.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' Stored verbatim in SessionStatus and compared against the literal N'Draft' in several
    ''' queries below, so changing this value means changing those SQL strings as well.
    ''' </summary>
    Public Const StatusDraft As String = "Draft"
    ''' <summary>
    ''' Matched against the literal N'Approved' in the listing and search SQL; the two must stay
    ''' identical.
    ''' </summary>
    Public Const StatusApproved As String = "Approved"

    ''' <summary>
    ''' The sheet's DocumentType must equal this value before a session can be created on it, and
    ''' the same number is written to FormTypeNumber on the new header.
    ''' </summary>
    Private Const JardBaseDocumentType As Integer = 24

    ''' <summary>
    ''' Passes a null classification, so no clearance check runs and the DocumentClassification
    ''' column is left out of the insert.
    ''' </summary>
    Public Shared Function CreateSession(sheetId As Long, storeId As Long, treeCostId As Long, shiftId As Long, note As String) As Long
        Return CreateSessionWithClassification(sheetId, storeId, treeCostId, shiftId, note, Nothing)
    End Function

    ''' <summary>
    ''' Validation runs from cheapest to most expensive: clearance first, then argument ranges, then
    ''' the optional cost-center rule, and only then schema and database work. The first failure
    ''' throws, and no row is written.
    ''' </summary>
    Public Shared Function CreateSessionWithClassification(sheetId As Long, storeId As Long, treeCostId As Long, shiftId As Long, note As String, classification As SilaDocumentClassificationLevel?) As Long
        If classification.HasValue Then DemandClassification(classification.Value)
        If sheetId <= 0 Then Throw New Exception("اختر دفتر مذكرة الجرد أولاً.")
        If storeId <= 0 Then Throw New Exception("اختر مخزن الجرد أولاً.")
        ' A zero cost center is accepted unless the system setting makes the cost center
        ' mandatory.
        If IsCostCenterRequired() AndAlso treeCostId <= 0 Then Throw New Exception("مركز التكلفة مطلوب في إعدادات النظام.")

        EnsureSchema()
        Dim sessionId As Long
        Using cn As New SqlConnection(GetConnectionString())
            cn.Open()
            ' Serializable keeps the sheet row read below stable until the insert commits, so the
            ' sheet checks and the new header agree.
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.Serializable)
                Dim sheetRow = LoadSheetRow(cn, tx, sheetId)
                If sheetRow Is Nothing Then Throw New Exception("دفتر مذكرة الجرد غير موجود.")
                ' Rejects any sheet whose DocumentType is not JardBaseDocumentType, even when the
                ' sheet row exists.
                If SafeInt(sheetRow("DocumentType")) <> JardBaseDocumentType Then Throw New Exception("الدفتر المختار ليس دفتر مذكرة جرد.")
                EnsureSheetAllowedForCurrentUser(cn, tx, sheetId)

                ' A sheet store of 0 means the sheet is not tied to a store. Otherwise it must
                ' match exactly: sheet store 5 with storeId 7 throws, while sheet store 0 accepts
                ' 7.
                Dim sheetStoreId As Long = Convert.ToInt64(SafeDec(sheetRow("FatoraStoreID")))
                If sheetStoreId <> 0 AndAlso sheetStoreId <> storeId Then Throw New Exception("مخزن مذكرة الجرد يجب أن يطابق المخزن المحدد في الدفتر.")

                ' Follows the same rule as the store: a sheet cost center of 0 accepts any
                ' treeCostId, and a nonzero value must match it.
                Dim sheetTreeCostId As Long = Convert.ToInt64(SafeDec(sheetRow("FatoraTreeCostID")))
                If sheetTreeCostId <> 0 AndAlso sheetTreeCostId <> treeCostId Then Throw New Exception("مركز تكلفة مذكرة الجرد يجب أن يطابق مركز التكلفة المحدد في الدفتر.")
                ' Runs after the sheet checks and takes no connection, so it validates the
                ' caller's values against the user's scope rather than anything read in this
                ' transaction.
                EnsureUserStoreAndCostScope(storeId, treeCostId)

                ' Keys are case-insensitive column names for InsertRow. The header copies sheet,
                ' store and cost-center names at creation time, and the session always starts as
                ' StatusDraft. SkipSetItemOrHesabMelsavel becomes 1 when either the program-wide
                ' flag is on or the sheet's own flag equals 1; otherwise it is 0.
                Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"FormTypeNumber", JardBaseDocumentType},
                    {"DocumentType", sheetId},
                    {"SheetID", sheetId},
                    {"SheetName", SafeString(sheetRow("SheetName"))},
                    {"TblNoName", SafeString(sheetRow("TblNoName"))},
                    {"StopFatoraQaid", SafeDec(sheetRow("StopFatoraQaid"))},
                    {"SheetTreeID_AjezFaiedStore", SafeDec(sheetRow("TreeID_AjezFaiedStore"))},
                    {"SkipSetItemOrHesabMelsavel", If(IsProgramSkipSetItemOrHesabMelsavel() OrElse SafeDec(sheetRow("SkipSetItemOrHesabMelsavel")) = 1D, 1, 0)},
                    {"StoreID", storeId},
                    {"StoreName", LoadStoreName(cn, tx, storeId)},
                    {"TreeCostID", treeCostId},
                    {"TreeCostName", LoadTreeCostName(cn, tx, treeCostId)},
                    {"ShiftID", shiftId},
                    {"SessionStatus", StatusDraft},
                    {"CalcVersion", 3},
                    {"Note", If(note, "")},
                    {"SaveUser", CurrentUserNo()},
                    {"SaveDate", DateTime.Now.Date},
                    {"SaveTime", DateTime.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
                    {"Del", 0}
                }
                ' The column is set only when a level was supplied, so headers created through
                ' CreateSession leave it to whatever the table supplies.
                If classification.HasValue Then values("DocumentClassification") = CByte(classification.Value)

                ' The name JardSessionID is passed along so InsertRow can hand back the new row's
                ' key, which is converted to Long after commit.
                Dim newId = InsertRow(cn, tx, "TblItemJardMemo", values, "JardSessionID")
                ' If anything above throws, the Using block disposes the transaction without this
                ' commit, so the insert is not kept.
                tx.Commit()
                sessionId = Convert.ToInt64(SafeDec(newId))
            End Using
        End Using
        Return sessionId
    End Function


    ''' <summary>
    ''' Parse is called only for its effect and its return value is discarded. The level is refused
    ''' when labels are disabled, or when its byte value exceeds the current clearance; for example,
    ''' a level of 3 against a clearance of 2 throws UnauthorizedAccessException.
    ''' </summary>
    Private Shared Sub DemandClassification(level As SilaDocumentClassificationLevel)
        SilaDocumentClassification.Parse(CInt(level))
        If Not SilaDocumentClassification.LabelEnabled() OrElse CByte(level) > CByte(SilaDocumentClassification.CurrentClearance()) Then
            Throw New UnauthorizedAccessException("ليست لديك صلاحية اختيار درجة السرية المطلوبة.")
        End If
    End Sub

    ''' <summary>
    ''' Changes a draft's classification. The caller needs clearance for both the new level and the
    ''' stored one, plus the EditDraft permission on inventory.countmemo. The new level is checked
    ''' before any database access.
    ''' </summary>
    Public Shared Sub SetClassification(sessionId As Long, level As SilaDocumentClassificationLevel)
        DemandClassification(level)
        If Not SilaPermissionEvaluator.CanExecuteResource("inventory.countmemo", "EditDraft", False) Then
            Throw New UnauthorizedAccessException("ليست لديك صلاحية تعديل مذكرة الجرد.")
        End If
        EnsureSchema()
        Using cn As New SqlConnection(GetConnectionString())
            cn.Open()
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.Serializable)
                ' Loaded inside the Serializable transaction, so the draft, sheet and scope checks
                ' that follow refer to the same header state that the UPDATE acts on.
                Dim header = LoadHeader(cn, tx, sessionId, True, False)
                EnsureDraft(header)
                EnsureSheetAllowedForCurrentUser(cn, tx, header.SheetID)
                EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)
                Using existing As New SqlCommand("SELECT DocumentClassification FROM dbo.TblItemJardMemo WHERE JardSessionID=@id", cn, tx)
                    existing.Parameters.Add("@id", SqlDbType.BigInt).Value = sessionId
                    ' Demanding clearance for the current stored level stops a user from
                    ' relabelling a document classified above their own clearance.
                    DemandClassification(SilaDocumentClassification.Parse(existing.ExecuteScalar()))
                    ' The same command object is reused: @id stays in place and only @level is
                    ' added. The WHERE clause repeats the draft and not-deleted conditions so the
                    ' update touches nothing else.
                    existing.CommandText = "UPDATE dbo.TblItemJardMemo SET DocumentClassification=@level WHERE JardSessionID=@id AND SessionStatus=N'Draft' AND ISNULL(Del,0)=0"
                    existing.Parameters.Add("@level", SqlDbType.TinyInt).Value = CByte(level)
                    ' Any affected-row count other than 1 means the row no longer matches, and
                    ' throwing here skips the commit.
                    If existing.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("تغيرت حالة مذكرة الجرد. أعد فتحها.")
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns at most the 300 newest sessions within the user's store and cost-center scope, then
    ''' drops rows for sheets the user may not use. Because TOP(300) is applied before that
    ''' filtering, fewer than 300 rows can come back even when more permitted sessions exist.
    ''' </summary>
    Public Shared Function LoadSessions(Optional includeClosed As Boolean = False) As DataTable
        EnsureSchema()
        Dim sql = "SELECT TOP(300)
       JardSessionID,
       SheetID,
       SheetName,
       StoreID,
       StoreName,
       TreeCostID,
       TreeCostName,
       ShiftID,
       SessionStatus,
       CASE WHEN SessionStatus=N'Approved' AND ISNULL(ApprovedWithWarning,0)=1 THEN N'معتمدة بتحذير'
            WHEN SessionStatus=N'Draft' THEN N'مسودة'
            WHEN SessionStatus=N'Approved' THEN N'معتمدة'
            WHEN SessionStatus=N'Cancelled' THEN N'ملغاة'
            ELSE ISNULL(SessionStatus,N'') END AS SessionStatusName,
       FatoraID,
       DocumentNo,
       QaidID,
       TotalAjez,
       TotalZyada,
       TotalAjezValue,
       TotalZyadaValue,
       LineCount,
       SaveDate,
       SaveTime,
       ISNULL(ApprovedWithWarning,0) AS ApprovedWithWarning,
       ISNULL(ApprovalWarningText,N'') AS ApprovalWarningText,
       Note
FROM dbo.TblItemJardMemo WITH (NOLOCK)
WHERE ISNULL(Del,0)<>1
  AND (@assigned_store=0 OR @can_change_store=1 OR StoreID=@assigned_store)
  AND (@assigned_tree_cost=0 OR @can_change_tree_cost=1 OR TreeCostID=@assigned_tree_cost)"
        ' Unless includeClosed is set, only drafts are listed; a null SessionStatus counts as
        ' draft here.
        If Not includeClosed Then sql &= " AND ISNULL(SessionStatus,N'Draft')=N'Draft'"
        sql &= " ORDER BY JardSessionID DESC"
        Using cn As New SqlConnection(VelratoDocumentClassificationRuntime.DisplaySource(GetConnectionString()))
            cn.Open()
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                ' With no user row, assigned ids become 0 and the change flags become 1, which
                ' makes both scope predicates in the SQL true for every row. With StoreID 4 and
                ' ChangeStore 0, only store 4 rows pass.
                Dim assignedStoreId As Long = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "StoreID", 0L))
                Dim canChangeStore As Long = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeStore", 1L))
                Dim assignedTreeCostId As Long = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "TreeCostID", 0L))
                Dim canChangeTreeCost As Long = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeTreeCost", 1L))
                Dim result = ExecuteDataTable(cn, tx, sql,
                    New SqlParameter("@assigned_store", SqlDbType.BigInt) With {.Value = assignedStoreId},
                    New SqlParameter("@can_change_store", SqlDbType.BigInt) With {.Value = canChangeStore},
                    New SqlParameter("@assigned_tree_cost", SqlDbType.BigInt) With {.Value = assignedTreeCostId},
                    New SqlParameter("@can_change_tree_cost", SqlDbType.BigInt) With {.Value = canChangeTreeCost})
                ' Rows whose sheet the current user may not use are removed from the list.
                Dim allowedSheets As New Dictionary(Of Long, Boolean)()
                ' Walks backwards so RemoveAt(i) shifts only rows that have already been visited.
                ' The dictionary stores one verdict per sheet, so each distinct SheetID is checked
                ' once.
                For i As Integer = result.Rows.Count - 1 To 0 Step -1
                    Dim rowSheetId As Long = Convert.ToInt64(SafeDec(result.Rows(i)("SheetID")))
                    Dim allowed As Boolean
                    If Not allowedSheets.TryGetValue(rowSheetId, allowed) Then
                        Try
                            EnsureSheetAllowedForCurrentUser(cn, tx, rowSheetId)
                            allowed = True
                        Catch ex As Exception
                            allowed = False
                        End Try
                        allowedSheets(rowSheetId) = allowed
                    End If
                    If Not allowed Then result.Rows.RemoveAt(i)
                Next
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Search without deleted documents; see LoadSessionSearchCore for the filter rules.
    ''' </summary>
    Public Shared Function LoadSessionSearch(
        sheetId As Long,
        storeId As Long,
        status As String,
        fromDate As Date?,
        toDate As Date?
    ) As DataTable
        Return LoadSessionSearchCore(sheetId, storeId, status, fromDate, toDate, includeDeleted:=False)
    End Function

    ''' <summary>
    ''' Same search, but deleted documents are included and labelled as such in SessionStatusName.
    ''' </summary>
    Public Shared Function LoadDocumentSessionSearch(
        sheetId As Long,
        storeId As Long,
        status As String,
        fromDate As Date?,
        toDate As Date?
    ) As DataTable
        Return LoadSessionSearchCore(sheetId, storeId, status, fromDate, toDate, includeDeleted:=True)
    End Function

    Private Shared Function LoadSessionSearchCore(
        sheetId As Long,
        storeId As Long,
        status As String,
        fromDate As Date?,
        toDate As Date?,
        includeDeleted As Boolean
    ) As DataTable
        ' A sheet is mandatory. storeId 0 means all stores, and a negative storeId returns an
        ' empty table with no columns instead of throwing.
        If sheetId <= 0 OrElse storeId < 0 Then Return New DataTable()
        EnsureSchema()

        ' Only Draft or Approved (any casing) survive; every other value, including null, becomes
        ' empty, which the SQL treats as no status filter.
        status = If(status, "").Trim()
        If Not String.Equals(status, StatusDraft, StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(status, StatusApproved, StringComparison.OrdinalIgnoreCase) Then
            status = ""
        End If

        Using cn As New SqlConnection(VelratoDocumentClassificationRuntime.DisplaySource(GetConnectionString()))
            cn.Open()
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                ' An unpermitted sheet throws here, before any rows are read.
                EnsureSheetAllowedForCurrentUser(cn, tx, sheetId)
                Dim assignedStoreId As Long = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "StoreID", 0L))
                Dim canChangeStore As Long = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeStore", 1L))
                Dim assignedTreeCostId As Long = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "TreeCostID", 0L))
                Dim canChangeTreeCost As Long = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeTreeCost", 1L))
                ' When a specific store is requested, the scope check pairs it with the user's own
                ' assigned cost center, not with a value from the caller.
                If storeId > 0 Then EnsureUserStoreAndCostScope(storeId, assignedTreeCostId)

                ' Counts and totals come from the OUTER APPLY over line rows that are not deleted
                ' and have JardDone=1, not from header columns. NetAdjustmentValue is surplus
                ' value minus shortage value as stored: 50 and 120 give -70. The date range
                ' includes the whole to_date day because the filter uses SaveDate < to_date + 1
                ' day. Deleted headers pass the status-set test only when @include_deleted=1, but
                ' a non-empty @status still applies to them.
                Dim sql = "
SELECT m.JardSessionID,
       m.SessionStatus,
       CASE WHEN ISNULL(m.Del,0)=1 THEN N'مستند محذوف' WHEN m.SessionStatus=N'Approved' AND ISNULL(m.ApprovedWithWarning,0)=1 THEN N'معتمدة بتحذير'
            WHEN m.SessionStatus=N'Draft' THEN N'مسودة'
            WHEN m.SessionStatus=N'Approved' THEN N'معتمدة'
            ELSE m.SessionStatus END AS SessionStatusName,
       m.SheetID,ISNULL(m.SheetName,N'') AS SheetName,
       m.StoreID,ISNULL(m.StoreName,N'') AS StoreName,
       ISNULL(m.TreeCostID,0) AS TreeCostID,ISNULL(m.TreeCostName,N'') AS TreeCostName,
       ISNULL(m.FatoraID,0) AS FatoraID,ISNULL(m.DocumentNo,N'') AS DocumentNo,ISNULL(m.QaidID,0) AS QaidID,
       ISNULL(x.LineCount,0) AS LineCount,
       ISNULL(x.ShortageItemCount,0) AS ShortageItemCount,
       ISNULL(x.SurplusItemCount,0) AS SurplusItemCount,
       ISNULL(x.MatchedItemCount,0) AS MatchedItemCount,
       ISNULL(x.TotalAjez,0) AS TotalAjez,
       ISNULL(x.TotalZyada,0) AS TotalZyada,
       ISNULL(x.TotalAjezValue,0) AS TotalAjezValue,
       ISNULL(x.TotalZyadaValue,0) AS TotalZyadaValue,
       ISNULL(x.TotalZyadaValue,0)-ISNULL(x.TotalAjezValue,0) AS NetAdjustmentValue,
       m.SaveDate,m.SaveTime,m.ApprovalDate,m.ApprovalTime,
       ISNULL(m.ApprovedWithWarning,0) AS ApprovedWithWarning,
       ISNULL(m.ApprovalWarningText,N'') AS ApprovalWarningText,
       ISNULL(m.ApprovalWarningUser,0) AS ApprovalWarningUser,
       m.ApprovalWarningDate,m.ApprovalWarningTime,
       ISNULL(m.SaveUser,0) AS SaveUser,ISNULL(u.UserName,N'') AS SaveUserName,
       ISNULL(m.UnapproveCount,0) AS UnapproveCount
FROM dbo.TblItemJardMemo m
LEFT JOIN dbo.TblUser u ON u.UserNo=m.SaveUser
OUTER APPLY (
    SELECT COUNT(1) AS LineCount,
           SUM(CASE WHEN ISNULL(l.Ajez,0)>0 THEN 1 ELSE 0 END) AS ShortageItemCount,
           SUM(CASE WHEN ISNULL(l.Zyada,0)>0 THEN 1 ELSE 0 END) AS SurplusItemCount,
           SUM(CASE WHEN ISNULL(l.Ajez,0)=0 AND ISNULL(l.Zyada,0)=0 THEN 1 ELSE 0 END) AS MatchedItemCount,
           SUM(CASE WHEN ISNULL(l.Ajez,0)>0 THEN ISNULL(l.Ajez,0) ELSE 0 END) AS TotalAjez,
           SUM(CASE WHEN ISNULL(l.Zyada,0)>0 THEN ISNULL(l.Zyada,0) ELSE 0 END) AS TotalZyada,
           SUM(CASE WHEN ISNULL(l.Ajez,0)>0 THEN ISNULL(l.AljardQema,0) ELSE 0 END) AS TotalAjezValue,
           SUM(CASE WHEN ISNULL(l.Zyada,0)>0 THEN ISNULL(l.AljardQema,0) ELSE 0 END) AS TotalZyadaValue
    FROM dbo.TblItemJardMemoLine l
    WHERE l.SessionID=m.JardSessionID AND ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1
) x
WHERE m.SheetID=@sheet_id AND (@store_id=0 OR m.StoreID=@store_id) AND (@include_deleted=1 OR ISNULL(m.Del,0)<>1)
  AND (@assigned_store=0 OR @can_change_store=1 OR m.StoreID=@assigned_store)
  AND (ISNULL(m.SessionStatus,N'Draft') IN (N'Draft',N'Approved') OR (@include_deleted=1 AND ISNULL(m.Del,0)=1))
  AND (@status=N'' OR m.SessionStatus=@status)
  AND (@from_date IS NULL OR m.SaveDate>=@from_date)
  AND (@to_date IS NULL OR m.SaveDate<DATEADD(day,1,@to_date))
  AND (@assigned_tree_cost=0 OR @can_change_tree_cost=1 OR m.TreeCostID=@assigned_tree_cost)
ORDER BY m.JardSessionID DESC"
                ' Date parameters drop the time part, and a missing date becomes DBNull so its IS
                ' NULL branch disables that bound.
                Dim result = ExecuteDataTable(cn, tx, sql,
                    New SqlParameter("@include_deleted", SqlDbType.Bit) With {.Value = includeDeleted},
                    New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId},
                    New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId},
                    New SqlParameter("@assigned_store", SqlDbType.BigInt) With {.Value = assignedStoreId},
                    New SqlParameter("@can_change_store", SqlDbType.BigInt) With {.Value = canChangeStore},
                    New SqlParameter("@status", SqlDbType.NVarChar, 50) With {.Value = status},
                    New SqlParameter("@from_date", SqlDbType.Date) With {.Value = If(fromDate.HasValue, CType(fromDate.Value.Date, Object), DBNull.Value)},
                    New SqlParameter("@to_date", SqlDbType.Date) With {.Value = If(toDate.HasValue, CType(toDate.Value.Date, Object), DBNull.Value)},
                    New SqlParameter("@assigned_tree_cost", SqlDbType.BigInt) With {.Value = assignedTreeCostId},
                    New SqlParameter("@can_change_tree_cost", SqlDbType.BigInt) With {.Value = canChangeTreeCost})
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the highest-id draft for the sheet that is not deleted and lies within the user's
    ''' scope, and returns 0 when sheetId is not positive. storeId 0 means any store, and it is
    ''' passed through without the clamping FindLatestSession applies.
    ''' </summary>
    Public Shared Function FindLatestDraft(sheetId As Long, storeId As Long) As Long
        If sheetId <= 0 Then Return 0
        EnsureSchema()
        Using cn As New SqlConnection(GetConnectionString())
            cn.Open()
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                EnsureSheetAllowedForCurrentUser(cn, tx, sheetId)
                Dim assignedStoreId As Long = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "StoreID", 0L))
                Dim canChangeStore As Long = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeStore", 1L))
                Dim assignedTreeCostId As Long = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "TreeCostID", 0L))
                Dim canChangeTreeCost As Long = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeTreeCost", 1L))
                Using cmd As New SqlCommand("
SELECT TOP(1) JardSessionID
FROM dbo.TblItemJardMemo
WHERE SheetID=@sheet_id AND (@store_id=0 OR StoreID=@store_id)
  AND ISNULL(SessionStatus,N'Draft')=N'Draft' AND ISNULL(Del,0)<>1
  AND (@assigned_store=0 OR @can_change_store=1 OR StoreID=@assigned_store)
  AND (@assigned_tree_cost=0 OR @can_change_tree_cost=1 OR TreeCostID=@assigned_tree_cost)
ORDER BY JardSessionID DESC", cn, tx)
                    cmd.Parameters.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
                    cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
                    cmd.Parameters.Add(New SqlParameter("@assigned_store", SqlDbType.BigInt) With {.Value = assignedStoreId})
                    cmd.Parameters.Add(New SqlParameter("@can_change_store", SqlDbType.BigInt) With {.Value = canChangeStore})
                    cmd.Parameters.Add(New SqlParameter("@assigned_tree_cost", SqlDbType.BigInt) With {.Value = assignedTreeCostId})
                    cmd.Parameters.Add(New SqlParameter("@can_change_tree_cost", SqlDbType.BigInt) With {.Value = canChangeTreeCost})
                    Dim found = Convert.ToInt64(SafeDec(cmd.ExecuteScalar()))
                    tx.Commit()
                    Return found
                End Using
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Steps from sessionId to the nearest id in the same sheet: next takes the smallest greater id
    ''' (ASC), previous takes the largest smaller id (DESC). Candidates include drafts, approved and
    ''' deleted sessions, filtered only by the user's scope, not by the current session's store.
    ''' </summary>
    Public Shared Function FindAdjacentSession(sessionId As Long, moveNext As Boolean) As Long
        If sessionId <= 0 Then Return 0
        EnsureSchema()
        Using cn As New SqlConnection(GetConnectionString())
            cn.Open()
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                Dim header = LoadHeader(cn, tx, sessionId, False, True)
                EnsureSheetAllowedForCurrentUser(cn, tx, header.SheetID)
                EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)
                ' Both strings are chosen only by the Boolean, so the concatenated SQL can contain
                ' just these fixed fragments.
                Dim comparison As String = If(moveNext, ">", "<")
                Dim order As String = If(moveNext, "ASC", "DESC")
                Dim assignedStoreId As Long = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "StoreID", 0L))
                Dim canChangeStore As Long = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeStore", 1L))
                Dim assignedTreeCostId As Long = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "TreeCostID", 0L))
                Dim canChangeTreeCost As Long = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeTreeCost", 1L))
                Dim sql = "
SELECT TOP(1) JardSessionID
FROM dbo.TblItemJardMemo
WHERE SheetID=@sheet_id AND JardSessionID " & comparison & " @session_id
  AND (ISNULL(SessionStatus,N'Draft') IN (N'Draft',N'Approved') OR ISNULL(Del,0)=1)
  AND (@assigned_store=0 OR @can_change_store=1 OR StoreID=@assigned_store)
  AND (@assigned_tree_cost=0 OR @can_change_tree_cost=1 OR TreeCostID=@assigned_tree_cost)
ORDER BY JardSessionID " & order
                Using cmd As New SqlCommand(sql, cn, tx)
                    cmd.Parameters.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                    cmd.Parameters.Add(New SqlParameter("@assigned_store", SqlDbType.BigInt) With {.Value = assignedStoreId})
                    cmd.Parameters.Add(New SqlParameter("@can_change_store", SqlDbType.BigInt) With {.Value = canChangeStore})
                    cmd.Parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
                    cmd.Parameters.Add(New SqlParameter("@assigned_tree_cost", SqlDbType.BigInt) With {.Value = assignedTreeCostId})
                    cmd.Parameters.Add(New SqlParameter("@can_change_tree_cost", SqlDbType.BigInt) With {.Value = canChangeTreeCost})
                    Dim found = Convert.ToInt64(SafeDec(cmd.ExecuteScalar()))
                    tx.Commit()
                    Return found
                End Using
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Same candidate set as FindAdjacentSession, taking the newest id. A negative storeId is
    ''' clamped to 0, which the SQL treats as all stores.
    ''' </summary>
    Public Shared Function FindLatestSession(sheetId As Long, storeId As Long) As Long
        If sheetId <= 0 Then Return 0
        EnsureSchema()
        Using cn As New SqlConnection(GetConnectionString())
            cn.Open()
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                EnsureSheetAllowedForCurrentUser(cn, tx, sheetId)
                Dim assignedStoreId As Long = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "StoreID", 0L))
                Dim canChangeStore As Long = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeStore", 1L))
                Dim assignedTreeCostId As Long = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "TreeCostID", 0L))
                Dim canChangeTreeCost As Long = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeTreeCost", 1L))
                Using cmd As New SqlCommand("
SELECT TOP(1) JardSessionID FROM dbo.TblItemJardMemo
WHERE SheetID=@sheet_id AND (@store_id=0 OR StoreID=@store_id)
  AND (ISNULL(SessionStatus,N'Draft') IN (N'Draft',N'Approved') OR ISNULL(Del,0)=1)
  AND (@assigned_store=0 OR @can_change_store=1 OR StoreID=@assigned_store)
  AND (@assigned_tree_cost=0 OR @can_change_tree_cost=1 OR TreeCostID=@assigned_tree_cost)
ORDER BY JardSessionID DESC", cn, tx)
                    cmd.Parameters.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
                    cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = Math.Max(0L, storeId)})
                    cmd.Parameters.Add(New SqlParameter("@assigned_store", SqlDbType.BigInt) With {.Value = assignedStoreId})
                    cmd.Parameters.Add(New SqlParameter("@can_change_store", SqlDbType.BigInt) With {.Value = canChangeStore})
                    cmd.Parameters.Add(New SqlParameter("@assigned_tree_cost", SqlDbType.BigInt) With {.Value = assignedTreeCostId})
                    cmd.Parameters.Add(New SqlParameter("@can_change_tree_cost", SqlDbType.BigInt) With {.Value = canChangeTreeCost})
                    Dim found = Convert.ToInt64(SafeDec(cmd.ExecuteScalar()))
                    tx.Commit()
                    Return found
                End Using
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Throws when the header cannot be loaded or fails the sheet or scope check; returning
    ''' normally means access passed. It differs from EnsureSessionReadAccess only in the last
    ''' argument passed to LoadHeader.
    ''' </summary>
    Public Shared Sub EnsureSessionAccess(sessionId As Long)
        EnsureSchema()
        Using cn As New SqlConnection(GetConnectionString())
            cn.Open()
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                Dim header = LoadHeader(cn, tx, sessionId, False, False)
                EnsureSheetAllowedForCurrentUser(cn, tx, header.SheetID)
                EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)
                tx.Commit()
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Same checks as EnsureSessionAccess, but LoadHeader is called with True as its last argument,
    ''' as FindAdjacentSession does.
    ''' </summary>
    Public Shared Sub EnsureSessionReadAccess(sessionId As Long)
        EnsureSchema()
        Using cn As New SqlConnection(GetConnectionString())
            cn.Open()
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                Dim header = LoadHeader(cn, tx, sessionId, False, True)
                EnsureSheetAllowedForCurrentUser(cn, tx, header.SheetID)
                EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Any session not in draft status (compared case-insensitively) is shown from its saved lines.
    ''' A draft is shown by building the item list from the store and cost center recorded on its
    ''' header.
    ''' </summary>
    Public Shared Function LoadStockItemsForSession(sessionId As Long, filterName As String, Optional categoryId As Long? = Nothing, Optional filterGroupId As Long? = Nothing, Optional filterClassificationId As Long? = Nothing) As DataTable
        EnsureSchema()
        Dim header = LoadHeader(sessionId)
        If Not String.Equals(header.SessionStatus, StatusDraft, StringComparison.OrdinalIgnoreCase) Then
            Return LoadPersistedSessionLines(sessionId, filterName, categoryId, filterGroupId, filterClassificationId)
        End If
        Return LoadStockItems(header.StoreID, header.TreeCostID, header.TreeCostName, header.SheetID, sessionId, filterName, categoryId, filterGroupId, filterClassificationId)
    End Function

    ''' <summary>
    ''' Read access is checked first, so a failed check throws before any lines are loaded; the
    ''' lines always come from what was saved.
    ''' </summary>
    Public Shared Function LoadDeletedDocumentLines(sessionId As Long, filterName As String, categoryId As Long?, filterGroupId As Long?, filterClassificationId As Long?) As DataTable
        EnsureSessionReadAccess(sessionId)
        Return LoadPersistedSessionLines(sessionId, filterName, categoryId, filterGroupId, filterClassificationId)
    End Function

End Class
