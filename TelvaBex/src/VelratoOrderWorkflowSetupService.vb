' Plans and applies the switch of a company database to the order workflow. Propose reads the
' current settings, the books (TblSheet rows) and the security groups, and builds an editable
' SetupPlan of BookPlan and GroupPlan entries with a suggested action for each. Execute then
' applies an edited plan inside one serializable transaction held under an application lock. It
' marks or clones books, links groups to books, writes TblProgSetting and applies each group's
' role contract to TblSecurity, then rereads settings to confirm the writes. Propose must run
' first, because Execute relies on the SheetID, source and action it stored in each BookPlan.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class VelratoOrderWorkflowSetupService
    ''' <summary>
    ''' Every member is shared, so the private constructor stops instances from being created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' These three names are base names for cloned books. UniqueBookName appends " 2", " 3" and so
    ''' on when a live book already uses the name.
    ''' </summary>
    Public Const ReceiptInvoiceBookName As String = "فواتير الاستلام"
    Public Const IssueInvoiceBookName As String = "فواتير التسليم"
    Public Const ProductionReceiptBookName As String = "استلام الإنتاج التام"
    ''' <summary>
    ''' These are the purchase-side document types that Propose visits in this order. Each one adds
    ''' at most one BookPlan through AddChainBook. Types 15 and 16 get the stock-aware ordering
    ''' there.
    ''' </summary>
    Private Shared ReadOnly PurchaseChain() As Integer = {13, 18, 16}
    ''' <summary>
    ''' These are the sales-side document types, handled the same way with purchases False. Their
    ''' order-usage count is looked up against order books of type 17.
    ''' </summary>
    Private Shared ReadOnly SalesChain() As Integer = {5, 17, 15}
    ' Workflow permission columns of TblSecurity that a group's role contract may set.
    Public Shared ReadOnly GrantColumns() As String = {"AllowOrderConfirm", "AllowOrderClose", "AllowOrderReopen", "AllowOrderOverdeliver", "AllowOrderApproveLarge", "AllowPurchaseVarianceAccept", "AllowCreateFromOrder", "AllowPermitFromOrder", "AllowPermitOverdeliver", "AllowPermitPrices", "AllowOrderPrice"}

    ''' <summary>
    ''' Exists means the book is already in the workflow and nothing is written for it. Mark is
    ''' handled only by Execute's marking loop, and only for chain books. Create and UseExisting are
    ''' handled only by the permit-invoice and production loops.
    ''' </summary>
    Public Enum BookAction
        Exists
        Mark
        Create
        UseExisting
    End Enum

    ''' <summary>
    ''' Holds one candidate book. SheetID is set for existing books. SourceSheetID, SourceName and
    ''' Prefix are filled only when Action is Create, and the new SheetID is then known only after
    ''' CloneBook runs.
    ''' </summary>
    Public NotInheritable Class BookPlan
        ''' <summary>
        ''' Defaults to True. ActiveBooks also requires the book's side to be enabled on the plan,
        ''' so Include alone does not put a book into Execute.
        ''' </summary>
        Public Property Include As Boolean = True
        Public Property Purchases As Boolean
        Public Property DocumentType As Integer
        Public Property TypeName As String = ""
        Public Property SheetID As Long
        Public Property SourceSheetID As Long
        Public Property SourceName As String = ""
        Public Property Name As String = ""
        Public Property Prefix As String = ""
        Public Property Action As BookAction
        Public Property IsPermitInvoiceBook As Boolean
        Public Property IsProductionBook As Boolean
        ''' <summary>
        ''' Returns the display text for Action. Exists falls into Case Else.
        ''' </summary>
        Public ReadOnly Property State As String
            Get
                Select Case Action
                    Case BookAction.Mark : Return "سيدخل الدورة"
                    Case BookAction.Create : Return "سيُنشأ"
                    Case BookAction.UseExisting : Return "سيُستعمل الموجود"
                    Case Else : Return "موجود"
                End Select
            End Get
        End Property
        Public ReadOnly Property SideCaption As String
            Get
                Return If(Purchases, "المشتريات", "المبيعات")
            End Get
        End Property
    End Class

    Public NotInheritable Class GroupPlan
        Public Property Include As Boolean
        Public Property GroupNo As Long
        Public Property GroupName As String = ""
        Public Property AlreadyGranted As Boolean
        Public Property Role As SilaOrderWorkflowGroupRole
        ''' <summary>
        ''' The getter shows the catalog caption for Role. The setter maps a caption back to its
        ''' role by comparing the trimmed text ordinally with each choice's caption. A null value is
        ''' treated as empty. A caption that matches no choice leaves Role unchanged.
        ''' </summary>
        Public Property RoleCaption As String
            Get
                Return SilaOrderWorkflowRoleCatalog.Caption(Role)
            End Get
            Set(value As String)
                Dim roles() As SilaOrderWorkflowGroupRole = SilaOrderWorkflowRoleCatalog.Choices
                For index As Integer = 0 To roles.Length - 1
                    If String.Equals(SilaOrderWorkflowRoleCatalog.Caption(roles(index)), If(value, String.Empty).Trim(), StringComparison.Ordinal) Then
                        Role = roles(index)
                        Exit For
                    End If
                Next
            End Set
        End Property
        Public ReadOnly Property State As String
            Get
                ' The text depends only on AlreadyGranted and not on Include.
                Return If(AlreadyGranted, "تملك صلاحيات الدورة", "ستُمنح صلاحيات الدورة")
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The defaults enable both sides, fulfilled-based billing, a 1% tolerance and automatic
    ''' permits. Propose overwrites these defaults from the stored settings.
    ''' </summary>
    Public NotInheritable Class SetupPlan
        Public Property Purchases As Boolean = True
        Public Property Sales As Boolean = True
        Public Property BillingPolicy As VelratoOrderBillingPolicy = VelratoOrderBillingPolicy.FromFulfilled
        ''' <summary>
        ''' Execute clamps this value to 0..100 before storing it.
        ''' </summary>
        Public Property VarianceTolerancePercent As Decimal = 1D
        Public Property ApprovalLimit As Decimal
        Public Property AutoPermit As Boolean = True
        Public Property AlreadyEnabled As Boolean
        Public ReadOnly Property Books As New List(Of BookPlan)()
        Public ReadOnly Property Groups As New List(Of GroupPlan)()
        ''' <summary>
        ''' A book is yielded only when Include is set and its side flag is on. For example, when
        ''' Sales is False, the production book (Purchases False) is skipped even if it is included.
        ''' </summary>
        Public Iterator Function ActiveBooks() As IEnumerable(Of BookPlan)
            For Each book In Books
                If book.Include AndAlso If(book.Purchases, Purchases, Sales) Then
                    Yield book
                End If
            Next
        End Function
    End Class

    ''' <summary>
    ''' Execute fills these lists by name and ID while it runs. Summary turns them into a message.
    ''' The lists are built only as the steps commit within the transaction.
    ''' </summary>
    Public NotInheritable Class SetupResult
        Public ReadOnly Property BooksMarked As New List(Of String)()
        Public ReadOnly Property BooksCreated As New List(Of String)()
        Public ReadOnly Property GroupsGranted As New List(Of String)()
        Public ReadOnly Property PermitApprovalGranted As New List(Of String)()
        Public ReadOnly Property PermitApprovalPending As New List(Of String)()
        Public Property ReceiptInvoiceBook As Long
        Public Property IssueInvoiceBook As Long
        Public Property ProductionReceiptBook As Long
        ''' <summary>
        ''' Builds one fixed heading line, plus one line for each non-empty list and a line when
        ''' ProductionReceiptBook is positive. For example, two marked books and nothing else give
        ''' two lines.
        ''' </summary>
        Public Function Summary() As String
            Dim lines As New List(Of String) From {"تم تشغيل دورة الأوامر."}
            If BooksMarked.Count > 0 Then lines.Add("دخلت الدورة: " & String.Join("، ", BooksMarked) & ".")
            If BooksCreated.Count > 0 Then lines.Add("أُنشئ: " & String.Join("، ", BooksCreated) & ".")
            If GroupsGranted.Count > 0 Then lines.Add("مُنحت صلاحيات الدورة لـ: " & String.Join("، ", GroupsGranted) & ".")
            If PermitApprovalGranted.Count > 0 Then lines.Add("مُنح أمين المخزن «اعتماد» إذن الاستلام وإذن التسليم لـ: " & String.Join("، ", PermitApprovalGranted) & ".")
            If PermitApprovalPending.Count > 0 Then lines.Add("لم يُمنح اعتماد الإذن تلقائيًا لـ: " & String.Join("، ", PermitApprovalPending) & "؛ امنحه من «صلاحيات المستخدمين».")
            If ProductionReceiptBook > 0 Then lines.Add("حُفظ «دفتر استلام الإنتاج» في إعدادات الشركة.")
            Return String.Join(Environment.NewLine, lines)
        End Function
    End Class

    ''' <summary>
    ''' Opens its own connection and proposes without a transaction. The connection is closed when
    ''' the plan is returned.
    ''' </summary>
    Public Shared Function Propose(connectionString As String) As SetupPlan
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return Propose(connection, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Reads everything through the given connection, and through the transaction when one is
    ''' passed. It throws before building anything if the schema is not ready.
    ''' </summary>
    Public Shared Function Propose(connection As SqlConnection, transaction As SqlTransaction) As SetupPlan
        Dim settings As SilaOrderWorkflowSettingsSnapshot = VelratoOrderWorkflowSettings.Read(connection, transaction)
        If Not settings.SchemaReady Then Throw New InvalidOperationException("يلزم تحديث قاعدة الشركة قبل تهيئة دورة الأوامر: أعد فتح البرنامج ليطبّق التحديث.")
        ' Keeps the stored tolerance when the workflow is enabled or the stored value is positive,
        ' and uses 1 otherwise. For example, disabled with a stored 0 gives 1, but enabled with a
        ' stored 0 keeps 0.
        Dim plan As New SetupPlan With {.AlreadyEnabled = settings.Enabled, .ApprovalLimit = settings.ApprovalLimit, .AutoPermit = settings.AutoPermit, .VarianceTolerancePercent = If(settings.Enabled OrElse settings.VarianceTolerancePercent > 0D, settings.VarianceTolerancePercent, 1D)}
        ' The stored side flags replace the both-sides default only when they are known and at
        ' least one of them is on. Otherwise both sides stay True.
        If settings.SidesKnown AndAlso (settings.PurchaseSideInCycle OrElse settings.SalesSideInCycle) Then
            plan.Purchases = settings.PurchaseSideInCycle : plan.Sales = settings.SalesSideInCycle
        End If
        ' The production book is resolved first so that its SheetID can be excluded from the
        ' type-16 chain search. When it will be cloned, the function returns 0 and nothing is
        ' excluded.
        Dim productionReceiptSheet As Long = AddProductionReceiptBook(connection, transaction, plan)
        For Each purchaseType In PurchaseChain : AddChainBook(connection, transaction, plan, purchaseType, True, productionReceiptSheet) : Next
        For Each salesType In SalesChain : AddChainBook(connection, transaction, plan, salesType, False, productionReceiptSheet) : Next
        ' Invoice type 2 is treated as the purchase-side receipt book and 1 as the sales-side
        ' issue book. This matches the purchases test in AddPermitInvoiceBook.
        AddPermitInvoiceBook(connection, transaction, plan, 2)
        AddPermitInvoiceBook(connection, transaction, plan, 1)
        ' When the column is missing, Granted is computed as 0, so no group appears to be already
        ' granted.
        Dim permitApprovalAvailable As Boolean = ColumnExists(connection, transaction, "TblSecurity", "AllowOrderConfirm")
        ' A group is suggested when it is group 1, or when it is already linked to a live book of
        ' type 17 or 18. Rows are ordered by GroupNo, so the plan lists groups in that order.
        Dim groupSql As String = "SELECT s.GroupNo, ISNULL(s.GroupName,N'') AS GroupName, " & If(permitApprovalAvailable, "CONVERT(int,ISNULL(s.AllowOrderConfirm,0))", "CONVERT(int,0)") & " AS Granted, CASE WHEN s.GroupNo=1 OR EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet gs JOIN dbo.TblSheet b ON b.SheetID=gs.SheetID WHERE gs.GroupNo=s.GroupNo AND b.DocumentType IN (17,18) AND ISNULL(b.Del,0)<>1) THEN 1 ELSE 0 END AS Suggested FROM dbo.TblSecurity s WHERE s.GroupNo IS NOT NULL ORDER BY s.GroupNo"
        For Each group As DataRow In Query(connection, transaction, groupSql).Rows
            Dim already As Boolean = ToInt(group("Granted")) <> 0
            Dim groupNo As Long = ToLong(group("GroupNo"))
            Dim groupName As String = Convert.ToString(group("GroupName"), CultureInfo.InvariantCulture).Trim
            ' A blank group name falls back to a fixed label followed by the group number.
            If groupName = "" Then groupName = "المجموعة " & groupNo.ToString(CultureInfo.InvariantCulture)
            ' Groups that already hold the grant are never preselected. Group 1 defaults to the
            ' Management role, and all others to None.
            plan.Groups.Add(New GroupPlan With {.GroupNo = groupNo, .GroupName = groupName, .AlreadyGranted = already, .Include = Not already AndAlso ToInt(group("Suggested")) <> 0, .Role = If(groupNo = 1L, SilaOrderWorkflowGroupRole.Management, SilaOrderWorkflowGroupRole.None)})
        Next
        Return plan
    End Function

    ''' <summary>
    ''' Adds at most one book of the given type, and none when no live head-office book exists. A
    ''' book already in the workflow is shown as Exists and not included. A book outside it gets
    ''' Mark, and is included unless it is stock-aware and stops stock.
    ''' </summary>
    Private Shared Sub AddChainBook(connection As SqlConnection, transaction As SqlTransaction, plan As SetupPlan, type As Integer, purchases As Boolean, excludeSheetId As Long)
        ' Prefer a book already in the workflow; for stock books one that moves stock
        ' and is most used by orders; then the main book.
        Dim stockAware As Boolean = type = 15 OrElse type = 16
        ' For stock-aware types, stock-moving books rank first and then the books most used by
        ' orders. UsageOrderSql refers to @ot, which the call below always supplies.
        Dim stockOrder As String = If(stockAware, ", CASE WHEN ISNULL(s.StopFatoraHaraka,0)=0 THEN 0 ELSE 1 END, " & UsageOrderSql("s") & " DESC", "")
        ' The ranking is: in the workflow first, then the stock ordering, then the main book
        ' (SheetID equal to its DocumentType), then the lowest SheetID. @x is always passed, but
        ' it filters only when it is positive. Only BranchID 0 books are candidates.
        Dim existing As DataRow = FirstRow(connection, transaction, "SELECT TOP(1) s.SheetID, ISNULL(s.SheetName,N'') AS SheetName, CONVERT(int,ISNULL(s.OrderWorkflow,0)) AS InWorkflow, CONVERT(int,ISNULL(s.StopFatoraHaraka,0)) AS StopStock FROM dbo.TblSheet s WHERE s.DocumentType=@t AND ISNULL(s.Del,0)<>1 AND ISNULL(s.BranchID,0)=0" & If(excludeSheetId > 0L, " AND s.SheetID<>@x", "") & " ORDER BY CASE WHEN ISNULL(s.OrderWorkflow,0)=1 THEN 0 ELSE 1 END" & stockOrder & ", CASE WHEN s.SheetID=s.DocumentType THEN 0 ELSE 1 END, s.SheetID", "@t", type, "@x", excludeSheetId, "@ot", If(purchases, 18, 17))
        If existing Is Nothing Then Exit Sub
        Dim inWorkflow As Boolean = ToInt(existing("InWorkflow")) <> 0
        ' StopStock is read for every type, but it only counts for the stock-aware ones.
        Dim stockStopped As Boolean = stockAware AndAlso ToInt(existing("StopStock")) <> 0
        plan.Books.Add(New BookPlan With {.Purchases = purchases, .DocumentType = type, .TypeName = SilaDocumentTypeNames.Name(type), .SheetID = ToLong(existing("SheetID")), .Name = Convert.ToString(existing("SheetName"), CultureInfo.InvariantCulture).Trim, .Action = If(inWorkflow, BookAction.Exists, BookAction.Mark), .Include = Not inWorkflow AndAlso Not stockStopped})
    End Sub

    ''' <summary>
    ''' Resolves the receipt (type 2) or issue (type 1) invoice book in four steps, stopping at the
    ''' first match. First a valid configured book (Exists, not included). Then a stock-stopping
    ''' workflow book (UseExisting). Then a stock-stopping book outside the workflow with order
    ''' usage (UseExisting). Otherwise a new clone (Create). When no clone source exists, no entry
    ''' is added.
    ''' </summary>
    Private Shared Sub AddPermitInvoiceBook(connection As SqlConnection, transaction As SqlTransaction, plan As SetupPlan, invoiceType As Integer)
        Dim purchases As Boolean = (invoiceType = 2)
        Dim item As New BookPlan With {.Purchases = purchases, .DocumentType = invoiceType, .IsPermitInvoiceBook = True, .TypeName = If(purchases, "دفتر فواتير الاستلام", "دفتر فواتير التسليم")}
        Dim configuredSheet As Long = VelratoOrderWorkflowSettings.PermitInvoiceBook(connection, transaction, invoiceType)
        If configuredSheet > 0L Then
            ' The configured book counts only if it still has this type, is live, stops stock and
            ' is in the workflow. Otherwise the search falls through to the next steps.
            Dim configured As DataRow = FirstRow(connection, transaction, "SELECT SheetID, ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet WHERE SheetID=@s AND DocumentType=@t AND ISNULL(Del,0)<>1 AND ISNULL(StopFatoraHaraka,0)=1 AND ISNULL(OrderWorkflow,0)=1", "@s", configuredSheet, "@t", invoiceType)
            If configured IsNot Nothing Then
                ' Include is False, so ActiveBooks skips this book and Execute leaves the setting
                ' as it stands.
                item.SheetID = configuredSheet : item.Name = Convert.ToString(configured("SheetName"), CultureInfo.InvariantCulture).Trim : item.Action = BookAction.Exists : item.Include = False : plan.Books.Add(item) : Exit Sub
            End If
        End If
        ' A stock-stopping book of this type that is already in the workflow.
        Dim existing As DataRow = FirstRow(connection, transaction, "SELECT TOP(1) SheetID, ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet WHERE DocumentType=@t AND ISNULL(Del,0)<>1 AND ISNULL(StopFatoraHaraka,0)=1 AND ISNULL(OrderWorkflow,0)=1 AND ISNULL(BranchID,0)=0 ORDER BY SheetID", "@t", invoiceType)
        If existing IsNot Nothing Then
            ' When included, Execute reflags this book through MarkWorkflowBook and stores it as
            ' the configured book.
            item.SheetID = ToLong(existing("SheetID")) : item.Name = Convert.ToString(existing("SheetName"), CultureInfo.InvariantCulture).Trim : item.Action = BookAction.UseExisting : plan.Books.Add(item) : Exit Sub
        End If
        ' Before creating a clone, reuse a stock-stopping book of this type outside
        ' the workflow that already holds order-based invoices.
        Dim unused As DataRow = FirstRow(connection, transaction, "SELECT TOP(1) s.SheetID, ISNULL(s.SheetName,N'') AS SheetName, " & UsageOrderSql("s") & " AS OrderUsage FROM dbo.TblSheet s WHERE s.DocumentType=@t AND ISNULL(s.Del,0)<>1 AND ISNULL(s.BranchID,0)=0 AND ISNULL(s.StopFatoraHaraka,0)=1 AND ISNULL(s.Fatora_Resturant,0)=0 AND ISNULL(s.Fatora_Hotel,0)=0 AND ISNULL(s.OrderWorkflow,0)<>1 ORDER BY OrderUsage DESC, s.SheetID", "@t", invoiceType, "@ot", If(purchases, 18, 17))
        ' TOP(1) is ordered by usage, so a zero in the first row means no candidate has any
        ' order-based invoice. In that case the function goes on to clone.
        If unused IsNot Nothing AndAlso ToInt(unused("OrderUsage")) > 0 Then
            item.SheetID = ToLong(unused("SheetID")) : item.Name = Convert.ToString(unused("SheetName"), CultureInfo.InvariantCulture).Trim : item.Action = BookAction.UseExisting : plan.Books.Add(item) : Exit Sub
        End If
        ' Otherwise clone a plain stock-moving book of this type, preferring the main one.
        Dim source As DataRow = FirstRow(connection, transaction, "SELECT TOP(1) SheetID, ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet WHERE DocumentType=@t AND ISNULL(Del,0)<>1 AND ISNULL(BranchID,0)=0 AND ISNULL(StopFatoraHaraka,0)=0 AND ISNULL(Fatora_Resturant,0)=0 AND ISNULL(Fatora_Hotel,0)=0 ORDER BY CASE WHEN SheetID=DocumentType THEN 0 ELSE 1 END, SheetID", "@t", invoiceType)
        If source IsNot Nothing Then
            ' The clone source must move stock, while the clone itself is later given
            ' StopFatoraHaraka 1. The name and prefix are checked against live books now, at
            ' proposal time.
            item.SourceSheetID = ToLong(source("SheetID")) : item.SourceName = Convert.ToString(source("SheetName"), CultureInfo.InvariantCulture).Trim : item.Name = UniqueBookName(connection, transaction, If(purchases, ReceiptInvoiceBookName, IssueInvoiceBookName)) : item.Prefix = UniquePrefix(connection, transaction, invoiceType) : item.Action = BookAction.Create : plan.Books.Add(item)
        End If
    End Sub

    ''' <summary>
    ''' Applies only when SystemType is 2 or 3, and returns 0 otherwise. It returns the SheetID of
    ''' an existing book it picked, and 0 when it will clone. Every entry it adds starts with
    ''' Include False, so the user has to opt in.
    ''' </summary>
    Private Shared Function AddProductionReceiptBook(connection As SqlConnection, transaction As SqlTransaction, plan As SetupPlan) As Long
        Dim settings As SilaOrderWorkflowSettingsSnapshot = VelratoOrderWorkflowSettings.Read(connection, transaction)
        If settings.SystemType <> 2L AndAlso settings.SystemType <> 3L Then Return 0L
        Dim item As New BookPlan With {.Purchases = False, .DocumentType = 16, .IsProductionBook = True, .TypeName = "دفتر استلام الإنتاج", .Include = False}
        If settings.ProductionSheet > 0L Then
            ' The configured production book is accepted only if it is still live, of type 16 and
            ' in the workflow.
            Dim configured As DataRow = FirstRow(connection, transaction, "SELECT SheetID, ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet WHERE SheetID=@s AND DocumentType=16 AND ISNULL(Del,0)<>1 AND ISNULL(OrderWorkflow,0)=1", "@s", settings.ProductionSheet)
            If configured IsNot Nothing Then
                item.SheetID = settings.ProductionSheet : item.Name = Convert.ToString(configured("SheetName"), CultureInfo.InvariantCulture).Trim : item.Action = BookAction.Exists : plan.Books.Add(item) : Return item.SheetID
            End If
        End If
        Dim existing As DataRow = FirstRow(connection, transaction, "SELECT TOP(1) SheetID, ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet WHERE DocumentType=16 AND ISNULL(Del,0)<>1 AND ISNULL(OrderWorkflow,0)=1 AND ISNULL(BranchID,0)=0 ORDER BY SheetID")
        If existing IsNot Nothing Then
            item.SheetID = ToLong(existing("SheetID")) : item.Name = Convert.ToString(existing("SheetName"), CultureInfo.InvariantCulture).Trim : item.Action = BookAction.UseExisting : plan.Books.Add(item) : Return item.SheetID
        End If
        ' Prefer a stock-moving receipt book already used by orders; otherwise
        ' clone the receipt book most used by orders.
        Dim orderUsage As DataRow = FirstRow(connection, transaction, "SELECT TOP(1) s.SheetID, ISNULL(s.SheetName,N'') AS SheetName, " & UsageOrderSql("s") & " AS OrderUsage FROM dbo.TblSheet s WHERE s.DocumentType=16 AND ISNULL(s.Del,0)<>1 AND ISNULL(s.BranchID,0)=0 AND ISNULL(s.StopFatoraHaraka,0)=0 ORDER BY OrderUsage DESC, s.SheetID", "@ot", 17)
        ' Reusing a book needs at least one order-based invoice. Otherwise the function falls
        ' through to cloning.
        If orderUsage IsNot Nothing AndAlso ToInt(orderUsage("OrderUsage")) > 0 Then
            item.SheetID = ToLong(orderUsage("SheetID")) : item.Name = Convert.ToString(orderUsage("SheetName"), CultureInfo.InvariantCulture).Trim : item.Action = BookAction.UseExisting : plan.Books.Add(item) : Return item.SheetID
        End If
        ' Picks the clone source among all live head-office type-16 books, whether or not they
        ' stop stock. The ranking is order usage, then the main book, then the lowest SheetID.
        ' When none is found, no entry is added.
        Dim importSource As DataRow = FirstRow(connection, transaction, "SELECT TOP(1) s.SheetID, ISNULL(s.SheetName,N'') AS SheetName FROM dbo.TblSheet s WHERE s.DocumentType=16 AND ISNULL(s.Del,0)<>1 AND ISNULL(s.BranchID,0)=0 ORDER BY " & UsageOrderSql("s") & " DESC, CASE WHEN s.SheetID=s.DocumentType THEN 0 ELSE 1 END, s.SheetID", "@ot", 17)
        If importSource Is Nothing Then Return 0L
        ' Returns 0 because the clone has no SheetID until Execute creates it.
        item.SourceSheetID = ToLong(importSource("SheetID")) : item.SourceName = Convert.ToString(importSource("SheetName"), CultureInfo.InvariantCulture).Trim : item.Name = UniqueBookName(connection, transaction, ProductionReceiptBookName) : item.Prefix = UniquePrefix(connection, transaction, 16) : item.Action = BookAction.Create : plan.Books.Add(item) : Return 0L
    End Function

    ''' <summary>
    ''' Validates the plan, runs the shared Execute in a serializable transaction and commits only
    ''' when it returns. If it throws, disposing the uncommitted transaction rolls back every step.
    ''' </summary>
    Public Shared Function Execute(connectionString As String, plan As SetupPlan, actor As Long) As SetupResult
        If plan Is Nothing Then Throw New ArgumentNullException(NameOf(plan))
        ' A plan with neither side enabled is rejected before any connection is opened.
        If Not plan.Purchases AndAlso Not plan.Sales Then Throw New InvalidOperationException("اختر المشتريات أو المبيعات أو الاثنين.")
        Dim result As New SetupResult()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Execute(connection, transaction, plan, actor, result) : transaction.Commit()
            End Using
        End Using
        ' The caches are cleared only after a successful commit, so later reads see the new
        ' settings. Nothing is cleared after a failure.
        VelratoOrderWorkflowSettings.Invalidate() : SilaPermissionEvaluator.Invalidate()
        Return result
    End Function

    ''' <summary>
    ''' Applies the plan inside the caller's transaction, and the caller must commit. The order
    ''' matters: settings, then marking chain books, then role-based book links, then permit books,
    ''' production books, grant columns and storekeeper approval, then the final enabled check.
    ''' </summary>
    Public Shared Sub Execute(connection As SqlConnection, transaction As SqlTransaction, plan As SetupPlan, actor As Long, result As SetupResult)
        ' The application lock below is owned by the transaction, so a transaction is required.
        If transaction Is Nothing Then Throw New InvalidOperationException("يلزم معاملة.")
        ' Takes an exclusive application lock that is released at commit or rollback. This
        ' serializes concurrent setups. A negative result, such as a timeout after 20 seconds,
        ' raises error 51141 and aborts the run.
        Exec(connection, transaction, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource='Velrato:OrderWorkflowSetup',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51141,'ORDER_WORKFLOW_SETUP_BUSY',1;")
        ' Re-validate under the same transaction; the proposal may be stale.
        If Not VelratoOrderWorkflowSettings.Read(connection, transaction).SchemaReady Then Throw New InvalidOperationException("يلزم تحديث قاعدة الشركة قبل تهيئة دورة الأوامر.")
        ' For example, 150 becomes 100 and -5 becomes 0.
        Dim tolerance As Decimal = Math.Min(100D, Math.Max(0D, plan.VarianceTolerancePercent))
        Dim approvalLimit As Decimal = Math.Max(0D, plan.ApprovalLimit)
        ' Updates only the company-wide row (ProgGroupNo 0 or NULL). The final Read(...).Enabled
        ' check at the end confirms that the workflow ended up enabled.
        Exec(connection, transaction, "UPDATE dbo.TblProgSetting SET UseOrderWorkflow=1, OrderApprovalLimit=@l, PurchaseVarianceTolerance=@v WHERE ISNULL(ProgGroupNo,0)=0", "@l", approvalLimit, "@v", tolerance)
        ' OrderAutoPermit is optional in the schema and is written only when the column exists.
        If ColumnExists(connection, transaction, "TblProgSetting", "OrderAutoPermit") Then Exec(connection, transaction, "UPDATE dbo.TblProgSetting SET OrderAutoPermit=@ap WHERE ISNULL(ProgGroupNo,0)=0", "@ap", If(plan.AutoPermit, 1, 0))
        ' Collects the distinct positive numbers of the included groups. They are used to link
        ' marked books here and are passed to MarkWorkflowBook and CloneBook later.
        Dim includedGroups As List(Of Long) = plan.Groups.Where(Function(group) group.Include AndAlso group.GroupNo > 0L).Select(Function(group) group.GroupNo).Distinct().ToList()
        ' A policy outside 1..3 falls back to 1. For example, an enum value of 0 or 4 is stored as
        ' 1.
        Dim billingPolicy As Integer = CInt(plan.BillingPolicy) : If billingPolicy < 1 OrElse billingPolicy > 3 Then billingPolicy = 1
        For Each book In plan.ActiveBooks()
            ' Permit-invoice books and anything not marked Mark are left to the later loops.
            ' Production books never have Mark, so they are skipped here as well.
            If book.IsPermitInvoiceBook OrElse book.Action <> BookAction.Mark Then Continue For
            ' BillingPolicy changes only on order books of type 17 or 18; other books keep their
            ' value, or get 1 when it is NULL. Any row count other than one means the book was
            ' deleted or changed since the proposal, and the throw rolls back the whole run.
            If Exec(connection, transaction, "UPDATE dbo.TblSheet SET OrderWorkflow=1, BillingPolicy=CASE WHEN DocumentType IN (17,18) THEN @p ELSE ISNULL(BillingPolicy,1) END, EditUser=@u, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) WHERE SheetID=@s AND DocumentType=@t AND ISNULL(Del,0)<>1", "@p", billingPolicy, "@u", actor, "@s", book.SheetID, "@t", book.DocumentType) <> 1 Then Throw New InvalidOperationException("الدفتر «" & book.Name & "» لم يعد موجودًا؛ أعد فتح التهيئة.")
            result.BooksMarked.Add(book.Name)
            For Each group In includedGroups
                ' Links only when the group still exists and the link is not there yet, so running
                ' again adds no duplicates.
                Exec(connection, transaction, "IF EXISTS(SELECT 1 FROM dbo.TblSecurity WHERE GroupNo=@g) AND NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet WHERE GroupNo=@g AND SheetID=@s) INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) VALUES(@g,@s)", "@g", group, "@s", book.SheetID)
            Next
        Next
        ' Give each selected group access to the workflow books its role uses.
        For Each group In plan.Groups.Where(Function(item) item.Include AndAlso item.GroupNo > 0L)
            ' Runs after the marking loop, so books marked above are linked by role. Management, None
            ' and any other role get all ten types. Permit and production books marked or cloned
            ' later are instead passed with every included group to MarkWorkflowBook or CloneBook.
            Dim allowedDocumentTypes As String
            Select Case group.Role
                Case SilaOrderWorkflowGroupRole.Sales
                    allowedDocumentTypes = "5,17"
                Case SilaOrderWorkflowGroupRole.Purchases
                    allowedDocumentTypes = "13,18"
                Case SilaOrderWorkflowGroupRole.Storekeeper
                    allowedDocumentTypes = "15,16"
                Case SilaOrderWorkflowGroupRole.Accountant
                    allowedDocumentTypes = "1,2,3,4,17,18"
                Case Else
                    allowedDocumentTypes = "1,2,3,4,5,13,15,16,17,18"
            End Select
            ' Links the group to every live workflow book of the allowed types, including books
            ' that were in the workflow before this run. allowedDocumentTypes is always one of the
            ' fixed lists above, so the inlined IN list holds only numbers. NOT EXISTS prevents
            ' duplicate links.
            Exec(connection, transaction, "IF EXISTS(SELECT 1 FROM dbo.TblSecurity WHERE GroupNo=@g) INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) SELECT @g, b.SheetID FROM dbo.TblSheet b WHERE ISNULL(b.Del,0)<>1 AND ISNULL(b.OrderWorkflow,0)=1 AND b.DocumentType IN (" & allowedDocumentTypes & ") AND NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet gs WHERE gs.GroupNo=@g AND gs.SheetID=b.SheetID)", "@g", group.GroupNo)
        Next
        ' Only included permit-invoice books on an enabled side reach this loop. An Exists book
        ' included by the user is not reflagged, but its SheetID is still saved to the setting
        ' below.
        For Each permitInvoice In plan.ActiveBooks()
            If Not permitInvoice.IsPermitInvoiceBook Then Continue For
            Dim sheetID As Long = permitInvoice.SheetID
            If permitInvoice.Action = BookAction.Create Then
                ' The clone is created stock-stopping, in the workflow and with billing policy 1.
                Dim newValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"StopFatoraHaraka", 1}, {"OrderWorkflow", 1}, {"BillingPolicy", 1}}
                Dim fiscalPrefix As String = If(permitInvoice.Prefix, "").Trim()
                ' The prefix is applied only when it is non-empty, the type supports prefixes and
                ' the column exists. Otherwise the clone gets no numbering values from this code.
                If fiscalPrefix <> "" AndAlso VelratoDocumentNumbering.SupportsPrefix(permitInvoice.DocumentType) AndAlso ColumnExists(connection, transaction, "TblSheet", "NumberPrefix") Then
                    Dim invalid As String = VelratoDocumentNumbering.ValidatePrefix(fiscalPrefix)
                    If invalid <> "" Then Throw New InvalidOperationException(permitInvoice.Name & ": " & invalid)
                    ' Each prefix is validated again here, since it was chosen at proposal time,
                    ' and an invalid one throws. Numbering starts at NextNumber 1 with
                    ' NumberPadding 5.
                    newValues("NumberPrefix") = fiscalPrefix : newValues("NumberPadding") = 5 : newValues("NextNumber") = 1L
                End If
                Dim clone As SilaBookService.CloneResult = SilaBookService.CloneBook(connection, transaction, permitInvoice.SourceSheetID, permitInvoice.Name, newValues, actor, includedGroups)
                ' The new SheetID replaces the planned 0. The result records the name CloneBook
                ' returns.
                sheetID = clone.SheetID : result.BooksCreated.Add(clone.SheetName)
            ElseIf permitInvoice.Action = BookAction.UseExisting Then
                MarkWorkflowBook(connection, transaction, permitInvoice, actor, includedGroups) : result.BooksMarked.Add(permitInvoice.Name)
            End If
            ' sheetID stays 0 only when a Create or UseExisting book had no ID. In that case no
            ' setting is written.
            If sheetID > 0L Then
                Dim settingColumn As String = If(permitInvoice.DocumentType = 2, "OrderReceiptInvoiceSheet", "OrderIssueInvoiceSheet")
                ' The SQL for the value comes from the settings helper and is inlined; the column
                ' is one of two fixed names.
                Exec(connection, transaction, "UPDATE dbo.TblProgSetting SET " & settingColumn & "=" & VelratoOrderWorkflowSettings.PermitInvoiceBookValueSql(sheetID, permitInvoice.DocumentType) & " WHERE ISNULL(ProgGroupNo,0)=0")
                ' Rereads the setting to confirm the write. A mismatch throws and rolls back
                ' everything.
                If VelratoOrderWorkflowSettings.PermitInvoiceBook(connection, transaction, permitInvoice.DocumentType) <> sheetID Then Throw New InvalidOperationException("تعذر حفظ «" & permitInvoice.TypeName & "» في إعدادات الشركة.")
                If permitInvoice.DocumentType = 2 Then result.ReceiptInvoiceBook = sheetID Else result.IssueInvoiceBook = sheetID
            End If
        Next
        ' Works like the permit loop, except that the clone gets only OrderWorkflow 1 and the
        ' target is the production setting.
        For Each productionBook In plan.ActiveBooks()
            If Not productionBook.IsProductionBook Then Continue For
            Dim productionSheet As Long = productionBook.SheetID
            If productionBook.Action = BookAction.Create Then
                Dim newValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"OrderWorkflow", 1}}
                Dim fiscalPrefix As String = If(productionBook.Prefix, "").Trim()
                If fiscalPrefix <> "" AndAlso VelratoDocumentNumbering.SupportsPrefix(productionBook.DocumentType) AndAlso ColumnExists(connection, transaction, "TblSheet", "NumberPrefix") Then
                    Dim invalid As String = VelratoDocumentNumbering.ValidatePrefix(fiscalPrefix)
                    If invalid <> "" Then Throw New InvalidOperationException(productionBook.Name & ": " & invalid)
                    newValues("NumberPrefix") = fiscalPrefix : newValues("NumberPadding") = 5 : newValues("NextNumber") = 1L
                End If
                Dim clone As SilaBookService.CloneResult = SilaBookService.CloneBook(connection, transaction, productionBook.SourceSheetID, productionBook.Name, newValues, actor, includedGroups)
                productionSheet = clone.SheetID : result.BooksCreated.Add(clone.SheetName)
            ElseIf productionBook.Action = BookAction.UseExisting Then
                MarkWorkflowBook(connection, transaction, productionBook, actor, includedGroups) : result.BooksMarked.Add(productionBook.Name)
            End If
            ' When the OrderProductionSheet column is missing, nothing is saved,
            ' ProductionReceiptBook stays 0 and Summary omits that line.
            If productionSheet > 0L AndAlso ColumnExists(connection, transaction, "TblProgSetting", "OrderProductionSheet") Then
                Exec(connection, transaction, "UPDATE dbo.TblProgSetting SET OrderProductionSheet=" & VelratoOrderWorkflowSettings.ProductionBookValueSql(productionSheet) & " WHERE ISNULL(ProgGroupNo,0)=0")
                If VelratoOrderWorkflowSettings.Read(connection, transaction).ProductionSheet <> productionSheet Then Throw New InvalidOperationException("تعذر حفظ «دفتر استلام الإنتاج» في إعدادات الشركة.")
                result.ProductionReceiptBook = productionSheet
            End If
        Next
        ' Apply each selected group's role contract to the workflow permission
        ' columns that exist.
        Dim presentGrantColumns As List(Of String) = GrantColumns.Where(Function(column) ColumnExists(connection, transaction, "TblSecurity", column)).ToList()
        If presentGrantColumns.Count > 0 Then
            ' Deleting contradicting permission rows is attempted only when the
            ' TblSecurityPermission table exists.
            Dim modernPermissionsReady As Boolean = Convert.ToInt32(Scalar(connection, transaction, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSecurityPermission',N'U') IS NULL THEN 0 ELSE 1 END"), CultureInfo.InvariantCulture) = 1
            For Each group In plan.Groups.Where(Function(item) item.Include AndAlso item.GroupNo > 0L)
                ' Maps each column to a nullable value. A column that is absent or Nothing in the
                ' contract is left untouched.
                Dim contract As Dictionary(Of String, Integer?) = SilaOrderWorkflowRoleCatalog.ColumnValues(group.Role)
                ' For example, a contract {AllowOrderConfirm: 1, AllowOrderClose: Nothing} gives
                ' only "AllowOrderConfirm=1". The column names come from GrantColumns, so they are
                ' safe to inline.
                Dim assignments As List(Of String) = presentGrantColumns.Where(Function(column) contract.ContainsKey(column) AndAlso contract(column).HasValue).Select(Function(column) column & "=" & contract(column).Value.ToString(CultureInfo.InvariantCulture)).ToList()
                ' A group counts as granted only when exactly one TblSecurity row was updated. A
                ' missing group adds nothing to the result.
                If assignments.Count > 0 AndAlso Exec(connection, transaction, "UPDATE dbo.TblSecurity SET " & String.Join(", ", assignments) & " WHERE GroupNo=@g", "@g", group.GroupNo) = 1 Then
                    result.GroupsGranted.Add(group.GroupName & " (" & SilaOrderWorkflowRoleCatalog.Caption(group.Role) & ")")
                    ' Remove explicit permission rows of single-column keys that
                    ' contradict the contract value.
                    If modernPermissionsReady Then
                        For Each owned In presentGrantColumns.Where(Function(item) contract.ContainsKey(item) AndAlso contract(item).HasValue)
                            Dim value As Integer = contract(owned).Value
                            ' Covers each permission key whose only legacy field is this column.
                            ' It deletes the group's rows for that key with the opposite value: a
                            ' contract value of 0 removes IsAllowed=1 rows, and 1 removes
                            ' IsAllowed=0 rows.
                            For Each keyDefinition In SilaPermissionCatalog.All.Where(Function(item) item IsNot Nothing AndAlso item.LegacyFields IsNot Nothing AndAlso item.LegacyFields.Length = 1 AndAlso String.Equals(item.LegacyFields(0), owned, StringComparison.OrdinalIgnoreCase))
                                Exec(connection, transaction, "DELETE dbo.TblSecurityPermission WHERE GroupNo=@g AND PermissionKey=@k AND IsAllowed=@a", "@g", group.GroupNo, "@k", keyDefinition.PermissionKey, "@a", If(value = 0, 1, 0))
                            Next
                        Next
                    End If
                End If
            Next
            If result.GroupsGranted.Count > 0 Then
                Dim runtimePublicationReady As Boolean = Convert.ToInt32(Scalar(connection, transaction, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSecurityDataScope',N'U') IS NULL THEN 0 ELSE 1 END"), CultureInfo.InvariantCulture) = 1
                ' When the data-scope table holds a matching not-ready default-principal row, the
                ' stored policy generation is advanced. This happens only when at least one group
                ' was granted.
                If runtimePublicationReady AndAlso Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSecurityDataScope WHERE PrincipalType=1 AND PrincipalID=0 AND ResourceKey=@k AND ProfileReady=0 AND ScopeMode=1", "@k", SilaPermissionPriorPolicy.StorageKey("CG", "", "")), CultureInfo.InvariantCulture) > 0 Then
                    SilaPermissionPriorPolicyStore.AdvanceGeneration(connection, transaction)
                End If
            End If
        End If
        ' Storekeeper groups also get approval of the receipt and issue permits.
        For Each storekeeper In plan.Groups.Where(Function(item) item.Include AndAlso item.GroupNo > 0L AndAlso item.Role = SilaOrderWorkflowGroupRole.Storekeeper)
            GrantStorekeeperPermitApproval(connection, transaction, storekeeper, actor, result)
        Next
        ' The final check covers the whole run. If the workflow does not read back as enabled, the
        ' throw undoes every step of the transaction.
        If Not VelratoOrderWorkflowSettings.Read(connection, transaction).Enabled Then Throw New InvalidOperationException("تعذر تأكيد تشغيل دورة الأوامر.")
    End Sub

    ''' <summary>
    ''' Adds approve rights on the receipt and issue resources to the group's role profile while
    ''' keeping its other keys. Missing tables, a missing default scope, or a profile that cannot be
    ''' read put the group on the pending list. Otherwise it saves, restores the legacy columns and
    ''' verifies by rereading.
    ''' </summary>
    Private Shared Sub GrantStorekeeperPermitApproval(connection As SqlConnection, transaction As SqlTransaction, group As GroupPlan, actor As Long, result As SetupResult)
        ' All four security tables must exist, and a default-principal data-scope row keyed by the
        ' given storage key must be present. Otherwise the result is 0 and approval is left
        ' pending.
        If Convert.ToInt32(Scalar(connection, transaction, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSecurityPermission',N'U') IS NULL OR OBJECT_ID(N'dbo.TblSecurityDataScope',N'U') IS NULL OR OBJECT_ID(N'dbo.TblSecurityAudit',N'U') IS NULL OR OBJECT_ID(N'dbo.TblSecurityMigrationState',N'U') IS NULL OR NOT EXISTS(SELECT 1 FROM dbo.TblSecurityDataScope WHERE PrincipalType=1 AND PrincipalID=0 AND ResourceKey=@k) THEN 0 ELSE 1 END", "@k", SilaPermissionPriorPolicy.StorageKey("CO", "", "")), CultureInfo.InvariantCulture) <> 1 Then
            ' Without the permission tables and a default scope the approval is
            ' left to be granted by hand.
            result.PermitApprovalPending.Add(group.GroupName)
            Return
        End If
        ' A read failure comes back as Nothing, and a profile with no NativeStamp cannot be saved.
        ' Both lead to pending.
        Dim current As SilaPermissionV2Repository.SilaRoleProfileLoadResult = TryReadRoleProfile(connection, transaction, group.GroupNo)
        If current Is Nothing OrElse current.NativeStamp Is Nothing Then
            ' Without a native profile stamp the role profile cannot be saved here.
            result.PermitApprovalPending.Add(group.GroupName) : Return
        End If
        Dim inventoryGrants() As String = {"inventory.receipt", "inventory.issue"}
        Dim resources As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim grants As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim scopes As New Dictionary(Of String, SilaPermissionDataScope)(StringComparer.OrdinalIgnoreCase)
        Dim versions As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For Each resourceKey In inventoryGrants
            ' resources receives every key of the two resources. grants keeps only the keys the
            ' profile already allows, and then the approve key is added. This way the existing
            ' rights are not dropped by the managed save.
            For Each definition In SilaPermissionCatalog.ResourceDefinitions(resourceKey)
                resources.Add(definition.PermissionKey)
                If current.EditorAllowedKeys.Contains(definition.PermissionKey) Then grants.Add(definition.PermissionKey)
            Next
            grants.Add(resourceKey & ".approve")
            Dim currentScope As SilaPermissionDataScope
            ' Keeps the current scope. When there is none, the scope is All if the profile has the
            ' legacy show-all flag, and Own otherwise.
            scopes(resourceKey) = If(current.Scopes.TryGetValue(resourceKey, currentScope), currentScope, If(current.LegacyShowAllForEditor, SilaPermissionDataScope.All, SilaPermissionDataScope.Own))
            Dim currentVersion As Integer
            ' A resource with no stored version is passed as version 0.
            versions(resourceKey) = If(current.ProfileVersions.TryGetValue(resourceKey, currentVersion), currentVersion, 0)
        Next
        ' The legacy compatibility columns keep the values they had before the
        ' role profile is saved.
        Dim compatibilitySnapshot As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' The legacy columns, including ShowAllDocument, are snapshotted before the save so they
        ' can be written back after it.
        Dim compatibilityColumns As List(Of String) = SilaPermissionCatalog.DerivedLegacyColumns.Where(Function(column) ColumnExists(connection, transaction, "TblSecurity", column)).ToList()
        If ColumnExists(connection, transaction, "TblSecurity", "ShowAllDocument") Then compatibilityColumns.Add("ShowAllDocument")
        If compatibilityColumns.Count > 0 Then
            ' The names were checked by ColumnExists; bracket them anyway.
            Dim snapshot As DataRow = FirstRow(connection, transaction, "SELECT " & String.Join(", ", compatibilityColumns.Select(Function(column) "[" & column.Replace("]", "]]") & "]")) & " FROM dbo.TblSecurity WHERE GroupNo=@g", "@g", group.GroupNo)
            ' When the group row is missing, the snapshot stays empty and no restore runs.
            If snapshot IsNot Nothing Then
                For Each column In compatibilityColumns : compatibilitySnapshot(column) = snapshot(column) : Next
            End If
        End If
        SilaPermissionV2Repository.SaveRoleManaged(connection, transaction, group.GroupNo, grants, resources, scopes, inventoryGrants, actor, inventoryGrants, versions, current.NativeStamp)
        If compatibilitySnapshot.Count > 0 Then
            Dim assignments As New List(Of String)()
            Dim parameters As New List(Of Object)()
            ' Builds assignments such as [Col]=@r0 with alternating name and value parameters. A
            ' Nothing value is sent as DBNull.
            For index = 0 To compatibilityColumns.Count - 1
                If Not compatibilitySnapshot.ContainsKey(compatibilityColumns(index)) Then Continue For
                assignments.Add("[" & compatibilityColumns(index).Replace("]", "]]") & "]=@r" & index.ToString(CultureInfo.InvariantCulture))
                parameters.Add("@r" & index.ToString(CultureInfo.InvariantCulture)) : parameters.Add(If(compatibilitySnapshot(compatibilityColumns(index)), DBNull.Value))
            Next
            parameters.Add("@g") : parameters.Add(group.GroupNo)
            Exec(connection, transaction, "UPDATE dbo.TblSecurity SET " & String.Join(", ", assignments) & " WHERE GroupNo=@g", parameters.ToArray())
        End If
        ' Reads the profile again to confirm the save. The group counts as granted only when both
        ' approve keys now appear, and pending otherwise.
        Dim modern As SilaPermissionV2Repository.SilaRoleProfileLoadResult = TryReadRoleProfile(connection, transaction, group.GroupNo)
        If modern IsNot Nothing AndAlso modern.EditorAllowedKeys.Contains("inventory.receipt.approve") AndAlso modern.EditorAllowedKeys.Contains("inventory.issue.approve") Then result.PermitApprovalGranted.Add(group.GroupName) Else result.PermitApprovalPending.Add(group.GroupName)
    End Sub

    ''' <summary>
    ''' Any exception from the read is swallowed and returned as Nothing. Callers treat that as
    ''' approval that cannot be granted here.
    ''' </summary>
    Private Shared Function TryReadRoleProfile(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long) As SilaPermissionV2Repository.SilaRoleProfileLoadResult
        Try
            Return SilaPermissionV2Repository.ReadRoleProfileNative(connection, transaction, groupNo)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Function UsageOrderSql(bookAlias As String) As String
        ' Counts live invoices in the aliased book that came from an order (FatoraGarmetraPayShraID not
        ' 0) whose order book has DocumentType @ot. Every caller must supply @ot. bookAlias is
        ' inlined into the SQL.
        Return "(SELECT COUNT(*) FROM dbo.TblFatora z JOIN dbo.TblSheet os ON os.SheetID=z.FatoraGarmetraDocumentType AND os.DocumentType=@ot WHERE z.DocumentType=" & bookAlias & ".SheetID AND ISNULL(z.Del,0)<>1 AND ISNULL(z.FatoraGarmetraPayShraID,0)<>0)"
    End Function

    ''' <summary>
    ''' Unlike the marking loop, this leaves BillingPolicy unchanged. It throws unless exactly one
    ''' live row of the book's type was updated. It links every given group regardless of role.
    ''' </summary>
    Private Shared Sub MarkWorkflowBook(connection As SqlConnection, transaction As SqlTransaction, book As BookPlan, actor As Long, groups As List(Of Long))
        If Exec(connection, transaction, "UPDATE dbo.TblSheet SET OrderWorkflow=1, EditUser=@u, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) WHERE SheetID=@s AND DocumentType=@t AND ISNULL(Del,0)<>1", "@u", actor, "@s", book.SheetID, "@t", book.DocumentType) <> 1 Then Throw New InvalidOperationException("الدفتر «" & book.Name & "» لم يعد موجودًا؛ أعد فتح التهيئة.")
        For Each group In groups
            Exec(connection, transaction, "IF EXISTS(SELECT 1 FROM dbo.TblSecurity WHERE GroupNo=@g) AND NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet WHERE GroupNo=@g AND SheetID=@s) INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) VALUES(@g,@s)", "@g", group, "@s", book.SheetID)
        Next
    End Sub

    ''' <summary>
    ''' Only live books are compared. For example, if the base name and "base 2" are both taken, the
    ''' result is "base 3".
    ''' </summary>
    Private Shared Function UniqueBookName(connection As SqlConnection, transaction As SqlTransaction, baseName As String) As String
        Dim result As String = baseName : Dim suffix As Integer = 2
        While Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetName=@n AND ISNULL(Del,0)<>1", "@n", result), CultureInfo.InvariantCulture) > 0
            result = baseName & " " & suffix.ToString(CultureInfo.InvariantCulture) : suffix += 1
        End While
        Return result
    End Function

    ''' <summary>
    ''' Returns an empty string when the type does not support prefixes. Suggestions start at suffix
    ''' 2 and count up while a live book uses the prefix. Without the NumberPrefix column, the first
    ''' suggestion is returned unchecked.
    ''' </summary>
    Private Shared Function UniquePrefix(connection As SqlConnection, transaction As SqlTransaction, documentType As Integer) As String
        If Not VelratoDocumentNumbering.SupportsPrefix(documentType) Then Return ""
        Dim hasPrefix As Boolean = ColumnExists(connection, transaction, "TblSheet", "NumberPrefix") : Dim suffix As Integer = 2
        Dim result As String = VelratoDocumentNumbering.SuggestPrefix(documentType, "", suffix)
        While hasPrefix AndAlso Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSheet WHERE NumberPrefix=@p AND ISNULL(Del,0)<>1", "@p", result), CultureInfo.InvariantCulture) > 0
            suffix += 1 : result = VelratoDocumentNumbering.SuggestPrefix(documentType, "", suffix)
        End While
        Return result
    End Function

    ''' <summary>
    ''' COL_LENGTH returns NULL when the table or column is missing, and Scalar passes that on as
    ''' DBNull. The table name is always prefixed with dbo.
    ''' </summary>
    Private Shared Function ColumnExists(connection As SqlConnection, transaction As SqlTransaction, table As String, column As String) As Boolean
        Return Not IsDBNull(Scalar(connection, transaction, "SELECT COL_LENGTH(@t,@c)", "@t", "dbo." & table, "@c", column))
    End Function

    ''' <summary>
    ''' pairs alternates a parameter name and a value, and a trailing unpaired item is ignored. A
    ''' Nothing value is sent as DBNull. Every command has a 120-second timeout and runs in the
    ''' given transaction.
    ''' </summary>
    Private Shared Function NewCommand(connection As SqlConnection, transaction As SqlTransaction, sql As String, pairs() As Object) As SqlCommand
        Dim command As New SqlCommand(sql, connection, transaction) With {.CommandTimeout = 120}
        If pairs IsNot Nothing Then
            For index As Integer = 0 To pairs.Length - 2 Step 2 : command.Parameters.AddWithValue(CStr(pairs(index)), If(pairs(index + 1), DBNull.Value)) : Next
        End If
        Return command
    End Function

    Private Shared Function Query(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray pairs() As Object) As DataTable
        Using command As SqlCommand = NewCommand(connection, transaction, sql, pairs)
            ' Uses the invariant locale so that converting values does not depend on the machine's
            ' culture.
            Dim table As New DataTable() With {.Locale = CultureInfo.InvariantCulture}
            Using adapter As New SqlDataAdapter(command) : adapter.Fill(table) : End Using
            Return table
        End Using
    End Function

    Private Shared Function FirstRow(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray pairs() As Object) As DataRow
        ' Returns Nothing when the query returns no rows, and callers test for that.
        Dim table As DataTable = Query(connection, transaction, sql, pairs) : Return If(table.Rows.Count > 0, table.Rows(0), Nothing)
    End Function

    Private Shared Function Scalar(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray pairs() As Object) As Object
        ' A null result, such as from no rows, becomes DBNull, so callers can test IsDBNull in
        ' every case.
        Using command As SqlCommand = NewCommand(connection, transaction, sql, pairs) : Return If(command.ExecuteScalar(), DBNull.Value) : End Using
    End Function

    Private Shared Function Exec(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray pairs() As Object) As Integer
        ' Returns the affected-row count. Execute and MarkWorkflowBook compare it with 1 to detect
        ' books or groups that have disappeared.
        Using command As SqlCommand = NewCommand(connection, transaction, sql, pairs) : Return command.ExecuteNonQuery() : End Using
    End Function

    Private Shared Function ToLong(value As Object) As Long
        ' Nothing and DBNull both become 0. This is why a 0 SheetID means no book throughout the
        ' class.
        Return If(value Is Nothing OrElse IsDBNull(value), 0L, Convert.ToInt64(value, CultureInfo.InvariantCulture))
    End Function
    Private Shared Function ToInt(value As Object) As Integer
        Return If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt32(value, CultureInfo.InvariantCulture))
    End Function
End Class
