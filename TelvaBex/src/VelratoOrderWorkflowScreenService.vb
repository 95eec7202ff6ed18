' Serves the order-workflow screens from SQL Server: public loaders open their own connection,
' while LinkedTargets and LinkedSources run on one the caller already opened. LoadStrip builds one
' document's status snapshot from workflow settings, a progress summary and link lists, and
' recalculates a stale stored state in a short transaction. RunOrderCommand runs confirm, close or
' reopen, the history rows and the follow-up documents in one transaction with savepoints.
' Document and line tracking share the CTE chain from TrackingScopeSql and the per-order rollup
' from TrackingAggSql. Loaders return empty tables with the expected columns when the schema is
' not ready, and optional columns are probed before any SQL references them.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' خدمة شاشات سير عمل الأوامر: توحّد قراءة شريط الحالة، واستعلامات
''' طابور الاستلام/التسليم، والفواتير الجزئية، والتتبع، وأوامر الحالة — لتبقى
''' الشاشات النحيلة خالية من استعلامات SQL المنفردة.
''' </summary>
Public NotInheritable Class VelratoOrderWorkflowScreenService

    ''' <summary>ربط المستند المرتبط بفاتورته ودفتره.</summary>
    Private Const DocumentInfoSql As String =
        "JOIN dbo.TblFatora f ON f.DocumentType={DOC} AND f.FatoraID={ID} AND ISNULL(f.Del,0)<>1 " &
        "LEFT JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType "

    ''' <summary>
    ''' The private constructor blocks instantiation; every member of the class is Shared and is
    ''' called through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps a progress state to an Arabic caption. Any value other than Partial or Complete reads
    ''' as not started, including integers cast from the database that the enum does not define. The
    ''' feminine form is for agreement with a feminine noun: LoadTrackingCore passes True for the
    ''' bill caption and the default False for the fulfilment caption, so a Partial bill shows
    ''' "جزئية" while a Partial delivery shows "جزئي".
    ''' </summary>
    Public Shared Function StateCaption(state As SilaOrderProgressState, Optional feminine As Boolean = False) As String
        Select Case state
            Case SilaOrderProgressState.Partial : Return If(feminine, "جزئية", "جزئي")
            Case SilaOrderProgressState.Complete : Return If(feminine, "مكتملة", "مكتمل")
            Case Else : Return If(feminine, "لم تبدأ", "لم يبدأ")
        End Select
    End Function

    ''' <summary>
    ''' Any state that is not Confirmed, Closed or Cancelled is captioned as a draft, including
    ''' undefined integers cast from the database, so a new enum member also shows as a draft until
    ''' it gets its own case here.
    ''' </summary>
    Public Shared Function OrderStateCaption(state As SilaOrderState) As String
        Select Case state
            Case SilaOrderState.Confirmed : Return "مؤكَّد"
            Case SilaOrderState.Closed : Return "مغلق"
            Case SilaOrderState.Cancelled : Return "ملغى"
            Case Else : Return "مسودة"
        End Select
    End Function

    ''' <summary>
    ''' يقرأ شريط حالة مستند: موقعه (أمر / تسليم / استلام) مع حالة ترحيل
    ''' الأمر (جزئي/مكتمل/لم يبدأ)، وحالة الأمر، والمتبقي، ومستندات الشجرة المرتبطة.
    ''' </summary>
    Public Shared Function LoadStrip(connectionString As String, sheetId As Long, fatoraId As Long) As SilaOrderStripSnapshot
        ' The snapshot starts inactive and is returned unchanged on every early exit. Screens can
        ' therefore treat a non-positive sheet id, a blank connection string, a disabled workflow
        ' and a book outside the workflow the same way.
        Dim result As SilaOrderStripSnapshot = SilaOrderStripSnapshot.Inactive()
        If sheetId <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then Return result

        ' Settings are read by connection string before this method opens its own connection, so a
        ' disabled workflow returns without the book query below.
        Dim settings As SilaOrderWorkflowSettingsSnapshot = VelratoOrderWorkflowSettings.Current(connectionString)
        If Not settings.Enabled Then Return result

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' ReadBook runs without a transaction (Nothing). A book that does not exist, or is not
            ' flagged for the workflow, ends the call with the inactive snapshot.
            Dim book As SilaOrderWorkflowBook = VelratoOrderWorkflowSettings.ReadBook(cn, Nothing, sheetId)
            If Not book.Exists OrElse Not book.InWorkflow Then Return result

            ' From here on the snapshot is active and carries the book's type, billing policy and
            ' the approval limit. This holds even when the document row is not found later, so the
            ' strip can still show book-level information.
            result.Active = True
            result.SheetID = sheetId
            result.FatoraID = fatoraId
            result.BookType = book.BookType
            result.BillingPolicy = book.BillingPolicy
            result.ApprovalLimit = settings.ApprovalLimit

            ' The role depends on the book type alone. Order types are tested first, then
            ' predecessor types, and every other workflow book gets the Target role.
            If VelratoOrderWorkflowChain.IsOrderType(book.BookType) Then
                result.Role = VelratoOrderStripRole.Order
            ElseIf VelratoOrderWorkflowChain.IsPredecessorType(book.BookType) Then
                result.Role = VelratoOrderStripRole.Predecessor
            Else
                result.Role = VelratoOrderStripRole.Target
            End If

            ' A non-positive FatoraID is returned as an active snapshot that holds only the role
            ' and the book data; no document row is read.
            If fatoraId <= 0 Then Return result

            ' TblFatora can hold several rows for one DocumentType/FatoraID pair, so TOP(1) with
            ' ORDER BY IDNumber reads the lowest-numbered row as the header. Deleted rows are
            ' skipped, and NULL wait, state and net values default to 0. FulfilState and BillState
            ' are left nullable, so the reconciliation below can tell a state that was never
            ' stored from a stored zero.
            Dim head As DataTable = SilaOrderWorkflowSql.Query(cn, Nothing,
                "SELECT TOP(1) ISNULL(DocumentWait,0) AS DocumentWait,CONVERT(int,ISNULL(OrderState,0)) AS OrderState," &
                "FulfilState,BillState,ISNULL(FatoraAlsafy,0) AS Net FROM dbo.TblFatora " &
                "WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1 ORDER BY IDNumber",
                "@d", sheetId, "@f", fatoraId)
            ' When no live header row exists, Exists stays False while the snapshot remains
            ' active.
            If head.Rows.Count = 0 Then Return result
            result.Exists = True
            result.DocumentWait = SilaOrderWorkflowSql.ToInt(head.Rows(0)("DocumentWait"))
            result.OrderState = CType(SilaOrderWorkflowSql.ToInt(head.Rows(0)("OrderState")), SilaOrderState)
            ' Math.Abs makes NetAmount non-negative whatever sign FatoraAlsafy carries; for
            ' example, -1250.5 becomes 1250.5.
            result.NetAmount = Math.Abs(SilaOrderWorkflowSql.ToDec(head.Rows(0)("Net")))

            ' Orders and predecessors get progress figures, the follow-up documents linked to them
            ' and the state reconciliation. Targets only list the documents they came from (Case
            ' Else).
            Select Case result.Role
                Case VelratoOrderStripRole.Order, VelratoOrderStripRole.Predecessor
                    ' The summary is computed outside any transaction. Its FulfilState and
                    ' BillState are copied straight into the snapshot, while OrderState may be
                    ' replaced below by a recalculation.
                    Dim summary As VelratoOrderProgressSummary =
                        SilaOrderFulfilmentService.Summary(cn, Nothing, sheetId, fatoraId)
                    result.FulfilState = summary.FulfilState
                    result.BillState = summary.BillState
                    ' Each remaining figure is a plain sum of the values each line reports; for
                    ' example, two lines with 3 and 2 still to fulfil give RemainingToFulfil 5.
                    ' Both billing bases (from fulfilled and from ordered) are summed whatever the
                    ' book's own BillingPolicy is, so the strip can show either one.
                    For Each row As VelratoOrderLineProgress In summary.Lines
                        result.RemainingToFulfil += row.RemainingToFulfil
                        result.RemainingToBillReceived += row.RemainingToBill(VelratoOrderBillingPolicy.FromFulfilled, SilaOrderBillBasis.Auto)
                        result.RemainingToBillOrdered += row.RemainingToBill(VelratoOrderBillingPolicy.FromOrdered, SilaOrderBillBasis.Auto)
                        result.RemainingToOrder += row.RemainingToOrder
                        result.RemainingToProduce += row.RemainingToProduce
                        ' One line with ItemType 3 is enough to set HasProductLines, which later
                        ' gates the work-order and pricing flags.
                        If row.ItemType = 3 Then result.HasProductLines = True
                        ' Per-line progress is kept only for the Order role and is keyed by
                        ' LineID, so a repeated LineID keeps the figures of the last such line.
                        ' Each quantity passes through row.InLineUnit before it is stored.
                        If result.Role = VelratoOrderStripRole.Order Then
                            result.LineProgress(row.LineID) = New SilaOrderStripLineProgress With {
                                .LineID = row.LineID,
                                .Ordered = row.InLineUnit(row.Ordered),
                                .Fulfilled = row.InLineUnit(row.FulfilledPosted),
                                .FulfilledPending = row.InLineUnit(row.FulfilledPending),
                                .Billed = row.InLineUnit(row.BilledPosted),
                                .BilledPending = row.InLineUnit(row.BilledPending)}
                        End If
                    Next
                    ' WorkOrdersActive needs all three conditions: book type 17, the work-order
                    ' setting on for this database, and at least one ItemType 3 line. Because of
                    ' AndAlso, the settings query is skipped when the book type does not match.
                    result.WorkOrdersActive = (book.BookType = 17) AndAlso
                        VelratoOrderWorkflowSettings.WorkOrdersActive(cn, Nothing) AndAlso result.HasProductLines
                    ' NeedsPricing is evaluated only when work orders are active and the
                    ' production valuation setting equals 2; otherwise the pricing service is
                    ' never consulted.
                    result.NeedsPricing = result.WorkOrdersActive AndAlso
                        settings.ProductionValuation = 2 AndAlso
                        VelratoOrderPricingService.NeedsPricing(summary.Lines)
                    ' Linked follow-up documents are sorted into lists by link kind, and any kind
                    ' other than Fulfil, Bill or Produce goes into OrderDocuments.
                    For Each doc As SilaLinkedDocument In LinkedTargets(cn, sheetId, fatoraId)
                        Select Case doc.Kind
                            Case SilaDocumentLinkKind.Fulfil : result.FulfilDocuments.Add(doc)
                            Case SilaDocumentLinkKind.Bill : result.BillDocuments.Add(doc)
                            Case SilaDocumentLinkKind.Produce : result.ProduceDocuments.Add(doc)
                            Case Else : result.OrderDocuments.Add(doc)
                        End Select
                    Next
                    ' الدقة في مستوى السجل الحاضر؛ ترحيل الحالة الناقصة عند الاختلاف.
                    Dim storedFulfil As Integer =
                        If(IsDBNull(head.Rows(0)("FulfilState")), -1, SilaOrderWorkflowSql.ToInt(head.Rows(0)("FulfilState")))
                    Dim storedBill As Integer =
                        If(IsDBNull(head.Rows(0)("BillState")), -1, SilaOrderWorkflowSql.ToInt(head.Rows(0)("BillState")))
                    ' The fulfilment state is compared for both roles, but the bill state only for
                    ' the Order role, so a predecessor whose stored bill state differs does not
                    ' cause a write.
                    If storedFulfil <> CInt(summary.FulfilState) OrElse
                       (result.Role = VelratoOrderStripRole.Order AndAlso storedBill <> CInt(summary.BillState)) Then
                        ' The recalculation runs in its own ReadCommitted transaction, with
                        ' LockDocument called before Recalculate. If either call throws, the
                        ' uncommitted transaction is rolled back when the Using block disposes it,
                        ' and the exception propagates out of LoadStrip.
                        Using tx As SqlTransaction = cn.BeginTransaction(IsolationLevel.ReadCommitted)
                            SilaOrderWorkflowSql.LockDocument(cn, tx, sheetId, fatoraId)
                            Dim st As SilaOrderStateResult =
                                SilaOrderStateService.Recalculate(cn, tx, sheetId, fatoraId)
                            tx.Commit()
                            ' Only OrderState is taken from the recalculation result; the progress
                            ' states already placed in the snapshot come from the summary.
                            result.OrderState = st.OrderState
                        End Using
                    End If
                    ' RFQ suppliers are counted only for book type 13, and only when
                    ' TblRfqSupplier exists. OBJECT_ID with type U returns NULL for a missing
                    ' table, so the count query is never sent to a database that lacks it. Only
                    ' rows with Del=0 are counted, which also excludes rows whose Del is NULL.
                    If book.BookType = 13 AndAlso
                       SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(cn, Nothing,
                           "SELECT CASE WHEN OBJECT_ID(N'dbo.TblRfqSupplier',N'U') IS NULL THEN 0 ELSE 1 END")) = 1 Then
                        result.RfqSupplierCount = SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(cn, Nothing,
                            "SELECT COUNT(*) FROM dbo.TblRfqSupplier WHERE RfqDocType=@d AND RfqFatoraID=@f AND Del=0",
                            "@d", sheetId, "@f", fatoraId))
                    End If
                Case Else
                    ' Target documents list their sources through LinkedSources; their progress
                    ' fields keep the values from the inactive snapshot.
                    result.SourceDocuments.AddRange(LinkedSources(cn, sheetId, fatoraId))
            End Select
        End Using
        Return result
    End Function

    ''' <summary>مستندات تالية للمستند (أمر←تسليم، أمر←استلام، تسليم←استلام).</summary>
    Public Shared Function LinkedTargets(connection As SqlConnection, sheetId As Long, fatoraId As Long) As List(Of SilaLinkedDocument)
        ' Finds documents that name this one as their link source. DocumentInfoSql is filled with
        ' the target columns. Its inner JOIN drops links whose target is deleted or has no
        ' TblFatora row, while the LEFT JOIN to TblSheet keeps a link and gives it an empty
        ' SheetName when its sheet is missing. Results are ordered by target type, then target id.
        Return ReadDocuments(connection,
            "SELECT DISTINCT k.TargetDocType AS SheetID,k.TargetFatoraID AS FatoraID,k.LinkKind," &
            "ISNULL(s.SheetName,N'') AS SheetName,CONVERT(int,ISNULL(s.DocumentType,0)) AS BookType," &
            "ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo,f.DocumentDate," &
            "CONVERT(int,ISNULL(f.DocumentWait,0)) AS DocumentWait " &
            "FROM dbo.TblDocumentLink k " & DocumentInfoSql.Replace("{DOC}", "k.TargetDocType").Replace("{ID}", "k.TargetFatoraID") &
            "WHERE k.SourceDocType=@d AND k.SourceFatoraID=@f AND k.Del=0 " &
            "ORDER BY k.TargetDocType,k.TargetFatoraID", sheetId, fatoraId)
    End Function

    ''' <summary>مستندات سابقة للمستند.</summary>
    Public Shared Function LinkedSources(connection As SqlConnection, sheetId As Long, fatoraId As Long) As List(Of SilaLinkedDocument)
        ' Works like LinkedTargets with the roles swapped: this document must be the link target,
        ' and the fields of the source document are returned.
        Return ReadDocuments(connection,
            "SELECT DISTINCT k.SourceDocType AS SheetID,k.SourceFatoraID AS FatoraID,k.LinkKind," &
            "ISNULL(s.SheetName,N'') AS SheetName,CONVERT(int,ISNULL(s.DocumentType,0)) AS BookType," &
            "ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo,f.DocumentDate," &
            "CONVERT(int,ISNULL(f.DocumentWait,0)) AS DocumentWait " &
            "FROM dbo.TblDocumentLink k " & DocumentInfoSql.Replace("{DOC}", "k.SourceDocType").Replace("{ID}", "k.SourceFatoraID") &
            "WHERE k.TargetDocType=@d AND k.TargetFatoraID=@f AND k.Del=0 " &
            "ORDER BY k.SourceDocType,k.SourceFatoraID", sheetId, fatoraId)
    End Function

    Private Shared Function ReadDocuments(connection As SqlConnection, sql As String, sheetId As Long, fatoraId As Long) As List(Of SilaLinkedDocument)
        Dim result As New List(Of SilaLinkedDocument)
        ' When the link schema is not ready, no query is sent and an empty list comes back, so
        ' callers can loop over the result without a null check.
        If Not SilaDocumentLinkService.SchemaReady(connection, Nothing) Then Return result
        Dim table As DataTable = SilaOrderWorkflowSql.Query(connection, Nothing, sql,
            "@d", sheetId, "@f", fatoraId)
        For Each row As DataRow In table.Rows
            ' DocumentWait equal to 1 marks a document as pending, and the two text fields are
            ' trimmed. LinkKind integers are cast to the enum as they are, so an undefined kind
            ' passes through and lands in LoadStrip's Else branch.
            Dim doc As New SilaLinkedDocument With {
                .SheetID = SilaOrderWorkflowSql.ToLong(row("SheetID")),
                .FatoraID = SilaOrderWorkflowSql.ToLong(row("FatoraID")),
                .BookType = SilaOrderWorkflowSql.ToInt(row("BookType")),
                .Kind = CType(SilaOrderWorkflowSql.ToInt(row("LinkKind")), SilaDocumentLinkKind),
                .SheetName = Convert.ToString(row("SheetName"), CultureInfo.InvariantCulture).Trim(),
                .DocumentNo = Convert.ToString(row("DocumentNo"), CultureInfo.InvariantCulture).Trim(),
                .Pending = SilaOrderWorkflowSql.ToInt(row("DocumentWait")) = 1}
            ' A NULL DocumentDate leaves the property at its default value; any other date has its
            ' time part dropped.
            If Not IsDBNull(row("DocumentDate")) Then doc.DocumentDate = Convert.ToDateTime(row("DocumentDate"), CultureInfo.InvariantCulture).Date
            ' SELECT DISTINCT can still return several rows for one document when its TblFatora
            ' rows differ in number, date or wait flag. This check keeps only the first row for
            ' each SheetID, FatoraID and Kind. A document linked under two different kinds still
            ' appears twice.
            If Not result.Any(Function(item) item.SheetID = doc.SheetID AndAlso
                item.FatoraID = doc.FatoraID AndAlso item.Kind = doc.Kind) Then result.Add(doc)
        Next
        Return result
    End Function

    ''' <summary>
    ''' ينفّذ أمر تأكيد/إغلاق/إعادة فتح لمستند واحد في معاملة واحدة مع إعادة
    ''' احتساب حالة الأمر وتسجيل سجله. <paramref name="canExecute"/> اختياري لتعطيل
    ''' التأكيد أثناء رفع موافقة قائمة.
    ''' </summary>
    Public Shared Function RunOrderCommand(connectionString As String, sheetId As Long, fatoraId As Long, command As String, actor As Long,
        Optional canExecute As Func(Of String, Boolean) = Nothing) As SilaOrderStateResult
        ' The command, its history entries and the confirm follow-ups share one connection and one
        ' ReadCommitted transaction. The transaction is committed only when the state service
        ' reports Done.
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tx As SqlTransaction = cn.BeginTransaction(IsolationLevel.ReadCommitted)
                Dim result As SilaOrderStateResult
                ' Only confirm, close and reopen are accepted. Any other command throws before a
                ' write is made, and disposing the uncommitted transaction rolls it back.
                Select Case command
                    Case "confirm"
                        result = SilaOrderStateService.Confirm(cn, tx, sheetId, fatoraId, actor, canExecute)
                    Case "close"
                        result = SilaOrderStateService.Close(cn, tx, sheetId, fatoraId, actor, canExecute)
                    Case "reopen"
                        result = SilaOrderStateService.Reopen(cn, tx, sheetId, fatoraId, actor, canExecute)
                    Case Else
                        Throw New ArgumentException("أمر غير معروف.")
                End Select
                ' Every outcome other than Done rolls back the whole transaction, which undoes any
                ' writes the state service made in it. The result is still returned so the caller
                ' can show its message.
                If result.Outcome = SilaOrderCommandOutcome.Done Then
                    ' Any command that is neither confirm nor close falls through to the reopen
                    ' caption; at this point that can only be reopen.
                    Dim action As String = If(command = "confirm", "تأكيد الأمر",
                        If(command = "close", "إغلاق الأمر", "إعادة فتح الأمر"))
                    VelratoOrderDocumentFactory.WriteHistory(cn, tx, sheetId, fatoraId, actor, action,
                        action & " رقم: [ " & fatoraId.ToString(CultureInfo.InvariantCulture) & " ]")
                    If command = "confirm" Then
                        ' خدمات مرافقة للتأكيد: إذن معلّق وأمر عمل. فشلهما لا يُلغي
                        ' تأكيد الأمر نفسه — يُضاف تنبيه إلى رسالة النتيجة.
                        Dim notices As String = String.Empty
                        ' Each follow-up first sets a savepoint. Rolling back to that savepoint
                        ' undoes only the follow-up's own writes, and leaves the confirmation and
                        ' its history row inside the transaction.
                        Try
                            tx.Save("OrderAutoPermit")
                            Dim permitResult As VelratoOrderCreateResult =
                                VelratoOrderDocumentFactory.EnsurePendingPermit(cn, tx, sheetId, fatoraId, actor)
                            If permitResult.Created Then
                                ' The book is read again, inside the transaction, to choose the
                                ' caption: a type 18 book yields a receiving permit caption, and
                                ' every other book a delivery caption.
                                Dim receiving As Boolean =
                                    VelratoOrderWorkflowSettings.ReadBook(cn, tx, sheetId).BookType = 18
                                ' A permit with an empty document number is shown by its FatoraID
                                ' instead; for example, an empty DocumentNo with TargetFatoraID
                                ' 512 shows "[ 512 ]".
                                Dim permitNo As String = If(permitResult.DocumentNo = String.Empty,
                                    permitResult.TargetFatoraID.ToString(CultureInfo.InvariantCulture), permitResult.DocumentNo)
                                notices = "أُنشئ إذن " & If(receiving, "استلام", "تسليم") &
                                    " معلّق رقم [ " & permitNo & " ] بانتظار أمين المخزن."
                                VelratoOrderDocumentFactory.WriteHistory(cn, tx, sheetId, fatoraId, actor, "إنشاء إذن تلقائي",
                                    "إنشاء إذن " & If(receiving, "استلام", "تسليم") & " معلّق رقم: [ " & permitNo & " ]")
                            Else
                                ' Even when no permit was created, the code rolls back to the
                                ' savepoint so that anything the factory wrote is undone. The
                                ' factory's message, which may be empty, becomes the notice.
                                tx.Rollback("OrderAutoPermit")
                                notices = permitResult.Message
                            End If
                        Catch
                            ' Any exception from the permit step is swallowed once the savepoint
                            ' has been restored, and a fixed notice replaces the details of the
                            ' failure.
                            tx.Rollback("OrderAutoPermit")
                            notices = "لم يُنشأ الإذن التلقائي؛ أُكمل تأكيد الأمر."
                        End Try
                        Dim woNote As String = String.Empty
                        Try
                            tx.Save("OrderWorkOrder")
                            Dim workOrderId As Long = SilaOrderWorkOrderService.EnsureForOrder(cn, tx, sheetId, fatoraId, actor)
                            ' A non-positive id means no work order was created. The savepoint is
                            ' rolled back and no notice is added.
                            If workOrderId > 0 Then
                                woNote = "أُنشئ أمر عمل مرتبط رقم [ " & workOrderId.ToString(CultureInfo.InvariantCulture) & " ] بانتظار تسجيل الإنتاج."
                                VelratoOrderDocumentFactory.WriteHistory(cn, tx, sheetId, fatoraId, actor, "إنشاء أمر عمل",
                                    "إنشاء أمر عمل مرتبط بأمر البيع رقم: [ " & workOrderId.ToString(CultureInfo.InvariantCulture) & " ]")
                            Else
                                tx.Rollback("OrderWorkOrder")
                            End If
                        Catch
                            tx.Rollback("OrderWorkOrder")
                            woNote = "لم يُنشأ أمر العمل المرتبط؛ أُكمل تأكيد الأمر."
                        End Try
                        ' Notices are joined with newlines, with the permit notice first; for
                        ' example, a created permit and a failed work order yield two lines.
                        If woNote <> String.Empty Then
                            notices = If(notices <> String.Empty, notices & Environment.NewLine & woNote, woNote)
                        End If
                        If notices <> String.Empty Then
                            ' VB's = treats a Nothing string as equal to String.Empty, so a
                            ' Nothing Message takes the first branch and becomes just the notices.
                            result.Message = If(result.Message = String.Empty, notices,
                                result.Message & Environment.NewLine & notices)
                        End If
                    End If
                    ' The commit covers the command, the history rows and whichever follow-ups
                    ' kept their writes after the savepoint checks.
                    tx.Commit()
                Else
                    tx.Rollback()
                End If
                Return result
            End Using
        End Using
    End Function

    ''' <summary>يحمّل لوحة التتبع الديناميكية (صف لكل مستند أمر).</summary>
    Public Shared Function LoadTracking(connectionString As String, filter As SilaOrderTrackingFilter,
                                        Optional includeValues As Boolean = True) As DataTable
        ' LoadTrackingCore always reads the values. Hiding them happens afterwards in memory, so
        ' one query serves both cases.
        Dim result As DataTable = LoadTrackingCore(connectionString, filter)
        If Not includeValues Then
            ' Value columns are nulled cell by cell. AllowDBNull is set first so that the column's
            ' constraint cannot reject the assignment, and any value column the table lacks is
            ' skipped.
            For Each valueColumn As String In {"OrderedValue", "FulfilledValue", "BilledValue", "RemainingValue"}
                If result.Columns.Contains(valueColumn) Then
                    result.Columns(valueColumn).AllowDBNull = True
                    For Each row As DataRow In result.Rows
                        row(valueColumn) = DBNull.Value
                    Next
                End If
            Next
            ' AcceptChanges clears the Modified state the blanking left on each row, so
            ' change-tracking consumers see the table as freshly loaded.
            result.AcceptChanges()
        End If
        ' The VelratoValues extended property tells consumers whether the value columns hold data
        ' or were blanked.
        result.ExtendedProperties("VelratoValues") = includeValues
        Return result
    End Function

    Private Shared Function LoadTrackingCore(connectionString As String, filter As SilaOrderTrackingFilter) As DataTable
        ' A missing filter is replaced by a default one, so every filter property below can be
        ' read without a null check.
        If filter Is Nothing Then filter = New SilaOrderTrackingFilter
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim settings As SilaOrderWorkflowSettingsSnapshot = VelratoOrderWorkflowSettings.Read(cn, Nothing)
            ' The empty table is built before the schema check, but it is returned only when the
            ' schema is not ready.
            Dim empty As DataTable = EmptyTracking()
            If Not settings.SchemaReady Then Return empty
            ' بعض أعمدة الفواتير اختيارية (الفرع، نوع الاستلام الإنتاجي) وقد
            ' تتفاوت نماذج الاستضافة؛ تُربَط فقط إن وُجدت لتفادي خطأ SQL ⁄ صفحة
            ' فارغة في النماذج التي لا تحوي العمود.
            Dim probe As TrackingProbe = TrackingColumnProbe(cn)
            ' PurchaseSide True limits the scope to book type 18, False to 17, and no value
            ' includes both. The result is placed directly into an IN list rather than passed as a
            ' parameter.
            Dim scopeTypes As String = If(filter.PurchaseSide.HasValue,
                If(filter.PurchaseSide.Value, "18", "17"), "17,18")
            ' The final SELECT reads one row per order from ord, left-joined to its rollup in agg.
            ' ExpectedDate falls back to the earliest expected date among the lines when the
            ' header has none. CompletionPercent is fulfilled over ordered times 100, so 7.5 of 10
            ' gives 75.00, and a zero ordered quantity gives 0 through NULLIF. DifferenceQty is
            ' fulfilled minus ordered and may be negative.
            Dim sql As String =
                "WITH " & TrackingScopeSql(scopeTypes, filter, probe.HasBranch, probe.HasEstelamType) & "," & TrackingAggSql() &
                "SELECT o.SheetID,o.FatoraID,o.DocumentNo,o.SheetName,o.BookType," &
                "o.DocumentDate,COALESCE(o.ExpectedDate,a.LineExpected) AS ExpectedDate,o.TreeID," &
                "ISNULL(tr.TreeName,N'') AS PartyName,o.DocumentWait,o.OrderState," &
                "CONVERT(decimal(18,3),ISNULL(a.OrderedValue,0)) AS OrderedValue," &
                "CONVERT(decimal(18,3),ISNULL(a.FulfilledValue,0)) AS FulfilledValue," &
                "CONVERT(decimal(18,3),ISNULL(a.BilledValue,0)) AS BilledValue," &
                "CONVERT(decimal(18,3),ISNULL(a.RemainingValue,0)) AS RemainingValue," &
                "CONVERT(decimal(18,3),ISNULL(a.OrderedQty,0)) AS OrderedQty," &
                "CONVERT(decimal(18,3),ISNULL(a.FulfilledQty,0)) AS FulfilledQty," &
                "CONVERT(decimal(18,3),ISNULL(a.BilledQty,0)) AS BilledQty," &
                "CONVERT(decimal(18,3),ISNULL(a.RemainingQty,0)) AS RemainingQty," &
                "CONVERT(decimal(18,3),ISNULL(a.FulfilledQty,0)-ISNULL(a.OrderedQty,0)) AS DifferenceQty," &
                "CONVERT(decimal(9,2),ISNULL(ISNULL(a.FulfilledQty,0)/NULLIF(ISNULL(a.OrderedQty,0),0)*100,0)) AS CompletionPercent," &
                "CONVERT(int,ISNULL(a.LineCount,0)) AS LineCount," &
                "CASE WHEN ISNULL(a.FulLines,0)=0 THEN 0 WHEN a.FulDone=a.LineCount THEN 2 ELSE 1 END AS FulfilState," &
                "CASE WHEN ISNULL(a.BillLines,0)=0 THEN 0 WHEN a.BillDone=a.LineCount THEN 2 ELSE 1 END AS BillState," &
                "ISNULL((SELECT CONVERT(int,ISNULL(bs.BillingPolicy,1)) FROM dbo.TblSheet bs WHERE bs.SheetID=o.SheetID),1) AS BillingPolicy " &
                "FROM ord o " &
                "LEFT JOIN agg a ON a.DocumentType=o.SheetID AND a.FatoraID=o.FatoraID " &
                "LEFT JOIN dbo.TblTree tr ON tr.TreeID=o.TreeID " &
                "ORDER BY o.DocumentDate DESC,o.FatoraID DESC"

            ' @to is the day after ToDate because the scope tests DocumentDate<@to, which includes
            ' documents at any time on the ToDate day. Unset dates are passed as DBNull. Every
            ' parameter is sent, but TrackingScopeSql references only those whose filter is set.
            Dim result As DataTable = SilaOrderWorkflowSql.Query(cn, Nothing, sql,
                "@from", If(filter.FromDate.HasValue, CType(filter.FromDate.Value.Date, Object), DBNull.Value),
                "@to", If(filter.ToDate.HasValue, CType(filter.ToDate.Value.Date.AddDays(1), Object), DBNull.Value),
                "@state", filter.OrderState, "@branch", filter.BranchID,
                "@sheet", filter.SheetID, "@user", filter.UserNo)

            ' The caption and lateness columns are added after the query, so the SQL carries no
            ' display text and lateness is judged by the client's date.
            result.Columns.Add("FulfilCaption", GetType(String))
            result.Columns.Add("BillCaption", GetType(String))
            result.Columns.Add("StateCaption", GetType(String))
            result.Columns.Add("IsLate", GetType(Boolean))
            result.Columns.Add("LateDays", GetType(Integer))
            ' Today is captured once, so every row is judged against the same date even if the
            ' loop runs past midnight.
            Dim today As Date = Date.Today
            For Each row As DataRow In result.Rows
                ' The state columns come from agg: 0 when no line has positive progress, 2 when
                ' every line's progress reaches its ordered quantity, and 1 otherwise. For
                ' example, three lines with one delivered in full give FulLines 1, FulDone 1 and
                ' LineCount 3, which yields 1.
                Dim fulfilState As SilaOrderProgressState = CType(SilaOrderWorkflowSql.ToInt(row("FulfilState")), SilaOrderProgressState)
                Dim billState As SilaOrderProgressState = CType(SilaOrderWorkflowSql.ToInt(row("BillState")), SilaOrderProgressState)
                Dim state As SilaOrderState = CType(SilaOrderWorkflowSql.ToInt(row("OrderState")), SilaOrderState)
                ' Book type 18 switches the fulfilment caption's prefix to receiving; every other
                ' type gets the delivery prefix.
                Dim purchase As Boolean = SilaOrderWorkflowSql.ToInt(row("BookType")) = 18
                row("FulfilCaption") = (If(purchase, "الاستلام: ", "التسليم: ")) & StateCaption(fulfilState)
                row("BillCaption") = StateCaption(billState, True)
                row("StateCaption") = OrderStateCaption(state)
                ' التأخير يخص الأوامر المؤكَّدة التي لم يكتمل ترحيلها بعد فقط؛
                ' الملغي/المغلق يتوقفان عن "التأخير" بلا طمس لتاريخ التسليم.
                row("IsLate") = state = SilaOrderState.Confirmed AndAlso
                    fulfilState <> SilaOrderProgressState.Complete AndAlso Not IsDBNull(row("ExpectedDate")) AndAlso
                    Convert.ToDateTime(row("ExpectedDate"), CultureInfo.InvariantCulture).Date < today
                ' LateDays counts whole days since the expected date; for example, a date three
                ' days before today gives 3. A row that is not late gets 0.
                row("LateDays") = If(CBool(row("IsLate")), today.Subtract(Convert.ToDateTime(row("ExpectedDate"), CultureInfo.InvariantCulture).Date).Days, 0)
            Next
            If filter.LateOnly Then
                ' Rows are removed from the end backwards, so removing one does not shift the
                ' indexes still to be visited.
                For row As Integer = result.Rows.Count - 1 To 0 Step -1
                    If Not CBool(result.Rows(row)("IsLate")) Then result.Rows.RemoveAt(row)
                Next
                result.AcceptChanges()
            End If
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Uses the same column names the loaded tracking table ends up with, so screens can bind to
    ''' either table; the state and id columns are typed Long here.
    ''' </summary>
    Private Shared Function EmptyTracking() As DataTable
        Dim table As New DataTable With {.Locale = CultureInfo.InvariantCulture}
        For Each name As String In {"SheetID", "FatoraID", "BookType", "TreeID", "DocumentWait", "OrderState", "FulfilState", "BillState"}
            table.Columns.Add(name, GetType(Long))
        Next
        For Each name As String In {"DocumentNo", "SheetName", "PartyName", "FulfilCaption", "BillCaption", "StateCaption"}
            table.Columns.Add(name, GetType(String))
        Next
        table.Columns.Add("DocumentDate", GetType(DateTime))
        table.Columns.Add("ExpectedDate", GetType(DateTime))
        For Each name As String In {"OrderedValue", "FulfilledValue", "BilledValue", "RemainingValue",
            "OrderedQty", "FulfilledQty", "BilledQty", "RemainingQty", "DifferenceQty", "CompletionPercent"}
            table.Columns.Add(name, GetType(Decimal))
        Next
        table.Columns.Add("LineCount", GetType(Integer))
        table.Columns.Add("IsLate", GetType(Boolean))
        table.Columns.Add("LateDays", GetType(Integer))
        Return table
    End Function

    ''' <summary>مفتاح مستند يُستخدم لربط صف المتابعة بصفوف البنود.</summary>
    Public Shared Function TrackingKey(sheetId As Long, fatoraId As Long) As String
        ' Joins both ids with a colon using invariant digits; for example, sheet 5 and fatora 120
        ' give "5:120". The colon keeps sheet 1, fatora 23 distinct from sheet 12, fatora 3.
        Return sheetId.ToString(CultureInfo.InvariantCulture) & ":" & fatoraId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' يحمّل بنود الأوامر لقائمة المتابعة المسطّحة: صف لكل بند بكمياته
    ''' المطلوبة والمُنجَزة والمُفوترة والمُنتَجة وتحت التشغيل، مع قيمها.
    ''' </summary>
    ''' <param name="filter">فلتر الواجهة المشترك مع متابعة الأوامر.</param>
    Public Shared Function LoadTrackingLines(connectionString As String, filter As SilaOrderTrackingFilter, includeValues As Boolean) As DataTable
        If filter Is Nothing Then filter = New SilaOrderTrackingFilter
        ' The customization flag is read once, before any connection is opened. It decides the
        ' shape of the returned table and whether item columns are probed.
        Dim gallalor As Boolean = VelratoOrderProductionTrackingService.GallalorCustomizationOn()
        ' A blank connection string returns an empty table without connecting; its shape follows
        ' the flag and includeValues.
        If String.IsNullOrWhiteSpace(connectionString) Then Return EmptyTrackingLines(gallalor, includeValues)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            If Not VelratoOrderWorkflowSettings.Read(cn, Nothing).SchemaReady Then
                ' When the schema is not ready, the empty table leaves out the extra item
                ' columns and its VelratoGallalor flag is False. The flag always matches the
                ' columns present.
                Return EmptyTrackingLines(False, includeValues)
            End If
            Dim probe As TrackingProbe = TrackingColumnProbe(cn)
            Dim scopeTypes As String = If(filter.PurchaseSide.HasValue,
                If(filter.PurchaseSide.Value, "18", "17"), "17,18")
            Dim gallalorColumns As HashSet(Of String) = Nothing
            ' The connection string is trimmed because it becomes part of the cache key, so
            ' surrounding whitespace does not create separate cache entries.
            If gallalor Then gallalorColumns = ReadGallalorItemColumns(connectionString.Trim(), cn)
            ' @today serves the late-only filter built in BuildTrackingLinesSql. The filter
            ' parameters are always supplied, even when the SQL leaves out their conditions.
            Dim result As DataTable = SilaOrderWorkflowSql.Query(cn, Nothing,
                BuildTrackingLinesSql(scopeTypes, filter, probe, includeValues, gallalorColumns),
                "@from", If(filter.FromDate.HasValue, CType(filter.FromDate.Value.Date, Object), DBNull.Value),
                "@to", If(filter.ToDate.HasValue, CType(filter.ToDate.Value.Date.AddDays(1), Object), DBNull.Value),
                "@state", filter.OrderState, "@branch", filter.BranchID,
                "@sheet", filter.SheetID, "@user", filter.UserNo,
                "@today", Date.Today)
            ' These extended properties describe the table's shape: whether the customization
            ' columns are present and whether values were loaded.
            result.ExtendedProperties("VelratoGallalor") = gallalor
            result.ExtendedProperties("VelratoValues") = includeValues
            ' The derived customization columns are computed in memory after the query, from the
            ' item columns it has just selected.
            If gallalor Then AddTrackingLineGallalorColumns(result, includeValues)
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Checks whether TblFatora has BranchID and EstelamType. COL_LENGTH returns NULL for a missing
    ''' column, so each flag comes out as 1 or 0 without the query referring to the column itself. A
    ''' result with no rows leaves both flags False.
    ''' </summary>
    Private Shared Function TrackingColumnProbe(connection As SqlConnection) As TrackingProbe
        Dim table As DataTable = SilaOrderWorkflowSql.Query(connection, Nothing,
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'BranchID') IS NULL THEN 0 ELSE 1 END AS HasBranch," &
            "CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'EstelamType') IS NULL THEN 0 ELSE 1 END AS HasEstelamType")
        Dim probe As New TrackingProbe
        If table.Rows.Count > 0 Then
            probe.HasBranch = SilaOrderWorkflowSql.ToInt(table.Rows(0)("HasBranch")) = 1
            probe.HasEstelamType = SilaOrderWorkflowSql.ToInt(table.Rows(0)("HasEstelamType")) = 1
        End If
        Return probe
    End Function

    ''' <summary>
    ''' Returns the comma-separated CTEs books, ord, lines and prog without a leading WITH, so
    ''' callers prefix WITH and add further CTEs such as agg after a comma. The types list is placed
    ''' directly into an IN list. filter.SheetCondition is appended verbatim to the books WHERE
    ''' after a space, so it must begin with its own connector, such as AND.
    ''' </summary>
    Private Shared Function TrackingScopeSql(types As String, filter As SilaOrderTrackingFilter, hasBranch As Boolean, hasEstelamType As Boolean) As String
        ' The header conditions are collected here and joined with AND. The deleted-row test is
        ' always present, so the WHERE clause is never empty.
        Dim conditions As New List(Of String) From {"ISNULL(f.Del,0)<>1"}
        If filter.FromDate.HasValue Then conditions.Add("f.DocumentDate>=@from")
        If filter.ToDate.HasValue Then conditions.Add("f.DocumentDate<@to")
        ' A negative OrderState in the filter adds no state condition; 0 and above must match
        ' exactly.
        If filter.OrderState >= 0 Then conditions.Add("CONVERT(int,ISNULL(f.OrderState,0))=@state")
        ' On a database without BranchID the branch filter is dropped silently, and the result
        ' then covers every branch.
        If filter.BranchID > 0 Then
            If hasBranch Then conditions.Add("ISNULL(f.BranchID,0)=@branch")
        End If
        ' prog splits link kind 1 into Ful (target posted, DocumentWait not 1) and FulPend (target
        ' pending), kind 2 posted into Bill, and kind 4 into Prod, ProdPosted and Under by
        ' EstelamType. Without that column the two tests become the constants 0<>1 (true) and 0=1
        ' (false), so every kind 4 link counts as produced and nothing counts as under process.
        Dim producedCondition As String = If(hasEstelamType, "CONVERT(int,ISNULL(t.EstelamType,0))<>1", "CONVERT(int,0)<>1")
        Dim underCondition As String = If(hasEstelamType, "CONVERT(int,ISNULL(t.EstelamType,0))=1", "CONVERT(int,0)=1")
        ' books holds non-deleted workflow sheets of the requested types, optionally limited to
        ' one sheet and to the sheets of the user's group. ord holds non-deleted headers in those
        ' books. lines takes item rows, leaving out ItemID 0 and IsEntajRow rows, and prices them
        ' per base unit as Sar/UnitKmia, reading a zero or NULL UnitKmia as 1; for example, Sar
        ' 120 with UnitKmia 12 gives 10. prog sums non-deleted links to non-deleted targets and
        ' negates them when the target's sheet type is 3 or 4.
        Return "books AS (SELECT SheetID,ISNULL(SheetName,N'') AS SheetName,CONVERT(int,DocumentType) AS BookType FROM dbo.TblSheet " &
            "WHERE ISNULL(Del,0)<>1 AND DocumentType IN (" & types & ") AND ISNULL(OrderWorkflow,0)=1" &
            If(filter.SheetID > 0, " AND SheetID=@sheet", "") &
            If(filter.UserNo <> 0, " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet " &
            "WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user))", "") &
            If(String.IsNullOrWhiteSpace(filter.SheetCondition), "", " " & filter.SheetCondition.Trim()) & "), " &
            "ord AS (SELECT f.DocumentType AS SheetID,f.FatoraID,ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo," &
            "f.DocumentDate,f.ExpectedDate,ISNULL(f.TreeID,0) AS TreeID,CONVERT(int,ISNULL(f.DocumentWait,0)) AS DocumentWait," &
            "CONVERT(int,ISNULL(f.OrderState,0)) AS OrderState,b.SheetName,b.BookType " &
            "FROM dbo.TblFatora f JOIN books b ON b.SheetID=f.DocumentType WHERE " & String.Join(" AND ", conditions.ToArray()) & "), " &
            "lines AS (SELECT h.DocumentType,h.FatoraID,h.IDNumber,ISNULL(h.ItemID,0) AS ItemID,ISNULL(h.ItemName,N'') AS ItemName," &
            "ISNULL(h.UnitID,0) AS UnitID,CONVERT(decimal(18,3),ISNULL(NULLIF(h.UnitKmia,0),1)) AS UnitFactor," &
            "ISNULL(h.StoreID,0) AS StoreID,ISNULL(h.Sar,0) AS Sar," & SilaOrderFulfilmentService.BaseQtySql("h") & " AS Qty," &
            "CONVERT(decimal(21,6),ISNULL(h.Sar,0)/ISNULL(NULLIF(h.UnitKmia,0),1)) AS Price,h.ExpectedDate " &
            "FROM dbo.TblFatoraHaraka h JOIN ord o ON o.SheetID=h.DocumentType AND o.FatoraID=h.FatoraID " &
            "WHERE ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0), " &
            "prog AS (SELECT k.SourceDocType,k.SourceFatoraID,k.SourceLineID," &
            "SUM(CASE WHEN k.LinkKind=1 AND ISNULL(t.DocumentWait,0)<>1 THEN k.Qty*CASE WHEN ts.DocumentType IN (3,4) THEN -1 ELSE 1 END ELSE 0 END) AS Ful," &
            "SUM(CASE WHEN k.LinkKind=1 AND ISNULL(t.DocumentWait,0)=1 THEN k.Qty*CASE WHEN ts.DocumentType IN (3,4) THEN -1 ELSE 1 END ELSE 0 END) AS FulPend," &
            "SUM(CASE WHEN k.LinkKind=2 AND ISNULL(t.DocumentWait,0)<>1 THEN k.Qty*CASE WHEN ts.DocumentType IN (3,4) THEN -1 ELSE 1 END ELSE 0 END) AS Bill," &
            "SUM(CASE WHEN k.LinkKind=4 AND " & producedCondition & " THEN k.Qty*CASE WHEN ts.DocumentType IN (3,4) THEN -1 ELSE 1 END ELSE 0 END) AS Prod," &
            "SUM(CASE WHEN k.LinkKind=4 AND " & producedCondition & " AND ISNULL(t.DocumentWait,0)<>1 THEN k.Qty*CASE WHEN ts.DocumentType IN (3,4) THEN -1 ELSE 1 END ELSE 0 END) AS ProdPosted," &
            "SUM(CASE WHEN k.LinkKind=4 AND " & underCondition & " THEN k.Qty*CASE WHEN ts.DocumentType IN (3,4) THEN -1 ELSE 1 END ELSE 0 END) AS Under " &
            "FROM dbo.TblDocumentLink k JOIN ord o ON o.SheetID=k.SourceDocType AND o.FatoraID=k.SourceFatoraID " &
            "JOIN dbo.TblFatora t ON t.DocumentType=k.TargetDocType AND t.FatoraID=k.TargetFatoraID AND ISNULL(t.Del,0)<>1 " &
            "LEFT JOIN dbo.TblSheet ts ON ts.SheetID=t.DocumentType " &
            "WHERE k.Del=0 GROUP BY k.SourceDocType,k.SourceFatoraID,k.SourceLineID)"
    End Function

    Private Shared Function ClampedQtySql(progress As String, qty As String) As String
        Return "CASE WHEN " & progress & "<0 THEN 0 WHEN " & progress & ">" & qty & " THEN " & qty & " ELSE " & progress & " END"
    End Function

    ''' <summary>
    ''' Floors a SQL expression at zero with no upper cap; for example, -2 becomes 0 and 12 stays 12
    ''' even when only 10 were ordered. The expression text is repeated inside the CASE.
    ''' </summary>
    Private Shared Function FlooredQtySql(progress As String) As String
        Return "CASE WHEN " & progress & "<0 THEN 0 ELSE " & progress & " END"
    End Function

    ''' <summary>
    ''' Returns qty minus progress when that is positive, and 0 otherwise; for example, 10 ordered
    ''' with 4 fulfilled gives 6, and with 12 fulfilled gives 0.
    ''' </summary>
    Private Shared Function RemainingQtySql(progress As String, qty As String) As String
        Return "CASE WHEN " & qty & "-" & progress & ">0 THEN " & qty & "-" & progress & " ELSE 0 END"
    End Function

    ''' <summary>
    ''' Builds the agg CTE with one row per order, over lines left-joined to prog so that a line
    ''' without links counts as zero progress. Fulfilled and billed are floored but not capped, so
    ''' over-delivery raises them; for example, Qty 10, Ful 12 and price 5 give OrderedValue 50,
    ''' FulfilledValue 60 and RemainingValue 0. FulLines and BillLines count lines with positive
    ''' progress; FulDone and BillDone count lines whose progress reaches Qty.
    ''' </summary>
    Private Shared Function TrackingAggSql() As String
        Dim fulfilled As String = FlooredQtySql("ISNULL(p.Ful,0)")
        Dim billed As String = FlooredQtySql("ISNULL(p.Bill,0)")
        Dim remaining As String = RemainingQtySql("ISNULL(p.Ful,0)", "l.Qty")
        Return "agg AS (SELECT l.DocumentType,l.FatoraID,SUM(l.Qty*l.Price) AS OrderedValue," &
            "SUM(" & fulfilled & "*l.Price) AS FulfilledValue,SUM(" & billed & "*l.Price) AS BilledValue," &
            "SUM(" & remaining & "*l.Price) AS RemainingValue,SUM(l.Qty) AS OrderedQty," &
            "SUM(" & fulfilled & ") AS FulfilledQty,SUM(" & billed & ") AS BilledQty,SUM(" & remaining & ") AS RemainingQty," &
            "MIN(l.ExpectedDate) AS LineExpected,COUNT(*) AS LineCount," &
            "SUM(CASE WHEN ISNULL(p.Ful,0)>0 THEN 1 ELSE 0 END) AS FulLines," &
            "SUM(CASE WHEN ISNULL(p.Ful,0)>=l.Qty THEN 1 ELSE 0 END) AS FulDone," &
            "SUM(CASE WHEN ISNULL(p.Bill,0)>0 THEN 1 ELSE 0 END) AS BillLines," &
            "SUM(CASE WHEN ISNULL(p.Bill,0)>=l.Qty THEN 1 ELSE 0 END) AS BillDone " &
            "FROM lines l LEFT JOIN prog p ON p.SourceDocType=l.DocumentType AND p.SourceFatoraID=l.FatoraID AND p.SourceLineID=l.IDNumber " &
            "GROUP BY l.DocumentType,l.FatoraID) "
    End Function

    ''' <summary>يبني استعلام بنود التتبع.</summary>
    Private Shared Function BuildTrackingLinesSql(types As String, filter As SilaOrderTrackingFilter,
                                                  probe As TrackingProbe, includeValues As Boolean,
                                                  gallalorColumns As HashSet(Of String)) As String
        ' Each line's quantities reuse the same floored and remaining expressions as agg, so
        ' summing one order's lines reproduces that order's agg quantities.
        Dim fulfilled As String = FlooredQtySql("ISNULL(p.Ful,0)")
        Dim billed As String = FlooredQtySql("ISNULL(p.Bill,0)")
        Dim remaining As String = RemainingQtySql("ISNULL(p.Ful,0)", "l.Qty")
        ' Delivered-not-billed is fulfilled minus billed, floored at 0; for example, 8 delivered
        ' and 5 billed give 3.
        Dim deliveredNotBilled As String = "CASE WHEN " & fulfilled & "-" & billed & ">0 THEN " & fulfilled & "-" & billed & " ELSE 0 END"
        ' In-store quantity is posted production not yet delivered, floored at 0; for example, 10
        ' produced and posted with 4 delivered give 6.
        Dim inStore As String = "CASE WHEN ISNULL(p.ProdPosted,0)-" & fulfilled & ">0 THEN ISNULL(p.ProdPosted,0)-" & fulfilled & " ELSE 0 END"
        ' The quantity left to produce applies only to book type 17 and subtracts both produced
        ' and under-process quantities; for example, 10 ordered, 3 produced and 2 under process
        ' give 5. Every other book type shows 0.
        Dim toProduce As String = "CASE WHEN o.BookType=17 AND l.Qty-ISNULL(p.Prod,0)-ISNULL(p.Under,0)>0 THEN l.Qty-ISNULL(p.Prod,0)-ISNULL(p.Under,0) ELSE 0 END"
        ' When values are excluded, the same column names come back as typed NULLs. The schema is
        ' therefore the same either way, and bindings to Price or the value columns still resolve.
        Dim values As String = If(includeValues,
            "CONVERT(decimal(21,6),l.Sar) AS Price,CONVERT(decimal(21,6),l.Qty*l.Price) AS OrderedValue," &
            "CONVERT(decimal(21,6)," & fulfilled & "*l.Price) AS FulfilledValue,CONVERT(decimal(21,6)," &
            billed & "*l.Price) AS BilledValue," &
            "CONVERT(decimal(21,6)," & remaining & "*l.Price) AS RemainingValue,",
            "CONVERT(decimal(21,6),NULL) AS Price,CONVERT(decimal(21,6),NULL) AS OrderedValue," &
            "CONVERT(decimal(21,6),NULL) AS FulfilledValue,CONVERT(decimal(21,6),NULL) AS BilledValue," &
            "CONVERT(decimal(21,6),NULL) AS RemainingValue,")
        Dim gallalorSelect As String = String.Empty
        Dim gallalorJoin As String = String.Empty
        ' gallalorColumns is Nothing unless the customization is on. When it is on, every
        ' configured item column appears in the SELECT: read from TblItem when the probe found it,
        ' otherwise as a typed NULL (nvarchar(200) for text columns, decimal(18,4) for the rest).
        ' The row shape therefore does not depend on which columns the database has.
        If gallalorColumns IsNot Nothing Then
            gallalorJoin = " LEFT JOIN dbo.TblItem i ON i.ItemID=l.ItemID"
            Dim parts As New List(Of String)
            For Each column As String In VelratoOrderProductionTrackingService.GallalorItemColumns
                Dim textual As Boolean = VelratoOrderProductionTrackingService.GallalorTextColumns.Contains(column, StringComparer.OrdinalIgnoreCase)
                parts.Add(If(gallalorColumns.Contains(column),
                    If(textual, "CONVERT(nvarchar(200),i." & "[" & column & "]" & ")", "i." & "[" & column & "]"),
                    If(textual, "CONVERT(nvarchar(200),NULL)", "CONVERT(decimal(18,4),NULL)")) & " AS [" & column & "]")
            Next
            gallalorSelect = "," & String.Join(",", parts.ToArray())
        End If
        ' The late-only filter applies in SQL the same rule LoadTrackingCore applies in memory:
        ' OrderState 1, not every line fully fulfilled, and a document expected date (or, failing
        ' that, the earliest line date) before @today. agg is joined only when this filter is on.
        Dim aggJoin As String = If(filter.LateOnly, " LEFT JOIN agg a ON a.DocumentType=o.SheetID AND a.FatoraID=o.FatoraID ", String.Empty)
        Dim filterSql As String = If(filter.LateOnly,
            " WHERE o.OrderState=1 AND (ISNULL(a.FulLines,0)=0 OR ISNULL(a.FulDone,0)<>ISNULL(a.LineCount,0)) AND COALESCE(o.ExpectedDate,a.LineExpected)<@today",
            String.Empty)
        ' LineOrder numbers the lines from 1 within each order, by IDNumber. Every quantity is
        ' given twice, once in base units (the …Base columns) and once divided by UnitFactor; for
        ' example, 24 base with factor 12 gives Ordered 2. A line's ExpectedDate prefers the
        ' line's own date over the header's, the reverse of the document-level fallback.
        Return "WITH " & TrackingScopeSql(types, filter, probe.HasBranch, probe.HasEstelamType) & "," & TrackingAggSql() &
            "SELECT o.SheetID,o.FatoraID,l.IDNumber AS LineID,ROW_NUMBER() OVER (PARTITION BY o.SheetID,o.FatoraID ORDER BY l.IDNumber) AS LineOrder,l.ItemID,l.ItemName," &
            "ISNULL(u.UnitName,N'') AS UnitName,l.UnitFactor,ISNULL(st.StoreName,N'') AS StoreName,COALESCE(l.ExpectedDate,o.ExpectedDate) AS ExpectedDate," &
            "CONVERT(decimal(18,3),l.Qty) AS OrderedBase,CONVERT(decimal(18,3),l.Qty/l.UnitFactor) AS Ordered," &
            "CONVERT(decimal(18,3)," & fulfilled & ") AS FulfilledBase,CONVERT(decimal(18,3)," & fulfilled & "/l.UnitFactor) AS Fulfilled," &
            "CONVERT(decimal(18,3),ISNULL(p.FulPend,0)) AS FulfilPendingBase,CONVERT(decimal(18,3),ISNULL(p.FulPend,0)/l.UnitFactor) AS FulfilPending," &
            "CONVERT(decimal(18,3)," & billed & ") AS BilledBase,CONVERT(decimal(18,3)," & billed & "/l.UnitFactor) AS Billed," &
            "CONVERT(decimal(18,3)," & remaining & ") AS RemainingBase,CONVERT(decimal(18,3)," & remaining & "/l.UnitFactor) AS Remaining," &
            "CONVERT(decimal(18,3)," & fulfilled & "-l.Qty) AS DifferenceBase,CONVERT(decimal(18,3),(" & fulfilled & "-l.Qty)/l.UnitFactor) AS Difference," &
            "CONVERT(decimal(18,3)," & deliveredNotBilled & ") AS DeliveredNotBilledBase,CONVERT(decimal(18,3)," & deliveredNotBilled & "/l.UnitFactor) AS DeliveredNotBilled," &
            "CONVERT(decimal(9,2),ISNULL(" & fulfilled & "/NULLIF(l.Qty,0)*100,0)) AS CompletionPercent," & values &
            "CONVERT(decimal(18,3),ISNULL(p.Prod,0)) AS ProducedBase,CONVERT(decimal(18,3),ISNULL(p.Prod,0)/l.UnitFactor) AS Produced," &
            "CONVERT(decimal(18,3),ISNULL(p.ProdPosted,0)) AS ProducedPostedBase,CONVERT(decimal(18,3),ISNULL(p.ProdPosted,0)/l.UnitFactor) AS ProducedPosted," &
            "CONVERT(decimal(18,3),ISNULL(p.Under,0)) AS UnderProcessBase,CONVERT(decimal(18,3),ISNULL(p.Under,0)/l.UnitFactor) AS UnderProcess," &
            "CONVERT(decimal(18,3)," & inStore & ") AS InStoreForOrderBase,CONVERT(decimal(18,3)," & inStore & "/l.UnitFactor) AS InStoreForOrder," &
            "CONVERT(decimal(18,3)," & toProduce & ") AS RemainingToProduceBase,CONVERT(decimal(18,3)," & toProduce & "/l.UnitFactor) AS RemainingToProduce" &
            gallalorSelect & " FROM lines l JOIN ord o ON o.SheetID=l.DocumentType AND o.FatoraID=l.FatoraID " &
            "LEFT JOIN prog p ON p.SourceDocType=l.DocumentType AND p.SourceFatoraID=l.FatoraID AND p.SourceLineID=l.IDNumber " & aggJoin &
            "LEFT JOIN dbo.TblUnity u ON u.UnitID=l.UnitID LEFT JOIN dbo.TblStore st ON st.StoreID=l.StoreID" & gallalorJoin & filterSql &
            " ORDER BY o.DocumentDate DESC,o.FatoraID DESC,l.IDNumber"
    End Function

    ''' <summary>الأعمدة المتاحة فعلاً في <c>dbo.TblItem</c> من أعمدة الصنف الإضافية.</summary>
    Private Shared Function ReadGallalorItemColumns(connectionString As String, connection As SqlConnection) As HashSet(Of String)
        ' Only positive probe results are cached, keyed by connection string and column. A column
        ' found once is never probed again for that string, while a missing column is probed again
        ' on every call, so a column added later is picked up.
        Dim available As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim unprobed As New List(Of String)
        ' The lock covers cache reads and writes but not the query. Two concurrent callers may
        ' both run the probe, and adding a key that is already in the set changes nothing.
        SyncLock GallalorProbeSync
            For Each column As String In VelratoOrderProductionTrackingService.GallalorItemColumns
                If GallalorProbePositive.Contains(connectionString & "|" & column) Then
                    available.Add(column)
                Else
                    unprobed.Add(column)
                End If
            Next
        End SyncLock
        If unprobed.Count > 0 Then
            ' All unprobed columns are tested in one SELECT of COL_LENGTH checks, each aliased
            ' Has_ plus the column name, which the read loop below looks up.
            Dim probeSql As String = String.Join(",", unprobed.Select(Function(column) "CASE WHEN COL_LENGTH(N'dbo.TblItem',N'" & column & "') IS NULL THEN 0 ELSE 1 END AS [Has_" & column & "]").ToArray())
            Dim probe As DataTable = SilaOrderWorkflowSql.Query(connection, Nothing, "SELECT " & probeSql)
            ' If the probe returns no row, the uncached columns are treated as absent for this
            ' call and nothing is cached.
            If probe.Rows.Count > 0 Then
                SyncLock GallalorProbeSync
                    For Each column As String In unprobed
                        If SilaOrderWorkflowSql.ToInt(probe.Rows(0)("Has_" & column)) = 1 Then
                            available.Add(column)
                            GallalorProbePositive.Add(connectionString & "|" & column)
                        End If
                    Next
                End SyncLock
            End If
        End If
        Return available
    End Function

    ''' <summary>يضيف أعمدة المساحة وسعر المتر والأطنان لجدول بنود التتبع.</summary>
    Private Shared Sub AddTrackingLineGallalorColumns(table As DataTable, includeValues As Boolean)
        ' Adds five decimal columns and fills them row by row from the item columns and the base
        ' quantities. TotalMasaha is ItemMasaha times the ordered base quantity, rounded to 3
        ' places; for example, 2.5 times 4 gives 10.000. The three tonnage columns come from
        ' VelratoOrderProductionTrackingService.Tons, fed the ordered, produced and
        ' remaining-to-produce base quantities.
        For Each column As String In {"TotalMasaha", "MetrSar", "OrderedTons", "ProducedTons", "RemainingTons"}
            table.Columns.Add(column, GetType(Decimal))
        Next
        For Each row As DataRow In table.Rows
            Dim masaha As Decimal = GallalorLineValue(row, "ItemMasaha")
            Dim kham1 As Decimal = GallalorLineValue(row, "ItemKham1Wazn")
            Dim kham2 As Decimal = GallalorLineValue(row, "ItemKham2Wazn")
            Dim kham3 As Decimal = GallalorLineValue(row, "ItemKham3Wazn")
            Dim ordered As Decimal = SilaOrderWorkflowSql.ToDec(row("OrderedBase"))
            Dim produced As Decimal = SilaOrderWorkflowSql.ToDec(row("ProducedBase"))
            Dim remaining As Decimal = SilaOrderWorkflowSql.ToDec(row("RemainingToProduceBase"))
            row("TotalMasaha") = Decimal.Round(masaha * ordered, 3)
            ' MetrSar divides the row's Price column (the raw Sar) by ItemMasaha, using 1 when the
            ' area is 0; for example, 150 over 2.5 gives 60.000, and over 0 gives 150. It is
            ' DBNull when values are excluded.
            row("MetrSar") = If(includeValues,
                CObj(Decimal.Round(SilaOrderWorkflowSql.ToDec(row("Price")) / If(masaha = 0D, 1D, masaha), 3)), DBNull.Value)
            row("OrderedTons") = VelratoOrderProductionTrackingService.Tons(kham1, kham2, kham3, masaha, ordered)
            row("ProducedTons") = VelratoOrderProductionTrackingService.Tons(kham1, kham2, kham3, masaha, produced)
            row("RemainingTons") = VelratoOrderProductionTrackingService.Tons(kham1, kham2, kham3, masaha, remaining)
        Next
    End Sub

    ''' <summary>
    ''' Reads a cell as a decimal and gives 0 for DBNull or for a value that cannot be converted, so
    ''' one bad item value does not stop the loop.
    ''' </summary>
    Private Shared Function GallalorLineValue(row As DataRow, column As String) As Decimal
        Dim value As Object = row(column)
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Try
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        Catch
            Return 0D
        End Try
    End Function

    ' تُحفظ الأعمدة الموجودة لكل نص اتصال لتفادي إعادة فحصها في كل نداء.
    Private Shared ReadOnly GallalorProbeSync As New Object
    ''' <summary>
    ''' Entries have the form "connectionString|column" and are compared ordinally, so connection
    ''' strings differing only in case are cached separately. Entries are never removed for the life
    ''' of the process.
    ''' </summary>
    Private Shared ReadOnly GallalorProbePositive As New HashSet(Of String)(StringComparer.Ordinal)

    ''' <summary>
    ''' Builds the line-tracking schema without a query. With the flag on, it adds the configured
    ''' item columns (string for text columns, decimal otherwise) and the five derived columns. It
    ''' stamps the same extended properties a loaded table carries.
    ''' </summary>
    Private Shared Function EmptyTrackingLines(gallalor As Boolean, includeValues As Boolean) As DataTable
        Dim table As New DataTable("OrderTrackingLines") With {.Locale = CultureInfo.InvariantCulture}
        For Each name As String In {"SheetID", "FatoraID", "LineID", "LineOrder", "ItemID"}
            table.Columns.Add(name, GetType(Long))
        Next
        For Each name As String In {"ItemName", "UnitName", "StoreName"}
            table.Columns.Add(name, GetType(String))
        Next
        table.Columns.Add("ExpectedDate", GetType(DateTime))
        For Each name As String In {"UnitFactor", "Ordered", "OrderedBase", "Fulfilled", "FulfilledBase",
            "FulfilPending", "FulfilPendingBase", "Billed", "BilledBase", "Remaining", "RemainingBase",
            "Difference", "DifferenceBase", "DeliveredNotBilled", "DeliveredNotBilledBase", "CompletionPercent",
            "Price", "OrderedValue", "FulfilledValue", "BilledValue", "RemainingValue",
            "Produced", "ProducedBase", "ProducedPosted", "ProducedPostedBase",
            "UnderProcess", "UnderProcessBase", "InStoreForOrder", "InStoreForOrderBase",
            "RemainingToProduce", "RemainingToProduceBase"}
            table.Columns.Add(name, GetType(Decimal))
        Next
        If gallalor Then
            For Each name As String In VelratoOrderProductionTrackingService.GallalorItemColumns
                table.Columns.Add(name, If(VelratoOrderProductionTrackingService.GallalorTextColumns.Contains(name, StringComparer.OrdinalIgnoreCase), GetType(String), GetType(Decimal)))
            Next
            For Each name As String In {"TotalMasaha", "MetrSar", "OrderedTons", "ProducedTons", "RemainingTons"}
                table.Columns.Add(name, GetType(Decimal))
            Next
        End If
        table.ExtendedProperties("VelratoGallalor") = gallalor
        table.ExtendedProperties("VelratoValues") = includeValues
        Return table
    End Function

    ''' <summary>
    ''' يحمّل طابور أذونات الاستلام والتسليم المعلَّقة المرتبطة بأوامر، لدفاتر
    ''' المستخدم، مع أرقام الأوامر المرتبطة وتمييز أذونات استلام الإنتاج.
    ''' </summary>
    ''' <param name="permitTypeFilter">15 أو 16 لإذن واحد، وأي قيمة أخرى للجميع.</param>
    Public Shared Function LoadFulfilQueue(connectionString As String, userNo As Long, permitTypeFilter As Integer, Optional sheetCondition As String = Nothing) As DataTable
        ' Lists pending permits (DocumentWait 1) in workflow books of type 15 or 16 that are
        ' linked by kind 1 or 4 from a book of type 17 or 18. The empty table is returned only
        ' when the schema is not ready.
        Dim empty As DataTable = EmptyFulfilQueue()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            If Not VelratoOrderWorkflowSettings.Read(cn, Nothing).SchemaReady Then Return empty
            ' Only 15 or 16 narrows the list; any other filter value, such as 0, includes both
            ' types.
            Dim permitTypes As String = If(permitTypeFilter = 15 OrElse permitTypeFilter = 16,
                permitTypeFilter.ToString(CultureInfo.InvariantCulture), "15,16")
            ' books is limited to the user's group sheets when userNo is not 0, and takes the
            ' optional raw sheetCondition. lines totals the base quantity per permit and shows
            ' MIN(StoreID), so a permit spanning stores shows the store with the lowest id.
            ' OrderNumbers joins distinct order numbers with "، " through FOR XML PATH, and STUFF
            ' removes the first two characters, which are the leading separator; an order without
            ' a DocumentNo is listed by its FatoraID. Rows come oldest first.
            Dim sql As String =
                "WITH books AS (SELECT SheetID,ISNULL(SheetName,N'') AS SheetName," &
                "CONVERT(int,DocumentType) AS BookType FROM dbo.TblSheet " &
                "WHERE ISNULL(Del,0)<>1 AND DocumentType IN (" & permitTypes & ") AND ISNULL(OrderWorkflow,0)=1" &
                If(userNo <> 0, " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet " &
                "WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user))", "") & If(String.IsNullOrWhiteSpace(sheetCondition), "", " " & sheetCondition.Trim()) & "), " &
                "perms AS (SELECT p.DocumentType AS SheetID,p.FatoraID," &
                "ISNULL(CONVERT(nvarchar(50),p.DocumentNo),N'') AS DocumentNo,p.DocumentDate," &
                "ISNULL(p.TreeID,0) AS TreeID,b.SheetName,b.BookType " &
                "FROM dbo.TblFatora p JOIN books b ON b.SheetID=p.DocumentType " &
                "WHERE ISNULL(p.Del,0)<>1 AND ISNULL(p.DocumentWait,0)=1), " &
                "lines AS (SELECT h.DocumentType,h.FatoraID,COUNT(*) AS LineCount," &
                "SUM(" & SilaOrderFulfilmentService.BaseQtySql("h") & ") AS TotalQty," &
                "MIN(ISNULL(h.StoreID,0)) AS StoreID FROM dbo.TblFatoraHaraka h " &
                "JOIN perms k ON k.SheetID=h.DocumentType AND k.FatoraID=h.FatoraID " &
                "WHERE ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0 " &
                "GROUP BY h.DocumentType,h.FatoraID) " &
                "SELECT k.SheetID,k.FatoraID,k.DocumentNo,k.SheetName,k.BookType,k.DocumentDate," &
                "ISNULL(tr.TreeName,N'') AS PartyName,ISNULL(st.StoreName,N'') AS StoreName," &
                "CONVERT(int,ISNULL(l.LineCount,0)) AS LineCount,CONVERT(decimal(18,3),ISNULL(l.TotalQty,0)) AS TotalQty," &
                "ISNULL(q.OrderNumbers,N'') AS OrderNumbers," &
                "CONVERT(int,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblDocumentLink k4 JOIN dbo.TblSheet os4 ON os4.SheetID=k4.SourceDocType AND os4.DocumentType IN (17,18) " &
                "WHERE k4.LinkKind=4 AND k4.Del=0 AND k4.TargetDocType=k.SheetID AND k4.TargetFatoraID=k.FatoraID) THEN 1 ELSE 0 END) AS IsProduction " &
                "FROM perms k LEFT JOIN lines l ON l.DocumentType=k.SheetID AND l.FatoraID=k.FatoraID " &
                "LEFT JOIN dbo.TblTree tr ON tr.TreeID=k.TreeID LEFT JOIN dbo.TblStore st ON st.StoreID=l.StoreID " &
                "OUTER APPLY (SELECT STUFF((SELECT DISTINCT N'، ' + " &
                "ISNULL(NULLIF(o.DocumentNo,N''),CONVERT(nvarchar(20),k2.SourceFatoraID)) " &
                "FROM dbo.TblDocumentLink k2 JOIN dbo.TblSheet os ON os.SheetID=k2.SourceDocType AND os.DocumentType IN (17,18) " &
                "JOIN dbo.TblFatora o ON o.DocumentType=k2.SourceDocType AND o.FatoraID=k2.SourceFatoraID AND ISNULL(o.Del,0)<>1 " &
                "WHERE k2.LinkKind IN (1,4) AND k2.Del=0 AND k2.TargetDocType=k.SheetID AND k2.TargetFatoraID=k.FatoraID " &
                "FOR XML PATH(N''),TYPE).value(N'.','nvarchar(max)'),1,2,N'') AS OrderNumbers) q " &
                "WHERE EXISTS(SELECT 1 FROM dbo.TblDocumentLink k3 JOIN dbo.TblSheet os3 ON os3.SheetID=k3.SourceDocType AND os3.DocumentType IN (17,18) " &
                "WHERE k3.LinkKind IN (1,4) AND k3.Del=0 AND k3.TargetDocType=k.SheetID AND k3.TargetFatoraID=k.FatoraID) " &
                "ORDER BY k.DocumentDate,k.FatoraID"
            ' @user is always sent, but the SQL uses it only when userNo is not 0.
            Dim result As DataTable = SilaOrderWorkflowSql.Query(cn, Nothing, sql, "@user", userNo)
            result.Columns.Add("TypeCaption", GetType(String))
            For Each row As DataRow In result.Rows
                ' Permits flagged IsProduction get a fixed production-receipt caption; the others
                ' take the chain caption for their book type.
                row("TypeCaption") = If(SilaOrderWorkflowSql.ToInt(row("IsProduction")) = 1, "استلام إنتاج",
                    SilaDocumentTypeNames.ChainCaption(SilaOrderWorkflowSql.ToInt(row("BookType"))))
            Next
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Uses the same columns as the permit queue, so a screen binds the same way when the schema is
    ''' not ready; the integer fields are typed Long here.
    ''' </summary>
    Private Shared Function EmptyFulfilQueue() As DataTable
        Dim table As New DataTable With {.Locale = CultureInfo.InvariantCulture}
        For Each name As String In {"SheetID", "FatoraID", "BookType", "LineCount", "IsProduction"}
            table.Columns.Add(name, GetType(Long))
        Next
        For Each name As String In {"DocumentNo", "SheetName", "PartyName", "StoreName", "OrderNumbers", "TypeCaption"}
            table.Columns.Add(name, GetType(String))
        Next
        table.Columns.Add("DocumentDate", GetType(DateTime))
        table.Columns.Add("TotalQty", GetType(Decimal))
        Return table
    End Function

    ''' <summary>
    ''' يحمّل طابور الفواتير الجزئية: أوامر مؤكَّدة بقي منها ما يُفوتَر وفق
    ''' سياسة الفوترة لدفترها. <paramref name="kindFilter"/> = 17 للمبيعات أو 18
    ''' للمشتريات، وأي قيمة أخرى للجميع. تحسب القيم: المُباع، المُنجَز، المُفوتر،
    ''' والمتبقي للفوترة.
    ''' </summary>
    Public Shared Function LoadBillQueue(connectionString As String, userNo As Long, kindFilter As Integer, Optional sheetCondition As String = Nothing) As DataTable
        ' Only orders with OrderState 1 are considered. Per line, fulfilled and billed are clamped
        ' to the range 0 to Qty; for example, Ful 12 on Qty 10 counts as 10, and a negative sum
        ' counts as 0. RemainingReceived is fulfilled minus billed, and RemainingOrdered is Qty
        ' minus billed, both floored at 0. A NULL BillingPolicy reads as 1.
        Dim empty As DataTable = EmptyBillQueue()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            If Not VelratoOrderWorkflowSettings.Read(cn, Nothing).SchemaReady Then Return empty
            ' Only 17 or 18 narrows the queue; any other kindFilter includes both.
            Dim kinds As String = If(kindFilter = 17 OrElse kindFilter = 18,
                kindFilter.ToString(CultureInfo.InvariantCulture), "17,18")
            ' The remaining value and quantity follow the book's BillingPolicy: 2 uses the
            ' remainder from ordered, 3 the larger of the two, and any other value the remainder
            ' from received. For example, with Qty 10 at price 5, 6 delivered and 4 billed, the
            ' received remainder is 2 (value 10) and the ordered remainder is 6 (value 30). Policy
            ' 1 then shows 2, and policies 2 and 3 show 6. Orders whose policy quantity is 0 are
            ' left out.
            Dim sql As String =
                "WITH books AS (SELECT SheetID,ISNULL(SheetName,N'') AS SheetName,CONVERT(int,DocumentType) AS BookType,CONVERT(int,ISNULL(BillingPolicy,1)) AS BillingPolicy FROM dbo.TblSheet " &
                "WHERE ISNULL(Del,0)<>1 AND DocumentType IN (" & kinds & ") AND ISNULL(OrderWorkflow,0)=1" &
                If(userNo <> 0, " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet " &
                "WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user))", "") & If(String.IsNullOrWhiteSpace(sheetCondition), "", " " & sheetCondition.Trim()) & "), " &
                "ord AS (SELECT f.DocumentType AS SheetID,f.FatoraID,ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo," &
                "f.DocumentDate,ISNULL(f.TreeID,0) AS TreeID,CONVERT(int,ISNULL(f.OrderState,0)) AS OrderState,b.SheetName,b.BookType,b.BillingPolicy " &
                "FROM dbo.TblFatora f JOIN books b ON b.SheetID=f.DocumentType " &
                "WHERE ISNULL(f.Del,0)<>1 AND CONVERT(int,ISNULL(f.OrderState,0))=1), " &
                "lines AS (SELECT h.DocumentType,h.FatoraID,h.IDNumber," & SilaOrderFulfilmentService.BaseQtySql("h") & " AS Qty," &
                "CONVERT(decimal(21,6),ISNULL(h.Sar,0)/ISNULL(NULLIF(h.UnitKmia,0),1)) AS Price " &
                "FROM dbo.TblFatoraHaraka h JOIN ord o ON o.SheetID=h.DocumentType AND o.FatoraID=h.FatoraID " &
                "WHERE ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0), " &
                "prog AS (SELECT k.SourceDocType,k.SourceFatoraID,k.SourceLineID," &
                "SUM(CASE WHEN k.LinkKind=1 AND ISNULL(t.DocumentWait,0)<>1 THEN k.Qty*CASE WHEN ts.DocumentType IN (3,4) THEN -1 ELSE 1 END ELSE 0 END) AS Ful," &
                "SUM(CASE WHEN k.LinkKind=2 AND ISNULL(t.DocumentWait,0)<>1 THEN k.Qty*CASE WHEN ts.DocumentType IN (3,4) THEN -1 ELSE 1 END ELSE 0 END) AS Bill," &
                "MAX(CASE WHEN k.LinkKind=1 THEN t.DocumentDate END) AS LastPermitDate FROM dbo.TblDocumentLink k " &
                "JOIN ord o ON o.SheetID=k.SourceDocType AND o.FatoraID=k.SourceFatoraID " &
                "JOIN dbo.TblFatora t ON t.DocumentType=k.TargetDocType AND t.FatoraID=k.TargetFatoraID AND ISNULL(t.Del,0)<>1 " &
                "LEFT JOIN dbo.TblSheet ts ON ts.SheetID=t.DocumentType " &
                "WHERE k.Del=0 GROUP BY k.SourceDocType,k.SourceFatoraID,k.SourceLineID), " &
                "agg AS (SELECT l.DocumentType,l.FatoraID," &
                "SUM(l.Qty*l.Price) AS OrderedValue," &
                "SUM(CASE WHEN ISNULL(p.Ful,0)<0 THEN 0 WHEN ISNULL(p.Ful,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Ful,0) END*l.Price) AS FulfilledValue," &
                "SUM(CASE WHEN ISNULL(p.Bill,0)<0 THEN 0 WHEN ISNULL(p.Bill,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Bill,0) END*l.Price) AS BilledValue," &
                "SUM(CASE WHEN (CASE WHEN ISNULL(p.Ful,0)<0 THEN 0 WHEN ISNULL(p.Ful,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Ful,0) END)-(CASE WHEN ISNULL(p.Bill,0)<0 THEN 0 WHEN ISNULL(p.Bill,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Bill,0) END)>0 THEN (CASE WHEN ISNULL(p.Ful,0)<0 THEN 0 WHEN ISNULL(p.Ful,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Ful,0) END)-(CASE WHEN ISNULL(p.Bill,0)<0 THEN 0 WHEN ISNULL(p.Bill,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Bill,0) END) ELSE 0 END*l.Price) AS RemainingReceived," &
                "SUM(CASE WHEN l.Qty-(CASE WHEN ISNULL(p.Bill,0)<0 THEN 0 WHEN ISNULL(p.Bill,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Bill,0) END)>0 THEN l.Qty-(CASE WHEN ISNULL(p.Bill,0)<0 THEN 0 WHEN ISNULL(p.Bill,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Bill,0) END) ELSE 0 END*l.Price) AS RemainingOrdered," &
                "SUM(CASE WHEN (CASE WHEN ISNULL(p.Ful,0)<0 THEN 0 WHEN ISNULL(p.Ful,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Ful,0) END)-(CASE WHEN ISNULL(p.Bill,0)<0 THEN 0 WHEN ISNULL(p.Bill,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Bill,0) END)>0 THEN (CASE WHEN ISNULL(p.Ful,0)<0 THEN 0 WHEN ISNULL(p.Ful,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Ful,0) END)-(CASE WHEN ISNULL(p.Bill,0)<0 THEN 0 WHEN ISNULL(p.Bill,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Bill,0) END) ELSE 0 END) AS RemainingReceivedQty," &
                "SUM(CASE WHEN l.Qty-(CASE WHEN ISNULL(p.Bill,0)<0 THEN 0 WHEN ISNULL(p.Bill,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Bill,0) END)>0 THEN l.Qty-(CASE WHEN ISNULL(p.Bill,0)<0 THEN 0 WHEN ISNULL(p.Bill,0)>l.Qty THEN l.Qty ELSE ISNULL(p.Bill,0) END) ELSE 0 END) AS RemainingOrderedQty, MAX(p.LastPermitDate) AS LastPermitDate FROM lines l LEFT JOIN prog p ON p.SourceDocType=l.DocumentType AND p.SourceFatoraID=l.FatoraID AND p.SourceLineID=l.IDNumber GROUP BY l.DocumentType,l.FatoraID) " &
                "SELECT o.SheetID,o.FatoraID,o.DocumentNo,o.SheetName,o.BookType,o.DocumentDate,ISNULL(tr.TreeName,N'') AS PartyName," &
                "CONVERT(decimal(18,3),ISNULL(a.OrderedValue,0)) AS OrderedValue," &
                "CONVERT(decimal(18,3),ISNULL(a.FulfilledValue,0)) AS FulfilledValue," &
                "CONVERT(decimal(18,3),ISNULL(a.BilledValue,0)) AS BilledValue," &
                "CONVERT(decimal(18,3),CASE o.BillingPolicy WHEN 2 THEN ISNULL(a.RemainingOrdered,0) WHEN 3 THEN CASE WHEN ISNULL(a.RemainingOrdered,0)>ISNULL(a.RemainingReceived,0) THEN ISNULL(a.RemainingOrdered,0) ELSE ISNULL(a.RemainingReceived,0) END ELSE ISNULL(a.RemainingReceived,0) END) AS RemainingValue," &
                "CONVERT(decimal(18,3),ISNULL(a.RemainingReceivedQty,0)) AS RemainingReceivedQty,CONVERT(decimal(18,3),CASE o.BillingPolicy WHEN 2 THEN ISNULL(a.RemainingOrderedQty,0) WHEN 3 THEN CASE WHEN ISNULL(a.RemainingOrderedQty,0)>ISNULL(a.RemainingReceivedQty,0) THEN ISNULL(a.RemainingOrderedQty,0) ELSE ISNULL(a.RemainingReceivedQty,0) END ELSE ISNULL(a.RemainingReceivedQty,0) END) AS RemainingQty,a.LastPermitDate " &
                "FROM ord o LEFT JOIN agg a ON a.DocumentType=o.SheetID AND a.FatoraID=o.FatoraID " &
                "LEFT JOIN dbo.TblTree tr ON tr.TreeID=o.TreeID " &
                "WHERE CASE o.BillingPolicy WHEN 2 THEN ISNULL(a.RemainingOrderedQty,0) WHEN 3 THEN CASE WHEN ISNULL(a.RemainingOrderedQty,0)>ISNULL(a.RemainingReceivedQty,0) THEN ISNULL(a.RemainingOrderedQty,0) ELSE ISNULL(a.RemainingReceivedQty,0) END ELSE ISNULL(a.RemainingReceivedQty,0) END>0 " &
                "ORDER BY o.DocumentDate,o.FatoraID"
            Dim result As DataTable = SilaOrderWorkflowSql.Query(cn, Nothing, sql, "@user", userNo)
            result.Columns.Add("TypeCaption", GetType(String))
            For Each row As DataRow In result.Rows
                ' The bill queue uses the plain type name for its book type, not the chain caption
                ' that the permit queue uses.
                row("TypeCaption") = SilaDocumentTypeNames.Name(SilaOrderWorkflowSql.ToInt(row("BookType")))
            Next
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Uses the same columns as the bill queue's result, for the case where the schema is not
    ''' ready.
    ''' </summary>
    Private Shared Function EmptyBillQueue() As DataTable
        Dim table As New DataTable With {.Locale = CultureInfo.InvariantCulture}
        For Each name As String In {"SheetID", "FatoraID", "BookType"}
            table.Columns.Add(name, GetType(Long))
        Next
        For Each name As String In {"DocumentNo", "SheetName", "PartyName", "TypeCaption"}
            table.Columns.Add(name, GetType(String))
        Next
        table.Columns.Add("DocumentDate", GetType(DateTime))
        table.Columns.Add("LastPermitDate", GetType(DateTime))
        For Each name As String In {"OrderedValue", "FulfilledValue", "BilledValue", "RemainingValue", "RemainingReceivedQty", "RemainingQty"}
            table.Columns.Add(name, GetType(Decimal))
        Next
        Return table
    End Function

    ''' <summary>
    ''' يحمّل طابور الإنتاج: بنود أوامر البيع المؤكَّدة لأصناف مُنتَجة بقي منها
    ''' ما لم يُسجَّل إنتاجه، مع أمر العمل المرتبط إن وُجد.
    ''' </summary>
    Public Shared Function LoadProduceQueue(connectionString As String, userNo As Long, Optional sheetCondition As String = Nothing) As DataTable
        ' The queue is empty when the connection string is blank, when the schema is not ready, or
        ' when work orders are inactive for the database.
        Dim empty As DataTable = EmptyProduceQueue()
        If String.IsNullOrWhiteSpace(connectionString) Then Return empty
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            If Not VelratoOrderWorkflowSettings.Read(cn, Nothing).SchemaReady Then Return empty
            If Not VelratoOrderWorkflowSettings.WorkOrdersActive(cn, Nothing) Then Return empty
            ' When several work orders point at one order, the newest non-deleted one (highest
            ' GarmetraAmalID) is shown.
            Dim workOrderApply As String =
                "OUTER APPLY (SELECT TOP(1) a.GarmetraAmalID,ISNULL(a.GarmetraAmalName,N'') AS GarmetraAmalName FROM dbo.TblGarmetraAmal a " &
                "WHERE a.OrderSheetID=o.SheetID AND a.OrderFatoraID=o.FatoraID AND ISNULL(a.Del,0)<>1 ORDER BY a.GarmetraAmalID DESC) w "
            ' When TblGarmetraAmal or its OrderFatoraID column is missing, a constant row with id 0
            ' and an empty name stands in, so the SQL still compiles and the columns still
            ' exist.
            If SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(cn, Nothing,
                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblGarmetraAmal',N'U') IS NULL OR COL_LENGTH(N'dbo.TblGarmetraAmal',N'OrderFatoraID') IS NULL THEN 0 ELSE 1 END")) <> 1 Then
                workOrderApply = "OUTER APPLY (SELECT CONVERT(bigint,0) AS GarmetraAmalID,CONVERT(nvarchar(200),N'') AS GarmetraAmalName) w "
            End If
            ' Lists lines from OrderState 1 orders in type 17 books whose item has ItemType 3.
            ' prog reads kind 4 links only, and CROSS APPLY TOP(1) takes the sign and EstelamType
            ' from one header row of each target, so several TblFatora rows per document do not
            ' multiply the quantity. ProducedQty excludes EstelamType 1, while RemainingQty
            ' subtracts every registered quantity; for example, 10 ordered, 4 produced and 3 under
            ' process give 4 and 3. Lines with nothing remaining are dropped.
            Dim sql As String =
                "WITH books AS (SELECT SheetID,ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet " &
                "WHERE ISNULL(Del,0)<>1 AND DocumentType=" & (17).ToString(CultureInfo.InvariantCulture) & " AND ISNULL(OrderWorkflow,0)=1" &
                If(userNo <> 0, " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet " &
                "WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user))", "") & If(String.IsNullOrWhiteSpace(sheetCondition), "", " " & sheetCondition.Trim()) & "), " &
                "ord AS (SELECT f.DocumentType AS SheetID,f.FatoraID,ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo," &
                "f.DocumentDate,f.ExpectedDate,ISNULL(f.TreeID,0) AS TreeID,CONVERT(int,ISNULL(f.OrderState,0)) AS OrderState,b.SheetName " &
                "FROM dbo.TblFatora f JOIN books b ON b.SheetID=f.DocumentType " &
                "WHERE ISNULL(f.Del,0)<>1 AND CONVERT(int,ISNULL(f.OrderState,0))=1), " &
                "lines AS (SELECT h.DocumentType,h.FatoraID,h.IDNumber,ISNULL(h.ItemName,N'') AS ItemName," &
                SilaOrderFulfilmentService.BaseQtySql("h") & " AS Qty,h.ExpectedDate " &
                "FROM dbo.TblFatoraHaraka h JOIN ord o ON o.SheetID=h.DocumentType AND o.FatoraID=h.FatoraID " &
                "WHERE ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0 AND EXISTS(SELECT 1 FROM dbo.TblItem i WHERE i.ItemID=h.ItemID AND i.ItemType=3)), " &
                "prog AS (SELECT k.SourceDocType,k.SourceFatoraID,k.SourceLineID," &
                "SUM(CASE WHEN t.Est<>1 THEN k.Qty*t.Sg ELSE 0 END) AS Prod,SUM(k.Qty*t.Sg) AS Registered " &
                "FROM dbo.TblDocumentLink k JOIN ord o ON o.SheetID=k.SourceDocType AND o.FatoraID=k.SourceFatoraID " &
                "CROSS APPLY (SELECT TOP(1) CASE WHEN s.DocumentType IN (3,4) THEN -1 ELSE 1 END AS Sg, " &
                If(TrackingColumnProbe(cn).HasEstelamType, "CONVERT(int,ISNULL(f.EstelamType,0))", "CONVERT(int,0)") & " AS Est " &
                "FROM dbo.TblFatora f LEFT JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                "WHERE f.DocumentType=k.TargetDocType AND f.FatoraID=k.TargetFatoraID AND ISNULL(f.Del,0)<>1 ORDER BY f.IDNumber) t " &
                "WHERE k.LinkKind=4 AND k.Del=0 GROUP BY k.SourceDocType,k.SourceFatoraID,k.SourceLineID) " &
                "SELECT o.SheetID,o.FatoraID,o.DocumentNo,o.SheetName,o.DocumentDate,ISNULL(tr.TreeName,N'') AS PartyName," &
                "ISNULL(w.GarmetraAmalID,0) AS WorkOrderID,ISNULL(w.GarmetraAmalName,N'') AS WorkOrderName,l.ItemName," &
                "CONVERT(decimal(18,3),l.Qty) AS OrderedQty,CONVERT(decimal(18,3),ISNULL(p.Prod,0)) AS ProducedQty," &
                "CONVERT(decimal(18,3),CASE WHEN l.Qty-ISNULL(p.Registered,0)>0 THEN l.Qty-ISNULL(p.Registered,0) ELSE 0 END) AS RemainingQty,l.ExpectedDate " &
                "FROM ord o JOIN lines l ON l.DocumentType=o.SheetID AND l.FatoraID=o.FatoraID " &
                "LEFT JOIN prog p ON p.SourceDocType=l.DocumentType AND p.SourceFatoraID=l.FatoraID AND p.SourceLineID=l.IDNumber " &
                "LEFT JOIN dbo.TblTree tr ON tr.TreeID=o.TreeID " & workOrderApply &
                "WHERE CASE WHEN l.Qty-ISNULL(p.Registered,0)>0 THEN l.Qty-ISNULL(p.Registered,0) ELSE 0 END>0 " &
                "ORDER BY o.DocumentDate,o.FatoraID,l.IDNumber"
            ' The query result is returned as it is, so its columns come from the SELECT;
            ' EmptyProduceQueue uses the same names for the empty case.
            Return SilaOrderWorkflowSql.Query(cn, Nothing, sql, "@user", userNo)
        End Using
    End Function

    ''' <summary>
    ''' Uses the same columns as the production queue, with the id fields typed Long.
    ''' </summary>
    Private Shared Function EmptyProduceQueue() As DataTable
        Dim table As New DataTable With {.Locale = CultureInfo.InvariantCulture}
        For Each name As String In {"SheetID", "FatoraID", "WorkOrderID"}
            table.Columns.Add(name, GetType(Long))
        Next
        For Each name As String In {"DocumentNo", "SheetName", "PartyName", "WorkOrderName", "ItemName"}
            table.Columns.Add(name, GetType(String))
        Next
        table.Columns.Add("DocumentDate", GetType(DateTime))
        table.Columns.Add("ExpectedDate", GetType(DateTime))
        For Each name As String In {"OrderedQty", "ProducedQty", "RemainingQty"}
            table.Columns.Add(name, GetType(Decimal))
        Next
        Return table
    End Function

    ''' <summary>
    ''' Holds the two column-existence flags. Both stay False unless the probe row sets them, and
    ''' while False the optional columns stay out of the generated SQL.
    ''' </summary>
    Private NotInheritable Class TrackingProbe
        Public HasBranch As Boolean
        Public HasEstelamType As Boolean
    End Class

End Class
