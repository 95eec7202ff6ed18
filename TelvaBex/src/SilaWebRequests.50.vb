' Turns a desktop manufacturing request that arrived through the web channel into a draft
' manufacturing document waiting for approval. DesktopManufacturing drives the work: permission
' and envelope checks, offline replay detection, header values taken from the sheet row, then
' parsing of outputs, raws, contributions and expenses. ManufacturingLines parses both line arrays
' against one shared set of line ids, serials and cached stock settings, so a clash between the
' arrays is caught. InsertManufacturingHeader reserves the document number under a per-sheet
' application lock and writes the header through ManufacturingInsert. Envelope errors are thrown,
' while serial, demand-link and receipt problems are gathered as reasons and passed to
' CompleteOffline.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Validates the whole request before anything is written. The header row is inserted only
    ''' after every line, contribution and expense has parsed, so an envelope error leaves no
    ''' document behind.
    ''' </summary>
    Private Shared Function DesktopManufacturing(c As SqlConnection, tx As SqlTransaction, row As DataRow, user As WebUser, body As JObject, connectionString As String) As Outcome
        ' Rejects the request when the row is not a desktop row or when desktop requests are
        ' switched off.
        If Not IsDesktopRow(row) OrElse Not desktopRequestActive Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        ' The empty path prefix marks the allowed-field check as applying to the top-level body.
        Allow(body, "", ManufacturingFields)

        ' An empty permission key for document family 14 is treated as a denial, not as "no check
        ' needed".
        Dim permission As String = SilaPermissionCatalog.DocumentPermissionKey(14, "create")
        If permission = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        Demand(user, permission, "kind")
        Dim editPermission As String = SilaPermissionCatalog.DocumentPermissionKey(14, "edit")
        ' The edit permission is demanded only when the body carries raws or contributions and an
        ' edit key exists for family 14.
        If editPermission <> "" AndAlso (Present(body, "raws") OrElse Present(body, "contributions")) Then Demand(user, editPermission, "kind")

        Dim offline As OfflineCapture = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        ' The capture is stamped before the replay check, so a resent capture is recognised from
        ' its stamped state.
        StampOffline(c, tx, row, offline)
        ' A replayed capture returns its earlier outcome before the schema check and before any
        ' insert, so resending still gets an answer and writes nothing new.
        Dim offlineReplay As Outcome = OfflineDuplicate(c, tx, row, offline, LockFamilyInvoice, 14)
        If offlineReplay IsNot Nothing Then Return offlineReplay
        If Not SilaManufacturingBatchService.SchemaAvailable(c, tx) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")

        Dim approve = body("approve")
        ' approve must be absent or null. Whatever else is sent, the document is created in the
        ' awaiting_approval state.
        If approve IsNot Nothing AndAlso approve.Type <> JTokenType.Null Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "approve")
        Dim sh As DataRow = Sheet(c, tx, user, Id(body, "sheet_id", "sheet_id", True), 14)
        Dim sheetId As Long = Convert.ToInt64(NumberOf(sh, "SheetID"))
        Dim currencyId As Integer = Id(body, "currency_id", "currency_id", True)
        ' The requested currency is checked against the sheet's FatoraCurrID through
        ' RequireBookCurrency.
        RequireBookCurrency(c, tx, Convert.ToInt32(NumberOf(sh, "FatoraCurrID")), currencyId)
        Dim rate As Decimal = DocumentRate(c, tx, user, body, currencyId, 0, 0D)
        ' The raw store defaults to the sheet's store and then to the user's store. For example,
        ' with sheet store 3, a store_id of 5 demands the change-store permission and switches to
        ' 5, while a store_id of 3 or 0 demands nothing.
        Dim rawStore As Integer = Convert.ToInt32(NumberOf(sh, "FatoraStoreID"))
        If rawStore <= 0 Then rawStore = user.StoreID
        Dim selectedStore As Integer = Id(body, "store_id", "store_id", False)
        If selectedStore > 0 AndAlso selectedStore <> rawStore Then
            Demand(user, "inventory.changestore.access", "store_id")
            rawStore = selectedStore
        End If
        RequireStore(c, tx, rawStore, "store_id")
        ' The output store falls back to rawStore after any override. A sheet without
        ' FatoraEntajStoreID therefore sends outputs to the store the caller chose.
        Dim outStore As Integer = Convert.ToInt32(NumberOf(sh, "FatoraEntajStoreID"))
        If outStore <= 0 Then outStore = rawStore
        Dim costCenter As Integer = Id(body, "cost_center_id", "cost_center_id", False)
        ' The cost center is taken from the body, then the sheet, then the user. RequireCostCenter
        ' is told whether all three left it unset.
        If costCenter <= 0 Then costCenter = Convert.ToInt32(NumberOf(sh, "FatoraTreeCostID"))
        If costCenter <= 0 Then costCenter = user.TreeCostID
        RequireCostCenter(c, tx, user, costCenter <= 0, "cost_center_id")
        Dim mode As Integer = Id(body, "allocation_mode", "allocation_mode", False)
        ' Only values above 2 are rejected here.
        If mode > 2 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "allocation_mode")
        Dim discount As Decimal = Amount(body, "discount", "discount", False)
        Dim relative? As Boolean = OptionalBool(body, "relative", "relative")
        Dim note As String = Text(body, "note", 500, "note")
        ' These three objects are shared by both ManufacturingLines calls. A line id or serial
        ' used in outputs cannot appear again in raws, and stock settings are looked up once.
        Dim serialSet As New HashSet(Of String)(StringComparer.Ordinal)
        Dim lineIds As New HashSet(Of String)(StringComparer.Ordinal)
        Dim stockState As New DesktopStockLines
        ' Outputs are parsed first so their line ids exist when raws and contributions refer to
        ' them.
        Dim outputs As List(Of ManufacturingLine) = ManufacturingLines(c, tx, row, offline, body, "outputs", ManufacturingOutputFields,
                                                                       True, outStore, lineIds, serialSet, stockState)
        If outputs.Count = 0 Then Throw New SilaWebRejection("WEB_LINES_REQUIRED", "outputs")
        Dim outputIds As New HashSet(Of String)(outputs.Select(Function(o) o.LineId), StringComparer.Ordinal)
        Dim raws As List(Of ManufacturingLine) = ManufacturingLines(c, tx, row, offline, body, "raws", ManufacturingRawFields,
                                                                    False, rawStore, lineIds, serialSet, stockState)
        For Each raw In raws
            ' An empty output_line_id leaves a raw unlinked. Any other value must name a parsed
            ' output.
            If raw.OutputRef <> "" AndAlso Not outputIds.Contains(raw.OutputRef) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", raw.Path & "output_line_id")
        Next
        Dim contributions As New List(Of Tuple(Of String, String, Decimal))
        For Each item In ManufacturingArray(body, "contributions")
            ' The index comes from the count of accepted entries. Every bad entry throws, so it
            ' always equals the array position.
            Dim pathBase As String = "contributions[" & contributions.Count.ToString(CultureInfo.InvariantCulture) & "]."
            Dim o = TryCast(item, JObject)
            If o Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "contributions")
            Allow(o, pathBase, ManufacturingContributionFields)
            Dim outputRef As String = Text(o, "output_line_id", 40, pathBase & "output_line_id")
            Dim rawRef As String = Text(o, "raw_line_id", 40, pathBase & "raw_line_id")
            If Not outputIds.Contains(outputRef) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", pathBase & "output_line_id")
            ' A contribution must pair an existing output with an existing raw and carry a
            ' positive quantity.
            If Not raws.Any(Function(r) r.LineId = rawRef) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", pathBase & "raw_line_id")
            Dim quantity As Decimal = Amount(o, "quantity", pathBase & "quantity", True)
            If quantity <= 0D Then Throw New SilaWebRejection("WEB_QUANTITY_REQUIRED", pathBase & "quantity")
            contributions.Add(Tuple.Create(outputRef, rawRef, quantity))
        Next
        Dim expenses As New List(Of VelratoInvoiceExpenseLine)
        For Each item In ManufacturingArray(body, "expenses")
            Dim pathBase As String = "expenses[" & expenses.Count.ToString(CultureInfo.InvariantCulture) & "]."
            Dim o = TryCast(item, JObject)
            If o Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "expenses")
            Allow(o, pathBase, ManufacturingExpenseFields)
            Dim treeId As Integer = Id(o, "account_id", pathBase & "account_id", True)
            DesktopAccountAccepted(c, tx, treeId, pathBase & "account_id")
            Dim curId As Integer = Id(o, "currency_id", pathBase & "currency_id", True)
            ' The expense rate comes from the currency unless the entry supplies its own rate.
            Dim rate2 As Decimal = Currency(c, tx, curId, True)
            If Present(o, "rate") Then rate2 = RateValue(o, "rate", pathBase & "rate")
            ' SortOrder reads expenses.Count before Add runs, so sort orders start at 0.
            expenses.Add(New VelratoInvoiceExpenseLine With {.TreeID = treeId, .CurrID = curId, .CurrSarf = rate2,
                                                       .CurrCredit = Amount(o, "amount", pathBase & "amount", True),
                                                       .Note = Text(o, "note", 500, pathBase & "note"), .SortOrder = expenses.Count})
        Next
        ' Holds the number of expense receipts the client expects. It is compared with the
        ' receipts actually linked after the draft is built.
        Dim contributedExpenses As Integer = Id(body, "expense_receipts", "expense_receipts", False)
        Dim review As DesktopReview = ReviewDesktopDocument(c, tx, row, body)
        Dim shift As Long = OpenShift(c, tx, user, review)
        Dim reasons As New List(Of SilaWebRejection)
        ' Lines that carry serials are checked against family 16 for outputs and 15 for raws. The
        ' issues become reasons rather than exceptions, so the document is still saved.
        For Each line In outputs.Concat(raws)
            If line.Serials Is Nothing Then Continue For
            For Each issue In VelratoOfflineSerials.CheckLine(c, tx, If(outputs.Contains(line), 16, 15), line.ItemId, line.Serials)
                reasons.Add(New SilaWebRejection(issue.Code, line.ItemName.Trim() & " — " & issue.Serial))
            Next
        Next
        ' Review reasons are placed ahead of the serial reasons.
        If review IsNot Nothing Then reasons.InsertRange(0, review.Reasons)
        ' Falls back to today when there is no review or the review has no effective date.
        Dim effective As Date = If(review IsNot Nothing AndAlso review.EffectiveDate.HasValue, review.EffectiveDate.Value, Date.Today)
        Dim header As Tuple(Of Long, String) = InsertManufacturingHeader(c, tx, user, sh, sheetId, effective, shift, rawStore,
                                                                         costCenter, currencyId, rate, note, mode, discount)
        Dim invoice As Long = header.Item1
        Dim blockedDemands As New List(Of String)
        ' The draft lines are built under the web user's identity. A missing relative flag counts
        ' as False.
        RunAsWebUser(c, tx, user, connectionString, Sub() BuildManufacturingDraft(c, tx, invoice, sheetId, outputs, raws, contributions, expenses,
                                                                                  mode, relative.GetValueOrDefault(), rawStore, costCenter, currencyId, rate), "WEB_MANUFACTURING_REJECTED")
        ' Demand links that cannot be made are collected in blockedDemands and reported as reasons
        ' instead of failing the request.
        ManufacturingDemandLinks(c, tx, body, offline.Device, invoice, sheetId, outputs, blockedDemands)
        For Each blocked In blockedDemands
            reasons.Add(New SilaWebRejection(DesktopDemandLinkCode, blocked))
        Next
        ManufacturingSerials(c, tx, invoice, sheetId, outputs, raws)
        ' For example, 3 expected receipts with 1 linked adds a reason carrying "2". Zero or a
        ' negative difference adds nothing.
        Dim waiting As Integer = contributedExpenses - ManufacturingLinkedReceipts(c, tx, invoice, sheetId)
        If waiting > 0 Then reasons.Add(New SilaWebRejection(DesktopWaitsExpenseCode, waiting.ToString(CultureInfo.InvariantCulture)))
        Dim success As New Outcome With {.SheetID = sheetId, .DocumentID = invoice, .DocumentNo = header.Item2,
                                         .State = "awaiting_approval"}
        ' The batch writer scope is held only while CompleteOffline records the outcome and
        ' reasons.
        Using SilaManufacturingBatchService.EnterBatchWriter(c, tx)
            CompleteOffline(c, tx, offline, "TblFatora", "FatoraID", invoice, sheetId, reasons, success, DesktopReviewJson(review))
        End Using
        Return success
    End Function

    ''' <summary>
    ''' A missing or null member counts as an empty array. Any other non-array value is rejected
    ''' under the member's name.
    ''' </summary>
    Private Shared Function ManufacturingArray(body As JObject, name As String) As JArray
        Dim token = body(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return New JArray
        Dim result As JArray = TryCast(token, JArray)
        If result Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name)
        Return result
    End Function

    ''' <summary>
    ''' Parses one line array into ManufacturingLine objects. Each line is checked against the item
    ''' and unit tables and its store is validated. Outputs keep expiry, serials, overhead,
    ''' estimated price and sort. Raws go through DesktopStockLine and keep an output link and a
    ''' note.
    ''' </summary>
    Private Shared Function ManufacturingLines(c As SqlConnection, tx As SqlTransaction, request As DataRow,
                                               offline As OfflineCapture, body As JObject, name As String,
                                               fields As String(), isOutput As Boolean, defaultStore As Integer,
                                               lineIds As HashSet(Of String), serialSet As HashSet(Of String),
                                               stockState As DesktopStockLines) As List(Of ManufacturingLine)
        Dim result As New List(Of ManufacturingLine)
        ' Starts at -1 because it is incremented at the top of the loop, so the first path is
        ' name[0].
        Dim index As Integer = -1
        For Each item In ManufacturingArray(body, name)
            index += 1
            Dim path As String = name & "[" & index.ToString(CultureInfo.InvariantCulture) & "]."
            Dim o = TryCast(item, JObject)
            If o Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name)
            ' The line-reference fields are allowed on top of the array-specific fields.
            Allow(o, path, fields.Concat(LineRefFields))
            ' Runs before item_id and unit_id are read from the object.
            ResolveLineItemRef(c, tx, request, o, offline, path)
            Dim m As New ManufacturingLine With {.Path = path, .LineId = Text(o, "line_id", 40, path & "line_id")}
            ' lineIds spans both arrays, so an empty id, or an id already used in the same or the
            ' other array, is a duplicate.
            If m.LineId = "" OrElse Not lineIds.Add(m.LineId) Then Throw New SilaWebRejection("WEB_DUPLICATE_LINE", path & "line_id")
            m.ItemId = Id(o, "item_id", path & "item_id", True)
            m.UnitId = Id(o, "unit_id", path & "unit_id", True)
            m.Quantity = Amount(o, "quantity", path & "quantity", True)
            If m.Quantity <= 0D Then Throw New SilaWebRejection("WEB_QUANTITY_REQUIRED", path & "quantity")
            ' Returns a row only when the item is not deleted and the unit belongs to it with a
            ' positive factor.
            Dim rows As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT i.ItemName,ISNULL(i.ItemCost,0) ItemCost,ISNULL(i.ItemType,N'') ItemType,ISNULL(i.ItemHasSlahia,0) HasExpiry," &
                "ISNULL(i.ItemStopHaraka,0) StopMovement,u.UnitKmia,(SELECT MAX(m.UnitKmia) FROM dbo.TblUnity m WHERE m.ItemID=i.ItemID) MaxFactor " &
                "FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID WHERE i.ItemID=@i AND u.UnitID=@u AND ISNULL(i.Del,0)=0 AND u.UnitKmia>0",
                "@i", m.ItemId, "@u", m.UnitId)
            ' Anything other than exactly one row means the item or unit is unusable.
            If rows.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_ITEM_OR_UNIT_UNAVAILABLE", path & "item_id")
            Dim row = rows.Rows(0)
            ' Items whose ItemType is "1" are refused.
            If Convert.ToString(row("ItemType"), CultureInfo.InvariantCulture) = "1" Then Throw New SilaWebRejection("WEB_ITEM_OR_UNIT_UNAVAILABLE", path & "item_id")
            If Convert.ToInt64(row("StopMovement"), CultureInfo.InvariantCulture) = 1 Then Throw New SilaWebRejection("WEB_ITEM_MOVEMENT_STOPPED", path & "item_id")
            m.ItemName = Convert.ToString(row("ItemName"), CultureInfo.InvariantCulture)
            m.Factor = Convert.ToDecimal(row("UnitKmia"), CultureInfo.InvariantCulture)
            m.Cost = Convert.ToDecimal(row("ItemCost"), CultureInfo.InvariantCulture)
            m.StoreId = Id(o, "store_id", path & "store_id", False)
            If m.StoreId <= 0 Then m.StoreId = defaultStore
            RequireStore(c, tx, m.StoreId, path & "store_id")
            If isOutput Then
                ' Expiry is read only when the item tracks expiry and the setting is on. Otherwise
                ' a supplied expiry is ignored. The setting is cached in stockState after the
                ' first lookup.
                If Present(o, "expiry") AndAlso Convert.ToInt64(row("HasExpiry"), CultureInfo.InvariantCulture) <> 0 Then
                    If Not stockState.ExpiryEnabled.HasValue Then stockState.ExpiryEnabled = ExpiryDatesEnabled(c, tx)
                    If stockState.ExpiryEnabled.Value Then m.Expiry = DateOf(o, "expiry", path & "expiry", True)
                End If
                If Present(o, "serials") Then
                    ' The licence check is also cached, and serials are ignored when it is not
                    ' licensed.
                    If Not stockState.SerialLicensed.HasValue Then stockState.SerialLicensed = SerialNumbersLicensed()
                    If stockState.SerialLicensed.Value Then
                        m.Serials = SerialsOf(o, path, serialSet)
                        ' Serials may not exceed quantity times the unit factor. For example, 2
                        ' units with factor 12 allow up to 24 serials.
                        If m.Serials.Count > m.Quantity * m.Factor Then Throw New SilaWebRejection("WEB_SERIAL_COUNT", path & "serials")
                        ' An empty serial list becomes Nothing, so the serial check in
                        ' DesktopManufacturing skips the line.
                        If m.Serials.Count = 0 Then m.Serials = Nothing
                    End If
                End If
                m.OverheadPercent = Amount(o, "overhead_percent", path & "overhead_percent", False)
                ' Only the upper bound of 100 is enforced here.
                If m.OverheadPercent > 100D Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", path & "overhead_percent")
                If Present(o, "overhead_amount") Then m.OverheadAmount = Amount(o, "overhead_amount", path & "overhead_amount", True)
                If Present(o, "estimated_price") Then m.EstimatedPrice = Amount(o, "estimated_price", path & "estimated_price", True)
                ' Without an explicit sort, the line keeps its array position.
                m.Sort = If(Present(o, "sort"), Id(o, "sort", path & "sort", True), index)
            Else
                Dim expiry? As Date = Nothing, serials As List(Of String) = Nothing
                ' Raws are validated as family 15 stock lines. DesktopStockLine fills expiry and
                ' serials through its ByRef arguments.
                DesktopStockLine(c, tx, 15, m.StoreId, o, path, m.ItemId, row, m.Quantity, stockState, expiry, serials)
                m.Expiry = expiry
                m.Serials = serials
                m.OutputRef = Text(o, "output_line_id", 40, path & "output_line_id")
                m.Note = Text(o, "note", 300, path & "note")
            End If
            result.Add(m)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Inserts the header as a waiting document with zero totals and returns its id and number.
    ''' </summary>
    Private Shared Function InsertManufacturingHeader(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                                      sh As DataRow, sheetId As Long, documentDate As Date,
                                                      shift As Long, rawStore As Integer, costCenter As Integer,
                                                      currencyId As Integer, rate As Decimal, note As String,
                                                      mode As Integer, discount As Decimal) As Tuple(Of Long, String)
        VelratoStoreRepository.DemandWritable(c, tx)
        ' The sheet's TblNoName is concatenated into SQL. It must match the Tbl pattern and have
        ' an identity FatoraID column, or the call fails.
        Dim table As String = Convert.ToString(sh("TblNoName"), CultureInfo.InvariantCulture).Trim()
        If Not Regex.IsMatch(table, "^Tbl[A-Za-z0-9_]+$") OrElse
           CountOf(c, tx, "SELECT COUNT(*) FROM sys.identity_columns WHERE object_id=OBJECT_ID(@t) AND name='FatoraID'",
                   "@t", "dbo." & table) <> 1 Then
            Throw New InvalidOperationException("WEB_NUMBER_TABLE_INVALID")
        End If
        ' Takes an exclusive per-sheet lock owned by the transaction, waiting up to 20 seconds.
        ' Concurrent requests for one sheet therefore number documents one at a time. A negative
        ' result raises error 51420.
        VelratoStoreRepository.Exec(c, tx,
            "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51420,'WEB_DOCUMENT_NUMBER_BUSY',1;",
            "@res", "Sila:WebDocNo:" & sheetId.ToString(CultureInfo.InvariantCulture))
        ' A row is inserted into the numbering table only to get a fresh identity, which becomes
        ' the FatoraID.
        Dim invoice As Long = Convert.ToInt64(VelratoStoreRepository.Scalar(c, tx,
            "DECLARE @ids TABLE(ID bigint); INSERT dbo.[" & table & "](SaveUser) OUTPUT inserted.FatoraID INTO @ids VALUES(@u); SELECT ID FROM @ids",
            "@u", user.UserNo), CultureInfo.InvariantCulture)
        Dim number As String = SilaInvoiceEntryService.GetNextDocumentNo(c, tx, sheetId, invoice)
        ' When no next number is produced, the numeric id is used as the document number.
        If String.IsNullOrWhiteSpace(number) Then number = invoice.ToString(CultureInfo.InvariantCulture)
        Dim now As Date = Date.Now
        ' DocumentWait 1 marks the document as waiting, and all totals start at zero. Only the
        ' currency discount comes from the request.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"FatoraID", invoice}, {"DocumentType", sheetId}, {"DocumentNo", number}, {"DocumentDate", documentDate.Date},
            {"DocumentWait", 1}, {"Del", 0}, {"FatoraBusy", 0}, {"QaidID", 0}, {"SaveUser", user.UserNo},
            {"SaveDate", now.Date}, {"SaveTime", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
            {"ShiftID", shift}, {"StoreID", rawStore}, {"TreeCostID", costCenter}, {"FromTreeCostID", 0},
            {"ToTreeCostID", 0}, {"FromStoreID", 0}, {"ToStoreID", 0}, {"TreeID", 0}, {"FatoraType", 0},
            {"FatoraSarType", 0}, {"TalabyaID", 0}, {"TreeID_Khazena", 0}, {"TreeID_Card", 0}, {"TreeID_Mandob", 0},
            {"GarmetraAmalID", 0}, {"CurrID", currencyId}, {"CurrSarf", rate}, {"FatoraNote", note},
            {"ExpenseAllocationMode", mode}, {"CurrFatoraTotal", 0D}, {"CurrFatoraAlkhasm", discount},
            {"CurrFatoraAlsafy", 0D}, {"FatoraTotal", 0D}, {"FatoraAlkhasm", 0D}, {"FatoraAlsafy", 0D},
            {"CurrFatoraAlmadfo", 0D}, {"CurrFatoraAlmadfoCard", 0D}, {"CurrFatoraAlbaqy", 0D},
            {"FatoraAlmadfo", 0D}, {"FatoraAlmadfoCard", 0D}, {"FatoraAlbaqy", 0D}
        }
        ManufacturingInsert(c, tx, "TblFatora", values)
        Return Tuple.Create(invoice, number)
    End Function

    ''' <summary>
    ''' Builds a parameterised INSERT from the dictionary, keeping only keys that are columns of the
    ''' table. Other keys are dropped without error.
    ''' </summary>
    Private Shared Sub ManufacturingInsert(c As SqlConnection, tx As SqlTransaction, table As String, values As IDictionary(Of String, Object))
        Dim columns As HashSet(Of String) = New HashSet(Of String)(VelratoStoreRepository.Table(c, tx,
            "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(@t)", "@t", "dbo." & table).
            Rows.Cast(Of DataRow)().Select(Function(r) Convert.ToString(r("name"), CultureInfo.InvariantCulture)), StringComparer.OrdinalIgnoreCase)
        Dim names As New List(Of String), params As New List(Of String), args As New List(Of Object)
        For Each item In values
            If columns.Contains(item.Key) Then
                Dim p As String = "@p" & params.Count.ToString(CultureInfo.InvariantCulture)
                ' args alternates parameter name and value. For example, the first kept key gives
                ' "@p0" followed by its value, and Nothing is sent as DBNull.
                names.Add("[" & item.Key & "]") : params.Add(p) : args.Add(p) : args.Add(If(item.Value, DBNull.Value))
            End If
        Next
        VelratoStoreRepository.Exec(c, tx, "INSERT dbo.[" & table & "](" & String.Join(",", names) & ") VALUES(" & String.Join(",", params) & ")", args.ToArray())
    End Sub

End Class
