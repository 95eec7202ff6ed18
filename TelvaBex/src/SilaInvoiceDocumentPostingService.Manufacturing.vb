' Previews, lists books for, saves and re-displays cost corrections of manufacturing invoices of
' form type 14 that are still waiting as drafts. Each public method captures the current authority
' and rejects an actor of zero or less. It then opens a serializable transaction, takes the
' invoice posting read lock, and reads the header and lines with HOLDLOCK, so the authority checks
' see rows that stay fixed until commit. The save method needs a non-blank snapshot and preview
' token from its caller. The only shared state is a lock-guarded cache of tables already found to
' exist.
Option Compare Binary
Option Strict On

Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService

    Friend Const GuardedWriteCondition As String = _
        "IF EXISTS(SELECT 1 FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(Del,0)=0 AND ISNULL(DocumentWait,0)=1) AND " &
        "NOT EXISTS(SELECT 1 FROM dbo.TblQaidNo WHERE @id>0 AND QaidID=@id AND ISNULL(QaidDon,0)<>0) "

    ''' <summary>
    ''' Maps each connection string, compared ordinally, to the table names already confirmed to
    ''' exist there, compared ignoring case. Only positive results are stored, so a missing table is
    ''' probed again on every call.
    ''' </summary>
    Private Shared ReadOnly FoundTableProbeCache As New Dictionary(Of String, HashSet(Of String))(StringComparer.Ordinal)
    ''' <summary>
    ''' Guards every read and write of FoundTableProbeCache, which is shared by all threads.
    ''' </summary>
    Private Shared ReadOnly FoundTableProbeGate As New Object()

    ''' <summary>
    ''' All members are Shared, so the private constructor stops instances from being created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True when a user table with this name exists for the connection. It answers from the
    ''' cache when it can, and otherwise runs OBJECT_ID with the name's single quotes doubled. The
    ''' first False stops the lookup and is not cached.
    ''' </summary>
    Private Shared Function KnownTableFound(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
                                            ByVal tableName As String) As Boolean
        SyncLock FoundTableProbeGate
            Dim seen As HashSet(Of String) = Nothing
            If FoundTableProbeCache.TryGetValue(con.ConnectionString, seen) AndAlso seen.Contains(tableName) Then Return True
        End SyncLock
        ' The lock is not held during the database round trip. Two threads may probe the same name
        ' at once, and the second HashSet.Add is simply ignored.
        If Convert.ToInt32(Scalar(con, tx,
            "SELECT CASE WHEN OBJECT_ID(N'" & tableName.Replace("'", "''") &
            "',N'U') IS NULL THEN 0 ELSE 1 END"),
            Globalization.CultureInfo.InvariantCulture) <> 1 Then Return False
        SyncLock FoundTableProbeGate
            Dim seen As HashSet(Of String) = Nothing
            If Not FoundTableProbeCache.TryGetValue(con.ConnectionString, seen) Then
                seen = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                FoundTableProbeCache(con.ConnectionString) = seen
            End If
            seen.Add(tableName)
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Builds a valuation replay preview of a manufacturing draft. It checks that the actor may use
    ''' at least one correction book both before and after the effective source rows are known. It
    ''' also checks that every review issue's count source is readable, then attaches a source
    ''' snapshot and commits.
    ''' </summary>
    Public Shared Function PreviewManufacturingCorrection(ByVal connectionString As String,
                                                         ByVal invoice As Long,
                                                         ByVal sheet As Long,
                                                         ByVal approved As Boolean) _
            As VelratoInventoryValuationPreview
        Dim capturedAuthority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If capturedAuthority Is Nothing OrElse capturedAuthority.Actor <= 0 Then _
            Throw New UnauthorizedAccessException("تعذر التقاط سياق معاينة تصحيح التصنيع.")
        ' Stops unless the program and user rows are loaded and the CostAsSarShra setting is zero.
        ' Any non-zero value ends the preview before a connection is opened.
        If TelvaBexModule.ProgDr Is Nothing OrElse TelvaBexModule.UserDr Is Nothing OrElse
           Convert.ToDecimal(TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("CostAsSarShra"), Nothing),
                             Globalization.CultureInfo.InvariantCulture) <> 0D Then _
            Throw New InvalidOperationException("هذه الدورة تتطلب إعداد متوسط التكلفة الأصلي؛ بقيت المسودة كاملة.")
        Using con As New SqlConnection(connectionString)
            con.Open()
            ' Serializable isolation plus HOLDLOCK keeps every row read here stable until the
            ' commit at the end, which only ends this read-only transaction.
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                SilaInventoryAtomicOperations.AcquireInvoicePostingReadLock(con, tx)
                Dim header = ReadHeader(con, tx, invoice, sheet, 14, True, False)
                Dim revisionSources = Query(con, tx,
                    "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet",
                    "@id", invoice, "@sheet", sheet)
                ' Stays Nothing during the first authority pass, so that pass sees only the
                ' draft's own lines.
                Dim effectiveSources As DataTable = Nothing
                ' Candidate books are undeleted, unstopped sheets of document types 10, 15 or 16,
                ' ordered by SheetID. Only the books the authority allows for this header and
                ' these lines are kept.
                Dim sourceBookRows = Query(con, tx,
                    "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE DocumentType IN(10,15,16) AND " &
                    "ISNULL(Del,0)<>1 AND ISNULL(StopFatoraHaraka,0)<>1 AND ISNULL(StopFatoraQaid,0)<>1 " &
                    "ORDER BY SheetID").Rows.Cast(Of DataRow)().Where(
                        Function(row) capturedAuthority.AllowsManufacturingCorrection(
                            con, tx, header, row, revisionSources, Nothing, "Source", approved)).ToList()
                ' With no usable book the preview stops before any replay runs.
                If sourceBookRows.Count = 0 Then
                    Throw New UnauthorizedAccessException("لا تتوفر صلاحية معاينة المصدر ودفتر تصحيحه الحالي.")
                End If
                AssertQualifiedEffectiveProfileWithin(con, tx, header, invoice, sheet)
                Dim result = SilaInventoryValuationReplayService.PreviewEffectiveWithin(
                    con, tx, invoice, sheet, approved, False, False)
                ' Any negative balance row stops the preview, so no details of other movements
                ' leave this method.
                If result.NegativeBalances.Rows.Count <> 0 Then
                    Throw New InvalidOperationException("تحتاج هذه المعاينة مراجعة الرصيد قبل تنفيذ التصحيح؛ بقيت المسودة وآثارها محفوظة دون نشر تفاصيل حركات أخرى.")
                End If
                ' Each review issue names either a count session line or a movement. The line
                ' takes priority when both IDs are positive. When neither is positive, no
                ' dependency is read and the issue passes unchecked.
                For Each item In result.ReviewIssues
                    Dim countDependency As DataTable = Nothing
                    If item.JardSessionLineID > 0 Then
                        countDependency = ReadManufacturingCountDependencyWithin(
                            con, tx, item.JardSessionLineID)
                    ElseIf item.MovementID > 0 Then
                        countDependency = Query(con, tx,
                            "SELECT f.*,h.StoreID AS __CountStore FROM dbo.TblFatoraHaraka h WITH(HOLDLOCK) " &
                            "JOIN dbo.TblFatora f WITH(HOLDLOCK) ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " &
                            "WHERE h.IDNumber=@id",
                            "@id", item.MovementID)
                    End If
                    ' The dependency must resolve to exactly one row with a non-null __CountStore,
                    ' and the authority must allow reading it for that store. Otherwise the whole
                    ' preview fails rather than skipping the issue.
                    If countDependency IsNot Nothing AndAlso
                       (countDependency.Rows.Count <> 1 OrElse
                        countDependency.Rows(0).IsNull("__CountStore") OrElse
                        Not capturedAuthority.AllowsManufacturingDependencyRead(
                            con, tx, countDependency.Rows(0),
                            CLng(countDependency.Rows(0)("__CountStore")))) Then
                        Throw New UnauthorizedAccessException(
                            "لا تتوفر صلاحية عرض مصدر بيانات المراجعة؛ بقيت المسودة كاملة دون نشر هويته أو تفاصيله.")
                    End If
                Next
                AssertEffectivePlanOwnerCoverage(result, invoice, sheet)
                ' Clone copies only the schema of the draft's lines, so effectiveSources starts
                ' empty and holds just the rows imported below.
                effectiveSources = revisionSources.Clone()
                For Each changeRow As DataRow In result.EffectiveChanges.Rows
                    Dim changeSource As DataTable = If(CLng(changeRow("MovementID")) < 0,
                        SilaItemJardMemoService.BuildZeroCountMovementTemplate(
                            con, tx, -CLng(changeRow("MovementID"))),
                        Query(con, tx,
                            "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE IDNumber=@id AND FatoraID=@invoice AND DocumentType=@sheet",
                            "@id", changeRow("MovementID"), "@invoice", changeRow("SourceFatoraID"),
                            "@sheet", changeRow("SourceDocumentType")))
                    ' Anything other than one row means the source changed or vanished since the
                    ' replay, which is reported as a concurrency failure.
                    If changeSource.Rows.Count <> 1 Then
                        Throw New DBConcurrencyException("تغير أحد مصادر معاينة التصحيح.")
                    End If
                    effectiveSources.ImportRow(changeSource.Rows(0))
                Next
                ' Second authority pass, now with the effective sources. At least one of the books
                ' that passed the first pass must still allow the correction.
                If Not sourceBookRows.Any(
                    Function(row) capturedAuthority.AllowsManufacturingCorrection(
                        con, tx, header, row, revisionSources, effectiveSources, "Source", approved)) Then
                    Throw New UnauthorizedAccessException("لا تتوفر صلاحية عرض جميع مصادر التصحيح المحفوظة.")
                End If
                ' The snapshot is taken last, inside the same transaction, so it matches exactly
                ' the rows the preview was built from.
                result.Snapshot = SilaInventoryValuationReplayService.CaptureSourceSnapshot(
                    con, tx, invoice, sheet)
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the header row of the document that owns a count session line, plus the line's store
    ''' as __CountStore. The header is found through the memo's FatoraID. Its document type is the
    ''' memo SheetID, or the memo DocumentType when SheetID is 0; for example, SheetID 0 with
    ''' DocumentType 7 matches type 7.
    ''' </summary>
    Private Shared Function ReadManufacturingCountDependencyWithin(
        ByVal con As SqlConnection, ByVal tx As SqlTransaction,
        ByVal line As Long) As DataTable
        Dim rows = Query(con, tx,
            "SELECT f.*,l.StoreID AS __CountStore FROM dbo.TblItemJardMemoLine l WITH(HOLDLOCK) " &
            "JOIN dbo.TblItemJardMemo m WITH(HOLDLOCK) ON m.JardSessionID=l.SessionID " &
            "JOIN dbo.TblFatora f WITH(HOLDLOCK) ON f.FatoraID=m.FatoraID AND " &
            "f.DocumentType=COALESCE(NULLIF(m.SheetID,0),m.DocumentType) " &
            "WHERE l.JardSessionLineID=@id AND m.FatoraID>0", "@id", line)
        ' Fallback for memos with FatoraID=0 whose DocumentType equals their SheetID on a type 24
        ' sheet. Only approved, undeleted sessions and finished lines count, and the memo row
        ' itself is returned. The caller requires exactly one row either way.
        If rows.Rows.Count = 0 Then
            rows = Query(con, tx,
            "SELECT m.*,l.StoreID AS __CountStore FROM dbo.TblItemJardMemoLine l WITH(HOLDLOCK) " &
            "JOIN dbo.TblItemJardMemo m WITH(HOLDLOCK) ON m.JardSessionID=l.SessionID " &
            "JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=m.SheetID AND s.DocumentType=24 " &
            "WHERE l.JardSessionLineID=@id AND m.FatoraID=0 AND m.DocumentType=m.SheetID AND " &
            "m.SessionStatus=N'Approved' AND m.Del=0 AND l.Del=0 AND l.JardDone=1", "@id", line)
        End If
        Return rows
    End Function

    ''' <summary>
    ''' Lists, as SheetID and SheetName, the correction books the current actor may use for this
    ''' draft, using the same book filter and first authority pass as the preview. An empty table is
    ''' returned rather than an error when none qualify.
    ''' </summary>
    Public Shared Function ManufacturingCorrectionBooks(ByVal connectionString As String,
                                                        ByVal invoice As Long,
                                                        ByVal sheet As Long,
                                                        ByVal approving As Boolean) As DataTable
        Dim capturedAuthority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If capturedAuthority Is Nothing OrElse capturedAuthority.Actor <= 0 Then _
            Throw New UnauthorizedAccessException("تعذر التقاط مستخدم التصنيع الحالي.")
        Dim books = New DataTable()
        books.Columns.Add("SheetID", GetType(Long))
        books.Columns.Add("SheetName", GetType(String))
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                SilaInventoryAtomicOperations.AcquireInvoicePostingReadLock(con, tx)
                Dim header = ReadHeader(con, tx, invoice, sheet, 14, True, False)
                Dim source = Query(con, tx,
                    "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet",
                    "@id", invoice, "@sheet", sheet)
                Dim rows = Query(con, tx,
                    "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE DocumentType IN(10,15,16) AND " &
                    "ISNULL(Del,0)<>1 AND ISNULL(StopFatoraHaraka,0)<>1 AND ISNULL(StopFatoraQaid,0)<>1 " &
                    "ORDER BY SheetID")
                ' Books are added in SheetID order because the query sorts them.
                For Each row As DataRow In rows.Rows
                    If capturedAuthority.AllowsManufacturingCorrection(con, tx, header, row, source, Nothing, "Source", approving) Then _
                        books.Rows.Add(CLng(row("SheetID")), Convert.ToString(row("SheetName"),
                            Globalization.CultureInfo.CurrentCulture))
                Next
                tx.Commit()
            End Using
        End Using
        Return books
    End Function

    ''' <summary>
    ''' Saves a correction to a manufacturing draft. A short probe transaction checks the chosen
    ''' book and gathers batch, output and expense data into a request. SaveCore then performs the
    ''' write.
    ''' </summary>
    Public Shared Function SaveManufacturingCorrection(ByVal connectionString As String,
                                                  ByVal invoice As Long,
                                                  ByVal sheet As Long,
                                                  ByVal correctionSheet As Long,
                                                  ByVal approved As Boolean,
                                                  ByVal expectedSnapshot As String,
                                                  ByVal previewToken As String,
                                                  Optional ByVal reviewRecipient As Long = 0,
                                                  Optional ByVal beforeCommit As Action = Nothing _
                                                  ) As VelratoInvoicePostingResult
        Dim capturedAuthority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If capturedAuthority Is Nothing OrElse capturedAuthority.Actor <= 0 Then _
            Throw New UnauthorizedAccessException("تعذر التقاط المستخدم والشركة الأصليين للتصنيع.")
        ' Every ID must be positive and both the snapshot and the token must be non-blank before
        ' any database work starts.
        If invoice <= 0 OrElse sheet <= 0 OrElse correctionSheet <= 0 OrElse
           String.IsNullOrWhiteSpace(expectedSnapshot) OrElse String.IsNullOrWhiteSpace(previewToken) Then _
            Throw New ArgumentException("هوية المسودة ومعاينتها ودفتر التصحيح مطلوبة.")
        If TelvaBexModule.ProgDr Is Nothing OrElse TelvaBexModule.UserDr Is Nothing OrElse
           Convert.ToDecimal(TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("CostAsSarShra"), Nothing),
                             Globalization.CultureInfo.InvariantCulture) <> 0D Then _
            Throw New InvalidOperationException("هذه الدورة تتطلب إعداد متوسط التكلفة الأصلي؛ بقيت المسودة كاملة.")
        Dim request As SilaInvoicePostingRequest
        Using probe As New SqlConnection(connectionString)
            probe.Open()
            Using probeTx = probe.BeginTransaction(IsolationLevel.Serializable)
                SilaInventoryAtomicOperations.AcquireInvoicePostingReadLock(probe, probeTx)
                Dim header = ReadHeader(probe, probeTx, invoice, sheet, 14, True, False)
                Dim correctionBook = Query(probe, probeTx,
                    "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@id", "@id", correctionSheet)
                Dim sourceRows = Query(probe, probeTx,
                    "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet",
                    "@id", invoice, "@sheet", sheet)
                ' The book must exist exactly once and be allowed for the current header and
                ' lines, with no effective sources yet.
                If correctionBook.Rows.Count <> 1 OrElse
                   Not capturedAuthority.AllowsManufacturingCorrection(
                        probe, probeTx, header, correctionBook.Rows(0), sourceRows, Nothing, "Source", approved) Then _
                    Throw New UnauthorizedAccessException("لا تتوفر صلاحية المصدر أو دفتر التصحيح الحالي.")
                Dim batch = SilaManufacturingBatchService.Load(probe, probeTx, invoice, sheet, False)
                ' ExpectedDocumentWait is 1 because only waiting drafts are corrected.
                ' DocumentWait becomes 0 when approved is True, or stays 1 otherwise.
                request = New SilaInvoicePostingRequest() With {
                    .FatoraID = invoice,
                    .SheetID = sheet,
                    .FormType = 14,
                    .ExpectedDocumentWait = 1,
                    .DocumentWait = If(approved, 0, 1),
                    .ExpectedDocumentSnapshot = expectedSnapshot,
                    .RevaluationPreviewToken = previewToken,
                    .EffectiveCorrectionSheetID = correctionSheet,
                    .BaseCurrencyID = CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.SysCurrID, Nothing)),
                    .AllocationMode = batch.AllocationMode,
                    .ManufacturingOutputs = batch.Outputs,
                    .ManufacturingDiscountPercent = batch.DiscountPercent,
                    .WorkOrderLoading = batch.WorkOrderLoading,
                    .Expenses = VelratoInvoiceExpenseService.LoadLines(probe, probeTx, invoice, sheet),
                    .ReviewRecipientUserNo = reviewRecipient
                }
                ' Committing releases the probe's locks, so anything read here may change before
                ' SaveCore runs.
                probeTx.Commit()
            End Using
        End Using
        ' The callback lets SaveCore repeat the authority check with its own connection,
        ' transaction, header, book and source rows, and with the approved flag captured here.
        Return SaveCore(connectionString,
            request, beforeCommit, capturedAuthority.Actor,
            Function(lockCon As SqlConnection, lockTx As SqlTransaction, lockHeader As DataRow,
                     lockBook As DataRow, lockSource As DataTable, lockEffective As DataTable,
                     lockKind As String) capturedAuthority.AllowsManufacturingCorrection(
                         lockCon, lockTx, lockHeader, lockBook, lockSource, lockEffective, lockKind, approved),
            Nothing)
    End Function

    ''' <summary>
    ''' Rebuilds the displayable result of a correction recorded earlier. Each native document in
    ''' the known result must still link to this draft and be owned by the current actor. Its scope
    ''' must match the draft header and its book must still be allowed; its movements are then
    ''' re-read from the database instead of trusted from the caller.
    ''' </summary>
    Public Shared Function ReadManufacturingCorrectionPublication(
        ByVal connectionString As String, ByVal invoice As Long, ByVal sheet As Long,
        ByVal known As VelratoInvoicePostingResult) As VelratoInvoicePostingResult
        If known Is Nothing OrElse Not known.EffectiveCorrection Then _
            Throw New ArgumentException("نتيجة التصحيح المعروفة مطلوبة لإكمال العرض.")
        ' Copy keeps the caller's table unchanged; a missing table becomes an empty one.
        Dim native = If(known.EffectiveNativeResults Is Nothing, New DataTable(),
                       known.EffectiveNativeResults.Copy())
        Dim capturedAuthority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If capturedAuthority Is Nothing OrElse capturedAuthority.Actor <= 0 Then _
            Throw New UnauthorizedAccessException("تعذر التقاط سياق عرض النتيجة المعروفة.")
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                SilaInventoryAtomicOperations.AcquireInvoicePostingReadLock(con, tx)
                Dim header = ReadHeader(
                    con, tx, invoice, sheet,
                    14, True, False)
                Dim sourceRows = Query(con, tx,
                    "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) " &
                    "WHERE FatoraID=@id AND DocumentType=@sheet", "@id", invoice,
                    "@sheet", sheet)
                If Not capturedAuthority.AllowsManufacturingRevision(
                    con, tx, header, sourceRows, False) Then _
                    Throw New UnauthorizedAccessException("تغير نطاق عرض مصدر التصحيح.")
                ' Clone gives an empty table with the known schema. Only rows re-read below reach
                ' the result.
                Dim effectiveNative = native.Clone()
                If native.Rows.Count > 0 Then
                    RequireEffectiveColumns(native, {"NativeMovementID", "NativeFatoraID",
                                                    "NativeDocumentType", "NativeQaidID"})
                    ' Groups rows by native document, using a key such as "105:12" for FatoraID
                    ' 105 and document type 12.
                    For Each group In native.Rows.Cast(Of DataRow)().GroupBy(
                        Function(row) CLng(row("NativeFatoraID")).ToString(
                            Globalization.CultureInfo.InvariantCulture) & ":" &
                        CLng(row("NativeDocumentType")).ToString(
                            Globalization.CultureInfo.InvariantCulture))
                        Dim first = group.First()
                        Dim bookId = CLng(first("NativeDocumentType"))
                        ' Only the first row's NativeQaidID is used for the whole group. The
                        ' accepted links must give exactly one revision and recorder pair.
                        Dim owner = Query(
                            con, tx,
                            "SELECT DISTINCT SourceRevision,RecordedBy " &
                            "FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) " &
                            "WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet " &
                            "AND NativeFatoraID=@native AND NativeDocumentType=@book " &
                            "AND NativeQaidID=@qaid AND Accepted=1", "@id", invoice,
                            "@sheet", sheet, "@native", first("NativeFatoraID"),
                            "@book", bookId, "@qaid", first("NativeQaidID"))
                        If owner.Rows.Count <> 1 OrElse
                           CLng(owner.Rows(0)("RecordedBy")) <> capturedAuthority.Actor Then _
                            Throw New UnauthorizedAccessException("لم تُثبت هوية مالك النتيجة المعروفة.")
                        Dim knownRequest = New SilaInvoicePostingRequest() With {
                            .FatoraID = invoice, .SheetID = sheet,
                            .EffectiveCorrectionSheetID = bookId}
                        Dim readPage = ReadEffectiveKnown(
                            con, tx, knownRequest, capturedAuthority.Actor,
                            CStr(owner.Rows(0)("SourceRevision")).Trim())
                        ' SetEquals ignores order and duplicates, so the re-read page must cover
                        ' the same set of movement IDs as the group.
                        If readPage Is Nothing OrElse Not New HashSet(Of Long)(group.Select(
                            Function(row) CLng(row("NativeMovementID")))).SetEquals(
                            readPage.Rows.Cast(Of DataRow)().Select(
                                Function(row) CLng(row("NativeMovementID")))) Then _
                            Throw New Data.DBConcurrencyException("تغيرت مجموعة حركات النتيجة المعروفة.")
                        Dim nativeHeader = Query(
                            con, tx, "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) " &
                            "WHERE FatoraID=@id AND DocumentType=@sheet", "@id",
                            first("NativeFatoraID"), "@sheet", bookId)
                        If nativeHeader.Rows.Count <> 1 OrElse
                           nativeHeader.Rows(0).IsNull("SaveUser") OrElse
                           CLng(nativeHeader.Rows(0)("SaveUser")) <> capturedAuthority.Actor Then _
                            Throw New UnauthorizedAccessException("تغير مالك رأس النتيجة المحفوظة.")
                        ' StoreID and BranchID are checked only when the draft header has them. In
                        ' that case the native header must have the column too, with an equal
                        ' value.
                        For Each scopeColumn In {"StoreID", "BranchID"}
                            If header.Table.Columns.Contains(scopeColumn) AndAlso
                               Not (nativeHeader.Columns.Contains(scopeColumn) AndAlso
                                    EffectiveCellEquals(nativeHeader.Rows(0)(scopeColumn),
                                                       header(scopeColumn))) Then _
                                Throw New UnauthorizedAccessException("تغير نطاق رأس النتيجة المعروفة.")
                        Next
                        ' The book and its historical lines come from the native document, and the
                        ' check uses kind "Known" with the known desired approval.
                        Dim correctionBook = Query(con, tx,
                            "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@id",
                            "@id", bookId)
                        Dim historicalSourceRows = Query(
                            con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) " &
                            "WHERE FatoraID=@id AND DocumentType=@sheet", "@id",
                            first("NativeFatoraID"), "@sheet", bookId)
                        If correctionBook.Rows.Count <> 1 OrElse Not capturedAuthority.AllowsManufacturingCorrection(
                            con, tx, header, correctionBook.Rows(0), historicalSourceRows, Nothing,
                            "Known", known.EffectiveDesiredApproved) Then _
                            Throw New UnauthorizedAccessException("لا تتوفر صلاحية عرض النتيجة المعروفة حالياً.")
                        ' MissingSchemaAction.Error makes the merge throw if the re-read page has
                        ' columns the known result lacked.
                        effectiveNative.Merge(readPage, False, MissingSchemaAction.Error)
                    Next
                End If
                ' The revision and approval come from the known result. The document snapshot and
                ' QaidID are read fresh from the draft in this transaction.
                Dim publication = New VelratoInvoicePostingResult() With {
                    .EffectiveCorrection = True,
                    .EffectiveDesiredApproved = known.EffectiveDesiredApproved,
                    .EffectiveKnownPreviously = True,
                    .EffectivePresentationAllowed = True,
                    .EffectiveRevision = known.EffectiveRevision,
                    .EffectiveNativeResults = effectiveNative,
                    .DocumentSnapshot = CaptureSnapshot(
                        con, tx, invoice, sheet,
                        14, False),
                    .BecameDraft = True,
                    .QaidID = Convert.ToInt64(Number(header, "QaidID"))
                }
                tx.Commit()
                Return publication
            End Using
        End Using
    End Function

End Class
