' Creates and keeps in step the work order, a TblGarmetraAmal row with document type 7777, that
' belongs to a sales-order invoice through its OrderSheetID and OrderFatoraID columns.
' EnsureForOrder checks settings, book type, an existing link and qualifying lines. It then takes
' application locks and checks again before reserving an id in TblGarmetraAmalNo and inserting the
' row, so a repeated call returns the existing work order. SyncState later derives the work
' order's state and close date from the order's state and its production progress. FindForOrder,
' EnsureForOrder and SyncState first call LinkColumnsReady, so without the link columns they
' return 0 or do nothing. CreditTreeOf and ProductionStoreOf resolve workflow settings, falling
' back to other stored values.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

''' <summary>
''' خدمة أمر العمل المرتبط بأمر البيع المطلوب. الكيان نفسه يبقى في TblGarmetraAmal.
''' </summary>
Public NotInheritable Class SilaOrderWorkOrderService

    ''' <summary>
    ''' بادئة اسم أمر العمل المرتبط بأمر البيع.
    ''' </summary>
    Public Const NamePrefix As String = "أمر عمل - أمر بيع رقم "

    ''' <summary>
    ''' Private constructor; all members are shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' التأكد من جاهزية أعمدة ربط أمر العمل.
    ''' </summary>
    Friend Shared Function LinkColumnsReady(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ' Yields 1 only when the table exists and has the OrderFatoraID column.
        Return SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblGarmetraAmal',N'U') IS NULL OR COL_LENGTH(N'dbo.TblGarmetraAmal',N'OrderFatoraID') IS NULL THEN 0 ELSE 1 END")) = 1
    End Function

    ''' <summary>
    ''' البحث عن أمر العمل المرتبط.
    ''' </summary>
    Public Shared Function FindForOrder(connection As SqlConnection, transaction As SqlTransaction, orderSheet As Long, orderFatoraId As Long) As Long
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        If Not LinkColumnsReady(connection, transaction) Then Return 0L
        ' If several live rows are linked to the same order, the newest (highest id) wins; callers
        ' treat a non-positive result as no work order.
        Return SilaOrderWorkflowSql.ToLong(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT TOP(1) a.GarmetraAmalID FROM dbo.TblGarmetraAmal a WHERE a.OrderSheetID=@s AND a.OrderFatoraID=@f AND ISNULL(a.Del,0)<>1 ORDER BY a.GarmetraAmalID DESC",
            "@s", orderSheet, "@f", orderFatoraId))
    End Function

    ''' <summary>
    ''' ضمان إنشاء أمر العمل المرتبط مرة واحدة.
    ''' </summary>
    Public Shared Function EnsureForOrder(connection As SqlConnection, transaction As SqlTransaction, orderSheet As Long, orderFatoraId As Long, actor As Long) As Long
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        ' Returns 0 without creating anything when work orders are switched off, the link columns
        ' are missing, or the book is absent, outside the workflow or not a sales order.
        If Not VelratoOrderWorkflowSettings.WorkOrdersActive(connection, transaction) OrElse Not LinkColumnsReady(connection, transaction) Then Return 0L
        Dim book = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, orderSheet)
        If Not book.Exists OrElse Not book.InWorkflow OrElse book.BookType <> VelratoOrderWorkflowChain.SalesOrderType Then Return 0L
        Dim existing = FindForOrder(connection, transaction, orderSheet, orderFatoraId)
        If existing > 0 Then Return existing

        ' Takes the earliest non-deleted header row by IDNumber; no such row means no work order.
        Dim order = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT TOP(1) ISNULL(TreeID,0) AS TreeID,ISNULL(StoreID,0) AS StoreID,ISNULL(TreeCostID,0) AS TreeCostID,DocumentDate,ISNULL(CONVERT(nvarchar(50),DocumentNo),N'') AS DocumentNo FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1 ORDER BY IDNumber",
            "@d", orderSheet, "@f", orderFatoraId)
        If order.Rows.Count = 0 Then Return 0L
        ' Only up to ten lines whose item has ItemType 3 are read, skipping production rows and
        ' lines without an item; when none qualify, no work order is created.
        Dim lines = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT TOP(10) h.IDNumber,ISNULL(h.ItemName,N'') AS ItemName,ISNULL(h.FatoraKmia,0) AS LineQty,ISNULL(u.UnitName,N'') AS UnitName FROM dbo.TblFatoraHaraka h LEFT JOIN dbo.TblUnity u ON u.UnitID=h.UnitID WHERE h.DocumentType=@d AND h.FatoraID=@f AND ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0 AND EXISTS(SELECT 1 FROM dbo.TblItem i WHERE i.ItemID=h.ItemID AND i.ItemType=3) ORDER BY h.IDNumber",
            "@d", orderSheet, "@f", orderFatoraId)
        If lines.Rows.Count = 0 Then Return 0L

        ' Takes a global exclusive lock and then a per-order lock, both owned by the transaction,
        ' so they are released on commit or rollback. A wait longer than 15 seconds raises error
        ' 51133 with ORDER_WORK_ORDER_BUSY.
        SilaOrderWorkflowSql.Execute(connection, transaction, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'Sila.WorkOrder.Create',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51133,'ORDER_WORK_ORDER_BUSY',1;")
        SilaOrderWorkflowSql.Execute(connection, transaction, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51133,'ORDER_WORK_ORDER_BUSY',1;", "@res", "Sila:OrderWorkOrder:" & orderSheet.ToString(CultureInfo.InvariantCulture) & ":" & orderFatoraId.ToString(CultureInfo.InvariantCulture))
        ' Checked again under the locks, because another transaction may have created the work
        ' order between the first check and acquiring the locks.
        existing = FindForOrder(connection, transaction, orderSheet, orderFatoraId)
        If existing > 0 Then Return existing
        ' The id comes from an insert into TblGarmetraAmalNo, so a rolled-back transaction also
        ' releases it.
        Dim workOrderId = SilaOrderWorkflowSql.ToLong(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "DECLARE @ids TABLE(ID bigint); INSERT dbo.TblGarmetraAmalNo(SaveUser) OUTPUT INSERTED.GarmetraAmalID INTO @ids(ID) VALUES(@u); SELECT TOP(1) ID FROM @ids;", "@u", actor))
        If workOrderId <= 0 Then Throw New InvalidOperationException("تعذر حجز رقم أمر العمل المرتبط بأمر البيع.")
        ' The "WO" family number comes from SilaBranchNumbering. The lambda it receives reads the
        ' latest type-7777 number under UPDLOCK and HOLDLOCK and passes it to GetNextSerial, which
        ' keeps concurrent readers from taking the same last number.
        Dim documentNo = SilaBranchNumbering.FamilyNumber(
            connection, transaction, "WO",
            Function()
                Return SilaTreeNumbering.GetNextSerial(Convert.ToString(SilaOrderWorkflowSql.Scalar(connection, transaction, "SELECT TOP(1) ISNULL(CONVERT(nvarchar(50),DocumentNo),N'') FROM dbo.TblGarmetraAmal WITH(UPDLOCK,HOLDLOCK) WHERE DocumentType=7777 ORDER BY GarmetraAmalID DESC"), CultureInfo.InvariantCulture).Trim())
            End Function,
            "SELECT TOP(300) DocumentNo FROM dbo.TblGarmetraAmal WHERE DocumentType=7777 ORDER BY GarmetraAmalID DESC", 0L)
        ' A blank number falls back to the reserved id as text.
        If String.IsNullOrWhiteSpace(documentNo) Then documentNo = workOrderId.ToString(CultureInfo.InvariantCulture)
        Dim orderNo = Convert.ToString(order.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture).Trim()
        ' A blank order number falls back to the invoice id, so the name still reads as the prefix
        ' plus a number.
        If orderNo = String.Empty Then orderNo = orderFatoraId.ToString(CultureInfo.InvariantCulture)

        Dim itemsText As New StringBuilder()
        For Each row As DataRow In lines.Rows
            ' Each qualifying line adds a line-break-led entry with name, quantity and unit;
            ' "0.###" prints 3 as "3", 2.5 as "2.5" and 1.23456 as "1.235" in the current culture.
            itemsText.Append(vbCrLf).Append("الصنف: ").Append(Convert.ToString(row("ItemName"), CultureInfo.InvariantCulture).Trim()).Append("  الكمية: ").Append(SilaOrderWorkflowSql.ToDec(row("LineQty")).ToString("0.###", CultureInfo.CurrentCulture)).Append(" ").Append(Convert.ToString(row("UnitName"), CultureInfo.InvariantCulture).Trim())
        Next
        ' The charging basis comes from the first program-setting row whose group is 0 or null.
        Dim reason = SilaOrderWorkflowSql.ToLong(SilaOrderWorkflowSql.Scalar(connection, transaction, "SELECT TOP(1) ISNULL(AsasAltahmel,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"))
        Dim productionStore = ProductionStoreOf(connection, transaction, VelratoOrderWorkflowSettings.Read(connection, transaction).ProductionSheet)
        ' When the production sheet yields no store, the order's own StoreID is used.
        If productionStore <= 0 Then productionStore = SilaOrderWorkflowSql.ToLong(order.Rows(0)("StoreID"))
        Dim issueDate As DateTime? = Nothing
        ' The order's date, without its time part, becomes the start date; a null order date
        ' leaves the start date null.
        If Not IsDBNull(order.Rows(0)("DocumentDate")) Then issueDate = Convert.ToDateTime(order.Rows(0)("DocumentDate"), CultureInfo.InvariantCulture).Date
        Dim nowDate = DateTime.Now
        ' Columns and values are parallel lists matched by position, so any new column must be
        ' added at the same index in both. The order's invoice and sheet go into FatoraID and
        ' FatoraType as well as into the link columns.
        Dim columns As New System.Collections.Generic.List(Of String) From {"GarmetraAmalID", "DocumentType", "DocumentNo", "DocumentDate", "GarmetraAmalState", "GarmetraAmalType", "GarmetraAmalName", "AmarAmalWasf", "TreeID", "TreeCostID", "GarmetraAmalDateStart", "AsasAltahmel", "GarmetraAmalTahmelValue", "AltahmelQema", "QaidID_GarmetraAmalCost", "QaidID_GarmetraAmalClose", "FatoraID", "FatoraType", "StoreID", "OrderSheetID", "OrderFatoraID", "SaveUser", "SaveDate", "SaveTime", "Del"}
        Dim values As New System.Collections.Generic.List(Of Object) From {workOrderId, 7777L, documentNo, nowDate.Date, 0L, 0L, NamePrefix & orderNo, itemsText.ToString(), SilaOrderWorkflowSql.ToLong(order.Rows(0)("TreeID")), SilaOrderWorkflowSql.ToLong(order.Rows(0)("TreeCostID")), If(issueDate.HasValue, CObj(issueDate.Value), DBNull.Value), reason, 0D, 0D, 0L, 0L, orderFatoraId, orderSheet, productionStore, orderSheet, orderFatoraId, actor, nowDate.Date, nowDate.TimeOfDay, 0}
        ' Branch and project are appended only when both tables have the column, keeping the two
        ' lists aligned.
        Dim dimension = GuardedOrderDimension(connection, transaction, orderSheet, orderFatoraId, "BranchID")
        If dimension.HasValue Then columns.Add("BranchID") : values.Add(dimension.Value)
        Dim project = GuardedOrderDimension(connection, transaction, orderSheet, orderFatoraId, "ProjectID")
        If project.HasValue Then columns.Add("ProjectID") : values.Add(project.Value)
        Dim placeholders As New System.Collections.Generic.List(Of String)()
        Dim commandArguments As New System.Collections.Generic.List(Of Object)()
        ' Builds @p0, @p1 and so on in column order; a Nothing value is sent as DBNull.
        For index = 0 To columns.Count - 1
            Dim argumentName = "@p" & index.ToString(CultureInfo.InvariantCulture)
            placeholders.Add(argumentName)
            commandArguments.Add(argumentName)
            commandArguments.Add(If(values(index), DBNull.Value))
        Next
        ' Column names are bracketed when joined into the INSERT.
        SilaOrderWorkflowSql.Execute(connection, transaction, "INSERT dbo.TblGarmetraAmal(" & String.Join(",", columns.Select(Function(name) "[" & name & "]").ToArray()) & ") VALUES(" & String.Join(",", placeholders.ToArray()) & ")", commandArguments.ToArray())
        Return workOrderId
    End Function

    ''' <summary>
    ''' مزامنة حالة أمر العمل المرتبط من حراك أمر البيع.
    ''' </summary>
    Public Shared Sub SyncState(connection As SqlConnection, transaction As SqlTransaction, orderSheet As Long, orderFatoraId As Long, actor As Long)
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        If Not LinkColumnsReady(connection, transaction) Then Return
        ' Locks the newest linked row with UPDLOCK and HOLDLOCK, so concurrent syncs of the same
        ' order wait for each other.
        Dim workOrders = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT TOP(1) GarmetraAmalID,ISNULL(GarmetraAmalState,0) AS GarmetraAmalState,GarmetraAmalDateClose FROM dbo.TblGarmetraAmal WITH(UPDLOCK,HOLDLOCK) WHERE OrderSheetID=@s AND OrderFatoraID=@f AND ISNULL(Del,0)<>1 ORDER BY GarmetraAmalID DESC",
            "@s", orderSheet, "@f", orderFatoraId)
        If workOrders.Rows.Count = 0 Then Return
        Dim order = SilaDocumentLinkService.ReadHeader(connection, transaction, orderSheet, orderFatoraId)
        If order Is Nothing Then Return
        ' Only ItemType 3 lines count. Any produced quantity sets hasOutput, and any line produced
        ' short of its ordered quantity clears allProduced; with no such lines, hasOutput stays
        ' False and allProduced stays True.
        Dim hasOutput = False, allProduced = True
        For Each progress In SilaOrderFulfilmentService.LineProgress(connection, transaction, orderSheet, orderFatoraId)
            If progress.ItemType = 3 Then
                If progress.ProducedAll > 0D Then hasOutput = True
                If progress.Ordered > 0D AndAlso progress.ProducedAll < progress.Ordered Then allProduced = False
            End If
        Next
        Dim orderState = CType(SilaOrderWorkflowSql.ToInt(order("OrderState")), SilaOrderState)
        Dim newState As Integer
        Dim closeDate As Date?
        ' A closed order maps to 2 when fully produced, else 3; a cancelled order maps to 3; any
        ' other state maps to 1 with output, else 0. Ordered 10 and produced 6 gives 3 once the
        ' order is closed, and 1 while it is open.
        Select Case orderState
            Case SilaOrderState.Closed : newState = If(allProduced, 2, 3) : closeDate = Date.Now.Date
            Case SilaOrderState.Cancelled : newState = 3 : closeDate = Date.Now.Date
            Case Else : newState = If(hasOutput, 1, 0)
        End Select
        ' For states 2 and 3 an existing close date is kept, instead of today's date.
        If newState >= 2 AndAlso Not IsDBNull(workOrders.Rows(0)("GarmetraAmalDateClose")) Then closeDate = Convert.ToDateTime(workOrders.Rows(0)("GarmetraAmalDateClose"), CultureInfo.InvariantCulture).Date
        ' An update is needed when the state differs, when a closing state lacks a matching close
        ' date, or when an open state still carries a close date.
        Dim needsUpdate = SilaOrderWorkflowSql.ToInt(workOrders.Rows(0)("GarmetraAmalState")) <> newState
        If newState >= 2 Then
            If IsDBNull(workOrders.Rows(0)("GarmetraAmalDateClose")) Then
                needsUpdate = True
            ElseIf Convert.ToDateTime(workOrders.Rows(0)("GarmetraAmalDateClose"), CultureInfo.InvariantCulture).Date <> closeDate.Value.Date Then
                needsUpdate = True
            End If
        ElseIf Not IsDBNull(workOrders.Rows(0)("GarmetraAmalDateClose")) Then
            needsUpdate = True
        End If
        ' For states 0 and 1 closeDate stays Nothing, so the update writes a null close date.
        If needsUpdate Then SilaOrderWorkflowSql.Execute(connection, transaction, "UPDATE dbo.TblGarmetraAmal SET GarmetraAmalState=@s,GarmetraAmalDateClose=@cd WHERE GarmetraAmalID=@id AND ISNULL(Del,0)<>1", "@s", newState, "@cd", If(closeDate Is Nothing, DirectCast(DBNull.Value, Object), CObj(closeDate.Value)), "@id", SilaOrderWorkflowSql.ToLong(workOrders.Rows(0)("GarmetraAmalID")))
    End Sub

    ''' <summary>
    ''' الشجرة الدائنة لقيود الإنتاج في سير أمر البيع.
    ''' </summary>
    Friend Shared Function CreditTreeOf(connection As SqlConnection, transaction As SqlTransaction) As Long
        Dim settings = VelratoOrderWorkflowSettings.Read(connection, transaction)
        ' A configured credit tree takes precedence; otherwise the first TblTreeStatic row's value
        ' is used, and 0 when that table has no rows.
        If settings.ProductionCreditTree > 0 Then Return settings.ProductionCreditTree
        Return SilaOrderWorkflowSql.ToLong(SilaOrderWorkflowSql.Scalar(connection, transaction, "SELECT ISNULL((SELECT TOP(1) ISNULL(TreeID_TahtAltashgelCost,0) FROM dbo.TblTreeStatic),0)"))
    End Function

    ''' <summary>
    ''' مخزن الصنف المصنع من فاتورة أمر الإنتاج الداخلي.
    ''' </summary>
    Friend Shared Function ProductionStoreOf(connection As SqlConnection, transaction As SqlTransaction, productionSheetId As Long) As Long
        If productionSheetId <= 0 Then Return 0L
        ' Uses the sheet's production store when it is non-zero, else its ordinary store; only a
        ' non-deleted type-16 sheet qualifies.
        Return SilaOrderWorkflowSql.ToLong(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT CONVERT(bigint,ISNULL(NULLIF(s.FatoraEntajStoreID,0),ISNULL(s.FatoraStoreID,0))) FROM dbo.TblSheet s WHERE s.SheetID=@s AND s.DocumentType=16 AND ISNULL(s.Del,0)<>1",
            "@s", productionSheetId))
    End Function

    ''' <summary>
    ''' قراءة بعد من رأس أمر البيع بشرط وجود عموده في الجدولين.
    ''' </summary>
    Private Shared Function GuardedOrderDimension(connection As SqlConnection, transaction As SqlTransaction, orderSheet As Long, orderFatoraId As Long, columnName As String) As Long?
        ' Yields a null value when either table lacks the column. Otherwise it yields the column
        ' from the earliest non-deleted header row, or 0 when there is none.
        Dim values = SilaOrderWorkflowSql.Query(connection, transaction,
            "IF COL_LENGTH(N'dbo.TblGarmetraAmal',N'" & columnName & "') IS NULL OR COL_LENGTH(N'dbo.TblFatora',N'" & columnName & "') IS NULL SELECT CONVERT(bigint,NULL) AS Value ELSE EXEC sys.sp_executesql N'SELECT ISNULL((SELECT TOP(1) CONVERT(bigint,ISNULL([" & columnName & "],0)) FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1 ORDER BY IDNumber),0) AS Value',N'@d bigint,@f bigint',@d=@d,@f=@f;",
            "@d", orderSheet, "@f", orderFatoraId)
        ' A null value or no row becomes Nothing, which tells the caller to leave the column out
        ' of the insert.
        If values.Rows.Count = 0 OrElse IsDBNull(values.Rows(0)("Value")) Then Return Nothing
        Return SilaOrderWorkflowSql.ToLong(values.Rows(0)("Value"))
    End Function

End Class
