' Imports online store order payloads from an inbox table as preliminary invoices, then lets staff
' approve them as sales invoices or change their status. ProcessNext claims the oldest pending
' inbox row under an update lock. It passes the payload through Parse for shape checks and
' BuildDraft for checks against currency, catalog, quote and settings rows, saves the draft
' through SilaInvoiceEntryService, and marks the row imported. Approve later rebuilds a sales
' draft from the stored preliminary rows, rechecks account, stock and prices, and retires the
' preliminary. Every committed change also queues a status event through Emit and writes an audit
' entry in the same transaction.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq


''' <summary>
''' All members are shared. Validation failures throw InvalidOperationException with a STORE_ code
''' as the message, and ProcessNext stores that code on the failed inbox row.
''' </summary>
Public NotInheritable Class SilaStoreOrders
    Public Shared Function Parse(payload As String) As JObject
        Using sr As New IO.StringReader(payload)
            ' Depth is capped at 16 and dates stay as plain strings. Floats are read as decimals,
            ' so amounts keep exact digits for the three-place checks in Number.
            Dim j As New Newtonsoft.Json.JsonTextReader(sr) With {.MaxDepth = 16, .DateParseHandling = Newtonsoft.Json.DateParseHandling.None, .FloatParseHandling = Newtonsoft.Json.FloatParseHandling.Decimal}
            Using j
                ' Duplicate property names throw inside JObject.Load instead of the last value
                ' winning.
                Dim o = JObject.Load(j, New Newtonsoft.Json.Linq.JsonLoadSettings With {.DuplicatePropertyNameHandling = Newtonsoft.Json.Linq.DuplicatePropertyNameHandling.Error})
                ' Any token after the root object means the payload held more than one JSON value,
                ' so it is rejected.
                If j.Read() Then Throw New InvalidOperationException("STORE_TRAILING_JSON")
                ' Allow checks only for unknown names. Required fields are enforced one by one
                ' below or later in BuildDraft.
                Allow(o, {"version", "order_id", "occurred_at", "external_user_id", "customer", "currency_id", "currency_rate", "discount", "shipping", "total", "payment_reference", "note", "lines", "pricing_context", "catalog_revision"})
                If o("pricing_context") IsNot Nothing Then
                    Dim context = TryCast(o("pricing_context"), JObject)
                    If context Is Nothing Then Throw New InvalidOperationException("STORE_PRICING_CONTEXT")
                    Allow(context, {"audience", "price_mode"})
                    Dim audience = CStr(context("audience"))
                    ' pricing_context is optional, but when present it needs audience guest or
                    ' member and a price_mode of 0, 1, 2 or 3. Number first rejects a missing,
                    ' non-numeric or over-precise price_mode.
                    If Not {"guest", "member"}.Contains(audience) OrElse Not {0D, 1D, 2D, 3D}.Contains(Number(context, "price_mode")) Then Throw New InvalidOperationException("STORE_PRICING_CONTEXT")
                End If
                If o("catalog_revision") IsNot Nothing Then
                    If o("catalog_revision").Type <> JTokenType.String OrElse CStr(o("catalog_revision")).Length > 100 Then Throw New InvalidOperationException("STORE_CATALOG_REVISION")
                End If
                ' The type check means a JSON number 1 fails here; only the string "1" passes.
                If o("version") Is Nothing OrElse o("version").Type <> JTokenType.String OrElse CStr(o("version")) <> "1" Then Throw New InvalidOperationException("STORE_VERSION")
                If Not TypeOf o("lines") Is JArray OrElse CType(o("lines"), JArray).Count < 1 OrElse CType(o("lines"), JArray).Count > 200 Then Throw New InvalidOperationException("STORE_LINES")
                Dim occurred As DateTimeOffset
                ' The regex requires an explicit Z or ±hh:mm suffix, so an offset-less timestamp
                ' fails even though TryParse alone would accept it. A missing value becomes an
                ' empty string and fails the match.
                If Not Regex.IsMatch(If(CStr(o("occurred_at")), ""), "(Z|[+-]\d{2}:\d{2})$") OrElse Not DateTimeOffset.TryParse(CStr(o("occurred_at")), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind, occurred) Then Throw New InvalidOperationException("STORE_TIME")
                Dim customer = TryCast(o("customer"), JObject)
                If customer Is Nothing Then Throw New InvalidOperationException("STORE_CUSTOMER")
                Allow(customer, {"name", "phone", "address"})
                For Each P In customer.Properties()
                    ' Each customer field must be a string of at most 1000 characters. Missing
                    ' fields are allowed, and the values are later copied into the invoice note.
                    If P.Value.Type <> JTokenType.String OrElse CStr(P.Value).Length > 1000 Then Throw New InvalidOperationException("STORE_CUSTOMER_FIELD")
                Next
                Return o
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Fails on any property not in names and never checks that listed names are present.
    ''' </summary>
    Private Shared Sub Allow(j As JObject, names As IEnumerable(Of String))
        If j.Properties().Any(Function(p) Not names.Contains(p.Name)) Then Throw New InvalidOperationException("STORE_UNKNOWN_FIELD")
    End Sub
    ''' <summary>
    ''' Accepts only JSON integers or floats from 0 to 999999999999 with at most three decimals; for
    ''' example 12.3456 fails because rounding gives 12.346. With zero True, a missing field returns
    ''' Nothing, which for Decimal is 0. A present null token still throws.
    ''' </summary>
    Private Shared Function Number(j As JObject, name As String, Optional zero As Boolean = False) As Decimal
        Dim t = j(name)
        If t Is Nothing AndAlso zero Then Return Nothing
        If t Is Nothing OrElse (t.Type <> JTokenType.Integer AndAlso t.Type <> JTokenType.Float) Then Throw New InvalidOperationException("STORE_NUMBER_" & name)
        Dim v = t.Value(Of Decimal)()
        If v < 0D OrElse v <> Decimal.Round(v, 3) OrElse v > 999999999999D Then Throw New InvalidOperationException("STORE_PRECISION_" & name)
        Return v
    End Function
    Private Shared Function ID(j As JObject, name As String) As Integer
        Dim value As Integer
        ' NumberStyles.None accepts digits only. A JSON 7 or "7" passes through CStr, but "-7", "
        ' 7", "7.0" and a missing field fail, and 0 is rejected by the range check.
        If Not Integer.TryParse(CStr(j(name)), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, value) OrElse value <= 0 Then Throw New InvalidOperationException("STORE_ID_" & name)
        Return value
    End Function
    ''' <summary>
    ''' Returns False when nothing is pending, when no enabled and bootstrap-confirmed settings row
    ''' exists, or on a transient lock error. Returns True once a row is imported or marked failed,
    ''' so a caller can loop until False.
    ''' </summary>
    Public Shared Function ProcessNext(repo As VelratoStoreRepository) As Boolean
        Dim requestId = Guid.Empty
        Try
            Using C = repo.Open()
                Using tx = C.BeginTransaction(IsolationLevel.ReadCommitted)
                    ' UPDLOCK with READPAST lets concurrent workers skip rows already claimed and
                    ' each take a different oldest pending row. The lock is held until commit or
                    ' rollback.
                    Dim q = VelratoStoreRepository.Table(C, tx, "SELECT TOP(1) * FROM sila_store.Inbox WITH(UPDLOCK,READPAST) WHERE State='pending' AND PreliminaryID IS NULL ORDER BY ReceivedAt")
                    If q.Rows.Count = 0 Then tx.Commit() : Return False
                    Dim r = q.Rows(0)
                    ' Set before any validation so the catch block knows which inbox row to mark
                    ' failed.
                    requestId = DirectCast(r("RequestID"), Guid)
                    Dim settings = VelratoStoreRepository.Table(C, tx, "SELECT * FROM sila_store.Settings WHERE Enabled=1 AND BootstrapConfirmed=1").Rows
                    If settings.Count = 0 Then tx.Commit() : Return False
                    Dim body = Parse(CStr(r("Payload")))
                    ' The payload's order_id must equal the OrderID column stored with the row.
                    If CStr(body("order_id")) <> CStr(r("OrderID")) Then Throw New InvalidOperationException("STORE_ORDER_ID_MISMATCH")
                    Dim draft = BuildDraft(C, tx, settings(0), body)
                    Dim save = SilaInvoiceEntryService.SaveStoreInvoice(C, tx, draft, 0, True, 0)
                    ' Setting PreliminaryID is what removes the row from the claim query, because
                    ' that query requires PreliminaryID IS NULL.
                    VelratoStoreRepository.Exec(C, tx, "UPDATE sila_store.Inbox SET State='imported',PreliminarySheetID=@s,PreliminaryID=@f,PreliminaryNo=@n,ErrorCode=NULL,UpdatedAt=SYSUTCDATETIME() WHERE RequestID=@id", "@s", save.DocumentType, "@f", save.FatoraID, "@n", save.DocumentNo, "@id", requestId)
                    ' The event and audit entry share the transaction, so a later failure discards
                    ' them together with the invoice.
                    Emit(C, tx, CStr(r("OrderID")), "processing")
                    repo.Audit(C, tx, "order_import", CStr(r("OrderID")))
                    tx.Commit()
                End Using
            End Using
        Catch ex As Exception
            ' A failure before any row was claimed, such as opening the connection, propagates to
            ' the caller.
            If requestId = Guid.Empty Then Throw
            ' SQL Server 1205 (deadlock victim), -2 (timeout) and 1222 (lock timeout) leave the
            ' row pending. The disposed transaction rolls back, so a later call retries the row.
            If TypeOf ex Is SqlException AndAlso {1205, -2, 1222}.Contains(CType(ex, SqlException).Number) Then Return False
            ' STORE_ validation codes are kept as they are. Any other exception becomes
            ' STORE_IMPORT_ plus its type name, for example STORE_IMPORT_SqlException.
            Dim code = If(TypeOf ex Is InvalidOperationException AndAlso ex.Message.StartsWith("STORE_", StringComparison.Ordinal), ex.Message, "STORE_IMPORT_" & ex.[GetType]().Name)
            Using C = repo.Open()
                ' This runs on a new connection because the first transaction has rolled back. The
                ' PreliminaryID and State guards stop it from overwriting a row another worker
                ' already imported, and the code is cut to 150 characters.
                VelratoStoreRepository.Exec(C, Nothing, "UPDATE sila_store.Inbox SET State='failed',ErrorCode=@c,UpdatedAt=SYSUTCDATETIME() WHERE RequestID=@id AND PreliminaryID IS NULL AND State='pending'", "@id", requestId, "@c", code.Substring(0, Math.Min(150, code.Length)))
            End Using
        End Try
        Return True
    End Function

    Private Shared Function BuildDraft(C As SqlConnection, tx As SqlTransaction, settings As DataRow, body As JObject) As VelratoInvoiceEntryDraft
        ' Form type 5 with the settings' preliminary sheet, store and guest account. A missing
        ' discount counts as 0.
        Dim d As New VelratoInvoiceEntryDraft With {.MainFormType = 5, .SheetId = CInt(settings("PreliminarySheetID")), .StoreId = CInt(settings("StoreID")), .AccountId = CInt(settings("GuestAccountID")), .CurrID = ID(body, "currency_id"), .Discount = Number(body, "discount", True)}
        Dim shipping = Number(body, "shipping", True)
        ' Any nonzero shipping needs a configured shipping item. Negative values were already
        ' refused by Number.
        If shipping <> 0D AndAlso IsDBNull(settings("ShippingItemID")) Then Throw New InvalidOperationException("STORE_SHIPPING_REQUIRES_MAPPING")

        Dim externalUser = CStr(body("external_user_id"))
        ' A non-blank external_user_id must map to an enabled, undeleted account whose currency
        ' equals currency_id; otherwise the order stays on the guest account.
        If Not String.IsNullOrWhiteSpace(externalUser) Then
            Dim mapped = VelratoStoreRepository.Scalar(C, tx, "SELECT t.TreeID FROM sila_store.Customer m JOIN dbo.TblTree t ON t.TreeID=m.TreeID WHERE m.ExternalUserID=@u AND m.Enabled=1 AND ISNULL(t.Del,0)=0", "@u", externalUser)
            If mapped Is Nothing Then Throw New InvalidOperationException("STORE_CUSTOMER_NOT_MAPPED")
            d.AccountId = Convert.ToInt32(mapped)
            If Convert.ToInt32(VelratoStoreRepository.Scalar(C, tx, "SELECT TreeCurrID FROM dbo.TblTree WHERE TreeID=@id", "@id", d.AccountId)) <> d.CurrID Then Throw New InvalidOperationException("STORE_ACCOUNT_CURRENCY_MISMATCH")
        End If
        Dim currency = VelratoStoreRepository.Scalar(C, tx, "SELECT CurrSarf FROM dbo.TblCurrency WHERE CurrID=@id AND ISNULL(Del,0)=0", "@id", d.CurrID)
        ' CurrSarf divides every quote price below, so it must exist and be positive.
        If currency Is Nothing OrElse IsDBNull(currency) OrElse CDec(currency) <= 0D Then Throw New InvalidOperationException("STORE_CURRENCY_INVALID")
        ' An optional currency_rate must equal the stored rate exactly, so a rate change since
        ' checkout fails the import.
        d.CurrSarf = CDec(currency) : If body("currency_rate") IsNot Nothing AndAlso Number(body, "currency_rate") <> d.CurrSarf Then Throw New InvalidOperationException("STORE_CURRENCY_RATE_CHANGED")
        Dim sheet = VelratoStoreRepository.Table(C, tx, "SELECT * FROM dbo.TblSheet WHERE SheetID=@s AND DocumentType=5 AND ISNULL(Del,0)=0", "@s", d.SheetId)
        ' The preliminary sheet must exist once as an undeleted type-5 sheet. Its invoice cost
        ' center is copied, or 0 when null.
        If sheet.Rows.Count <> 1 Then Throw New InvalidOperationException("STORE_PRELIMINARY_SHEET")
        ' The note has three lines: order id, customer fields joined with " | ", and the order
        ' note. Price differences are appended to it below.
        d.CostCenterId = If(IsDBNull(sheet.Rows(0)("FatoraTreeCostID")), 0, CInt(sheet.Rows(0)("FatoraTreeCostID"))) : Dim customer = CType(body("customer"), JObject) : d.Note = "طلب المتجر: " & CStr(body("order_id")) & vbCrLf & String.Join(" | ", customer.Properties().Select(Function(p) p.Name & ": " & CStr(p.Value))) & vbCrLf & CStr(body("note"))
        Dim lineIds As New HashSet(Of String)(StringComparer.Ordinal)
        For Each t In CType(body("lines"), JArray)
            Dim r = TryCast(t, JObject) : If r Is Nothing Then Throw New InvalidOperationException("STORE_LINE")
            Allow(r, {"line_id", "item_id", "unit_id", "quantity", "price", "currency_id", "note"})
            Dim itemLineId = CStr(r("line_id"))
            ' line_id values are compared ordinally, so "A" and "a" count as distinct. A blank or
            ' repeated id fails.
            If String.IsNullOrWhiteSpace(itemLineId) OrElse Not lineIds.Add(itemLineId) Then Throw New InvalidOperationException("STORE_DUPLICATE_LINE")
            Dim item = ID(r, "item_id"), unit = ID(r, "unit_id"), q = Number(r, "quantity"), price = Number(r, "price")
            ' Number allows zero, but a line needs a positive quantity and price.
            If q <= 0D OrElse price <= 0D Then Throw New InvalidOperationException("STORE_PRICE_OR_QUANTITY_REQUIRED")
            If ID(r, "currency_id") <> d.CurrID Then Throw New InvalidOperationException("STORE_LINE_CURRENCY")
            ' Exactly one row is required: the unit must be the item's default unit and the item
            ' must be undeleted and published in the store catalog.
            Dim info = VelratoStoreRepository.Table(C, tx, "SELECT i.ItemName,i.ItemCost,u.UnitKmia FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID AND u.UnitDefult=1 JOIN sila_store.Product p ON p.ItemID=i.ItemID WHERE i.ItemID=@i AND u.UnitID=@u AND ISNULL(i.Del,0)=0 AND p.Published=1", "@i", item, "@u", unit)
            If info.Rows.Count <> 1 Then Throw New InvalidOperationException("STORE_ITEM_OR_UNIT_UNAVAILABLE")
            Dim conv = CDec(info.Rows(0)("UnitKmia")) : If conv <= 0D Then Throw New InvalidOperationException("STORE_UNIT_FACTOR")
            Dim quote = VelratoStoreRepository.Table(C, tx, "EXEC sila_store.v1_quote @ItemID=@i,@ExternalUserID=@u", "@i", item, "@u", If(Not String.IsNullOrWhiteSpace(externalUser), CObj(externalUser), DBNull.Value))
            If quote.Rows.Count <> 1 OrElse IsDBNull(quote.Rows(0)("Price")) Then Throw New InvalidOperationException("STORE_PRICE_HIDDEN")
            ' Converts the quote into order currency as Price × CurrencyRate ÷ CurrSarf, rounded
            ' to 3 places; for example 10 × 1 ÷ 4 = 2.5. A mismatch only adds a note and keeps the
            ' order's price for review at approval.
            Dim acceptedPrice = Decimal.Round((CDec(quote.Rows(0)("Price")) * CDec(quote.Rows(0)("CurrencyRate"))) / d.CurrSarf, 3)
            If acceptedPrice <> price Then d.Note &= vbCrLf & "اختلاف سعر الصنف " & item.ToString() & ": الطلب " & price.ToString(Globalization.CultureInfo.InvariantCulture) & " / الحالي " & acceptedPrice.ToString(Globalization.CultureInfo.InvariantCulture)
            ' Kmia is the quantity in base units. For example 3 of a unit with factor 12 gives 36,
            ' and LineTotal is price × quantity rounded to 3 places.
            d.Items.Add(New VelratoInvoiceEntryLineDraft With {.ItemId = item, .ItemName = CStr(info.Rows(0)("ItemName")), .UnitID = unit, .UnitKmia = conv, .FatoraKmia = q, .Kmia = q * conv, .Price = price, .LineTotal = Decimal.Round(price * q, 3), .ItemCost = If(IsDBNull(info.Rows(0)("ItemCost")), 0D, CDec(info.Rows(0)("ItemCost"))), .Note = CStr(r("note"))})
        Next
        If shipping > 0D Then
            ' The shipping item must be type 1 and use its default unit. It needs no catalog
            ' publication.
            Dim s = VelratoStoreRepository.Table(C, tx, "SELECT i.ItemID,i.ItemName,u.UnitID,u.UnitKmia FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID AND u.UnitDefult=1 WHERE i.ItemID=@i AND i.ItemType=1 AND ISNULL(i.Del,0)=0", "@i", settings("ShippingItemID"))
            If s.Rows.Count <> 1 Then Throw New InvalidOperationException("STORE_SHIPPING_REQUIRES_MAPPING")
            Dim r = s.Rows(0)
            ' Approve recognises the shipping line by this exact note text together with the
            ' configured shipping item.
            d.Items.Add(New VelratoInvoiceEntryLineDraft With {.ItemId = CInt(r("ItemID")), .ItemName = CStr(r("ItemName")), .UnitID = CInt(r("UnitID")), .UnitKmia = CDec(r("UnitKmia")), .FatoraKmia = 1D, .Kmia = CDec(r("UnitKmia")), .Price = shipping, .LineTotal = shipping, .ItemCost = 0D, .Note = "رسوم شحن طلب المتجر"})
        End If
        Dim total = Decimal.Round(d.Items.Sum(Function(l) l.LineTotal) - d.Discount, 3)
        If total <= 0D OrElse total <> Number(body, "total") Then Throw New InvalidOperationException("STORE_TOTAL_MISMATCH")
        Return d
    End Function

    ''' <summary>
    ''' Turns an imported preliminary invoice into a sales invoice. A row that already has a sales
    ''' invoice returns its stored result, so repeat calls do not post twice. acceptPriceDifference
    ''' skips the current-quote price comparison, and shift is passed to the sales permission check
    ''' and the save.
    ''' </summary>
    Public Shared Function Approve(repo As VelratoStoreRepository, request As Guid, acceptPriceDifference As Boolean, Optional shift As Long = 0) As VelratoInvoiceEntrySaveResult
        Using C = repo.Open(), tx = C.BeginTransaction(IsolationLevel.Serializable)
            repo.Demand(C, tx, "ChStoreOrders")
            ' UPDLOCK and HOLDLOCK under Serializable make concurrent Approve and Status calls on
            ' the same order run one at a time.
            Dim o = VelratoStoreRepository.Table(C, tx, "SELECT * FROM sila_store.Inbox WITH(UPDLOCK,HOLDLOCK) WHERE RequestID=@id", "@id", request).Rows(0)
            If Not IsDBNull(o("SalesID")) Then
                Return New VelratoInvoiceEntrySaveResult With {.FatoraID = CInt(o("SalesID")), .DocumentType = CInt(o("SalesSheetID")), .DocumentNo = CStr(o("SalesNo"))}
            End If
            ' Cancelled or never-imported orders cannot be approved.
            If CStr(o("Status")) = "cancelled" OrElse IsDBNull(o("PreliminaryID")) Then Throw New InvalidOperationException("STORE_ORDER_NOT_APPROVABLE")
            Dim s = VelratoStoreRepository.Table(C, tx, "SELECT * FROM sila_store.Settings WHERE Id=1").Rows(0)
            repo.DemandSales(C, tx, CInt(s("SalesSheetID")), shift)
            ' The preliminary must still exist undeleted with the recorded sheet, and must not be
            ' flagged busy for editing.
            Dim f = VelratoStoreRepository.Table(C, tx, "SELECT * FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(Del,0)=0", "@f", o("PreliminaryID"), "@s", o("PreliminarySheetID"))
            If f.Rows.Count <> 1 Then Throw New InvalidOperationException("STORE_PRELIMINARY_CHANGED")
            If Not IsDBNull(f.Rows(0)("FatoraBusy")) AndAlso CInt(f.Rows(0)("FatoraBusy")) <> 0 Then Throw New InvalidOperationException("STORE_PRELIMINARY_OPEN_FOR_EDIT")
            Dim h = f.Rows(0), body = Parse(CStr(o("Payload"))), d As New VelratoInvoiceEntryDraft
            ' Header values come from the stored preliminary, not the payload, so edits made to
            ' the preliminary carry into the sales invoice. The payload is only used for the
            ' external user.
            d.MainFormType = 1 : d.SheetId = CInt(s("SalesSheetID")) : d.StoreId = CInt(h("StoreID")) : d.AccountId = CInt(h("TreeID")) : d.CurrID = CInt(h("CurrID")) : d.CurrSarf = CDec(h("CurrSarf")) : d.Discount = CDec(h("CurrFatoraAlkhasm")) : d.CostCenterId = CInt(h("TreeCostID")) : d.Note = CStr(h("FatoraNote"))
            If d.StoreId <> CInt(s("StoreID")) Then Throw New InvalidOperationException("STORE_WAREHOUSE_CHANGED")
            If d.CurrSarf <= 0D OrElse d.Discount < 0D Then Throw New InvalidOperationException("STORE_CURRENCY_OR_DISCOUNT")
            ' The account must be undeleted and must have no child accounts.
            Dim acc = VelratoStoreRepository.Table(C, tx, "SELECT TreeID,TreeCurrID FROM dbo.TblTree t WHERE TreeID=@id AND ISNULL(Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree ch WHERE ch.TreeParentID=t.TreeID)", "@id", d.AccountId)
            If acc.Rows.Count <> 1 Then Throw New InvalidOperationException("STORE_ACCOUNT_INVALID")
            If Not String.IsNullOrWhiteSpace(CStr(body("external_user_id"))) Then
                ' A mapped customer must still be mapped to this same account, and the account
                ' currency must still match.
                Dim mapped = Convert.ToInt32(VelratoStoreRepository.Scalar(C, tx, "SELECT COUNT(*) FROM sila_store.Customer WHERE ExternalUserID=@u AND TreeID=@a AND Enabled=1", "@u", CStr(body("external_user_id")), "@a", d.AccountId))
                If mapped <> 1 OrElse CInt(acc.Rows(0)("TreeCurrID")) <> d.CurrID Then Throw New InvalidOperationException("STORE_ACCOUNT_OR_CURRENCY_CHANGED")
            End If
            ' Hidden rows are skipped, and rows are ordered by ItemID.
            Dim lines = VelratoStoreRepository.Table(C, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(HideRow,0)=0 ORDER BY ItemID", "@f", o("PreliminaryID"), "@s", o("PreliminarySheetID"))
            For Each R As DataRow In lines.Rows
                Dim item = CInt(R("ItemID")), q = CDec(R("FatoraKmia")), conv = CDec(R("UnitKmia")), price = CDec(R("CurrSar"))
                ' The shipping line is identified by the configured item plus the exact note
                ' written in BuildDraft. Other lines of that item are treated as normal products.
                Dim shipping = Not IsDBNull(s("ShippingItemID")) AndAlso item = CLng(s("ShippingItemID")) AndAlso CStr(R("Note")) = "رسوم شحن طلب المتجر"
                If q <= 0D OrElse price <= 0D OrElse conv <= 0D Then Throw New InvalidOperationException("STORE_LINE_INVALID")
                ' An unpublished item passes only when it is the shipping line and of type 1,
                ' through the LEFT JOIN and the @ship flag.
                Dim info = VelratoStoreRepository.Table(C, tx, "SELECT i.ItemName,i.ItemType,i.ItemCost,i.ItemHasSerialNumber,u.UnitKmia FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblUnity u ON u.UnitDefult=1 AND u.ItemID=i.ItemID LEFT JOIN sila_store.Product p ON p.ItemID=i.ItemID WHERE i.ItemID=@i AND u.UnitID=@u AND ISNULL(i.Del,0)=0 AND (p.Published=1 OR (@ship=1 AND i.ItemType=1))", "@i", item, "@u", R("UnitID"), "@ship", shipping)
                If info.Rows.Count <> 1 OrElse CDec(info.Rows(0)("UnitKmia")) <> conv Then Throw New InvalidOperationException("STORE_ITEM_OR_UNIT_CHANGED")
                If Not IsDBNull(info.Rows(0)("ItemHasSerialNumber")) AndAlso CInt(info.Rows(0)("ItemHasSerialNumber")) <> 0 Then Throw New InvalidOperationException("STORE_SERIAL_ALLOCATION_REQUIRED")
                ' Serial-tracked items and items with expiry stock in this store need manual
                ' allocation, so they block approval. The OBJECT_ID check skips the expiry query
                ' when that table does not exist.
                If Not IsDBNull(VelratoStoreRepository.Scalar(C, tx, "SELECT OBJECT_ID('dbo.TblSlahiaDate')")) AndAlso Convert.ToInt32(VelratoStoreRepository.Scalar(C, tx, "SELECT COUNT(*) FROM dbo.TblSlahiaDate WHERE ItemID=@i AND StoreID=@s AND SlahiaMelsavel<>0", "@i", item, "@s", d.StoreId)) > 0 Then Throw New InvalidOperationException("STORE_EXPIRY_ALLOCATION_REQUIRED")
                If CInt(info.Rows(0)("ItemType")) <> 1 Then
                    Dim stock = VelratoStoreRepository.Table(C, tx, "SELECT * FROM sila_store.v1_inventory WHERE ItemID=@i", "@i", item).Rows(0)
                    ' Demand sums every line of the same item. For example, lines of 3 and 4 need
                    ' 7 available, and the check repeats for each such line.
                    Dim requested = lines.AsEnumerable().Where(Function(x) CInt(x("ItemID")) = item).Sum(Function(x) CDec(x("FatoraKmia")))
                    If IsDBNull(stock("Balance")) OrElse CDec(stock("AvailableQuantity")) < requested Then Throw New InvalidOperationException("STORE_INSUFFICIENT_STOCK")
                End If
                If Not shipping Then
                    Dim quote = VelratoStoreRepository.Table(C, tx, "EXEC sila_store.v1_quote @ItemID=@i,@ExternalUserID=@u", "@i", item, "@u", If(Not String.IsNullOrWhiteSpace(CStr(body("external_user_id"))), CObj(CStr(body("external_user_id"))), DBNull.Value)).Rows(0)
                    If IsDBNull(quote("Price")) Then Throw New InvalidOperationException("STORE_PRICE_HIDDEN")
                    ' Uses the same conversion formula as BuildDraft.
                    If Not acceptPriceDifference AndAlso price <> Decimal.Round((CDec(quote("Price")) * CDec(quote("CurrencyRate"))) / d.CurrSarf, 3) Then Throw New InvalidOperationException("STORE_PRICE_CHANGED_REVIEW_REQUIRED")
                End If
                d.Items.Add(New VelratoInvoiceEntryLineDraft With {.ItemId = item, .ItemName = CStr(info.Rows(0)("ItemName")), .UnitID = CInt(R("UnitID")), .UnitKmia = conv, .FatoraKmia = q, .Kmia = q * conv, .Price = price, .LineTotal = Decimal.Round(price * q, 3), .ItemCost = If(IsDBNull(info.Rows(0)("ItemCost")), 0D, CDec(info.Rows(0)("ItemCost"))), .Note = CStr(R("Note"))})
            Next
            ' The rebuilt total must equal the preliminary's stored net total. An empty line list
            ' falls through to the mismatch error.
            If d.Items.Count <> 0 AndAlso Decimal.Round(d.Items.Sum(Function(l) l.LineTotal) - d.Discount, 3) = CDec(h("CurrFatoraAlsafy")) Then
                Dim save = SilaInvoiceEntryService.SaveStoreInvoice(C, tx, d, CInt(repo.Actor), False, shift)
                ' The same batch flags the preliminary Del=2, which differs from the Del=1 used on
                ' cancellation.
                VelratoStoreRepository.Exec(C, tx, "UPDATE sila_store.Inbox SET SalesSheetID=@s,SalesID=@f,SalesNo=@n,Status='confirmed',State='approved',UpdatedAt=SYSUTCDATETIME() WHERE RequestID=@id; UPDATE dbo.TblFatora SET Del=2 WHERE FatoraID=@p AND DocumentType=@ps", "@s", save.DocumentType, "@f", save.FatoraID, "@n", save.DocumentNo, "@id", request, "@p", o("PreliminaryID"), "@ps", o("PreliminarySheetID"))
                Emit(C, tx, CStr(o("OrderID")), "confirmed")
                repo.Audit(C, tx, "order_approved", CStr(o("OrderID")))
                tx.Commit()
                Return save
            End If
            Throw New InvalidOperationException("STORE_TOTAL_MISMATCH")
        End Using
    End Function
    ''' <summary>
    ''' Allowed moves: pending_review only for imported, unapproved orders; cancelled only before
    ''' approval; delivered only after approval. Cancelled and delivered are final, and setting the
    ''' current value returns with no event.
    ''' </summary>
    Public Shared Sub Status(repo As VelratoStoreRepository, request As Guid, value As String)
        If Not {"pending_review", "delivered", "cancelled"}.Contains(value) Then Throw New ArgumentException()
        Using C = repo.Open(), tx = C.BeginTransaction()
            repo.Demand(C, tx, "ChStoreOrders")
            Dim r = VelratoStoreRepository.Table(C, tx, "SELECT * FROM sila_store.Inbox WITH(UPDLOCK,HOLDLOCK) WHERE RequestID=@id", "@id", request).Rows(0)
            Dim current = CStr(r("Status"))
            If current = value Then Return
            If value = "pending_review" AndAlso IsDBNull(r("PreliminaryID")) Then Throw New InvalidOperationException("STORE_ORDER_NOT_IMPORTED")
            If current = "cancelled" OrElse current = "delivered" OrElse (value = "delivered" AndAlso IsDBNull(r("SalesID"))) OrElse (value <> "delivered" AndAlso Not IsDBNull(r("SalesID"))) Then Throw New InvalidOperationException("STORE_INVALID_TRANSITION")
            ' Cancelling soft-deletes a still-live preliminary invoice.
            If value = "cancelled" AndAlso Not IsDBNull(r("PreliminaryID")) Then VelratoStoreRepository.Exec(C, tx, "UPDATE dbo.TblFatora SET Del=1 WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(Del,0)=0", "@f", r("PreliminaryID"), "@s", r("PreliminarySheetID"))
            ' Only cancellation also changes State; other values change Status alone.
            VelratoStoreRepository.Exec(C, tx, "UPDATE sila_store.Inbox SET Status=@s,State=CASE WHEN @s='cancelled' THEN 'cancelled' ELSE State END,UpdatedAt=SYSUTCDATETIME() WHERE RequestID=@id", "@s", value, "@id", request)
            Emit(C, tx, CStr(r("OrderID")), value) : repo.Audit(C, tx, "order_" & value, CStr(r("OrderID"))) : tx.Commit()
        End Using
    End Sub
    Private Shared Sub Emit(c As SqlConnection, tx As SqlTransaction, order As String, status As String)
        ' Queues an order.status.changed message with order_id and status inside the caller's
        ' transaction, so it is sent only if that transaction commits.
        VelratoStoreRepository.Enqueue(c, tx, "order", order, "order.status.changed", New JObject From {{"order_id", order}, {"status", status}})
    End Sub
End Class
