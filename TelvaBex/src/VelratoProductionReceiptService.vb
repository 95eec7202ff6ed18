' Creates, or finds, the single production receipt document for a work order. CreateDraft
' validates the request and opens one serializable transaction. There it re-reads the locked work
' order and returns any existing receipt found by FindReceipt. Otherwise it validates the sheet,
' its numbering table, the unit, the expiry date, the referenced records and the cost, then
' allocates a number and inserts one header and one movement line. It also refreshes stock and
' applies work-order tags before committing. RequireReceiptAccess gates every entry point, and
' user history is published only after a new receipt commits.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

''' <summary>
''' Data contract for goods received against a completed production work order.
''' </summary>
Public NotInheritable Class VelratoProductionReceiptRequest
    ''' <summary>
    ''' The receipt sheet to use, which ReadSheet must accept for UserNumber.
    ''' </summary>
    Public Property SheetID As Long
    Public Property WorkOrderID As Long
    Public Property TreeID As Long
    ''' <summary>
    ''' 0 skips the cost-center existence check.
    ''' </summary>
    Public Property TreeCostID As Long
    Public Property StoreID As Long
    Public Property CurrencyID As Long
    ''' <summary>
    ''' 0 disables the sheet group filter in ReadSheet.
    ''' </summary>
    Public Property UserNumber As Long
    Public Property ItemID As Long
    Public Property UnitID As Long
    ''' <summary>
    ''' Must equal the unit's UnitKmia in the database.
    ''' </summary>
    Public Property UnitFactor As Decimal
    Public Property Quantity As Decimal
    ''' <summary>
    ''' Must equal Quantity × UnitFactor rounded to 3 places; 2.5 × 12 requires 30.000.
    ''' </summary>
    Public Property BaseQuantity As Decimal
    ''' <summary>
    ''' Must equal the work order's approved journal cost exactly, after rounding to 3 places; may
    ''' be 0.
    ''' </summary>
    Public Property Total As Decimal
    Public Property ItemName As String
    Public Property WorkOrderName As String
    ''' <summary>
    ''' Required when the item tracks expiry, and ignored otherwise.
    ''' </summary>
    Public Property ExpiryDate As Date?
End Class

''' <summary>
''' Workflow snapshot of a production receipt.
''' </summary>
Public NotInheritable Class VelratoProductionReceiptResult
    Public Property FatoraID As Long
    Public Property SheetID As Long
    Public Property SheetName As String
    ''' <summary>
    ''' True only when DocumentWait is 0; a null DocumentWait is read as 1, meaning pending.
    ''' </summary>
    Public Property IsApproved As Boolean
    ''' <summary>
    ''' True when FindReceipt returned an existing document, and False when CreateDraft inserted a
    ''' new one.
    ''' </summary>
    Public Property WasExisting As Boolean
End Class

''' <summary>
''' Guarded persistence boundary for production work-order receipts.
'''
''' Existing posting code owns stock mutation details, so this service composes its
''' atomic operations into one SQL transaction and validates the ambiguous business
''' edge cases instead of copying those stored-procedure calls into the UI.
''' </summary>
Public NotInheritable Class VelratoProductionReceiptService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Throws unless the legacy receipt permission allows execution. A store check applies only
    ''' when storeID &gt; 0 and the user row has both columns. A user whose assigned store is above
    ''' 0 and whose ChangeStore value is 0 may use only that store.
    ''' </summary>
    Private Shared Sub RequireReceiptAccess(storeID As Long)
        If Not SilaPermissionEvaluator.EvaluateLegacyPermission("BarFatoraEstelam", False).ExecuteAllowed Then Throw New UnauthorizedAccessException("ليس لديك صلاحية استلام الإنتاج.")
        If storeID > 0 AndAlso UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("StoreID") AndAlso UserDr.Table.Columns.Contains("ChangeStore") Then
            Dim assignedStoreID = CLng(OBJ.ToDec(UserDr("StoreID"), Nothing))
            If assignedStoreID > 0 AndAlso CObj(OBJ.ToDec(UserDr("ChangeStore"), Nothing)) = 0 AndAlso assignedStoreID <> storeID Then Throw New UnauthorizedAccessException("مخزن استلام الإنتاج خارج نطاق صلاحيات المستخدم.")
        End If
    End Sub

    Public Shared Function FindReceipt(connectionString As String, workOrderID As Long, userNumber As Long) As VelratoProductionReceiptResult
        ' Store 0 checks only the general permission; the store check runs later against the
        ' receipt found.
        RequireReceiptAccess(0)
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' No transaction is passed here, so no lock hints are added.
            Return FindReceipt(connection, Nothing, workOrderID, userNumber)
        End Using
    End Function

    Private Shared Function FindReceipt(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, workOrderID As Long, userNumber As Long) As VelratoProductionReceiptResult
        ' Inside CreateDraft's transaction the hints keep the matched header rows locked until
        ' commit or rollback.
        Dim lockSuffix As String = If(transaction Is Nothing, "", " WITH(UPDLOCK,HOLDLOCK)")
        Dim receipts As DataTable = SilaStockMutationSql.Query(connection, transaction, "SELECT f.FatoraID,f.DocumentType,f.StoreID,s.SheetName,ISNULL(f.DocumentWait,1) DocumentWait FROM dbo.TblFatora f" & lockSuffix & " JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.GarmetraAmalID=@work AND s.DocumentType=16 AND ISNULL(f.Del,0)<>1", "@work", workOrderID)
        If receipts.Rows.Count = 0 Then Return Nothing
        ' Several receipts for one work order are treated as an error rather than picking one.
        If receipts.Rows.Count <> 1 Then Throw New InvalidOperationException("يوجد أكثر من مستند استلام لأمر العمل. راجع المستندات قبل المتابعة.")
        Dim row As DataRow = receipts.Rows(0)
        ' The store check is applied to the store of the receipt found.
        RequireReceiptAccess(CLng(OBJ.ToDec(row("StoreID"), Nothing)))
        Dim sheetID As Long = Convert.ToInt64(row("DocumentType"))
        ' Called only to throw when the sheet is unusable for this user; the returned row is
        ' ignored.
        ReadSheet(connection, transaction, sheetID, userNumber)
        Return New VelratoProductionReceiptResult With {
            .FatoraID = Convert.ToInt64(row("FatoraID")),
            .SheetID = sheetID,
            .SheetName = Convert.ToString(row("SheetName")),
            .IsApproved = Convert.ToInt64(row("DocumentWait")) = 0,
            .WasExisting = True}
    End Function

    Private Shared Function ReadSheet(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, sheetID As Long, userNumber As Long) As DataRow
        ' When @user is non-zero, the sheet must belong to one of the user's role groups; HOLDLOCK
        ' holds the sheet row until the transaction ends.
        Dim sheets As DataTable = SilaStockMutationSql.Query(connection, transaction, "SELECT s.SheetID,s.SheetName,s.TblNoName FROM dbo.TblSheet s WITH(HOLDLOCK) WHERE s.SheetID=@sheet AND s.DocumentType=16 AND ISNULL(s.Del,0)<>1 AND (@user=0 OR s.SheetID IN(SELECT gs.SheetID FROM dbo.TblGroupAndSheet gs WHERE gs.GroupNo IN(" & VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(userNumber) & ")))", "@sheet", sheetID, "@user", userNumber)
        If sheets.Rows.Count <> 1 Then Throw New InvalidOperationException("دفتر استلام الإنتاج غير متاح أو لا تملك صلاحية استخدامه.")
        Return sheets.Rows(0)
    End Function

    ''' <summary>Creates pending goods received.</summary>
    Public Shared Function CreateDraft(connectionString As String, request As VelratoProductionReceiptRequest, Optional beforeCommit As Action = Nothing) As VelratoProductionReceiptResult
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        RequireReceiptAccess(request.StoreID)
        If request.SheetID <= 0 OrElse request.WorkOrderID <= 0 OrElse request.ItemID <= 0 OrElse
            request.UnitID <= 0 OrElse request.StoreID <= 0 OrElse request.TreeID <= 0 OrElse request.CurrencyID <= 0 OrElse
            request.UnitFactor <= 0D OrElse request.Quantity <= 0D OrElse request.BaseQuantity <= 0D OrElse request.Total < 0D Then
            Throw New ArgumentException("بيانات أمر العمل أو المخزن أو الوحدة أو الكمية غير صالحة.")
        End If
        ' AwayFromZero rounding must match what the caller used; a quantity of 2.5 at factor 12
        ' passes only with BaseQuantity 30.
        If Decimal.Round(request.Quantity * request.UnitFactor, 3, MidpointRounding.AwayFromZero) <> request.BaseQuantity Then
            Throw New ArgumentException("كمية الاستلام لا تطابق معامل الوحدة. احفظ بيانات أمر العمل ثم أعد المحاولة.")
        End If
        ' This one timestamp supplies the document date, save time, RecNote and the expiry lower
        ' bound.
        Dim create As DateTime = DateTime.Now
        ' Captured before the transaction; DocumentID is filled in after commit.
        Dim userHistory As VelratoUserHistoryBatchEntry = TelvaBexModule.CaptureUserHistoryEntry(request.SheetID, 0, "استلام إنتاج", "إنشاء استلام إنتاج معلق من أمر العمل " & request.WorkOrderID & " - " & request.WorkOrderName)
        userHistory.UserNumber = request.UserNumber
        Dim result As VelratoProductionReceiptResult
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' UPDLOCK,HOLDLOCK on the work order row make concurrent drafts for the same
                    ' order wait, so the existence check below cannot race.
                    Dim work As DataTable = SilaStockMutationSql.Query(connection, transaction, "SELECT ItemID,UnitID,StoreID,GarmetraAmalType FROM dbo.TblGarmetraAmal WITH(UPDLOCK,HOLDLOCK) WHERE GarmetraAmalID=@work AND ISNULL(Del,0)<>1", "@work", request.WorkOrderID)
                    If work.Rows.Count <> 1 Then Throw New InvalidOperationException("أمر العمل غير موجود أو رقمه مكرر.")
                    Dim workRow As DataRow = work.Rows(0)
                    ' Item, unit and store must still match what the caller loaded, and
                    ' GarmetraAmalType must be 0.
                    If Convert.ToInt64(workRow("ItemID")) <> request.ItemID OrElse Convert.ToInt64(workRow("UnitID")) <> request.UnitID OrElse
                        Convert.ToInt64(workRow("StoreID")) <> request.StoreID OrElse Convert.ToInt64(workRow("GarmetraAmalType")) <> 0 Then
                        Throw New InvalidOperationException("تغيرت بيانات أمر العمل. احفظه وأعد تحميله قبل إنشاء الاستلام.")
                    End If

                    ' Returning an existing receipt makes repeated calls return that receipt, not
                    ' a second one. This path returns before history is published.
                    result = FindReceipt(connection, transaction, request.WorkOrderID, request.UserNumber)
                    If result IsNot Nothing Then
                        SilaStockMutationSql.Commit(transaction)
                        Return result
                    End If

                    Dim sheetRow As DataRow = ReadSheet(connection, transaction, request.SheetID, request.UserNumber)
                    Dim tableName As String = Convert.ToString(sheetRow("TblNoName")).Trim()
                    ' The name is concatenated into SQL below, so only TblFatoraEstelamNo with an
                    ' optional _digits suffix is accepted; TblFatoraEstelamNo_3 passes.
                    If Not Regex.IsMatch(tableName, "\ATblFatoraEstelamNo(?:_[0-9]+)?\z", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then Throw New InvalidOperationException("جدول ترقيم دفتر استلام الإنتاج غير صالح.")
                    ' The numbering table must have an identity FatoraID, because the insert below
                    ' reads the new number from it.
                    If Not SilaStockMutationSql.Exists(connection, transaction, "SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(@table) AND name=N'FatoraID' AND is_identity=1", "@table", "dbo." & tableName) Then Throw New InvalidOperationException("ترقيم دفتر الاستلام لا يحتوي على هوية صحيحة.")

                    Dim unit As DataTable = SilaStockMutationSql.Query(connection, transaction, "SELECT u.UnitKmia,ISNULL(i.ItemHasSlahia,0) ItemHasSlahia,ISNULL(i.ItemHasSerialNumber,0) ItemHasSerialNumber FROM dbo.TblUnity u WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) ON i.ItemID=u.ItemID WHERE u.UnitID=@unit AND u.ItemID=@item AND ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemStopHaraka,0)<>1", "@unit", request.UnitID, "@item", request.ItemID)
                    ' The factor must still match exactly, and the item must be neither deleted
                    ' nor stopped.
                    If unit.Rows.Count <> 1 OrElse Decimal.Compare(Convert.ToDecimal(unit.Rows(0)("UnitKmia")), request.UnitFactor) <> 0 Then Throw New InvalidOperationException("وحدة المنتج أو معاملها تغيرت، أو تم إيقاف حركة الصنف.")
                    ' Serial-tracked products cannot be received here, since this path writes no
                    ' serials.
                    If Convert.ToInt64(unit.Rows(0)("ItemHasSerialNumber")) <> 0 Then Throw New InvalidOperationException("المنتج يتطلب أرقامًا تسلسلية؛ أدخلها من شاشة الاستلام قبل إكمال أمر العمل.")
                    Dim hasExpiry As Boolean = Convert.ToInt64(unit.Rows(0)("ItemHasSlahia")) <> 0
                    If hasExpiry AndAlso Not request.ExpiryDate.HasValue Then Throw New InvalidOperationException("المنتج له تاريخ صلاحية؛ أدخل تاريخ الصلاحية عند إنجاز أمر العمل.")
                    ' An expiry more than a year before today fails: thirteen months ago is
                    ' rejected and eleven months ago passes.
                    If hasExpiry AndAlso request.ExpiryDate.Value.Date < create.Date.AddYears(-1) Then Throw New InvalidOperationException("تاريخ الصلاحية قديم جدًا؛ راجع التاريخ المدخل.")

                    ' Anonymous rows let one loop run each existence check; only the tree check
                    ' also excludes deleted rows.
                    For Each requiredReference In {
                        New With {.Sql = "SELECT 1 FROM dbo.TblStore WITH(HOLDLOCK) WHERE StoreID=@id", .ID = request.StoreID},
                        New With {.Sql = "SELECT 1 FROM dbo.TblTree WITH(HOLDLOCK) WHERE TreeID=@id AND ISNULL(Del,0)<>1", .ID = request.TreeID},
                        New With {.Sql = "SELECT 1 FROM dbo.TblCurrency WITH(HOLDLOCK) WHERE CurrID=@id", .ID = request.CurrencyID}}
                        If Not SilaStockMutationSql.Exists(connection, transaction, requiredReference.Sql, "@id", requiredReference.ID) Then Throw New InvalidOperationException("المخزن أو حساب التشغيل أو العملة غير موجود.")
                    Next
                    If request.TreeCostID <> 0 AndAlso Not SilaStockMutationSql.Exists(connection, transaction, "SELECT 1 FROM dbo.TblTreeCost WITH(HOLDLOCK) WHERE TreeCostID=@id", "@id", request.TreeCostID) Then Throw New InvalidOperationException("مركز التكلفة غير موجود.")
                    ' Cost is ma minus da over approved, non-deleted journal rows for the order,
                    ' rounded to 3 places; rows totalling 150.0004 give 150.000.
                    Dim workCost As Decimal = Decimal.Round(Convert.ToDecimal(SilaStockMutationSql.Scalar(connection, transaction, "SELECT ISNULL(SUM(ma-da),0) FROM dbo.TblQaid WITH(HOLDLOCK) WHERE GarmetraAmalID=@work AND ISNULL(DocumentWait,1)<>1 AND ISNULL(Del,0)<>1", "@work", request.WorkOrderID)), 3, MidpointRounding.AwayFromZero)
                    If Decimal.Compare(workCost, request.Total) <> 0 Then Throw New InvalidOperationException("تغيرت تكلفة أمر العمل. أعد حساب التكلفة ثم أنشئ الاستلام.")

                    ' The identity insert allocates the document number, and OUTPUT into a table
                    ' variable returns it to the caller.
                    Dim receiptID As Long = Convert.ToInt64(SilaStockMutationSql.Scalar(connection, transaction, "DECLARE @ids TABLE(ID bigint); INSERT dbo." & SilaStockMutationSql.Quote(tableName) & "(SaveUser) OUTPUT INSERTED.FatoraID INTO @ids VALUES(@user); SELECT ID FROM @ids;", "@user", request.UserNumber))
                    If receiptID <= 0 Then Throw New InvalidOperationException("لم يتم الحصول على رقم مستند الاستلام.")
                    ' The guard stops reuse of a number within the sheet. The header is saved
                    ' pending (DocumentWait 1) at rate 1, with TreeCostID reused as From/To and
                    ' Total copied to every total column.
                    SilaStockMutationSql.Execute(connection, transaction, "IF EXISTS(SELECT 1 FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet) THROW 51000,N'رقم المستند مستخدم في الدفتر.',1; INSERT dbo.TblFatora(FatoraID,DocumentType,TreeID,TreeCostID,GarmetraAmalID,FromTreeCostID,ToTreeCostID,DocumentDate,DocumentWait,StoreID,SaveUser,SaveDate,SaveTime,CurrID,CurrSarf,Del,FatoraTotal,FatoraAlsafy,FatoraAlbaqy,CurrFatoraTotal,CurrFatoraAlsafy,CurrFatoraAlbaqy) VALUES(@id,@sheet,@tree,@cost,@work,@cost,@cost,@day,1,@store,@user,@day,@time,@currency,1,0,@total,@total,@total,@total,@total,@total); IF @@ROWCOUNT<>1 THROW 51000,N'لم يتم حفظ رأس الاستلام.',1;", "@id", receiptID, "@sheet", request.SheetID, "@tree", request.TreeID, "@cost", request.TreeCostID, "@work", request.WorkOrderID, "@day", create.Date, "@time", create.TimeOfDay, "@store", request.StoreID, "@user", request.UserNumber, "@currency", request.CurrencyID, "@total", request.Total)
                    ' Per entered unit; Total 150 over Quantity 2.5 gives 60.000.
                    Dim price As Decimal = Decimal.Round(request.Total / request.Quantity, 3, MidpointRounding.AwayFromZero)
                    ' Per base unit; Total 150 over BaseQuantity 30 gives 5.000.
                    Dim baseCost As Decimal = Decimal.Round(request.Total / request.BaseQuantity, 3, MidpointRounding.AwayFromZero)
                    ' KmiaShra carries the base quantity and KmiaPay is 0, so the line counts as
                    ' incoming stock.
                    SilaStockMutationSql.Execute(connection, transaction, "INSERT dbo.TblFatoraHaraka(FatoraID,DocumentType,TreeCostID,GarmetraAmalID,ItemID,ItemName,UnitID,UnitKmia,FatoraKmia,Kmia,KmiaShra,KmiaPay,CurrSar,Sar,Sum,ItemCost,Note,RecNote,CurrID,CurrSarf,StoreID,HideRow) VALUES(@id,@sheet,@cost,@work,@item,@name,@unit,@factor,@quantity,@base,@base,0,@price,@price,@total,@baseCost,N'',@note,@currency,1,@store,0); IF @@ROWCOUNT<>1 THROW 51000,N'لم يتم حفظ حركة الاستلام.',1;", "@id", receiptID, "@sheet", request.SheetID, "@cost", request.TreeCostID, "@work", request.WorkOrderID, "@item", request.ItemID, "@name", If(request.ItemName, ""), "@unit", request.UnitID, "@factor", request.UnitFactor, "@quantity", request.Quantity, "@base", request.BaseQuantity, "@price", price, "@total", request.Total, "@baseCost", baseCost, "@note", create.ToString("yyMMddHHmmss", Globalization.CultureInfo.InvariantCulture), "@currency", request.CurrencyID, "@store", request.StoreID)
                    ' Expiry is set by a separate update only for expiry-tracked items, matched on
                    ' document, sheet and item.
                    If hasExpiry Then SilaStockMutationSql.Execute(connection, transaction, "UPDATE dbo.TblFatoraHaraka SET SlahiaDate=@expiry WHERE FatoraID=@id AND DocumentType=@sheet AND ItemID=@item", "@expiry", request.ExpiryDate.Value.Date, "@id", receiptID, "@sheet", request.SheetID, "@item", request.ItemID)
                    ' Stock is refreshed for this item and store inside the same transaction, so
                    ' it rolls back with the receipt.
                    SilaInventoryAtomicOperations.RefreshStock(request.ItemID, request.StoreID, connection, transaction, True)
                    SilaDimensionTags.ApplyWorkOrderProjectToInvoice(connection, transaction, receiptID, request.SheetID, request.WorkOrderID)
                    ' Runs just before commit; an exception here rolls the whole receipt back.
                    If beforeCommit IsNot Nothing Then beforeCommit()

                    SilaStockMutationSql.Commit(transaction)
                    result = New VelratoProductionReceiptResult With {.FatoraID = receiptID, .SheetID = request.SheetID, .SheetName = Convert.ToString(sheetRow("SheetName")), .IsApproved = False, .WasExisting = False}
                Catch
                    ' A failing rollback is ignored so that the original exception is the one
                    ' rethrown.
                    Try
                        transaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
        userHistory.DocumentID = result.FatoraID
        ' Runs after commit on a separate connection string, so a failure here leaves the receipt
        ' saved.
        SilaStockMutationSql.PublishHistory(connectionString, userHistory)
        Return result
    End Function
End Class
