' Shared methods behind the inventory count memo screen, running against SQL Server: they load a
' store's barcode and item lookups, expand a category into its descendants, read a memo header
' with its position in its book, locate memos by book, ID or linked movement, restore a deleted
' memo, judge readiness results and create a new memo book. Most lookups filter memos by the
' current user's store and cost-center scope, derived from the same four UserDr fields each time.
' The sheet-based finders call EnsureSchema and then run the sheet permission check and their
' query on one connection and transaction. Whether dbo.TblItem has an ItemCode column is cached
' per connection string under a lock and shared by every caller.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Partial Public NotInheritable Class SilaItemJardMemoService

    ' ─────────────────────────────── كاش وجود عمود ItemCode ───────────────────────

    Public Const MemoBookDefaultName As String = "دفتر مذكرة الجرد"

    ''' <summary>
    ''' Returns two result sets in one DataSet, filled in query order as the adapter's default Table
    ''' and Table1: barcodes, each with its unit name and factor, then non-deleted items. Both are
    ''' limited to items linked to the store in TblStoreItem.
    ''' </summary>
    Public Shared Function LoadScreenScanLookups(ByVal storeId As Long) As DataSet
        Dim ds As New DataSet("JardMemoScan")
        ' A non-positive store gives a DataSet with no tables at all, so callers must not index
        ' Tables(0) blindly.
        If storeId <= 0 Then Return ds
        Dim cs = GetConnectionString()
        ' The item code is selected only when the column exists; otherwise a constant empty string
        ' keeps the same column name and shape, so readers of Table1 need not branch.
        Dim itemCodeExpr = If(HasItemCodeColumn(cs), "ISNULL(CONVERT(nvarchar(100),i.ItemCode),N'')", "N''")
        Dim sql = "SELECT b.ItemBarcode, b.ItemID, ISNULL(b.BarcodeUnitID,0) AS UnitID, ISNULL(u.UnitName,N'') AS UnitName, ISNULL(u.UnitKmia,1) AS UnitKmia
FROM dbo.TblBarcode b WITH (NOLOCK)
LEFT JOIN dbo.TblUnity u WITH (NOLOCK) ON u.UnitID=b.BarcodeUnitID AND u.ItemID=b.ItemID
WHERE ISNULL(b.ItemBarcode,N'')<>N''
  AND EXISTS (SELECT 1 FROM dbo.TblStoreItem si WITH (NOLOCK) WHERE si.ItemID=b.ItemID AND si.StoreID=@store_id)
ORDER BY b.BarcodeID;
SELECT i.ItemID, ISNULL(i.DefultItemBarcode,N'') AS DefultItemBarcode, " _
& itemCodeExpr & " AS ItemCode
FROM dbo.TblItem i WITH (NOLOCK)
WHERE ISNULL(i.Del,0)<>1
  AND EXISTS (SELECT 1 FROM dbo.TblStoreItem si WITH (NOLOCK) WHERE si.ItemID=i.ItemID AND si.StoreID=@store_id);"
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                ' Both scans cover every barcode and item of the store, so the timeout is raised
                ' above the default.
                cmd.CommandTimeout = 120
                cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(ds)
                End Using
            End Using
        End Using
        Return ds
    End Function

    ''' <summary>
    ''' Builds the set of category IDs a filter should match: every descendant listed in the closure
    ''' view, plus the category itself.
    ''' </summary>
    Public Shared Function LoadCategoryScope(ByVal categoryId As Long) As HashSet(Of Long)
        Dim result As New HashSet(Of Long)()
        ' Zero or a negative ID means no category filter, and the caller gets an empty set.
        If categoryId <= 0 Then Return result
        Dim closure = ExecuteDataTable(
            "SELECT DescendantCategoryID FROM dbo.ViewItemCategoryClosure WHERE AncestorCategoryID=@category_id",
            New SqlParameter("@category_id", SqlDbType.BigInt) With {.Value = categoryId})
        For Each row As DataRow In closure.Rows
            result.Add(CType(SafeDec(row(0)), Long))
        Next
        ' Added explicitly so the category is in scope even when the view lists no row for it; if
        ' the view already returned it, the HashSet keeps a single copy.
        result.Add(categoryId)
        Return result
    End Function

    ''' <summary>
    ''' Returns the full memo row plus PositionNo and PositionTotal, the memo's 1-based place among
    ''' the memos of its sheet that the user may see, and how many there are. Example: visible IDs
    ''' 10, 14 and 20 with this memo at 14 give PositionNo 2 and PositionTotal 3.
    ''' </summary>
    Public Shared Function ReadSessionHeaderForScreen(ByVal sessionId As Long) As DataRow
        If sessionId <= 0 Then Return Nothing
        EnsureSessionReadAccess(sessionId)
        ' With no user row, store 0 and change flag 1 make every scope test in the SQL true, so
        ' nothing is filtered out; with StoreID 5 and ChangeStore 0, only memos of store 5 are
        ' counted.
        Dim assignedStoreId = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "StoreID", 0L))
        Dim canChangeStore = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeStore", 1L))
        Dim assignedTreeCostId = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "TreeCostID", 0L))
        Dim canChangeTreeCost = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeTreeCost", 1L))
        ' A memo is counted when its status is Draft or Approved, with a null status read as
        ' Draft, or when it is deleted. The header row itself is picked by ID alone; its
        ' visibility rests on the read-access check above.
        Dim dt = ExecuteDataTable(
            "SELECT TOP(1) m.*, " _
            & "(SELECT COUNT(*) FROM dbo.TblItemJardMemo p WHERE p.SheetID=m.SheetID AND (ISNULL(p.SessionStatus,N'Draft') IN (N'Draft',N'Approved') OR ISNULL(p.Del,0)=1) AND (@assigned_store=0 OR @can_change_store=1 OR p.StoreID=@assigned_store) AND (@assigned_tree_cost=0 OR @can_change_tree_cost=1 OR p.TreeCostID=@assigned_tree_cost) AND p.JardSessionID<=m.JardSessionID) AS PositionNo, " _
            & "(SELECT COUNT(*) FROM dbo.TblItemJardMemo p WHERE p.SheetID=m.SheetID AND (ISNULL(p.SessionStatus,N'Draft') IN (N'Draft',N'Approved') OR ISNULL(p.Del,0)=1) AND (@assigned_store=0 OR @can_change_store=1 OR p.StoreID=@assigned_store) AND (@assigned_tree_cost=0 OR @can_change_tree_cost=1 OR p.TreeCostID=@assigned_tree_cost)) AS PositionTotal " _
            & "FROM dbo.TblItemJardMemo m WHERE m.JardSessionID=@session_id",
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId},
            New SqlParameter("@assigned_store", SqlDbType.BigInt) With {.Value = assignedStoreId},
            New SqlParameter("@can_change_store", SqlDbType.BigInt) With {.Value = canChangeStore},
            New SqlParameter("@assigned_tree_cost", SqlDbType.BigInt) With {.Value = assignedTreeCostId},
            New SqlParameter("@can_change_tree_cost", SqlDbType.BigInt) With {.Value = canChangeTreeCost})
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Returns the lowest memo ID in the sheet that passes the same status and scope filter as the
    ''' screen's position counters, so navigation starts where PositionNo is 1.
    ''' </summary>
    Public Shared Function FindFirstSession(ByVal sheetId As Long) As Long
        If sheetId <= 0 Then Return 0
        EnsureSchema()
        Using connection As New SqlConnection(GetConnectionString())
            connection.Open()
            ' The transaction lets the sheet check and the lookup share one connection; it is
            ' committed once the scalar has been read.
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                EnsureSheetAllowedForCurrentUser(connection, transaction, sheetId)
                Dim assignedStoreId = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "StoreID", 0L))
                Dim canChangeStore = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeStore", 1L))
                Dim assignedTreeCostId = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "TreeCostID", 0L))
                Dim canChangeTreeCost = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeTreeCost", 1L))
                Using command As New SqlCommand(
                    "
SELECT TOP(1) JardSessionID FROM dbo.TblItemJardMemo
WHERE SheetID=@sheet_id
  AND (ISNULL(SessionStatus,N'Draft') IN (N'Draft',N'Approved') OR ISNULL(Del,0)=1)
  AND (@assigned_store=0 OR @can_change_store=1 OR StoreID=@assigned_store)
  AND (@assigned_tree_cost=0 OR @can_change_tree_cost=1 OR TreeCostID=@assigned_tree_cost)
ORDER BY JardSessionID ASC", connection, transaction)
                    command.Parameters.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
                    command.Parameters.Add(New SqlParameter("@assigned_store", SqlDbType.BigInt) With {.Value = assignedStoreId})
                    command.Parameters.Add(New SqlParameter("@can_change_store", SqlDbType.BigInt) With {.Value = canChangeStore})
                    command.Parameters.Add(New SqlParameter("@assigned_tree_cost", SqlDbType.BigInt) With {.Value = assignedTreeCostId})
                    command.Parameters.Add(New SqlParameter("@can_change_tree_cost", SqlDbType.BigInt) With {.Value = canChangeTreeCost})
                    ' The scalar goes through SafeDec and is then narrowed to Long, so a nonzero
                    ' result is a JardSessionID.
                    Dim value = CType(SafeDec(command.ExecuteScalar()), Long)
                    transaction.Commit()
                    Return value
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Despite its name, sessionNo is matched against JardSessionID. The same ID is returned only
    ''' when that memo is in the given sheet and visible to the user under the position filter.
    ''' </summary>
    Public Shared Function FindSessionInBookForScreen(ByVal sheetId As Long, ByVal sessionNo As Long) As Long
        If sheetId <= 0 OrElse sessionNo <= 0 Then Return 0
        EnsureSchema()
        Using connection As New SqlConnection(GetConnectionString())
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                EnsureSheetAllowedForCurrentUser(connection, transaction, sheetId)
                Dim assignedStoreId = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "StoreID", 0L))
                Dim canChangeStore = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeStore", 1L))
                Dim assignedTreeCostId = If(UserDr Is Nothing, 0L, SafeDataRowLong(UserDr, "TreeCostID", 0L))
                Dim canChangeTreeCost = If(UserDr Is Nothing, 1L, SafeDataRowLong(UserDr, "ChangeTreeCost", 1L))
                Using command As New SqlCommand(
                    "
SELECT TOP(1) JardSessionID
FROM dbo.TblItemJardMemo
WHERE SheetID=@sheet_id AND JardSessionID=@session_id
  AND (ISNULL(SessionStatus,N'Draft') IN (N'Draft',N'Approved') OR ISNULL(Del,0)=1)
  AND (@assigned_store=0 OR @can_change_store=1 OR StoreID=@assigned_store)
  AND (@assigned_tree_cost=0 OR @can_change_tree_cost=1 OR TreeCostID=@assigned_tree_cost)", connection, transaction)
                    command.Parameters.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
                    command.Parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionNo})
                    command.Parameters.Add(New SqlParameter("@assigned_store", SqlDbType.BigInt) With {.Value = assignedStoreId})
                    command.Parameters.Add(New SqlParameter("@can_change_store", SqlDbType.BigInt) With {.Value = canChangeStore})
                    command.Parameters.Add(New SqlParameter("@assigned_tree_cost", SqlDbType.BigInt) With {.Value = assignedTreeCostId})
                    command.Parameters.Add(New SqlParameter("@can_change_tree_cost", SqlDbType.BigInt) With {.Value = canChangeTreeCost})
                    Dim value = CType(SafeDec(command.ExecuteScalar()), Long)
                    transaction.Commit()
                    Return value
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Undeletes a memo and the lines removed with it, and returns it to Draft. The memo must
    ''' exist, be marked deleted and carry neither a movement nor an approval movement.
    ''' </summary>
    Public Shared Sub RestoreDeletedSession(ByVal sessionId As Long)
        If sessionId <= 0 Then Throw New Exception("المذكرة المطلوب استرجاعها غير محددة.")
        ' The permission test runs before any schema or database work, so a user without rights
        ' touches nothing.
        If Not SilaPermissionEvaluator.CanExecuteResource("inventory.countmemo", "Edit", True) Then Throw New Exception("ليست لديك صلاحية تعديل مذكرة الجرد.")
        EnsureSchema()
        Using connection As New SqlConnection(GetConnectionString())
            connection.Open()
            ' Serializable isolation plus the update locks on the header read keep the memo from
            ' being changed or restored again until commit.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim header = LoadHeader(connection, transaction, sessionId, True, True)
                    EnsureSheetAllowedForCurrentUser(connection, transaction, header.SheetID)
                    EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)
                    Dim rows = ExecuteDataTable(connection, transaction,
                        "
SELECT ISNULL(Del,0) AS Del, ISNULL(FatoraID,0) AS FatoraID, ISNULL(ApprovalMovementID,0) AS ApprovalMovementID,
       DeleteUser, DeleteDate, DeleteTime
FROM dbo.TblItemJardMemo WITH (UPDLOCK,HOLDLOCK)
WHERE JardSessionID=@session_id",
                        New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
                    If rows.Rows.Count = 0 Then Throw New Exception("المذكرة غير موجودة.")
                    Dim row = rows.Rows(0)
                    If CType(SafeDec(row("Del")), Long) <> 1 Then Throw New Exception("هذه المذكرة ليست محذوفة.")
                    ' A memo that is linked to FatoraID or ApprovalMovementID counts as posted,
                    ' and restoring it is refused even though it is deleted.
                    If CType(SafeDec(row("FatoraID")), Long) <> 0 OrElse CType(SafeDec(row("ApprovalMovementID")), Long) <> 0 Then Throw New Exception("هذه مذكرة مرحّلة؛ لا تُسترجع من المحذوفات.")

                    ' استرجاع البند يُرجِع فقط الأسطر التي حُذفت معه (تطابق بيانات الحذف)؛
                    ' الأسطر التي كانت محذوفة مسبقاً لا تتغير.
                    ExecuteNonQuery(connection, transaction,
                        "
UPDATE l
SET l.DeleteUser=0, l.DeleteDate=NULL, l.DeleteTime=NULL, l.Del=0
FROM dbo.TblItemJardMemoLine l
JOIN dbo.TblItemJardMemo h ON h.JardSessionID=l.SessionID
WHERE l.SessionID=@session_id AND ISNULL(l.Del,0)=1
  AND ISNULL(l.DeleteUser,0)=ISNULL(h.DeleteUser,0)
  AND ISNULL(l.DeleteDate,'19000101')=ISNULL(h.DeleteDate,'19000101')
  AND ISNULL(l.DeleteTime,'00:00:00')=ISNULL(h.DeleteTime,'00:00:00')",
                        New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
                    ' Whatever status the memo had before deletion, it comes back as Draft; the
                    ' Del=1 guard keeps a second run from changing anything.
                    ExecuteNonQuery(connection, transaction,
                        "
UPDATE dbo.TblItemJardMemo
SET SessionStatus=@status, DeleteUser=0, DeleteDate=NULL, DeleteTime=NULL, Del=0
WHERE JardSessionID=@session_id AND ISNULL(Del,0)=1",
                        New SqlParameter("@status", SqlDbType.NVarChar) With {.Value = StatusDraft},
                        New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
                    ' Totals are recomputed because the set of active lines has just changed.
                    UpdateSessionTotals(connection, transaction, sessionId)
                    transaction.Commit()
                Catch
                    ' A failed rollback is ignored so that the original exception, not the
                    ' rollback error, reaches the caller.
                    Try : transaction.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the newest non-deleted memo linked to a movement, in any sheet when sheetId is 0, or
    ''' 0 when none is found. No user scope is applied here.
    ''' </summary>
    Public Shared Function FindSessionByFatoraForScreen(ByVal fatoraId As Long, ByVal sheetId As Long) As Long
        If fatoraId <= 0 Then Return 0
        Dim sql = "SELECT TOP(1) JardSessionID FROM dbo.TblItemJardMemo WHERE FatoraID=@fatora_id AND ISNULL(Del,0)<>1"
        Dim ps As New List(Of SqlParameter) From {
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId}}
        ' Only a nonzero sheet adds the filter; the parameter list grows with the SQL so that they
        ' stay in step.
        If sheetId <> 0 Then
            sql &= " AND SheetID=@sheet_id"
            ps.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
        End If
        sql &= " ORDER BY JardSessionID DESC"
        Dim dt = ExecuteDataTable(sql, ps.ToArray())
        If dt.Rows.Count = 0 Then Return 0
        Return CType(SafeDec(dt.Rows(0)(0)), Long)
    End Function

    ''' <summary>
    ''' Finds the memo the count screen opens for a movement. With a movement (fatoraId), the memo
    ''' linked to it in sheetId (0 = any sheet) is looked up and the access rules of the screen apply:
    ''' False when there is none; otherwise sheetId takes the memo's own sheet, so the caller can
    ''' re-read it when that differs from the sheet it asked for. Without a movement nothing is looked
    ''' up here and the result is True: the screen's own latest-draft lookup opens the draft of the
    ''' store for the open date.
    ''' </summary>
    Public Shared Function OpenDefaultDraft(storeId As Long, openDate As Date, ByRef fatoraId As Long, ByRef sheetId As Long) As Boolean
        ' Without a movement, sheetId is left exactly as the caller passed it.
        If fatoraId <= 0 Then Return True
        EnsureSchema()
        Dim sessionId As Long = FindSessionByFatoraForScreen(fatoraId, sheetId)
        ' False means no live memo is linked to the movement; when the caller passed a sheet, the
        ' search covered that sheet only.
        If sessionId <= 0 Then Return False
        EnsureSessionReadAccess(sessionId)
        Dim table As DataTable = ExecuteDataTable("SELECT SheetID FROM dbo.TblItemJardMemo WHERE JardSessionID=@session_id",
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
        If table.Rows.Count = 0 Then Return False
        ' sheetId is written only after the access check and a successful re-read, so on every
        ' earlier exit the caller's value is unchanged.
        sheetId = CType(SafeDec(table.Rows(0)("SheetID")), Long)
        Return True
    End Function

    ''' <summary>
    ''' True when a readiness result has any problem other than uncounted lines. Example: 10 lines
    ''' with 7 counted and every error count at 0 gives False; 10 lines with 0 counted gives True,
    ''' as does a missing result.
    ''' </summary>
    Public Shared Function HasBlockingErrorsBesidesUncounted(ByVal result As SilaItemJardMemoReadinessResult) As Boolean
        If result Is Nothing Then Return True
        Return result.TotalCount <= 0 OrElse result.CountedCount <= 0 OrElse result.InvalidSheetItemCount > 0 OrElse
               result.NegativePhysicalCount > 0 OrElse result.NegativeCostCount > 0 OrElse
               result.InvalidUnitFactorCount > 0 OrElse result.MissingExpiryCount > 0
    End Function

    ''' <summary>
    ''' Asks SQL Server once per connection string whether dbo.TblItem has an ItemCode column;
    ''' COL_LENGTH yields NULL when the column is absent.
    ''' </summary>
    Private Shared Function HasItemCodeColumn(ByVal connectionString As String) As Boolean
        Dim cached As Boolean
        SyncLock ItemCodeColumnLock
            ' The lock covers only the cache access, not the query. Two callers that miss at the
            ' same time may both run the query, and both then store the same answer.
            If ItemCodeColumnCache.TryGetValue(connectionString, cached) Then Return cached
        End SyncLock
        Dim exists As Boolean
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblItem',N'ItemCode') IS NULL THEN 0 ELSE 1 END", cn)
                exists = SafeDec(cmd.ExecuteScalar()) = 1D
            End Using
        End Using
        SyncLock ItemCodeColumnLock
            ItemCodeColumnCache(connectionString) = exists
        End SyncLock
        Return exists
    End Function

    ' ──────────────────────────────────────────────────────────────────────────────
    '        إنشاء دفتر المذكرة (TblSheet DocumentType=24 + جدول ترقيم منفصل للدفتر
    '        + إسناد لمجموعة المستخدم أو لأول مجموعة أمنية).
    '        نبحث عن أول اسم غير مستخدم: "دفتر مذكرة الجرد"، "... 2" حتى "... 9".
    '        لا يُنشأ دفتر إن وُجد دفتر غير محذوف بنفس الاسم.
    ' ──────────────────────────────────────────────────────────────────────────────
    Public Shared Function CreateMemoBook(ByVal userNo As Long) As MemoBookResult
        Dim allowedByLegacy As Boolean
        Try
            ' User 0 skips the legacy books right check, and any exception from that check counts
            ' as no right.
            allowedByLegacy = (userNo = 0) OrElse SilaPermissionEvaluator.CanExecuteLegacyField("BarSheet", False)
        Catch
            allowedByLegacy = False
        End Try
        If Not allowedByLegacy Then
            Return New MemoBookResult With {.Code = "RIGHTS",
                .Message = "ليس لديك صلاحية «الدفاتر» لإنشاء دفتر."}
        End If

        Dim r As MemoBookResult = Nothing
        For n = 1 To 9
            Dim name = If(n = 1, MemoBookDefaultName, "دفتر مذكرة الجرد " & n.ToString(
                System.Globalization.CultureInfo.InvariantCulture))
            r = CreateMemoBookNamed(name, userNo)
            ' Only a NAME clash moves on to the next number; success, FAILED or any other code
            ' stops the loop. If all nine names are taken, the last NAME result is returned, and r
            ' is always set because the loop runs at least once.
            If r.Succeeded OrElse r.Code <> "NAME" Then Exit For
        Next
        Return r
    End Function

    ''' <summary>
    ''' Creates the book, its own numbering table and its group link in one transaction. Every
    ''' failure comes back as a FAILED result instead of an exception.
    ''' </summary>
    Private Shared Function CreateMemoBookNamed(ByVal sheetName As String, ByVal userNo As Long) As MemoBookResult
        Dim inserted As Boolean = False
        Try
            Using cn As New SqlConnection(GetConnectionString())
                cn.Open()
                Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        ' Under Serializable, UPDLOCK and HOLDLOCK keep the range for this name
                        ' locked until the transaction ends, so two concurrent creators cannot
                        ' both pass this check with the same name.
                        Using ag = New SqlCommand(
                            "SELECT 1 FROM dbo.TblSheet WITH(UPDLOCK,HOLDLOCK) WHERE SheetName=@n AND ISNULL(Del,0)<>1", cn, tx)
                            ag.Parameters.Add("@n", SqlDbType.NVarChar, 200).Value = sheetName
                            If ag.ExecuteScalar() IsNot Nothing Then
                                tx.Rollback()
                                Return New MemoBookResult With {.Code = "NAME", .Message = "اسم الدفتر هذا موجود مسبقًا."}
                            End If
                        End Using

                        Dim now = DateTime.Now
                        Dim newSheetId As Long
                        ' The new ID is taken through OUTPUT INTO a table variable and then
                        ' selected, the form SQL Server accepts even when the target table has
                        ' triggers. The save time is stored as invariant HH:mm:ss text.
                        Using cmd = New SqlCommand(
                            "DECLARE @ids TABLE([ID] bigint); INSERT dbo.TblSheet(SheetName,DocumentType,Del,SaveUser,SaveDate,SaveTime) OUTPUT INSERTED.SheetID INTO @ids([ID]) VALUES(@n,24,0,@u,@d,@t); SELECT [ID] FROM @ids;",
                            cn, tx)
                            cmd.Parameters.Add("@n", SqlDbType.NVarChar, 200).Value = sheetName
                            cmd.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
                            cmd.Parameters.Add("@d", SqlDbType.Date).Value = now.Date
                            cmd.Parameters.Add("@t", SqlDbType.NVarChar, SaveLineChunkSize).Value =
                                now.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
                            newSheetId = Convert.ToInt64(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture)
                        End Using

                        Dim idCol As String = Nothing
                        Dim tableBase = SilaBookService.NumberingTableBase(JardBaseDocumentType, idCol)
                        If tableBase Is Nothing OrElse idCol Is Nothing Then Throw New InvalidOperationException("SILA_JARD_BOOK_NUMBERING_MISSING")
                        ' Each book gets its own numbering table: the base name for the count
                        ' document type, an underscore and the new sheet ID, so sheet 57 gets a
                        ' name ending in _57.
                        Dim memoBookTable As String = tableBase & "_" & newSheetId.ToString(System.Globalization.CultureInfo.InvariantCulture)

                        ' Identifiers cannot be passed as parameters, so the table name is
                        ' concatenated into the DDL; the OBJECT_ID guard skips creation when the
                        ' table already exists.
                        Using ddl = New SqlCommand(
                            "IF OBJECT_ID(@o) IS NULL CREATE TABLE [dbo].[" & memoBookTable & "](" & "[" & idCol & "] [bigint] IDENTITY(1,1) NOT NULL," &
                            "[SaveUser] [bigint] NULL, " &
                            "CONSTRAINT [PK_" & memoBookTable & "] PRIMARY KEY CLUSTERED ([" & idCol & "] ASC))",
                            cn, tx)
                            ddl.Parameters.Add("@o", SqlDbType.NVarChar, 400).Value = "dbo." & memoBookTable
                            ddl.ExecuteNonQuery()
                        End Using

                        ' TblNoName records on the sheet row which numbering table belongs to the
                        ' book.
                        Using upd = New SqlCommand("UPDATE dbo.TblSheet SET TblNoName=@t WHERE SheetID=@s", cn, tx)
                            upd.Parameters.Add("@t", SqlDbType.NVarChar, 200).Value = memoBookTable
                            upd.Parameters.Add("@s", SqlDbType.BigInt).Value = newSheetId
                            upd.ExecuteNonQuery()
                        End Using

                        ' إسناد لجروب المستخدم الذي أنشأ الدفتر أو للجروب 1 إن وُجد وإلا لأصغر جروب متاح.
                        Using ins = New SqlCommand(
                            "DECLARE @g bigint=(SELECT TOP(1) NULLIF(u.GroupNo,0) FROM dbo.TblUser u WHERE u.UserNo=@u); " &
                            "IF @g IS NULL SET @g=(SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSecurity WHERE GroupNo=1) THEN 1 ELSE MIN(GroupNo) END FROM dbo.TblSecurity); " &
                            "IF @g IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g WHERE g.GroupNo=@g AND g.SheetID=@s) INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) VALUES(@g,@s)",
                            cn, tx)
                            ins.Parameters.Add("@s", SqlDbType.BigInt).Value = newSheetId
                            ins.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
                            ins.ExecuteNonQuery()
                        End Using

                        ' Set before Commit, so if Commit itself throws, the handler skips the
                        ' rollback and the returned message reports that the book was created but
                        ' the process did not finish.
                        inserted = True
                        tx.Commit()
                        ' A history logging failure is swallowed, so an already committed book is
                        ' still reported as created.
                        Try
                            TelvaBexModule.SetUserHistory(0, 0, "إضافة دفتر", "إضافة الدفتر [ " & newSheetId.ToString(
                                System.Globalization.CultureInfo.InvariantCulture) & " - " & sheetName & " ]  عند الساعة: " & DateTime.Now.ToString(
                                System.Globalization.CultureInfo.InvariantCulture) & " ")
                        Catch : End Try
                        Return New MemoBookResult With {.Succeeded = True, .SheetID = newSheetId,
                            .Message = "أُنشئ دفتر «" & sheetName & "»."}
                    Catch
                        If Not inserted Then
                            Try
                                ' A SqlTransaction that has already completed has no Connection,
                                ' so the check avoids calling Rollback on it.
                                If tx.Connection IsNot Nothing Then tx.Rollback()
                            Catch
                            End Try
                        End If
                        ' The rethrow lands in the outer handler, which turns every exception into
                        ' the FAILED result.
                        Throw
                    End Try
                End Using
            End Using
        Catch
            Return New MemoBookResult With {.Code = "FAILED",
                .Message = If(inserted, "أُنشئ الدفتر لكن تعذر إكمال العملية؛ أعد فتح الشاشة.", "تعذر إنشاء الدفتر. أعد المحاولة.")}
        End Try
    End Function

    ''' <summary>
    ''' A plain holder with an item ID and two flags; it has no behavior of its own.
    ''' </summary>
    Private NotInheritable Class JardHealItem
        Public ItemId As Long
        Public Store As Boolean
        Public Dates As Boolean
    End Class

    ''' <summary>
    ''' A plain field holder for one line's values, including a count result (Calculation) and a
    ''' roll-forward result (RollForward) kept alongside the line's count fields.
    ''' </summary>
    Private Class JardComputedLine
        Public ItemName As String
        Public ItemAlwasf As String
        Public ItemCost As Decimal
        Public UnitKmia As Decimal
        Public SlahiaValue As Object
        Public LineId As Long
        Public NowValue As DateTime
        Public BookKmia As Decimal
        Public LedgerAtCount As Decimal
        Public CountMovementId As Long
        Public CountUser As Long
        Public CountDate As Object
        Public CountTime As Object
        Public CountRevision As Long
        Public Calculation As VelratoInventoryCountResult
        Public RollForward As VelratoItemJardRollForwardResult
        Public ItemFullName As String
    End Class

    ''' <summary>
    ''' A plain holder for one line to be saved. RequestedItemCost is nullable, so a missing cost
    ''' can be told apart from a cost of zero.
    ''' </summary>
    Private Class JardSaveLineRequest
        Public ItemId As Long
        Public UnitId As Long
        Public PhysicalQty As Decimal
        Public SlahiaDateText As String
        Public SourceKind As String
        Public Note As String
        Public ItemName As String
        Public ItemGroup As String
        Public ItemAltasnef As String
        Public ItemAlwasf As String
        Public RequestedItemCost As Decimal?
        Public UpdateItemCard As Boolean
        Public AutoFillMode As String
        Public RowNumber As Integer
    End Class

End Class
