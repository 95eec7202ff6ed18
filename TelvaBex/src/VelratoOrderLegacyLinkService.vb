' Plans and writes links from order lines to documents that point at an order through
' FatoraGarmetraDocumentType and FatoraGarmetraPayShraID but are not yet the target of any
' TblDocumentLink row, and creates work orders for qualifying orders that have none. BuildPlan
' reads those documents and the matching order lines in one round trip. It groups both by order
' and item, then spreads each document line's Kmia across the order lines in memory through
' FillForward and FillReturnsBackward. Preview turns the plan into a DataTable without writing.
' Apply needs a transaction: it takes an application lock, locks the affected orders, rebuilds the
' plan, then inserts links and creates work orders.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
'''     ربط المستندات القديمة بأوامر البيع أثرًا رجعيًا: يربط كل مستند غير مربوط بأسطر أمر بيعه،
'''     ثم ينشئ أوامر العمل الناقصة. كل سطر مستند يُستوعَب بأول سطر أمر له كمية متبقية فيه
'''     ثم ينتقل للسطر التالي.
''' </summary>
Public NotInheritable Class VelratoOrderLegacyLinkService

    ''' <summary>
    ''' Resource name for the sys.sp_getapplock call in Apply, so two Apply runs on the same
    ''' database queue behind each other instead of planning the same links twice.
    ''' </summary>
    Public Const LockResource As String = "Velrato:OrderLegacyLink"
    ''' <summary>
    ''' Written into the Origin column of every link row that Apply inserts.
    ''' </summary>
    Public Const LegacyOrigin As Byte = 1

    ''' <summary>
    ''' Both fragments expect the document line table to be aliased y, as it is in BuildPlan's first
    ''' query.
    ''' </summary>
    Friend Const LegacyLineFilterSql As String = "ISNULL(y.ItemID,0)<>0 AND ISNULL(y.Kmia,0)>0"
    Friend Const LegacyLineQtySql As String = "CONVERT(decimal(18,3),y.Kmia)"

    ''' <summary>
    ''' All members are Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The three text arguments are spliced into the SQL as identifiers, so callers pass table or
    ''' CTE and column names, never values. Est is NULL when EstelamType does not exist. With
    ''' hasLinks, a document is dropped once any TblDocumentLink row targets it, whatever that row's
    ''' Del value. Rows whose Del or DocumentWait is NULL also fail the &lt;&gt; comparisons.
    ''' </summary>
    Friend Shared Function LegacyDocumentsSql(orderSource As String, orderSheetColumn As String,
        orderIdColumn As String, hasLinks As Boolean, hasEstelamType As Boolean) As String
        Return "SELECT z.DocumentType,z.FatoraID,z.DocumentDate,ISNULL(CONVERT(nvarchar(50),z.DocumentNo),N'')" &
            " AS DocumentNo,ISNULL(zs.SheetName,N'') AS SheetName,o." & orderSheetColumn &
            " AS OrderSheetID,o." & orderIdColumn & " AS OrderFatoraID,CONVERT(int,zs.DocumentType) AS BookType," &
            If(hasEstelamType, "CONVERT(int,z.EstelamType)", "CONVERT(int,NULL)") & " AS Est" &
            " FROM dbo.TblFatora z JOIN dbo.TblSheet zs ON zs.SheetID=z.DocumentType" &
            " JOIN " & orderSource & " o ON o." & orderSheetColumn & "=z.FatoraGarmetraDocumentType AND o." & orderIdColumn &
            "=z.FatoraGarmetraPayShraID WHERE z.Del<>1 AND z.DocumentWait<>1" &
            " AND zs.DocumentType IN (1,3,15,16)" &
            If(hasLinks, " AND NOT EXISTS(SELECT 1 FROM dbo.TblDocumentLink lk" &
                " WHERE lk.TargetDocType=z.DocumentType AND lk.TargetFatoraID=z.FatoraID)", "")
    End Function

    ''' <summary>
    ''' Returns True only when TblDocumentLink has an Origin column and no check constraint mentions
    ''' LinkKind without the digit 4. Apply refuses to run otherwise, and BuildPlan returns an empty
    ''' plan, so Preview is empty too.
    ''' </summary>
    Public Shared Function Ready(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        Return SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT CASE" &
            " WHEN OBJECT_ID(N'dbo.TblDocumentLink',N'U') IS NULL OR COL_LENGTH(N'dbo.TblDocumentLink',N'Origin') IS NULL THEN 0" &
            " WHEN EXISTS(SELECT 1 FROM sys.check_constraints" &
            " WHERE parent_object_id=OBJECT_ID(N'dbo.TblDocumentLink')" &
            " AND definition LIKE N'%LinkKind%' AND definition NOT LIKE N'%4%') THEN 0" &
            " ELSE 1 END")) = 1
    End Function

    ''' <summary>معاينة كاملة بلا كتابة: الروابط + أوامر العمل المتوقَّع إنشاؤها.</summary>
    Public Shared Function Preview(connection As SqlConnection, transaction As SqlTransaction) As DataTable
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        ' Link rows come first and work-order rows after them. Each Rows.Add call must list its
        ' values in the exact column order EmptyPreview defines.
        Dim table = EmptyPreview()
        Dim plan = BuildPlan(connection, transaction)
        For Each link As PlannedLink In plan.Links
            table.Rows.Add(
                link.OrderSheetID, link.OrderFatoraID, OrderCaption(link.OrderNo, link.OrderFatoraID),
                link.OrderSheetName, link.TargetDocType, link.TargetFatoraID, OrderCaption(link.TargetDocNo, link.TargetFatoraID),
                link.TargetSheetName, link.TypeCaption, link.ItemID, link.ItemName,
                link.SourceLineID, link.TargetLineID, CInt(link.Kind), link.Qty, KindCaption(link.Kind) &
                ": سطر الأمر " & link.SourceLineID.ToString(CultureInfo.InvariantCulture) & " ← سطر المستند " &
                link.TargetLineID.ToString(CultureInfo.InvariantCulture))
        Next
        For Each order As PlannedWorkOrder In plan.WorkOrders
            ' Work-order rows have no target document, item or line, so those columns get zero or
            ' empty placeholders.
            table.Rows.Add(
                order.OrderSheetID, order.OrderFatoraID, OrderCaption(order.OrderNo, order.OrderFatoraID),
                order.OrderSheetName, 0L, 0L, String.Empty, String.Empty, "أمر عمل جديد", 0L, String.Empty,
                0L, 0L, 0, 0D, "يُنشأ أمر عمل واحد مرتبط بأمر البيع")
        Next
        Return table
    End Function

    ''' <summary>
    ''' Convenience overload that runs the preview on its own connection without a transaction. The
    ''' connection is closed when the Using block ends.
    ''' </summary>
    Public Shared Function Preview(connectionString As String) As DataTable
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return Preview(connection, Nothing)
        End Using
    End Function

    Public Shared Function Apply(connection As SqlConnection, transaction As SqlTransaction, actor As Long) _
        As VelratoOrderLegacyLinkResult
        ' A transaction is required because the application lock below is owned by the
        ' transaction. It is released only when that transaction commits or rolls back.
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        If Not Ready(connection, transaction) Then _
            Throw New InvalidOperationException("حدّث قاعدة بيانات الشركة أولًا؛ ربط مستندات الأوامر القديمة يحتاج آخر تحديث للبرنامج.")
        ' Waits up to 30000 ms for the exclusive lock. A negative return code raises error 51135,
        ' which aborts Apply before anything is written.
        SilaOrderWorkflowSql.Execute(connection, transaction,
            "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive'," &
            "@LockOwner='Transaction',@LockTimeout=30000; IF @r<0 THROW 51135,'ORDER_LEGACY_LINK_BUSY',1;",
            "@res", LockResource)

        Dim result As New VelratoOrderLegacyLinkResult()
        ' The first plan only identifies which orders will be touched. The orders are passed to
        ' LockDocument in the DocType, then FatoraID order that OrdersOf returns. The plan is then
        ' rebuilt so the writes use rows read after those calls.
        Dim plan = BuildPlan(connection, transaction)
        Dim orders = OrdersOf(plan)
        For Each orderKey In orders
            SilaOrderWorkflowSql.LockDocument(connection, transaction, orderKey.DocType, orderKey.FatoraID)
        Next
        If orders.Count > 0 Then plan = BuildPlan(connection, transaction)
        ' Holds "sheet:fatora" keys, so an order counts once in OrdersTouched whether it got
        ' links, a work order or both. An order is counted even when every one of its links was
        ' skipped by the NOT EXISTS filter.
        Dim touched As New HashSet(Of String)(StringComparer.Ordinal)

        ' Batches of 200 links use 8 parameters each plus @u, which makes 1,601 parameters per
        ' statement and stays under SQL Server's limit of 2,100.
        For chunk = 0 To plan.Links.Count - 1 Step 200
            Dim rows = plan.Links.Skip(chunk).Take(200).ToList()
            Dim values As New List(Of String)()
            Dim args As New List(Of Object) From {"@u", actor}
            For index = 0 To rows.Count - 1
                ' Parameter suffixes restart at 0 in every batch, giving @sd0..@sd199 and so on.
                ' They only need to be unique within one statement.
                Dim name = index.ToString(CultureInfo.InvariantCulture)
                values.Add("(@sd" & name & ",@sf" & name & ",@sl" & name & ",@td" & name & ",@tf" & name &
                    ",@tl" & name & ",@q" & name & ",@k" & name & ")")
                args.AddRange(New Object() {"@sd" & name, rows(index).OrderSheetID, "@sf" & name, rows(index).OrderFatoraID,
                    "@sl" & name, rows(index).SourceLineID, "@td" & name, rows(index).TargetDocType,
                    "@tf" & name, rows(index).TargetFatoraID, "@tl" & name, rows(index).TargetLineID,
                    "@q" & name, Decimal.Round(rows(index).Qty, 3), "@k" & name, CByte(rows(index).Kind)})
            Next
            ' The NOT EXISTS filter skips a row when a non-deleted link with the same source line,
            ' target line and LinkKind already exists, so rerunning Apply does not duplicate
            ' links. LinksWritten adds up the counts that Execute returns.
            result.LinksWritten += SilaOrderWorkflowSql.Execute(connection, transaction,
                "INSERT dbo.TblDocumentLink(SourceDocType,SourceFatoraID,SourceLineID,TargetDocType," &
                "TargetFatoraID,TargetLineID,Qty,LinkKind,Origin,SaveUser,SaveDate,SaveTime,Del)" &
                " SELECT v.sd,v.sf,v.sl,v.td,v.tf,v.tl,CONVERT(decimal(18,3),v.q),CONVERT(tinyint,v.k)," &
                "CONVERT(tinyint," & LegacyOrigin.ToString(CultureInfo.InvariantCulture) & "),@u,CONVERT(date,SYSDATETIME())," &
                "CONVERT(time(7),SYSDATETIME()),0" &
                " FROM (VALUES " & String.Join(",", values.ToArray()) & ") v(sd,sf,sl,td,tf,tl,q,k)" &
                " WHERE NOT EXISTS(SELECT 1 FROM dbo.TblDocumentLink x WHERE x.SourceLineID=v.sl" &
                " AND x.TargetLineID=v.tl AND x.LinkKind=v.k AND x.Del=0)",
                args.ToArray())
            For Each link In rows
                touched.Add(link.OrderSheetID.ToString(CultureInfo.InvariantCulture) & ":" &
                    link.OrderFatoraID.ToString(CultureInfo.InvariantCulture))
            Next
        Next

        ' FindForOrder is checked again here because a work order may exist by now even though the
        ' plan listed the order. Only a positive id from EnsureForOrder counts as created and gets
        ' a history entry.
        For Each order In plan.WorkOrders
            If SilaOrderWorkOrderService.FindForOrder(connection, transaction,
                order.OrderSheetID, order.OrderFatoraID) > 0 Then Continue For
            Dim workOrderId = SilaOrderWorkOrderService.EnsureForOrder(connection, transaction,
                order.OrderSheetID, order.OrderFatoraID, actor)
            If workOrderId > 0 Then
                result.WorkOrdersCreated += 1
                touched.Add(order.OrderSheetID.ToString(CultureInfo.InvariantCulture) & ":" &
                    order.OrderFatoraID.ToString(CultureInfo.InvariantCulture))
                VelratoOrderDocumentFactory.WriteHistory(connection, transaction, order.OrderSheetID,
                    order.OrderFatoraID, actor, "إنشاء أمر عمل",
                    "إنشاء أمر عمل مرتبط بأمر البيع رقم: [ " & workOrderId.ToString(CultureInfo.InvariantCulture) &
                    " ] (ربط مستندات الأوامر القديمة)")
            End If
        Next

        result.OrdersTouched = touched.Count
        Return result
    End Function

#Region "المخطط"

    ''' <summary>
    ''' One planned allocation: Qty of the document line TargetLineID, assigned to the order line
    ''' SourceLineID. It also carries the captions shown by Preview.
    ''' </summary>
    Friend NotInheritable Class PlannedLink
        Public OrderSheetID As Long
        Public OrderFatoraID As Long
        Public OrderNo As String = String.Empty
        Public OrderSheetName As String = String.Empty
        Public SourceLineID As Long
        Public TargetDocType As Long
        Public TargetFatoraID As Long
        Public TargetDocNo As String = String.Empty
        Public TargetSheetName As String = String.Empty
        Public TargetLineID As Long
        Public ItemID As Long
        Public ItemName As String = String.Empty
        Public Qty As Decimal
        Public Kind As SilaDocumentLinkKind
        Public TypeCaption As String = String.Empty
    End Class

    Friend NotInheritable Class PlannedWorkOrder
        Public OrderSheetID As Long
        Public OrderFatoraID As Long
        Public OrderNo As String = String.Empty
        Public OrderSheetName As String = String.Empty
    End Class

    ''' <summary>
    ''' The list references are ReadOnly, but their contents are filled by BuildPlan and
    ''' AddWorkOrderCandidates.
    ''' </summary>
    Friend NotInheritable Class LegacyPlan
        Public ReadOnly Links As New List(Of PlannedLink)()
        Public ReadOnly WorkOrders As New List(Of PlannedWorkOrder)()
    End Class

    ''' <summary>
    ''' An order line's capacity for one item. Qty is clamped to zero or more when it is loaded.
    ''' </summary>
    Private NotInheritable Class OrderLine
        Public LineID As Long
        Public Qty As Decimal
    End Class

    ''' <summary>
    '''     يحسب الخطة كاملة بلا كتابة: يقرأ مستندات الأوامر غير المربوطة وأسطر أوامرها،
    '''     ثم يوزِّعها على أسطر كل أمر في الذاكرة.
    ''' </summary>
    Friend Shared Function BuildPlan(connection As SqlConnection, transaction As SqlTransaction) As LegacyPlan
        Dim plan As New LegacyPlan()
        ' hasEstelam decides whether Est is read from EstelamType or forced to NULL. Reading a
        ' missing column would fail the whole query.
        If Not Ready(connection, transaction) Then Return plan
        Dim hasEstelam As Boolean =
            SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
                "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'EstelamType') IS NULL THEN 0 ELSE 1 END")) = 1
        ' A CTE covers only the statement that follows it, so the same cte text is placed in front
        ' of both SELECTs in the batch.
        Dim cte As String =
            "WITH ord AS (SELECT f.DocumentType AS SheetID,f.FatoraID,ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo," &
            "ISNULL(s.SheetName,N'') AS SheetName FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" &
            " AND s.DocumentType=17 AND ISNULL(s.Del,0)<>1 WHERE ISNULL(f.Del,0)<>1)," &
            " legdoc AS (" & LegacyDocumentsSql("ord", "SheetID", "FatoraID", True, hasEstelam) & ") "
        ' The ORDER BY puts each order-and-item group in DocumentDate order, then document and
        ' line order. FillForward relies on this sequence, and LINQ GroupBy keeps the source order
        ' inside each group.
        Dim sql As String =
            cte & "SELECT d.OrderSheetID,d.OrderFatoraID,o.DocumentNo AS OrderNo,o.SheetName AS OrderSheetName," &
            "d.DocumentType AS TargetDocType,d.FatoraID AS TargetFatoraID,d.DocumentNo AS TargetDocNo," &
            "d.SheetName AS TargetSheetName,d.BookType,ISNULL(d.Est,-1) AS Est,y.IDNumber AS TargetLineID," &
            "y.ItemID,ISNULL(y.ItemName,N'') AS ItemName,CONVERT(decimal(18,3),y.Kmia) AS Qty" &
            " FROM legdoc d JOIN ord o ON o.SheetID=d.OrderSheetID AND o.FatoraID=d.OrderFatoraID" &
            " JOIN dbo.TblFatoraHaraka y ON y.DocumentType=d.DocumentType AND y.FatoraID=d.FatoraID" &
            " WHERE " & LegacyLineFilterSql &
            " ORDER BY d.OrderSheetID,d.OrderFatoraID,y.ItemID,d.DocumentDate,d.DocumentType,d.FatoraID,y.IDNumber; " &
            cte & "SELECT h.DocumentType AS OrderSheetID,h.FatoraID AS OrderFatoraID,h.IDNumber AS LineID," &
            "ISNULL(h.ItemID,0) AS ItemID," & SilaOrderFulfilmentService.BaseQtySql("h") & " AS Qty FROM dbo.TblFatoraHaraka h" &
            " WHERE ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0 AND EXISTS(SELECT 1 FROM legdoc d" &
            " WHERE d.OrderSheetID=h.DocumentType AND d.OrderFatoraID=h.FatoraID)" &
            " ORDER BY h.DocumentType,h.FatoraID,h.ItemID,h.IDNumber;"
        ' adapter.Fill puts the two result sets into Tables(0) and Tables(1) in batch order.
        Dim ds As New DataSet() With {.Locale = CultureInfo.InvariantCulture}
        Using command = SilaOrderWorkflowSql.NewCommand(connection, transaction, sql)
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(ds)
            End Using
        End Using
        Dim links = ds.Tables(0)
        Dim orderLines = ds.Tables(1)

        ' Keyed by GroupKey(order sheet, order fatora, item). A document line can only be
        ' allocated to order lines of the same ItemID on the same order.
        Dim byOrder As New Dictionary(Of String, List(Of OrderLine))(StringComparer.Ordinal)
        For Each row As DataRow In orderLines.Rows
            Dim key = GroupKey(SilaOrderWorkflowSql.ToLong(row("OrderSheetID")), SilaOrderWorkflowSql.ToLong(row("OrderFatoraID")),
                SilaOrderWorkflowSql.ToLong(row("ItemID")))
            Dim list As List(Of OrderLine) = Nothing
            If Not byOrder.TryGetValue(key, list) Then
                list = New List(Of OrderLine)()
                byOrder(key) = list
            End If
            list.Add(New OrderLine() With {
                .LineID = SilaOrderWorkflowSql.ToLong(row("LineID")),
                .Qty = Math.Max(0D, SilaOrderWorkflowSql.ToDec(row("Qty")))})
        Next

        For Each itemGroup In links.Rows.Cast(Of DataRow)().GroupBy(Function(row) GroupKey(SilaOrderWorkflowSql.ToLong(row("OrderSheetID")),
            SilaOrderWorkflowSql.ToLong(row("OrderFatoraID")), SilaOrderWorkflowSql.ToLong(row("ItemID"))))
            Dim lines As List(Of OrderLine) = Nothing
            ' A document item with no matching order line for that item gets no links.
            If Not byOrder.TryGetValue(itemGroup.Key, lines) OrElse lines.Count = 0 Then Continue For
            ' BookType 16 rows are split by Est. Rows with Est -1, which happens when EstelamType
            ' is missing, or any other value fall into neither list and get no link.
            Dim estelamVoucher = itemGroup.Where(Function(row) SilaOrderWorkflowSql.ToInt(row("BookType")) = 16 AndAlso
                SilaOrderWorkflowSql.ToInt(row("Est")) = 0).ToList()
            Dim deliveryVoucher = itemGroup.Where(Function(row) SilaOrderWorkflowSql.ToInt(row("BookType")) = 16 AndAlso
                SilaOrderWorkflowSql.ToInt(row("Est")) = 1).ToList()
            Dim deliveryNote = itemGroup.Where(Function(row) SilaOrderWorkflowSql.ToInt(row("BookType")) = 15).ToList()
            Dim salesInvoice = itemGroup.Where(Function(row) SilaOrderWorkflowSql.ToInt(row("BookType")) = 1).ToList()
            Dim salesReturn = itemGroup.Where(Function(row) SilaOrderWorkflowSql.ToInt(row("BookType")) = 3).ToList()
            ' Every FillForward call starts a fresh allocation array. Each kind is therefore
            ' measured against the full order-line quantities, independently of the other kinds.
            FillForward(lines, estelamVoucher, SilaDocumentLinkKind.Produce, "استلام إنتاج", plan.Links, Nothing)
            FillForward(lines, deliveryVoucher, SilaDocumentLinkKind.Produce, "استلام تحت التشغيل", plan.Links, Nothing)
            FillForward(lines, deliveryNote, SilaDocumentLinkKind.Fulfil, "إذن تسليم", plan.Links, Nothing)
            ' Receives the per-line totals from the salesInvoice allocation. When salesInvoice is
            ' empty, FillForward returns early and billed stays all zero, so salesReturn rows get
            ' no links.
            Dim billed(lines.Count - 1) As Decimal
            FillForward(lines, salesInvoice, SilaDocumentLinkKind.Bill, "فاتورة مبيعات", plan.Links, billed)
            FillReturnsBackward(lines, salesReturn, billed, plan.Links)
        Next

        AddWorkOrderCandidates(connection, transaction, plan)
        Return plan
    End Function

    ''' <summary>استيعاب أمامي بالترتيب الزمني: يملأ السطر الحالي، والمستند الواحد قد يتوزع لعدة أسطر.</summary>
    Private Shared Sub FillForward(lines As List(Of OrderLine), targets As List(Of DataRow), kind As SilaDocumentLinkKind,
        caption As String, output As List(Of PlannedLink), allocatedOut As Decimal())
        ' The cursor index carries over from one target to the next, so later documents continue
        ' where earlier ones stopped. Example with lines L1=5 and L2=3, and documents A=4 then
        ' B=6: A puts 4 on L1. B puts 1 on L1, which fills it, and then 5 on L2.
        If targets.Count = 0 Then Return
        Dim allocated(lines.Count - 1) As Decimal
        Dim index As Integer = 0
        For Each target In targets
            Dim left As Decimal = SilaOrderWorkflowSql.ToDec(target("Qty"))
            Do While left > 0D AndAlso index < lines.Count
                Dim last As Boolean = index = lines.Count - 1
                ' آخر أسطر الأمر يستوعب كامل المتبقي احتياطًا.
                Dim room = If(last, left, lines(index).Qty - allocated(index))
                ' Lines that are already full, or have Qty 0, are skipped. The last line is never
                ' skipped, because its room equals what is left.
                If room <= 0D Then
                    index += 1
                    Continue Do
                End If
                Dim put As Decimal = Math.Min(left, room)
                output.Add(NewLink(target, lines(index).LineID, put, kind, caption))
                allocated(index) += put
                left -= put
                ' The cursor stays on the last line, so any later target also piles onto it.
                If Not last AndAlso allocated(index) >= lines(index).Qty Then index += 1
            Loop
        Next
        If allocatedOut IsNot Nothing Then
            For i = 0 To lines.Count - 1
                allocatedOut(i) = allocated(i)
            Next
        End If
    End Sub

    ''' <summary>
    '''     مردود المبيعات: يُسند على الكميات المفوترة من أسطر الأمر بالترتيب العكسي.
    ''' </summary>
    Private Shared Sub FillReturnsBackward(lines As List(Of OrderLine), returns As List(Of DataRow),
        billed As Decimal(), output As List(Of PlannedLink))
        If returns.Count = 0 Then Return
        Dim allocated(lines.Count - 1) As Decimal
        For Each target In returns
            Dim left As Decimal = SilaOrderWorkflowSql.ToDec(target("Qty"))
            For index = lines.Count - 1 To 0 Step -1
                If left <= 0D Then Exit For
                Dim room = billed(index) - allocated(index)
                If room <= 0D Then Continue For
                Dim put As Decimal = Math.Min(left, room)
                output.Add(NewLink(target, lines(index).LineID, put, SilaDocumentLinkKind.Bill, "مردود مبيعات"))
                allocated(index) += put
                left -= put
            Next
        Next
    End Sub

    ''' <summary>
    ''' Candidates are any orders meeting these conditions, whether or not they had unlinked
    ''' documents. An order qualifies when it has a non-IsEntajRow line whose item's ItemType trims
    ''' to '3' and has no non-deleted TblGarmetraAmal row. The FatoraType and FatoraID match is used
    ''' only when both columns exist.
    ''' </summary>
    Private Shared Sub AddWorkOrderCandidates(connection As SqlConnection, transaction As SqlTransaction,
        plan As LegacyPlan)
        If Not VelratoOrderWorkflowSettings.WorkOrdersActive(connection, transaction) OrElse
            Not SilaOrderWorkOrderService.LinkColumnsReady(connection, transaction) Then Return
        Dim hasTypedLink As Boolean =
            SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
                "SELECT CASE WHEN COL_LENGTH(N'dbo.TblGarmetraAmal',N'FatoraType') IS NULL" &
                " OR COL_LENGTH(N'dbo.TblGarmetraAmal',N'FatoraID') IS NULL THEN 0 ELSE 1 END")) = 1
        Dim dt = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT f.DocumentType AS OrderSheetID,f.FatoraID AS OrderFatoraID," &
            "ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS OrderNo," &
            "ISNULL(s.SheetName,N'') AS OrderSheetName" &
            " FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType AND s.DocumentType=17" &
            " AND ISNULL(s.Del,0)<>1 AND ISNULL(s.OrderWorkflow,0)=1" &
            " WHERE ISNULL(f.Del,0)<>1 AND CONVERT(int,ISNULL(f.OrderState,0))=1" &
            " AND EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID" &
            " WHERE h.DocumentType=f.DocumentType AND h.FatoraID=f.FatoraID AND ISNULL(h.IsEntajRow,0)=0" &
            " AND LTRIM(RTRIM(CONVERT(nvarchar(20),i.ItemType)))=N'3')" &
            " AND NOT EXISTS(SELECT 1 FROM dbo.TblGarmetraAmal a WHERE ISNULL(a.Del,0)<>1" &
            " AND ((a.OrderSheetID=f.DocumentType AND a.OrderFatoraID=f.FatoraID)" &
            If(hasTypedLink, " OR (a.FatoraType=f.DocumentType AND a.FatoraID=f.FatoraID)", "") & "))" &
            " ORDER BY f.DocumentType,f.FatoraID")
        For Each row As DataRow In dt.Rows
            plan.WorkOrders.Add(New PlannedWorkOrder() With {
                .OrderSheetID = SilaOrderWorkflowSql.ToLong(row("OrderSheetID")),
                .OrderFatoraID = SilaOrderWorkflowSql.ToLong(row("OrderFatoraID")),
                .OrderNo = Convert.ToString(row("OrderNo"), CultureInfo.InvariantCulture).Trim(),
                .OrderSheetName = Convert.ToString(row("OrderSheetName"), CultureInfo.InvariantCulture).Trim()})
        Next
    End Sub

    ''' <summary>
    ''' Copies the order and target details from the result row and rounds the allocated quantity to
    ''' 3 decimals. Apply rounds it again before binding.
    ''' </summary>
    Private Shared Function NewLink(target As DataRow, sourceLineId As Long, qty As Decimal, kind As SilaDocumentLinkKind,
        caption As String) As PlannedLink
        Return New PlannedLink() With {
            .OrderSheetID = SilaOrderWorkflowSql.ToLong(target("OrderSheetID")),
            .OrderFatoraID = SilaOrderWorkflowSql.ToLong(target("OrderFatoraID")),
            .OrderNo = Convert.ToString(target("OrderNo"), CultureInfo.InvariantCulture).Trim(),
            .OrderSheetName = Convert.ToString(target("OrderSheetName"), CultureInfo.InvariantCulture).Trim(),
            .SourceLineID = sourceLineId, .TargetDocType = SilaOrderWorkflowSql.ToLong(target("TargetDocType")),
            .TargetFatoraID = SilaOrderWorkflowSql.ToLong(target("TargetFatoraID")),
            .TargetDocNo = Convert.ToString(target("TargetDocNo"), CultureInfo.InvariantCulture).Trim(),
            .TargetSheetName = Convert.ToString(target("TargetSheetName"), CultureInfo.InvariantCulture).Trim(),
            .TargetLineID = SilaOrderWorkflowSql.ToLong(target("TargetLineID")),
            .ItemID = SilaOrderWorkflowSql.ToLong(target("ItemID")),
            .ItemName = Convert.ToString(target("ItemName"), CultureInfo.InvariantCulture).Trim(),
            .Qty = Decimal.Round(qty, 3), .Kind = kind, .TypeCaption = caption}
    End Function

    ''' <summary>
    ''' Merges the orders from links and from work orders, removes duplicates with Distinct, and
    ''' sorts them by DocType, then FatoraID.
    ''' </summary>
    Private Shared Function OrdersOf(plan As LegacyPlan) As List(Of SilaDocumentKey)
        Return plan.Links.Select(Function(link) New SilaDocumentKey(link.OrderSheetID, link.OrderFatoraID)).
            Concat(plan.WorkOrders.Select(Function(order) New SilaDocumentKey(order.OrderSheetID, order.OrderFatoraID))).
            Distinct().OrderBy(Function(key) key.DocType).ThenBy(Function(key) key.FatoraID).ToList()
    End Function

#End Region

    ''' <summary>
    ''' Colons keep the parts apart, so (1,23,4) gives "1:23:4" and (12,3,4) gives "12:3:4".
    ''' </summary>
    Private Shared Function GroupKey(sheetId As Long, fatoraId As Long, itemId As Long) As String
        Return sheetId.ToString(CultureInfo.InvariantCulture) & ":" & fatoraId.ToString(CultureInfo.InvariantCulture) & ":" &
            itemId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Falls back to the FatoraID text when the document number is blank.
    ''' </summary>
    Private Shared Function OrderCaption(documentNo As String, fatoraId As Long) As String
        If Not String.IsNullOrWhiteSpace(documentNo) Then Return documentNo.Trim()
        Return fatoraId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Any kind other than Fulfil or Produce, including Bill, gets the billing caption.
    ''' </summary>
    Private Shared Function KindCaption(kind As SilaDocumentLinkKind) As String
        Select Case kind
            Case SilaDocumentLinkKind.Fulfil : Return "ربط تسليم"
            Case SilaDocumentLinkKind.Produce : Return "ربط إنتاج"
            Case Else : Return "ربط فوترة"
        End Select
    End Function

    ''' <summary>
    ''' The column order must match the argument order of both Rows.Add calls in Preview.
    ''' </summary>
    Private Shared Function EmptyPreview() As DataTable
        Dim table As New DataTable() With {.Locale = CultureInfo.InvariantCulture}
        table.Columns.Add("OrderSheetID", GetType(Long))
        table.Columns.Add("OrderFatoraID", GetType(Long))
        table.Columns.Add("OrderNo", GetType(String))
        table.Columns.Add("OrderSheetName", GetType(String))
        table.Columns.Add("TargetDocType", GetType(Long))
        table.Columns.Add("TargetFatoraID", GetType(Long))
        table.Columns.Add("TargetDocNo", GetType(String))
        table.Columns.Add("TargetSheetName", GetType(String))
        table.Columns.Add("TypeCaption", GetType(String))
        table.Columns.Add("ItemID", GetType(Long))
        table.Columns.Add("ItemName", GetType(String))
        table.Columns.Add("SourceLineID", GetType(Long))
        table.Columns.Add("TargetLineID", GetType(Long))
        table.Columns.Add("LinkKind", GetType(Integer))
        table.Columns.Add("Qty", GetType(Decimal))
        table.Columns.Add("LinkCaption", GetType(String))
        Return table
    End Function

End Class
