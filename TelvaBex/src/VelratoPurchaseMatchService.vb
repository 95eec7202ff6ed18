' Checks a purchase invoice against its linked purchase orders and their receipts, and records the
' differences a user accepted. Evaluate is read-only. It reads each link row from InvoiceLinksSql
' and produces price variances per link and over-billed quantity variances per order line. Unsaved
' edits to invoice lines, passed as overrides, replace the saved values. VarianceLines flattens
' that result into one row per invoice line for display, and Decide turns the result plus a reason
' and a permission into a save decision. SetAwaiting and IsAwaiting manage a hold flag on the
' invoice, and RecordAccepted replaces the invoice's recorded variances inside the save
' transaction.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports TelvaBex.SilaOrderWorkflowSql

''' <summary>
''' مطابقة فاتورة الشراء لأمر الشراء واستلامه: فروق السعر لكل بند،
''' وفروق الكمية لكل بند من بنود الأمر، وتسجيل الفروقات المقبولة.
''' </summary>
Public NotInheritable Class VelratoPurchaseMatchService
    ''' <summary>أقصى طول لسبب القرار.</summary>
    Public Const MaxReasonLength As Integer = 300
    ''' <summary>حقل «بانتظار اعتماد الفرق» على الفاتورة.</summary>
    Public Const AwaitingColumn As String = "VarianceAwaiting"
    ''' <summary>تسمية حقل تعليق الفاتورة حتى يُعتمد الفرق.</summary>
    Public Const AwaitingCaption As String = "بانتظار اعتماد الفرق"

    ''' <summary>
    ''' روابط بنود الفاتورة ببنود أوامر الشراء، مع سعر الوحدة في الأمر
    ''' وفي الفاتورة.
    ''' </summary>
    Private Const InvoiceLinksSql As String =
        "SELECT k.SourceDocType,k.SourceFatoraID,k.SourceLineID," &
        "k.TargetLineID,k.Qty," &
        "ISNULL(o.ItemID,0) AS ItemID,ISNULL(i.ItemName,N'') AS ItemName," &
        "CONVERT(decimal(21,6),ISNULL(o.Sar,0)/ISNULL(NULLIF(o.UnitKmia,0),1)) AS OrderPrice," &
        "CONVERT(decimal(21,6),ISNULL(i.Sar,0)/ISNULL(NULLIF(i.UnitKmia,0),1)) AS InvoicePrice " &
        "FROM dbo.TblDocumentLink k " &
        "JOIN dbo.TblFatoraHaraka o ON o.IDNumber=k.SourceLineID " &
        "JOIN dbo.TblFatoraHaraka i ON i.IDNumber=k.TargetLineID " &
        "JOIN dbo.TblSheet s ON s.SheetID=k.SourceDocType " &
        "WHERE k.TargetDocType=@d AND k.TargetFatoraID=@f AND k.LinkKind=2 AND " &
        "k.Del=0 AND s.DocumentType=18 ORDER BY k.TargetLineID,k.LinkID"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' قرار الحفظ لفاتورة شراء حسب نتيجة المطابقة:
    ''' • لا مطابقة مقيَّمة أو لا حاجة للقبول ← يُحفظ كالمعتاد.
    ''' • السبب فارغ ← يُطلب السبب.
    ''' • غير ذلك ← القبول أو الرفض حسب صلاحية المستخدم.
    ''' </summary>
    Public Shared Function Decide(
        match As VelratoPurchaseMatchResult,
        reason As String,
        canAccept As Boolean) As VelratoPurchaseVarianceDecision
        ' An absent result, any outcome other than Evaluated, or a result that needs no acceptance
        ' all save normally, so the reason and permission only matter for an evaluated result with
        ' variances to accept.
        If match Is Nothing OrElse
           match.Outcome <> VelratoPurchaseMatchOutcome.Evaluated OrElse
           Not match.NeedsAcceptance Then Return VelratoPurchaseVarianceDecision.Approve
        ' The reason is cleaned before testing, so a reason made only of spaces or line breaks
        ' counts as empty and still asks for one.
        If CleanReason(reason) = String.Empty _
            Then Return VelratoPurchaseVarianceDecision.ReasonRequired
        ' Reached only with a non-empty reason; the caller's permission alone then splits Accept
        ' from Deny.
        Return If(canAccept,
            VelratoPurchaseVarianceDecision.Accept,
            VelratoPurchaseVarianceDecision.Deny)
    End Function

    ''' <summary>تنظيف السبب من المسافات الزائدة.</summary>
    Public Shared Function CleanReason(reason As String) As String
        ' A Nothing reason maps to an empty string, so Decide and the history text never see
        ' Nothing.
        If reason Is Nothing Then Return String.Empty
        ' Any run of whitespace, including tabs and line breaks, collapses to one space before
        ' trimming, e.g. "  late \r\n delivery " becomes "late delivery".
        Return Regex.Replace(reason, "\s+", " ").Trim()
    End Function

    ''' <summary>هل يوجد عمود VarianceAwaiting في جدول الفواتير.</summary>
    Public Shared Function AwaitingSchemaReady(
        connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ' COL_LENGTH returns NULL when the column is absent, which the CASE maps to 0. Only a
        ' result of exactly 1 counts as ready.
        Return ToInt(Scalar(connection, transaction,
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'VarianceAwaiting') " &
            "IS NULL THEN 0 ELSE 1 END")) = 1
    End Function

    ''' <summary>هل الفاتورة معلقة «بانتظار اعتماد الفرق».</summary>
    Public Shared Function IsAwaiting(
        connection As SqlConnection, transaction As SqlTransaction,
        invoiceDocType As Long, invoiceFatoraId As Long) As Boolean
        ' Needs only an open connection, not a transaction, because this is a read.
        RequireOpen(connection, transaction)
        ' On a database without the column, no invoice can be awaiting, so the answer is False
        ' rather than an error.
        If Not AwaitingSchemaReady(connection, transaction) Then Return False
        ' The column reference sits inside sp_executesql, so the outer batch doesn't name
        ' VarianceAwaiting directly. Deleted invoices (Del=1) are excluded, and a NULL flag counts
        ' as not awaiting.
        Return ToInt(Scalar(connection, transaction,
            "EXEC sys.sp_executesql N'SELECT COUNT(*) FROM dbo.TblFatora " &
            "WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1 " &
            "AND ISNULL(VarianceAwaiting,0)=1'," &
            "N'@d bigint,@f bigint',@d=@d,@f=@f",
            "@d", invoiceDocType, "@f", invoiceFatoraId)) > 0
    End Function

    ''' <summary>
    ''' تعليق الفاتورة بانتظار اعتماد الفرق (مع تسجيل ذلك في السجل)،
    ''' أو رفع التعليق عنها.
    ''' </summary>
    Public Shared Sub SetAwaiting(
        connection As SqlConnection, transaction As SqlTransaction,
        invoiceDocType As Long, invoiceFatoraId As Long,
        awaiting As Boolean, actor As Long, Optional reason As String = Nothing)
        ' Unlike IsAwaiting, this writes, so it demands a transaction. The flag change and the
        ' history row then commit or roll back together.
        RequireTransaction(connection, transaction)
        ' A missing column blocks setting the hold with an error but lets clearing it pass
        ' silently, since there is nothing to clear.
        If Not AwaitingSchemaReady(connection, transaction) Then
            If awaiting Then _
                Throw New InvalidOperationException(
                    "يلزم تحديث قاعدة الشركة لحفظ الفاتورة بانتظار اعتماد الفرق.")
            Return
        End If
        If awaiting Then
            ' The update only touches an undeleted invoice whose DocumentWait is 1. The @@ROWCOUNT
            ' is passed out through an OUTPUT parameter and selected, so zero matched rows raise
            ' an error here.
            If ToInt(Scalar(connection, transaction,
                "DECLARE @n int; " &
                "EXEC sys.sp_executesql N'UPDATE dbo.TblFatora SET VarianceAwaiting=1 " &
                "WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1 " &
                "AND ISNULL(DocumentWait,0)=1; SET @n=@@ROWCOUNT'," &
                "N'@d bigint,@f bigint,@n int OUTPUT',@d=@d,@f=@f,@n=@n OUTPUT; " &
                "SELECT @n;",
                "@d", invoiceDocType, "@f", invoiceFatoraId)) < 1 Then _
                Throw New InvalidOperationException(
                    "الفاتورة ليست معلّقة؛ لا تُحفظ بانتظار اعتماد الفرق.")
            ' The history entry is written only after the update matched a row, and it carries the
            ' cleaned reason, which may be empty.
            VelratoOrderDocumentFactory.WriteHistory(connection, transaction, invoiceDocType, invoiceFatoraId,
                actor, "طلب اعتماد فرق الشراء",
                "حفظ الفاتورة بانتظار اعتماد الفرق - السبب: " & CleanReason(reason))
        Else
            ' Clearing writes NULL, not 0, and only to rows whose flag is non-zero. It writes no
            ' history entry and raises no error when nothing matched.
            Execute(connection, transaction,
                "EXEC sys.sp_executesql N'UPDATE dbo.TblFatora SET VarianceAwaiting=NULL " &
                "WHERE DocumentType=@d AND FatoraID=@f AND " &
                "ISNULL(VarianceAwaiting,0)<>0'," &
                "N'@d bigint,@f bigint',@d=@d,@f=@f",
                "@d", invoiceDocType, "@f", invoiceFatoraId)
        End If
    End Sub

    ''' <summary>
    ''' تجمع فروقات الفاتورة في صف واحد لكل بند فاتورة، يضم فرق السعر
    ''' وفرق الكمية معًا، مرتبًا حسب البند.
    ''' </summary>
    Public Shared Function VarianceLines(match As VelratoPurchaseMatchResult) _
        As List(Of VelratoPurchaseVarianceLine)
        ' An empty list, never Nothing, is returned for a missing result, so callers can bind it
        ' directly.
        Dim lines As New List(Of VelratoPurchaseVarianceLine)()
        If match Is Nothing Then Return lines
        ' Price and quantity variances that share an invoice line merge into one row. Groups come
        ' out in ascending InvoiceLineID order.
        For Each lineGroup In From item In match.Variances Group By item.InvoiceLineID _
                              Into LineVariances = Group Order By InvoiceLineID
            ' The name starts from whichever variance comes first in the group, which is the price
            ' variance when Evaluate produced one, since prices are added before quantities.
            Dim line As New VelratoPurchaseVarianceLine() With {
                .InvoiceLineID = lineGroup.InvoiceLineID,
                .ItemName = lineGroup.LineVariances.First().ItemName
            }
            ' Only the first price variance per line is used. An invoice line linked to two order
            ' lines yields two price variances in Evaluate, and only the earlier one shows here.
            Dim price = lineGroup.LineVariances.FirstOrDefault(
                Function(item) item.Kind = VelratoPurchaseVarianceKind.Price)
            If price IsNot Nothing Then
                line.OrderPrice = price.OrderedPrice
                line.InvoicePrice = price.InvoicedPrice
                line.PriceDifferencePercent = price.DifferencePercent
                ' The flag is the inverse of WithinTolerance, so with a tolerance of 0 every
                ' present variance shows as above tolerance.
                line.PriceAboveTolerance = Not price.WithinTolerance
            End If
            ' A quantity variance lands on an invoice line only when Evaluate chose that line as
            ' the representative for its order line.
            Dim qty = lineGroup.LineVariances.FirstOrDefault(
                Function(item) item.Kind = VelratoPurchaseVarianceKind.Quantity)
            If qty IsNot Nothing Then
                line.OrderedQty = qty.OrderedQty
                line.ReceivedQty = qty.ReceivedQty
                line.InvoicedQty = qty.InvoicedQty
                line.QtyDifferencePercent = qty.DifferencePercent
                line.QtyAboveTolerance = Not qty.WithinTolerance
            End If
            ' This is a fallback for the case where the first variance had a blank item name but a
            ' quantity variance carries one.
            If line.ItemName = String.Empty AndAlso qty IsNot Nothing Then _
                line.ItemName = qty.ItemName
            lines.Add(line)
        Next
        Return lines
    End Function

        ''' <summary>
        ''' تقييم مطابقة فاتورة شراء لأمرها واستلامها — للقراءة فقط
        ''' (لا تحفظ شيئًا). إن كان التدفق غير مفعَّل، أو الدفتر ليس دفتر
        ''' مشتريات، أو لا توجد أوامر مرتبطة، تُعاد النتيجة المقابلة.
        ''' </summary>
        Public Shared Function Evaluate(
            connection As SqlConnection,
            transaction As SqlTransaction,
            invoiceDocType As Long,
            invoiceFatoraId As Long,
            Optional lineOverrides As IDictionary(Of Long, VelratoPurchaseLineOverride) = Nothing) _
            As VelratoPurchaseMatchResult
            ' Only an open connection is required, since nothing is saved. The transaction is
            ' passed through so the reads see uncommitted changes of an ongoing save.
            RequireOpen(connection, transaction)

            Dim result As New VelratoPurchaseMatchResult()
            Dim settings As SilaOrderWorkflowSettingsSnapshot =
                VelratoOrderWorkflowSettings.Read(connection, transaction)
            ' The tolerance is copied before any early return, so callers see it even when the
            ' outcome is WorkflowOff, NotPurchaseInvoice or NoOrderLinks.
            result.TolerancePercent = settings.VarianceTolerancePercent
            ' The global switch and the book's membership in the workflow are both checked. Either
            ' one being off ends the evaluation with no variances.
            If Not settings.Enabled OrElse
               Not VelratoOrderWorkflowSettings.BookInWorkflow(connection, transaction,
                                                            invoiceDocType) Then
                result.Outcome = VelratoPurchaseMatchOutcome.WorkflowOff
                Return result
            End If
            ' Only a book whose BookType is 2 is evaluated. Any other type returns
            ' NotPurchaseInvoice.
            If VelratoOrderWorkflowSettings.ReadBook(connection, transaction,
               invoiceDocType).BookType <> 2 Then
                result.Outcome = VelratoPurchaseMatchOutcome.NotPurchaseInvoice
                Return result
            End If

            ' Each row is one link from an invoice line to an order line, carrying both per-unit
            ' prices and the linked quantity. The same invoice line can appear in several rows.
            Dim links As DataTable = Query(connection, transaction,
                        InvoiceLinksSql,
                        "@d", invoiceDocType, "@f", invoiceFatoraId)
            ' An invoice with no qualifying links has nothing to compare against, which is
            ' distinct from having no differences.
            If links.Rows.Count = 0 Then
                result.Outcome = VelratoPurchaseMatchOutcome.NoOrderLinks
                Return result
            End If

            Dim tolerance As Decimal = settings.VarianceTolerancePercent

            '------- ١- مقارنة السعر --------------------------------------------------------
            ' القيم غير المحفوظة بعد لبنود الفاتورة تحل محل المحفوظة إن وُجدت.
            Dim pricing = Function(lineId As Long) As VelratoPurchaseLineOverride
                              ' The lookup returns Nothing when no overrides were passed or the
                              ' line has none, so saved values are used.
                              Dim found As VelratoPurchaseLineOverride = Nothing
                              If lineOverrides IsNot Nothing AndAlso
                                 lineOverrides.TryGetValue(lineId, found) Then Return found
                              Return Nothing
                          End Function

            ' Price comparison runs per link row, so each order line an invoice line draws from is
            ' compared separately.
            For Each row As DataRow In links.Rows
                ' Both prices are per unit in the SQL: Sar divided by UnitKmia, with a zero or
                ' NULL UnitKmia treated as 1. For example, Sar 120 and UnitKmia 12 give 10.000000.
                Dim orderPrice As Decimal = ToDec(row("OrderPrice"))
                Dim invoicePrice As Decimal = ToDec(row("InvoicePrice"))

                Dim lineOverride As VelratoPurchaseLineOverride =
                    pricing(FendaTraedAssetService.ToLong(row("TargetLineID")))
                ' The unsaved base price is rounded to 6 places to match the decimal(21,6) scale
                ' of the saved prices, so equal values compare equal.
                If lineOverride IsNot Nothing Then _
                    invoicePrice = Decimal.Round(lineOverride.BasePrice, 6)

                Dim difference As Decimal =
                    Decimal.Round(invoicePrice - orderPrice, 6)
                ' Exact matches after rounding produce no variance at all. Only non-zero
                ' differences are kept, either sign.
                If difference = 0D Then Continue For
                ' Example: order 10, invoice 10.45 gives a difference of 0.45 and 4.500 percent.
                ' With a tolerance of 5 it is within; at 10.60 (6.000 percent) it is not.
                Dim percent As Decimal = Percentage(difference, _
                    orderPrice)
                ' WithinTolerance requires a positive tolerance, so a configured tolerance of 0
                ' treats every price difference as needing acceptance.
                result.Variances.Add(New VelratoPurchaseVariance() With {
                    .InvoiceDocType = invoiceDocType,
                    .InvoiceFatoraID = invoiceFatoraId,
                    .InvoiceLineID = FendaTraedAssetService.ToLong(row("TargetLineID")),
                    .OrderDocType = FendaTraedAssetService.ToLong(row("SourceDocType")),
                    .OrderFatoraID = FendaTraedAssetService.ToLong(row("SourceFatoraID")),
                    .OrderLineID = FendaTraedAssetService.ToLong(row("SourceLineID")),
                    .ItemID = FendaTraedAssetService.ToLong(row("ItemID")),
                    .ItemName = Convert.ToString(row("ItemName"), CultureInfo.InvariantCulture).Trim(),
                    .Kind = VelratoPurchaseVarianceKind.Price,
                    .OrderedPrice = orderPrice,
                    .InvoicedPrice = invoicePrice,
                    .Difference = difference,
                    .DifferencePercent = percent,
                    .TolerancePercent = tolerance,
                    .WithinTolerance =
                        Math.Abs(percent) <= tolerance AndAlso tolerance > 0D
                })
            Next

            '------- ٢- مقارنة الكمية ----------------------------------------------------
            ' لكل بند أمر: المفوتَر في كل الفواتير مقابل المطلوب أو المستلَم
            ' حسب سياسة الفوترة للأمر.
            For Each group In links.AsEnumerable() _
                .Select(Function(row) New SilaDocumentKey(
                                    FendaTraedAssetService.ToLong(row("SourceDocType")),
                                    FendaTraedAssetService.ToLong(row("SourceFatoraID")))) _
                .Distinct().ToList()

                ' The billing policy is read per order DocType and decides whether billing is
                ' measured against the ordered or the posted received quantity.
                Dim basis As VelratoOrderBillingPolicy =
                    VelratoOrderWorkflowSettings.BillingPolicy(
                        connection, transaction, group.DocType)

                ' Progress is keyed by order line ID, so each linked order line can find its
                ' ordered, received and billed totals.
                Dim progressByLine As Dictionary(Of Long, VelratoOrderLineProgress) =
                    SilaOrderFulfilmentService.LineProgress(
                        connection, transaction, group.DocType, group.FatoraID) _
                    .ToDictionary(Function(item) item.LineID)

                Dim groupRows = links.AsEnumerable().Where(
                    Function(row) FendaTraedAssetService.ToLong(row("SourceDocType")) = group.DocType AndAlso
                                  FendaTraedAssetService.ToLong(row("SourceFatoraID")) =
                                        group.FatoraID)
                ' Each order line is handled once even when several invoice lines link to it.
                For Each orderLineId In _
                    groupRows.Select(
                        Function(row) FendaTraedAssetService.ToLong(row("SourceLineID"))) _
                    .Distinct().ToList()

                    Dim progress As VelratoOrderLineProgress = Nothing
                    ' An order line that has no progress entry is skipped and produces no quantity
                    ' variance.
                    If Not progressByLine.TryGetValue(
                        orderLineId, progress) Then Continue For
                    ' Example: Ordered 100 and FulfilledPosted 80. Under FromFulfilled the basis
                    ' is 80, otherwise 100.
                    Dim baseOrdered As Decimal =
                        If(basis = VelratoOrderBillingPolicy.FromFulfilled,
                           progress.FulfilledPosted, progress.Ordered)
                    ' المفوتَر حتى الآن، مع تعديل كمية بنود الفاتورة الحالية
                    ' بالقيم غير المحفوظة بعد.
                    Dim baseBilled As Decimal = progress.BilledAll
                    ' BilledAll already holds the saved quantity of this invoice. Each overridden
                    ' link swaps the saved link Qty for the unsaved BaseQty.
                    For Each row In links.AsEnumerable().Where(
                        Function(item) _
                            FendaTraedAssetService.ToLong(item("SourceLineID")) = orderLineId)
                        Dim targetLineID As Long = FendaTraedAssetService.ToLong(row("TargetLineID"))
                        Dim lineOverride As VelratoPurchaseLineOverride =
                            pricing(targetLineID)
                        ' An override is applied only when its invoice line has exactly one link
                        ' row. A line split across several order lines can't have its new quantity
                        ' attributed, so its saved quantity stays counted.
                        If lineOverride Is Nothing OrElse
                           links.AsEnumerable().Count(
                               Function(item) FendaTraedAssetService.ToLong(item("TargetLineID")) _
                                              = targetLineID) <> 1 _
                            Then Continue For

                        ' Example: BilledAll 100, saved link Qty 40 and override BaseQty 45 give
                        ' 105. The override is rounded to 3 places, like the difference below.
                        baseBilled += Decimal.Round(lineOverride.BaseQty, 3) -
                            ToDec(row("Qty"))
                    Next
                    Dim quantityDifference As Decimal =
                        Decimal.Round(baseBilled - baseOrdered, 3)
                    ' Only over-billing is a variance. Billing less than the basis, or exactly the
                    ' basis, is ignored.
                    If quantityDifference <= 0D Then Continue For
                    ' With a basis of 0, any excess counts as 100 percent. For example, 5 billed
                    ' against 0 received under FromFulfilled gives 100.
                    Dim quantityPercent As Decimal =
                        Percentage(quantityDifference, baseOrdered)
                    ' The variance is attached to the lowest-ID invoice line linked to this order
                    ' line, because the links are ordered by TargetLineID. VarianceLines merges it
                    ' there.
                    Dim representative As DataRow =
                        links.AsEnumerable().First(
                            Function(row) _
                                FendaTraedAssetService.ToLong(row("SourceLineID")) = orderLineId)
                    ' OrderedQty always stores the ordered amount, even when the basis was the
                    ' received amount. Difference and percent are against the chosen basis.
                    result.Variances.Add(New VelratoPurchaseVariance() With {
                    .InvoiceDocType = invoiceDocType,
                    .InvoiceFatoraID = invoiceFatoraId,
                    .InvoiceLineID = FendaTraedAssetService.ToLong(representative("TargetLineID")),
                    .OrderDocType = group.DocType,
                    .OrderFatoraID = group.FatoraID,
                    .OrderLineID = orderLineId,
                    .ItemID = progress.ItemID,
                    .ItemName = If(progress.ItemName, String.Empty).Trim(),
                    .Kind = VelratoPurchaseVarianceKind.Quantity,
                    .OrderedQty = progress.Ordered,
                    .InvoicedQty = baseBilled,
                    .ReceivedQty = progress.FulfilledPosted,
                    .Difference = quantityDifference,
                    .DifferencePercent = quantityPercent,
                    .TolerancePercent = tolerance,
                    .WithinTolerance =
                        Math.Abs(quantityPercent) <= tolerance AndAlso
                        tolerance > 0D
                })
                Next
            Next

            ' Evaluated is set even when no variances were found. Decide then relies on
            ' NeedsAcceptance, not on the outcome, to allow a normal save.
            result.Outcome = VelratoPurchaseMatchOutcome.Evaluated
            Return result
        End Function

    ''' <summary>
    ''' تسجيل صفوف الفروقات المقبولة للفاتورة داخل معاملة الحفظ: الفروق
    ''' الخارجة عن نسبة السماح تتطلب صلاحية قبول فروق الشراء، وتُستبدل
    ''' الصفوف السابقة للفاتورة بالصفوف الجديدة.
    ''' </summary>
    Public Shared Function RecordAccepted(
        connection As SqlConnection,
        transaction As SqlTransaction,
        invoiceDocType As Long,
        invoiceFatoraId As Long,
        variances As IEnumerable(Of VelratoPurchaseVariance),
        actor As Long,
        Optional canExecute As Func(Of String, Boolean) = Nothing,
        Optional note As String = Nothing) As VelratoPurchaseMatchResult
        ' A transaction is required so that the soft delete and the inserts commit or roll back as
        ' one unit with the invoice save.
        RequireTransaction(connection, transaction)

        Dim result As New VelratoPurchaseMatchResult()
        ' Nothing entries and variances belonging to other invoices are dropped. A Nothing
        ' collection becomes empty.
        Dim rows As List(Of VelratoPurchaseVariance) =
            If(variances, Enumerable.Empty(Of VelratoPurchaseVariance)()).Where(Function(item) _
                item IsNot Nothing AndAlso
                item.InvoiceDocType = invoiceDocType AndAlso
                item.InvoiceFatoraID = invoiceFatoraId).ToList()
        ' The filtered rows are returned on every outcome, including WorkflowOff and
        ' PermissionDenied, so the caller can still show them.
        result.Variances.AddRange(rows)
        ' IsActiveFor decides whether to record. When it returns False, nothing is deleted or
        ' inserted.
        If Not VelratoOrderWorkflowSettings.IsActiveFor(
            connection, transaction, invoiceDocType) Then
            result.Outcome = VelratoPurchaseMatchOutcome.WorkflowOff
            Return result
        End If
        ' Permission is checked only when at least one row is outside tolerance. Rows all within
        ' tolerance are recorded without it.
        If rows.Any(Function(item) Not item.WithinTolerance) Then
            ' Callers can inject the permission test. Without one,
            ' SilaOrderWorkflowHost.CanExecute is used.
            Dim allow As Func(Of String, Boolean) = If(canExecute,
                New Func(Of String, Boolean)(AddressOf SilaOrderWorkflowHost.CanExecute))
            Dim permission As String = SilaOrderWorkflowHost.PermissionKey(
                2, "varianceaccept")
            ' An empty permission key is treated as a denial rather than skipping the check.
            If permission = String.Empty OrElse
               Not allow(permission) Then
                ' Denial returns before the soft delete, so the previously recorded rows stay
                ' untouched.
                result.Outcome = VelratoPurchaseMatchOutcome.PermissionDenied
                result.Message =
                    "عذرًا... الفاتورة تخالف الأمر أو الاستلام بأكثر من نسبة السماح، " &
                    "وليست لديك صلاحية قبول فروق الشراء."
                Return result
            End If
        End If

        ' بلا سبب جديد يُحتفظ بآخر سبب مسجَّل للفاتورة.
        If String.IsNullOrWhiteSpace(note) Then
            ' The latest non-null note is read before the soft delete below. After that delete,
            ' the Del=0 filter would no longer find it.
            Dim existing As Object = Scalar(connection, transaction,
                "SELECT TOP(1) Note FROM dbo.TblPurchaseVariance WHERE " &
                "InvoiceDocType=@d AND InvoiceFatoraID=@f AND Del=0 AND Note " &
                "IS NOT NULL ORDER BY VarianceID DESC",
                "@d", invoiceDocType, "@f", invoiceFatoraId)
            ' Any non-null earlier note carries over to every new row when no new note is given.
            If Not IsDBNull(existing) Then _
                note = Convert.ToString(existing, CultureInfo.InvariantCulture)
        End If

        ' حذف الصفوف السابقة للفاتورة قبل تسجيل الصفوف الجديدة.
        Execute(connection, transaction,
            "UPDATE dbo.TblPurchaseVariance SET Del=1,DeleteUser=@u," &
            "DeleteDate=CONVERT(date,SYSDATETIME())," &
            "DeleteTime=CONVERT(time(7),SYSDATETIME()) WHERE " &
            "InvoiceDocType=@d AND InvoiceFatoraID=@f AND Del=0",
            "@u", actor, "@d", invoiceDocType, "@f", invoiceFatoraId)

        ' AcceptedBy and SaveUser both take the actor, and AcceptedAt uses the server clock, so
        ' every row of one call shares the same user.
        Dim insertSql As String =
            "INSERT dbo.TblPurchaseVariance(InvoiceDocType,InvoiceFatoraID," &
            "InvoiceLineID,OrderDocType,OrderFatoraID,OrderLineID,ItemID," &
            "VarianceKind,OrderedPrice,InvoicedPrice,OrderedQty,InvoicedQty," &
            "ReceivedQty,Difference,DifferencePercent,TolerancePercent," &
            "WithinTolerance,AcceptedBy,AcceptedAt,Note,SaveUser,SaveDate," &
            "SaveTime,Del) VALUES(@id,@if,@il,@od,@of,@ol,@item,@k,@op," &
            "@ip,@oq,@iq,@rq,@diff,@pct,@tol,@within,@u,SYSDATETIME()," &
            "@note,@u,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)"
        ' With no rows, the earlier rows are still soft-deleted and nothing is inserted, which
        ' leaves the invoice with no active variances.
        For Each variance In rows
            ' The percent is clamped to ±999999 and rounded to 3 places before storing. For
            ' example, 1,500,000 is stored as 999999.000.
            Execute(connection, transaction, insertSql,
                "@id", variance.InvoiceDocType,
                "@if", variance.InvoiceFatoraID,
                "@il", variance.InvoiceLineID,
                "@od", variance.OrderDocType,
                "@of", variance.OrderFatoraID,
                "@ol", variance.OrderLineID,
                "@item", variance.ItemID,
                "@k", CByte(variance.Kind),
                "@op", variance.OrderedPrice,
                "@ip", variance.InvoicedPrice,
                "@oq", variance.OrderedQty,
                "@iq", variance.InvoicedQty,
                "@rq", variance.ReceivedQty,
                "@diff", variance.Difference,
                "@pct", Decimal.Round(Math.Max(-999999D, Math.Min(999999D,
                        variance.DifferencePercent)), 3),
                "@tol", variance.TolerancePercent,
                "@within", variance.WithinTolerance,
                "@u", actor,
                "@note", If(Not String.IsNullOrWhiteSpace(note),
                    note.Trim(), CType(DBNull.Value, Object)))
            ' Recorded counts the inserts made in this call, one per filtered row.
            result.Recorded += 1
        Next
        result.Outcome = VelratoPurchaseMatchOutcome.Recorded
        Return result
    End Function

    ''' <summary>نسبة الفرق المئوية إلى الأساس.</summary>
    Friend Shared Function Percentage(difference As Decimal, basis As Decimal) As Decimal
        ' A zero basis returns 0 for no difference and a flat 100 otherwise, whatever the
        ' difference's size or sign.
        If basis = 0D Then Return If(difference = 0D, 0D, 100D)
        ' The absolute basis keeps the sign of the difference. For example, -2 against 40 gives
        ' -5.000, and 3 against 7 gives 42.857.
        Return Decimal.Round(difference / Math.Abs(basis) * 100D, 3)
    End Function
End Class
