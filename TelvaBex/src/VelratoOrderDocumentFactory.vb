' Creates a follow-on document from an order-workflow source document and keeps the line links and
' source states in step with it. The target's header goes into TblFatora and its lines into
' TblFatoraHaraka. CreateFromSource validates the target sheet and the rules for each link kind,
' reads the remaining source lines, reserves a number under an application lock, inserts the
' header and lines, then records line links and history. EnsurePendingPermit picks a permit book
' and hands a Fulfil request to CreateFromSource. AfterTargetStateChanged recalculates source
' states and, once a permit is approved, calls EnsurePendingPermit for each source.
' ResyncTargetLinks rebuilds a target's link quantities after edits, using AppendRelinkedLines for
' lines without links.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports TelvaBex.SilaOrderWorkflowSql

''' <summary>
''' مصنع المستندات التابعة لأمر:
''' ينشئ مستندًا (كليًا أو جزئيًا) بناء على ما تبقى من المستند المصدر،
''' ويسجل الروابط ويحدّث حالات المستندات المتأثرة.
''' </summary>
Public NotInheritable Class VelratoOrderDocumentFactory
    ''' <summary>
    ''' The private constructor leaves the class with shared members only, so it is never
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Target book types whose new lines carry the quantity in KmiaPay, checked with Contains in
    ''' CreateFromSource.
    ''' </summary>
    Private Shared ReadOnly OutgoingTypes As Integer() = {1, 4, 5, 10, 14, 15, 17}
    ''' <summary>
    ''' Target book types whose new lines carry the quantity in KmiaShra and may take a priced unit
    ''' cost. A type in neither array gets zero in both columns.
    ''' </summary>
    Private Shared ReadOnly IncomingTypes As Integer() = {2, 3, 6, 13, 16, 18}

    ''' <summary>نوع دفتر المستند الهدف بحسب نوع دفتر المصدر ونوع الرابط.</summary>
    Public Shared Function TargetBookType(ByVal sourceBookType As Integer, ByVal kind As SilaDocumentLinkKind) As Integer
        ' A return value of 0 means the source book has no valid target for this kind, and
        ' CreateFromSource refuses that case. Kinds not listed, such as OrderFromRequest, go to
        ' OrderTypeFor.
        Select Case kind
            Case SilaDocumentLinkKind.Fulfil
                Return VelratoOrderWorkflowChain.FulfilTargetType(sourceBookType)
            Case SilaDocumentLinkKind.Bill
                Return VelratoOrderWorkflowChain.BillTargetType(sourceBookType)
            Case SilaDocumentLinkKind.Produce
                ' Produce is tied to one pair of types: source book 17 gives 16, and any other
                ' source gives 0.
                Return If(sourceBookType = 17, 16, 0)
            Case Else
                Return VelratoOrderWorkflowChain.OrderTypeFor(sourceBookType)
        End Select
    End Function

    ''' <summary>دفاتر الدورة من النوع المطلوب، مقيدة اختياريًا بصلاحيات المستخدم وبالتأثير المخزني وبشرط إضافي.</summary>
    Public Shared Function TargetBooks(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                       ByVal bookType As Integer, ByVal userNo As Long,
                                       Optional ByVal stopStock As Boolean? = Nothing,
                                       Optional ByVal sheetCondition As String = "") As List(Of VelratoOrderTargetBook)
        ' An empty list is the answer for a non-positive book type, and also for a database whose
        ' TblSheet has no OrderWorkflow column.
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        Dim books As New List(Of VelratoOrderTargetBook)()
        If bookType <= 0 Then Return books
        ' COL_LENGTH returns NULL for a missing column, so on an older schema this returns no
        ' books instead of failing on the query below.
        If ToInt(Scalar(connection, transaction,
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSheet',N'OrderWorkflow') IS NULL THEN 0 ELSE 1 END")) <> 1 Then
            Return books
        End If

        ' Keeps sheets that are not deleted, have the requested DocumentType and are flagged into
        ' the workflow. StopStock is normalised to 0 or 1.
        Dim sql As String = "SELECT SheetID,ISNULL(SheetName,N'') AS SheetName,CONVERT(int,DocumentType) AS BookType," &
                            "CONVERT(int,ISNULL(StopFatoraHaraka,0)) AS StopStock FROM dbo.TblSheet " &
                            "WHERE ISNULL(Del,0)<>1 AND DocumentType=@t AND ISNULL(OrderWorkflow,0)=1"
        ' A userNo of 0 turns off the group-permission filter, and EnsurePendingPermit relies on
        ' that. The @u parameter is passed either way.
        If userNo <> 0 Then
            sql &= " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@u))"
        End If
        ' An orderKey of "0" means plain SheetID ordering. sheetCondition is appended as-is after
        ' the existing filters, so it must be a fragment that continues the WHERE clause, such as
        ' one that starts with AND.
        Dim orderKey As String = "0"
        If Not String.IsNullOrWhiteSpace(sheetCondition) Then
            sql = sql & " " & sheetCondition.Trim()
            ' When a condition narrows the books, they are ordered by the branch key from
            ' VelratoBranchScope, with SheetID as the tie-breaker.
            orderKey = VelratoBranchScope.BookOrderKey("BranchID")
        End If
        sql &= If(orderKey = "0", " ORDER BY SheetID", " ORDER BY " & orderKey & ", SheetID")

        For Each row As DataRow In SilaOrderWorkflowSql.Query(connection, transaction, sql, "@t", bookType, "@u", userNo).Rows
            Dim book As New VelratoOrderTargetBook() With {
                .SheetID = ToLong(row("SheetID")),
                .SheetName = Convert.ToString(row("SheetName"), CultureInfo.InvariantCulture).Trim(),
                .BookType = ToInt(row("BookType")),
                .StopStock = ToInt(row("StopStock")) = 1
            }
            ' A stopStock of Nothing keeps every book. True keeps only books with StopStock set
            ' and False only those without. For example, stopStock = True over books flagged {1,
            ' 0, 1} returns the first and third.
            If Not stopStock.HasValue OrElse book.StopStock = stopStock.Value Then books.Add(book)
        Next
        Return books
    End Function

    ''' <summary>هل يحتاج دفتر فاتورة الأمر إلى إيقاف التأثير المخزني؟ نعم إذا كان أساس الفوترة الفعلي «كميات مستلَمة»،
    ''' إذ يحرك إذن الاستلام المخزون.</summary>
    Public Shared Function BillBookNeedsStopStock(ByVal basis As SilaOrderBillBasis, ByVal policy As VelratoOrderBillingPolicy) As Boolean
        ' The requested basis is first resolved against the book's policy by EffectiveBasis, so
        ' the answer follows the resolved basis, not the raw argument.
        Return SilaOrderFulfilmentService.EffectiveBasis(policy, basis) = SilaOrderBillBasis.Received
    End Function

    ''' <summary>إن كان الأمر يعمل بالأذون فإن فاتوراته تُنشأ في دفتر موقوف التأثير المخزني مهما كان أساس الفوترة.</summary>
    Public Shared Function BillBookNeedsStopStock(ByVal basis As SilaOrderBillBasis, ByVal policy As VelratoOrderBillingPolicy,
                                                  ByVal orderUsesPermits As Boolean) As Boolean
        ' The permit flag short-circuits: an order that uses permits needs a stop-stock book no
        ' matter what the basis resolves to.
        Return orderUsesPermits OrElse BillBookNeedsStopStock(basis, policy)
    End Function

    ''' <summary>هل يعمل الأمر بالأذون: إنشاء الأذون الآلي مفعّل، أو للأمر رابط تنفيذ (إذن) قائم.</summary>
    Public Shared Function OrderUsesPermits(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                            ByVal sourceDocType As Long, ByVal sourceFatoraId As Long) As Boolean
        ' With automatic permits on, the answer is true without any query. Without them, a
        ' non-positive document id cannot have links and gives false.
        If VelratoOrderWorkflowSettings.Read(connection, transaction).AutoPermit Then Return True
        If sourceFatoraId <= 0 Then Return False
        ' Origin is an optional column. When it exists, only links with Origin 0 count, and when
        ' it is absent the filter is left out so the query still compiles.
        Dim originClause As String = If(TableColumns(connection, transaction, "TblDocumentLink").Contains("Origin"), " AND ISNULL(k.Origin,0)=0", "")
        ' The outer CASE returns 0 when TblDocumentLink does not exist. Otherwise the result is 1
        ' only if a live link of kind 1 leaves this source.
        Return ToInt(Scalar(connection, transaction,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblDocumentLink',N'U') IS NULL THEN 0 ELSE " &
            "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblDocumentLink k WHERE k.SourceDocType=@d AND k.SourceFatoraID=@f " &
            "AND k.LinkKind=1 AND k.Del=0" & originClause & ") THEN 1 ELSE 0 END END",
            New Object() {"@d", sourceDocType, "@f", sourceFatoraId})) = 1
    End Function

    ''' <summary>
    ''' True when the source has a live link of kind 2 whose target document is not deleted and sits
    ''' in a sheet of DocumentType 1 or 2 with the stock-effect stop off. CreateFromSource uses it
    ''' to refuse a Fulfil for an order whose invoice already moved stock.
    ''' </summary>
    Private Shared Function BilledWithStockMovingInvoice(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                                        ByVal sourceDocType As Long, ByVal sourceFatoraId As Long) As Boolean
        Dim originClause As String = If(TableColumns(connection, transaction, "TblDocumentLink").Contains("Origin"), " AND ISNULL(k.Origin,0)=0", "")
        Return ToInt(Scalar(connection, transaction,
            "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblDocumentLink k " &
            "JOIN dbo.TblFatora f ON f.DocumentType=k.TargetDocType AND f.FatoraID=k.TargetFatoraID AND ISNULL(f.Del,0)<>1 " &
            "JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType AND ISNULL(s.StopFatoraHaraka,0)<>1 AND s.DocumentType IN (1,2) " &
            "WHERE k.SourceDocType=@d AND k.SourceFatoraID=@f AND k.LinkKind=2 AND k.Del=0" & originClause & ") THEN 1 ELSE 0 END",
            New Object() {"@d", sourceDocType, "@f", sourceFatoraId})) = 1
    End Function

    ''' <summary>
    ''' دفتر فاتورة الأذون المحدد في إعدادات مسار الأمر لنوع الفاتورة.
    ''' يُرجع سبب الرفض إن لم يُحدَّد الدفتر في «إعدادات النظام» أو لم يكن متاحًا بين الدفاتر الممررة
    ''' الموقوفة التأثير المخزني.
    ''' </summary>
    Public Shared Function PermitInvoiceBookChoice(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                                   ByVal invoiceType As Integer, ByVal books As IEnumerable(Of VelratoOrderTargetBook)) As VelratoPermitInvoiceBookChoice
        ' The configured sheet id for this invoice type comes from the workflow settings. Book
        ' stays Nothing unless a match is found below.
        Dim decision As New VelratoPermitInvoiceBookChoice With {
            .ConfiguredSheetID = VelratoOrderWorkflowSettings.PermitInvoiceBook(connection, transaction, invoiceType)
        }
        ' A non-positive id means nothing is configured. Code becomes "not_set" and the passed
        ' books are not looked at.
        If decision.ConfiguredSheetID <= 0 Then
            decision.Code = "not_set"
            decision.Problem = VelratoOrderWorkflowSettings.PermitInvoiceBookMissingMessage(invoiceType)
            Return decision
        End If
        ' A Nothing sequence is treated as empty and Nothing items are skipped. A match needs both
        ' the configured SheetID and StopStock set, so a configured book that moves stock still
        ' ends as "unavailable".
        decision.Book = (If(books, Enumerable.Empty(Of VelratoOrderTargetBook)())).
                        FirstOrDefault(Function(item) item IsNot Nothing AndAlso item.SheetID = decision.ConfiguredSheetID AndAlso item.StopStock)
        If decision.Book Is Nothing Then
            decision.Code = "unavailable"
            decision.Problem = VelratoOrderWorkflowSettings.PermitInvoiceBookUnavailableMessage(invoiceType)
        End If
        Return decision
    End Function

    ''' <summary>
    ''' ينشئ مستندًا هدفًا بناء على ما تبقى من المستند المصدر، ويسجّل روابط سطوره بسطور المصدر.
    ''' </summary>
    Public Shared Function CreateFromSource(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                            ByVal request As VelratoOrderCreateRequest, ByVal actor As Long,
                                            Optional ByVal canExecute As Func(Of String, Boolean) = Nothing) As VelratoOrderCreateResult
        ' Business refusals return early with only Message set and Created left false. A failed
        ' number reservation or link recording throws instead, leaving rollback of everything
        ' already inserted to the caller's transaction.
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))

        Dim result As New VelratoOrderCreateResult()
        ' CanCreateFrom returns an empty string when creation is allowed. Any other text is shown
        ' to the user as the refusal.
        Dim blocked As String = SilaOrderFulfilmentService.CanCreateFrom(connection, transaction, request.SourceDocType,
                                                                         request.SourceFatoraID, request.Kind)
        If blocked <> String.Empty Then
            result.Message = blocked
            Return result
        End If

        ' The source lock is taken before the book, remaining quantities or header are read, so
        ' every check and quantity below is computed while it is held.
        SilaOrderWorkflowSql.LockDocument(connection, transaction, request.SourceDocType, request.SourceFatoraID)
        Dim sourceBook As SilaOrderWorkflowBook = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, request.SourceDocType)

        ' The target type the chosen sheet must have, derived from the source book type and the
        ' link kind.
        Dim expectedBookType As Integer = TargetBookType(sourceBook.BookType, request.Kind)
        ' UPDLOCK,HOLDLOCK keeps the target sheet row locked until the transaction ends, so its
        ' type, stop-stock flag and numbering table cannot change under this creation.
        Dim targetSheet As DataTable = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT SheetID,ISNULL(SheetName,N'') AS SheetName,CONVERT(int,DocumentType) AS BookType," &
            "ISNULL(TblNoName,N'') AS TblNoName,CONVERT(int,ISNULL(StopFatoraHaraka,0)) AS StopStock " &
            "FROM dbo.TblSheet WITH(UPDLOCK,HOLDLOCK) WHERE SheetID=@s AND ISNULL(Del,0)<>1",
            "@s", request.TargetSheetID)
        ' Refuses a missing or deleted sheet, a sheet of another type, and kinds with no target
        ' (expected type 0). For example, Produce from a book 17 source expects 16, so a sheet of
        ' type 1 is refused.
        If targetSheet.Rows.Count <> 1 OrElse ToInt(targetSheet.Rows(0)("BookType")) <> expectedBookType OrElse expectedBookType = 0 Then
            result.Message = "دفتر المستند الهدف غير صالح لهذا الأمر."
            Return result
        End If

        Dim targetBook As Integer = expectedBookType
        ' TblNoName names the table that numbers this book. Only "Tbl" followed by letters, digits
        ' or underscores is accepted, because the name is put straight into the INSERT below, and
        ' the table must have an identity column named FatoraID.
        Dim targetTable As String = Convert.ToString(targetSheet.Rows(0)("TblNoName"), CultureInfo.InvariantCulture).Trim()
        If Not Regex.IsMatch(targetTable, "^Tbl[A-Za-z0-9_]+$") OrElse
           ToInt(Scalar(connection, transaction,
               "SELECT COUNT(*) FROM sys.identity_columns WHERE object_id=OBJECT_ID(@t) AND name=N'FatoraID'",
               "@t", "dbo." & targetTable)) <> 1 Then
            result.Message = "جدول ترقيم الدفتر الهدف غير موجود؛ احفظ الدفتر من شاشة «الدفـاتر المالية» أولًا."
            Return result
        End If

        ' A Fulfil is refused once a stock-moving invoice has been billed from this order, because
        ' stock has already moved.
        If request.Kind = SilaDocumentLinkKind.Fulfil AndAlso BilledWithStockMovingInvoice(connection, transaction, request.SourceDocType, request.SourceFatoraID) Then
            result.Message = "فاتورة هذا الأمر حرّكت المخزون بنفسها؛ لا يلزم إذن استلام/تسليم له."
            Return result
        End If

        ' For a Bill, the sheet's stop-stock flag must equal the requirement. For example, an
        ' order that uses permits needs a stop-stock book, and picking a book that moves stock
        ' gets the first message.
        If request.Kind = SilaDocumentLinkKind.Bill Then
            Dim stopNeeded As Boolean = BillBookNeedsStopStock(request.Basis, sourceBook.BillingPolicy,
                                                               OrderUsesPermits(connection, transaction, request.SourceDocType, request.SourceFatoraID))
            If stopNeeded <> (ToInt(targetSheet.Rows(0)("StopStock")) = 1) Then
                result.Message = If(stopNeeded,
                    "فاتورة هذا الأمر تحتاج دفتر فواتير مفعّلًا فيه «إيـقـاف التأثير المخزني للفاتورة» (أذون المخزن هي التي تحرك المخزون).",
                    "فوترة المطلوب تحتاج دفتر فواتير يحرك المخزون («إيـقـاف التأثير المخزني للفاتورة» مطفأ).")
                Return result
            End If
            ' When the stock effect must be stopped, the target must also be exactly the permit
            ' invoice book set for this type in the settings. A missing setting and a different
            ' sheet each get their own message.
            If stopNeeded Then
                Dim configuredPermitBook As Long = VelratoOrderWorkflowSettings.PermitInvoiceBook(connection, transaction, expectedBookType)
                If configuredPermitBook <= 0 Then
                    result.Message = VelratoOrderWorkflowSettings.PermitInvoiceBookMissingMessage(expectedBookType)
                    Return result
                End If
                If configuredPermitBook <> request.TargetSheetID Then
                    ' The wording depends only on whether the expected type is 1. Every other type
                    ' gets the received-quantities phrase.
                    result.Message = If(expectedBookType = 1, "فاتورة الكميات المسلَّمة", "فاتورة الكميات المستلَمة") &
                                     " تُنشأ في " & VelratoOrderWorkflowSettings.PermitInvoiceSettingCaption(expectedBookType) & " المحدد في «إعدادات النظام» فقط."
                    Return result
                End If
            End If
        End If

        ' في استلام الإنتاج: يُنشأ رأس أمر العمل أولًا، ويؤخذ مخزن الإنتاج من دفتر الاستلام
        ' ما لم يُمرَّر مخزن في الطلب.
        Dim productionRunId As Long = 0
        ' Zero means no production run or store. Both stay zero for every kind but Produce.
        Dim productionStoreId As Long = 0
        ' طريقة تقييم الإنتاج من إعدادات النظام: 2 = سعر الأمر، وغيرها = تكلفة الصنف.
        Dim productionValuation As Integer = 1
        ' Produce checks in this order: a source of type 17, work orders active, the configured
        ' production sheet, a run header with items left, then a counter account. Any failure
        ' returns with its message.
        If request.Kind = SilaDocumentLinkKind.Produce Then
            If sourceBook.BookType <> 17 Then
                result.Message = "يُسجَّل إنتاج المنتجات من أمر البيع فقط."
                Return result
            End If
            If Not VelratoOrderWorkflowSettings.WorkOrdersActive(connection, transaction) Then
                result.Message = "أوامر العمل من أمر البيع غير مفعّلة لهذه الشركة؛ فعّلها في «إعدادات النظام» أولًا."
                Return result
            End If
            Dim produceSettings As SilaOrderWorkflowSettingsSnapshot = VelratoOrderWorkflowSettings.Read(connection, transaction)
            productionValuation = produceSettings.ProductionValuation
            ' A ProductionSheet of 0 or less sets no restriction, so any sheet that passed the
            ' type check is accepted.
            If produceSettings.ProductionSheet > 0 AndAlso produceSettings.ProductionSheet <> request.TargetSheetID Then
                result.Message = "استلام إنتاج أمر البيع يُنشأ في دفتر «استلام الإنتاج» المحدد في «إعدادات النظام» فقط."
                Return result
            End If
            ' The run header is created here, inside the caller's transaction, before any line
            ' exists, because its id is stamped on every new line and on the header. A
            ' non-positive id means no manufactured items remain.
            productionRunId = SilaOrderWorkOrderService.EnsureForOrder(connection, transaction,
                                                                      request.SourceDocType, request.SourceFatoraID, actor)
            If productionRunId <= 0 Then
                result.Message = "لا توجد أصناف إنتاج (أصناف مصنَّعة) متبقية في هذا الأمر."
                Return result
            End If
            ' The store defaults to the target sheet's production store. A positive StoreID in the
            ' request overrides it.
            productionStoreId = SilaOrderWorkOrderService.ProductionStoreOf(connection, transaction, request.TargetSheetID)
            If request.StoreID > 0 Then productionStoreId = request.StoreID
            ' The same counter account is read again later as the new header's TreeID, so a
            ' non-positive value is refused here before anything is inserted.
            If SilaOrderWorkOrderService.CreditTreeOf(connection, transaction) <= 0 Then
                result.Message = "حدّد «الحساب المقابل لاستلام الإنتاج» في «إعدادات النظام» أو حساب «تحت التشغيل» في الحسابات الثابتة أولًا."
                Return result
            End If
        End If

        ' فوترة أمر البيع مع تقييم الإنتاج بسعر الأمر تتطلب تسعير كل الأصناف أولًا.
        If request.Kind = SilaDocumentLinkKind.Bill AndAlso sourceBook.BookType = 17 Then
            ' Billing a type 17 order is blocked only when work orders are active, valuation is 2
            ' and at least one line is unpriced. NeedsPricing tells the caller to open pricing
            ' rather than just show the message.
            Dim wfSettings As SilaOrderWorkflowSettingsSnapshot = VelratoOrderWorkflowSettings.Read(connection, transaction)
            If VelratoOrderWorkflowSettings.WorkOrdersActive(wfSettings) AndAlso wfSettings.ProductionValuation = 2 AndAlso
               VelratoOrderPricingService.UnpricedLines(connection, transaction, request.SourceDocType, request.SourceFatoraID).Count > 0 Then
                result.Message = "حدّد سعر الأصناف غير المسعّرة أولًا (تسعير أمر البيع)."
                result.NeedsPricing = True
                Return result
            End If
        End If

        ' Remaining lines are computed for the requested kind and basis, with quantities in base
        ' units.
        Dim remaining As List(Of VelratoOrderRemainingLine) = SilaOrderFulfilmentService.RemainingLinesForTarget(
            connection, transaction, request.SourceDocType, request.SourceFatoraID, request.Kind, request.Basis)
        ' Any non-Nothing LineQuantities, even an empty one, switches to per-line mode. An empty
        ' dictionary therefore leaves nothing remaining and is refused below.
        If request.LineQuantities IsNot Nothing Then
            ' وضع حسب الأصناف: تقتصر السطور على ما حدّد المستخدم كمياته.
            remaining = remaining.
                Where(Function(item) request.LineQuantities.ContainsKey(item.Line.LineID)).
                ToList()
        End If
        ' إن لم يبق شيء وطلب المستخدم التجاوز: تُستعمل سطور الأمر نفسها لإذن إضافي.
        If remaining.Count = 0 AndAlso request.BeyondRemaining AndAlso request.Kind = SilaDocumentLinkKind.Fulfil AndAlso request.LineQuantities Is Nothing Then
            ' The extra-quantity path applies only to Fulfil with nothing left and no per-line
            ' quantities. It reuses the order's own lines as the remainder.
            remaining = SilaOrderFulfilmentService.OrderedLinesForExtra(connection, transaction, request.SourceDocType, request.SourceFatoraID)
        End If
        If remaining.Count = 0 Then
            result.Message = "لا توجد كميات متبقية في هذا المستند."
            Return result
        End If

        ' The first non-deleted TblFatora row by IDNumber serves as the source header for all
        ' copied header values.
        Dim sourceMaster As DataTable = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT TOP(1) * FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1 ORDER BY IDNumber",
            "@d", request.SourceDocType, "@f", request.SourceFatoraID)
        If sourceMaster.Rows.Count = 0 Then
            result.Message = "المستند المصدر غير موجود."
            Return result
        End If
        Dim source As DataRow = sourceMaster.Rows(0)

        ' The IN list is built from Long values formatted with the invariant culture, so it holds
        ' only digits and commas.
        Dim lineIds As String = String.Join(",", remaining.Select(Function(item) item.Line.LineID.ToString(CultureInfo.InvariantCulture)))
        Dim sourceLines As DataTable = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT * FROM dbo.TblFatoraHaraka WHERE DocumentType=@d AND FatoraID=@f AND IDNumber IN (" & lineIds & ")",
            "@d", request.SourceDocType, "@f", request.SourceFatoraID)
        ' Source lines are keyed by IDNumber, which is the value remaining lines carry as
        ' Line.LineID. A duplicate IDNumber would make ToDictionary throw.
        Dim sourceLineById As Dictionary(Of Long, DataRow) = sourceLines.Rows.Cast(Of DataRow)().
            ToDictionary(Function(row) ToLong(row("IDNumber")))

        ' These column sets leave out identity and computed columns. Insert drops any value whose
        ' key is not in them, so fields this database lacks are skipped instead of failing.
        Dim masterColumns As HashSet(Of String) = TableColumns(connection, transaction, "TblFatora")
        Dim lineColumns As HashSet(Of String) = TableColumns(connection, transaction, "TblFatoraHaraka")

        ' حجز الترقيم في الدفتر الهدف تسلسليًا.
        SilaOrderWorkflowSql.Execute(connection, transaction,
            "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; " &
            "IF @r<0 THROW 51132,'ORDER_DOCUMENT_NUMBER_BUSY',1;",
            "@res", "Velrato:WebDocNo:" & request.TargetSheetID.ToString(CultureInfo.InvariantCulture))
        ' The lock resource is per target sheet and owned by the transaction, so it is held until
        ' commit or rollback. A wait over 20000 ms or a refusal throws 51132. Inserting SaveUser
        ' into the numbering table then returns the new identity through OUTPUT as the target
        ' FatoraID.
        Dim targetFatoraId As Long = ToLong(Scalar(connection, transaction,
            "DECLARE @ids TABLE(ID bigint); INSERT INTO [" & targetTable & "](SaveUser) OUTPUT INSERTED.FatoraID INTO @ids(ID) VALUES(@u); SELECT TOP(1) ID FROM @ids;",
            "@u", actor))
        If targetFatoraId <= 0 Then Throw New InvalidOperationException("تعذر حجز رقم المستند الهدف.")
        ' The document number is computed while the lock is held. A blank result falls back to the
        ' FatoraID text.
        Dim documentNo As String = SilaInvoiceEntryService.GetNextDocumentNo(connection, transaction,
            request.TargetSheetID, targetFatoraId)
        If String.IsNullOrWhiteSpace(documentNo) Then documentNo = targetFatoraId.ToString(CultureInfo.InvariantCulture)

        ' A missing or non-positive source exchange rate is treated as 1, so every multiplication
        ' by the rate below keeps its amounts.
        Dim sourceCurrencyRate As Decimal = ToDec(Cell(source, "CurrSarf"))
        If sourceCurrencyRate <= 0 Then sourceCurrencyRate = 1D
        Dim documentCurrencyRate As Decimal = sourceCurrencyRate
        Dim baseCurrencyId As Long = 0
        ' استلام الإنتاج يُقوَّم بعملة الأساس بسعر صرف 1.
        If request.Kind = SilaDocumentLinkKind.Produce Then
            ' Produce documents are valued in the base currency at rate 1. Lines and header take
            ' BaseCurrencyId in place of the source currency.
            documentCurrencyRate = 1D
            baseCurrencyId = SilaAccountTransactionService.BaseCurrencyId(connection, transaction)
        End If
        ' One timestamp is captured so DocumentDate, SaveDate, SaveTime and each line's RecNote
        ' agree.
        Dim now As Date = Date.Now
        Dim sourceSheetName As String = Convert.ToString(
            Scalar(connection, transaction, "SELECT ISNULL(SheetName,N'') FROM dbo.TblSheet WHERE SheetID=@s", "@s", request.SourceDocType),
            CultureInfo.InvariantCulture).Trim()
        Dim sourceDocumentNo As String = Convert.ToString(Cell(source, "DocumentNo"), CultureInfo.InvariantCulture).Trim()
        ' The source's document number is used, or its FatoraID when that is blank, giving text
        ' like "من [ name ] رقم: [ 105 ]". A non-blank note is put in front with " - ".
        Dim historyDetails As String = "من [ " & sourceSheetName & " ] رقم: [ " &
                                       If(sourceDocumentNo <> String.Empty, sourceDocumentNo, request.SourceFatoraID.ToString(CultureInfo.InvariantCulture)) & " ]"
        If Not String.IsNullOrWhiteSpace(request.Note) Then historyDetails = request.Note.Trim() & " - " & historyDetails

        ' Direction flags decide which of KmiaShra or KmiaPay gets the quantity, and whether a
        ' matched price becomes unit cost.
        Dim isOut As Boolean = OutgoingTypes.Contains(targetBook)
        Dim isIn As Boolean = IncomingTypes.Contains(targetBook)
        Dim newLines As New List(Of Dictionary(Of String, Object))()
        ' planned is kept parallel to newLines by index. After insertion, entry i pairs source
        ' line and quantity with the i-th inserted line, so the two lists must grow together.
        Dim planned As New List(Of KeyValuePair(Of Long, Decimal))()
        ' Running total of the line Sum values in document currency. It becomes the header total
        ' and the basis of the discount share.
        Dim changedLines As Decimal = 0D
        ' A positive TreeID in the request overrides the source header's account for the supplier
        ' price lookup and the new header.
        Dim targetTreeId As Long = If(request.TreeID > 0, request.TreeID, ToLong(Cell(source, "TreeID")))
        ' أمر من طلب توريد: السعر المتفق عليه من قائمة أسعار المورد.
        Dim priceFromList As Boolean = request.Kind = SilaDocumentLinkKind.OrderFromRequest AndAlso targetBook = 18 AndAlso targetTreeId > 0
        ' The source currency is passed to the supplier price list so the agreed price comes back
        ' in the document's currency.
        Dim currencyId As Long = ToLong(Cell(source, "CurrID"))

        ' costByLine is filled only for the received-quantities bill below. priceByItem caches
        ' item cost per ItemID for both the Produce and the bill paths, so each item is queried
        ' once.
        Dim costByLine As New Dictionary(Of Long, Decimal)()
        Dim priceByItem As New Dictionary(Of Long, Decimal)()
        ' Only non-waiting, non-deleted permits in sheets of type 15 count, through live kind 1
        ' links. The cost is SUM(cost × qty) / SUM(qty) per source line, and 0 when the quantity
        ' sum is not positive.
        If request.Kind = SilaDocumentLinkKind.Bill AndAlso targetBook = 1 AndAlso SilaOrderFulfilmentService.EffectiveBasis(sourceBook.BillingPolicy, request.Basis) = SilaOrderBillBasis.Received Then
            ' فاتورة الكميات المستلَمة: تكلفة كل سطر هي المتوسط المرجح بالكمية من أذون الاستلام المعتمدة.
            Dim originClause As String = If(TableColumns(connection, transaction, "TblDocumentLink").Contains("Origin"), " AND ISNULL(k.Origin,0)=0", "")
            For Each costRow As DataRow In SilaOrderWorkflowSql.Query(connection, transaction,
                "SELECT k.SourceLineID AS LineID,CASE WHEN SUM(k.Qty)>0 THEN SUM(ISNULL(ph.ItemCost,0)*k.Qty)/SUM(k.Qty) ELSE 0 END AS WeightedCost " &
                "FROM dbo.TblDocumentLink k " &
                "JOIN dbo.TblFatora pf ON pf.DocumentType=k.TargetDocType AND pf.FatoraID=k.TargetFatoraID AND ISNULL(pf.DocumentWait,0)<>1 AND ISNULL(pf.Del,0)<>1 " &
                "JOIN dbo.TblSheet ps ON ps.SheetID=pf.DocumentType AND ps.DocumentType=15 " &
                "JOIN dbo.TblFatoraHaraka ph ON ph.DocumentType=k.TargetDocType AND ph.FatoraID=k.TargetFatoraID AND ph.IDNumber=k.TargetLineID " &
                "WHERE k.SourceDocType=@d AND k.SourceFatoraID=@f AND k.LinkKind=1 AND k.Del=0" & originClause & " GROUP BY k.SourceLineID",
                "@d", request.SourceDocType, "@f", request.SourceFatoraID).Rows
                ' Example: permits of 4 at cost 10 and 6 at cost 15 on one line give (40 + 90) /
                ' 10 = 13.
                costByLine(ToLong(costRow("LineID"))) = ToDec(costRow("WeightedCost"))
            Next
        End If
        ' Remaining lines with no matching source row are skipped. The same happens for lines
        ' whose final quantity is not positive.
        For Each item As VelratoOrderRemainingLine In remaining
            Dim sourceRow As DataRow = Nothing
            If Not sourceLineById.TryGetValue(item.Line.LineID, sourceRow) Then Continue For
            ' In per-line mode the user quantity is floored at 0 and capped by the remainder. For
            ' example, with 10 remaining, 12 gives 10 and -3 gives 0, and a 0 line is then
            ' skipped.
            Dim qty As Decimal = item.RemainingBase
            If request.LineQuantities IsNot Nothing Then
                qty = Math.Min(qty, Math.Max(0D, request.LineQuantities(item.Line.LineID)))
            End If
            If qty <= 0D Then Continue For
            ' A non-positive unit factor is treated as 1. Example: 10 base units with factor 12
            ' gives 0.833 units.
            Dim factor As Decimal = If(item.Line.UnitFactor <= 0D, 1D, item.Line.UnitFactor)
            Dim unitKmia As Decimal = Math.Round(qty / factor, 3)
            ' The starting price is the source line's CurrSar. Produce valuation, explicit
            ' LinePrices and the supplier price list replace it in that order of precedence.
            Dim price As Decimal = ToDec(Cell(sourceRow, "CurrSar"))
            Dim priceMatched As Boolean = False
            Dim lineItemCost As Decimal = 0D
            If request.Kind = SilaDocumentLinkKind.Produce Then
                ' Example for valuation 2: price 120, rate 1.5 and factor 12 give a cost of 15 per
                ' base unit and a line price of 180. A zero result sets the price to 0 and leaves
                ' the cost at 0.
                If productionValuation = 2 Then
                    ' تقييم بسعر الأمر: التكلفة هي السعر بعملة الأساس مقسومًا على معامل الوحدة.
                    Dim orderCost As Decimal = Math.Round(price * sourceCurrencyRate / factor, 6)
                    If orderCost > 0D Then
                        lineItemCost = orderCost
                        price = Math.Round(price * sourceCurrencyRate, 6)
                    Else
                        price = 0D
                    End If
                Else
                    ' تقييم بتكلفة الصنف: السعر = تكلفة الصنف × معامل الوحدة.
                    Dim prodItemId As Long = ToLong(Cell(sourceRow, "ItemID"))
                    Dim itemCost As Decimal
                    If Not priceByItem.TryGetValue(prodItemId, itemCost) Then
                        itemCost = ToDec(Scalar(connection, transaction, "SELECT ISNULL(ItemCost,0) FROM dbo.TblItem WHERE ItemID=@i", "@i", prodItemId))
                        priceByItem(prodItemId) = itemCost
                    End If
                    lineItemCost = itemCost
                    price = Math.Round(itemCost * factor, 6)
                End If
            ElseIf request.LinePrices IsNot Nothing AndAlso request.LinePrices.ContainsKey(item.Line.LineID) Then
                ' An explicit price is rounded to six places and marks the line as priced. Any
                ' LinePrices also turns off the proportional header discount below.
                price = Math.Round(request.LinePrices(item.Line.LineID), 6)
                priceMatched = True
            ElseIf priceFromList Then
                ' A Nothing result means no agreed price applies, and the line keeps the source
                ' price with priceMatched false.
                Dim agreedPrice? As Decimal = VelratoSupplierPriceListService.AgreedPrice(connection, transaction, targetTreeId,
                    ToLong(Cell(sourceRow, "ItemID")), factor, qty, currencyId, documentCurrencyRate, now.Date)
                If agreedPrice.HasValue Then
                    price = agreedPrice.Value
                    priceMatched = True
                End If
            End If
            ' Example: price 30 × 0.833 units = 24.99, added to the running total.
            Dim sal As Decimal = Math.Round(price * unitKmia, 3)
            changedLines += sal
            ' Case-insensitive keys line up with the column sets, so each field is inserted once
            ' whatever its casing.
            Dim newLine As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            ' Only columns present in the source line table are copied. Assignments further down
            ' overwrite several of them.
            For Each column As String In {"TreeCostID", "ProjectID", "BranchID", "ProjectItemID", "GarmetraAmalID",
                                          "ItemID", "ItemName", "UnitID", "UnitKmia", "Alhozma",
                                          "CysarexBarcodeID", "CysarexBarcode", "Altol", "Alard", "Alertefa", "Aladad",
                                          "ItemCost", "ItemBayan", "Note", "CurrID", "CurrSarf", "StoreID",
                                          "ExpectedDate", "LineIndex"}
                If sourceLines.Columns.Contains(column) Then newLine(column) = sourceRow(column)
            Next
            ' Only incoming books turn a matched non-negative price into base-unit cost, using the
            ' document rate and the unit factor.
            If priceMatched Then
                ' السعر المحدد في المستند الداخل يصبح تكلفة الوحدة الأساسية.
                If isIn AndAlso price >= 0D Then newLine("ItemCost") = SilaItemCostService.ConvertToBaseUnitCost(price, documentCurrencyRate, factor)
            End If
            ' تكلفة أذون الاستلام المعتمدة أولى، وإلا فتكلفة الصنف الحالية.
            If costByLine.Count > 0 Then
                ' costByLine has entries only for a received-quantities bill into book 1, which is
                ' outgoing, so this does not compete with the incoming-cost rule. A positive
                ' permit cost wins, otherwise the cached current item cost is used.
                Dim receivedCost As Decimal
                If costByLine.TryGetValue(item.Line.LineID, receivedCost) AndAlso receivedCost > 0D Then
                    newLine("ItemCost") = receivedCost
                Else
                    Dim receivedItem As Long = ToLong(Cell(sourceRow, "ItemID"))
                    Dim cost As Decimal
                    If Not priceByItem.TryGetValue(receivedItem, cost) Then
                        cost = ToDec(Scalar(connection, transaction, "SELECT ISNULL(ItemCost,0) FROM dbo.TblItem WHERE ItemID=@i", "@i", receivedItem))
                        priceByItem(receivedItem) = cost
                    End If
                    newLine("ItemCost") = cost
                End If
            End If
            ' Produce lines replace the copied cost, currency, rate, run id and store with
            ' production values, and the store only when one was found.
            If request.Kind = SilaDocumentLinkKind.Produce Then
                ' سطر استلام الإنتاج: التكلفة المحسوبة أعلاه بعملة الأساس، مختومًا برأس أمر العمل.
                newLine("ItemCost") = lineItemCost
                newLine("CurrID") = baseCurrencyId
                newLine("CurrSarf") = 1D
                newLine("GarmetraAmalID") = productionRunId
                If productionStoreId > 0 Then newLine("StoreID") = productionStoreId
            End If

            ' FatoraKmia holds units, while MaxUnitKmia and Kmia hold base quantity. Sar is
            ' CurrSar times the document rate, for example 30 × 1.5 = 45, and Produce lines use
            ' rate 1.
            newLine("FatoraID") = targetFatoraId
            newLine("DocumentType") = request.TargetSheetID
            newLine("FatoraKmia") = unitKmia
            newLine("MaxUnitKmia") = qty
            newLine("Kmia") = qty
            newLine("KmiaShra") = If(isIn, qty, 0D)
            newLine("KmiaPay") = If(isOut, qty, 0D)
            newLine("CurrSar") = price
            newLine("Sar") = Math.Round(price * documentCurrencyRate, 6)
            newLine("Sum") = sal
            newLine("ItemAlKhasm") = 0D
            ' Every line gets the same RecNote stamp in yyMMddHHmmss form, taken from the single
            ' captured time.
            newLine("RecNote") = now.ToString("yyMMddHHmmss", CultureInfo.InvariantCulture)
            newLine("IsEntajRow") = 0
            newLine("HideRow") = 0
            newLine("SlahiaDate") = DBNull.Value
            ' ترحيل تاريخ التسليم المتوقع إلى سطر الأمر الناشئ عن طلب توريد.
            If request.ExpectedDate.HasValue AndAlso request.Kind = SilaDocumentLinkKind.OrderFromRequest Then
                ' For OrderFromRequest, the requested date replaces any ExpectedDate copied from
                ' the source line.
                newLine("ExpectedDate") = request.ExpectedDate.Value.Date
            End If

            ' Added together so the index pairing with planned holds.
            newLines.Add(newLine)
            planned.Add(New KeyValuePair(Of Long, Decimal)(item.Line.LineID, qty))
        Next
        ' Reached when every line was skipped. The numbering row inserted above is still in the
        ' transaction, and commit or rollback is the caller's decision.
        If newLines.Count = 0 Then
            result.Message = "لا توجد كميات متبقية في هذا المستند."
            Return result
        End If

        ' خصم المستند الجديد بنسبة قيمته إلى إجمالي المصدر.
        Dim sourceGrand As Decimal = ToDec(Cell(source, "CurrFatoraTotal"))
        ' The source discount is shared by value. Example: total 1000, discount 50 and new lines
        ' worth 400 give 50 × 0.4 = 20. The ratio is capped at 1, and Produce or explicit prices
        ' get no discount.
        Dim sourceDisc As Decimal = ToDec(Cell(source, "CurrFatoraAlkhasm"))
        Dim newDisc As Decimal = If(request.Kind <> SilaDocumentLinkKind.Produce AndAlso sourceGrand > 0D AndAlso sourceDisc > 0D AndAlso request.LinePrices Is Nothing,
                                    Math.Round(sourceDisc * Math.Min(1D, changedLines / sourceGrand), 3), 0D)
        ' Net value in document currency. It is also the unpaid balance, since paid fields start
        ' at zero.
        Dim newAfter As Decimal = changedLines - newDisc

        ' Source header fields present in this database are copied first. The fixed values after
        ' them overwrite where they overlap.
        Dim master As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each column As String In {"TreeID", "TreeCostID", "ProjectID", "BranchID", "ProjectItemID",
                                      "StoreID", "FatoraSarType", "CurrID", "CurrSarf", "TreeID_Khazena",
                                      "ShippingComID", "GarmetraAmalID", "TreeID_Mandob", "MandobSarNisba", "ClassificationLevel"}
            If sourceMaster.Columns.Contains(column) Then master(column) = source(column)
        Next
        Dim sourceType As Integer = ToInt(Cell(source, "FatoraType"))
        ' Source FatoraType 2 becomes 1, and every other value is copied unchanged.
        master("FatoraType") = If(sourceType = 2, 1, sourceType)
        ' The request's account, when positive, replaces the copied TreeID.
        If request.TreeID > 0 Then master("TreeID") = request.TreeID
        master("FatoraID") = targetFatoraId
        master("DocumentType") = request.TargetSheetID
        master("DocumentNo") = documentNo
        master("DocumentDate") = now.Date
        master("FromTreeCostID") = 0
        master("ToTreeCostID") = 0
        master("FromStoreID") = 0
        master("ToStoreID") = 0
        master("FatoraNote") = historyDetails
        ' New documents start waiting. EnsurePendingPermit treats DocumentWait = 1 as a pending
        ' permit, and AfterTargetStateChanged treats any other value as approved.
        master("DocumentWait") = 1
        master("Del") = 0
        master("QaidID") = 0
        master("FatoraBusy") = 0
        master("TreeID_Card") = 0
        ' Curr* fields are in document currency. The matching plain fields are those amounts times
        ' the document rate, rounded to 3.
        master("CurrFatoraTotal") = changedLines
        master("CurrFatoraAlkhasm") = newDisc
        master("CurrFatoraAlsafy") = newAfter
        master("FatoraTotal") = Math.Round(changedLines * documentCurrencyRate, 3)
        master("FatoraAlkhasm") = Math.Round(newDisc * documentCurrencyRate, 3)
        master("FatoraAlsafy") = Math.Round(newAfter * documentCurrencyRate, 3)
        For Each column As String In {"CurrFatoraAlmadfo", "CurrFatoraAlmadfoCard", "FatoraAlmadfo", "FatoraAlmadfoCard"}
            master(column) = 0D
        Next
        master("CurrFatoraAlbaqy") = newAfter
        master("FatoraAlbaqy") = Math.Round(newAfter * documentCurrencyRate, 3)
        master("SaveUser") = actor
        master("SaveDate") = now.Date
        master("SaveTime") = now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        ' Produce headers post to the configured counter account in base currency and carry the
        ' run id, the production store when found, and EstelamType, which defaults to 0.
        If request.Kind = SilaDocumentLinkKind.Produce Then
            ' استلام الإنتاج على الحساب المقابل المحدد في الإعدادات وبعملة الأساس.
            master("TreeID") = SilaOrderWorkOrderService.CreditTreeOf(connection, transaction)
            master("GarmetraAmalID") = productionRunId
            If productionStoreId > 0 Then master("StoreID") = productionStoreId
            master("EstelamType") = If(request.EstelamType.HasValue, request.EstelamType.Value, 0)
            master("CurrID") = baseCurrencyId
            master("CurrSarf") = 1D
        End If
        ' Fulfil and Bill headers point back at the source order, with the type flag set to 1 only
        ' for a book 18 source. Produce clears these fields, and other kinds carry only an
        ' expected date when one is given.
        If request.Kind = SilaDocumentLinkKind.Fulfil OrElse request.Kind = SilaDocumentLinkKind.Bill Then
            ' ربط رأس المستند بالأمر المصدر.
            master("FatoraGarmetraPayShraType") = If(sourceBook.BookType = 18, 1, 0)
            master("FatoraGarmetraPayShraID") = request.SourceFatoraID
            master("FatoraGarmetraDocumentType") = request.SourceDocType
        ElseIf request.Kind = SilaDocumentLinkKind.Produce Then
            master("FatoraGarmetraPayShraType") = 0
            master("FatoraGarmetraPayShraID") = 0
            master("FatoraGarmetraDocumentType") = 0
        ElseIf request.ExpectedDate.HasValue Then
            master("ExpectedDate") = request.ExpectedDate.Value.Date
        End If

        ' The header is inserted without returning an id. Each line returns its IDNumber, which
        ' becomes the link's TargetLineID paired by index with planned.
        Insert(connection, transaction, "TblFatora", master, masterColumns, Nothing)
        Dim links As New List(Of SilaDocumentLink)()
        For index As Integer = 0 To newLines.Count - 1
            Dim targetLineId As Long = ToLong(Insert(connection, transaction, "TblFatoraHaraka", newLines(index), lineColumns, "IDNumber"))
            links.Add(New SilaDocumentLink() With {
                .SourceDocType = request.SourceDocType,
                .SourceFatoraID = request.SourceFatoraID,
                .SourceLineID = planned(index).Key,
                .TargetDocType = request.TargetSheetID,
                .TargetFatoraID = targetFatoraId,
                .TargetLineID = targetLineId,
                .Qty = planned(index).Value,
                .Kind = request.Kind
            })
        Next

        ' canExecute is passed through to link recording. Any outcome other than Recorded throws,
        ' so the caller's rollback undoes the header and lines just inserted.
        Dim linkResult As SilaDocumentLinkResult = SilaDocumentLinkService.RecordLinks(connection, transaction, links, actor, canExecute)
        If linkResult.Outcome <> SilaDocumentLinkOutcome.Recorded Then Throw New InvalidOperationException(
            If(linkResult.Message = String.Empty, "تعذر ربط المستند بالأمر.", linkResult.Message))

        ' History is written against the new target, naming the target sheet and number followed
        ' by the source details.
        WriteHistory(connection, transaction, request.TargetSheetID, targetFatoraId, actor, "إنشاء من أمر",
                     "إنشاء [ " & Convert.ToString(targetSheet.Rows(0)("SheetName"), CultureInfo.InvariantCulture).Trim() &
                     " ] رقم: [ " & documentNo & " ] " & historyDetails)

        ' Created is set only at this point, after the header, lines, links and history have all
        ' been written.
        result.Created = True
        result.TargetSheetID = request.TargetSheetID
        result.TargetFatoraID = targetFatoraId
        result.DocumentNo = documentNo
        result.LineCount = newLines.Count
        Return result
    End Function

    ''' <summary>
    ''' في مسار الأذون الآلي: يُنشئ إذنًا معلقًا واحدًا للأمر المفتوح إن لم يكن له إذن معلق وبقيت فيه كميات.
    ''' </summary>
    Public Shared Function EnsurePendingPermit(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                               ByVal orderDocType As Long, ByVal orderFatoraId As Long, ByVal actor As Long) As VelratoOrderCreateResult
        ' Each guard below returns a result with Created false. Only the no-book cases set a
        ' message.
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        Dim result As New VelratoOrderCreateResult()
        Dim settings As SilaOrderWorkflowSettingsSnapshot = VelratoOrderWorkflowSettings.Read(connection, transaction)
        ' Nothing happens unless the workflow is enabled and automatic permits are on.
        If Not settings.Enabled OrElse Not settings.AutoPermit Then Return result

        Dim orderBook As SilaOrderWorkflowBook = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, orderDocType)
        ' The document must be an existing workflow book of an order type.
        If Not orderBook.Exists OrElse Not orderBook.InWorkflow OrElse Not VelratoOrderWorkflowChain.IsOrderType(orderBook.BookType) Then
            Return result
        End If

        Dim header As DataRow = SilaDocumentLinkService.ReadHeader(connection, transaction, orderDocType, orderFatoraId)
        ' A missing header, or an OrderState other than 1, gets no permit.
        If header Is Nothing OrElse ToInt(header("OrderState")) <> 1 Then
            Return result
        End If
        ' A live kind 1 link to a non-deleted target still waiting means a pending permit exists,
        ' so a second one is not created.
        If ToInt(Scalar(connection, transaction,
           "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblDocumentLink k " &
           "JOIN dbo.TblFatora f ON f.DocumentType=k.TargetDocType AND f.FatoraID=k.TargetFatoraID AND ISNULL(f.Del,0)<>1 " &
           "WHERE k.SourceDocType=@d AND k.SourceFatoraID=@f AND k.LinkKind=1 AND k.Del=0 AND ISNULL(f.DocumentWait,0)=1) THEN 1 ELSE 0 END",
           "@d", orderDocType, "@f", orderFatoraId)) = 1 Then
            Return result
        End If
        ' A FulfilTargetType of 0 means this order type has no permit book type.
        Dim permitBook As Integer = VelratoOrderWorkflowChain.FulfilTargetType(orderBook.BookType)
        If permitBook = 0 Then Return result

        ' عدم وجود بقايا متبقية في الأمر يكفي لعدم إنشاء إذن تلقائي فارغ.
        If SilaOrderFulfilmentService.RemainingLinesForTarget(connection, transaction, orderDocType, orderFatoraId,
                                                              SilaDocumentLinkKind.Fulfil, SilaOrderBillBasis.Auto).Count = 0 Then
            Return result
        End If

        ' الإذن الآلي يُنشأ في دفتر من دفاتر الدورة فقط.
        Dim permitBooks As List(Of VelratoOrderTargetBook) = TargetBooks(connection, transaction, permitBook, 0, Nothing, "")
        ' Books are read with user 0, so no permission filter applies, and with no stop-stock
        ' filter or extra condition. The caption names the permit type in the messages.
        Dim permitBookName As String = SilaDocumentTypeNames.ChainCaption(permitBook)
        ' No workflow book of the permit type exists at all.
        If permitBooks.Count = 0 Then
            result.Message = "لا يوجد دفتر " & permitBookName & " داخل الدورة لهذا الفرع؛ لم يُنشأ إذن تلقائي."
            Return result
        End If

        ' يُفضَّل دفتر فرع الأمر، وإلا فأول دفتر بلا فرع.
        Dim sourceBranch As Long = ToLong(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "IF COL_LENGTH(N'dbo.TblFatora',N'BranchID') IS NULL SELECT CONVERT(bigint,0) AS Branch ELSE " &
            "EXEC sys.sp_executesql N'SELECT ISNULL((SELECT TOP(1) CONVERT(bigint,ISNULL(BranchID,0)) FROM dbo.TblFatora " &
            "WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1 ORDER BY IDNumber),0) AS Branch'," &
            "N'@d bigint,@f bigint',@d=@d,@f=@f;", "@d", orderDocType, "@f", orderFatoraId))
        ' The order's branch comes from its first header row. Dynamic SQL is used only when
        ' BranchID exists, so the batch still compiles without that column. Example: for branch 3
        ' and books with branches [0, 5, 3], the third is chosen, and for branch 0 the first is
        ' chosen.
        Dim targetBook As VelratoOrderTargetBook = Nothing
        Dim unbranchedBook As VelratoOrderTargetBook = Nothing
        For Each candidate As VelratoOrderTargetBook In permitBooks
            Dim candidateBranch As Long = ToLong(Scalar(connection, transaction,
                "SELECT CONVERT(bigint,ISNULL(BranchID,0)) FROM dbo.TblSheet WHERE SheetID=@s", "@s", candidate.SheetID))
            ' A branched source returns on the first book with the same branch. A book of another
            ' branch is never chosen.
            If sourceBranch <> 0 AndAlso candidateBranch = sourceBranch Then
                targetBook = candidate
                Exit For
            End If
            If candidateBranch = 0 AndAlso unbranchedBook Is Nothing Then unbranchedBook = candidate
        Next
        If targetBook Is Nothing Then targetBook = unbranchedBook
        If targetBook Is Nothing Then
            result.Message = "لا يوجد دفتر " & permitBookName & " داخل الدورة لهذا الفرع؛ لم يُنشأ إذن تلقائي."
            Return result
        End If

        ' Only source, kind and target sheet are set, so there are no per-line quantities, no
        ' explicit prices and no beyond-remaining request.
        Dim request As New VelratoOrderCreateRequest() With {
            .SourceDocType = orderDocType,
            .SourceFatoraID = orderFatoraId,
            .Kind = SilaDocumentLinkKind.Fulfil,
            .TargetSheetID = targetBook.SheetID
        }
        ' The permission callback allows every key, so automatic permits never stop on the user's
        ' link permissions.
        Return CreateFromSource(connection, transaction, request, actor, Function(key) True)
    End Function

    ''' <summary>
    ''' يعيد مطابقة روابط المستند الهدف مع كميات سطوره بعد تعديله، ويربط سطوره الجديدة غير المرتبطة
    ''' بسطور الأمر المصدر من الصنف نفسه، ثم يعيد تسجيل الروابط أو حساب حالات المصادر.
    ''' </summary>
    Public Shared Function ResyncTargetLinks(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                             ByVal targetDocType As Long, ByVal targetFatoraId As Long,
                                             ByVal actor As Long,
                                             Optional ByVal canExecute As Func(Of String, Boolean) = Nothing) As SilaDocumentLinkResult
        ' The steps are: rescale existing links to the current line quantities, link unlinked
        ' lines through AppendRelinkedLines, skip rewriting when nothing changed, then replace all
        ' links under a savepoint.
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)

        ' NothingToRecord is the answer when the target has no links to rescale.
        Dim result As New SilaDocumentLinkResult() With {.Outcome = SilaDocumentLinkOutcome.NothingToRecord}
        If Not VelratoOrderWorkflowSettings.IsActiveFor(connection, transaction, targetDocType) Then
            result.Outcome = SilaDocumentLinkOutcome.WorkflowOff
            Return result
        End If

        ' A target with no links is left alone, including any unlinked lines it has.
        Dim existing As List(Of SilaDocumentLink) = SilaDocumentLinkService.LinksOfTarget(connection, transaction, targetDocType, targetFatoraId, False)
        If existing.Count = 0 Then Return result
        ' Target lines are keyed by IDNumber, with the base quantity computed by the shared SQL
        ' expression so it matches the quantities the links store.
        Dim targetLines As Dictionary(Of Long, TargetLine) = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT IDNumber,ISNULL(h.ItemID,0) AS ItemID,ISNULL(h.ItemName,N'') AS ItemName," &
            SilaOrderFulfilmentService.BaseQtySql("h") & " AS BaseQty FROM dbo.TblFatoraHaraka h " &
            "WHERE h.DocumentType=@d AND h.FatoraID=@f",
            "@d", targetDocType, "@f", targetFatoraId).Rows.Cast(Of DataRow)().ToDictionary(
                Function(row) ToLong(row("IDNumber")),
                Function(row) New TargetLine() With {.ItemID = ToLong(row("ItemID")),
                                                     .ItemName = Convert.ToString(row("ItemName"), CultureInfo.InvariantCulture).Trim(),
                                                     .BaseQty = ToDec(row("BaseQty"))})

        ' توزيع كمية كل سطر هدف على روابطه القائمة بترتيبها.
        Dim wanted As New List(Of SilaDocumentLink)()
        ' Links are grouped by target line and kind. A line that was deleted or has a non-positive
        ' quantity produces no wanted links, so its links are dropped when they are rewritten.
        For Each targetGroup In existing.GroupBy(Function(item) New With {Key item.TargetLineID, Key item.Kind})
            Dim line As TargetLine = Nothing
            If Not targetLines.TryGetValue(targetGroup.Key.TargetLineID, line) OrElse line.BaseQty <= 0D Then Continue For
            ' A single link takes the whole current quantity. Several links are filled in LinkID
            ' order, each up to its old Qty. Example: a line now 8 with links of 5 and 5 gives 5
            ' and 3, and a line now 12 gives 5 and 5, leaving 2 unassigned.
            Dim sourceLinks As List(Of SilaDocumentLink) = targetGroup.OrderBy(Function(item) item.LinkID).ToList()
            If sourceLinks.Count = 1 Then
                wanted.Add(CopyLink(sourceLinks(0), line.BaseQty))
                Continue For
            End If

            Dim rest As Decimal = line.BaseQty
            For Each link As SilaDocumentLink In sourceLinks
                Dim part As Decimal = Math.Min(rest, link.Qty)
                If part > 0D Then wanted.Add(CopyLink(link, part))
                rest -= part
            Next
        Next

        ' سطور الهدف ذات الصنف والكمية التي لا رابط لها.
        Dim unlinked As List(Of KeyValuePair(Of Long, TargetLine)) = targetLines.
            Where(Function(pair) pair.Value.BaseQty > 0D AndAlso pair.Value.ItemID <> 0 AndAlso
                                 Not existing.Any(Function(item) item.TargetLineID = pair.Key)).
            OrderBy(Function(pair) pair.Key).ToList()
        ' unlinked holds lines with a positive quantity and an item that have no existing link of
        ' any kind, in IDNumber order.
        Dim added As Boolean = False
        If unlinked.Count > 0 Then
            Dim countBefore As Integer = wanted.Count
            ' Any problem reported refuses the whole resync before anything is removed, so the
            ' existing links stay as they were.
            AppendRelinkedLines(connection, transaction, existing, unlinked, targetDocType, targetFatoraId, wanted, result.Problems)
            If result.Problems.Count > 0 Then
                result.Outcome = SilaDocumentLinkOutcome.Refused
                Return result
            End If
            ' added is true only when at least one new link was appended.
            added = wanted.Count > countBefore
        End If

        ' لا تغيير في الروابط: يكفي إعادة حساب حالات المصادر.
        If Not added AndAlso wanted.Count = existing.Count AndAlso
           wanted.All(Function(item) existing.Any(Function(old) old.SourceLineID = item.SourceLineID AndAlso
                                                                old.TargetLineID = item.TargetLineID AndAlso
                                                                old.Kind = item.Kind AndAlso old.Qty = item.Qty)) Then
            ' When every wanted link matches an existing one by source line, target line, kind and
            ' quantity, links are not rewritten. Only the distinct sources' states are
            ' recalculated.
            For Each sourceGroup In existing.Select(Function(item) New SilaDocumentKey(item.SourceDocType, item.SourceFatoraID)).Distinct()
                SilaOrderStateService.Recalculate(connection, transaction, sourceGroup.DocType, sourceGroup.FatoraID)
            Next
            result.Outcome = SilaDocumentLinkOutcome.Recorded
            Return result
        End If

        ' A permit book (type 15 or 16) must keep at least one linked line. Other books may lose
        ' all their links.
        If wanted.Count = 0 Then
            ' الإذن لا يبقى بلا أصناف مرتبطة.
            Dim targetBook As Integer = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, targetDocType).BookType
            If targetBook = 15 OrElse targetBook = 16 Then
                result.Outcome = SilaDocumentLinkOutcome.Refused
                result.Problems.Add("الإذن بلا أصناف؛ نزّل أصناف الأمر أو احذف الإذن.")
                Return result
            End If
        End If

        ' The savepoint lets a failed RecordLinks restore the links removed next, without ending
        ' the caller's transaction.
        transaction.Save("OrderWfResync")
        SilaDocumentLinkService.RemoveLinksOfTarget(connection, transaction, targetDocType, targetFatoraId, actor)
        ' No wanted links on a non-permit book: removal alone is the result.
        If wanted.Count = 0 Then
            result.Outcome = SilaDocumentLinkOutcome.Removed
            Return result
        End If
        Dim linkResult As SilaDocumentLinkResult = SilaDocumentLinkService.RecordLinks(connection, transaction, wanted, actor, canExecute)
        ' On any outcome other than Recorded, the removal is rolled back to the savepoint and that
        ' outcome is returned to the caller.
        If linkResult.Outcome <> SilaDocumentLinkOutcome.Recorded Then transaction.Rollback("OrderWfResync")
        Return linkResult
    End Function

    ''' <summary>
    ''' بعد تغيير المستند الهدف: يعيد حساب حالات مصادره وأوامر العمل المرتبطة، وينشئ الإذن المعلق التالي
    ''' عند اعتماد إذن.
    ''' </summary>
    Public Shared Sub AfterTargetStateChanged(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                              ByVal targetDocType As Long, ByVal targetFatoraId As Long,
                                              ByVal actor As Long)
        ' The steps are: drop links of a deleted target, recalculate each source's state, sync
        ' work orders for Produce sources, then top up permits after an approval.
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        ' Without the link schema there is nothing to update.
        If Not SilaDocumentLinkService.SchemaReady(connection, transaction) Then Return

        ' المستند الهدف محذوف: تُحذف روابطه.
        If ToInt(Scalar(connection, transaction,
            "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1) THEN 0 ELSE 1 END",
            "@d", targetDocType, "@f", targetFatoraId)) = 1 Then
            ' A target that is deleted or absent loses its links, and the method returns without
            ' recalculating here.
            SilaDocumentLinkService.RemoveLinksOfTarget(connection, transaction, targetDocType, targetFatoraId, actor)
            Return
        End If

        ' Sources are distinct and ordered by DocType then FatoraID, so every call takes the
        ' source locks in the same order.
        For Each source As SilaDocumentKey In SilaDocumentLinkService.LinksOfTarget(
            connection, transaction, targetDocType, targetFatoraId, False).
            Select(Function(item) New SilaDocumentKey(item.SourceDocType, item.SourceFatoraID)).
            Distinct().OrderBy(Function(item) item.DocType).ThenBy(Function(item) item.FatoraID)
            SilaOrderWorkflowSql.LockDocument(connection, transaction, source.DocType, source.FatoraID)
            SilaOrderStateService.Recalculate(connection, transaction, source.DocType, source.FatoraID)
        Next

        ' حالات أوامر العمل للمصادر المرتبطة بروابط إنتاج.
        For Each source As SilaDocumentKey In SilaDocumentLinkService.LinksOfTarget(
            connection, transaction, targetDocType, targetFatoraId, False).
            Where(Function(item) item.Kind = SilaDocumentLinkKind.Produce).
            Select(Function(item) New SilaDocumentKey(item.SourceDocType, item.SourceFatoraID)).
            Distinct().OrderBy(Function(item) item.DocType).ThenBy(Function(item) item.FatoraID)
            ' Only sources reached through Produce links have their work-order state synced.
            SilaOrderWorkOrderService.SyncState(connection, transaction, source.DocType, source.FatoraID, actor)
        Next

        ' اعتماد إذن: يُنشأ الإذن المعلق التالي لكل أمر مصدر.
        Dim targetBook As Integer = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, targetDocType).BookType
        ' For a permit book, the next pending permit is created only once this permit is approved,
        ' meaning it is not deleted and DocumentWait is not 1.
        If targetBook = 15 OrElse targetBook = 16 Then
            If ToInt(Scalar(connection, transaction,
               "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,0)<>1) THEN 1 ELSE 0 END",
               "@d", targetDocType, "@f", targetFatoraId)) = 1 Then
                For Each sourceGroup As SilaDocumentKey In SilaDocumentLinkService.LinksOfTarget(
                    connection, transaction, targetDocType, targetFatoraId, False).
                    Select(Function(item) New SilaDocumentKey(item.SourceDocType, item.SourceFatoraID)).
                    Distinct().OrderBy(Function(item) item.DocType).ThenBy(Function(item) item.FatoraID)
                    SilaOrderWorkflowSql.LockDocument(connection, transaction, sourceGroup.DocType, sourceGroup.FatoraID)
                    Try
                        ' Each source gets its own savepoint. A permit that was not created, or an
                        ' exception, is rolled back to it, so one source's failure does not undo
                        ' other sources or the recalculations above. The exception is not passed
                        ' on.
                        transaction.Save("OrderAutoPermit")
                        If Not EnsurePendingPermit(connection, transaction, sourceGroup.DocType, sourceGroup.FatoraID, actor).Created Then
                            transaction.Rollback("OrderAutoPermit")
                        End If
                    Catch
                        transaction.Rollback("OrderAutoPermit")
                    End Try
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies keys and kind with the quantity rounded to 3. LinkID is not copied, so it is recorded
    ''' as a new link.
    ''' </summary>
    Private Shared Function CopyLink(ByVal link As SilaDocumentLink, ByVal qty As Decimal) As SilaDocumentLink
        Return New SilaDocumentLink() With {
            .SourceDocType = link.SourceDocType,
            .SourceFatoraID = link.SourceFatoraID,
            .SourceLineID = link.SourceLineID,
            .TargetDocType = link.TargetDocType,
            .TargetFatoraID = link.TargetFatoraID,
            .TargetLineID = link.TargetLineID,
            .Qty = Math.Round(qty, 3),
            .Kind = link.Kind
        }
    End Function

    ''' <summary>
    ''' One distinct kind is returned directly. Otherwise the kind of the first link whose source
    ''' line has this item is used, and failing that the most frequent kind. Example: kinds [1, 1,
    ''' 2] with no item match give 1.
    ''' </summary>
    Private Shared Function KindForSource(ByVal links As List(Of SilaDocumentLink), ByVal itemId As Long,
                                          ByVal itemOfLine As Dictionary(Of Long, Long)) As SilaDocumentLinkKind
        Dim sourceKinds As List(Of SilaDocumentLinkKind) = links.Select(Function(item) item.Kind).Distinct().ToList()
        If sourceKinds.Count = 1 Then Return sourceKinds(0)
        For Each link As SilaDocumentLink In links
            Dim sourceItemId As Long = 0
            If itemOfLine.TryGetValue(link.SourceLineID, sourceItemId) AndAlso sourceItemId = itemId Then Return link.Kind
        Next
        Return links.GroupBy(Function(item) item.Kind).OrderByDescending(Function(group) group.Count()).First().Key
    End Function

    Private Shared Function TakenKey(ByVal lineId As Long, ByVal kind As SilaDocumentLinkKind) As String
        Return lineId.ToString(CultureInfo.InvariantCulture) & ":" & CInt(kind).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' يربط سطور الهدف غير المرتبطة بسطور الأوامر المصدر من الصنف نفسه، في حدود المتبقي من كل سطر مصدر
    ''' بعد ما أخذته المستندات الأخرى والروابط المطلوبة؛ والسطر المصدر الأخير يأخذ الباقي.
    ''' </summary>
    Private Shared Sub AppendRelinkedLines(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                           ByVal existing As List(Of SilaDocumentLink),
                                           ByVal unlinked As List(Of KeyValuePair(Of Long, TargetLine)),
                                           ByVal targetDocType As Long, ByVal targetFatoraId As Long,
                                           ByVal wanted As List(Of SilaDocumentLink), ByVal problems As List(Of String))
        ' Every source of the existing links supplies donor lines. A donor's free quantity is its
        ' base quantity minus what other live targets took with its kind, minus what is already
        ' wanted from it.
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        ' Each source appears once, and its position numbers the query parameters below.
        Dim sources As List(Of SilaDocumentKey) = existing.Select(Function(item) New SilaDocumentKey(item.SourceDocType, item.SourceFatoraID)).Distinct().ToList()
        Dim linksBySource As New Dictionary(Of SilaDocumentKey, List(Of SilaDocumentLink))()
        For Each link As SilaDocumentLink In existing
            Dim sourceKey As New SilaDocumentKey(link.SourceDocType, link.SourceFatoraID)
            Dim sourceLinks As List(Of SilaDocumentLink) = Nothing
            If Not linksBySource.TryGetValue(sourceKey, sourceLinks) Then
                sourceLinks = New List(Of SilaDocumentLink)()
                linksBySource(sourceKey) = sourceLinks
            End If
            sourceLinks.Add(link)
        Next

        Dim sourceClauses As New List(Of String)()
        Dim sourceArgs As New List(Of Object)()
        ' Parameters are numbered by source position (@d0/@f0, @d1/@f1, …), so any number of
        ' sources fits in one query.
        For sourceIndex As Integer = 0 To sources.Count - 1
            Dim dParam As String = "@d" & sourceIndex.ToString(CultureInfo.InvariantCulture)
            Dim fParam As String = "@f" & sourceIndex.ToString(CultureInfo.InvariantCulture)
            sourceClauses.Add("(h.DocumentType=" & dParam & " AND h.FatoraID=" & fParam & ")")
            sourceArgs.Add(dParam) : sourceArgs.Add(sources(sourceIndex).DocType) : sourceArgs.Add(fParam) : sourceArgs.Add(sources(sourceIndex).FatoraID)
        Next
        Dim donorLines As New List(Of SourceOrderLine)()
        ' Donors are item lines that are not production rows, ordered by FatoraID then IDNumber.
        ' That order decides which donor of an item comes last.
        For Each sourceRow As DataRow In SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT h.DocumentType,h.FatoraID,h.IDNumber,ISNULL(h.ItemID,0) AS ItemID," &
            SilaOrderFulfilmentService.BaseQtySql("h") & " AS Qty FROM dbo.TblFatoraHaraka h " &
            "WHERE ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0 AND (" & String.Join(" OR ", sourceClauses.ToArray()) & ") " &
            "ORDER BY h.FatoraID,h.IDNumber",
            sourceArgs.ToArray()).Rows
            donorLines.Add(New SourceOrderLine() With {.DocType = ToLong(sourceRow("DocumentType")), .FatoraID = ToLong(sourceRow("FatoraID")),
                                                      .LineID = ToLong(sourceRow("IDNumber")), .ItemID = ToLong(sourceRow("ItemID")),
                                                      .BaseQty = ToDec(sourceRow("Qty"))})
        Next
        ' Keyed by LineID alone, and used by KindForSource to find the item on a link's source
        ' line.
        Dim itemOfLine As Dictionary(Of Long, Long) = donorLines.ToDictionary(Function(item) item.LineID, Function(item) item.ItemID)
        For Each donor As SourceOrderLine In donorLines
            ' The lookup always succeeds, because sources were taken from the same existing links.
            donor.Kind = KindForSource(linksBySource(New SilaDocumentKey(donor.DocType, donor.FatoraID)), donor.ItemID, itemOfLine)
        Next

        ' الكميات المأخوذة من سطور المصدر في المستندات الأخرى، لكل نوع رابط.
        Dim relinkArgs As New List(Of Object) From {"@thisType", targetDocType, "@thisId", targetFatoraId}
        ' One clause is built for each source and each link kind it has, with the kind passed as a
        ' byte to match LinkKind.
        Dim kindClauses As New List(Of String)()
        Dim paramIndex As Integer = 0
        For Each sourceKey As SilaDocumentKey In sources
            For Each kind As SilaDocumentLinkKind In linksBySource(sourceKey).Select(Function(item) item.Kind).Distinct()
                Dim dParam As String = "@sd" & paramIndex.ToString(CultureInfo.InvariantCulture)
                Dim fParam As String = "@sf" & paramIndex.ToString(CultureInfo.InvariantCulture)
                Dim kParam As String = "@sk" & paramIndex.ToString(CultureInfo.InvariantCulture)
                kindClauses.Add("(k.SourceDocType=" & dParam & " AND k.SourceFatoraID=" & fParam & " AND k.LinkKind=" & kParam & ")")
                relinkArgs.Add(dParam) : relinkArgs.Add(sourceKey.DocType) : relinkArgs.Add(fParam) : relinkArgs.Add(sourceKey.FatoraID) : relinkArgs.Add(kParam) : relinkArgs.Add(CByte(kind))
                paramIndex += 1
            Next
        Next
        ' Quantity taken per source line and kind by other non-deleted targets. This target is
        ' excluded because its quantities are counted from wanted.
        Dim takenByTargets As New Dictionary(Of String, Decimal)()
        For Each takenRow As DataRow In SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT k.SourceLineID,k.LinkKind,SUM(k.Qty) AS Taken FROM dbo.TblDocumentLink k " &
            "JOIN dbo.TblFatora t ON t.DocumentType=k.TargetDocType AND t.FatoraID=k.TargetFatoraID AND ISNULL(t.Del,0)<>1 " &
            "WHERE k.Del=0 AND NOT (k.TargetDocType=@thisType AND k.TargetFatoraID=@thisId) AND (" & String.Join(" OR ", kindClauses.ToArray()) & ") " &
            "GROUP BY k.SourceLineID,k.LinkKind",
            relinkArgs.ToArray()).Rows
            takenByTargets(TakenKey(ToLong(takenRow("SourceLineID")), CType(CByte(ToInt(takenRow("LinkKind"))), SilaDocumentLinkKind))) = ToDec(takenRow("Taken"))
        Next
        ' Quantities already wanted per source line, summed over all kinds.
        Dim wantedByLine As New Dictionary(Of Long, Decimal)()
        For Each item As SilaDocumentLink In wanted
            Dim current As Decimal = 0D
            wantedByLine.TryGetValue(item.SourceLineID, current)
            wantedByLine(item.SourceLineID) = current + item.Qty
        Next
        ' The free quantity may go negative when a source line is already over-assigned. A
        ' negative value counts as nothing available, except for the last donor.
        Dim remainingBySourceLine As New Dictionary(Of Long, Decimal)()
        For Each sourceLine As SourceOrderLine In donorLines
            Dim taken As Decimal = 0D
            Dim assigned As Decimal = 0D
            takenByTargets.TryGetValue(TakenKey(sourceLine.LineID, sourceLine.Kind), taken)
            wantedByLine.TryGetValue(sourceLine.LineID, assigned)
            remainingBySourceLine(sourceLine.LineID) = sourceLine.BaseQty - taken - assigned
        Next

        ' Each missing item is reported once, however many target lines carry it.
        Dim reportedItems As New HashSet(Of Long)()
        For Each unlinkedLine As KeyValuePair(Of Long, TargetLine) In unlinked
            Dim donors As List(Of SourceOrderLine) = donorLines.Where(Function(item) item.ItemID = unlinkedLine.Value.ItemID).ToList()
            If donors.Count = 0 Then
                If reportedItems.Add(unlinkedLine.Value.ItemID) Then problems.Add("الصنف «" & unlinkedLine.Value.ItemName & "» ليس من أصناف الأمر المرتبط بهذا المستند.")
            Else
                ' Donors of the item are used in order, each taking the smaller of what is left
                ' and its free quantity. The last donor takes the whole rest. Example: 10 with
                ' donors free 4 and 3 gives 4 and 6.
                Dim rest As Decimal = unlinkedLine.Value.BaseQty
                For donorIndex As Integer = 0 To donors.Count - 1
                    Dim donor As SourceOrderLine = donors(donorIndex)
                    Dim available As Decimal = 0D
                    remainingBySourceLine.TryGetValue(donor.LineID, available)
                    Dim part As Decimal = If(donorIndex = donors.Count - 1, rest, If(available > 0D, Math.Min(rest, available), 0D))
                    If part > 0D Then
                        wanted.Add(New SilaDocumentLink() With {
                            .SourceDocType = donor.DocType,
                            .SourceFatoraID = donor.FatoraID,
                            .SourceLineID = donor.LineID,
                            .TargetDocType = targetDocType,
                            .TargetFatoraID = targetFatoraId,
                            .TargetLineID = unlinkedLine.Key,
                            .Qty = Math.Round(part, 3),
                            .Kind = donor.Kind
                        })
                        ' Later unlinked lines of the same item see the reduced free quantity,
                        ' which can now be negative on the last donor.
                        remainingBySourceLine(donor.LineID) = available - part
                        rest -= part
                        If rest <= 0D Then Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' One source order line offered for relinking. Kind is filled after loading by KindForSource.
    ''' </summary>
    Private NotInheritable Class SourceOrderLine
        Public DocType As Long
        Public FatoraID As Long
        Public LineID As Long
        Public ItemID As Long
        Public BaseQty As Decimal
        Public Kind As SilaDocumentLinkKind
    End Class

    ''' <summary>
    ''' Item and base quantity of one target line, as read by ResyncTargetLinks.
    ''' </summary>
    Private NotInheritable Class TargetLine
        Public ItemID As Long
        Public ItemName As String = String.Empty
        Public BaseQty As Decimal
    End Class

#Region "أدوات مساعدة"

    ''' <summary>
    ''' Delegates to the shared conversion so both helpers treat null and DBNull the same way.
    ''' </summary>
    Private Shared Function ToLong(ByVal value As Object) As Long
        Return SilaOrderWorkflowSql.ToLong(value)
    End Function

    ''' <summary>
    ''' A Nothing row or a missing column gives DBNull, leaving the default to the To* conversions
    ''' and letting the same code run on schemas without optional columns.
    ''' </summary>
    Private Shared Function Cell(ByVal row As DataRow, ByVal column As String) As Object
        If row Is Nothing OrElse Not row.Table.Columns.Contains(column) Then Return DBNull.Value
        Return row(column)
    End Function

    ''' <summary>
    ''' Returns case-insensitive names of insertable columns in the dbo table. A missing table gives
    ''' an empty set, because OBJECT_ID yields NULL and no row matches.
    ''' </summary>
    Private Shared Function TableColumns(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                         ByVal tableName As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(@t) AND is_identity=0 AND is_computed=0",
            "@t", "dbo." & tableName).Rows
            result.Add(Convert.ToString(row(0), CultureInfo.InvariantCulture))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Only keys found in columns are inserted, as bracket-escaped names with numbered parameters
    ''' and Nothing sent as DBNull. If no key matches, it throws. With an identity column the new
    ''' value is returned through OUTPUT, otherwise DBNull.
    ''' </summary>
    Private Shared Function Insert(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                   ByVal tableName As String, ByVal values As Dictionary(Of String, Object),
                                   ByVal columns As HashSet(Of String), ByVal identityColumn As String) As Object
        Dim names As New List(Of String)(), parameters As New List(Of String)(), args As New List(Of Object)()
        Dim index As Integer = 0
        For Each pair As KeyValuePair(Of String, Object) In values
            If columns.Contains(pair.Key) Then
                Dim parameter As String = "@p" & index.ToString(CultureInfo.InvariantCulture)
                names.Add("[" & pair.Key.Replace("]", "]]") & "]") : parameters.Add(parameter)
                args.Add(parameter) : args.Add(If(pair.Value, DBNull.Value))
                index += 1
            End If
        Next
        If names.Count = 0 Then Throw New InvalidOperationException("لا توجد حقول صالحة للحفظ في " & tableName)
        If String.IsNullOrWhiteSpace(identityColumn) Then
            Dim sql As String = "INSERT INTO dbo.[" & tableName & "](" & String.Join(",", names) & ") VALUES(" & String.Join(",", parameters) & ");"
            SilaOrderWorkflowSql.Execute(connection, transaction, sql, args.ToArray())
            Return DBNull.Value
        End If
        Dim identity As String = "DECLARE @ids TABLE(ID bigint); INSERT INTO dbo.[" & tableName & "](" & String.Join(",", names) &
                                 ") OUTPUT INSERTED.[" & identityColumn & "] INTO @ids(ID) VALUES(" & String.Join(",", parameters) & "); SELECT TOP(1) ID FROM @ids;"
        Return SilaOrderWorkflowSql.Scalar(connection, transaction, identity, args.ToArray())
    End Function

    ''' <summary>
    ''' Does nothing when the history table is absent. Commas and apostrophes in the details are
    ''' replaced by spaces, and the text is cut to 900 characters. Date and time of day are stored
    ''' separately with the machine name.
    ''' </summary>
    Friend Shared Sub WriteHistory(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                   ByVal sheetId As Long, ByVal fatoraId As Long, ByVal actor As Long,
                                   ByVal title As String, ByVal details As String)
        If ToInt(Scalar(connection, transaction,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblUserHitory',N'U') IS NULL THEN 0 ELSE 1 END")) <> 1 Then Return
        Dim now As Date = Date.Now
        Dim clean As String = If(details, String.Empty).Replace(",", " ").Replace("'", " ")
        If clean.Length > 900 Then clean = clean.Substring(0, 900)
        SilaOrderWorkflowSql.Execute(connection, transaction,
            "INSERT dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,HarakaWasf,UserNo,ComputerName) " &
            "VALUES(@s,@f,@h,@date,@time,@w,@u,@pc)",
            "@s", sheetId, "@f", fatoraId, "@h", title, "@date", now.Date,
            "@time", now.TimeOfDay, "@w", clean, "@u", actor, "@pc", Environment.MachineName)
    End Sub

#End Region

End Class
