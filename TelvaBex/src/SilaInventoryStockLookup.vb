' Records, when created, whether the current user may see stock in every store or only in one work
' store, and builds SQL for an item's per-store balance limited to those stores. Every use checks
' IsCurrent, which compares the captured connection, user, permission identity and grant with
' their current values. When the lookup is stale, BalanceQuery throws and StorePredicate matches
' no store. Reserved quantities are added only when the user also holds the inventory balance
' permission.
Imports System.Globalization

Friend NotInheritable Class SilaInventoryStockLookup
    Friend Const PermissionKey As String = "inventory.crossbranchstocklookup.access"
    Friend ReadOnly WorkStoreID As Long
    Friend ReadOnly CanViewAllStores As Boolean
    Private ReadOnly _identity As String

    Private Sub New(requestedStoreID As Long)
        ' Negative store ids are clamped to 0.
        Me.WorkStoreID = Math.Max(0L, requestedStoreID)
        _identity = CurrentIdentity()
        CanViewAllStores = CurrentGrant()
    End Sub
    Friend Shared Function Capture(requestedStoreID As Long) As SilaInventoryStockLookup
        Return New SilaInventoryStockLookup(requestedStoreID)
    End Function

    Friend Shared Function CurrentGrant() As Boolean
        Return SilaPermissionEvaluator.Evaluate(PermissionKey, False).ExecuteAllowed
    End Function

    Private Shared Function CurrentIdentity() As String
        Return String.Join("|", {TelvaBexModule.OBJ.SQLconn.ConnectionString,
                                 VelratoWorkspaceAuthorizationService.CurrentUserNumber().ToString(CultureInfo.InvariantCulture),
                                 VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()})
    End Function

    ''' <summary>
    ''' Stale when the connection, user or permission identity has changed, or when the cross-store
    ''' grant now evaluates differently from the value captured at construction.
    ''' </summary>
    Friend Function IsCurrent() As Boolean
        Return String.Equals(_identity, CurrentIdentity(), StringComparison.Ordinal) AndAlso
               CanViewAllStores = CurrentGrant()
    End Function

    ''' <summary>
    ''' Store 0 is allowed only when it is the work store; a positive store needs to be the work
    ''' store or the all-stores grant. Example: WorkStoreID 5 without the grant allows only 5, and
    ''' with the grant allows every positive id.
    ''' </summary>
    Friend Function AllowsBalanceStore(storeID As Long) As Boolean
        Return IsCurrent() AndAlso storeID >= 0L AndAlso
               (storeID = WorkStoreID OrElse (storeID > 0L AndAlso CanViewAllStores))
    End Function
    ''' <summary>يبني رصيد الصنف حسب نطاق المستخدم وورش الاعتماد المؤهلة فقط.</summary>
    Friend Function BalanceQuery(itemID As Long) As String
        ' itemID must be positive and is formatted invariantly, so only digits reach the SQL text.
        If itemID <= 0L OrElse Not IsCurrent() Then Throw New UnauthorizedAccessException("تغير نطاق عرض الرصيد؛ أعد فتح البحث.")
        Dim item As String = itemID.ToString(CultureInfo.InvariantCulture)
        Dim workStore As String = WorkStoreID.ToString(CultureInfo.InvariantCulture)
        ' Reserved columns default to zero so the result has the same shape whether or not the
        ' balance permission is held.
        Dim reservedColumns As String = ",CAST(0 AS decimal(18,3)) AS StoreMelsavelHajez," &
                                        "CAST(0 AS decimal(18,3)) AS StoreMelsavelTempShra"
        Dim reservedJoins As String = String.Empty
        If SilaPermissionEvaluator.Evaluate("inventory.balance.access", False).ExecuteAllowed Then
            Dim branchScope As String = VelratoBranchScope.DocumentCondition("f.BranchID")
            Dim salesRows As String = SilaInventoryReportQueryPolicy.ResourceRowsPredicate("sales.invoice", "f.DocumentType", "f.SaveUser", Nothing)
            Dim purchaseRows As String = SilaInventoryReportQueryPolicy.ResourceRowsPredicate("purchases.order", "f.DocumentType", "f.SaveUser", Nothing)
            ' Shared FROM and WHERE for both reservation subqueries: lines for this item in the
            ' work store only, excluding documents whose DocumentWait or Del is 1, limited to the
            ' user's branch scope.
            Dim reserveBase As String = " FROM TblFatoraHaraka fh JOIN TblFatora f ON fh.FatoraID=f.FatoraID AND fh.DocumentType=f.DocumentType" &
                " JOIN TblSheet s ON fh.DocumentType=s.SheetID WHERE fh.ItemID=" & item & " AND fh.StoreID=" & workStore &
                " AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1" & branchScope
            ' Two grouped subqueries, one for DocumentType 1 with FatoraType 2 under sales.invoice
            ' row rules and one for DocumentType 13 with FatoraType 3 under purchases.order row
            ' rules, are left-joined by store so that stores without reservations show 0.
            reservedJoins = " LEFT JOIN (SELECT fh.StoreID,SUM(fh.Kmia) AS Quantity" & reserveBase &
                " AND s.DocumentType=1 AND f.FatoraType=2 AND (" & salesRows & ") GROUP BY fh.StoreID) h ON h.StoreID=a.StoreID" &
                " LEFT JOIN (SELECT fh.StoreID,SUM(fh.Kmia) AS Quantity" & reserveBase &
                " AND s.DocumentType=13 AND f.FatoraType=3 AND (" & purchaseRows &
                ") GROUP BY fh.StoreID) t ON t.StoreID=a.StoreID"
            reservedColumns = ",ISNULL(h.Quantity,0) AS StoreMelsavelHajez,ISNULL(t.Quantity,0) AS StoreMelsavelTempShra"
        End If
        ' Sums StoreMelsavel for the item per store; stores with no rows get 0 through the left
        ' join, and StorePredicate decides which stores appear.
        Return "SELECT a.StoreID AS i,a.StoreID AS no,a.StoreName AS Col5,ISNULL(st.Balance,0) AS name" &
               reservedColumns &
               " FROM TblStore a LEFT JOIN (SELECT StoreID,SUM(StoreMelsavel) AS Balance FROM TblStoreItem WHERE ItemID=" & item &
               " GROUP BY StoreID) st ON st.StoreID=a.StoreID" & reservedJoins &
               " WHERE " & StorePredicate()
    End Function

    ''' <summary>
    ''' Returns a deny-all predicate when stale; otherwise it matches all stores, or only the work
    ''' store under the given alias.
    ''' </summary>
    Friend Function StorePredicate(Optional aliasName As String = "a") As String
        If Not IsCurrent() Then Return "1=0"
        Return If(CanViewAllStores, "1=1", aliasName & ".StoreID=" & WorkStoreID.ToString(CultureInfo.InvariantCulture))
    End Function
End Class
