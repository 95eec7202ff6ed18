''' <summary>القراءة الموحدة لإعدادات «دورة الأوامر» والحكم على الدفتر داخل الدورة.</summary>
Public NotInheritable Class VelratoOrderWorkflowSettings
    ''' <summary>
    ''' These column names are repeated as literals inside SettingsSql and PermitInvoiceBooksSql, so
    ''' a rename must be made in both places.
    ''' </summary>
    Public Const SwitchColumn As String = "UseOrderWorkflow"
    Public Const AutoPermitColumn As String = "OrderAutoPermit"
    Public Const UseWorkOrderColumn As String = "UseOrderWorkOrder"
    Public Const ProductionValuationColumn As String = "OrderProductionValuation"
    Public Const ProductionCreditTreeColumn As String = "OrderProductionCreditTree"
    Public Const ProductionSheetColumn As String = "OrderProductionSheet"

    ''' <summary>
    ''' A snapshot built by Current is reused for up to this many seconds for each connection
    ''' string. Invalidate drops all snapshots early.
    ''' </summary>
    Private Const CacheSeconds As Integer = 30
    Private Shared ReadOnly Gate As New Object()
    ''' <summary>
    ''' Gate guards every access to Cache. The key is the trimmed connection string, compared
    ''' ordinally. The value pairs the UTC time of loading with the snapshot.
    ''' </summary>
    Private Shared ReadOnly Cache As New Dictionary(Of String, KeyValuePair(Of DateTime, SilaOrderWorkflowSettingsSnapshot))(StringComparer.Ordinal)

    ''' <summary>
    ''' Returns four result sets in a fixed order, which Read consumes with NextResult: the core
    ''' switch values, AutoPermit, the production settings, and the two side flags. Each block first
    ''' checks that its tables and columns exist and, if not, selects fixed defaults. Otherwise the
    ''' real SELECT runs through sp_executesql, so column names that may be absent are compiled only
    ''' after the check passes. Every value comes from the first TblProgSetting row (by IDNumber)
    ''' whose ProgGroupNo is 0 or null. The outer ISNULL supplies the default when there is no such
    ''' row: 1 for AutoPermit and Valuation, 0 elsewhere.
    ''' </summary>
    Friend Const SettingsSql As String =
        "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR OBJECT_ID(N'dbo.TblDocumentLink',N'U') IS NULL " &
        "OR COL_LENGTH(N'dbo.TblProgSetting',N'UseOrderWorkflow') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'OrderApprovalLimit') IS NULL " &
        "OR COL_LENGTH(N'dbo.TblProgSetting',N'PurchaseVarianceTolerance') IS NULL OR COL_LENGTH(N'dbo.TblSheet',N'OrderWorkflow') IS NULL " &
        "OR COL_LENGTH(N'dbo.TblFatora',N'OrderState') IS NULL OR COL_LENGTH(N'dbo.TblFatora',N'OrderClosedBy') IS NULL OR COL_LENGTH(N'dbo.TblFatora',N'FulfilState') IS NULL OR COL_LENGTH(N'dbo.TblFatora',N'BillState') IS NULL OR COL_LENGTH(N'dbo.TblFatoraHaraka',N'ExpectedDate') IS NULL OR COL_LENGTH(N'dbo.TblSheet',N'BillingPolicy') IS NULL " &
        "SELECT CONVERT(int,0) AS SchemaReady, CONVERT(int,0) AS Enabled, CONVERT(decimal(18,3),0) AS ApprovalLimit, CONVERT(decimal(9,3),0) AS Tolerance " &
        "ELSE EXEC sys.sp_executesql N'SELECT CONVERT(int,1) AS SchemaReady, " &
        "ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(UseOrderWorkflow,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0) AS Enabled, " &
        "ISNULL((SELECT TOP(1) ISNULL(OrderApprovalLimit,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0) AS ApprovalLimit, " &
        "ISNULL((SELECT TOP(1) ISNULL(PurchaseVarianceTolerance,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0) AS Tolerance'; " &
        "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'OrderAutoPermit') IS NULL " &
        "SELECT CONVERT(int,1) AS AutoPermit ELSE EXEC sys.sp_executesql N'SELECT ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(OrderAutoPermit,1)) " &
        "FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),1) AS AutoPermit'; " &
        "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'UseOrderWorkOrder') IS NULL " &
        "OR COL_LENGTH(N'dbo.TblProgSetting',N'OrderProductionValuation') IS NULL " &
        "OR COL_LENGTH(N'dbo.TblProgSetting',N'OrderProductionCreditTree') IS NULL " &
        "OR COL_LENGTH(N'dbo.TblProgSetting',N'OrderProductionSheet') IS NULL " &
        "OR COL_LENGTH(N'dbo.TblProgSetting',N'SystemType') IS NULL " &
        "SELECT CONVERT(int,0) AS UseWorkOrder,CONVERT(int,1) AS Valuation,CONVERT(bigint,0) AS CreditTree,CONVERT(bigint,0) AS ProductionSheet,CONVERT(bigint,0) AS SystemType " &
        "ELSE EXEC sys.sp_executesql N'SELECT " &
        "ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(UseOrderWorkOrder,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0) AS UseWorkOrder, " &
        "ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(OrderProductionValuation,1)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),1) AS Valuation, " &
        "ISNULL((SELECT TOP(1) CONVERT(bigint,ISNULL(OrderProductionCreditTree,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0) AS CreditTree, " &
        "ISNULL((SELECT TOP(1) CONVERT(bigint,ISNULL(OrderProductionSheet,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0) AS ProductionSheet, " &
        "ISNULL((SELECT TOP(1) CONVERT(bigint,ISNULL(SystemType,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0) AS SystemType'; " &
        "IF OBJECT_ID(N'dbo.TblSheet',N'U') IS NULL OR COL_LENGTH(N'dbo.TblSheet',N'OrderWorkflow') IS NULL " &
        "SELECT CONVERT(int,0) AS PurchaseSide,CONVERT(int,0) AS SalesSide " &
        "ELSE EXEC sys.sp_executesql N'SELECT " &
        "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSheet WHERE DocumentType=18 AND ISNULL(OrderWorkflow,0)=1 AND ISNULL(Del,0)<>1) THEN 1 ELSE 0 END AS PurchaseSide, " &
        "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSheet WHERE DocumentType=17 AND ISNULL(OrderWorkflow,0)=1 AND ISNULL(Del,0)<>1) THEN 1 ELSE 0 END AS SalesSide';"

    Friend Const BookSql As String =
        "IF COL_LENGTH(N'dbo.TblSheet',N'OrderWorkflow') IS NULL OR COL_LENGTH(N'dbo.TblSheet',N'BillingPolicy') IS NULL " &
        "SELECT CONVERT(bigint,DocumentType) AS BookType, CONVERT(int,0) AS InWorkflow, CONVERT(int,1) AS BillingPolicy FROM dbo.TblSheet WHERE SheetID=@sheet AND ISNULL(Del,0)<>1 " &
        "ELSE EXEC sys.sp_executesql N'SELECT CONVERT(bigint,DocumentType) AS BookType, CONVERT(int,ISNULL(OrderWorkflow,0)) AS InWorkflow, CONVERT(int,ISNULL(BillingPolicy,1)) AS BillingPolicy " &
        "FROM dbo.TblSheet WHERE SheetID=@sheet AND ISNULL(Del,0)<>1',N'@sheet bigint',@sheet=@sheet;"

    Public Const ReceiptInvoiceBookColumn As String = "OrderReceiptInvoiceSheet"
    Public Const IssueInvoiceBookColumn As String = "OrderIssueInvoiceSheet"

    ''' <summary>شاشة مستند «طلب عرض السعر» (النوع 26) غير جاهزة بعد.</summary>
    Public Const RfqDocumentScreenReady As Boolean = False

    ''' <summary>
    ''' Always returns one row. Both books are 0 when the table or either column is missing, or when
    ''' no ProgGroupNo-0 row exists.
    ''' </summary>
    Friend Const PermitInvoiceBooksSql As String =
        "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL " &
        "OR COL_LENGTH(N'dbo.TblProgSetting',N'OrderReceiptInvoiceSheet') IS NULL " &
        "OR COL_LENGTH(N'dbo.TblProgSetting',N'OrderIssueInvoiceSheet') IS NULL " &
        "SELECT CONVERT(bigint,0) AS ReceiptBook, CONVERT(bigint,0) AS IssueBook " &
        "ELSE EXEC sys.sp_executesql N'SELECT " &
        "ISNULL((SELECT TOP(1) ISNULL(OrderReceiptInvoiceSheet,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0) AS ReceiptBook, " &
        "ISNULL((SELECT TOP(1) ISNULL(OrderIssueInvoiceSheet,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0) AS IssueBook';"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Starts from the Off snapshot and overwrites fields result set by result set. A result set
    ''' with no row leaves the Off values for its fields. RequireOpen is called first, so the
    ''' connection must already be usable.
    ''' </summary>
    Public Shared Function Read(connection As SqlClient.SqlConnection,
                                transaction As SqlClient.SqlTransaction) As SilaOrderWorkflowSettingsSnapshot
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        Dim offState = SilaOrderWorkflowSettingsSnapshot.Off()
        Try
            Using command = SilaOrderWorkflowSql.NewCommand(connection, transaction, SettingsSql)
                Using reader = command.ExecuteReader()
                    If reader.Read() Then
                        offState.SchemaReady = Convert.ToInt32(reader("SchemaReady"), Globalization.CultureInfo.InvariantCulture) = 1
                        ' Enabled is forced false when the schema is not ready, even if the
                        ' Enabled column reads non-zero.
                        offState.Enabled = offState.SchemaReady AndAlso Convert.ToInt32(reader("Enabled"), Globalization.CultureInfo.InvariantCulture) <> 0
                        ' Negative stored values are clamped; for example, an ApprovalLimit of -5
                        ' becomes 0.
                        offState.ApprovalLimit = Math.Max(0D, Convert.ToDecimal(reader("ApprovalLimit"), Globalization.CultureInfo.InvariantCulture))
                        offState.VarianceTolerancePercent = Math.Max(0D, Convert.ToDecimal(reader("Tolerance"), Globalization.CultureInfo.InvariantCulture))
                    End If
                    ' The NextResult calls must stay in the same order as the blocks in
                    ' SettingsSql. Reordering either side would read columns from the wrong result
                    ' set.
                    If reader.NextResult() AndAlso reader.Read() Then
                        offState.AutoPermit = Convert.ToInt32(reader("AutoPermit"), Globalization.CultureInfo.InvariantCulture) <> 0
                    End If
                    If reader.NextResult() AndAlso reader.Read() Then
                        offState.UseWorkOrder = Convert.ToInt32(reader("UseWorkOrder"), Globalization.CultureInfo.InvariantCulture) <> 0
                        offState.ProductionValuation = Convert.ToInt32(reader("Valuation"), Globalization.CultureInfo.InvariantCulture)
                        ' CreditTree and ProductionSheet are clamped at 0. SystemType and
                        ' ProductionValuation are taken as stored.
                        offState.ProductionCreditTree = Math.Max(0L, Convert.ToInt64(reader("CreditTree"), Globalization.CultureInfo.InvariantCulture))
                        offState.ProductionSheet = Math.Max(0L, Convert.ToInt64(reader("ProductionSheet"), Globalization.CultureInfo.InvariantCulture))
                        offState.SystemType = Convert.ToInt64(reader("SystemType"), Globalization.CultureInfo.InvariantCulture)
                    End If
                    If reader.NextResult() AndAlso reader.Read() Then
                        ' SidesKnown is set only when the fourth result set actually produced a
                        ' row.
                        offState.SidesKnown = True
                        offState.PurchaseSideInCycle = Convert.ToInt32(reader("PurchaseSide"), Globalization.CultureInfo.InvariantCulture) <> 0
                        offState.SalesSideInCycle = Convert.ToInt32(reader("SalesSide"), Globalization.CultureInfo.InvariantCulture) <> 0
                    End If
                End Using
            End Using
            Return offState
        Catch ex As SqlClient.SqlException When transaction Is Nothing
            ' Only SqlException outside a transaction is swallowed; any other exception reaches the caller.
            Return SilaOrderWorkflowSettingsSnapshot.Off()
        End Try
    End Function

    ''' <summary>
    ''' The cache is consulted under the lock, but the database is read outside it. Two threads may
    ''' therefore load the same string at once, and the later write wins. An empty target returns
    ''' Off without touching the cache.
    ''' </summary>
    Public Shared Function Current(Optional connectionString As String = Nothing) As SilaOrderWorkflowSettingsSnapshot
        Dim target = If(String.IsNullOrWhiteSpace(connectionString),
                        SafeCurrentConnectionString(), connectionString.Trim())
        If target = String.Empty Then Return SilaOrderWorkflowSettingsSnapshot.Off()
        SyncLock Gate
            Dim existing As KeyValuePair(Of DateTime, SilaOrderWorkflowSettingsSnapshot)
            existing = Nothing
            If Cache.TryGetValue(target, existing) AndAlso
                (DateTime.UtcNow - existing.Key).TotalSeconds < CacheSeconds Then
                Return existing.Value
            End If
        End SyncLock
        Dim loaded As SilaOrderWorkflowSettingsSnapshot
        Try
            Using connection As New SqlClient.SqlConnection(target)
                connection.Open()
                loaded = Read(connection, Nothing)
            End Using
        Catch
            loaded = SilaOrderWorkflowSettingsSnapshot.Off()
        End Try
        SyncLock Gate
            Cache(target) = New KeyValuePair(Of DateTime, SilaOrderWorkflowSettingsSnapshot)(DateTime.UtcNow, loaded)
        End SyncLock
        Return loaded
    End Function

    ''' <summary>
    ''' After settings are changed, Current keeps serving the old snapshot until it expires unless
    ''' this is called.
    ''' </summary>
    Public Shared Sub Invalidate()
        SyncLock Gate
            Cache.Clear()
        End SyncLock
    End Sub

    ''' <summary>زرّ واحد لدفتر «فواتير الاستلام»/«فواتير التسليم» من «إعدادات النظام» فقط.
    ''' الفواتير التي ينشئها مساعد فتح المستندات تُنشأ دائمًا بلا حركة مخزنية، وإن كان الدفتر
    ''' نفسه مفعّلاً فيه «التأثير المخزني»؛ فالحركة لا تنتقل إلا مع الإذن.</summary>
    Public Shared Function PermitInvoiceBook(connection As SqlClient.SqlConnection,
                                             transaction As SqlClient.SqlTransaction,
                                             invoiceType As Integer) As Long
        ' Only type 2 (PurchaseInvoiceType, reading ReceiptBook) and type 1 (SalesInvoiceType,
        ' reading IssueBook) are looked up. Any other type, a missing column, an unset value or a
        ' negative value gives 0.
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        If invoiceType <> 2 AndAlso invoiceType <> 1 Then Return 0L
        Dim dt = SilaOrderWorkflowSql.Query(connection, transaction, PermitInvoiceBooksSql)
        If dt.Rows.Count = 0 Then Return 0L
        Return Math.Max(0L, SilaOrderWorkflowSql.ToLong(dt.Rows(0)(If(invoiceType = 2, "ReceiptBook", "IssueBook"))))
    End Function

    Public Shared Function PermitInvoiceSettingCaption(invoiceType As Integer) As String
        ' Any type other than 1 gets the receipt-book caption.
        Return If(invoiceType = 1, "«دفتر فواتير التسليم»", "«دفتر فواتير الاستلام»")
    End Function

    Public Shared Function PermitInvoiceBookMissingMessage(invoiceType As Integer) As String
        ' Builds a two-line message: the setting caption and where to set it, then the invoice
        ' line for that type.
        Dim isIssue = invoiceType = 1
        Dim setting = PermitInvoiceSettingCaption(invoiceType)
        Dim line = If(isIssue, "فاتورة الكميات المسلَّمة", "فاتورة الكميات المستلَمة")
        Return "حدّد " & setting & " في «إعدادات النظام» ← «المخزون والمشتريات» ← «دورة أوامر الشراء والبيع» أولًا." &
            Environment.NewLine & line & " تُنشأ فيه دائمًا ولا تحرك المخزون؛ الإذن وحده حرّكه."
    End Function

    Public Shared Function PermitInvoiceBookUnavailableMessage(invoiceType As Integer) As String
        Return PermitInvoiceSettingCaption(invoiceType) &
            " المحدد في «إعدادات النظام» غير متاح لك: يجب أن يكون من دفاتر مجموعتك وفرعك، وداخل دورة الأوامر، ومفعّلًا فيه «إيـقـاف التأثير المخزني للفاتورة»."
    End Function

    Public Shared Function PermitInvoiceBookCandidatesSql(invoiceType As Integer) As String
        ' Returns columns i, no and name for non-deleted books of the given type that have
        ' StopFatoraHaraka=1 and are in the workflow. PermitInvoiceBookValueSql applies the same
        ' filter, so any listed book passes it.
        Return "SELECT SheetID AS i,SheetID AS no,SheetName AS name FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=" &
            invoiceType.ToString(Globalization.CultureInfo.InvariantCulture) & " AND ISNULL(StopFatoraHaraka,0)=1 AND ISNULL(OrderWorkflow,0)=1 ORDER BY SheetID"
    End Function

    Public Shared Function ProductionBookCandidatesSql() As String
        ' Candidates are ReceiptType (16) books in the workflow, the same filter
        ' ProductionBookValueSql applies.
        Return "SELECT SheetID AS i,SheetID AS no,SheetName AS name FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=16 AND ISNULL(OrderWorkflow,0)=1 ORDER BY SheetID"
    End Function

    Public Shared Function ProductionBookValueSql(sheetId As Long) As String
        ' Returns an SQL expression rather than a value. A sheetId of 0 or less becomes the
        ' literal NULL, and an ID failing the filter yields NULL from the subquery when it runs.
        If sheetId <= 0L Then Return "NULL"
        Return "(SELECT TOP(1) SheetID FROM TblSheet WHERE SheetID=" & sheetId.ToString(Globalization.CultureInfo.InvariantCulture) &
            " AND DocumentType=16 AND ISNULL(Del,0)<>1 AND ISNULL(OrderWorkflow,0)=1)"
    End Function

    Public Shared Function PermitInvoiceBookValueSql(sheetId As Long, invoiceType As Integer) As String
        ' Same as ProductionBookValueSql, but also requires StopFatoraHaraka=1 and the given
        ' invoice type.
        If sheetId <= 0L Then Return "NULL"
        Return "(SELECT TOP(1) SheetID FROM TblSheet WHERE SheetID=" & sheetId.ToString(Globalization.CultureInfo.InvariantCulture) &
            " AND DocumentType=" & invoiceType.ToString(Globalization.CultureInfo.InvariantCulture) &
            " AND ISNULL(Del,0)<>1 AND ISNULL(StopFatoraHaraka,0)=1" &
            " AND ISNULL(OrderWorkflow,0)=1)"
    End Function

    Public Shared Function HiddenDocumentTypeFilter(column As String, keyword As String) As String
        ' For example, column "DocumentType" with keyword "AND" gives " AND
        ' ISNULL(DocumentType,0)<>26 ", which hides RFQ rows. The surrounding spaces let it be
        ' appended directly, and a null column still passes because it counts as 0.
        Return " " & keyword & " ISNULL(" & column & ",0)<>" &
            VelratoOrderWorkflowChain.RfqType.ToString(Globalization.CultureInfo.InvariantCulture) & " "
    End Function

    Public Shared Function IsEnabled(Optional connectionString As String = Nothing) As Boolean
        Return Current(connectionString).Enabled
    End Function

    ''' <summary>
    ''' Reads fresh through the given connection and transaction rather than the cache.
    ''' </summary>
    Public Shared Function IsEnabled(connection As SqlClient.SqlConnection,
                                     transaction As SqlClient.SqlTransaction) As Boolean
        Return Read(connection, transaction).Enabled
    End Function

    Public Shared Function IsSideEnabled(purchase As Boolean,
                                         Optional connectionString As String = Nothing) As Boolean
        Return Current(connectionString).SideEnabled(purchase)
    End Function

    Public Shared Function IsSideEnabled(connection As SqlClient.SqlConnection,
                                         transaction As SqlClient.SqlTransaction,
                                         purchase As Boolean) As Boolean
        Return Read(connection, transaction).SideEnabled(purchase)
    End Function

    Public Shared Function ReadBook(connection As SqlClient.SqlConnection,
                                    transaction As SqlClient.SqlTransaction,
                                    sheetId As Long) As SilaOrderWorkflowBook
        ' A sheetId of 0 or less returns a book with Exists left false and runs no query. A
        ' missing or deleted sheet gives the same result after the query.
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        Dim book As New SilaOrderWorkflowBook() With {.SheetID = sheetId}
        If sheetId <= 0L Then Return book
        Using command = SilaOrderWorkflowSql.NewCommand(connection, transaction, BookSql)
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = CObj(sheetId)
            Using reader = command.ExecuteReader()
                If reader.Read() Then
                    book.Exists = True
                    ' A null DocumentType becomes 0.
                    book.BookType = If(reader.IsDBNull(0), 0, Convert.ToInt32(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture))
                    book.InWorkflow = Convert.ToInt32(reader.GetValue(1), Globalization.CultureInfo.InvariantCulture) <> 0
                    ' Policy 3 maps to Both and 2 to FromOrdered. Any other value, including 1 and
                    ' 0, maps to FromFulfilled.
                    Dim policy = Convert.ToInt32(reader.GetValue(2), Globalization.CultureInfo.InvariantCulture)
                    book.BillingPolicy = If(policy = 3, VelratoOrderBillingPolicy.Both,
                                             If(policy = 2, VelratoOrderBillingPolicy.FromOrdered, VelratoOrderBillingPolicy.FromFulfilled))
                End If
            End Using
        End Using
        Return book
    End Function

    Public Shared Function BookInWorkflow(connection As SqlClient.SqlConnection,
                                          transaction As SqlClient.SqlTransaction,
                                          sheetId As Long) As Boolean
        Return ReadBook(connection, transaction, sheetId).InWorkflow
    End Function

    Public Shared Function BookInWorkflow(sheetId As Long,
                                          Optional connectionString As String = Nothing) As Boolean
        ' Opens a new connection per call. Any failure returns False.
        Return WithConnection(connectionString, Function(connection) BookInWorkflow(connection, Nothing, sheetId), False)
    End Function

    Public Shared Function BillingPolicy(connection As SqlClient.SqlConnection,
                                         transaction As SqlClient.SqlTransaction,
                                         sheetId As Long) As VelratoOrderBillingPolicy
        Return ReadBook(connection, transaction, sheetId).BillingPolicy
    End Function

    Public Shared Function BillingPolicy(sheetId As Long,
                                         Optional connectionString As String = Nothing) As VelratoOrderBillingPolicy
        ' Falls back to FromFulfilled on any failure, the same result as an unknown stored policy.
        Return WithConnection(connectionString, Function(connection) BillingPolicy(connection, Nothing, sheetId), VelratoOrderBillingPolicy.FromFulfilled)
    End Function

    Public Shared Function IsActiveFor(connection As SqlClient.SqlConnection,
                                       transaction As SqlClient.SqlTransaction,
                                       sheetId As Long) As Boolean
        ' The global switch is checked first, so the book query runs only when the workflow is
        ' enabled.
        If Not Read(connection, transaction).Enabled Then Return False
        Return ReadBook(connection, transaction, sheetId).InWorkflow
    End Function

    Public Shared Function IsActiveFor(sheetId As Long,
                                       Optional connectionString As String = Nothing) As Boolean
        ' The switch comes from the cached snapshot, but the book is read on a new connection on
        ' each call.
        If Not Current(connectionString).Enabled Then Return False
        Return BookInWorkflow(sheetId, connectionString)
    End Function

    Public Shared Function WorkOrdersActive(connection As SqlClient.SqlConnection,
                                           transaction As SqlClient.SqlTransaction) As Boolean
        Return WorkOrdersActive(Read(connection, transaction))
    End Function

    Friend Shared Function WorkOrdersActive(snapshot As SilaOrderWorkflowSettingsSnapshot) As Boolean
        ' All three conditions must hold: workflow enabled, UseWorkOrder set, and SystemType equal
        ' to 2 or 3.
        Return snapshot IsNot Nothing AndAlso snapshot.Enabled AndAlso snapshot.UseWorkOrder AndAlso
            (snapshot.SystemType = 2L OrElse snapshot.SystemType = 3L)
    End Function

    Public Shared Function WorkOrdersActive() As Boolean
        ' Applies the same rule as the snapshot overload to the cached snapshot, without its null
        ' check.
        Dim snapshot = Current()
        Return snapshot.Enabled AndAlso snapshot.UseWorkOrder AndAlso
            (snapshot.SystemType = 2L OrElse snapshot.SystemType = 3L)
    End Function

    ''' <summary>
    ''' Resolves the target the same way as Current. An empty target or any exception while opening
    ''' or working returns fallback.
    ''' </summary>
    Private Shared Function WithConnection(Of TResult)(connectionString As String,
                                                       work As Func(Of SqlClient.SqlConnection, TResult),
                                                       fallback As TResult) As TResult
        Dim target = If(String.IsNullOrWhiteSpace(connectionString),
                        SafeCurrentConnectionString(), connectionString.Trim())
        If target = String.Empty Then Return fallback
        Try
            Using connection As New SqlClient.SqlConnection(target)
                connection.Open()
                Return work(connection)
            End Using
        Catch
            Return fallback
        End Try
    End Function

    Private Shared Function SafeCurrentConnectionString() As String
        Try
            ' A null result or a thrown exception both become an empty string, which callers treat
            ' as having no database to reach.
            Return If(SilaOrderWorkflowHost.CurrentConnectionString(), String.Empty).Trim()
        Catch
            Return String.Empty
        End Try
    End Function
End Class
