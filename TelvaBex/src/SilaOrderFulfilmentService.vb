' Gathers a purchase or sales order's lines from TblFatoraHaraka along with quantities from linked
' documents in TblDocumentLink, and turns them into per-line progress, an order-level summary and
' lists of lines that still have quantity left for a link kind. LineProgress is the one data
' source: Summary, RemainingLinesForTarget and OrderedLinesForExtra all build on its result. The
' two list methods call CanCreateFrom first and return an empty list whenever it gives any refusal
' text, so its empty-string result acts as the gate. Every method takes the caller's connection
' and optional transaction and passes both to each settings read and query. SilaOrderStateResult
' only carries the outcome and states of an order command.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq

''' <summary>
''' خدمة تقدّم أوامر الشراء/البيع: نسب الإنجاز والمتبقّي لكل سطر.
''' </summary>
Public NotInheritable Class SilaOrderFulfilmentService

    ''' <summary>
    ''' The private constructor leaves the class with Shared members only.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>تعبير الكمية الأساسية للسطر في ‎TblFatoraHaraka.‎</summary>
    Friend Shared Function BaseQtySql(ByVal tableAlias As String) As String
        ' Uses the line's Kmia when it is not NULL. Otherwise it multiplies FatoraKmia by
        ' UnitKmia, and a NULL or zero factor counts as 1. Both quantities go through ABS, so the
        ' result is never negative. Example: Kmia NULL, FatoraKmia -4 and UnitKmia 12 give 48, and
        ' UnitKmia 0 gives 4. The alias is pasted into the SQL text as given, so it must match the
        ' alias in the enclosing query.
        Return "CONVERT(decimal(18,3)," &
            "CASE WHEN " & tableAlias & ".Kmia IS NOT NULL THEN ABS(" & tableAlias & ".Kmia) " &
            "ELSE ABS(ISNULL(" & tableAlias & ".FatoraKmia,0))" &
            "*ISNULL(NULLIF(" & tableAlias & ".UnitKmia,0),1) END)"
    End Function

    ''' <summary>يُبسّط أساس طلب الإنجاز حسب متغيّر السياسة.</summary>
    Friend Shared Function EffectiveBasis(ByVal policy As VelratoOrderBillingPolicy,
                                          ByVal basis As SilaOrderBillBasis) As SilaOrderBillBasis
        ' FromOrdered always forces Ordered. Both keeps a requested Ordered and maps everything
        ' else, including Auto, to Received. Any other policy gives Received whatever basis was
        ' requested.
        Select Case policy
            Case VelratoOrderBillingPolicy.FromOrdered
                Return SilaOrderBillBasis.Ordered
            Case VelratoOrderBillingPolicy.Both
                Return If(basis = SilaOrderBillBasis.Ordered,
                          SilaOrderBillBasis.Ordered, SilaOrderBillBasis.Received)
            Case Else
                Return SilaOrderBillBasis.Received
        End Select
    End Function

    ''' <summary>
    ''' يحسب تقدّم كل سطر من أعمدة دورة الأوامر في ‎TblFatoraHaraka.‎
    ''' تُجمع كميات المستندات المرتبطة مع إشارة دفترها.
    ''' </summary>
    Private Const ProgressSql As String =
        "SELECT h.IDNumber AS LineID,ISNULL(h.ItemID,0) AS ItemID," &
        "ISNULL(h.ItemName,N'') AS ItemName,ISNULL(h.UnitID,0) AS UnitID," &
        "CONVERT(decimal(18,3),ISNULL(NULLIF(h.UnitKmia,0),1)) AS UnitFactor," &
        "{BASE} AS Ordered,ISNULL(h.Sar,0) AS Sar,ISNULL(h.CurrSar,0) AS CurrSar," &
        "ISNULL(h.StoreID,0) AS StoreID,ISNULL(h.TreeCostID,0) AS TreeCostID," &
        "h.ExpectedDate,ISNULL(i.ItemType,0) AS ItemType," &
        "ISNULL(x.FulPosted,0) AS FulPosted,ISNULL(x.FulPending,0) AS FulPending," &
        "ISNULL(x.BillPosted,0) AS BillPosted,ISNULL(x.BillPending,0) AS BillPending," &
        "ISNULL(x.Downstream,0) AS Downstream,ISNULL(x.ProdPosted,0) AS ProdPosted," &
        "ISNULL(x.ProdPending,0) AS ProdPending,ISNULL(x.UnderAll,0) AS UnderAll " &
        "FROM dbo.TblFatoraHaraka h " &
        "LEFT JOIN dbo.TblItem i ON i.ItemID=h.ItemID " &
        "OUTER APPLY (SELECT " &
        " SUM(CASE WHEN k.LinkKind=1 AND t.Wait=0 THEN k.Qty*t.Sg ELSE 0 END) AS FulPosted," &
        " SUM(CASE WHEN k.LinkKind=1 AND t.Wait=1 THEN k.Qty*t.Sg ELSE 0 END) AS FulPending," &
        " SUM(CASE WHEN k.LinkKind=2 AND t.Wait=0 THEN k.Qty*t.Sg ELSE 0 END) AS BillPosted," &
        " SUM(CASE WHEN k.LinkKind=2 AND t.Wait=1 THEN k.Qty*t.Sg ELSE 0 END) AS BillPending," &
        " SUM(CASE WHEN k.LinkKind=3 AND t.State<>3 THEN k.Qty ELSE 0 END) AS Downstream," &
        " SUM(CASE WHEN k.LinkKind=4 AND t.Est<>1 AND t.Wait=0 THEN k.Qty*t.Sg ELSE 0 END) AS ProdPosted," &
        " SUM(CASE WHEN k.LinkKind=4 AND t.Est<>1 AND t.Wait=1 THEN k.Qty*t.Sg ELSE 0 END) AS ProdPending," &
        " SUM(CASE WHEN k.LinkKind=4 AND t.Est=1 THEN k.Qty*t.Sg ELSE 0 END) AS UnderAll " &
        " FROM dbo.TblDocumentLink k " &
        " CROSS APPLY (SELECT TOP(1) CASE WHEN ISNULL(f.DocumentWait,0)=1 THEN 1 ELSE 0 END AS Wait," &
        "  CASE WHEN s.DocumentType IN (3,4) THEN -1 ELSE 1 END AS Sg," &
        " CONVERT(int,ISNULL(f.OrderState,0)) AS State," &
        " CONVERT(int,ISNULL(f.EstelamType,0)) AS Est " &
        "  FROM dbo.TblFatora f LEFT JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" &
        "   WHERE f.DocumentType=k.TargetDocType AND f.FatoraID=k.TargetFatoraID AND ISNULL(f.Del,0)<>1" &
        " ORDER BY f.IDNumber) t " &
        " WHERE k.SourceLineID=h.IDNumber AND k.SourceDocType=h.DocumentType" &
        " AND k.SourceFatoraID=h.FatoraID AND k.Del=0) x " &
        "WHERE h.DocumentType=@d AND h.FatoraID=@f AND ISNULL(h.ItemID,0)<>0" &
        " AND ISNULL(h.IsEntajRow,0)=0 ORDER BY h.IDNumber"

    ''' <summary>
    ''' تقدّم كل سطر من الأمر: المُنجَز والمُفوتَر والمُنتَج والمطلوب لاحقًا،
    ''' المرحَّل والمعلّق كلٌّ على حدة.
    ''' </summary>
    ''' <param name="connection">اتصال مفتوح.</param>
    ''' <param name="transaction">معاملة جارية أو ‎Nothing.‎</param>
    ''' <param name="orderDocType">نوع الدفتر.</param>
    ''' <param name="orderFatoraId">رقم الأمر.</param>
    Public Shared Function LineProgress(ByVal connection As SqlConnection,
                                        ByVal transaction As SqlTransaction,
                                        ByVal orderDocType As Long,
                                        ByVal orderFatoraId As Long) As List(Of VelratoOrderLineProgress)

        ' Runs the shared connection and transaction check before the settings reads and the query
        ' below.
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)

        Dim result As New List(Of VelratoOrderLineProgress)()
        ' If the workflow schema is not ready, the progress query never runs and an empty list is
        ' returned. Summary then reports zero totals and None states.
        If Not VelratoOrderWorkflowSettings.Read(connection, transaction).SchemaReady Then
            Return result
        End If

        ' Production capping needs both the book type 17 and active work orders. It is applied per
        ' line below, and only to lines of item type 3.
        Dim productionCap As Boolean =
            (VelratoOrderWorkflowSettings.ReadBook(connection, transaction, orderDocType).BookType =
                17) AndAlso
            VelratoOrderWorkflowSettings.WorkOrdersActive(connection, transaction)
        ' ProgressSql holds a {BASE} placeholder for the Ordered column. It is replaced with the
        ' BaseQtySql expression for alias h, so ordered quantities follow that expression's rules.
        Dim sql As String = ProgressSql.Replace("{BASE}", BaseQtySql("h"))

        ' Returns one row per order line that has a non-zero item and is not an IsEntajRow, in
        ' IDNumber order. OUTER APPLY sums the line's live links (Del=0), each joined to the first
        ' non-deleted TblFatora row of its target; a link without such a row drops out. Kinds 1, 2
        ' and 4 split into posted (DocumentWait 0) and pending (1), and kind 4 with EstelamType 1
        ' goes to UnderAll instead. Quantities are negated when the target's sheet type is 3 or 4.
        ' Kind 3 sums unsigned quantities from targets whose OrderState is not 3.
        Dim table As DataTable =
            SilaOrderWorkflowSql.Query(connection, transaction, sql,
                "@d", orderDocType, "@f", orderFatoraId)
        ' The SQL already turns NULLs into 0 or empty text, except ExpectedDate, so the
        ' conversions below see no DBNull in those columns.
        For Each row As DataRow In table.Rows
            Dim item As New VelratoOrderLineProgress With {
                .OrderDocType = orderDocType,
                .OrderFatoraID = orderFatoraId,
                .LineID = SilaOrderWorkflowSql.ToLong(row("LineID")),
                .ItemID = SilaOrderWorkflowSql.ToLong(row("ItemID")),
                .ItemName = Convert.ToString(row("ItemName"), CultureInfo.InvariantCulture),
                .UnitID = SilaOrderWorkflowSql.ToLong(row("UnitID")),
                .UnitFactor = SilaOrderWorkflowSql.ToDec(row("UnitFactor")),
                .Ordered = SilaOrderWorkflowSql.ToDec(row("Ordered")),
                .Sar = SilaOrderWorkflowSql.ToDec(row("Sar")),
                .CurrSar = SilaOrderWorkflowSql.ToDec(row("CurrSar")),
                .StoreID = SilaOrderWorkflowSql.ToLong(row("StoreID")),
                .TreeCostID = SilaOrderWorkflowSql.ToLong(row("TreeCostID")),
                .ItemType = SilaOrderWorkflowSql.ToInt(row("ItemType")),
                .FulfilledPosted = SilaOrderWorkflowSql.ToDec(row("FulPosted")),
                .FulfilledPending = SilaOrderWorkflowSql.ToDec(row("FulPending")),
                .BilledPosted = SilaOrderWorkflowSql.ToDec(row("BillPosted")),
                .BilledPending = SilaOrderWorkflowSql.ToDec(row("BillPending")),
                .ProducedPosted = SilaOrderWorkflowSql.ToDec(row("ProdPosted")),
                .ProducedPending = SilaOrderWorkflowSql.ToDec(row("ProdPending")),
                .UnderProcessAll = SilaOrderWorkflowSql.ToDec(row("UnderAll")),
                .OrderedDownstream = SilaOrderWorkflowSql.ToDec(row("Downstream"))}
            ' Set only on item-type-3 lines of a capped order; on every other line it is false.
            item.ProductionCapped = productionCap AndAlso
                item.ItemType = 3
            ' A NULL ExpectedDate leaves the property at its default; otherwise the time part is
            ' dropped.
            If Not IsDBNull(row("ExpectedDate")) Then
                item.ExpectedDate = Convert.ToDateTime(
                    row("ExpectedDate"), CultureInfo.InvariantCulture).Date
            End If
            result.Add(item)
        Next
        Return result
    End Function

    ''' <summary>
    ''' ملخّص تقدّم الأمر: مجموع الطلب والمُنجَز والمُفوتَر.
    ''' في دفاتر الطلبات يُحسب المُنجَز من الأوامر المنشأة منها.
    ''' </summary>
    ''' <param name="connection">اتصال مفتوح.</param>
    ''' <param name="transaction">معاملة جارية أو ‎Nothing.‎</param>
    ''' <param name="orderDocType">نوع الدفتر.</param>
    ''' <param name="orderFatoraId">رقم الأمر.</param>
    Public Shared Function Summary(ByVal connection As SqlConnection,
                                   ByVal transaction As SqlTransaction,
                                   ByVal orderDocType As Long,
                                   ByVal orderFatoraId As Long) As VelratoOrderProgressSummary

        ' The book's type decides below whether the order is measured as a predecessor (request)
        ' or as an order.
        Dim book As SilaOrderWorkflowBook =
            VelratoOrderWorkflowSettings.ReadBook(connection, transaction, orderDocType)
        Dim result As New VelratoOrderProgressSummary With {
            .OrderDocType = orderDocType,
            .OrderFatoraID = orderFatoraId,
            .BookType = book.BookType}
        result.Lines = LineProgress(connection, transaction, orderDocType, orderFatoraId)

        ' Ordered is never negative, so this keeps only lines with a positive quantity.
        ' Zero-quantity lines count in neither the totals nor the states, so they cannot hold an
        ' order back from Complete.
        Dim activeLines As List(Of VelratoOrderLineProgress) =
            result.Lines.Where(Function(item As VelratoOrderLineProgress) item.Ordered > 0D).ToList()
        result.Ordered = activeLines.Sum(Function(item As VelratoOrderLineProgress) item.Ordered)

        ' A predecessor book measures fulfilment by OrderedDownstream, the link kind 3 sum. It
        ' tracks no billing, so Billed keeps its default and BillState is None.
        If VelratoOrderWorkflowChain.IsPredecessorType(book.BookType) Then
            result.Fulfilled = activeLines.Sum(
                Function(item As VelratoOrderLineProgress)
                    ' Each line adds a value clamped to the range 0 to Ordered, so an overshoot on
                    ' one line cannot hide a shortfall on another, and a net negative counts as
                    ' zero. Example: ordered 10 and 5 with measures 12 and -2 give 10 + 0 = 10.
                    Return Math.Min(item.Ordered,
                                    Math.Max(0D, item.OrderedDownstream))
                End Function)
            result.FulfilState = StateOf(activeLines,
                Function(item As VelratoOrderLineProgress)
                    Return item.OrderedDownstream
                End Function)
            result.BillState = SilaOrderProgressState.None
        Else
            ' Only posted quantities count toward Fulfilled, Billed and both states; pending
            ' linked documents are left out.
            result.Fulfilled = activeLines.Sum(
                Function(item As VelratoOrderLineProgress)
                    Return Math.Min(item.Ordered,
                                    Math.Max(0D, item.FulfilledPosted))
                End Function)
            result.Billed = activeLines.Sum(
                Function(item As VelratoOrderLineProgress)
                    Return Math.Min(item.Ordered,
                                    Math.Max(0D, item.BilledPosted))
                End Function)
            result.FulfilState = StateOf(activeLines,
                Function(item As VelratoOrderLineProgress)
                    Return item.FulfilledPosted
                End Function)
            result.BillState = StateOf(activeLines,
                Function(item As VelratoOrderLineProgress)
                    Return item.BilledPosted
                End Function)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns None when there are no lines or no line has a positive measure. Returns Complete
    ''' when every line's measure reaches its Ordered, and Partial otherwise. The measure is
    ''' compared unclamped, so an overshoot still marks that line done. Example: ordered 10 and 5
    ''' with measures 10 and 0 give Partial, measures 12 and 5 give Complete, and 0 and 0 give None.
    ''' </summary>
    Friend Shared Function StateOf(ByVal lines As List(Of VelratoOrderLineProgress),
                                   ByVal measure As Func(Of VelratoOrderLineProgress,
                                                            Decimal)) As SilaOrderProgressState
        If lines.Count = 0 OrElse
           Not lines.Any(
               Function(item As VelratoOrderLineProgress) measure(item) > 0D) Then
            Return SilaOrderProgressState.None
        End If
        If lines.All(
            Function(item As VelratoOrderLineProgress)
                Return measure(item) >= item.Ordered
            End Function) Then
            Return SilaOrderProgressState.Complete
        End If
        Return SilaOrderProgressState.Partial
    End Function

    ''' <summary>
    ''' يتحقق إن كان من الممكن إنشاء مستند مرتبط من الأمر: دورة مفعّلة،
    ''' الأمر غير معلّق وغير مغلق/ملغى، ولغير الطلبات يكون الأمر
    ''' مؤكَّدًا. نصّ الرفض أو فارغ.
    ''' </summary>
    ''' <param name="connection">اتصال مفتوح.</param>
    ''' <param name="transaction">معاملة جارية أو ‎Nothing.‎</param>
    ''' <param name="orderDocType">نوع الدفتر.</param>
    ''' <param name="orderFatoraId">رقم الأمر.</param>
    ''' <param name="targetKind">نوع الرابط المطلوب.</param>
    Public Shared Function CanCreateFrom(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction,
                                         ByVal orderDocType As Long,
                                         ByVal orderFatoraId As Long,
                                         ByVal targetKind As SilaDocumentLinkKind) As String
        ' The checks run in a fixed order and the first failure's text is returned. An empty
        ' string means the link may be created, and callers compare against String.Empty.
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        If Not VelratoOrderWorkflowSettings.IsActiveFor(
            connection, transaction, orderDocType) Then
            Return "دورة الأوامر غير مفعّلة لهذا الدفتر."
        End If
        Dim book As SilaOrderWorkflowBook =
            VelratoOrderWorkflowSettings.ReadBook(connection, transaction, orderDocType)
        ' OrderFromRequest needs a predecessor book as the source; every other link kind needs an
        ' order book.
        If targetKind = SilaDocumentLinkKind.OrderFromRequest Then
            If Not VelratoOrderWorkflowChain.IsPredecessorType(book.BookType) Then
                Return "هذا المستند ليس طلبًا تُنشأ منه أوامر."
            End If
        ElseIf Not VelratoOrderWorkflowChain.IsOrderType(book.BookType) Then
            Return "هذا المستند ليس أمر شراء أو بيع."
        End If

        ' Reads the order header's first non-deleted row by IDNumber. A pending document is
        ' refused before Closed and Cancelled are checked.
        Dim table As DataTable =
            SilaOrderWorkflowSql.Query(connection, transaction,
                "SELECT TOP(1) ISNULL(DocumentWait,0) AS DocumentWait," &
                "CONVERT(int,ISNULL(OrderState,0)) AS OrderState" &
                " FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f" &
                " AND ISNULL(Del,0)<>1 ORDER BY IDNumber",
                "@d", orderDocType, "@f", orderFatoraId)
        ' No live header row means the order was never saved or has been deleted.
        If table.Rows.Count = 0 Then
            Return "المستند غير موجود أو محذوف."
        End If
        Dim state As Integer =
            SilaOrderWorkflowSql.ToInt(table.Rows(0)("OrderState"))
        If SilaOrderWorkflowSql.ToInt(
            table.Rows(0)("DocumentWait")) = 1 Then
            Return "المستند معلّق؛ احفظه نهائيًا أولًا."
        End If
        If state = SilaOrderState.Closed Then
            Return "الأمر مغلق."
        End If
        If state = SilaOrderState.Cancelled Then
            Return "الأمر ملغى."
        End If
        ' Every target except OrderFromRequest needs a confirmed order. OrderFromRequest accepts
        ' any state other than Closed or Cancelled.
        If targetKind <> SilaDocumentLinkKind.OrderFromRequest AndAlso
           state <> SilaOrderState.Confirmed Then
            Return "الأمر لم يُؤكَّد بعد."
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' أسطر الأمر ذات الكمية المتبقية لنوع الرابط المطلوب، بالوحدة
    ''' الأساسية وبوحدة السطر.
    ''' </summary>
    ''' <param name="connection">اتصال مفتوح.</param>
    ''' <param name="transaction">معاملة جارية أو ‎Nothing.‎</param>
    ''' <param name="orderDocType">نوع الدفتر.</param>
    ''' <param name="orderFatoraId">رقم الأمر.</param>
    ''' <param name="targetKind">نوع الرابط.</param>
    ''' <param name="basis">أساس الفوترة.</param>
    Public Shared Function RemainingLinesForTarget(ByVal connection As SqlConnection,
                                                   ByVal transaction As SqlTransaction,
                                                   ByVal orderDocType As Long,
                                                   ByVal orderFatoraId As Long,
                                                   ByVal targetKind As SilaDocumentLinkKind,
                                                   Optional ByVal basis As SilaOrderBillBasis =
                                                       SilaOrderBillBasis.Auto) _
                                                   As List(Of VelratoOrderRemainingLine)
        ' Any refusal from CanCreateFrom gives an empty list, which callers cannot tell apart from
        ' an order with nothing left.
        Dim result As New List(Of VelratoOrderRemainingLine)()
        If Not CanCreateFrom(
            connection, transaction, orderDocType, orderFatoraId, targetKind) _
                   = String.Empty Then
            Return result
        End If
        ' The billing policy is read once per call and passed, with the requested basis, to each
        ' line's RemainingToBill.
        Dim policy As VelratoOrderBillingPolicy =
            VelratoOrderWorkflowSettings.BillingPolicy(
                connection, transaction, orderDocType)
        For Each line As VelratoOrderLineProgress In LineProgress(
            connection, transaction, orderDocType, orderFatoraId)
            Dim remaining As Decimal
            ' Fulfil, Bill and Produce each use their own remaining measure. Every other kind,
            ' OrderFromRequest included, uses RemainingToOrder.
            Select Case targetKind
                Case SilaDocumentLinkKind.Fulfil
                    remaining = line.RemainingToFulfil
                Case SilaDocumentLinkKind.Bill
                    remaining = line.RemainingToBill(policy, basis)
                Case SilaDocumentLinkKind.Produce
                    remaining = line.RemainingToProduce
                Case Else
                    remaining = line.RemainingToOrder
            End Select
            ' Lines with zero or negative remaining are left out. Kept lines carry the base
            ' quantity and its InLineUnit conversion to the line's own unit.
            If remaining > 0D Then
                result.Add(New VelratoOrderRemainingLine With {
                    .Line = line,
                    .RemainingBase = remaining,
                    .RemainingInLineUnit = line.InLineUnit(remaining)})
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' أسطر الأمر لفاتورة الإضافات: كل سطر ذو كمية أمر موجبة بكامل كميته.
    ''' </summary>
    Public Shared Function OrderedLinesForExtra(ByVal connection As SqlConnection,
                                                ByVal transaction As SqlTransaction,
                                                ByVal orderDocType As Long,
                                                ByVal orderFatoraId As Long) _
                                                As List(Of VelratoOrderRemainingLine)
        Dim result As New List(Of VelratoOrderRemainingLine)()
        ' Gated with the Fulfil kind, so the order must be confirmed, live, not pending, not
        ' closed and not cancelled.
        If Not CanCreateFrom(connection, transaction, orderDocType, orderFatoraId,
                             SilaDocumentLinkKind.Fulfil) = String.Empty Then
            Return result
        End If
        For Each line As VelratoOrderLineProgress In LineProgress(
            connection, transaction, orderDocType, orderFatoraId)
            ' Each positive line is offered at its full ordered quantity, whatever has already
            ' been fulfilled or billed.
            If line.Ordered > 0D Then
                result.Add(New VelratoOrderRemainingLine With {
                    .Line = line,
                    .RemainingBase = line.Ordered,
                    .RemainingInLineUnit = line.InLineUnit(line.Ordered)})
            End If
        Next
        Return result
    End Function
End Class

''' <summary>نتيجة أمر على حالة الأمر.</summary>
Public NotInheritable Class SilaOrderStateResult

    Public Property Outcome() As SilaOrderCommandOutcome
    Public Property FulfilState() As SilaOrderProgressState
    Public Property BillState() As SilaOrderProgressState
    Public Property OrderState() As SilaOrderState
    ''' <summary>
    ''' Message starts as empty text rather than Nothing, so callers can read it without a null
    ''' check.
    ''' </summary>
    Public Property Message() As String = String.Empty
End Class
